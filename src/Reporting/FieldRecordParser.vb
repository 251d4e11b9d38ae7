' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module FieldRecordParser
        ''' <summary>
        ''' Each recordType from 111 to 119 lays out one plot panel through PlotLayouts, passing
        ''' text, count, lines and calculator on unchanged. Any other recordType matches no Case and
        ''' does nothing.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 111
                    ' Cases 111 to 117 all use BoxPlotPanel and differ in button type. The first
                    ' flag is True for each except 116, and the second flag is always False.
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonErrorBarPlot2_68, True, False, text, count, lines, calculator)
                Case 112
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonDotPlot2_66, True, False, text, count, lines, calculator)
                Case 113
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonPercentilePlot2_70, True, False, text, count, lines, calculator)
                Case 114
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonDensityPlot2_64, True, False, text, count, lines, calculator)
                Case 115
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonHistogram2_82, True, False, text, count, lines, calculator)
                Case 116
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonComboPlot1_95, False, False, text, count, lines, calculator)
                Case 117
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonComboPlot2_96, True, False, text, count, lines, calculator)
                Case 118
                    ' Cases 118 and 119 use BarChartPanel with option Two and differ only in
                    ' button type and caption: Group variable or Row labels.
                    PlotLayouts.BarChartPanel(FENBEFEN.Enums._ButtonType.ButtonBarChart1_71, ReportWriter4.FormOption.Two, "Group variable", text, count, lines, calculator)
                Case 119
                    PlotLayouts.BarChartPanel(FENBEFEN.Enums._ButtonType.ButtonBarChart2_72, ReportWriter4.FormOption.Two, "Row labels", text, count, lines, calculator)
            End Select
        End Sub
    End Module

End Namespace
