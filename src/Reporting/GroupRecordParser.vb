' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    Module GroupRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 72
                    ' The throw comes before any assignment, so the caller's text, count and lines
                    ' keep the values they had when Parse was called.
                    Throw New NotImplementedException("layout 72 (GroupRecordParser) is not in this build")
                Case 74
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonBoxPlot1_61, False, False, text, count, lines, calculator)
                Case 75
                    text = "Variables"
                    count = 5
                    ReDim lines(count)
                    calculator.Push(130, 110)
                    ' The builder calls in this module pass fewer arguments than those in
                    ' GroupEndRecordParser. Their single-variable boxes use a width of 200 where
                    ' that module uses 400.
                    lines(1) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "X variable", "", 0, 200)
                    lines(2) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Y variable", "", 0, 200)
                    lines(3) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Z variable", "", 0, 200)
                    ' The plot command gets lines and the slot after its own. Here that is 5,
                    ' which equals count, so the command's slot is the array's last index.
                    lines(4) = calculator.ContourPlotCommand(FENBEFEN.Enums._ContourSubType.Plot, 5, lines)
                Case 76
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonDotPlot1_65, False, False, text, count, lines, calculator)
                Case 78
                    text = "Variables"
                    count = 4
                    ReDim lines(count)
                    calculator.Push(130, 110)
                    lines(1) = calculator.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400)
                    lines(2) = calculator.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 200)
                    ' The same pattern holds here: the histogram command sits at slot 3 and is
                    ' given 4, which equals count.
                    lines(3) = calculator.HistogramCommand(FENBEFEN.Enums._HistoPlotSubType.Regular, 4, lines)
                Case 79
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonPercentilePlot1_69, False, False, text, count, lines, calculator)
            End Select
        End Sub

        ''' <summary>
        ''' FillLayout has the same signature as Parse but handles only id 110. Any other id returns
        ''' with text, count and lines unchanged.
        ''' </summary>
        Public Sub FillLayout(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 110
                    ' 110 passes True as the first Boolean, while Parse's box plot cases 74, 76
                    ' and 79 pass False, each with its own button type.
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonBoxPlot2_62, True, False, text, count, lines, calculator)
            End Select
        End Sub
    End Module

End Namespace
