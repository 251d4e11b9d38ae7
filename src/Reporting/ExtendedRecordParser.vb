' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Imports FENBEFEN.Enums

Namespace Reporting

    ''' <summary>
    ''' The module holds no fields, so its one procedure, Parse, keeps no state between calls and
    ''' returns everything through its ByRef parameters.
    ''' </summary>
    Module ExtendedRecordParser
        ''' <summary>
        ''' Fills text, count and lines for the layout picked by recordType, which is only read and
        ''' never assigned. Each Case sets all three outputs and sizes lines to count, so every slot
        ''' a Case writes must lie between 0 and count; slot 0 is never written here. There is no
        ''' Case Else, so an id outside 11 to 20 assigns nothing, and the caller gets back text,
        ''' count and lines just as it passed them.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            ' Ten ids, 11 through 20, each have exactly one Case; the order of the Cases has no
            ' effect because no two share an id.
            Select Case recordType
                Case 11
                    text = "Functions"
                    count = 8
                    ' ReDim without Preserve throws away whatever array the caller passed in, so
                    ' no entry from an earlier layout survives. Slots that this Case does not
                    ' write stay Nothing.
                    ReDim lines(count)
                    ' This Case calls Push once, and its text holds one name. In every Case the
                    ' number of Push calls equals the number of names joined into text: one in 11,
                    ' 16 and 19, two in 14 and 18, and three in the rest.
                    calculator.Push(130, 110)
                    lines(1) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Function 1 of X", "", 0, 1, 400)
                    lines(2) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Function 2 of X", "", 0, 1, 400)
                    lines(3) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Function 3 of X", "", 0, 1, 400)
                    lines(4) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lowest X", "0", 0, 1, 100)
                    lines(5) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Highest X", "10", 0, 1, 100)
                    lines(6) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Points", "11", 0, 1, 100)
                    ' Every plot command in this module is called as lines(i) = Command(subtype, i
                    ' + 1, lines), and no Case writes slot i + 1 itself. Here i + 1 is 8, which
                    ' equals count, so the index passed is the last slot of the array; raising it
                    ' without raising count would point past the upper bound.
                    lines(7) = calculator.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsConnected, 8, lines)
                Case 12
                    ' All multi-name Cases join their names with the same string table entry,
                    ' 233995, so changing that entry changes every one of them.
                    text = "Variables" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Plots"
                    ' The highest slot written is 165, so slots 166 to 170 stay unassigned, as do
                    ' 0 to 23. The statements are grouped under their headings, but slot numbers
                    ' do not follow statement order: the six headings sit at 160 to 165 and each
                    ' control keeps its own fixed slot. A new control needs a free slot, not the
                    ' next number.
                    count = 170
                    ReDim lines(count)
                    With calculator
                        ' This Push is the first of three in this Case, matching the three names
                        ' in text; the others come before the Reports heading at 163 and the Plots
                        ' heading at 165.
                        .Push(150, 110)
                        lines(160) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        ' The default "0" is the first choice in the label. The other controls in
                        ' this group take slots 63 and 122 to 126.
                        lines(122) = .BuildSizedButton(_ButtonType.TextBox_3, "Input (0 response and group, 1 two columns, 2 columns)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(63) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Response and group", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(126) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Breaks", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(123) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "First column", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(124) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Second column", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(125) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Columns", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(161) = .BuildHeadingPanel("Tests", 0, 0, 0)
                        ' The three Combo controls from here, Confidence, Alpha and Difference,
                        ' use slots 142, 70 and 69, far apart from each other, so their slot
                        ' numbers cannot be inferred from their position in this list.
                        lines(142) = .BuildButton(_ButtonType.Combo_4, "Confidence", "95", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(70) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(69) = .BuildButton(_ButtonType.Combo_4, "Difference", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(146) = .BuildSizedButton(_ButtonType.TextBox_3, "Alternative", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The two sigma combos get an empty default, unlike every other combo in
                        ' this group.
                        lines(140) = .BuildButton(_ButtonType.Combo_4, "First sigma", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(141) = .BuildButton(_ButtonType.Combo_4, "Second sigma", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(162) = .BuildHeadingPanel("Bootstrap", 0, 0, 0)
                        lines(102) = .BuildCheckBox("Bootstrap", 0, 0, 0, "", 0, 0)
                        ' The Samples, Retries, Percentiles, Limits and Confidence levels controls
                        ' take slots 105 and 107 to 110, leaving 106 unwritten in this Case.
                        lines(105) = .BuildButton(_ButtonType.Combo_4, "Samples", "3000", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(107) = .BuildButton(_ButtonType.Combo_4, "Retries", "10", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(108) = .BuildSizedButton(_ButtonType.TextBox_3, "Percentiles", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(109) = .BuildSizedButton(_ButtonType.TextBox_3, "Limits", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(110) = .BuildSizedButton(_ButtonType.TextBox_3, "Confidence levels", "95", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        .Push(150, 110)
                        lines(163) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(103) = .BuildCheckBox("Randomization test", 0, 0, 0, "", 0, 0)
                        lines(104) = .BuildButton(_ButtonType.Combo_4, "Randomizations", "10000", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' This is the only check box in this Case that passes 1 as its second
                        ' argument; all the others pass 0.
                        lines(75) = .BuildCheckBox("Mann-Whitney", 1, 0, 0, "", 0, 0)
                        lines(132) = .BuildCheckBox("Exact Mann-Whitney", 0, 0, 0, "", 0, 0)
                        lines(164) = .BuildHeadingPanel("Format", 0, 0, 0)
                        ' The label text repeats in cases 13, 15, 17 and 20, but there it sits in
                        ' slot 52 or 69, not 72.
                        lines(72) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(73) = .BuildSizedButton(_ButtonType.TextBox_3, "Group labels", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The four Combo controls from here use slots 151 to 154 in order, all
                        ' with the default "4".
                        lines(151) = .BuildButton(_ButtonType.Combo_4, "Statistics", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(152) = .BuildButton(_ButtonType.Combo_4, "Means", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(153) = .BuildButton(_ButtonType.Combo_4, "Probabilities", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(154) = .BuildButton(_ButtonType.Combo_4, "Labels", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(165) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(43) = .BuildCheckBox("Plots", 0, 0, 0, "", 0, 0)
                        lines(76) = .BuildCheckBox("Histograms", 0, 0, 0, "", 0, 0)
                        ' Both histogram commands, here and at slot 44, use the same subtype and
                        ' differ only in slot. Each follows the i, i + 1 pattern, so 25 and 45
                        ' stay free for them.
                        lines(24) = .HistogramCommand(_HistoPlotSubType.Regular, 25, lines)
                        lines(77) = .BuildCheckBox("Probability plots", 0, 0, 0, "", 0, 0)
                        lines(28) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 29, lines)
                        lines(78) = .BuildCheckBox("Box plots", 0, 0, 0, "", 0, 0)
                        ' Box plots go through BuildButtonCommand rather than a plot command, but
                        ' it takes the same i, i + 1 arguments, so slot 36 stays free.
                        lines(35) = .BuildButtonCommand(_ButtonType.ButtonBoxPlot1_61, 36, lines)
                        lines(44) = .HistogramCommand(_HistoPlotSubType.Regular, 45, lines)
                    End With
                Case 13
                    text = "Model" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Plots"
                    ' Headings use 110 to 115, which is also the highest slot written; 116 to 120
                    ' stay unassigned.
                    count = 120
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(110) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        ' Slots 1 and 2 hold Y and its transform here and in cases 17 and 20. The
                        ' default "5" is the value the label gives for no transform.
                        lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Y", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildSizedButton(_ButtonType.TextBox_3, "Y transform (5 none)", "5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(11) = .BuildCheckBox("Bias correction", 0, 0, 0, "", 0, 0)
                        lines(111) = .BuildHeadingPanel("Model", 0, 0, 0)
                        lines(13) = .BuildSizedButton(_ButtonType.TextBox_3, "Numerator", "", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                        lines(14) = .BuildSizedButton(_ButtonType.TextBox_3, "Denominator", "", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                        lines(112) = .BuildHeadingPanel("Search", 0, 0, 0)
                        ' Search settings use 46 to 50 here and in cases 17 and 20, but not in the
                        ' same order. Cases 13 and 17 put increase at 47 and decrease at 48, while
                        ' case 20 swaps them. Case 15 uses 63 to 67, with decrease at 64 and
                        ' increase at 65. Code that reads these slots must go by Case, not by
                        ' label.
                        lines(46) = .BuildButton(_ButtonType.Combo_4, "Damping", "0.01", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(47) = .BuildButton(_ButtonType.Combo_4, "Damping increase", "10", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(48) = .BuildButton(_ButtonType.Combo_4, "Damping decrease", "0.1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(49) = .BuildButton(_ButtonType.Combo_4, "Convergence", "0.000001", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(50) = .BuildButton(_ButtonType.Combo_4, "Iterations", "500", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(113) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        ' Reports settings use 52 to 58 in cases 13, 17 and 20. Slot 57, Parameter
                        ' matrix, is written only in this Case.
                        lines(54) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(56) = .BuildCheckBox("Bounds notes", 0, 0, 0, "", 0, 0)
                        ' Parameter matrix, Residuals and Full precision pass 1 as the second
                        ' argument; Bounds notes passes 0.
                        lines(57) = .BuildCheckBox("Parameter matrix", 1, 0, 0, "", 0, 0)
                        lines(58) = .BuildCheckBox("Residuals", 1, 0, 0, "", 0, 0)
                        lines(53) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(52) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(114) = .BuildHeadingPanel("Storage", 0, 0, 0)
                        ' Storage outputs take 83 to 86 here and in cases 17 and 20; case 15 puts
                        ' the same four at 122 to 125.
                        lines(83) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Predicted", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(84) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Residuals", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(85) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Lower limits", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(86) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Upper limits", "", 0, 200, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(115) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        ' Curve points sits at 55 in cases 13, 17 and 20, between Alpha at 54 and
                        ' Bounds notes at 56.
                        lines(55) = .BuildButton(_ButtonType.Combo_4, "Curve points", "100", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(87) = .BuildCheckBox("Fits", 0, 0, 0, "", 0, 0)
                        lines(88) = .BuildCheckBox("Transformed fits", 0, 0, 0, "", 0, 0)
                        lines(89) = .BuildCheckBox("Residual probabilities", 0, 0, 0, "", 0, 0)
                        ' Both probability plot commands use the same subtype, at 73 and 105, with
                        ' 74 and 106 left for them.
                        lines(73) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 74, lines)
                        lines(90) = .BuildCheckBox("Transformed probabilities", 0, 0, 0, "", 0, 0)
                        lines(105) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 106, lines)
                    End With
                Case 14
                    text = "Powers" & StringTable.GetString(233995) & "Designs"
                    ' Slots 90 to 96 hold the seven headings. 1 to 5, 41, 60 to 64 and 87 to 89
                    ' are never written, and neither is anything above 96.
                    count = 100
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        ' The seven power selections of the response (cells 6-12) and of predictors 1
                        ' to 4 (cells 13-40).
                        For v As Integer = 0 To 4
                            ' If(v = 0, "Y", "X" & v) names the headings Y, X1, X2, X3 and X4 at
                            ' slots 90 to 94. Since v stops at 4, this never reaches slot 95,
                            ' which belongs to Terms.
                            lines(90 + v) = .BuildHeadingPanel(If(v = 0, "Y", "X" & v), 0, 0, 0)
                            For k As Integer = 1 To 7
                                ' The stride of 7 equals the seven k values, so the blocks touch
                                ' without overlap. For example, v = 2 and k = 3 gives 14 + 5 + 3 =
                                ' 22, the third power of X2.
                                lines(7 * v + 5 + k) = .BuildCheckBox("Power " & k, 0, 0, 0, "", 0, 0)
                            Next
                        Next
                        .Push(150, 110)
                        lines(95) = .BuildHeadingPanel("Terms", 0, 0, 0)
                        ' Slot k carries the label Term k - 41, so 42 is Term 1 and 59 is Term 18.
                        For k As Integer = 42 To 59
                            lines(k) = .BuildSizedButton(_ButtonType.TextBox_3, "Term " & (k - 41) & " design (0 none, 1-6)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        Next
                        lines(96) = .BuildHeadingPanel("Designs", 0, 0, 0)
                        For k As Integer = 1 To 10
                            ' k = 1 gives 67 and 68, and k = 10 gives 85 and 86. Each numerator
                            ' takes an odd slot and its denominator the next even slot, filling 67
                            ' to 86 without gaps.
                            lines(2 * k + 65) = .BuildSizedButton(_ButtonType.TextBox_3, "Numerator " & k, "", 0, 0, 300, 0, 0, "", 0, 0, 0, 0)
                            lines(2 * k + 66) = .BuildSizedButton(_ButtonType.TextBox_3, "Denominator " & k, "", 0, 0, 300, 0, 0, "", 0, 0, 0, 0)
                        Next
                        ' These two are set after the loop, but the loop starts at 67, so neither
                        ' order overwrites the other.
                        lines(65) = .BuildButton(_ButtonType.Combo_4, "Models listed", "100", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(66) = .BuildButton(_ButtonType.Combo_4, "Limit", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                    End With
                Case 15
                    text = "Model" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Plots"
                    ' Headings use 170 to 174. The highest control slot is 164, from the last plot
                    ' command's index.
                    count = 180
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(170) = .BuildHeadingPanel("Model", 0, 0, 0)
                        lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Y", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildSizedButton(_ButtonType.TextBox_3, "Model", "", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                        ' Parameter k: its name in cell 2k + 1, its lower, start and upper values in 2k + 2.
                        For k As Integer = 1 To 30
                            ' k = 30 gives 61 and 62, the last slots before Damping at 63. Raising
                            ' the loop limit past 30 would overwrite the search settings that
                            ' follow.
                            lines(2 * k + 1) = .BuildSizedButton(_ButtonType.TextBox_3, "Parameter " & k, "", 0, 0, 100, 0, 0, "", 0, 0, 0, 0)
                            lines(2 * k + 2) = .BuildSizedButton(_ButtonType.TextBox_3, "Lower start upper", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        Next
                        lines(171) = .BuildHeadingPanel("Search", 0, 0, 0)
                        lines(63) = .BuildButton(_ButtonType.Combo_4, "Damping", "0.01", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(64) = .BuildButton(_ButtonType.Combo_4, "Damping decrease", "0.1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(65) = .BuildButton(_ButtonType.Combo_4, "Damping increase", "10", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(66) = .BuildButton(_ButtonType.Combo_4, "Convergence", "0.000001", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(67) = .BuildButton(_ButtonType.Combo_4, "Iterations", "500", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' Zero at 68 has no counterpart in the other model Cases, which end their
                        ' search block at Iterations.
                        lines(68) = .BuildButton(_ButtonType.Combo_4, "Zero", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(172) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(92) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(93) = .BuildCheckBox("Bounds notes", 0, 0, 0, "", 0, 0)
                        ' Iteration report and Full precision pass 1 as the second argument;
                        ' Bounds notes and Iteration detail pass 0.
                        lines(94) = .BuildCheckBox("Iteration report", 1, 0, 0, "", 0, 0)
                        lines(95) = .BuildCheckBox("Iteration detail", 0, 0, 0, "", 0, 0)
                        lines(70) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(69) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(173) = .BuildHeadingPanel("Storage", 0, 0, 0)
                        ' Storage is at 122 to 125 here, not at 83 to 86 as in cases 13, 17 and
                        ' 20.
                        lines(122) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Predicted", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(123) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Residuals", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(124) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Lower limits", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(125) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Upper limits", "", 0, 200, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(174) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(99) = .BuildCheckBox("Residual probabilities", 0, 0, 0, "", 0, 0)
                        ' The four plot commands sit four slots apart, at 151, 155, 159 and 163,
                        ' each with its i + 1 slot free. The matching check boxes take 99, 98, 97
                        ' and 96, counting down.
                        lines(151) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 152, lines)
                        lines(98) = .BuildCheckBox("Fit", 0, 0, 0, "", 0, 0)
                        lines(155) = .ScatterPlotCommand(_PlotSubType.OneGroup, 156, lines)
                        lines(97) = .BuildCheckBox("Residuals", 0, 0, 0, "", 0, 0)
                        lines(159) = .ScatterPlotCommand(_PlotSubType.ResidvsX, 160, lines)
                        lines(96) = .BuildCheckBox("Residuals by row", 0, 0, 0, "", 0, 0)
                        lines(163) = .ScatterPlotCommand(_PlotSubType.ResidvsRow, 164, lines)
                    End With
                Case 16
                    text = "Summaries"
                    ' Slots 1 to 9 are each written once, so count equals the highest slot and no
                    ' slot is left unassigned. The first group uses 1 to 3 and the second 4 to 6,
                    ' both in Mean, Std Dev, N order.
                    count = 9
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Mean 1", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Std Dev 1", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "N 1", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Mean 2", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Std Dev 2", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "N 2", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(7) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "H0 difference", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(8) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(9) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 17
                    text = "Model" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Plots"
                    ' Headings use 91 to 98. The highest slot written is 98, leaving 99 and 100
                    ' unassigned.
                    count = 100
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(91) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Y", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildSizedButton(_ButtonType.TextBox_3, "Y transform (5 none)", "5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' Unlike case 13, X and its transform take slots 3 and 4, which moves Bias
                        ' correction to slot 5.
                        lines(3) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "X", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildSizedButton(_ButtonType.TextBox_3, "X transform (5 none)", "5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildCheckBox("Bias correction", 0, 0, 0, "", 0, 0)
                        lines(92) = .BuildHeadingPanel("Numerator", 0, 0, 0)
                        ' Numerator power n sits at slot 7 + n and denominator power n at 12 + n,
                        ' so x^3 is at 10 and at 15. Only the first power in each group passes 1
                        ' as the second argument.
                        lines(8) = .BuildCheckBox("x", 1, 0, 0, "", 0, 0)
                        lines(9) = .BuildCheckBox("x^2", 0, 0, 0, "", 0, 0)
                        lines(10) = .BuildCheckBox("x^3", 0, 0, 0, "", 0, 0)
                        lines(11) = .BuildCheckBox("x^4", 0, 0, 0, "", 0, 0)
                        lines(12) = .BuildCheckBox("x^5", 0, 0, 0, "", 0, 0)
                        lines(93) = .BuildHeadingPanel("Denominator", 0, 0, 0)
                        lines(13) = .BuildCheckBox("x", 1, 0, 0, "", 0, 0)
                        lines(14) = .BuildCheckBox("x^2", 0, 0, 0, "", 0, 0)
                        lines(15) = .BuildCheckBox("x^3", 0, 0, 0, "", 0, 0)
                        lines(16) = .BuildCheckBox("x^4", 0, 0, 0, "", 0, 0)
                        lines(17) = .BuildCheckBox("x^5", 0, 0, 0, "", 0, 0)
                        lines(94) = .BuildHeadingPanel("Search", 0, 0, 0)
                        lines(46) = .BuildButton(_ButtonType.Combo_4, "Damping", "0.01", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(47) = .BuildButton(_ButtonType.Combo_4, "Damping increase", "10", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(48) = .BuildButton(_ButtonType.Combo_4, "Damping decrease", "0.1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(49) = .BuildButton(_ButtonType.Combo_4, "Convergence", "0.000001", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(50) = .BuildButton(_ButtonType.Combo_4, "Iterations", "500", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(95) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(54) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(56) = .BuildCheckBox("Bounds notes", 0, 0, 0, "", 0, 0)
                        lines(58) = .BuildCheckBox("Residuals", 1, 0, 0, "", 0, 0)
                        lines(53) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(52) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(96) = .BuildHeadingPanel("Storage", 0, 0, 0)
                        lines(83) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Predicted", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(84) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Residuals", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(85) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Lower limits", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(86) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Upper limits", "", 0, 200, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(97) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(55) = .BuildButton(_ButtonType.Combo_4, "Curve points", "100", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' The original scale pairs its check boxes 59, 87 and 89 with commands at
                        ' 34, 38 and 64. The transformed scale below pairs 60, 88 and 90 with 68,
                        ' 72 and 76.
                        lines(59) = .BuildCheckBox("Fit", 0, 0, 0, "", 0, 0)
                        lines(34) = .ScatterPlotCommand(_PlotSubType.OneGroup, 35, lines)
                        lines(87) = .BuildCheckBox("Residuals", 0, 0, 0, "", 0, 0)
                        lines(38) = .ScatterPlotCommand(_PlotSubType.ResidvsX, 39, lines)
                        lines(89) = .BuildCheckBox("Residual probabilities", 0, 0, 0, "", 0, 0)
                        lines(64) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 65, lines)
                        ' This is the sixth heading, the only one in this Case not matched by a
                        ' Push, so the three Push calls still match the three names in text.
                        lines(98) = .BuildHeadingPanel("Transformed scale", 0, 0, 0)
                        lines(60) = .BuildCheckBox("Fit", 0, 0, 0, "", 0, 0)
                        lines(68) = .ScatterPlotCommand(_PlotSubType.OneGroup, 69, lines)
                        lines(88) = .BuildCheckBox("Residuals", 0, 0, 0, "", 0, 0)
                        lines(72) = .ScatterPlotCommand(_PlotSubType.ResidvsX, 73, lines)
                        lines(90) = .BuildCheckBox("Residual probabilities", 0, 0, 0, "", 0, 0)
                        lines(76) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 77, lines)
                    End With
                Case 18
                    ' The cells of the several-variable search (14) for one X: the powers of Y
                    ' (cells 6-12) and of X (13-19), the degrees' designs (42-46) and typed designs.
                    text = "Variables" & StringTable.GetString(233995) & "Designs"
                    ' The count and the slots 42 to 46 and 65 to 86 follow case 14's layout, so
                    ' both Cases can be read the same way there.
                    count = 100
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(90) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Y", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "X", "", 0, 200, 0, 0, "", 0, 0, 0)
                        ' Entry 0 of powers is the empty string and is never read, because k
                        ' starts at 1. For example, v = 1 and k = 3 gives slot 15 with
                        ' "1/sqrt(v)".
                        Dim powers() As String = {"", "1/v^2", "1/v", "1/sqrt(v)", "ln(v)", "sqrt(v)", "v", "v^2"}
                        For v As Integer = 0 To 1
                            lines(91 + v) = .BuildHeadingPanel(If(v = 0, "Powers of Y", "Powers of X"), 0, 0, 0)
                            For k As Integer = 1 To 7
                                ' Only the sixth entry, "v", passes 1 as the second argument, for
                                ' both Y and X.
                                lines(7 * v + 5 + k) = .BuildCheckBox(powers(k), If(k = 6, 1, 0), 0, 0, "", 0, 0)
                            Next
                        Next
                        .Push(150, 110)
                        lines(95) = .BuildHeadingPanel("Degrees", 0, 0, 0)
                        For k As Integer = 42 To 46
                            ' If(k < 44, "4", "0") gives Degree 1 and 2, at slots 42 and 43, the
                            ' default "4"; slots 44 to 46 get "0".
                            lines(k) = .BuildSizedButton(_ButtonType.TextBox_3, "Degree " & (k - 41) & " design (0 none, 1-6)", If(k < 44, "4", "0"), 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        Next
                        lines(96) = .BuildHeadingPanel("Designs (X is U: U U2 ...)", 0, 0, 0)
                        For k As Integer = 1 To 10
                            ' k = 1 gives 67 and 68, and k = 10 gives 85 and 86, exactly as in
                            ' case 14.
                            lines(2 * k + 65) = .BuildSizedButton(_ButtonType.TextBox_3, "Numerator " & k, "", 0, 0, 300, 0, 0, "", 0, 0, 0, 0)
                            lines(2 * k + 66) = .BuildSizedButton(_ButtonType.TextBox_3, "Denominator " & k, "", 0, 0, 300, 0, 0, "", 0, 0, 0, 0)
                        Next
                        lines(65) = .BuildButton(_ButtonType.Combo_4, "Models listed", "100", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(66) = .BuildButton(_ButtonType.Combo_4, "Limit", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                    End With
                Case 19
                    text = "Variables"
                    ' Slots 1 to 4 are written here, and slot 5, equal to count, is the index
                    ' passed to the plot command.
                    count = 5
                    ReDim lines(count)
                    calculator.Push(130, 110)
                    lines(1) = calculator.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Y variables", "", 0, 3, 400)
                    ' This Case passes six arguments to each builder, as case 11 does, while the
                    ' other Cases pass the longer forms.
                    lines(2) = calculator.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "X variables (blank: the Y variables)", "", 0, 3, 400)
                    lines(3) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Degree (1 line, 2 quadratic, 3 cubic)", "1", 0, 1, 60)
                    lines(4) = calculator.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.CurveFitManyGroups, 5, lines)
                Case 20
                    text = "Model" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Plots"
                    ' Headings use 131 to 135. The highest other slot is 129, the index passed to
                    ' the Estimates plot command.
                    count = 140
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(131) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Y", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildSizedButton(_ButtonType.TextBox_3, "Y transform (5 none)", "5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "X", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildCheckBox("Bias correction", 0, 0, 0, "", 0, 0)
                        ' Term k: its function number in cell 3k + 4, then the number added to x
                        ' (3k + 5) and the factor x is multiplied by (3k + 6).
                        For k As Integer = 1 To 10
                            ' The stride of 3 matches the three controls a term has, so k = 3
                            ' gives 13, 14 and 15, and k = 10 ends at 36, below Damping at 46.
                            ' Only term 1 defaults to function "6"; the rest default to "0".
                            lines(3 * k + 4) = .BuildButton(_ButtonType.Combo_4, "Term " & k & " function", If(k = 1, "6", "0"), 0, 0, 120, 0, 0, "", 0, 0, 0)
                            lines(3 * k + 5) = .BuildButton(_ButtonType.Combo_4, "Added", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                            lines(3 * k + 6) = .BuildButton(_ButtonType.Combo_4, "Multiplied", "1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        Next
                        ' Decrease is at 47 and increase at 48 here, the reverse of cases 13 and
                        ' 17.
                        lines(132) = .BuildHeadingPanel("Search", 0, 0, 0)
                        lines(46) = .BuildButton(_ButtonType.Combo_4, "Damping", "0.01", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(47) = .BuildButton(_ButtonType.Combo_4, "Damping decrease", "0.1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(48) = .BuildButton(_ButtonType.Combo_4, "Damping increase", "10", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(49) = .BuildButton(_ButtonType.Combo_4, "Convergence", "0.000001", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(50) = .BuildButton(_ButtonType.Combo_4, "Iterations", "500", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(133) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(54) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(56) = .BuildCheckBox("Bounds notes", 0, 0, 0, "", 0, 0)
                        lines(58) = .BuildCheckBox("Residuals", 1, 0, 0, "", 0, 0)
                        lines(53) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(52) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(134) = .BuildHeadingPanel("Storage", 0, 0, 0)
                        lines(83) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Predicted", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(84) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Residuals", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(85) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Lower limits", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(86) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Upper limits", "", 0, 200, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(135) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(55) = .BuildButton(_ButtonType.Combo_4, "Curve points", "100", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(59) = .BuildCheckBox("Fit", 0, 0, 0, "", 0, 0)
                        ' Fit, Fit with limits and Estimates all use the same subtype and differ
                        ' only in slot: 124, 72 and 128, with 125, 73 and 129 left for the
                        ' commands.
                        lines(124) = .ScatterPlotCommand(_PlotSubType.OneGroup, 125, lines)
                        lines(88) = .BuildCheckBox("Fit with limits", 0, 0, 0, "", 0, 0)
                        lines(72) = .ScatterPlotCommand(_PlotSubType.OneGroup, 73, lines)
                        lines(87) = .BuildCheckBox("Estimates", 0, 0, 0, "", 0, 0)
                        lines(128) = .ScatterPlotCommand(_PlotSubType.OneGroup, 129, lines)
                        lines(60) = .BuildCheckBox("Residuals", 0, 0, 0, "", 0, 0)
                        ' The Residuals command takes 68 and 69, and the two probability commands
                        ' take 94 and 95 and then 76 and 77. None of these overlaps the term slots
                        ' 7 to 36 or the search and reports slots.
                        lines(68) = .ScatterPlotCommand(_PlotSubType.ResidvsX, 69, lines)
                        lines(89) = .BuildCheckBox("Residual probabilities", 0, 0, 0, "", 0, 0)
                        lines(94) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 95, lines)
                        lines(90) = .BuildCheckBox("Transformed probabilities", 0, 0, 0, "", 0, 0)
                        lines(76) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 77, lines)
                    End With
            End Select
        End Sub
    End Module

End Namespace
