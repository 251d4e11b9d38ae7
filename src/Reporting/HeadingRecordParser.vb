' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Imports FENBEFEN.Enums

Namespace Reporting

    ''' <summary>
    ''' Holds one builder. Parse turns a procedure id into three things a panel is built from: its
    ''' group names, an upper bound, and a string for each field id. All of these come from calls on
    ''' the calculator passed in.
    ''' </summary>
    Module HeadingRecordParser
        ''' <summary>
        ''' The matching case overwrites text, count and lines. A recordType with no Case here
        ''' matches nothing, and all four arguments come back as passed. lines is indexed by field
        ''' id, not by order of statements. ReDim leaves every slot Nothing and each case fills only
        ''' the ids it uses, so anything walking 0 to count meets gaps. Slot 0 is never filled by
        ''' any case.
        ''' </summary>
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                ' There are three groups here. count 200 allows ids up to 200, and the largest
                ' used is 190, so 191 to 200 are free without raising count.
                Case 161
                    ' The names are joined by the string StringTable returns for id 233995, the
                    ' same separator case 164 uses. Three names here match the three Push calls
                    ' below.
                    text = "Variables" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Format"
                    count = 200
                    ' ReDim without Preserve drops the array the caller passed and makes count + 1
                    ' slots, 0 to count. Any assignment above count throws
                    ' IndexOutOfRangeException.
                    ReDim lines(count)
                    With calculator
                        ' Push(150, 110) comes before the statements of each name in text, in the
                        ' same order. Statements run as written, not by id. Moving one changes the
                        ' order of calls the calculator sees, while the id it fills stays the
                        ' same.
                        .Push(150, 110)
                        ' Heading ids are kept apart from field ids, at 170 to 174 in this case.
                        ' Each heading is built just before the fields listed under it.
                        lines(170) = .BuildHeadingPanel("Variables", 0, 0, 0)
                        ' Single entries such as Y, Frequency and Trials use BuildPlainControl
                        ' with width 200. The two multi-variable boxes that follow use
                        ' BuildVariableTextBox with 400.
                        lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Y", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(3) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Numeric X", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(21) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Categorical X", "", 0, 3, 400, 0, 0, "", 0, 0)
                        ' Reference and Contrast take ids 189 and 190, at the top of the field
                        ' range, although they are built beside the entries at 3 and 21.
                        lines(189) = .BuildSizedButton(_ButtonType.TextBox_3, "Reference", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(190) = .BuildSizedButton(_ButtonType.TextBox_3, "Contrast", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Frequency", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(6) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Trials", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(171) = .BuildHeadingPanel("Model", 0, 0, 0)
                        lines(126) = .BuildCheckBox("No intercept", 0, 0, 0, "", 0, 0)
                        lines(22) = .BuildSizedButton(_ButtonType.TextBox_3, "Terms (0-3 order 1-4, 4 all, 5 custom)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(67) = .BuildSizedButton(_ButtonType.TextBox_3, "Model", "", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                        lines(23) = .BuildSizedButton(_ButtonType.TextBox_3, "Custom model", "", 0, 0, 400, 0, 0, "", 0, 0, 0, 0)
                        ' Combo_4 entries go through BuildButton, with twelve arguments and width
                        ' 120. TextBox_3 entries go through BuildSizedButton, with one more
                        ' trailing argument and width 110 or 400. Each carries a value string
                        ' third, such as "2" here.
                        lines(24) = .BuildButton(_ButtonType.Combo_4, "Largest order", "2", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(4) = .BuildSizedButton(_ButtonType.TextBox_3, "Contrasts (0 none, 1-4 kinds)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(26) = .BuildButton(_ButtonType.Combo_4, "Model option", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(19) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(169) = .BuildButton(_ButtonType.Combo_4, "Second alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(7) = .BuildButton(_ButtonType.Combo_4, "Missing", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(125) = .BuildButton(_ButtonType.Combo_4, "Override", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' This is the second group. Push takes the same two arguments before every
                        ' group in this case and in case 164.
                        .Push(150, 110)
                        lines(172) = .BuildHeadingPanel("Reports", 0, 0, 0)
                        ' BuildCheckBox takes 0 or 1 after the label. In this group, Run summary,
                        ' Summary, Coefficients, Odds ratios and Term tests get 1; the rest get 0.
                        lines(36) = .BuildCheckBox("Run summary", 1, 0, 0, "", 0, 0)
                        lines(37) = .BuildCheckBox("Summary", 1, 0, 0, "", 0, 0)
                        lines(12) = .BuildCheckBox("Contrast sums", 0, 0, 0, "", 0, 0)
                        lines(127) = .BuildCheckBox("Contrast detail", 0, 0, 0, "", 0, 0)
                        lines(33) = .BuildCheckBox("Coefficients", 1, 0, 0, "", 0, 0)
                        lines(34) = .BuildCheckBox("Odds ratios", 1, 0, 0, "", 0, 0)
                        lines(35) = .BuildCheckBox("Term tests", 1, 0, 0, "", 0, 0)
                        lines(188) = .BuildCheckBox("Fit", 0, 0, 0, "", 0, 0)
                        lines(38) = .BuildCheckBox("Classification", 0, 0, 0, "", 0, 0)
                        lines(168) = .BuildCheckBox("Classification detail", 0, 0, 0, "", 0, 0)
                        lines(20) = .BuildCheckBox("Predictions", 0, 0, 0, "", 0, 0)
                        lines(166) = .BuildCheckBox("Random effects", 0, 0, 0, "", 0, 0)
                        lines(5) = .BuildCheckBox("Residuals", 0, 0, 0, "", 0, 0)
                        lines(42) = .BuildCheckBox("Row table 1", 0, 0, 0, "", 0, 0)
                        lines(43) = .BuildCheckBox("Subsets", 0, 0, 0, "", 0, 0)
                        lines(45) = .BuildCheckBox("Row table 2", 0, 0, 0, "", 0, 0)
                        lines(46) = .BuildCheckBox("Row table 3", 0, 0, 0, "", 0, 0)
                        lines(47) = .BuildCheckBox("Row table 4", 0, 0, 0, "", 0, 0)
                        lines(50) = .BuildCheckBox("Row table 5", 0, 0, 0, "", 0, 0)
                        lines(51) = .BuildCheckBox("Row table 6", 0, 0, 0, "", 0, 0)
                        lines(52) = .BuildCheckBox("Row table 7", 0, 0, 0, "", 0, 0)
                        lines(13) = .BuildSizedButton(_ButtonType.TextBox_3, "Rows listed", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(39) = .BuildSizedButton(_ButtonType.TextBox_3, "Cutoffs", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(167) = .BuildSizedButton(_ButtonType.TextBox_3, "Groups", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' The Plots heading at 173 stays in the second group. Only three Push
                        ' calls exist, and text names no Plots group.
                        lines(173) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(128) = .BuildCheckBox("Residual plots", 0, 0, 0, "", 0, 0)
                        lines(138) = .BuildCheckBox("Probability plots", 0, 0, 0, "", 0, 0)
                        lines(139) = .BuildCheckBox("Cutoff plots", 0, 0, 0, "", 0, 0)
                        lines(148) = .BuildButton(_ButtonType.Combo_4, "Storage row", "1", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' The third Push matches the third name in text, Format.
                        .Push(150, 110)
                        lines(174) = .BuildHeadingPanel("Format", 0, 0, 0)
                        lines(11) = .BuildCheckBox("Full precision", 1, 0, 0, "", 0, 0)
                        lines(9) = .BuildSizedButton(_ButtonType.TextBox_3, "Labels (0 names, 1 labels, 2 both)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(10) = .BuildSizedButton(_ButtonType.TextBox_3, "Value labels", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' Ids 27 to 32 and 44 all carry "4". Odds ratios sits at 44, which is free
                        ' between the Reports ids 43 and 45, and not next to 32.
                        lines(27) = .BuildButton(_ButtonType.Combo_4, "Y values", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(28) = .BuildButton(_ButtonType.Combo_4, "Coefficients", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(29) = .BuildButton(_ButtonType.Combo_4, "Standard errors", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(30) = .BuildButton(_ButtonType.Combo_4, "Statistics", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(31) = .BuildButton(_ButtonType.Combo_4, "X values", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(32) = .BuildButton(_ButtonType.Combo_4, "Probabilities", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(44) = .BuildButton(_ButtonType.Combo_4, "Odds ratios", "4", 0, 0, 120, 0, 0, "", 0, 0, 0)
                    End With
                ' There are three groups again. Headings are at 130 to 139, and the largest id is
                ' 139, so only 140 is free under count.
                Case 164
                    text = "Variables" & StringTable.GetString(233995) & "Reports" & StringTable.GetString(233995) & "Format"
                    count = 140
                    ReDim lines(count)
                    With calculator
                        .Push(150, 110)
                        lines(130) = .BuildHeadingPanel("Rows", 0, 0, 0)
                        ' Rows and Columns are parallel sets. The first Columns ids are the Rows
                        ' ids plus 5: Categorical 1 and 6, Numeric 2 and 7, Upper limits 3 and 8,
                        ' Bins 5 and 10. The checkboxes are at 90-91 and 92-93, and First limit
                        ' with Width at 120-121 and 122-123.
                        lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Categorical", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(90) = .BuildCheckBox("Numeric too", 0, 0, 0, "", 0, 0)
                        lines(91) = .BuildCheckBox("Binned", 0, 0, 0, "", 0, 0)
                        lines(2) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Numeric", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(3) = .BuildSizedButton(_ButtonType.TextBox_3, "Upper limits", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(120) = .BuildButton(_ButtonType.Combo_4, "First limit", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(121) = .BuildButton(_ButtonType.Combo_4, "Width", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(5) = .BuildButton(_ButtonType.Combo_4, "Bins", "5", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(131) = .BuildHeadingPanel("Columns", 0, 0, 0)
                        lines(6) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Categorical", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(92) = .BuildCheckBox("Numeric too", 0, 0, 0, "", 0, 0)
                        lines(93) = .BuildCheckBox("Binned", 0, 0, 0, "", 0, 0)
                        lines(7) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Numeric", "", 0, 2, 400, 0, 0, "", 0, 0)
                        lines(8) = .BuildSizedButton(_ButtonType.TextBox_3, "Upper limits", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(122) = .BuildButton(_ButtonType.Combo_4, "First limit", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(123) = .BuildButton(_ButtonType.Combo_4, "Width", "", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(10) = .BuildButton(_ButtonType.Combo_4, "Bins", "5", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(132) = .BuildHeadingPanel("Other variables", 0, 0, 0)
                        lines(22) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Frequency", "", 0, 200, 0, 0, "", 0, 0, 0)
                        lines(9) = .BuildButton(_ButtonType.Combo_4, "Breaks used", "8", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        ' For k from 1 to 8 this fills ids 14 to 21 with Break 1 to Break 8. These
                        ' sit between Breaks used at 9 (which carries "8") and Frequency at 22.
                        For k As Integer = 1 To 8
                            lines(13 + k) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Break " & k, "", 0, 200, 0, 0, "", 0, 0, 0)
                        Next
                        lines(110) = .BuildCheckBox("Table from the sheet", 0, 0, 0, "", 0, 0)
                        ' This is the second group. The Tests, Break summaries and Plots headings
                        ' below stay in it, since no Push comes before them.
                        .Push(150, 110)
                        lines(133) = .BuildHeadingPanel("Tables", 0, 0, 0)
                        ' Tables, the four count and percent boxes, and the Chi-square test box
                        ' further on get 1; the other boxes in this group get 0.
                        lines(61) = .BuildCheckBox("Tables", 1, 0, 0, "", 0, 0)
                        lines(66) = .BuildCheckBox("Counts", 1, 0, 0, "", 0, 0)
                        lines(67) = .BuildCheckBox("Row percents", 1, 0, 0, "", 0, 0)
                        lines(68) = .BuildCheckBox("Column percents", 1, 0, 0, "", 0, 0)
                        lines(69) = .BuildCheckBox("Table percents", 1, 0, 0, "", 0, 0)
                        lines(70) = .BuildCheckBox("Expected counts", 0, 0, 0, "", 0, 0)
                        lines(71) = .BuildCheckBox("Chi-square parts", 0, 0, 0, "", 0, 0)
                        lines(72) = .BuildCheckBox("Residuals", 0, 0, 0, "", 0, 0)
                        lines(73) = .BuildCheckBox("Standardized residuals", 0, 0, 0, "", 0, 0)
                        lines(134) = .BuildHeadingPanel("Tests", 0, 0, 0)
                        lines(37) = .BuildCheckBox("Chi-square test", 1, 0, 0, "", 0, 0)
                        lines(40) = .BuildCheckBox("Likelihood ratio", 0, 0, 0, "", 0, 0)
                        lines(65) = .BuildCheckBox("Exact test", 0, 0, 0, "", 0, 0)
                        lines(62) = .BuildCheckBox("Trend test", 0, 0, 0, "", 0, 0)
                        lines(63) = .BuildCheckBox("Association", 0, 0, 0, "", 0, 0)
                        lines(41) = .BuildCheckBox("Association chart", 0, 0, 0, "", 0, 0)
                        lines(36) = .BuildCheckBox("Correlations", 0, 0, 0, "", 0, 0)
                        lines(97) = .BuildCheckBox("Agreement 1", 0, 0, 0, "", 0, 0)
                        lines(98) = .BuildCheckBox("Agreement 2", 0, 0, 0, "", 0, 0)
                        lines(99) = .BuildCheckBox("Agreement 3", 0, 0, 0, "", 0, 0)
                        lines(60) = .BuildCheckBox("Compact tables", 0, 0, 0, "", 0, 0)
                        lines(4) = .BuildButton(_ButtonType.Combo_4, "Alpha", "0.05", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(32) = .BuildButton(_ButtonType.Combo_4, "Confidence", "95", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(135) = .BuildHeadingPanel("Break summaries", 0, 0, 0)
                        ' Each pass makes two calls: Rows k at 51 + k and Columns k at 75 + k.
                        ' That gives blocks 52 to 59 and 76 to 83. The calculator sees them
                        ' interleaved, Rows 1, Columns 1, Rows 2, while their ids form two
                        ' separate blocks. These are bounded by Decimals at 50, Compact tables at
                        ' 60, Total prefix at 75 and the button at 84.
                        For k As Integer = 1 To 8
                            lines(51 + k) = .BuildCheckBox("Rows " & k, 0, 0, 0, "", 0, 0)
                            lines(75 + k) = .BuildCheckBox("Columns " & k, 0, 0, 0, "", 0, 0)
                        Next
                        lines(136) = .BuildHeadingPanel("Plots", 0, 0, 0)
                        lines(74) = .BuildCheckBox("Plot", 0, 0, 0, "", 0, 0)
                        ' BuildButtonCommand is handed 85 and the lines array itself. When it
                        ' runs, the array holds the entries built above in this case. The Format
                        ' group's entries below are still Nothing.
                        lines(84) = .BuildButtonCommand(_ButtonType.ButtonBarChart1_71, 85, lines)
                        ' The third Push matches Format, the last name in text. The Labels and
                        ' Missing headings stay in this group.
                        .Push(150, 110)
                        lines(137) = .BuildHeadingPanel("Format", 0, 0, 0)
                        lines(30) = .BuildSizedButton(_ButtonType.TextBox_3, "Variable names", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(31) = .BuildSizedButton(_ButtonType.TextBox_3, "Value labels", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(35) = .BuildSizedButton(_ButtonType.TextBox_3, "Headings", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(33) = .BuildSizedButton(_ButtonType.TextBox_3, "Justify", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(34) = .BuildSizedButton(_ButtonType.TextBox_3, "Column widths", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(39) = .BuildSizedButton(_ButtonType.TextBox_3, "Custom widths", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(50) = .BuildButton(_ButtonType.Combo_4, "Decimals", "2", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(29) = .BuildSizedButton(_ButtonType.TextBox_3, "Layout", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(89) = .BuildCheckBox("Totals", 1, 0, 0, "", 0, 0)
                        lines(43) = .BuildCheckBox("Markers", 0, 0, 0, "", 0, 0)
                        lines(118) = .BuildButton(_ButtonType.Combo_4, "Rows a page", "0", 0, 0, 120, 0, 0, "", 0, 0, 0)
                        lines(138) = .BuildHeadingPanel("Labels", 0, 0, 0)
                        ' The Labels entries at 44 to 49 each have width 200 and an empty value
                        ' string. Total prefix at 75 is the same.
                        lines(44) = .BuildSizedButton(_ButtonType.TextBox_3, "Counts", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(45) = .BuildSizedButton(_ButtonType.TextBox_3, "Percents", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(46) = .BuildSizedButton(_ButtonType.TextBox_3, "Expected", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(47) = .BuildSizedButton(_ButtonType.TextBox_3, "Residuals", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(48) = .BuildSizedButton(_ButtonType.TextBox_3, "Chi-square", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(49) = .BuildSizedButton(_ButtonType.TextBox_3, "Total", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(75) = .BuildSizedButton(_ButtonType.TextBox_3, "Total prefix", "", 0, 0, 200, 0, 0, "", 0, 0, 0, 0)
                        lines(139) = .BuildHeadingPanel("Missing", 0, 0, 0)
                        lines(23) = .BuildSizedButton(_ButtonType.TextBox_3, "Missing values", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        ' For k from 1 to 5 this fills ids 24 to 28 with Missing 1 to Missing 5.
                        ' They fall right after Missing values at 23 and before Layout at 29, with
                        ' width 120 against 110 for that box.
                        For k As Integer = 1 To 5
                            lines(23 + k) = .BuildSizedButton(_ButtonType.TextBox_3, "Missing " & k, "", 0, 0, 120, 0, 0, "", 0, 0, 0, 0)
                        Next
                    End With
                ' There is a single group. text holds one name and no separator, and Push is
                ' called once with 130 first instead of 150. count 129 equals the largest id, used
                ' by Statistics, so a new field needs count raised first.
                Case 165
                    text = "Variables"
                    count = 129
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        ' The enum is written fully qualified in this case and in 166. It is the
                        ' same _ButtonType that the Imports brings into scope for the cases above.
                        lines(75) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(22) = .BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 400, 0, 0, "", 0, 0, 0)
                        lines(63) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                        lines(129) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Statistics", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
                ' This is the smallest layout: ids 1 and 2 in three slots, with one group and the
                ' same Push(130, 110) as case 165.
                Case 166
                    text = "Variables"
                    count = 2
                    ReDim lines(count)
                    With calculator
                        .Push(130, 110)
                        lines(1) = .BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400, 0, 0, "", 0, 0)
                        lines(2) = .BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, "Percent decimals", "2", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    End With
            End Select
        End Sub
    End Module

End Namespace
