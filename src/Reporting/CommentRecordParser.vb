' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module CommentRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 171
                    Throw New NotImplementedException("layout 171 (CommentRecordParser) is not in this build")
                Case 172
                    Throw New NotImplementedException("layout 172 (CommentRecordParser) is not in this build")
                Case 173
                    Throw New NotImplementedException("layout 173 (CommentRecordParser) is not in this build")
                Case 174
                    Throw New NotImplementedException("layout 174 (CommentRecordParser) is not in this build")
                Case 175
                    Throw New NotImplementedException("layout 175 (CommentRecordParser) is not in this build")
                Case 176
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonHistogram1_81, False, False, text, count, lines, calculator)
                Case 177
                    Throw New NotImplementedException("layout 177 (CommentRecordParser) is not in this build")
                Case 178
                    Throw New NotImplementedException("layout 178 (CommentRecordParser) is not in this build")
                Case 179
                    Throw New NotImplementedException("layout 179 (CommentRecordParser) is not in this build")
                Case 180
                    Throw New NotImplementedException("layout 180 (CommentRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
