Imports FENBEFEN.Enums

Namespace Reporting
''' <summary>
''' The module declares no fields, so BuildPage keeps nothing between calls. Everything it produces
''' leaves through its ByRef arguments or through the calls it makes on builder, in the order
''' written.
''' </summary>
Module PageLayouts3
    ''' <summary>
    ''' Fills in the layout for one procedure id. title, lastIndex and controls go back to the
    ''' caller through ByRef; procedureId is read but never changed. Any id other than 394 or 356
    ''' returns with every argument untouched, so the caller keeps whatever array it passed in.
    ''' </summary>
    Public Sub BuildPage(ByRef procedureId As Integer, ByRef title As String, ByRef lastIndex As Integer, ByRef controls As String(), ByRef builder As ButtonMetrics.ButtonWidthCalculator)
        ' Neither case reads procedureId after this test, so each Case block is a separate,
        ' complete recipe. For any other id, builder is never touched, so a Nothing builder raises
        ' no error then. For 394 or 356, the first builder.Push call needs a live builder.
        Select Case procedureId
            ' Six Push calls split this case into sections, the first before any control is built.
            ' Each later section opens with a BuildHeadingPanel call, so a new section normally
            ' means a Push followed by a heading.
            Case 394
                title = StringTable.GetString(739280)
                ' The ReDim below reads lastIndex, so this assignment has to come first. Swapping
                ' the two would size the array from whatever value the caller passed in.
                lastIndex = 167
                ' ReDim without Preserve throws away any earlier array and makes lastIndex + 1 =
                ' 168 slots, numbered 0 to 167. lastIndex must stay at least the highest index
                ' assigned below, which is 167 for controls(167). Assigning a higher index would
                ' throw IndexOutOfRangeException. Slots this variant never assigns, such as 0 and
                ' 4, stay Nothing.
                ReDim controls(lastIndex)

                Dim listWidth As Integer = 110
                Dim listColumns As Integer = 3
                ' Only the first Push of each case takes a Boolean third argument. Later section
                ' breaks use two integers, or three integers with -5.
                builder.Push(105, 180, True)
                ' Element 0 is the left edge of column 0, and the other three are the 125-wide
                ' steps added by the loop. Changing only element 0 shifts every edge by the same
                ' amount: 144 becomes 45 in case 356, and the last edge moves from 519 to 420.
                Dim columnEdges As Integer() = New Integer() {144, 125, 125, 125}
                ' This loop turns the widths into running edges, so {144, 125, 125, 125} becomes
                ' {144, 269, 394, 519}. It must start at 1 so that each entry adds the edge before
                ' it, which is already summed.
                For columnIndex As Integer = 1 To 3
                    columnEdges(columnIndex) += columnEdges(columnIndex - 1)
                Next
                ' controls(143) is the first control built in this case. Like every heading here,
                ' it passes 0, 0, 0 after its text.
                controls(143) = builder.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                ' controls(82) and controls(81) take fixed numbers, 140 and 370, as their second
                ' argument. Later label titles take columnEdges(n) - 6 in that place instead.
                controls(82) = builder.BuildLabelTitle(StringTable.GetString(586844), 140, 0, 0, 0)
                ' EndScan before controls(81) and BeginScan after it bracket that one label. The
                ' same pattern brackets controls(2) below.
                builder.EndScan()
                controls(81) = builder.BuildLabelTitle(StringTable.GetString(586863), 370, 0, 0, 0)
                builder.BeginScan()
                ' controls(1) and controls(3) are the same kind of text box and share string
                ' 574821. They differ only in their first string and in the number after it, 536
                ' against 535.
                controls(1) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(739389), StringTable.GetString(574821), 536, 0, 0, 0, "", 0, 0, 0)
                builder.EndScan()
                ' listWidth 110 and listColumns 3 are used only by this list.
                controls(2) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(680052), 5, 1488, 540, listWidth, 370, listColumns, "", 0, 0, 0)
                builder.BeginScan()
                controls(3) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(739416), StringTable.GetString(574821), 535, 0, 0, 0, "", 0, 0, 0)
                ' Both FormatNumberList calls pass an empty second argument. Their results feed
                ' only layoutText and nothing else in this case.
                Dim datasetText As String = builder.FormatNumberList(StringTable.GetString(739445), "")
                Dim responseText As String = builder.FormatNumberList(StringTable.GetString(739575), "")
                ' The text is built symmetrically: dataset, response, string 37148, response,
                ' string 37148, dataset. Each formatted piece is computed once and used twice.
                ' Only controls(45) takes this text.
                Dim layoutText As String = datasetText & responseText & StringTable.GetString(37148) & responseText & StringTable.GetString(37148) & datasetText
                builder.BeginScan()
                ' BuildSubHeadingPanel takes one more trailing integer than BuildHeadingPanel:
                ' four zeros against three. Converting one call into the other means adding or
                ' dropping that argument.
                controls(145) = builder.BuildHeadingPanel(StringTable.GetString(739676), 0, 0, 0)
                controls(144) = builder.BuildSubHeadingPanel(StringTable.GetString(739689), 0, 0, 0, 0)
                ' layoutText goes in the ninth argument, where every other list here passes "".
                ' The sixth argument, 300, becomes 410 in case 356.
                controls(45) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(739764), 0, 1710, 559, 300, 0, 0, layoutText, 0, 0, 0)
                ' SetLevels runs once per case, after the top lists and before the first column
                ' title. Every SaveLevel and RestoreLevel below happens after it.
                builder.SetLevels(0, 30, 80)
                ' Column titles sit 6 units left of the edge their boxes use. That gives 144 - 6 =
                ' 138 here and 394 - 6 = 388 for controls(5). Titles are placed only at columns 0
                ' and 2.
                controls(14) = builder.BuildLabelTitle(StringTable.GetString(739787), columnEdges(0) - 6, 0, 0, 0)
                builder.EndScan()
                ' controls(5) is built between an EndScan and a BeginScan, as controls(81) was,
                ' while controls(14) for column 0 stays inside the scan. The blank title
                ' controls(158) repeats this pattern for the second group.
                controls(5) = builder.BuildLabelTitle(StringTable.GetString(739852), columnEdges(2) - 6, 0, 0, 0)
                builder.BeginScan()
                ' One SaveLevel serves all four columns. A RestoreLevel comes before each column
                ' after the first, and none follows the last column. A new column needs its own
                ' RestoreLevel in front of it, not another SaveLevel.
                builder.SaveLevel()
                ' Only the first box of each group passes 1 as the second argument; the others
                ' pass 0. The third arguments 570 to 575, 566 and 564 repeat in the same order in
                ' every group that uses them.
                controls(42) = builder.BuildCheckBox(StringTable.GetString(739921), 1, 570, columnEdges(0), "", 0, 0)
                controls(43) = builder.BuildCheckBox(StringTable.GetString(739958), 0, 571, columnEdges(0), "", 0, 0)
                controls(44) = builder.BuildCheckBox(StringTable.GetString(739999), 0, 572, columnEdges(0), "", 0, 0)
                controls(40) = builder.BuildCheckBox(StringTable.GetString(740040), 0, 573, columnEdges(0), "", 0, 0)
                builder.RestoreLevel()
                controls(41) = builder.BuildCheckBox(StringTable.GetString(740093), 0, 574, columnEdges(1), "", 0, 0)
                controls(38) = builder.BuildCheckBox(StringTable.GetString(740134), 0, 575, columnEdges(1), "", 0, 0)
                controls(39) = builder.BuildCheckBox(StringTable.GetString(740179), 0, 566, columnEdges(1), "", 0, 0)
                controls(37) = builder.BuildCheckBox(StringTable.GetString(740228), 0, 564, columnEdges(1), "", 0, 0)
                builder.RestoreLevel()
                ' Column 2 opens with 1 as the second argument, like column 0 at controls(42). The
                ' first boxes of columns 1 and 3, controls(41) and controls(10), pass 0.
                controls(11) = builder.BuildCheckBox(StringTable.GetString(740277), 1, 570, columnEdges(2), "", 0, 0)
                controls(12) = builder.BuildCheckBox(StringTable.GetString(740318), 0, 571, columnEdges(2), "", 0, 0)
                controls(13) = builder.BuildCheckBox(StringTable.GetString(740363), 0, 572, columnEdges(2), "", 0, 0)
                controls(9) = builder.BuildCheckBox(StringTable.GetString(740408), 0, 573, columnEdges(2), "", 0, 0)
                builder.RestoreLevel()
                ' Column 3 uses columnEdges(3), which is 519 in this case and 420 in case 356,
                ' each 125 past column 2.
                controls(10) = builder.BuildCheckBox(StringTable.GetString(740465), 0, 574, columnEdges(3), "", 0, 0)
                controls(7) = builder.BuildCheckBox(StringTable.GetString(740510), 0, 575, columnEdges(3), "", 0, 0)
                controls(8) = builder.BuildCheckBox(StringTable.GetString(740559), 0, 566, columnEdges(3), "", 0, 0)
                controls(6) = builder.BuildCheckBox(StringTable.GetString(740612), 0, 564, columnEdges(3), "", 0, 0)
                ' The indices follow the order the boxes were built, column by column. A box that
                ' is added, removed or moved must be changed here too. Otherwise the sequence
                ' names a slot that is Nothing, or leaves out one that is filled.
                builder.AddSequence(New Integer() {42, 43, 44, 40, 41, 38, 39, 37, 11, 12, 13, 9, 10, 7, 8, 6})

                ' controls(23) titles the second grid at 144 - 6 = 138, the same offset and column
                ' as controls(14).
                controls(23) = builder.BuildLabelTitle(StringTable.GetString(740665), columnEdges(0) - 6, 0, 0, 0)
                builder.EndScan()
                ' This title passes an empty string as its text and 394 - 6 = 388 as its second
                ' argument, the same as controls(5). Columns 2 and 3 of this grid therefore get a
                ' title call with no text.
                controls(158) = builder.BuildLabelTitle("", columnEdges(2) - 6, 0, 0, 0)
                builder.BeginScan()
                ' The second grid repeats the first one's level pattern: one SaveLevel, then a
                ' RestoreLevel before each of columns 1, 2 and 3.
                builder.SaveLevel()
                ' Column 0 again starts with 1 as the second argument. Columns 1 to 3 of this grid
                ' pass 0 for every box.
                controls(20) = builder.BuildCheckBox(StringTable.GetString(341294), 1, 570, columnEdges(0), "", 0, 0)
                controls(21) = builder.BuildCheckBox(StringTable.GetString(740710), 0, 571, columnEdges(0), "", 0, 0)
                controls(22) = builder.BuildCheckBox(StringTable.GetString(740715), 0, 572, columnEdges(0), "", 0, 0)
                controls(18) = builder.BuildCheckBox(StringTable.GetString(740720), 0, 573, columnEdges(0), "", 0, 0)
                builder.RestoreLevel()
                controls(19) = builder.BuildCheckBox(StringTable.GetString(740731), 0, 574, columnEdges(1), "", 0, 0)
                controls(16) = builder.BuildCheckBox(StringTable.GetString(740736), 0, 575, columnEdges(1), "", 0, 0)
                controls(17) = builder.BuildCheckBox(StringTable.GetString(740743), 0, 566, columnEdges(1), "", 0, 0)
                controls(15) = builder.BuildCheckBox(StringTable.GetString(740752), 0, 564, columnEdges(1), "", 0, 0)
                builder.RestoreLevel()
                ' This column and the next one take the separate run 1440 to 1447 as the third
                ' argument, one number per box. They do not use the repeated 570 to 575, 566, 564
                ' run.
                controls(110) = builder.BuildCheckBox(StringTable.GetString(740761), 0, 1440, columnEdges(2), "", 0, 0)
                controls(111) = builder.BuildCheckBox(StringTable.GetString(740778), 0, 1441, columnEdges(2), "", 0, 0)
                controls(112) = builder.BuildCheckBox(StringTable.GetString(740797), 0, 1442, columnEdges(2), "", 0, 0)
                controls(113) = builder.BuildCheckBox(StringTable.GetString(740816), 0, 1443, columnEdges(2), "", 0, 0)
                builder.RestoreLevel()
                controls(114) = builder.BuildCheckBox(StringTable.GetString(740829), 0, 1444, columnEdges(3), "", 0, 0)
                controls(115) = builder.BuildCheckBox(StringTable.GetString(740850), 0, 1445, columnEdges(3), "", 0, 0)
                controls(116) = builder.BuildCheckBox(StringTable.GetString(740871), 0, 1446, columnEdges(3), "", 0, 0)
                controls(117) = builder.BuildCheckBox(StringTable.GetString(740894), 0, 1447, columnEdges(3), "", 0, 0)
                ' Sixteen indices: first the eight boxes with the repeated run, then 110 to 117 in
                ' ascending order.
                builder.AddSequence(New Integer() {20, 21, 22, 18, 19, 16, 17, 15, 110, 111, 112, 113, 114, 115, 116, 117})

                ' This group has only two columns, so it needs one SaveLevel and one RestoreLevel,
                ' and its sequence holds eight indices. Its labels reuse the strings of the group
                ' above, starting at 341294 and 740710.
                controls(24) = builder.BuildSubHeadingPanel(StringTable.GetString(740917), 0, 0, 0, 0)
                ' controls(25) reuses string 740665 and the offset 138 from controls(23). Only
                ' column 0 gets a title, so no EndScan and BeginScan pair is needed around this
                ' group.
                controls(25) = builder.BuildLabelTitle(StringTable.GetString(740665), columnEdges(0) - 6, 0, 0, 0)
                builder.SaveLevel()
                controls(31) = builder.BuildCheckBox(StringTable.GetString(341294), 1, 570, columnEdges(0), "", 0, 0)
                controls(32) = builder.BuildCheckBox(StringTable.GetString(740710), 0, 571, columnEdges(0), "", 0, 0)
                controls(33) = builder.BuildCheckBox(StringTable.GetString(740715), 0, 572, columnEdges(0), "", 0, 0)
                controls(29) = builder.BuildCheckBox(StringTable.GetString(740720), 0, 573, columnEdges(0), "", 0, 0)
                builder.RestoreLevel()
                controls(30) = builder.BuildCheckBox(StringTable.GetString(740731), 0, 574, columnEdges(1), "", 0, 0)
                controls(27) = builder.BuildCheckBox(StringTable.GetString(740736), 0, 575, columnEdges(1), "", 0, 0)
                controls(28) = builder.BuildCheckBox(StringTable.GetString(740743), 0, 566, columnEdges(1), "", 0, 0)
                controls(26) = builder.BuildCheckBox(StringTable.GetString(740752), 0, 564, columnEdges(1), "", 0, 0)
                ' Each pair of columns fills eight consecutive slots in a fixed pattern around a
                ' base n: n, n+1, n+2, n-2, then n-1, n-4, n-3, n-5. For n = 31 that gives 31, 32,
                ' 33, 29, 30, 27, 28, 26, which is slots 26 to 33. With n = 42 and n = 11 the
                ' first grid yields slots 37 to 44 and 6 to 13.
                builder.AddSequence(New Integer() {31, 32, 33, 29, 30, 27, 28, 26})

                ' Only case 394 builds this heading and the labels at 150 to 156, so in case 356
                ' those slots stay Nothing. Here Push(160, 120) follows these labels.
                controls(155) = builder.BuildHeadingPanel(StringTable.GetString(741020), 0, 0, 0)
                controls(150) = builder.BuildLabelTitle(StringTable.GetString(741065), 0, 0, 0, 0)
                controls(156) = builder.BuildLabelTitle(StringTable.GetString(741164), 0, 0, 0, 0)
                controls(152) = builder.BuildLabelTitle(StringTable.GetString(741213), 0, 0, 0, 0)
                controls(153) = builder.BuildLabelTitle(StringTable.GetString(741224), 0, 0, 0, 0)
                controls(154) = builder.BuildLabelTitle(StringTable.GetString(741283), 0, 0, 0, 0)
                controls(151) = builder.BuildLabelTitle(StringTable.GetString(741427), 0, 0, 0, 0)
                builder.Push(160, 120)

                ' This section holds two headings, controls(146) and controls(70), and ends at
                ' Push(160, 130). No SaveLevel, RestoreLevel or AddSequence is used inside it.
                controls(146) = builder.BuildHeadingPanel(StringTable.GetString(675371), 0, 0, 0)
                controls(46) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587318), StringTable.GetString(587333), 131, 528, 0, 0, 0, "", 0, 0, 0)
                ' BuildSizedButton takes one more trailing integer than BuildButton: thirteen
                ' arguments against twelve. The three text boxes are built in slot order 49, 47,
                ' 48, with the numbers 531, 529, 530 in the same order.
                controls(49) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(587346), StringTable.GetString(28070), 531, 0, 0, 0, 0, "", 0, 0, 0, 0)
                controls(47) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(587365), StringTable.GetString(20311), 529, 0, 0, 0, 0, "", 0, 0, 0, 0)
                controls(48) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(587390), StringTable.GetString(28073), 530, 0, 0, 0, 0, "", 0, 0, 0, 0)
                ' controls(50) passes 129 and 1438. controls(51) passes 140 and 542. Both pass
                ' zeros for the three sizes that controls(66) and controls(67) fill.
                controls(50) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(578620), StringTable.GetString(91645), 129, 1438, 0, 0, 0, "", 0, 0, 0)
                controls(51) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(419974), StringTable.GetString(587415), 140, 542, 0, 0, 0, "", 0, 0, 0)

                controls(70) = builder.BuildHeadingPanel(StringTable.GetString(741456), 0, 0, 0)
                ' controls(71) is the only control under heading controls(70). It passes 1490 and
                ' 1439.
                controls(71) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(741509), StringTable.GetString(741558), 1490, 1439, 0, 0, 0, "", 0, 0, 0)
                builder.Push(160, 130)

                ' This panel lies between two Push(160, 130) calls. None of its ten checkboxes or
                ' two combos is passed to AddSequence in this method.
                controls(147) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                ' Every box in this panel passes 1437 as the third argument. Only controls(167),
                ' 55, 53 and 65 pass 1 as the second.
                controls(167) = builder.BuildCheckBox(StringTable.GetString(741573), 1, 1437, 0, "", 0, 0)
                controls(55) = builder.BuildCheckBox(StringTable.GetString(582549), 1, 1437, 0, "", 0, 0)
                controls(56) = builder.BuildCheckBox(StringTable.GetString(741652), 0, 1437, 0, "", 0, 0)
                controls(53) = builder.BuildCheckBox(StringTable.GetString(741689), 1, 1437, 0, "", 0, 0)
                controls(62) = builder.BuildCheckBox(StringTable.GetString(741750), 0, 1437, 0, "", 0, 0)
                controls(61) = builder.BuildCheckBox(StringTable.GetString(741847), 0, 1437, 0, "", 0, 0)
                controls(57) = builder.BuildCheckBox(StringTable.GetString(741902), 0, 1437, 0, "", 0, 0)
                controls(64) = builder.BuildCheckBox(StringTable.GetString(623911), 0, 1437, 0, "", 0, 0)
                ' This is the only checkbox that passes a non-empty fifth argument, string 741998.
                controls(65) = builder.BuildCheckBox(StringTable.GetString(741963), 1, 1437, 0, StringTable.GetString(741998), 0, 0)
                ' controls(66) and controls(67) both pass 320, 59 and 86 as their trailing sizes,
                ' where most other combos pass zeros.
                controls(66) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(742013), StringTable.GetString(742052), 247, 1435, 320, 59, 86, "", 0, 0, 0)
                controls(67) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(742099), StringTable.GetString(631201), 248, 1436, 320, 59, 86, "", 0, 0, 0)
                ' controls(58) is built after the two combos even though it uses the same 1437 as
                ' the checkboxes above. It is the last control before the Push.
                controls(58) = builder.BuildCheckBox(StringTable.GetString(742120), 0, 1437, 0, "", 0, 0)
                builder.Push(160, 130)

                ' No Push separates controls(149) from the second heading, controls(96), so both
                ' headings and their lists fall in one section that ends with Push(110, 110, -5).
                controls(149) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                controls(54) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(584679), StringTable.GetString(5748), 1606, 217, 0, 0, 0, "", 0, 0, 0)
                ' controls(52) passes 5 and 278 where the lists under controls(96) pass 1607 and
                ' 2514. Its third argument is 0.
                controls(52) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                controls(96) = builder.BuildHeadingPanel(StringTable.GetString(617379), 0, 0, 0)
                ' Every list in this block passes 1607 and 2514. Only the third argument changes,
                ' ranging from 0 to 8.
                controls(97) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(36975), 5, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(98) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(36980), 5, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(99) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(742153), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(100) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(651126), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(101) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625908), 8, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(102) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580639), 4, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                ' controls(106) is built between controls(102) and controls(103), so build order
                ' and slot order differ here. No AddSequence covers these lists, so that order is
                ' never recorded as a sequence.
                controls(106) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(629119), 6, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(103) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(737178), 3, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(104) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(742202), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                ' controls(105) uses string 587318, the same label string as combo controls(46).
                controls(105) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(587318), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(126) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(630044), 3, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                ' This is the only Push with a negative third argument, -5.
                builder.Push(110, 110, -5)

                controls(34) = builder.BuildHeadingPanel(StringTable.GetString(742245), 0, 0, 0)
                controls(35) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(742334), StringTable.GetString(593592), 1491, 1434, 0, 0, 0, "", 0, 0, 0)
                ' EndScan before controls(36) and BeginScan after it bracket that single combo, as
                ' at the top of the page.
                builder.EndScan()
                ' 328 is the seventh argument here, and SetYOffset later receives the same 328.
                ' Changing one without the other leaves the two numbers different.
                controls(36) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(742369), StringTable.GetString(742404), 1492, 1433, 0, 328, 0, "", 0, 0, 0)
                builder.BeginScan()

                controls(148) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                builder.SaveLevel()
                ' Every checkbox in this plot section passes 1 and 226, unlike the grid boxes,
                ' which pass 570 to 575, 566, 564 or 1440 to 1447.
                controls(59) = builder.BuildCheckBox(StringTable.GetString(742413), 1, 226, 0, "", 0, 0)
                ' Each plot command gets the whole controls array and a second index, here 125.
                ' This method never assigns that index itself. The sequence lists it right after
                ' the command's own slot (124, 125), so keep the two numbers together when a plot
                ' is moved or added.
                controls(124) = builder.CumulativeFailurePlotCommand(_PlotSubType.ReferencePlot, 125, controls, 0, 0, 0)
                controls(60) = builder.BuildCheckBox(StringTable.GetString(742446), 1, 226, 0, "", 0, 0)
                ' Each plot command here gets the controls array while it is still being filled.
                ' Slots built later in this case are still Nothing when the command runs.
                controls(68) = builder.CumulativeFailurePlotCommand(_PlotSubType.ReferencePlot, 69, controls, 0, 0, 0)
                controls(107) = builder.BuildCheckBox(StringTable.GetString(742493), 1, 226, 0, "", 0, 0)
                ' This is the only plot using ReferencePlotNoCILines. The first two cumulative
                ' plots, controls(124) and controls(68), use ReferencePlot.
                controls(108) = builder.CumulativeFailurePlotCommand(_PlotSubType.ReferencePlotNoCILines, 109, controls, 0, 0, 0)
                controls(90) = builder.BuildCheckBox(StringTable.GetString(742540), 1, 226, 0, "", 0, 0)
                ' Scatter commands take two more trailing arguments than cumulative ones, here 1
                ' and 1. The four scatter plots go ResidvsXwLoess, ResidvsXwMdlwLoess,
                ' ResidvsXwMdlwLoess, ResidvsXwLoess, with extra indices 77, 129, 73 and 95.
                controls(76) = builder.ScatterPlotCommand(_PlotSubType.ResidvsXwLoess, 77, controls, 0, 0, 1, 1)
                ' The first four checkbox and plot pairs come after one SaveLevel. RestoreLevel
                ' and then SetYOffset(328) come before the remaining four pairs. The same 328 is
                ' also passed when building controls(36).
                builder.RestoreLevel()
                builder.SetYOffset(328)
                controls(87) = builder.BuildCheckBox(StringTable.GetString(742567), 1, 226, 0, "", 0, 0)
                controls(128) = builder.ScatterPlotCommand(_PlotSubType.ResidvsXwMdlwLoess, 129, controls, 0, 0, 1, 1)
                controls(88) = builder.BuildCheckBox(StringTable.GetString(742606), 1, 226, 0, "", 0, 0)
                controls(72) = builder.ScatterPlotCommand(_PlotSubType.ResidvsXwMdlwLoess, 73, controls, 0, 0, 1, 1)
                controls(89) = builder.BuildCheckBox(StringTable.GetString(742659), 1, 226, 0, "", 0, 0)
                controls(94) = builder.ScatterPlotCommand(_PlotSubType.ResidvsXwLoess, 95, controls, 0, 0, 1, 1)
                controls(91) = builder.BuildCheckBox(StringTable.GetString(742732), 1, 226, 0, "", 0, 0)
                ' The probability plot takes five arguments, one fewer than the cumulative plots.
                ' Its extra index, 93, closes the sequence below.
                controls(92) = builder.ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 93, controls, 0, 0)
                ' This sequence holds twenty-four indices in build order. Each checkbox comes
                ' first, then its plot slot, then the index that was passed to that plot command.
                builder.AddSequence(New Integer() {59, 124, 125, 60, 68, 69, 107, 108, 109, 90, 76, 77, 87, 128, 129, 88, 72, 73, 89, 94, 95, 91, 92, 93})
                ' Push(170, 200) closes the plot section. It is the sixth and last Push in this
                ' case.
                builder.Push(170, 200)

                ' The last section has a heading and output text boxes that all pass string 575152
                ' and 227. Case 356 adds a third one at slot 85.
                controls(159) = builder.BuildHeadingPanel(StringTable.GetString(582578), 0, 0, 0)
                controls(83) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(587824), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
                controls(84) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(588011), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)

            ' This second variant differs from case 394 in several places. Column 0's edge is 45,
            ' which gives {45, 170, 295, 420}. controls(144) is a heading, and there is no
            ' sub-heading at 145. The list at 45 uses 1486, 551 and width 410 instead of 1710, 559
            ' and 300. controls(24) is a heading, the block at 150 to 156 is left out, and
            ' controls(85) is added. A change meant for both variants has to be made in both
            ' cases.
            Case 356
                title = StringTable.GetString(739280)
                lastIndex = 167
                ' Both variants use the same title string and the same lastIndex of 167, so the
                ' bound rule from case 394 applies here too.
                ReDim controls(lastIndex)

                Dim listWidth As Integer = 110
                Dim listColumns As Integer = 3
                ' Case 356 opens with the same Push, list settings and column widths as case 394.
                ' Only the first column edge differs.
                builder.Push(105, 180, True)
                Dim columnEdges As Integer() = New Integer() {45, 125, 125, 125}
                ' Traced for this case: 45 + 125 = 170, 170 + 125 = 295, 295 + 125 = 420. Column
                ' titles then sit at 39 and 289.
                For columnIndex As Integer = 1 To 3
                    columnEdges(columnIndex) += columnEdges(columnIndex - 1)
                Next
                controls(143) = builder.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                controls(82) = builder.BuildLabelTitle(StringTable.GetString(586844), 140, 0, 0, 0)
                builder.EndScan()
                controls(81) = builder.BuildLabelTitle(StringTable.GetString(586863), 370, 0, 0, 0)
                builder.BeginScan()
                controls(1) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(739389), StringTable.GetString(574821), 536, 0, 0, 0, "", 0, 0, 0)
                builder.EndScan()
                controls(2) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(680052), 5, 1488, 540, listWidth, 370, listColumns, "", 0, 0, 0)
                builder.BeginScan()
                controls(3) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(739416), StringTable.GetString(574821), 535, 0, 0, 0, "", 0, 0, 0)
                Dim datasetText As String = builder.FormatNumberList(StringTable.GetString(739445), "")
                Dim responseText As String = builder.FormatNumberList(StringTable.GetString(739575), "")
                Dim layoutText As String = datasetText & responseText & StringTable.GetString(37148) & responseText & StringTable.GetString(37148) & datasetText
                builder.BeginScan()
                ' Only one heading is built here, at slot 144 with string 742789. controls(145)
                ' therefore stays Nothing in this case.
                controls(144) = builder.BuildHeadingPanel(StringTable.GetString(742789), 0, 0, 0)
                ' The list passes 1486 and 551 where case 394 passes 1710 and 559, and its sixth
                ' argument is 410. layoutText is used in the same ninth place.
                controls(45) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(739764), 0, 1486, 551, 410, 0, 0, layoutText, 0, 0, 0)
                builder.SetLevels(0, 30, 80)
                ' Column titles sit 6 units left of the edges, which gives 45 - 6 = 39 here and
                ' 295 - 6 = 289 for controls(5).
                controls(14) = builder.BuildLabelTitle(StringTable.GetString(742872), columnEdges(0) - 6, 0, 0, 0)
                builder.EndScan()
                controls(5) = builder.BuildLabelTitle(StringTable.GetString(742927), columnEdges(2) - 6, 0, 0, 0)
                builder.BeginScan()
                builder.SaveLevel()
                ' The first grid matches case 394 call for call. Only the column edges differ, so
                ' controls(42) here gets 45 instead of 144.
                controls(42) = builder.BuildCheckBox(StringTable.GetString(739921), 1, 570, columnEdges(0), "", 0, 0)
                controls(43) = builder.BuildCheckBox(StringTable.GetString(739958), 0, 571, columnEdges(0), "", 0, 0)
                controls(44) = builder.BuildCheckBox(StringTable.GetString(739999), 0, 572, columnEdges(0), "", 0, 0)
                controls(40) = builder.BuildCheckBox(StringTable.GetString(740040), 0, 573, columnEdges(0), "", 0, 0)
                builder.RestoreLevel()
                controls(41) = builder.BuildCheckBox(StringTable.GetString(740093), 0, 574, columnEdges(1), "", 0, 0)
                controls(38) = builder.BuildCheckBox(StringTable.GetString(740134), 0, 575, columnEdges(1), "", 0, 0)
                controls(39) = builder.BuildCheckBox(StringTable.GetString(740179), 0, 566, columnEdges(1), "", 0, 0)
                controls(37) = builder.BuildCheckBox(StringTable.GetString(740228), 0, 564, columnEdges(1), "", 0, 0)
                builder.RestoreLevel()
                controls(11) = builder.BuildCheckBox(StringTable.GetString(740277), 1, 570, columnEdges(2), "", 0, 0)
                controls(12) = builder.BuildCheckBox(StringTable.GetString(740318), 0, 571, columnEdges(2), "", 0, 0)
                controls(13) = builder.BuildCheckBox(StringTable.GetString(740363), 0, 572, columnEdges(2), "", 0, 0)
                controls(9) = builder.BuildCheckBox(StringTable.GetString(740408), 0, 573, columnEdges(2), "", 0, 0)
                builder.RestoreLevel()
                controls(10) = builder.BuildCheckBox(StringTable.GetString(740465), 0, 574, columnEdges(3), "", 0, 0)
                controls(7) = builder.BuildCheckBox(StringTable.GetString(740510), 0, 575, columnEdges(3), "", 0, 0)
                controls(8) = builder.BuildCheckBox(StringTable.GetString(740559), 0, 566, columnEdges(3), "", 0, 0)
                controls(6) = builder.BuildCheckBox(StringTable.GetString(740612), 0, 564, columnEdges(3), "", 0, 0)
                builder.AddSequence(New Integer() {42, 43, 44, 40, 41, 38, 39, 37, 11, 12, 13, 9, 10, 7, 8, 6})

                ' The second grid's title uses string 742986 instead of 740665, at 45 - 6 = 39.
                controls(23) = builder.BuildLabelTitle(StringTable.GetString(742986), columnEdges(0) - 6, 0, 0, 0)
                builder.EndScan()
                ' The blank title here sits at 295 - 6 = 289, the same second argument as
                ' controls(5) in this case.
                controls(158) = builder.BuildLabelTitle("", columnEdges(2) - 6, 0, 0, 0)
                builder.BeginScan()
                builder.SaveLevel()
                controls(20) = builder.BuildCheckBox(StringTable.GetString(341294), 1, 570, columnEdges(0), "", 0, 0)
                controls(21) = builder.BuildCheckBox(StringTable.GetString(740710), 0, 571, columnEdges(0), "", 0, 0)
                controls(22) = builder.BuildCheckBox(StringTable.GetString(740715), 0, 572, columnEdges(0), "", 0, 0)
                controls(18) = builder.BuildCheckBox(StringTable.GetString(740720), 0, 573, columnEdges(0), "", 0, 0)
                builder.RestoreLevel()
                controls(19) = builder.BuildCheckBox(StringTable.GetString(740731), 0, 574, columnEdges(1), "", 0, 0)
                controls(16) = builder.BuildCheckBox(StringTable.GetString(740736), 0, 575, columnEdges(1), "", 0, 0)
                controls(17) = builder.BuildCheckBox(StringTable.GetString(740743), 0, 566, columnEdges(1), "", 0, 0)
                controls(15) = builder.BuildCheckBox(StringTable.GetString(740752), 0, 564, columnEdges(1), "", 0, 0)
                builder.RestoreLevel()
                controls(110) = builder.BuildCheckBox(StringTable.GetString(740761), 0, 1440, columnEdges(2), "", 0, 0)
                controls(111) = builder.BuildCheckBox(StringTable.GetString(740778), 0, 1441, columnEdges(2), "", 0, 0)
                controls(112) = builder.BuildCheckBox(StringTable.GetString(740797), 0, 1442, columnEdges(2), "", 0, 0)
                controls(113) = builder.BuildCheckBox(StringTable.GetString(740816), 0, 1443, columnEdges(2), "", 0, 0)
                builder.RestoreLevel()
                controls(114) = builder.BuildCheckBox(StringTable.GetString(740829), 0, 1444, columnEdges(3), "", 0, 0)
                controls(115) = builder.BuildCheckBox(StringTable.GetString(740850), 0, 1445, columnEdges(3), "", 0, 0)
                controls(116) = builder.BuildCheckBox(StringTable.GetString(740871), 0, 1446, columnEdges(3), "", 0, 0)
                controls(117) = builder.BuildCheckBox(StringTable.GetString(740894), 0, 1447, columnEdges(3), "", 0, 0)
                builder.AddSequence(New Integer() {20, 21, 22, 18, 19, 16, 17, 15, 110, 111, 112, 113, 114, 115, 116, 117})

                ' Slot 24 is a heading in this case, built with three trailing zeros and string
                ' 743047. In case 394 it is a sub-heading with four.
                controls(24) = builder.BuildHeadingPanel(StringTable.GetString(743047), 0, 0, 0)
                ' controls(25) reuses 742986 and the offset 39 from controls(23), as case 394
                ' reuses its own string for both titles.
                controls(25) = builder.BuildLabelTitle(StringTable.GetString(742986), columnEdges(0) - 6, 0, 0, 0)
                builder.SaveLevel()
                controls(31) = builder.BuildCheckBox(StringTable.GetString(341294), 1, 570, columnEdges(0), "", 0, 0)
                controls(32) = builder.BuildCheckBox(StringTable.GetString(740710), 0, 571, columnEdges(0), "", 0, 0)
                controls(33) = builder.BuildCheckBox(StringTable.GetString(740715), 0, 572, columnEdges(0), "", 0, 0)
                controls(29) = builder.BuildCheckBox(StringTable.GetString(740720), 0, 573, columnEdges(0), "", 0, 0)
                builder.RestoreLevel()
                controls(30) = builder.BuildCheckBox(StringTable.GetString(740731), 0, 574, columnEdges(1), "", 0, 0)
                controls(27) = builder.BuildCheckBox(StringTable.GetString(740736), 0, 575, columnEdges(1), "", 0, 0)
                controls(28) = builder.BuildCheckBox(StringTable.GetString(740743), 0, 566, columnEdges(1), "", 0, 0)
                controls(26) = builder.BuildCheckBox(StringTable.GetString(740752), 0, 564, columnEdges(1), "", 0, 0)
                ' The eight indices and their pattern match case 394, covering slots 26 to 33.
                builder.AddSequence(New Integer() {31, 32, 33, 29, 30, 27, 28, 26})
                ' In this variant Push(160, 120) comes straight after the third group, because the
                ' block at 150 to 156 is absent.
                builder.Push(160, 120)

                ' From controls(146) through controls(84), this case repeats case 394 with the
                ' same calls, arguments and order. An edit to that stretch has to be made in both
                ' copies.
                controls(146) = builder.BuildHeadingPanel(StringTable.GetString(675371), 0, 0, 0)
                controls(46) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587318), StringTable.GetString(587333), 131, 528, 0, 0, 0, "", 0, 0, 0)
                controls(49) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(587346), StringTable.GetString(28070), 531, 0, 0, 0, 0, "", 0, 0, 0, 0)
                controls(47) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(587365), StringTable.GetString(20311), 529, 0, 0, 0, 0, "", 0, 0, 0, 0)
                controls(48) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(587390), StringTable.GetString(28073), 530, 0, 0, 0, 0, "", 0, 0, 0, 0)
                controls(50) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(578620), StringTable.GetString(91645), 129, 1438, 0, 0, 0, "", 0, 0, 0)
                controls(51) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(419974), StringTable.GetString(587415), 140, 542, 0, 0, 0, "", 0, 0, 0)

                controls(70) = builder.BuildHeadingPanel(StringTable.GetString(741456), 0, 0, 0)
                controls(71) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(741509), StringTable.GetString(741558), 1490, 1439, 0, 0, 0, "", 0, 0, 0)
                builder.Push(160, 130)

                controls(147) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                ' As in case 394, the ten checkboxes here pass 1437 and are not listed in any
                ' AddSequence.
                controls(167) = builder.BuildCheckBox(StringTable.GetString(741573), 1, 1437, 0, "", 0, 0)
                controls(55) = builder.BuildCheckBox(StringTable.GetString(582549), 1, 1437, 0, "", 0, 0)
                controls(56) = builder.BuildCheckBox(StringTable.GetString(741652), 0, 1437, 0, "", 0, 0)
                controls(53) = builder.BuildCheckBox(StringTable.GetString(741689), 1, 1437, 0, "", 0, 0)
                controls(62) = builder.BuildCheckBox(StringTable.GetString(741750), 0, 1437, 0, "", 0, 0)
                controls(61) = builder.BuildCheckBox(StringTable.GetString(741847), 0, 1437, 0, "", 0, 0)
                controls(57) = builder.BuildCheckBox(StringTable.GetString(741902), 0, 1437, 0, "", 0, 0)
                controls(64) = builder.BuildCheckBox(StringTable.GetString(623911), 0, 1437, 0, "", 0, 0)
                controls(65) = builder.BuildCheckBox(StringTable.GetString(741963), 1, 1437, 0, StringTable.GetString(741998), 0, 0)
                controls(66) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(742013), StringTable.GetString(742052), 247, 1435, 320, 59, 86, "", 0, 0, 0)
                controls(67) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(742099), StringTable.GetString(631201), 248, 1436, 320, 59, 86, "", 0, 0, 0)
                controls(58) = builder.BuildCheckBox(StringTable.GetString(742120), 0, 1437, 0, "", 0, 0)
                builder.Push(160, 130)

                controls(149) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                controls(54) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(584679), StringTable.GetString(5748), 1606, 217, 0, 0, 0, "", 0, 0, 0)
                controls(52) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                controls(96) = builder.BuildHeadingPanel(StringTable.GetString(617379), 0, 0, 0)
                controls(97) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(36975), 5, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(98) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(36980), 5, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(99) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(742153), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(100) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(651126), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(101) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625908), 8, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(102) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580639), 4, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(106) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(629119), 6, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(103) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(737178), 3, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(104) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(742202), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(105) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(587318), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                controls(126) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(630044), 3, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                ' The same Push(110, 110, -5) ends the list section, as in case 394.
                builder.Push(110, 110, -5)

                controls(34) = builder.BuildHeadingPanel(StringTable.GetString(742245), 0, 0, 0)
                controls(35) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(742334), StringTable.GetString(593592), 1491, 1434, 0, 0, 0, "", 0, 0, 0)
                builder.EndScan()
                controls(36) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(742369), StringTable.GetString(742404), 1492, 1433, 0, 328, 0, "", 0, 0, 0)
                builder.BeginScan()

                controls(148) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                builder.SaveLevel()
                controls(59) = builder.BuildCheckBox(StringTable.GetString(742413), 1, 226, 0, "", 0, 0)
                ' The extra index 125 is passed here and listed after slot 124 in the sequence
                ' below, as in case 394.
                controls(124) = builder.CumulativeFailurePlotCommand(_PlotSubType.ReferencePlot, 125, controls, 0, 0, 0)
                controls(60) = builder.BuildCheckBox(StringTable.GetString(742446), 1, 226, 0, "", 0, 0)
                controls(68) = builder.CumulativeFailurePlotCommand(_PlotSubType.ReferencePlot, 69, controls, 0, 0, 0)
                controls(107) = builder.BuildCheckBox(StringTable.GetString(742493), 1, 226, 0, "", 0, 0)
                controls(108) = builder.CumulativeFailurePlotCommand(_PlotSubType.ReferencePlotNoCILines, 109, controls, 0, 0, 0)
                controls(90) = builder.BuildCheckBox(StringTable.GetString(742540), 1, 226, 0, "", 0, 0)
                controls(76) = builder.ScatterPlotCommand(_PlotSubType.ResidvsXwLoess, 77, controls, 0, 0, 1, 1)
                builder.RestoreLevel()
                ' The same 328 appears in this SetYOffset and in controls(36), as in case 394.
                builder.SetYOffset(328)
                controls(87) = builder.BuildCheckBox(StringTable.GetString(742567), 1, 226, 0, "", 0, 0)
                controls(128) = builder.ScatterPlotCommand(_PlotSubType.ResidvsXwMdlwLoess, 129, controls, 0, 0, 1, 1)
                controls(88) = builder.BuildCheckBox(StringTable.GetString(742606), 1, 226, 0, "", 0, 0)
                controls(72) = builder.ScatterPlotCommand(_PlotSubType.ResidvsXwMdlwLoess, 73, controls, 0, 0, 1, 1)
                controls(89) = builder.BuildCheckBox(StringTable.GetString(742659), 1, 226, 0, "", 0, 0)
                controls(94) = builder.ScatterPlotCommand(_PlotSubType.ResidvsXwLoess, 95, controls, 0, 0, 1, 1)
                controls(91) = builder.BuildCheckBox(StringTable.GetString(742732), 1, 226, 0, "", 0, 0)
                controls(92) = builder.ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 93, controls, 0, 0)
                ' The sequence holds the same twenty-four indices in the same order as case 394.
                builder.AddSequence(New Integer() {59, 124, 125, 60, 68, 69, 107, 108, 109, 90, 76, 77, 87, 128, 129, 88, 72, 73, 89, 94, 95, 91, 92, 93})
                builder.Push(170, 200)

                controls(159) = builder.BuildHeadingPanel(StringTable.GetString(582578), 0, 0, 0)
                controls(83) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(587824), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
                ' In case 394 controls(84) is the last control built. Here controls(85) follows
                ' it, with the same type, string 575152 and 227.
                controls(84) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(588011), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
                ' Only this variant fills slot 85. In case 394 that slot stays Nothing.
                controls(85) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(743158), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
        End Select
    End Sub
End Module
End Namespace
