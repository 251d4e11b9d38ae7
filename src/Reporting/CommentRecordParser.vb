' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Imports FENBEFEN.Enums

Namespace Reporting

    ''' <summary>
    ''' Keeps the panel layouts as one Select Case on the procedure id, plus BuildMetaAnalysis for
    ''' the meta-analysis panels that share one shape. Every layout comes back only through the
    ''' ByRef arguments.
    ''' </summary>
    Module CommentRecordParser
        ''' <summary>
        ''' Results come back through text, count and lines, and calculator supplies the builder
        ''' calls, each of which returns the string stored in one cell. An id with no Case here, 181
        ''' included, returns with every argument as it came in. Within a case the calls follow the
        ''' heading groups, while the cell that takes each result is fixed by its index, so
        ''' reordering calls does not move a setting to another cell.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 171
                    ' Three names, matching the three Push calls in this case, with StringTable
                    ' entry 233995 between each pair.
                    text = "Model" & StringTable.GetString(233995) & "Search" & StringTable.GetString(233995) & "Reports"
                    count = 420
                    ' ReDim gives indexes 0 to count and drops whatever lines held before. Index 0
                    ' is never written, and count must be at least the highest index written (here
                    ' heading cell 420), or the assignment throws IndexOutOfRangeException. Cells
                    ' never written, such as 360 and 370 to 380, stay Nothing.
                    ReDim lines(count)
                    With calculator
                        ' Push gets the pair (150, 110) here and again before each of the two
                        ' later blocks.
                        .Push(150, 110)
                        ' Headings in this case take the top cells 413 to 420, above every setting
                        ' cell, so the setting cells below 413 are numbered without gaps for
                        ' headings.
                        lines(413) = .BuildHeadingPanel("Model", 0, 0, 0)
                        lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Value", "", 0, 200, 0, 0, "", 0, 0, 0)
                        ' Term k: its group in cell 4k - 2, its variables in 4k - 1, its type in 4k and
                        ' its lower, start and upper values in 4k + 1.
                        For k As Integer = 1 To 86
                            ' The loop fills cells 2 to 345 with no gap. Term 1 uses 2 to 5, term
                            ' 2 uses 6 to 9 and term 86 uses 342 to 345, so the option cells start
                            ' at 346. More than 86 terms would write into 346 onward, and the
                            ' compass settings assigned after the loop would then replace those
                            ' term cells.
                            lines(4 * k - 2) = .BuildButton(_ButtonType.Combo_4, "Term " & k & " group", "0", 0, 0, 60, 0, 0, "", 0, 0, 0)
                            lines(4 * k - 1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Variables", "", 0, 200, 0, 0, "", 0, 0, 0)
                            lines(4 * k) = .BuildButton(_ButtonType.Combo_4, "Type", "0", 0, 0, 60, 0, 0, "", 0, 0, 0)
                            lines(4 * k + 1) = .BuildSizedButton(_ButtonType.TextBox_3, "Lower start upper", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        Next
                        lines(414) = .BuildHeadingPanel("Group names", 0, 0, 0)
                        ' Starting k at 0 gives cells 386 for group 0 through 400 for group 14,
                        ' fifteen in all, between storage cell 384 and annealing cell 403.
                        For k As Integer = 0 To 14
                            lines(386 + k) = .BuildSizedButton(_ButtonType.TextBox_3, "Group " & k, "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        Next
                        lines(415) = .BuildHeadingPanel("Default bounds", 0, 0, 0)
                        ' Default bounds for types 0, 1 and 2 sit in 366 to 368, next to the ratio
                        ' limit in 365 and before the corrections cell at 369.
                        lines(366) = .BuildSizedButton(_ButtonType.TextBox_3, "Type 0", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(367) = .BuildSizedButton(_ButtonType.TextBox_3, "Type 1", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(368) = .BuildSizedButton(_ButtonType.TextBox_3, "Type 2", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        ' Second Push, for the search settings that match the second name in text.
                        .Push(150, 110)
                        lines(416) = .BuildHeadingPanel("Compass search", 0, 0, 0)
                        ' Compass settings fill 346 to 350 in index order, and corrections sit
                        ' apart at 369.
                        lines(346) = .BuildButton(_ButtonType.Combo_4, "Width", "0.1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(347) = .BuildButton(_ButtonType.Combo_4, "Width factor", "0.5", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(348) = .BuildButton(_ButtonType.Combo_4, "Smallest width", "0.00000001", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(349) = .BuildButton(_ButtonType.Combo_4, "Largest change", "0.001", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(350) = .BuildButton(_ButtonType.Combo_4, "Evaluations", "100000", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(369) = .BuildButton(_ButtonType.Combo_4, "Corrections", "1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' Annealing cells run from 403 to 412 with 408 left unset, and the seed
                        ' sits apart at 381.
                        lines(417) = .BuildHeadingPanel("Annealing", 0, 0, 0)
                        lines(403) = .BuildButton(_ButtonType.Combo_4, "Restarts", "1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(404) = .BuildButton(_ButtonType.Combo_4, "Cycles", "1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(405) = .BuildButton(_ButtonType.Combo_4, "Cooling", "0.5", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(406) = .BuildButton(_ButtonType.Combo_4, "Start temperature", "0.000001", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(407) = .BuildButton(_ButtonType.Combo_4, "End temperature", "0.0000001", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(409) = .BuildButton(_ButtonType.Combo_4, "Criterion", "1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(410) = .BuildButton(_ButtonType.Combo_4, "Target", "0.0001", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(411) = .BuildButton(_ButtonType.Combo_4, "Other target", "0.0001", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(412) = .BuildButton(_ButtonType.Combo_4, "Percent within", "5", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(381) = .BuildButton(_ButtonType.Combo_4, "Seed", "1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' Third Push, for the report, plot and storage settings that match the
                        ' third name in text.
                        .Push(150, 110)
                        lines(418) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        ' Report and plot cells 351 to 365 are written out of index order, and in
                        ' this block the check boxes pass 1 or 0 as their second argument: 1 for
                        ' summary, search, equal group terms, notes, estimates, footnotes and full
                        ' precision, 0 for trend and the plots.
                        lines(361) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(355) = .BuildCheckBox("Search", 1, 0, 0, "", 0, 0)
                        lines(356) = .BuildCheckBox("Equal group terms", 1, 0, 0, "", 0, 0)
                        lines(357) = .BuildCheckBox("Notes", 1, 0, 0, "", 0, 0)
                        lines(358) = .BuildCheckBox("Estimates", 1, 0, 0, "", 0, 0)
                        lines(359) = .BuildCheckBox("Footnotes", 1, 0, 0, "", 0, 0)
                        lines(351) = .BuildCheckBox("Trend", 0, 0, 0, "", 0, 0)
                        lines(365) = .BuildButton(_ButtonType.Combo_4, "Ratio limit", "5", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(353) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(352) = .BuildButton(_ButtonType.Combo_4, "Value decimals", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(354) = .BuildButton(_ButtonType.Combo_4, "Number decimals", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(419) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(362) = .BuildCheckBox("Predicted by actual", 0, 0, 0, "", 0, 0)
                        lines(364) = .BuildCheckBox("Ratio by actual", 0, 0, 0, "", 0, 0)
                        lines(363) = .BuildCheckBox("Ratio by predicted", 0, 0, 0, "", 0, 0)
                        lines(420) = .BuildHeadingPanel("Storage", 0, 0, 0)
                        ' Storage cells 382 to 384 use the output text box type. The input
                        ' variable cells (1 and the term variable cells) use TextBoxSingleVar_5.
                        lines(382) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Predicted", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(383) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "First group", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(384) = .BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, "Other groups", "", 0, 200, 0, 0, "", 0, 0, 0)
                    End With
                Case 172
                    ' Two names, one for each of the two Push calls in this case.
                    text = "Data" & StringTable.GetString(233995) & "Reports"
                    count = 50
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        ' Headings sit at 46 to 48, above the setting cells, which run no higher
                        ' than 45. Cells 49 and 50 are never written and stay Nothing.
                        lines(46) = .BuildHeadingPanel("Counts", 0, 0, 0)
                        ' The calls go row by row while the cells run down columns: 1 and 2 are
                        ' column 1, and 3 and 4 are column 2. So cell 2 holds row 2, column 1.
                        lines(1) = .BuildSizedButton(_ButtonType.TextBox_3, "Row 1, column 1", "", 0, 0, 120, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(_ButtonType.TextBox_3, "Row 1, column 2", "", 0, 0, 120, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildSizedButton(_ButtonType.TextBox_3, "Row 2, column 1", "", 0, 0, 120, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(_ButtonType.TextBox_3, "Row 2, column 2", "", 0, 0, 120, 0, 0, "", 0, 0, 0, 0)
                        lines(47) = .BuildHeadingPanel("Options", 0, 0, 0)
                        lines(5) = .BuildButton(_ButtonType.Combo_4, "Confidence", "95", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' Cell 41 is the prevalence check box and cell 42 its value, default 0.1.
                        lines(41) = .BuildCheckBox("Use prevalence", 0, 0, 0, "", 0, 0)
                        lines(42) = .BuildButton(_ButtonType.Combo_4, "Prevalence", "0.1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' Limit cells 43 to 45 each default to "0" and use a narrower 110 where
                        ' the counts use 120.
                        lines(43) = .BuildSizedButton(_ButtonType.TextBox_3, "Proportion limits", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(44) = .BuildSizedButton(_ButtonType.TextBox_3, "Ratio limits", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(45) = .BuildSizedButton(_ButtonType.TextBox_3, "Odds ratio limits", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        .Push(150, 110)
                        lines(48) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        ' Report choices sit at 34 to 39 with 38 unset. The decimals setting at 7
                        ' comes last in the calls though its cell is low.
                        lines(34) = .BuildCheckBox("Counts", 1, 0, 0, "", 0, 0)
                        lines(35) = .BuildCheckBox("Table proportions", 1, 0, 0, "", 0, 0)
                        lines(36) = .BuildCheckBox("Row proportions", 0, 0, 0, "", 0, 0)
                        lines(37) = .BuildCheckBox("Column proportions", 0, 0, 0, "", 0, 0)
                        lines(39) = .BuildCheckBox("Statistics", 1, 0, 0, "", 0, 0)
                        lines(7) = .BuildButton(_ButtonType.Combo_4, "Decimals", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                    End With
                Case 173
                    ' One name, matching the single Push below.
                    text = "Counts"
                    count = 12
                    ReDim lines(count)
                    With calculator
                        ' Cells 1 to 12 are written in index order with no headings. The first
                        ' eight hold the two samples' counts, four each, in the same order: true
                        ' positives, false negatives, false positives, true negatives.
                        .Push(130, 110)
                        ' FENBEFEN.Enums._ButtonType names the same enum that the Imports line
                        ' makes reachable as _ButtonType elsewhere in the file.
                        lines(1) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 1 true positives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 1 false negatives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 1 false positives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 1 true negatives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 2 true positives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 2 false negatives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(7) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 2 false positives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(8) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sample 2 true negatives", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(9) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence level", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(10) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Margin", "0.1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The default, 19, is one of the three codes the label lists.
                        lines(11) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Limits (0 Wald, 8 score, 19 Newcombe)", "19", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(12) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 174
                    ' Same names and same two-Push shape as case 172, but this panel's cell
                    ' numbers differ.
                    text = "Data" & StringTable.GetString(233995) & "Reports"
                    count = 20
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(15) = .BuildHeadingPanel("Pairs", 0, 0, 0)
                        ' As in case 172, the calls run row by row and the cells run down columns:
                        ' first only is cell 3 and second only is cell 2.
                        lines(1) = .BuildSizedButton(_ButtonType.TextBox_3, "Both positive", "", 0, 0, 120, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildSizedButton(_ButtonType.TextBox_3, "First only", "", 0, 0, 120, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildSizedButton(_ButtonType.TextBox_3, "Second only", "", 0, 0, 120, 0, 0, "", 0, 0, 0, 0)
                        lines(4) = .BuildSizedButton(_ButtonType.TextBox_3, "Both negative", "", 0, 0, 120, 0, 0, "", 0, 0, 0, 0)
                        lines(16) = .BuildHeadingPanel("Options", 0, 0, 0)
                        ' Option cells 6 to 13 are written out of index order. Cells 5 and 14 are
                        ' not written, and 18 to 20 lie above the last heading and stay Nothing.
                        lines(8) = .BuildButton(_ButtonType.Combo_4, "Interval alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(9) = .BuildButton(_ButtonType.Combo_4, "Test alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(12) = .BuildButton(_ButtonType.Combo_4, "Difference margin", "0.1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(13) = .BuildButton(_ButtonType.Combo_4, "Ratio margin", "1.25", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(6) = .BuildSizedButton(_ButtonType.TextBox_3, "Statistic", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(7) = .BuildSizedButton(_ButtonType.TextBox_3, "Limits", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        .Push(150, 110)
                        lines(17) = .BuildHeadingPanel("Decimals", 0, 0, 0)
                        lines(10) = .BuildButton(_ButtonType.Combo_4, "Values", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(11) = .BuildButton(_ButtonType.Combo_4, "Probabilities", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                    End With
                Case 175
                    text = "Variables"
                    ' Cells 1 to 6 are written in index order: four variable cells, then two text
                    ' boxes. The variable cells pass 400 where the other cases' variable cells
                    ' pass 200.
                    count = 6
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Units with the condition", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Of them positive", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Units without it", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Of them negative", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(5) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence level", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(6) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                Case 176
                    ' This case sets nothing itself. It passes text, count, lines and calculator
                    ' on to PlotLayouts.BoxPlotPanel, along with the histogram button type and two
                    ' False flags.
                    PlotLayouts.BoxPlotPanel(FENBEFEN.Enums._ButtonType.ButtonHistogram1_81, False, False, text, count, lines, calculator)
                Case 177
                    ' General curve fit: the cells FitReportBuilder reads, those it shares with the
                    ' Michaelis-Menten fit (306) in the same cells.
                    text = "Model" & StringTable.GetString(233995) & "Parameters" & StringTable.GetString(233995) & "Reports"
                    ' count is 140 because heading cell 140, for parameter J, is the highest index
                    ' written.
                    count = 140
                    ReDim lines(count)
                    With calculator
                        ' This pair, (220, 200), differs from the (150, 110) and (130, 110) pairs
                        ' the other cases push first.
                        .Push(220, 200)
                        ' Y and X take cells 1 and 3 with 2 unset, and the group variable sits far
                        ' off at 92.
                        lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Y", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "X", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(92) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 200, 0, 0, "", 0, 0, 0)
                        ' Cell 31 chooses the model, 0 meaning the formula in cell 32. The
                        ' formula's default uses parameters A and B, which are two of the ten set
                        ' up in the loop below.
                        lines(31) = .BuildSizedButton(_ButtonType.TextBox_3, "Model (0 formula, 1-39 built in)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(32) = .BuildSizedButton(_ButtonType.TextBox_3, "Formula (in X and A-J)", "A + B * X", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                        ' These calls use a six-argument BuildButton, and the check boxes below
                        ' use a three-argument BuildCheckBox, where the other cases pass the
                        ' longer argument lists.
                        lines(20) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 110)
                        lines(15) = .BuildButton(_ButtonType.Combo_4, "Maximum iterations", "100", 0, 0, 110)
                        lines(16) = .BuildButton(_ButtonType.Combo_4, "Convergence", "0.00000001", 0, 0, 110)
                        lines(11) = .BuildButton(_ButtonType.Combo_4, "Lambda", "0.04", 0, 0, 110)
                        lines(12) = .BuildButton(_ButtonType.Combo_4, "Lambda increase", "10", 0, 0, 110)
                        lines(13) = .BuildButton(_ButtonType.Combo_4, "Lambda decrease", "0.1", 0, 0, 110)
                        .Push(110, 110)
                        ' For parameter j the heading goes in 130 + j, start in 100 + j, lower
                        ' bound in 110 + j and upper bound in 120 + j, and Chr(64 + j) gives the
                        ' letters A to J. For example, j = 3 gives heading "C" at 133, start at
                        ' 103, lower at 113 and upper at 123.
                        For j As Integer = 1 To 10
                            lines(130 + j) = .BuildHeadingPanel(Chr(64 + j), 0, 0, 0)
                            lines(100 + j) = .BuildSizedButton(_ButtonType.TextBox_3, "Start", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                            lines(110 + j) = .BuildSizedButton(_ButtonType.TextBox_3, "Lower bound", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                            lines(120 + j) = .BuildSizedButton(_ButtonType.TextBox_3, "Upper bound", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        Next
                        .Push(110, 110)
                        ' Report choices take cells 5, 10 and 22 to 25. Iterations, estimates,
                        ' analysis of variance and function plot pass 1; correlations and
                        ' residuals pass 0.
                        lines(22) = .BuildCheckBox("Iterations", 1, 0)
                        lines(5) = .BuildCheckBox("Estimates", 1, 0)
                        lines(10) = .BuildCheckBox("Analysis of variance", 1, 0)
                        lines(23) = .BuildCheckBox("Correlations", 0, 0)
                        lines(24) = .BuildCheckBox("Residuals", 0, 0)
                        lines(25) = .BuildCheckBox("Function plot", 1, 0)
                    End With
                Case 178, 179
                    ' The meta-analyses of independent (178) and paired (179) proportions read one
                    ' cell set: the four count columns of each study, then their options.
                    text = "Variables" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Plots"
                    ' count is 160 because the last heading cell, Other plots, is 160.
                    count = 160
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        ' Headings take 155 to 160, the top of the array, above every setting and
                        ' plot cell.
                        lines(155) = .BuildHeadingPanel("Studies", 0, 0, 0)
                        ' Only the labels of cells 1 to 4 depend on the id. The cells themselves
                        ' are the same, so cells 1 to 4 are the four count columns for either id.
                        If recordType = 178 Then
                            lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Events 1", "", 0, 200, 0, 0, "", 0, 0, 0)
                            lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Non-events 1", "", 0, 200, 0, 0, "", 0, 0, 0)
                            lines(3) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Events 2", "", 0, 200, 0, 0, "", 0, 0, 0)
                            lines(4) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Non-events 2", "", 0, 200, 0, 0, "", 0, 0, 0)
                        Else
                            lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Both yes", "", 0, 200, 0, 0, "", 0, 0, 0)
                            lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "First yes only", "", 0, 200, 0, 0, "", 0, 0, 0)
                            lines(3) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Second yes only", "", 0, 200, 0, 0, "", 0, 0, 0)
                            lines(4) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Both no", "", 0, 200, 0, 0, "", 0, 0, 0)
                        End If
                        ' Study labels in 5 and subgroups in 6 are the same for both ids.
                        lines(5) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Study labels", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(6) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Subgroups", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(156) = .BuildHeadingPanel("Options", 0, 0, 0)
                        ' Alpha sits in 12 and interval width in 7, default "0".
                        lines(12) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(7) = .BuildButton(_ButtonType.Combo_4, "Interval width", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(83) = .BuildCheckBox("Continuity correction", 0, 0, 0, "", 0, 0)
                        lines(44) = .BuildCheckBox("Combine rows", 0, 0, 0, "", 0, 0)
                        .Push(150, 110)
                        lines(157) = .BuildHeadingPanel("Measures", 0, 0, 0)
                        ' Measure choices take cells 18 to 20, each passing 1.
                        lines(18) = .BuildCheckBox("Odds ratio", 1, 0, 0, "", 0, 0)
                        lines(19) = .BuildCheckBox("Risk ratio", 1, 0, 0, "", 0, 0)
                        lines(20) = .BuildCheckBox("Risk difference", 1, 0, 0, "", 0, 0)
                        lines(158) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        lines(16) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(13) = .BuildCheckBox("Study tables", 1, 0, 0, "", 0, 0)
                        lines(17) = .BuildCheckBox("Limits", 1, 0, 0, "", 0, 0)
                        lines(87) = .BuildCheckBox("Weights", 0, 0, 0, "", 0, 0)
                        lines(127) = .BuildCheckBox("Weight column", 0, 0, 0, "", 0, 0)
                        lines(21) = .BuildCheckBox("Subgroup weights", 0, 0, 0, "", 0, 0)
                        lines(22) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(84) = .BuildButton(_ButtonType.Combo_4, "Count decimals", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(85) = .BuildButton(_ButtonType.Combo_4, "Proportion decimals", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(86) = .BuildButton(_ButtonType.Combo_4, "Estimate decimals", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        .Push(150, 110)
                        lines(159) = .BuildHeadingPanel("Forest plots", 0, 0, 0)
                        ' Forest plot choices take 9, 10, 14 and 15, each passing 0.
                        lines(9) = .BuildCheckBox("Studies", 0, 0, 0, "", 0, 0)
                        lines(10) = .BuildCheckBox("Studies and total", 0, 0, 0, "", 0, 0)
                        lines(14) = .BuildCheckBox("Subgroups", 0, 0, 0, "", 0, 0)
                        lines(15) = .BuildCheckBox("Subgroups and total", 0, 0, 0, "", 0, 0)
                        ' Each plot command gets its own cell's next index and the lines array: 71
                        ' with 72, 151 with 152, 153 with 154. This case writes nothing else to
                        ' 72, 152 or 154.
                        lines(71) = .ForestPlotCommand(_ForestSubType.PropsOR, 72, lines)
                        lines(151) = .ForestPlotCommand(_ForestSubType.PropsRR, 152, lines)
                        lines(153) = .ForestPlotCommand(_ForestSubType.PropsRD, 154, lines)
                        lines(160) = .BuildHeadingPanel("Other plots", 0, 0, 0)
                        ' The scatter plots follow the same pairing: 75 with 76, and 64 with 65.
                        lines(75) = .ScatterPlotCommand(_PlotSubType.OneGroup, 76, lines)
                        lines(64) = .ScatterPlotCommand(_PlotSubType.L_Abbe, 65, lines)
                    End With
                Case 180
                    ' From Parse only id 180 reaches BuildMetaAnalysis.
                    BuildMetaAnalysis(recordType, text, count, lines, calculator)
            End Select
        End Sub

        ''' <summary>
        ''' The meta-analysis panels (180 means, 181 hazard ratios) with the cells PlotBuilder.LoadReport
        ''' reads: the study columns, label and group variables, alpha, random effects, the report
        ''' parts, their decimals and the plots.
        ''' </summary>
        Friend Sub BuildMetaAnalysis(ByVal recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            ' Id 181 gets two study columns and any other id gets the six for means. The loop
            ' below writes cells 1 and 2 for 181, or cells 1 to 6 otherwise.
            Dim columns() As String = If(recordType = 181, {"Log hazard ratio", "Standard error"}, {"Treatment n", "Treatment mean", "Treatment SD", "Control n", "Control mean", "Control SD"})
            text = "Variables"
            ' count is 49 because 49, the second cell of the last plot pair (48 with 49), is the
            ' highest index written.
            count = 49
            ReDim lines(count)
            With calculator
                .Push(160, 200)
                ' k runs from 1 to columns.Length and reads columns(k - 1), which maps the 1-based
                ' cells onto the 0-based array. For 181, cells 3 to 6 stay Nothing, while cells 7
                ' and 8 hold the same settings for both ids.
                For k As Integer = 1 To columns.Length
                    lines(k) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, columns(k - 1), "", 0)
                Next
                lines(7) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Study label", "", 0)
                lines(8) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0)
                ' Alpha sits in 12 and random effects in 13, and the three decimals settings take
                ' 30 to 32.
                lines(12) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 110)
                lines(13) = .BuildCheckBox("Random effects", 0, 0)
                lines(30) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Decimals", "4", 0, 0, 110)
                lines(31) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Limit decimals", "4", 0, 0, 110)
                lines(32) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Weight decimals", "1", 0, 0, 110)
                .Push(110, 110)
                ' Study data (20) and the treatment-against-control plot (43 to 45) are added only
                ' when the id is exactly 180. The column set and forest subtype test for 181
                ' instead, so an id that is neither gets the means columns without these cells.
                If recordType = 180 Then lines(20) = .BuildCheckBox("Study data", 1, 0)
                lines(21) = .BuildCheckBox("Estimates", 1, 0)
                lines(22) = .BuildCheckBox("Heterogeneity", 1, 0)
                lines(23) = .BuildCheckBox("Effect tests", 1, 0)
                lines(24) = .BuildCheckBox("Notes", 0, 0)
                ' The forest plot check box in 39 comes just before its command at 40, which pairs
                ' with 41. The same box-then-pair shape repeats at 43 to 45 and 47 to 49.
                lines(39) = .BuildCheckBox("Forest plot", 1, 0)
                ' The subtype is HazardRatios for 181 and Means otherwise, following the same test
                ' that chose the columns above.
                lines(40) = .ForestPlotCommand(If(recordType = 181, FENBEFEN.Enums._ForestSubType.HazardRatios, FENBEFEN.Enums._ForestSubType.Means), 41, lines)
                If recordType = 180 Then
                    lines(43) = .BuildCheckBox("Treatment against control", 1, 0)
                    lines(44) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsTrendLine, 45, lines)
                End If
                lines(47) = .BuildCheckBox("Estimate against precision", 1, 0)
                ' Both scatter commands here use ManyGroupsTrendLine, and 49, the second cell of
                ' this pair, equals count.
                lines(48) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsTrendLine, 49, lines)
            End With
        End Sub
    End Module

End Namespace
