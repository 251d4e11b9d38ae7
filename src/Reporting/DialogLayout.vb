' Fills a caller-supplied array with the control descriptions for one report dialog, picked by
' report kind; only ReportKind.One_Variance is handled. For that kind it sets the report name and
' the slot count, reallocates the array, and then calls the builder methods on `metrics` one after
' another, storing each returned value at a fixed slot. Slot numbers do not follow call order, so
' the array is filled out of sequence and any slot not written stays Nothing. Many builder calls
' pass only zeros for position, so their placement comes from state kept inside `metrics` between
' calls. Moving, adding or removing a call can therefore shift the controls that follow it.
Imports FENBEFEN.Enums

Namespace Reporting
Module DialogLayout

    ''' <summary>
    ''' All arguments are ByRef. `reportName`, `itemCount` and `items` are outputs, while
    ''' `reportType` is only read. `metrics` is changed only through its own method calls, so the
    ''' caller's builder object ends in whatever state the last call leaves it.
    ''' </summary>
    Public Sub BuildLayout(ByRef reportType As Integer, ByRef reportName As String, ByRef itemCount As Integer, ByRef items() As String, ByRef metrics As ButtonMetrics.ButtonWidthCalculator)

        ' There is a single Case. Any other report kind matches nothing, so the name, count and
        ' array all come back exactly as the caller passed them, and the array is not reallocated.
        Select Case reportType
            Case ReportKind.One_Variance
                reportName = "One_Variance"
                ' The slot count doubles as the array's upper bound. Every slot index written
                ' below must stay at or under this value, and the highest one used is 212.
                itemCount = 220

                ' ReDim without Preserve drops any earlier contents. `items(220)` gives 221 slots,
                ' numbered 0 through 220.
                ReDim items(itemCount)

                ' These table dimensions are used only at the BuildTableLayout call further down.
                ' There they give a layout of 4 rows by 11 columns for the spreadsheet in slot 1.
                Dim tableRows, tableCols, listWidth As Integer
                tableRows = 4
                tableCols = 11
                ' Column lefts are measured from `distLeft`, so changing `distLeft` moves every
                ' control placed with `col1Left`, `col2Left` or `logLeft` along with it.
                Dim col1Left, col2Left, controlWidth, distLeft, logLeft, hSpacing, correctionWidth As Integer
                Dim varLabels As String
                Dim varLabel1, varLabel2, varLabel3, varLabel4, varLabel5, varLabel6, varLabel7, varLabel8, varLabel9 As String
                Dim rowLabelList As String
                Dim colLabelList As String
                Dim tableLayout As String
                Dim textLeft As Integer
                Dim checkLeft As Integer

                Dim paddingOffset As Integer
                Dim wideWidth As Integer

                controlWidth = 120
                listWidth = 130
                distLeft = 215                'Distribution
                ' Worked values: `distLeft` 215 gives `col1Left` 247, `col2Left` 435 and `logLeft`
                ' 455. `hSpacing` 44 is passed to each sized text box placed at these lefts.
                col1Left = distLeft + 32
                col2Left = distLeft + 220
                logLeft = distLeft + 240
                hSpacing = 44                 'horizontal spacing

                ' This opens the first section. Push is called again at each later section
                ' (140/180, then 115/110 three times), and the builders that follow each Push use
                ' that section's settings.
                metrics.Push(distLeft, 220, True)
                ' Heading panels mark the start of each titled group in the dialog. The zeros
                ' leave placement to the builder's current position.
                items(81) = metrics.BuildHeadingPanel("Design", 0, 0, 0)
                ' NumRows and NumCols use the same box type and the same "Delta" argument. They
                ' differ only in name and in the number 5 versus 6.
                items(63) = metrics.BuildVariableTextBox(_ButtonType.TextBoxSingleVar_5, "NumRows", "Delta", 5, 0, 0, 0, 0, "", 0, 0)
                items(126) = metrics.BuildVariableTextBox(_ButtonType.TextBoxSingleVar_5, "NumCols", "Delta", 6, 0, 0, 0, 0, "", 0, 0)

                ' Both model combos sit 10 units left of `distLeft`, at 215 − 10 = 205, and share
                ' `controlWidth` 120.
                items(7) = metrics.BuildButton(_ButtonType.Combo_4, "DistLName", "Model", 1728, 1041, controlWidth, 45, distLeft - 10, "", 0, 0, 0)
                items(8) = metrics.BuildButton(_ButtonType.Combo_4, "DistrName", "Shape", 1729, 1040, controlWidth, 45, distLeft - 10, "", 0, 0, 0)
                items(121) = metrics.BuildVariableTextBox(_ButtonType.TextBoxSingleVar_5, "DF", "Delta", 6, 0, 0, 0, 0, "", 0, 0)
                items(2) = metrics.BuildHeadingPanel("Yates Mean", 0, 0, 0)
                items(54) = metrics.BuildButton(_ButtonType.Combo_4, "MeanName", "Mean", 1724, 1021, 60, 0, 0, "", 0, 0, 0)
                wideWidth = 390
                ' `wideWidth` 390 is set once here and reused for every wide list and combo in the
                ' Yates Mean and Frequencies groups.
                items(6) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 0, 1736, 35, wideWidth, 0, 0, "Means", 0, 0, 0)

                ' `metrics.Padding` is read at the moment of this call, so its value depends on
                ' the builder state left by the calls above.
                items(5) = metrics.BuildButton(_ButtonType.Combo_4, "MeanVarName", "Means Values", 1737, 1022, wideWidth, 45, metrics.Padding - 10, "", 0, 0, 0)
                items(105) = metrics.BuildLabelTitle("Data Column", 0, 0, 0, 0)

                ' EndScan and BeginScan bracket the controls that are given explicit left
                ' positions. Each EndScan here is closed by a BeginScan before the next control
                ' that relies on the builder's own position.
                metrics.EndScan()
                ' Two text boxes on one row share the same row and column names but sit at
                ' different lefts: `col1Left` 247 and `col2Left` 435.
                items(116) = metrics.BuildSizedButton(_ButtonType.TextBox_3, "SigR1Row", "SigR1Col", 33, 0, controlWidth, col1Left, hSpacing, "", 0, 0, 0, 0)
                items(117) = metrics.BuildSizedButton(_ButtonType.TextBox_3, "SigR1Row", "SigR1Col", 34, 0, controlWidth, col2Left, hSpacing, "", 0, 0, 0, 0)
                ' BeginScan reopens the builder's own positioning for the next label.
                metrics.BeginScan()

                items(66) = metrics.BuildLabelTitle("Data Row", 0, 0, 0, 0)

                metrics.EndScan()
                ' The Data Row entry has a single text box at `col1Left`, unlike the paired boxes
                ' above and below it.
                items(69) = metrics.BuildSizedButton(_ButtonType.TextBox_3, "SigR2Row", "SigR2Col", 1203, 0, controlWidth, col1Left, hSpacing, "", 0, 0, 0, 0)
                metrics.BeginScan()

                items(106) = metrics.BuildLabelTitle("2nd Row", 0, 0, 0, 0)

                metrics.EndScan()
                items(114) = metrics.BuildSizedButton(_ButtonType.TextBox_3, "SigR2Row", "SigR2Col", 33, 0, controlWidth, col1Left, hSpacing, "", 0, 0, 0, 0)
                items(115) = metrics.BuildSizedButton(_ButtonType.TextBox_3, "SigR2Row", "SigR2Col", 34, 0, controlWidth, col2Left, hSpacing, "", 0, 0, 0, 0)
                metrics.BeginScan()

                items(11) = metrics.BuildHeadingPanel("Frequencies", 0, 0, 0)

                ' Padding is read once here and the snapshot is reused for all seven combos in the
                ' Frequencies group. If Padding changes during these calls, the later combos still
                ' get the first value.
                paddingOffset = metrics.Padding - 10
                ' Each label list is followed by its combos. The row list has four label combos,
                ' while the column list has a name combo, one label combo and a total combo.
                items(16) = metrics.BuildNumberedButton(_ButtonType.List_1, "RowLabels", 0, 1740, 35, wideWidth, 0, 0, "Row Labels", 0, 0, 0)
                items(91) = metrics.BuildButton(_ButtonType.Combo_4, "RowLabel1", "Row Label 1", 1752, 1022, wideWidth, 45, paddingOffset, "", 0, 0, 0)
                items(92) = metrics.BuildButton(_ButtonType.Combo_4, "RowLabel2", "Row Label 2", 1752, 1022, wideWidth, 45, paddingOffset, "", 0, 0, 0)
                items(93) = metrics.BuildButton(_ButtonType.Combo_4, "RowLabel3", "Row Label 3", 1752, 1022, wideWidth, 45, paddingOffset, "", 0, 0, 0)
                items(94) = metrics.BuildButton(_ButtonType.Combo_4, "RowLabel4", "Row Label 4", 1752, 1022, wideWidth, 45, paddingOffset, "", 0, 0, 0)

                items(15) = metrics.BuildNumberedButton(_ButtonType.List_1, "ColLabels", 0, 1739, 35, wideWidth, 0, 0, "Column Labels", 0, 0, 0)
                ' The column label name combo is narrower than the others, 60 instead of
                ' `wideWidth` 390.
                items(119) = metrics.BuildButton(_ButtonType.Combo_4, "ColLabelName", "Col Label Name", 1751, 1041, 60, 45, paddingOffset, "", 0, 0, 0)
                items(120) = metrics.BuildButton(_ButtonType.Combo_4, "ColLabel1", "Col Label 1", 1752, 1022, wideWidth, 45, paddingOffset, "", 0, 0, 0)
                items(125) = metrics.BuildButton(_ButtonType.Combo_4, "ColLabel999", "Col Label total", 1752, 1022, wideWidth, 45, paddingOffset, "", 0, 0, 0)

                ' The corner text list has no caption, while the row and column lists carry "Row
                ' Labels" and "Column Labels".
                items(10) = metrics.BuildNumberedButton(_ButtonType.List_1, "CornerText", 0, 1738, 35, wideWidth, 0, 0, "", 0, 0, 0)

                items(14) = metrics.BuildHeadingPanel("Display Labels", 0, 0, 0)
                items(40) = metrics.BuildSubHeadingPanel("Var Labels to Show", 0, 0, 0, 0)

                ' The nine variable labels come from the string table and are joined below into
                ' one item string.
                varLabel1 = StringTable.GetString(789851)
                varLabel2 = StringTable.GetString(789932)
                varLabel3 = StringTable.GetString(790013)
                varLabel4 = StringTable.GetString(790094)
                varLabel5 = StringTable.GetString(790175)
                varLabel6 = StringTable.GetString(790256)
                varLabel7 = StringTable.GetString(790337)
                varLabel8 = StringTable.GetString(790418)
                varLabel9 = StringTable.GetString(790499)
                varLabels = ""
                ' Each label is followed by a second string-table entry before the next one. The
                ' result is eighteen lookups joined in order into `varLabels`, with nothing
                ' trimmed or checked.
                varLabels = varLabels & varLabel1 & StringTable.GetString(790580)
                varLabels = varLabels & varLabel2 & StringTable.GetString(790710)
                varLabels = varLabels & varLabel3 & StringTable.GetString(790848)
                varLabels = varLabels & varLabel4 & StringTable.GetString(790945)
                varLabels = varLabels & varLabel5 & StringTable.GetString(791032)
                varLabels = varLabels & varLabel6 & StringTable.GetString(783903)
                varLabels = varLabels & varLabel7 & StringTable.GetString(791117)
                varLabels = varLabels & varLabel8 & StringTable.GetString(791238)
                varLabels = varLabels & varLabel9 & StringTable.GetString(791357)


                ' The joined string is passed as this list's item text. The list's third argument
                ' is 3, while the other lists here use 0 or 1.
                items(41) = metrics.BuildNumberedButton(_ButtonType.List_1, "VarLabels", 3, 1754, 1037, wideWidth, 0, 0, varLabels, 0, 0, 0)

                ' Slots 64 and 65 share the name "Numbers" and differ in width, 130 and 370, and
                ' in one number, 1758 and 1759.
                items(64) = metrics.BuildNumberedButton(_ButtonType.List_1, "Numbers", 1, 1758, 1037, 130, 0, 0, "", 0, 0, 0)

                items(65) = metrics.BuildNumberedButton(_ButtonType.List_1, "Numbers", 1, 1759, 1037, 370, 0, 0, "", 0, 0, 0)
                items(122) = metrics.BuildSubHeadingPanel("Numbers to Show", 0, 0, 0, 0)
                items(123) = metrics.BuildSubHeadingPanel("Values to display", 0, 0, 0, 0)

                ' `listWidth` 130 sets this combo's width, and the same value is reused for the
                ' output-decimals combo and the two lists in slots 100 and 102.
                items(70) = metrics.BuildButton(_ButtonType.Combo_4, "", "(none)", 9, 52, listWidth, 0, 0, "", 0, 0, 0)

                ' This is the first of four matching groups: a display-order list, then LogName
                ' and LogCharacter combos at `logLeft` 455, then a CorrectionName combo. The
                ' groups use slots 85/86/87/58, 55/56/57/59, 88/89/90/60 and 96/97/98/61.
                items(85) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 1, 1732, 1035, 190, 0, 0, "Col Display Order", 0, 0, 0)

                ' The two log combos carry explicit lefts, so they sit inside an EndScan/BeginScan
                ' pair like the other explicitly placed controls.
                metrics.EndScan()
                ' LogName and LogCharacter both sit at `logLeft` 455 with width 120 and spacing
                ' 25.
                items(86) = metrics.BuildButton(_ButtonType.Combo_4, "LogName", "(none)", 1735, 1036, 120, logLeft, 25, "", 0, 0, 0)
                items(87) = metrics.BuildButton(_ButtonType.Combo_4, "LogCharacter", "(none)", 1734, 1038, 120, logLeft, 25, "", 0, 0, 0)
                metrics.BeginScan()

                correctionWidth = 300
                ' The correction combo is placed from `metrics.FirstColumn` read at this call, 10
                ' units to its right, and is 300 wide.
                items(58) = metrics.BuildButton(_ButtonType.Combo_4, "CorrectionName", "", 1757, 1038, correctionWidth, metrics.FirstColumn + 10, metrics.Padding - 10, "", 0, 0, 0)

                ' This list has the same arguments as slot 85, which starts the second group.
                items(55) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 1, 1732, 1035, 190, 0, 0, "Col Display Order", 0, 0, 0)

                metrics.EndScan()

                items(56) = metrics.BuildButton(_ButtonType.Combo_4, "LogName", "(none)", 1735, 1036, 120, logLeft, 25, "", 0, 0, 0)
                items(57) = metrics.BuildButton(_ButtonType.Combo_4, "LogCharacter", "(none)", 1734, 1038, 120, logLeft, 25, "", 0, 0, 0)

                metrics.BeginScan()


                items(59) = metrics.BuildButton(_ButtonType.Combo_4, "CorrectionName", "", 1757, 1038, correctionWidth, metrics.FirstColumn + 10, metrics.Padding - 10, "", 0, 0, 0)

                items(95) = metrics.BuildSubHeadingPanel("Output Decimals", 0, 0, 0, 0)

                items(71) = metrics.BuildButton(_ButtonType.Combo_4, "PtsOutDecName", "(none)", 9, 52, listWidth, 0, 0, "", 0, 0, 0)

                ' The row label list holds five comma-separated entries, which are passed whole as
                ' the item text of slot 88.
                rowLabelList = "Row Label 1,Row Label 2,Row Label 3,Row Label 4,(GroupID columns)"


                items(88) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 1, 1733, 1037, 190, 0, 0, rowLabelList, 0, 0, 0)

                metrics.EndScan()

                ' In the third and fourth groups the log combos pass 1039 and 1044, where the
                ' first two groups pass 1036 and 1038.
                items(89) = metrics.BuildButton(_ButtonType.Combo_4, "LogName", "(none)", 1735, 1039, 120, logLeft, 25, "", 0, 0, 0)
                items(90) = metrics.BuildButton(_ButtonType.Combo_4, "LogCharacter", "(none)", 1734, 1044, 120, logLeft, 25, "", 0, 0, 0)

                metrics.BeginScan()


                items(60) = metrics.BuildButton(_ButtonType.Combo_4, "CorrectionName", "", 1757, 1038, correctionWidth, metrics.FirstColumn + 10, metrics.Padding - 10, "", 0, 0, 0)

                ' The column label list mirrors the row list with five entries and goes to slot
                ' 96.
                colLabelList = "Col Label 1,Col Label 2,Col Label 3,Col Label 4,(GroupID columns)"


                ' Slot 102 is built between the correction combo and the column label list. Slot
                ' 100 is built the same way, as a `listWidth` list at FirstColumn + 10.
                items(102) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 0, 1755, 1037, listWidth, metrics.FirstColumn + 10, metrics.Padding - 10, "", 0, 0, 0)

                items(96) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 1, 1733, 1037, 190, 0, 0, colLabelList, 0, 0, 0)

                metrics.EndScan()

                items(97) = metrics.BuildButton(_ButtonType.Combo_4, "LogName", "(none)", 1735, 1039, 120, logLeft, 25, "", 0, 0, 0)
                items(98) = metrics.BuildButton(_ButtonType.Combo_4, "LogCharacter", "(none)", 1734, 1044, 120, logLeft, 25, "", 0, 0, 0)

                metrics.BeginScan()


                items(61) = metrics.BuildButton(_ButtonType.Combo_4, "CorrectionName", "", 1757, 1038, correctionWidth, metrics.FirstColumn + 10, metrics.Padding - 10, "", 0, 0, 0)

                items(100) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 0, 1755, 1037, listWidth, metrics.FirstColumn + 10, metrics.Padding - 10, "", 0, 0, 0)
                ' Slot 101 reuses `correctionWidth` 300 as its width.
                items(101) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 0, 1756, 1037, correctionWidth, 0, 0, "", 0, 0, 0)

                ' This starts a new section with values 140 and 180 for the Incomplete Rows and
                ' later groups.
                metrics.Push(140, 180, True)

                items(124) = metrics.BuildHeadingPanel("Incomplete Rows", 0, 0, 0)
                ' The list in slot 3 passes width 0.
                items(3) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 0, 1731, 35, 0, 0, 0, "", 0, 0, 0)

                items(80) = metrics.BuildHeadingPanel("other options", 0, 0, 0)
                ' The table layout is built by a shared ButtonMetrics function from the report
                ' kind and the 4 × 11 size. It is then handed to the spreadsheet in slot 1.
                tableLayout = ButtonMetrics.BuildTableLayout(reportType, tableRows, tableCols)
                items(1) = metrics.BuildSpreadsheet("", tableLayout, 2299, "", 600, 0, 3, 333, 0, 0)

                items(46) = metrics.BuildHeadingPanel("POWER", 0, 0, 0)
                items(49) = metrics.BuildLabelTitle("Column 2 Sample Size", 0, 0, 0, 0)

                metrics.EndScan()
                ' Each POWER row pairs a label at the builder's position with a second label at
                ' `col1Left` 247. The second label is always bracketed by EndScan/BeginScan.
                items(50) = metrics.BuildLabelTitle("Text Column 2 Size", col1Left, 0, 0, 0)
                metrics.BeginScan()

                items(47) = metrics.BuildLabelTitle("Sigma", 0, 0, 0, 0)
                metrics.EndScan()
                items(48) = metrics.BuildLabelTitle("Sigma", col1Left, 0, 0, 0)
                metrics.BeginScan()

                items(51) = metrics.BuildLabelTitle("Loss", 0, 0, 0, 0)
                metrics.EndScan()
                items(52) = metrics.BuildLabelTitle("Text Column Loss", col1Left, 0, 0, 0)
                metrics.BeginScan()


                ' Sections started here and at the later Push calls all use 115 and 110.
                metrics.Push(115, 110, True)

                items(170) = metrics.BuildHeadingPanel("", 0, 0, 0)
                ' PtsOut is the only checkbox in this run built with 1 as its second argument. The
                ' rest pass 0.
                items(171) = metrics.BuildCheckBox("PtsOut", 1, 11, 0, "", 0, 0)
                items(172) = metrics.BuildCheckBox("CorrectionDF", 0, 11, 0, "", 0, 0)

                'destination results
                items(179) = metrics.BuildCheckBox("PowerDF", 0, 11, 0, "", 0, 0)

                ' Slot 179 (PowerDF) is built just before this one, so in this run the order of
                ' calls differs from slot order. Calls, not slot numbers, set the sequence.
                items(173) = metrics.BuildCheckBox("Correction", 0, 11, 0, "", 0, 0)
                items(174) = metrics.BuildCheckBox("DataNumber", 0, 11, 0, "", 0, 0)
                items(175) = metrics.BuildCheckBox("RowIDName", 0, 11, 0, "", 0, 0)
                items(176) = metrics.BuildCheckBox("G1ID", 0, 11, 0, "", 0, 0)
                items(177) = metrics.BuildCheckBox("DecimalPlaces", 0, 11, 0, "", 0, 0)

                ' Only RowFixedLabel passes extra text here ("VarNumber").
                items(178) = metrics.BuildCheckBox("RowFixedLabel", 0, 11, 0, "VarNumber", 0, 0)


                '#################################### text edit boxes
                textLeft = 63 'em.dialogform.txtleft

                ' `textLeft` 63 is the left offset for these three checkboxes and sets the combo
                ' below at 63 + 100 = 163.
                items(17) = metrics.BuildCheckBox("RowLabels", 1, 11, textLeft, "", 0, 0)
                items(18) = metrics.BuildCheckBox("ColLabels", 1, 11, textLeft, "", 0, 0)
                items(19) = metrics.BuildCheckBox("CornerText", 0, 11, textLeft, "", 0, 0)

                '#################################### Combo Controls
                metrics.EndScan()
                ' The labels combo is 320 wide at `textLeft` + 100 and is placed explicitly, hence
                ' the EndScan/BeginScan pair.
                items(20) = metrics.BuildButton(_ButtonType.Combo_4, "LabelsName", "", 1752, 1022, 320, textLeft + 100, 3, "", 0, 0, 0)
                metrics.BeginScan()

                items(180) = metrics.BuildSubHeadingPanel("Values to display", 0, 0, 0, 0)

                ' `checkLeft` reads FirstColumn once and adds 25. All eight checkboxes in this
                ' block share that indent.
                checkLeft = metrics.FirstColumn + 25
                items(181) = metrics.BuildCheckBox("PtsOut", 0, 11, checkLeft, "", 0, 0)
                items(182) = metrics.BuildCheckBox("CorrectionDF", 0, 11, checkLeft, "", 0, 0)

                items(183) = metrics.BuildCheckBox("Correction", 0, 11, checkLeft, "", 0, 0)

                items(184) = metrics.BuildCheckBox("DataNumber", 0, 11, checkLeft, "", 0, 0)

                items(185) = metrics.BuildCheckBox("RowIDName", 0, 11, checkLeft, "", 0, 0)
                items(186) = metrics.BuildCheckBox("G1ID", 0, 11, checkLeft, "", 0, 0)
                items(187) = metrics.BuildCheckBox("DecimalPlaces", 0, 11, checkLeft, "", 0, 0)

                items(188) = metrics.BuildCheckBox("RowFixedLabel", 0, 11, checkLeft, "", 0, 0)


                items(82) = metrics.BuildHeadingPanel("Power", 0, 0, 0)
                ' This combo passes 118 where most combos pass 0 or a padding value.
                items(142) = metrics.BuildButton(_ButtonType.Combo_4, "", "(none)", 1602, 50, 60, 0, 118, "", 0, 0, 0)
                metrics.EndScan()
                ' The Display label is placed at a literal 215, the same number as `distLeft`, but
                ' it does not follow changes to `distLeft`.
                items(143) = metrics.BuildLabel("Display", 215, 0, 0, 0)
                metrics.BeginScan()

                items(127) = metrics.BuildCheckBox("Alpha", 0, 11, 0, "", 0, 0)
                ' Caption and extra text here come from the string table instead of literals, and
                ' the third argument is 14 instead of 11.
                items(128) = metrics.BuildCheckBox(StringTable.GetString(584837), 0, 14, 0, StringTable.GetString(584898), 0, 0)

                metrics.EndScan()

                ' Slot 146 is placed with explicit left 270 and spacing 55 between an EndScan and
                ' a BeginScan.
                items(146) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 0, 1604, 36, 140, 270, 55, "", 0, 0, 0)

                metrics.BeginScan()
                metrics.BeginScan()

                ' Power Value follows the second of two consecutive BeginScan calls.
                items(134) = metrics.BuildHeadingPanel("Power Value", 0, 0, 0)
                items(118) = metrics.BuildSubHeadingPanel("Values to display", 0, 0, 0, 0)

                ' From here on the checkboxes pass distinct third arguments (19, 21, 32, 23, 24,
                ' 25, 26) instead of the 11 used above.
                items(129) = metrics.BuildCheckBox("Power", 0, 19, 0, "", 0, 0)

                items(130) = metrics.BuildCheckBox("NCP", 0, 21, 0, "", 0, 0)

                ' Only CritF carries extra text ("Direction").
                items(139) = metrics.BuildCheckBox("CritF", 0, 32, 0, "Direction", 0, 0)

                metrics.EndScan()

                ' DF1 and DF2 use `controlWidth` 120 at explicit lefts 125 and 260 with spacing
                ' 30.
                items(140) = metrics.BuildSizedButton(_ButtonType.TextBox_3, "DF1", "", 33, 0, controlWidth, 125, 30, "", 0, 0, 0, 0)
                items(141) = metrics.BuildSizedButton(_ButtonType.TextBox_3, "DF2", "", 34, 0, controlWidth, 260, 30, "", 0, 0, 0, 0)

                metrics.BeginScan()


                items(144) = metrics.BuildSubHeadingPanel("Decimals", 0, 0, 0, 0)


                ' The decimals checkbox is followed by an explicitly placed combo at left 240 with
                ' 146 as its spacing argument.
                items(103) = metrics.BuildCheckBox("DecimalPlaces", 0, 23, 0, "", 0, 0)

                metrics.EndScan()

                items(104) = metrics.BuildButton(_ButtonType.Combo_4, "", "", 651, 37, 0, 240, 146, "", 0, 0, 0)

                metrics.BeginScan()

                items(75) = metrics.BuildCheckBox("NonCenPar", 0, 24, 0, "", 0, 0)
                items(132) = metrics.BuildCheckBox("NCP", 0, 25, 0, "", 0, 0)

                items(135) = metrics.BuildHeadingPanel("", 0, 0, 0)
                items(131) = metrics.BuildCheckBox("Alpha", 0, 26, 0, "", 0, 0)


                metrics.EndScan()

                ' This is the second "PtsOutDecName" combo. It differs from slot 71 in its number,
                ' 54 instead of 52, its width `controlWidth`, and its explicit left of 240.
                items(149) = metrics.BuildButton(_ButtonType.Combo_4, "PtsOutDecName", "(none)", 9, 54, controlWidth, 240, 130, "", 0, 0, 0)

                metrics.BeginScan()

                metrics.Push(115, 110, True)
                items(84) = metrics.BuildHeadingPanel("Column Heading", 0, 0, 0)
                ' Slots 72 and 73 are lists with zero width, so their width comes from the builder
                ' or the item itself.
                items(72) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                items(73) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 0, 4, 285, 0, 0, 0, "", 0, 0, 0)
                items(150) = metrics.BuildHeadingPanel("Column Heading", 0, 0, 0)
                ' Eleven identical lists (1607, 76, width 120, spacing 260) differ only in their
                ' third argument: 0, 0, 7, six 6s, 3 and 8.
                items(151) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 0, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                items(152) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 0, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                items(153) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 7, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                items(154) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                items(155) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                items(156) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                items(157) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                items(158) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                items(159) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                items(160) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 3, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                items(161) = metrics.BuildNumberedButton(_ButtonType.List_1, "", 8, 1607, 76, 120, 0, 260, "", 0, 0, 0)

                ' A new section starts for the Decimals group and its three plot blocks.
                metrics.Push(115, 110, True)
                items(83) = metrics.BuildHeadingPanel("Decimals", 0, 0, 0)
                ' The saved level is restored before each later block. Each block then starts at
                ' its own vertical offset: the current one, then 230, then 440, after which the
                ' offset is set back to 35.
                metrics.SaveLevel()

                ' The checkbox sits above the histogram command in the first block.
                items(76) = metrics.BuildCheckBox("OutTitle", 0, 108, 0, "", 0, 0)

                ' The command gets the whole items array and the next slot number (25 after slot
                ' 24). The probability and box-plot commands below follow the same pattern with 29
                ' and 36.
                items(24) = metrics.HistogramCommand(_HistoPlotSubType.Regular, 25, items, 0)

                ' Restoring returns to the level saved at SaveLevel so the second block lines up
                ' with the first. The offset of 230 is applied on the next line.
                metrics.RestoreLevel()
                'plot configs
                metrics.SetYOffset(230)

                ' PrintOptions checkboxes appear twice, in slots 77 and 78, one per later plot
                ' block.
                items(77) = metrics.BuildCheckBox("PrintOptions", 0, 108, 0, "", 0, 0)

                ' The probability plot for many groups is passed the array and slot 29.
                items(28) = metrics.ProbabilityPlotCommand(_ProbPlotSubType.ManyGroups, 29, items, 0, 0)

                ' Restoring again brings the third block back to the same saved level, and the
                ' next line sets it 440 down.
                metrics.RestoreLevel()
                'plot configs
                metrics.SetYOffset(440)

                ' This checkbox heads the third block.
                items(78) = metrics.BuildCheckBox("PrintOptions", 0, 108, 0, "", 0, 0)

                ' Box-plot command passes slot 36 along with the array, then the offset is reset
                ' to 35 on the next line.
                items(35) = metrics.BuildButtonCommand(_ButtonType.ButtonBoxPlot1_61, 36, items, 0, 0, 0, 1, 1, 0, 0, 0)

                metrics.SetYOffset(35)
                'increment variables must be placed after text variables
                items(108) = metrics.BuildSubHeadingPanel("Choose Text Variables", 0, 0, 0, 0)
                ' A second save point opens three group-sequence blocks laid out the same way at
                ' the current offset, then 230, then 440.
                metrics.SaveLevel()

                ' CI is the only checkbox in these three blocks with 1 as its second argument.
                ' PowerCI and PowerCI2 pass 0.
                items(109) = metrics.BuildCheckBox("CI", 1, 108, 0, "", 0, 0)
                ' Each group-sequence command gets the array and the next slot number: 111, 165
                ' and 168.
                items(110) = metrics.GroupSequenceCommand(_PlotSubType.OneGroup, 111, items, 0, 0, 1, 1)

                ' This restores the second save point before the PowerCI block.
                metrics.RestoreLevel()
                'plot configs
                metrics.SetYOffset(230)

                items(163) = metrics.BuildCheckBox("PowerCI", 0, 108, 0, "", 0, 0)
                ' The PowerCI block mirrors the CI block, using slot 164 with 165 passed as its
                ' next slot.
                items(164) = metrics.GroupSequenceCommand(_PlotSubType.OneGroup, 165, items, 0, 0, 1, 1)

                metrics.RestoreLevel()
                'plot configs
                metrics.SetYOffset(440)

                items(166) = metrics.BuildCheckBox("PowerCI2", 0, 108, 0, "", 0, 0)
                items(167) = metrics.GroupSequenceCommand(_PlotSubType.OneGroup, 168, items, 0, 0, 1, 1)

                ' The offset is set back to 35 before the final run of labels and spacers.
                metrics.SetYOffset(35)
                ' Spacers separate the label groups that follow, with heights 5 or 10.
                items(211) = metrics.BuildSpacer(5)

                'Alpha
                items(191) = metrics.BuildLabelTitle("Alpha", 0, 0, 0, 0)
                ' Slots 191 to 212 are filled out of numeric order: 209 and 210 come before 196,
                ' and 211 and 212 come first.
                items(212) = metrics.BuildSpacer(10)
                'Type Of Power Analysis
                items(192) = metrics.BuildLabelTitle("Type Of Power Analysis", 0, 0, 0, 0)
                ' Model, ModelSignificance and Variable follow the analysis-type title with no
                ' spacer between them.
                items(193) = metrics.BuildLabelTitle("Model", 0, 0, 0, 0)
                items(194) = metrics.BuildLabelTitle("ModelSignificance", 0, 0, 0, 0)
                items(195) = metrics.BuildLabelTitle("Variable", 0, 0, 0, 0)
                items(210) = metrics.BuildSpacer(10)
                'N
                items(209) = metrics.BuildLabelTitle("N", 0, 0, 0, 0)
                ' This spacer is slot 196, built after slot 209.
                items(196) = metrics.BuildSpacer(10)
                'Groups
                items(197) = metrics.BuildLabelTitle("Groups", 0, 0, 0, 0)
                ' The groups, delta, sigma, mean and variable titles run without spacers until
                ' slot 206.
                items(198) = metrics.BuildLabelTitle("Groups Type", 0, 0, 0, 0)
                'Delta
                items(199) = metrics.BuildLabelTitle("Delta", 0, 0, 0, 0)
                'Delta Type
                items(200) = metrics.BuildLabelTitle("DeltaType", 0, 0, 0, 0)
                'VarType
                items(201) = metrics.BuildLabelTitle("VarType", 0, 0, 0, 0)
                'Sigma
                items(202) = metrics.BuildLabelTitle("Sigma", 0, 0, 0, 0)
                'Sigma Type
                items(203) = metrics.BuildLabelTitle("SigmaType", 0, 0, 0, 0)
                'Mean
                items(204) = metrics.BuildLabelTitle("Mean", 0, 0, 0, 0)
                'Variable Type
                items(205) = metrics.BuildLabelTitle("VariableType", 0, 0, 0, 0)
                ' The last spacer comes before the two model titles.
                items(206) = metrics.BuildSpacer(10)
                'Model type
                items(207) = metrics.BuildLabelTitle("ModelType", 0, 0, 0, 0)
                ' ModelN in slot 208 is the last control built. Slots above 212 up to 220 are
                ' never written, and neither are the other gaps.
                items(208) = metrics.BuildLabelTitle("ModelN", 0, 0, 0, 0)

        End Select
    End Sub


End Module
End Namespace
