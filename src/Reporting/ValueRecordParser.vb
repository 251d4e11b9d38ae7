' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ValueRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 81
                    Throw New NotImplementedException("layout 81 (ValueRecordParser) is not in this build")
                Case 82
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonDensityPlot1_63, False, False, text, count, lines, calculator)
                Case 83
                    Throw New NotImplementedException("layout 83 (ValueRecordParser) is not in this build")
                Case 84
                    Throw New NotImplementedException("layout 84 (ValueRecordParser) is not in this build")
                Case 85
                    Throw New NotImplementedException("layout 85 (ValueRecordParser) is not in this build")
                Case 86
                    Throw New NotImplementedException("layout 86 (ValueRecordParser) is not in this build")
                Case 87
                    PlotLayouts.BarChartPanel(FENBEFEN.Enums._ButtonType.ButtonBarChart1_71, ReportWriter4.FormOption.One, "Group variable", text, count, lines, calculator)
                Case 88
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonErrorBarPlot1_67, False, False, text, count, lines, calculator)
                Case 89
                    Throw New NotImplementedException("layout 89 (ValueRecordParser) is not in this build")
                Case 387
                    Throw New NotImplementedException("layout 387 (ValueRecordParser) is not in this build")
                Case 388
                    Throw New NotImplementedException("layout 388 (ValueRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
