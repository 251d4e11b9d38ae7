' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Imports FENBEFEN.Enums

Namespace Reporting

    Module ArrayRecordParser
        ''' <summary>
        ''' Builds one procedure's panel layout into the caller's variables. text receives the tab
        ''' captions, count the upper bound of lines, and lines a fresh array in which each
        ''' control's description string lands at a fixed subscript. Other code reads those
        ''' subscripts back, so a control must keep its subscript even if its place on screen moves.
        ''' The order of the builder calls is independent of the subscripts. Cell 0 is never written
        ''' by any case here, and any subscript a case does not assign stays Nothing.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            ' recordType only selects the layout. text, count and lines are written only inside a
            ' matching Case, and calculator is called but never replaced.
            Select Case recordType
                Case 21
                    ' The captions are joined with the separator string from
                    ' StringTable.GetString(233995). In every case the number of captions equals
                    ' the number of Push calls that follow: three here, one in cases 24, 29 and
                    ' 30. Keep the two in step when changing either.
                    text = "Variables" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Plots"
                    count = 180
                    ' ReDim without Preserve drops whatever the caller's array held. With count =
                    ' 180 the valid subscripts are 0 to 180, and the highest one used here is 177.
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        ' The heading panels take the top block of subscripts, 173 to 177, while
                        ' the controls sit lower. Subscript order is not build order: Difference
                        ' (87) is built right after Alpha (89).
                        lines(173) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(85) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "First", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(86) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Second", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(174) = .BuildHeadingPanel("Tests", 0, 0, 0)
                        ' Every default reaches the builder as a string, numeric ones included, as
                        ' "95" and "0.05" here. An empty string is passed where a field has no
                        ' default.
                        lines(151) = .BuildButton(_ButtonType.Combo_4, "Confidence", "95", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(89) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(87) = .BuildButton(_ButtonType.Combo_4, "Difference", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(88) = .BuildButton(_ButtonType.Combo_4, "Quantile", "0.5", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(155) = .BuildSizedButton(_ButtonType.TextBox_3, "Alternative", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(133) = .BuildCheckBox("Randomization test", 0, 0, 0, "", 0, 0)
                        lines(134) = .BuildButton(_ButtonType.Combo_4, "Randomizations", "10000", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(175) = .BuildHeadingPanel("Bootstrap", 0, 0, 0)
                        lines(132) = .BuildCheckBox("Bootstrap", 0, 0, 0, "", 0, 0)
                        lines(135) = .BuildButton(_ButtonType.Combo_4, "Samples", "3000", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(137) = .BuildButton(_ButtonType.Combo_4, "Retries", "10", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(138) = .BuildSizedButton(_ButtonType.TextBox_3, "Percentiles", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(139) = .BuildSizedButton(_ButtonType.TextBox_3, "Limits", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(140) = .BuildSizedButton(_ButtonType.TextBox_3, "Confidence levels", "95", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        ' Second of this case's three Push calls. It comes before the Format
                        ' heading, and the third comes before the Plots heading.
                        .Push(150, 110)
                        lines(176) = .BuildHeadingPanel("Format", 0, 0, 0)
                        lines(91) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(169) = .BuildButton(_ButtonType.Combo_4, "Means", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(170) = .BuildButton(_ButtonType.Combo_4, "Deviations", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(171) = .BuildButton(_ButtonType.Combo_4, "Statistics", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(172) = .BuildButton(_ButtonType.Combo_4, "Probabilities", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(177) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(94) = .BuildCheckBox("Histogram", 0, 0, 0, "", 0, 0)
                        ' HistogramCommand receives the array itself, as re-created by the ReDim
                        ' above, together with the next subscript, 25. No line of this case fills
                        ' 25, 29, 36 or 148, the cells handed to the four plot commands, so
                        ' nothing here competes with them for those cells.
                        lines(24) = .HistogramCommand(_HistoPlotSubType.Regular, 25, lines)
                        lines(95) = .BuildCheckBox("Probability plot", 0, 0, 0, "", 0, 0)
                        lines(28) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 29, lines)
                        lines(96) = .BuildCheckBox("Scatter plot", 0, 0, 0, "", 0, 0)
                        lines(35) = .ScatterPlotCommand(_PlotSubType.DiagonalLine, 36, lines)
                        lines(97) = .BuildCheckBox("Differences", 0, 0, 0, "", 0, 0)
                        ' The same ScatterPlotCommand builds a second entry here. It is told apart
                        ' from the one at cell 35 by its sub-type (OneGroup rather than
                        ' DiagonalLine) and by the cell it gets (148 rather than 36).
                        lines(147) = .ScatterPlotCommand(_PlotSubType.OneGroup, 148, lines)
                    End With
                Case 23
                    text = "Variables" & StringTable.GetString(233995) & "Reports"
                    count = 30
                    ' count = 30 gives subscripts 0 to 30. The headings take 25 to 29, and cells
                    ' 0, 5, 7, 23, 24 and 30 are never filled in this case.
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(25) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(20) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Row label", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(21) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Second label", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(26) = .BuildHeadingPanel("Missing values", 0, 0, 0)
                        lines(3) = .BuildSizedButton(_ButtonType.TextBox_3, "Estimate (0 none, 1 means, 2 regression)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildButton(_ButtonType.Combo_4, "Iterations", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(6) = .BuildCheckBox("Store estimates", 0, 0, 0, "", 0, 0)
                        lines(22) = .BuildCheckBox("Count all rows", 0, 0, 0, "", 0, 0)
                        lines(27) = .BuildHeadingPanel("Options", 0, 0, 0)
                        lines(2) = .BuildButton(_ButtonType.Combo_4, "Values tracked", "20", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(9) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(8) = .BuildButton(_ButtonType.Combo_4, "Rows listed", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(28) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(12) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(13) = .BuildCheckBox("Normality", 1, 0, 0, "", 0, 0)
                        lines(14) = .BuildCheckBox("Missing pairs", 0, 0, 0, "", 0, 0)
                        lines(15) = .BuildCheckBox("Pair percents", 0, 0, 0, "", 0, 0)
                        lines(16) = .BuildCheckBox("Value counts", 0, 0, 0, "", 0, 0)
                        lines(17) = .BuildCheckBox("Patterns", 1, 0, 0, "", 0, 0)
                        lines(18) = .BuildCheckBox("Rows", 0, 0, 0, "", 0, 0)
                        lines(19) = .BuildCheckBox("Iterations", 0, 0, 0, "", 0, 0)
                        lines(29) = .BuildHeadingPanel("Format", 0, 0, 0)
                        lines(10) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(11) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 24
                    text = "Variables"
                    count = 5
                    ' Here count equals the highest subscript used, so cells 1 to 5 are all filled
                    ' and only cell 0 stays Nothing.
                    ReDim lines(count)
                    With calculator
                        ' Push takes (130, 110) here, (150, 110) in the multi-tab cases and (160,
                        ' 200) in the two design cases. Each pair is a literal in its own case, so
                        ' changing one case's pair leaves the others as they are.
                        .Push(130, 110)
                        ' The fully qualified FENBEFEN.Enums._ButtonType names the same enum that
                        ' the Imports line makes available as _ButtonType, so the two spellings
                        ' are interchangeable.
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence level", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Percentile method (1-5)", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildCheckBox("Stem-and-leaf plot", 1, 0, 0, "", 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 27
                    text = "Variables" & StringTable.GetString(233995) & "Reports"
                    count = 140
                    ' With count = 140 the headings use 132 to 135, and the two cells below them,
                    ' 130 and 131, hold Effects by level and Its df. A new heading cannot simply
                    ' take either of those cells.
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(132) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Response", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(3) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Factors", "", 0, 3, 400, 0, 0, "", 0, 0)
                        ' Blocks is built after Factors but is stored in cell 2, between Response
                        ' (1) and Factors (3).
                        lines(2) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Blocks", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(133) = .BuildHeadingPanel("Model", 0, 0, 0)
                        lines(7) = .BuildSizedButton(_ButtonType.TextBox_3, "Interactions (0 none, 1 two, 2 three, 3 all)", "3", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(_ButtonType.TextBox_3, "Pooled terms", "", 0, 0, 300, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildButton(_ButtonType.Combo_4, "Known variance", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(131) = .BuildButton(_ButtonType.Combo_4, "Its df", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(8) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' TextBoxSingleVarOutput_49 is the type given to every control that names
                        ' a stored column: Store scores, Predicted, Residuals and both First
                        ' column fields. The Y, X and label fields of cases 23 and 28 use
                        ' TextBoxSingleVar_5 instead.
                        lines(14) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Store scores", "", 0, 200, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(134) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(9) = .BuildCheckBox("Two-factor tables", 1, 0, 0, "", 0, 0)
                        lines(10) = .BuildCheckBox("Three-factor tables", 0, 0, 0, "", 0, 0)
                        lines(130) = .BuildCheckBox("Effects by level", 0, 0, 0, "", 0, 0)
                        lines(37) = .BuildSizedButton(_ButtonType.TextBox_3, "Level", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(12) = .BuildButton(_ButtonType.Combo_4, "Value decimals", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(13) = .BuildButton(_ButtonType.Combo_4, "Effect decimals", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(135) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(11) = .BuildCheckBox("Effect probabilities", 0, 0, 0, "", 0, 0)
                        ' As in case 21, the probability plot command gets the array and cell 25,
                        ' which nothing else in this case fills.
                        lines(24) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 25, lines)
                    End With
                Case 28
                    text = "Variables" & StringTable.GetString(233995) & "Model" & StringTable.GetString(233995) & "Reports"
                    count = 150
                    ' count = 150 puts the headings at 140 to 144. Cells 132 to 134 are plain
                    ' controls in this case, although case 27 uses the same numbers for headings,
                    ' so what a subscript holds depends on recordType.
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(140) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Y", "", 0, 200, 0, 0, "", 0, 0, 0)
                        ' X variable k in cell k + 1; its value in cell 4k + 7, its labels in 4k + 8 and 4k + 9.
                        For k As Integer = 1 To 6
                            ' Worked through: k = 1 fills cells 2, 11, 12 and 13, and k = 6 fills
                            ' 7, 31, 32 and 33. With k = 0 the label and note formulas give 8 and
                            ' 9, where the Y label and note go. Raising the loop bound to 7 would
                            ' place X7 in cell 8 and its value in cell 35, and both would then be
                            ' overwritten by the Y label and the Covariates box below.
                            lines(k + 1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "X" & k, "", 0, 200, 0, 0, "", 0, 0, 0)
                            lines(4 * k + 7) = .BuildSizedButton(_ButtonType.TextBox_3, "Value", "", 0, 0, 120, 0, 0, "", 0, 0, 0, 0)
                            lines(4 * k + 8) = .BuildSizedButton(_ButtonType.TextBox_3, "Label", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                            lines(4 * k + 9) = .BuildSizedButton(_ButtonType.TextBox_3, "Note", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        Next
                        lines(8) = .BuildSizedButton(_ButtonType.TextBox_3, "Y label", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(9) = .BuildSizedButton(_ButtonType.TextBox_3, "Y note", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(35) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Covariates", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(130) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Labels", "", 0, 3, 400, 0, 0, "", 0, 0)
                        .Push(150, 110)
                        lines(141) = .BuildHeadingPanel("Model", 0, 0, 0)
                        lines(67) = .BuildSizedButton(_ButtonType.TextBox_3, "Model", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(71) = .BuildCheckBox("Group variables", 0, 0, 0, "", 0, 0)
                        lines(69) = .BuildCheckBox("Hold linear terms", 0, 0, 0, "", 0, 0)
                        lines(70) = .BuildCheckBox("Hold higher terms", 0, 0, 0, "", 0, 0)
                        lines(10) = .BuildButton(_ButtonType.Combo_4, "Steps", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(68) = .BuildButton(_ButtonType.Combo_4, "Search limit", "10", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(72) = .BuildButton(_ButtonType.Combo_4, "Ratio", "1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(142) = .BuildHeadingPanel("Storage", 0, 0, 0)
                        lines(128) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Predicted", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(129) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Residuals", "", 0, 200, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(143) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(75) = .BuildCheckBox("Sections", 1, 0, 0, "", 0, 0)
                        lines(76) = .BuildCheckBox("Analysis", 1, 0, 0, "", 0, 0)
                        lines(77) = .BuildCheckBox("Coefficients", 1, 0, 0, "", 0, 0)
                        lines(78) = .BuildCheckBox("Optimum", 1, 0, 0, "", 0, 0)
                        lines(79) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(80) = .BuildCheckBox("Rows", 0, 0, 0, "", 0, 0)
                        lines(74) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(73) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(135) = .BuildButton(_ButtonType.Combo_4, "Value decimals", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(136) = .BuildButton(_ButtonType.Combo_4, "Test decimals", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(144) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(125) = .BuildCheckBox("Contour plot", 0, 0, 0, "", 0, 0)
                        ' The contour command gets the array and cell 85, which no other line of
                        ' this case fills. The following lines fill 132 to 134, which sit between
                        ' the storage and heading blocks.
                        lines(84) = .ContourPlotCommand(_ContourSubType.RSRegression, 85, lines)
                        lines(132) = .BuildButton(_ButtonType.Combo_4, "Horizontal X", "1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(133) = .BuildButton(_ButtonType.Combo_4, "Vertical X", "2", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(122) = .BuildButton(_ButtonType.Combo_4, "Horizontal steps", "20", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(123) = .BuildButton(_ButtonType.Combo_4, "Vertical steps", "20", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(124) = .BuildButton(_ButtonType.Combo_4, "Levels", "10", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(134) = .BuildCheckBox("Z label", 1, 0, 0, "", 0, 0)
                    End With
                Case 29
                    ' Fractional factorial design: the cells CodeTableReport.BuildTable reads.
                    text = "Design"
                    ' count equals the highest subscript, so cells 1 to 4 are all filled. The
                    ' builder calls in this case and the next pass shorter argument lists than in
                    ' the earlier cases, only the leading arguments.
                    count = 4
                    ReDim lines(count)
                    With calculator
                        .Push(160, 200)
                        ' Defaults arrive as text: "5" factors and "8" runs, and 8 is a power of 2
                        ' as the Runs label asks.
                        lines(1) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Factors", "5", 0, 0, 110)
                        lines(2) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Runs (a power of 2)", "8", 0, 0, 110)
                        lines(3) = .BuildCheckBox("Random order", 0, 0)
                        lines(4) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "First column of the design", "", 0)
                    End With
                Case 30
                    ' Response surface design: the cells PowerReport2.BuildReport reads.
                    text = "Design"
                    ' Positions differ from case 29 even for controls both cases share. Random
                    ' order is cell 3 there and cell 5 here, and the output column is cell 4 there
                    ' and cell 6 here, so a reader of one layout cannot reuse the other's
                    ' subscripts.
                    count = 6
                    ReDim lines(count)
                    With calculator
                        .Push(160, 200)
                        ' The factor count defaults to "3" here against "5" in case 29. The two
                        ' extra cells 2 and 3 hold the design kind and the axial distance, each
                        ' with a default of "0".
                        lines(1) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Factors", "3", 0, 0, 110)
                        lines(2) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Design (0 central composite, 1 Box-Behnken)", "0", 0, 0, 110)
                        lines(3) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Axial distance (0 rotatable)", "0", 0, 0, 110)
                        lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Center points", "4", 0, 0, 110)
                        lines(5) = .BuildCheckBox("Random order", 0, 0)
                        lines(6) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "First column of the design", "", 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
