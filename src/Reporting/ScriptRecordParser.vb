' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    ''' <summary>
    ''' Every layout here works the same way on four ByRef outputs: it sets the panel caption in
    ''' text and the highest cell index in count, ReDims lines to 0..count, and calls Push(130, 110)
    ''' on the calculator before building any control. Each control's line goes into the lines cell
    ''' numbered as the reading procedure expects, so a line's array index matters, not the order of
    ''' the statements.
    ''' </summary>
    Module ScriptRecordParser
        ''' <summary>
        ''' Parse reads recordType without changing it and picks a layout by it. The Select Case has
        ''' no Case Else, so an id not listed here leaves text, count, lines and calculator exactly
        ''' as the caller passed them.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 310
                    ' Cases 310 and 315 build the same bar chart panel (Button3DBarChart2_57, "Row
                    ' labels") and differ only in FormOption One against Two. Case 314 uses
                    ' Button3DBarChart1_56 with "Group variable" instead.
                    PlotLayouts.BarChartPanel(FENBEFEN.Enums._ButtonType.Button3DBarChart2_57, ReportWriter4.FormOption.One, "Row labels", text, count, lines, calculator)
                Case 311
                    text = "Variables"
                    count = 5
                    ' ReDim without Preserve replaces whatever array the caller passed. Index 0
                    ' stays Nothing, and cells 1 to 5 are filled below.
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        ' For these sized text boxes the third argument is the initial text of the
                        ' box. Here that gives the defaults 0, 3, 0.05 and 4 for the four
                        ' settings.
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alternative (0 both, 1 lowest, 2 highest)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Steps", "3", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 312
                    ' Cases 312 and 313 share the Paired design and differ only in the hypothesis.
                    ' A Paired design falls into MarginTestPanel's Else branch, so it gets the two
                    ' columns at 123 and 124 but skips the TwoSample cells 122, 63 and 126.
                    MarginTestPanel(MarginTTests.Design.Paired, MarginTTests.Hypothesis.Equivalence, text, count, lines, calculator)
                Case 313
                    MarginTestPanel(MarginTTests.Design.Paired, MarginTTests.Hypothesis.NonInferiority, text, count, lines, calculator)
                Case 314
                    PlotLayouts.BarChartPanel(FENBEFEN.Enums._ButtonType.Button3DBarChart1_56, ReportWriter4.FormOption.Two, "Group variable", text, count, lines, calculator)
                Case 315
                    PlotLayouts.BarChartPanel(FENBEFEN.Enums._ButtonType.Button3DBarChart2_57, ReportWriter4.FormOption.Two, "Row labels", text, count, lines, calculator)
                Case 316
                    ' The caption passed here becomes the label of the check box at cell 2 in
                    ' TwoSampleMarginPanel, so each caller can word that box its own way.
                    TwoSampleMarginPanel("Margin above zero", text, count, lines, calculator)
                Case 317
                    MarginTestPanel(MarginTTests.Design.TwoSample, MarginTTests.Hypothesis.Equivalence, text, count, lines, calculator)
                Case 318
                    text = "Variables"
                    ' Count is 129 although the highest cell written is 55. Every unwritten index
                    ' from 0 to 129, including 2 and 5 to 39, stays Nothing.
                    count = 129
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Y variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Time variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(41) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Periods", "24", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(40) = .BuildCheckBox("Linear trend", 0, 0, 0, "", 0, 0)
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(45) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Predict at X values", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(46) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lambda", "0.01", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(47) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lambda down factor", "0.1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(48) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lambda up factor", "10", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(50) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Iterations", "100", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(55) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Points of the fitted curve", "100", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 319
                    text = "Variables"
                    ' The array is sized to 8 before StyleRecordParser.BuildStemLeafOptions
                    ' receives it, and only cells 1 and 2 are written here. The ReDim must come
                    ' before that call, because a ReDim afterwards would discard every line the
                    ' call wrote.
                    count = 8
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                    End With
                    StyleRecordParser.BuildStemLeafOptions(lines, calculator)
            End Select
        End Sub

        ''' <summary>
        ''' The panel of a t test with a margin (MarginTTests: 312, 313, 317, 410-413), in the cells
        ''' that MarginTTests reads: one sample's variables (63) and reference mean (149), or the two
        ''' columns (123, 124), and for two samples the input kind (122), responses (63) and group
        ''' variable (126); which direction is better (2) and the margin (69), or the equivalence
        ''' bounds (69, 71); alpha (70) and the decimals of values and probabilities (151, 152).
        ''' </summary>
        Friend Sub MarginTestPanel(ByVal sampling As MarginTTests.Design, ByVal test As MarginTTests.Hypothesis, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            text = "Variables"
            count = 152
            ' Count 152 equals the highest cell this panel writes (152), so lines runs from 0 to
            ' 152 and each cell not written stays Nothing.
            ReDim lines(count)
            With calculator
                .Push(130, 110)
                ' The If/Else splits OneSample from every other design. Paired and TwoSample both
                ' take the Else branch and get the First and Second variable boxes at 123 and 124.
                If sampling = MarginTTests.Design.OneSample Then
                    lines(63) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                    lines(149) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Reference mean", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                Else
                    lines(123) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "First variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                    lines(124) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Second variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                End If
                ' This test runs separately from the one above, so TwoSample gets 123 and 124 from
                ' the Else branch plus these three cells. OneSample also writes cell 63, but the
                ' two writes never meet, because OneSample fails this test. The default "1" at
                ' cell 122 makes two columns the initial input for TwoSample.
                If sampling = MarginTTests.Design.TwoSample Then
                    lines(122) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Input (0 response and group, 1 two columns)", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    lines(63) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Responses", "", 0, 3, 400, 0, 0, "", 0, 0)
                    lines(126) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                End If
                ' Cell 69 means different things by hypothesis. For Equivalence it is the lower
                ' bound, default -1, with the upper bound at 71. Otherwise it is the margin,
                ' default 1, and cell 2 holds the direction instead while cell 71 stays Nothing.
                If test = MarginTTests.Hypothesis.Equivalence Then
                    lines(69) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lower bound", "-1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    lines(71) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Upper bound", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                Else
                    lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Better (0 higher, 1 lower)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    lines(69) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Margin", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                End If
                ' Alpha and the two decimals cells are written for every design and hypothesis
                ' alike.
                lines(70) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(151) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(152) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Probability decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
            End With
        End Sub

        ''' <summary>
        ''' The panel of the two-sample tests with a margin (316, 414): the responses (63) and group
        ''' variables (126) or two columns (122 set, 123, 124), the margin (69) and the check box of
        ''' its sign (2, captioned as the run reads it), confidence (142), alpha (70), the
        ''' Mann-Whitney test (75), the Z test's sigmas (140, 141) and the plots (76-78 with their buttons).
        ''' </summary>
        Friend Sub TwoSampleMarginPanel(ByVal marginSignCaption As String, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            text = "Variables"
            ' Count is 154 while the highest cell written is 142, so cells 143 to 154 stay Nothing
            ' along with every other index not set below.
            count = 154
            ReDim lines(count)
            With calculator
                .Push(130, 110)
                lines(63) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Response variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                lines(126) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Group variables", "", 0, 2, 400, 0, 0, "", 0, 0)
                ' Here cell 122 is a check box, whereas in MarginTestPanel it is a text box with
                ' default "1". A reader of cell 122 therefore gets a different kind of line
                ' depending on which panel built it.
                lines(122) = .BuildCheckBox("Two columns instead", 0, 0, 0, "", 0, 0)
                lines(123) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "First column", "", 0, 400, 0, 0, "", 0, 0, 0)
                lines(124) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Second column", "", 0, 400, 0, 0, "", 0, 0, 0)
                lines(69) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Margin", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(2) = .BuildCheckBox(marginSignCaption, 0, 0, 0, "", 0, 0)
                lines(142) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(70) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                ' Per their captions, a sigma of 0 turns the Z test off, and both sigma cells
                ' start at 0.
                lines(140) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "First sigma (0 no Z test)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                lines(141) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Second sigma (0 no Z test)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                ' The Mann-Whitney box is the only check box in these layouts built with 1 as its
                ' second argument. The histograms, probability plots, box plots and two-columns
                ' boxes all pass 0 there.
                lines(75) = .BuildCheckBox("Mann-Whitney test", 1, 0, 0, "", 0, 0)
                lines(76) = .BuildCheckBox("Histograms", 0, 0, 0, "", 0, 0)
                ' The three plot command lines sit at cells 24, 28 and 35, and each command is
                ' handed the next index (25, 29, 36) together with the lines array itself. It runs
                ' after its check box (76, 77, 78) has already been written into that array.
                lines(24) = .HistogramCommand(FENBEFEN.Enums._HistoPlotSubType.Regular, 25, lines)
                lines(77) = .BuildCheckBox("Probability plots", 0, 0, 0, "", 0, 0)
                lines(28) = .ProbabilityPlotCommand(FENBEFEN.Enums._ProbPlotSubType.FromProcedure, 29, lines)
                lines(78) = .BuildCheckBox("Box plots", 0, 0, 0, "", 0, 0)
                lines(35) = .BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonBoxPlot1_61, 36, lines, 0, 0, 0, 1, 1, 0, 0, 0)
            End With
        End Sub
    End Module

End Namespace
