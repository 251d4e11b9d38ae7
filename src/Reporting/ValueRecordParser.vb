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
                    text = "Variables"
                    count = 4
                    ReDim lines(count)
                    calculator.Push(130, 110)
                    lines(1) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Categories", "", 0, 200)
                    lines(2) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Counts", "", 0, 200)
                    lines(3) = calculator.BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonPieChart_77, 4, lines)
                Case 387
                    Throw New NotImplementedException("layout 387 (ValueRecordParser) is not in this build")
                Case 388
                    Throw New NotImplementedException("layout 388 (ValueRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
