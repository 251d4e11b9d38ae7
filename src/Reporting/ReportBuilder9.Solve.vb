' Rebuilds Indices12 by resolving a label index for each item flagged 1 in Indices14, then
' optionally overrides the first entry.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9

#Region "Matheklassenroutinen"


    Private Sub Solve()
        ' ReDim without Preserve discards earlier values, so unflagged items keep their default
        ' value.
        ReDim Indices12(Number88)
        For Number116 = 1 To CurrentItem.ItemCount
            If Indices14(Number116) = 1 Then
                TableBuilder.ResolveLabelIndex(Number116, Number88, Labels05, Grid02, Indices12(Number116), Text10)
            End If
        Next
        If Number117 Then
            Indices12(1) = 4
        End If
    End Sub

#End Region

End Class
End Namespace
