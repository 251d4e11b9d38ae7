' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ImageRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 261
                    PlotLayouts.CircularPanel({10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22}, text, count, lines, calculator)
                Case 262
                    Throw New NotImplementedException("layout 262 (ImageRecordParser) is not in this build")
                Case 263
                    Throw New NotImplementedException("layout 263 (ImageRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
