Namespace Reporting
Partial Friend NotInheritable Class SectionModel

    ''' <summary>
    ''' Procedure 297: optimal matching. The treatment rows and controls of the panel
    ''' (DataMatching) are matched with the least sum of distances by the minimum-cost network
    ''' flow of SolverMath.RunOptimalPartition: each treatment row with as many controls as cell 33
    ''' asks (1 where it names no number) or, with list 24 at 1, every control matched with a
    ''' treatment row. The matched sets are stored and reported as DataMatching does.
    ''' </summary>
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim texts() As String = Nothing
        Dim failed As Boolean
        On Error GoTo Failed

        Dim matching As New DataMatching
        If Not matching.Load(cells) Then Exit Sub
        Dim ratio As Integer = Math.Max(1, CInt(Int(MathHelper.ReadDouble(cells(33).Values(0)))))
        Dim mode As Integer = CInt(MathHelper.ReadDouble(cells(24).Values(0)))
        Dim largest As Double = 0
        For Each d As Double In matching.Distances
            largest = Math.Max(largest, d)
        Next
        If largest <= 0 Then largest = 1
        SolverMath.RunOptimalPartition(matching.Distances, matching.TreatedCount, matching.ControlCount, ratio, largest, mode, 0, modelSettings, panel, failed)
        If failed OrElse modelSettings.Groups = 0 Then
            MsgBox("No matching takes every treatment row within the distance allowed.")
            Exit Sub
        End If
        ' The flow on the arc from treatment row t to control c (nodes TreatedCount + c) matches them.
        For k As Integer = 1 To modelSettings.Rows
            Dim c As Integer = modelSettings.GroupIndexes(k) - matching.TreatedCount
            If modelSettings.ArmSizes(k) <= matching.TreatedCount AndAlso c >= 1 AndAlso c <= matching.ControlCount AndAlso modelSettings.Pattern(k) > 0 Then
                matching.Partner(c) = modelSettings.ArmSizes(k)
            End If
        Next
        ValueTools.LoadLabels(procedureId, texts)
        matching.Report(texts(1), panel)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
