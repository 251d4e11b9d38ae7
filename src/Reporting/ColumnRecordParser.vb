' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ColumnRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 61
                    Throw New NotImplementedException("layout 61 (ColumnRecordParser) is not in this build")
                Case 63
                    PlotLayouts.CategoryPanel(FENBEFEN.Enums._ButtonType.ButtonParetoChart_73, text, count, lines, calculator)
                Case 70
                    Throw New NotImplementedException("layout 70 (ColumnRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
