' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module PageLayouts
        Public Sub BuildPage(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 181
                    CommentRecordParser.BuildMetaAnalysis(recordType, text, count, lines, calculator)
                Case 182
                    Throw New NotImplementedException("layout 182 (PageLayouts) is not in this build")
                Case 184
                    Throw New NotImplementedException("layout 184 (PageLayouts) is not in this build")
                Case 186
                    Throw New NotImplementedException("layout 186 (PageLayouts) is not in this build")
                Case 187
                    Throw New NotImplementedException("layout 187 (PageLayouts) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
