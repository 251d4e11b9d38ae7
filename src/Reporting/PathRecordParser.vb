' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    ''' <summary>
    ''' Builds the panel layout for one procedure id. Each Case sets text to the tab names, sets
    ''' count to the top index of lines, reallocates lines to that size and stores each built
    ''' control string at a fixed slot. There is no Case Else, so an id outside 370 to 379 returns
    ''' with text, count and lines exactly as the caller passed them.
    ''' </summary>
    Module PathRecordParser
        ''' <summary>
        ''' Every parameter is ByRef, so the caller receives the new text, count and array.
        ''' recordType is only read, and calculator is only used through With blocks and direct
        ''' calls.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            ' Most Cases build their own layout. Case 373 hands off to another parser, and 378 and
            ' 379 extend the 377 layout by calling this Sub again.
            Select Case recordType
                Case 370
                    ' Tab names are joined by placing string table entry 233995 between each pair,
                    ' so two names here take one separator.
                    text = "Variables" & StringTable.GetString(233995) & "Reports"
                    ' count is the highest index, not the size. ReDim lines(160) gives 161 slots,
                    ' 0 to 160, and the highest slot filled below is 154. Every slot not assigned,
                    ' including 0, stays Nothing, so whatever reads lines must allow gaps.
                    count = 160
                    ' Plain ReDim discards whatever array the caller passed in. Only the slots set
                    ' below carry content afterwards.
                    ReDim lines(count)
                    With calculator
                        ' This Case has two Push calls and text has two names. Keep the two in
                        ' step when adding a section.
                        .Push(130, 110)
                        ' Slots are filled out of numeric order, 15 before 2. The index is the key
                        ' the reading side uses, while the call order is the sequence the
                        ' calculator receives.
                        lines(15) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Input (0 ratios, 1 values, 2 sums)", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Appraised value", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Sale price", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(16) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Ratio variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        ' The three multi-line variable boxes sit at 13, 14 and 12. They are
                        ' called in that order, and each passes 2 as its fifth argument.
                        lines(13) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Appraised values to sum", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(14) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Sale prices to sum", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(12) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Group variables", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(5) = .BuildCheckBox("Ratios in percent", 0, 0, 0, "", 0, 0)
                        ' Each exclusion check box is paired with its value box at a slot that is
                        ' not adjacent: "below" at 127 goes with Lowest ratio at 9, and "above" at
                        ' 128 goes with Highest ratio at 10.
                        lines(127) = .BuildCheckBox("Exclude ratios below", 0, 0, 0, "", 0, 0)
                        lines(9) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lowest ratio", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(128) = .BuildCheckBox("Exclude ratios above", 0, 0, 0, "", 0, 0)
                        lines(10) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Highest ratio", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The outlier check box at 7 is followed by its multiplier at 8, which
                        ' defaults to "1.5".
                        lines(7) = .BuildCheckBox("Exclude outliers", 0, 0, 0, "", 0, 0)
                        lines(8) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Quartile fence multiplier", "1.5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The second Push begins the report options. It passes the same 130 and
                        ' 110 as the first.
                        .Push(130, 110)
                        lines(21) = .BuildCheckBox("Study summary", 1, 0, 0, "", 0, 0)
                        lines(23) = .BuildCheckBox("Excluded sales", 1, 0, 0, "", 0, 0)
                        lines(25) = .BuildCheckBox("Sales list", 0, 0, 0, "", 0, 0)
                        lines(27) = .BuildCheckBox("Ratio statistics", 1, 0, 0, "", 0, 0)
                        ' The median-percent and trimmed-percent boxes, at 132 and 134, follow
                        ' Ratio statistics in call order. Both default to "10".
                        lines(132) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Within percent of median", "10", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(134) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Trimmed percent", "10", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(31) = .BuildCheckBox("Value statistics", 1, 0, 0, "", 0, 0)
                        lines(32) = .BuildCheckBox("Confidence limits", 1, 0, 0, "", 0, 0)
                        lines(33) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(35) = .BuildCheckBox("Skewness and kurtosis", 0, 0, 0, "", 0, 0)
                        ' "Flag them at 0.10" comes right after the skewness check box at 35 and
                        ' takes slot 36.
                        lines(36) = .BuildCheckBox("Flag them at 0.10", 0, 0, 0, "", 0, 0)
                        ' Each test check box is followed by its alpha box at the next slot,
                        ' defaulting to "0.05": 66/67, 68/69 and 70/71.
                        lines(66) = .BuildCheckBox("Normality tests", 0, 0, 0, "", 0, 0)
                        lines(67) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Normality alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(68) = .BuildCheckBox("Equal variance tests", 0, 0, 0, "", 0, 0)
                        lines(69) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Variance alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(70) = .BuildCheckBox("Tests across groups", 0, 0, 0, "", 0, 0)
                        lines(71) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Groups alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(28) = .BuildCheckBox("Price-related bias", 1, 0, 0, "", 0, 0)
                        ' The Spearman check box uses slot 154, the highest index in this Case,
                        ' which stays under count 160.
                        lines(154) = .BuildCheckBox("Spearman test of bias", 0, 0, 0, "", 0, 0)
                        lines(29) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Bias confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(30) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Bias alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The three regression-of-ratio options pair a check box with an alpha
                        ' box: 76/77, 141/142 and 147/148.
                        lines(76) = .BuildCheckBox("Ratio on sale price", 0, 0, 0, "", 0, 0)
                        lines(77) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Sale price alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(141) = .BuildCheckBox("Ratio on appraised value", 0, 0, 0, "", 0, 0)
                        lines(142) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Appraised value alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(147) = .BuildCheckBox("Ratio on value proxy", 0, 0, 0, "", 0, 0)
                        lines(148) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Value proxy alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' Notes is called last, but its slot, 26, is low.
                        lines(26) = .BuildCheckBox("Notes", 1, 0, 0, "", 0, 0)
                    End With
                ' Four tab names here match the four Push calls below.
                Case 371
                    text = "Variables" & StringTable.GetString(233995) & "Similarity" & StringTable.GetString(233995) & "Adjustments" & StringTable.GetString(233995) & "Reports"
                    ' count 479 leaves slots 0 to 479. The highest slot filled is 314, so
                    ' everything above it stays Nothing.
                    count = 479
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        ' Defaulting "Subject by" to "2" (rows) pairs it with Subject rows at 131,
                        ' whose default is "1 TO 1".
                        lines(130) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Subject by (0 variable, 2 rows)", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Subject variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(131) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Subject rows", "1 TO 1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' Sale price takes slot 23. That is just past the filter loop's top slot
                        ' of 19 and just below the similarity loop's first slot of 25, leaving 20
                        ' to 22 empty.
                        lines(23) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Sale price", "", 0, 400, 0, 0, "", 0, 0, 0)
                        ' For k from 1 to 9, the filter variable goes to 2k and its values to
                        ' 2k+1. So k=1 fills 2 and 3, and k=9 fills 18 and 19.
                        For k As Integer = 1 To 9
                            lines(2 * k) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Filter variable " & k, "", 0, 400, 0, 0, "", 0, 0, 0)
                            lines(2 * k + 1) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Filter values " & k, "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        Next
                        .Push(130, 110)
                        ' For k from 1 to 17, the variable goes to 23+2k and its weight to 24+2k.
                        ' So k=1 fills 25 and 26, and k=17 fills 57 and 58. Starting k at 0 would
                        ' overwrite Sale price at 23.
                        For k As Integer = 1 To 17
                            lines(23 + 2 * k) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Similarity variable " & k, "", 0, 400, 0, 0, "", 0, 0, 0)
                            ' Each weight defaults to "1".
                            lines(24 + 2 * k) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Weight " & k, "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        Next
                        .Push(130, 110)
                        ' For k from 1 to 40, the variable goes to 199+2k and its unit adjustment
                        ' to 200+2k. So k=1 fills 201 and 202, and k=40 fills 279 and 280.
                        For k As Integer = 1 To 40
                            lines(199 + 2 * k) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Adjusted variable " & k, "", 0, 400, 0, 0, "", 0, 0, 0)
                            lines(200 + 2 * k) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Adjustment a unit " & k, "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        Next
                        .Push(130, 110)
                        ' The value method sits at 97 and defaults to "2", the mean option in its
                        ' label. Weighting distance, at 314, follows it in call order.
                        lines(97) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Value (0 nearest, 1 least adjusted, 2 mean, 3 weighted)", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(314) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Weighting distance", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The three comparable counts are called in the order 83, 86, 84, with
                        ' defaults 5, 3 and 3.
                        lines(83) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Comparables listed", "5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(86) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Comparables valued", "3", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(84) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Comparables in grids", "3", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(91) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Distance decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The report check boxes mix low and high slots: 89, 301, 87, 302 and 88.
                        lines(89) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(301) = .BuildCheckBox("Data rows", 0, 0, 0, "", 0, 0)
                        lines(87) = .BuildCheckBox("Comparables", 1, 0, 0, "", 0, 0)
                        lines(302) = .BuildCheckBox("Comparable details", 0, 0, 0, "", 0, 0)
                        lines(88) = .BuildCheckBox("Adjustment grid", 1, 0, 0, "", 0, 0)
                    End With
                ' Three tab names match the three Push calls in this Case.
                Case 372
                    text = "Model" & StringTable.GetString(233995) & "Search" & StringTable.GetString(233995) & "Reports"
                    ' count 437 is exactly the slot Error decimals uses below. Moving that box
                    ' higher requires raising count, or the assignment goes outside the array.
                    count = 437
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Value variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        ' k runs from 0 to 85, giving 86 terms with four slots each, from 2+4k to
                        ' 5+4k. k=0 fills 2 to 5, and k=85 fills 342 to 345. Slot 346 takes Search
                        ' width right after, so adding a term would overwrite it.
                        For k As Integer = 0 To 85
                            ' The + binds tighter than &, so k + 1 is added before joining. k=0
                            ' gives the label "Term 1 group".
                            lines(2 + 4 * k) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Term " & k + 1 & " group", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                            lines(3 + 4 * k) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Term " & k + 1 & " variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                            lines(4 + 4 * k) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Term " & k + 1 & " type (0 b x, 1 b by category, 2 x^b)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                            ' The default "0 1 10" packs the lower bound, start and upper bound
                            ' into one string.
                            lines(5 + 4 * k) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Term " & k + 1 & " lower, start, upper", "0 1 10", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        Next
                        ' Group names fill 386 to 400. The labels use k, not k+1, so they run from
                        ' "Group 0" to "Group 14", while the term labels above start at 1.
                        For k As Integer = 0 To 14
                            lines(386 + k) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Group " & k & " name", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        Next
                        .Push(130, 110)
                        ' The search settings start at slot 346, directly after the last term
                        ' slot, 345.
                        lines(346) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Search width", "0.1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(347) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Width factor", "0.5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(348) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Smallest width", "0.00000001", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(349) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Largest change (%)", "0.001", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(350) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Evaluations", "100000", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The criterion at 409 selects between two stop thresholds: 410 for
                        ' criteria 1 to 4 and 411 for criteria 5 to 7.
                        lines(409) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Criterion (1-7)", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(412) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Criterion percent", "5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The annealing settings are called in the order 369 and then 403 to 407.
                        lines(369) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Annealing stages", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(403) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Restarts", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(404) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Cycles", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(405) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Cooling factor", "0.5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(406) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Start step", "0.000001", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(407) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "End step", "0.0000001", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(410) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Stop at error (criteria 1-4)", "0.0001", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(411) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Stop at error (criteria 5-7)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(381) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Random seed", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The third Push opens the output settings.
                        .Push(130, 110)
                        lines(353) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(352) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Coefficient decimals", "6", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(354) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Value decimals", "6", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(437) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Error decimals", "6", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(365) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Mark errors above (%)", "5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(355) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(356) = .BuildCheckBox("Data rows", 1, 0, 0, "", 0, 0)
                        lines(357) = .BuildCheckBox("Search steps", 1, 0, 0, "", 0, 0)
                        lines(358) = .BuildCheckBox("Coefficients", 1, 0, 0, "", 0, 0)
                        lines(435) = .BuildCheckBox("Terms", 0, 0, 0, "", 0, 0)
                        lines(436) = .BuildCheckBox("Errors", 0, 0, 0, "", 0, 0)
                        lines(359) = .BuildCheckBox("Error summary", 1, 0, 0, "", 0, 0)
                        lines(361) = .BuildCheckBox("Group values", 1, 0, 0, "", 0, 0)
                        ' The three output boxes use the output box type. They are called in the
                        ' order 382, 383, 384, while their labels run second part, first part,
                        ' then share.
                        lines(382) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "Store second part in", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(383) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "Store first part in", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(384) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, "Store share of second part in", "", 0, 400, 0, 0, "", 0, 0, 0)
                    End With
                ' The call passes 157, not 373, so text, count and lines come entirely from
                ' SummaryRecordParser's 157 layout. The same calculator is handed along.
                Case 373
                    ' The multiple regressions 157-159 and 373 (ReportBuilder5) read one cell set, laid out
                    ' once, as procedure 382's panel.
                    SummaryRecordParser.Parse(157, text, count, lines, calculator)
                ' Two tab names match two Push calls. count 180 covers the highest slot used, 165.
                Case 374
                    text = "Variables" & StringTable.GetString(233995) & "Plots"
                    count = 180
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        ' This multi-line box passes 3 as its fifth argument, where the 370
                        ' layout's boxes pass 2.
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Y variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "X variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Weight variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(5) = .BuildCheckBox("No intercept", 0, 0, 0, "", 0, 0)
                        lines(165) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        .Push(130, 110)
                        ' Each plot check box, at 41 to 47, is followed by a command stored in one
                        ' slot. Its builder receives the index just above that slot, together with
                        ' the array itself: 71/72, 75/76, 64/65, 68/69, 114/115, 118/119 and
                        ' 122/123.
                        lines(41) = .BuildCheckBox("Y on X with the line", 0, 0, 0, "", 0, 0)
                        lines(71) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.OneGroupTrendLine, 72, lines)
                        lines(42) = .BuildCheckBox("Residuals on X", 0, 0, 0, "", 0, 0)
                        lines(75) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ResidvsX, 76, lines)
                        lines(43) = .BuildCheckBox("Absolute residuals on X", 0, 0, 0, "", 0, 0)
                        lines(64) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.AbsResidvsX, 65, lines)
                        lines(44) = .BuildCheckBox("Studentized residuals on X", 0, 0, 0, "", 0, 0)
                        lines(68) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.RStudentvsX, 69, lines)
                        lines(45) = .BuildCheckBox("Residuals by row", 0, 0, 0, "", 0, 0)
                        lines(114) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ResidvsRow, 115, lines)
                        lines(46) = .BuildCheckBox("Serial correlation", 0, 0, 0, "", 0, 0)
                        lines(118) = .ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.SerialCorr, 119, lines)
                        lines(47) = .BuildCheckBox("Residual histogram", 0, 0, 0, "", 0, 0)
                        ' The residual histogram uses HistogramCommand with the Regular subtype in
                        ' place of a scatter command. The slot pattern is still 122 with 123
                        ' passed.
                        lines(122) = .HistogramCommand(FENBEFEN.Enums._HistoPlotSubType.Regular, 123, lines)
                    End With
                Case 375
                    ' Acceptance sampling plan: the quality levels, risks and lot size
                    ' PowerCalculator reads.
                    text = "Plan"
                    ' count 5 with slots 1 to 5 all filled leaves only slot 0 empty.
                    count = 5
                    ReDim lines(count)
                    With calculator
                        ' This Push passes 200 as its first value, where the other layouts pass
                        ' 130. The controls built here are Combo_4 buttons built by BuildButton.
                        .Push(200, 110)
                        lines(1) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Acceptable quality level", "0.01", 0, 0, 110)
                        lines(2) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Rejectable quality level", "0.05", 0, 0, 110)
                        lines(3) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Producer's risk", "0.05", 0, 0, 110)
                        lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Consumer's risk", "0.1", 0, 0, 110)
                        ' The lot-size default "0" is the unlimited case given in the label.
                        lines(5) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lot size (0 unlimited)", "0", 0, 0, 110)
                    End With
                Case 376
                    ' Operating characteristic curve: the plan, lot size, proportions and plot
                    ' InflatedPoissonReport reads.
                    text = "Plan"
                    ' count 8 must reach slot 8, because the line plot below is handed 8. Slot 5
                    ' is never assigned and stays Nothing.
                    count = 8
                    ReDim lines(count)
                    With calculator
                        .Push(200, 110)
                        lines(1) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Sample size", "50", 0, 0, 110)
                        lines(2) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Acceptance number", "1", 0, 0, 110)
                        lines(3) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Lot size (0 unlimited)", "0", 0, 0, 110)
                        ' Proportions defective passes 240 as the last argument, where the others
                        ' pass 110. Its default is blank.
                        lines(4) = .BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, "Proportions defective", "", 0, 0, 240)
                        ' This check box uses the three-argument form of BuildCheckBox, unlike the
                        ' seven-argument calls elsewhere.
                        lines(6) = .BuildCheckBox("Plot", 1, 0)
                        ' The line plot builder receives PlotWriter.ChartState.Single, index 8 and
                        ' the array. Its result is stored at 7, following the same
                        ' slot-and-next-index pattern as the scatter plots.
                        lines(7) = .LinePlotCommand(PlotWriter.ChartState.Single, 8, lines)
                    End With
                ' Cases 378 and 379 reuse this layout, so any slot added here appears in those as
                ' well.
                Case 377
                    text = "Variables" & StringTable.GetString(233995) & "Reports"
                    ' count 145 covers the highest slot used here, 139. Cases 378 and 379 grow the
                    ' array past this size afterwards.
                    count = 145
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Condition variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        ' Positive condition values at 77 defaults to "1". It follows the
                        ' condition variable at 1 in call order.
                        lines(77) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Positive condition values", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(3) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Criterion variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(5) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(6) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(71) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The false positive range runs from "0" at slot 84 to "1" at slot 85.
                        lines(84) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Lowest false positive rate", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(85) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Highest false positive rate", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        .Push(130, 110)
                        lines(110) = .BuildCheckBox("Descriptive statistics", 1, 0, 0, "", 0, 0)
                        lines(111) = .BuildCheckBox("Area under the curve", 1, 0, 0, "", 0, 0)
                        lines(112) = .BuildCheckBox("Binormal fit", 0, 0, 0, "", 0, 0)
                        lines(113) = .BuildCheckBox("Partial area", 0, 0, 0, "", 0, 0)
                        lines(114) = .BuildCheckBox("Counts and rates", 0, 0, 0, "", 0, 0)
                        lines(115) = .BuildCheckBox("Rate limits", 0, 0, 0, "", 0, 0)
                        lines(116) = .BuildCheckBox("Likelihood ratios", 0, 0, 0, "", 0, 0)
                        lines(117) = .BuildCheckBox("Predictive values", 0, 0, 0, "", 0, 0)
                        ' Prevalence is stored at slot 9 but called right after Predictive values
                        ' at 117.
                        lines(9) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Prevalence", "0.1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(119) = .BuildCheckBox("Youden index", 0, 0, 0, "", 0, 0)
                        lines(120) = .BuildCheckBox("Counts at each cutoff", 0, 0, 0, "", 0, 0)
                        lines(122) = .BuildCheckBox("Diagnostic odds ratio", 0, 0, 0, "", 0, 0)
                        lines(123) = .BuildCheckBox("Accuracy", 0, 0, 0, "", 0, 0)
                        lines(135) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Accuracy prevalence", "0.1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' Cost slopes at 124 is followed by its prevalence at 125 and four ratios
                        ' at 126 to 129, with defaults 0.5, 1, 2 and 4.
                        lines(124) = .BuildCheckBox("Cost slopes", 0, 0, 0, "", 0, 0)
                        lines(125) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Cost prevalence", "0.1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(126) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Cost ratio 1", "0.5", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(127) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Cost ratio 2", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(128) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Cost ratio 3", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(129) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Cost ratio 4", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The list option at 118 pairs with the free-form ratio list at 11.
                        lines(118) = .BuildCheckBox("Cost ratios from the list", 0, 0, 0, "", 0, 0)
                        lines(11) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Cost ratio list", "", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(136) = .BuildCheckBox("Cutoffs of least cost", 0, 0, 0, "", 0, 0)
                        ' The sensitivity and specificity check boxes, at 19 and 131, are both
                        ' followed in call order by one shared threshold at 139, which defaults to
                        ' "0.9".
                        lines(19) = .BuildCheckBox("Cutoffs by sensitivity", 0, 0, 0, "", 0, 0)
                        lines(131) = .BuildCheckBox("Cutoffs by specificity", 0, 0, 0, "", 0, 0)
                        lines(139) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Least sensitivity or specificity", "0.9", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(16) = .BuildCheckBox("Plots", 0, 0, 0, "", 0, 0)
                    End With
                ' Both ids get the same layout: all of 377's tabs and controls plus one alpha box.
                ' text keeps 377's value.
                Case 378, 379
                    ' The recursive call sets count to 145 and fills lines. Passing the literal
                    ' 377 to a ByRef parameter leaves the caller's recordType untouched.
                    Parse(377, text, count, lines, calculator)
                    ' Raising count to 164 adds slots 146 to 164. None of these is assigned below,
                    ' so they stay Nothing.
                    count = 164
                    ' Preserve keeps slots 0 to 145 from the 377 layout. A plain ReDim here would
                    ' wipe them.
                    ReDim Preserve lines(count)
                    ' Slot 72 already lies inside the 377 bounds. This call on the calculator
                    ' comes after all of 377's calls, including its second Push, so Test alpha is
                    ' last in call order.
                    lines(72) = calculator.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Test alpha", "0.05", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
            End Select
        End Sub
    End Module

End Namespace
