' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Imports FENBEFEN.Enums

Namespace Reporting

    ''' <summary>
    ''' Fills the caller's panel description for one procedure id: a title in text, the top cell
    ''' index in count, and one built control string for each used cell of lines. The module keeps
    ''' no state of its own, so all output goes through the ByRef arguments and the calls on
    ''' calculator.
    ''' </summary>
    Module BasicRecordParser
        ''' <summary>
        ''' ReDim lines(count) gives indices 0 to count, so count is the highest cell index, not a
        ''' number of cells. ReDim without Preserve discards the caller's array. No Case assigns
        ''' index 0, and any index with no builder call stays Nothing. For example, Case 1 sets
        ''' count 3, which gives four slots with cells 1 to 3 filled.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 1
                    text = "Variables"
                    count = 3
                    ReDim lines(count)
                    With calculator
                        ' Cases 1, 3 and 4 call Push once with (130, 110). Cases 6 to 10 call it
                        ' twice, first with 200 and then with 150. Cases 2 and 5 call it three
                        ' times, once ahead of each part joined into text.
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Responses", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Factors", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 2
                    ' The title has three parts joined by the same string-table entry. The
                    ' controls below come in three runs, each opened by Push and a heading panel
                    ' with the matching name.
                    text = "Variables" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Comparisons"
                    ' Count 150 gives 151 slots. The highest cell filled is 146, so 147 to 150 and
                    ' many indices lower down stay Nothing, because cell numbers are fixed
                    ' positions, not a packed list.
                    count = 150
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        ' The heading cells sit at 142 to 146, above every control cell, even
                        ' though each is built first in its run.
                        lines(142) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Responses", "", 0, 3, 400, 0, 0, "", 0, 0)
                        ' Factor k: its variable in cell 3k - 1, its comparisons switch in cell 3k + 1.
                        For k As Integer = 1 To 10
                            ' For k = 1 the factor goes to cell 2 and its checkbox to cell 4. For
                            ' k = 10 they go to 29 and 31. Cells 3, 6, ..., 30 are never filled. A
                            ' start at k = 0 would index -1, and cell 1 already holds the
                            ' responses box.
                            lines(3 * k - 1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Factor " & k, "", 0, 200, 0, 0, "", 0, 0, 0)
                            lines(3 * k + 1) = .BuildCheckBox("Compare means", 0, 0, 0, "", 0, 0)
                        Next
                        ' The covariates box jumps to cell 130, past the loop's range and past the
                        ' report cells in the 70s to 90s.
                        lines(130) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Covariates", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(143) = .BuildHeadingPanel("Model", 0, 0, 0)
                        ' The label lists codes 0 to 5, and code 5 goes with the custom model text
                        ' in cell 132 below. Parse only supplies the default 0 and does not check
                        ' the value.
                        lines(131) = .BuildSizedButton(_ButtonType.TextBox_3, "Terms (0 all, 1-4 largest order, 5 custom)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(132) = .BuildSizedButton(_ButtonType.TextBox_3, "Custom model", "", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                        lines(133) = .BuildCheckBox("Write model only", 0, 0, 0, "", 0, 0)
                        ' This alpha (cell 73) and the comparisons alpha (cell 89) are separate
                        ' cells that share a label and default.
                        lines(73) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' This second Push opens the run for the Reports part of the title.
                        .Push(150, 110)
                        lines(144) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(77) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(78) = .BuildCheckBox("Analysis of variance", 1, 0, 0, "", 0, 0)
                        lines(80) = .BuildCheckBox("Effects", 1, 0, 0, "", 0, 0)
                        lines(81) = .BuildCheckBox("Means", 1, 0, 0, "", 0, 0)
                        lines(93) = .BuildCheckBox("Means plots", 0, 0, 0, "", 0, 0)
                        lines(145) = .BuildHeadingPanel("Format", 0, 0, 0)
                        lines(74) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(75) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' This third Push opens the run for the Comparisons part of the title.
                        .Push(150, 110)
                        lines(146) = .BuildHeadingPanel("Comparisons", 0, 0, 0)
                        lines(89) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(134) = .BuildButton(_ButtonType.Combo_4, "Repeats", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' The methods are listed in label order, but their cells are not. Methods
                        ' 1 to 7 sit at 84, 86, 85, 88, 87, 83 and 82, so a reader must go by
                        ' index, not by position in this list.
                        lines(84) = .BuildCheckBox("Method 1", 0, 0, 0, "", 0, 0)
                        lines(86) = .BuildCheckBox("Method 2", 0, 0, 0, "", 0, 0)
                        lines(85) = .BuildCheckBox("Method 3", 0, 0, 0, "", 0, 0)
                        lines(88) = .BuildCheckBox("Method 4", 0, 0, 0, "", 0, 0)
                        lines(87) = .BuildCheckBox("Method 5", 0, 0, 0, "", 0, 0)
                        lines(83) = .BuildCheckBox("Method 6", 0, 0, 0, "", 0, 0)
                        lines(82) = .BuildCheckBox("Method 7", 0, 0, 0, "", 0, 0)
                        ' Methods 20 to 25 use cells 136, 135, 137, 138, 140 and 141. Cell 139 is
                        ' not assigned in this Case.
                        lines(136) = .BuildCheckBox("Method 20", 0, 0, 0, "", 0, 0)
                        lines(135) = .BuildCheckBox("Method 21", 0, 0, 0, "", 0, 0)
                        lines(137) = .BuildCheckBox("Method 22", 0, 0, 0, "", 0, 0)
                        lines(138) = .BuildCheckBox("Method 23", 0, 0, 0, "", 0, 0)
                        lines(140) = .BuildCheckBox("Method 24", 0, 0, 0, "", 0, 0)
                        lines(141) = .BuildCheckBox("Method 25", 0, 0, 0, "", 0, 0)
                    End With
                Case 3
                    text = "Variables"
                    ' Count 4 gives slots 0 to 4, and cells 1 to 4 are all filled.
                    count = 4
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Factors", "", 0, 3, 400, 0, 0, "", 0, 0)
                        ' Here the single-variable control gets width 400, while Cases 2 and 5
                        ' pass 200 in the same argument position.
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Model order", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 4
                    text = "Variables"
                    count = 3
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Responses", "", 0, 3, 400, 0, 0, "", 0, 0)
                        ' The shape matches Case 1, except that cell 2 holds a single-variable
                        ' control instead of a multi-variable box.
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Factor", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 5
                    text = "Variables" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Comparisons"
                    ' Count 133 matches the highest filled cell, the last storage checkbox.
                    ' Headings sit at 100 to 106, and cells such as 3 to 7, 9, 11 and 49 stay
                    ' Nothing.
                    count = 133
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(100) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Responses", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Factor", "", 0, 200, 0, 0, "", 0, 0, 0)
                        ' The checkbox at cell 48 and the columns box at cell 50 are built
                        ' together, with cell 49 skipped between them.
                        lines(48) = .BuildCheckBox("Columns as groups", 0, 0, 0, "", 0, 0)
                        lines(50) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Columns", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(101) = .BuildHeadingPanel("Options", 0, 0, 0)
                        lines(8) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(121) = .BuildButton(_ButtonType.Combo_4, "Normality alpha", "0.2", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(10) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(106) = .BuildHeadingPanel("Storage", 0, 0, 0)
                        ' Storage uses the output form of the single-variable type, unlike the
                        ' input controls in cells 1 and 2.
                        lines(131) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "First column", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(132) = .BuildCheckBox("Residuals", 0, 0, 0, "", 0, 0)
                        lines(133) = .BuildCheckBox("Group means", 0, 0, 0, "", 0, 0)
                        ' The second Push opens the Reports run, which also holds the Decimals and
                        ' Plots headings.
                        .Push(150, 110)
                        lines(102) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(12) = .BuildCheckBox("Assumptions", 1, 0, 0, "", 0, 0)
                        lines(13) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(14) = .BuildCheckBox("Analysis of variance", 1, 0, 0, "", 0, 0)
                        ' Group statistics takes cell 127, inside the 122 to 129 range that the
                        ' Decimals combos below otherwise occupy.
                        lines(127) = .BuildCheckBox("Group statistics", 1, 0, 0, "", 0, 0)
                        lines(15) = .BuildCheckBox("Group tests", 1, 0, 0, "", 0, 0)
                        lines(16) = .BuildCheckBox("Kruskal-Wallis", 1, 0, 0, "", 0, 0)
                        lines(23) = .BuildCheckBox("Difference matrix", 0, 0, 0, "", 0, 0)
                        lines(103) = .BuildHeadingPanel("Decimals", 0, 0, 0)
                        ' The Decimals combos fill 122 to 126 and then 128 and 129, skipping 127,
                        ' which the Group statistics checkbox already holds.
                        lines(122) = .BuildButton(_ButtonType.Combo_4, "Means", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(123) = .BuildButton(_ButtonType.Combo_4, "Deviations", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(124) = .BuildButton(_ButtonType.Combo_4, "Probabilities", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(125) = .BuildButton(_ButtonType.Combo_4, "Statistics", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(126) = .BuildButton(_ButtonType.Combo_4, "Ranks", "2", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(128) = .BuildButton(_ButtonType.Combo_4, "Degrees of freedom", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' This alpha, with default "2", is a cell of the Decimals group. It is
                        ' separate from the alpha at cell 8 and the one at cell 27.
                        lines(129) = .BuildButton(_ButtonType.Combo_4, "Alpha", "2", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(104) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(18) = .BuildCheckBox("Means plot", 0, 0, 0, "", 0, 0)
                        lines(17) = .BuildCheckBox("Box plots", 0, 0, 0, "", 0, 0)
                        .Push(150, 110)
                        lines(105) = .BuildHeadingPanel("Comparisons", 0, 0, 0)
                        lines(27) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' Methods 1 to 7 use 21, 24, 22, 26, 25, 20 and 19. These indices differ
                        ' from Case 2's, so the two layouts cannot share a cell map.
                        lines(21) = .BuildCheckBox("Method 1", 0, 0, 0, "", 0, 0)
                        lines(24) = .BuildCheckBox("Method 2", 0, 0, 0, "", 0, 0)
                        lines(22) = .BuildCheckBox("Method 3", 0, 0, 0, "", 0, 0)
                        lines(26) = .BuildCheckBox("Method 4", 0, 0, 0, "", 0, 0)
                        lines(25) = .BuildCheckBox("Method 5", 0, 0, 0, "", 0, 0)
                        lines(20) = .BuildCheckBox("Method 6", 0, 0, 0, "", 0, 0)
                        lines(19) = .BuildCheckBox("Method 7", 0, 0, 0, "", 0, 0)
                        ' Methods 20 to 26 use 82, 81, 83, 84, 86, 87 and 88. Cell 85 is not
                        ' assigned here.
                        lines(82) = .BuildCheckBox("Method 20", 0, 0, 0, "", 0, 0)
                        lines(81) = .BuildCheckBox("Method 21", 0, 0, 0, "", 0, 0)
                        lines(83) = .BuildCheckBox("Method 22", 0, 0, 0, "", 0, 0)
                        lines(84) = .BuildCheckBox("Method 23", 0, 0, 0, "", 0, 0)
                        lines(86) = .BuildCheckBox("Method 24", 0, 0, 0, "", 0, 0)
                        lines(87) = .BuildCheckBox("Method 25", 0, 0, 0, "", 0, 0)
                        lines(88) = .BuildCheckBox("Method 26", 0, 0, 0, "", 0, 0)
                    End With
                Case 6
                    ' Hierarchical clustering: the cells DendrogramBuilder reads.
                    text = "Variables"
                    ' Count 13 gives slots 0 to 13, and cells 1 to 13 are all filled, counting the
                    ' command cell 11 and cell 12.
                    count = 13
                    ReDim lines(count)
                    With calculator
                        .Push(200, 110)
                        lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Row labels", "", 0, 200, 0, 0, "", 0, 0, 0)
                        ' The sub-heading takes the top cell, 13, but is built just ahead of the
                        ' linkage box in cell 3. The codes 0 to 6 appear only in its text, and
                        ' Parse does not check the box's value.
                        lines(13) = .BuildSubHeadingPanel("Linkage: 0 single, 1 complete, 2 simple average, 3 group average, 4 median, 5 centroid, 6 Ward", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(_ButtonType.TextBox_3, "Linkage", "3", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(_ButtonType.TextBox_3, "Distance (0 Euclidean, 1 Manhattan)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildCheckBox("Scale by standard deviation", 1, 0, 0, "", 0, 0)
                        lines(6) = .BuildButton(_ButtonType.Combo_4, "Clusters", "3", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        lines(9) = .BuildButton(_ButtonType.Combo_4, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        ' This checkbox shares the label "Linkage" with the text box in cell 3,
                        ' but it is a separate cell.
                        lines(7) = .BuildCheckBox("Linkage", 1, 0, 0, "", 0, 0)
                        lines(8) = .BuildCheckBox("Cluster membership", 1, 0, 0, "", 0, 0)
                        lines(10) = .BuildCheckBox("Dendrogram", 1, 0, 0, "", 0, 0)
                        ' The lines array itself is passed in along with 12, so cells 1 to 10 and
                        ' 13 are already built when this call runs. Cell 12 is not assigned by
                        ' Parse itself.
                        lines(11) = .BuildButtonCommand(_ButtonType.ButtonDendrogram_83, 12, lines)
                    End With
                Case 7
                    ' Fuzzy clustering: the cells ClusterAnalysis reads.
                    text = "Variables"
                    ' Decimals goes to the top cell, 10, and is built before the second Push.
                    ' Cells 8 and 9 are built after it, so call order and index order differ.
                    count = 10
                    ReDim lines(count)
                    With calculator
                        .Push(200, 110)
                        lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Row labels", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildButton(_ButtonType.Combo_4, "Clusters", "2", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildButton(_ButtonType.Combo_4, "Fuzzifier", "2", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        lines(5) = .BuildButton(_ButtonType.Combo_4, "Maximum iterations", "100", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        ' The tolerance default is passed as the text "0.000001", like every other
                        ' default here.
                        lines(6) = .BuildButton(_ButtonType.Combo_4, "Tolerance", "0.000001", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        lines(7) = .BuildCheckBox("Scale by standard deviation", 1, 0, 0, "", 0, 0)
                        lines(10) = .BuildButton(_ButtonType.Combo_4, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(8) = .BuildCheckBox("Cluster centres", 1, 0, 0, "", 0, 0)
                        lines(9) = .BuildCheckBox("Memberships", 1, 0, 0, "", 0, 0)
                    End With
                Case 8
                    ' K-means clustering: the cells ReportBuilder17 reads.
                    text = "Variables"
                    ' Count 8 holds the Decimals combo at cell 8, built before the second Push.
                    ' The two report checkboxes at 6 and 7 follow that Push.
                    count = 8
                    ReDim lines(count)
                    With calculator
                        .Push(200, 110)
                        lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Row labels", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildButton(_ButtonType.Combo_4, "Clusters", "3", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildButton(_ButtonType.Combo_4, "Maximum iterations", "20", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        lines(5) = .BuildCheckBox("Scale by standard deviation", 1, 0, 0, "", 0, 0)
                        lines(8) = .BuildButton(_ButtonType.Combo_4, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(6) = .BuildCheckBox("Cluster means", 1, 0, 0, "", 0, 0)
                        lines(7) = .BuildCheckBox("Cluster membership", 1, 0, 0, "", 0, 0)
                    End With
                Case 9
                    ' Medoid partitioning: the cells ProportionTestReport reads.
                    text = "Variables"
                    ' The layout matches Case 8 in cell use, but cell 4 holds a sized distance
                    ' text box instead of an iteration combo.
                    count = 8
                    ReDim lines(count)
                    With calculator
                        .Push(200, 110)
                        lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Row labels", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildButton(_ButtonType.Combo_4, "Clusters", "2", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        ' The distance label lists codes 0 and 1, the same text Case 6 uses in its
                        ' cell 4.
                        lines(4) = .BuildSizedButton(_ButtonType.TextBox_3, "Distance (0 Euclidean, 1 Manhattan)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildCheckBox("Scale by standard deviation", 1, 0, 0, "", 0, 0)
                        lines(8) = .BuildButton(_ButtonType.Combo_4, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(6) = .BuildCheckBox("Medoids", 1, 0, 0, "", 0, 0)
                        lines(7) = .BuildCheckBox("Cluster membership", 1, 0, 0, "", 0, 0)
                    End With
                Case 10
                    ' Regression clustering: the cells SplineSolver reads.
                    text = "Variables"
                    ' Count 8 again puts Decimals at the top cell, with the two report checkboxes
                    ' at 6 and 7 after the second Push.
                    count = 8
                    ReDim lines(count)
                    With calculator
                        .Push(200, 110)
                        ' Here cell 1 is a single-variable control and the multi-variable box
                        ' moves to cell 2, the reverse of Cases 6 to 9. Row labels shift to cell 3
                        ' as a result.
                        lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Y variable", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "X variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(3) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Row labels", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildButton(_ButtonType.Combo_4, "Clusters", "2", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        lines(5) = .BuildButton(_ButtonType.Combo_4, "Maximum iterations", "50", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        lines(8) = .BuildButton(_ButtonType.Combo_4, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        ' These checkboxes pass 1 as the second argument, as all the report
                        ' checkboxes in Cases 6 to 10 do.
                        lines(6) = .BuildCheckBox("Cluster regressions", 1, 0, 0, "", 0, 0)
                        lines(7) = .BuildCheckBox("Cluster membership", 1, 0, 0, "", 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
