Imports FENBEFEN.Enums

Namespace Reporting
Module LayoutBuilder


	''' <summary>
	''' Fills General, VariableCount and VariableNames for the five procedures 332 and 335 to 338.
	''' For any other ButtonId nothing is assigned, and all three keep the values the caller passed
	''' in. Every control is built through dlg, and each resulting string goes into a fixed slot of
	''' VariableNames.
	''' </summary>
	Public Sub BuildLayout(ByRef ButtonId As Integer, _
		ByRef General As String, _
		ByRef VariableCount As Integer, _
		ByRef VariableNames() As String, _
		ByRef dlg As ButtonMetrics.ButtonWidthCalculator)


		' The outer Select is the only guard. For an id outside 332 and 335 to 338, the method
		' returns without touching any argument or calling dlg. ButtonId is never assigned, so
		' passing it ByRef leaves the caller's value as it was. A new procedure id has to be added
		' here and also to the title Select and to each of the three per-procedure Selects further
		' down. None of those has a Case Else, so a missing id would silently get no title and no
		' per-procedure groups.
		Select Case ButtonId
			' Everything under this case runs for all five ids. Only the title Select and the
			' three per-procedure Selects branch by id, so every other slot is filled identically
			' whichever procedure is being laid out.
			Case 332, 335, 336, 337, 338

				' Every listed id currently receives the same title string. A procedure that needs
				' its own title only needs its own branch changed.
				Select Case ButtonId
					Case 332 : General = StringTable.GetString(727290)
					Case 335 : General = StringTable.GetString(727290)
					Case 336 : General = StringTable.GetString(727290)
					Case 337 : General = StringTable.GetString(727290)
					Case 338 : General = StringTable.GetString(727290)
				End Select

				' VariableCount equals the upper bound handed to ReDim. The element count is one
				' more.
				VariableCount = 500
				' ReDim without Preserve replaces whatever array the caller passed in, so its
				' earlier contents are lost, and any slot this method never assigns stays Nothing.
				' ReDim(500) gives 501 elements, indices 0 to 500. The highest slot written here
				' is 473, and a new slot above 500 would throw IndexOutOfRangeException.
				ReDim VariableNames(VariableCount)

				' These string locals are scratch values and separate from the VariableNames array
				' despite the similar names. VariableNames1 to VariableNames5 and Tooltip2 never
				' reach the array directly; they only feed the concatenations that build ListText.
				Dim VariableNames1, VariableNames2, ListText, VariableNames3, VariableNames4, VariableNames5, Tooltip2 As String
				' The layout integers are reassigned several times, and each call reads whatever
				' value they hold at that moment. Moving a call across a reassignment therefore
				' changes its arguments. For example, a title built at GroupTop2 while the combo
				' grid's values are in force receives 285, but the same call placed after the
				' text-box grid's assignments receives 284.
				Dim GroupLeft, RowHeight, BottomSpacing, GroupTop1, GroupTop2, GroupTop3, GroupTop4 As Integer
				Dim Checkbox1 As String
				' ChartStart and ChartLeft1 to ChartLeft3 are read only by the chart row that ends
				' the method. Left1, Left2, Left3, ColumnWidth and ColumnWidth3 serve the option
				' groups.
				Dim ChartStart, ChartLeft1, ChartLeft2, ChartLeft3, Left3, ColumnWidth3, ColumnWidth2, ColumnWidth, Left1, Left2, Button22, CenterTextBox, CenterComboBox As Integer
				' LineWidth is passed to exactly four lines, stored in slots 173, 161, 79 and 142,
				' two in each text-box grid. Every other BuildLine call passes a literal width, so
				' changing LineWidth leaves those untouched.
				Dim LineWidth As Integer = 605
				' Each section in this method begins with a Push call placed before its heading
				' panel. This Push and the later ones that pass True take two numbers plus the
				' flag. The three Push calls that open the shared option groups pass only 170 and
				' 110.
				dlg.Push(110, 110, True)
				' GroupLeft (135) is passed only to the two variable text boxes and the six
				' single-variable boxes of the section headed by slot 107. Button22 (210) is
				' passed only to those six single-variable boxes, so a change to either value
				' reaches only those calls.
				GroupLeft = 135
				Button22 = 210
				' Each FormatNumberList call passes an empty second argument. The order of the
				' three results matters only through the concatenations: VariableNames1 begins
				' ListText, and VariableNames2 begins its middle part.
				VariableNames1 = dlg.FormatNumberList(StringTable.GetString(727516), "")
				VariableNames2 = dlg.FormatNumberList(StringTable.GetString(727832), "")
				Tooltip2 = dlg.FormatNumberList(StringTable.GetString(728182), "")
				' For formatted values A, B and T (Tooltip2), ListText becomes "AT" + sep + "BT" +
				' sep + "AB", where sep is string 37148. The three joined strings pair each
				' formatted list with the other one and with Tooltip2.
				VariableNames3 = VariableNames1 & Tooltip2
				VariableNames4 = VariableNames2 & Tooltip2
				VariableNames5 = VariableNames1 & VariableNames2
				Dim far, tw21, end3 As String
				Dim BoxLeft1, BoxLeft2, BoxLeft3 As Integer
				' ListText is read only by the BuildRow call that follows and nowhere later, so
				' its composition affects slot 108 alone.
				ListText = VariableNames3 & StringTable.GetString(37148) & VariableNames4 & StringTable.GetString(37148) & VariableNames5
				' BuildRow receives ids 1460 and 1690, which no other call in this method passes,
				' and its result is the only thing stored in slot 108.
				VariableNames(108) = dlg.BuildRow(StringTable.GetString(614719), 1, 1460, 1690, ListText, 150, 450)
				' The heading string is fetched once here and reused for slot 60 in the second
				' copy of the grid, so changing its string id in this one place changes both
				' headings together.
				Checkbox1 = StringTable.GetString(728281)
				VariableNames(41) = dlg.BuildHeadingPanel(Checkbox1, 0, 0, 0)

				' In this combo grid, only CenterComboBox, RowHeight and BottomSpacing reach the
				' BuildButton calls. CenterComboBox (140) goes in as the sixth argument. RowHeight
				' (80) is the eighth for the first combo of each column, and BottomSpacing (3) is
				' the eighth for the others. CenterTextBox is first read by the text-box grid,
				' after it has become 100.
				CenterTextBox = 80
				CenterComboBox = 140
				RowHeight = 80
				BottomSpacing = 3
				' The tops are derived from the combo width: 125, then 125 + 140 + 20 = 285, then
				' 285 + 140 + 15 = 440. In each column, the first combo passes 0 and RowHeight
				' where the other two pass GroupTop2 or GroupTop3 and BottomSpacing.
				GroupTop1 = 125
				GroupTop2 = GroupTop1 + CenterComboBox + 20
				GroupTop3 = GroupTop2 + CenterComboBox + 15
				' Worked offsets: the three column titles, slots 42, 45 and 47, sit at GroupTop1 -
				' 11 = 114, GroupTop2 + 1 = 286 and GroupTop3 + 1 = 441. Changing CenterComboBox
				' moves the second and third titles but not the first, because only GroupTop2 and
				' GroupTop3 are derived from it.
				VariableNames(42) = dlg.BuildLabelTitle(StringTable.GetString(728320), GroupTop1 - 11, 0, 0, 0)
				' Here, as in the combo columns below, one or more controls are built, then
				' EndScan is called, then the rest of the group follows, and BeginScan comes
				' before the next group starts. A control added to a group should go on the same
				' side of these calls as its neighbours.
				dlg.EndScan()
				VariableNames(45) = dlg.BuildLabelTitle(StringTable.GetString(728337), GroupTop2 + 1, 0, 0, 0)
				VariableNames(47) = dlg.BuildLabelTitle(StringTable.GetString(728376), GroupTop3 + 1, 0, 0, 0)
				dlg.BeginScan()
				' The two combo columns interleave their ids. This column takes 1477, 1479 and
				' 1480, paired with 1676, 1678 and 1679. The next column takes 1478, 1481 and
				' 1482, paired with 1677, 1680 and 1681.
				VariableNames(48) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728415), StringTable.GetString(111410), 1477, 1676, CenterComboBox, 0, RowHeight, "", 0, 0, 0)
				dlg.EndScan()
				' Worked arguments for this column: slot 48 receives 0 and 80, slot 59 receives
				' 285 and 3, and slot 82 receives 440 and 3. The second column's slots 83, 85 and
				' 86 receive the same three pairs.
				VariableNames(59) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728468), StringTable.GetString(728531), 1479, 1678, CenterComboBox, GroupTop2, BottomSpacing, "", 0, 0, 0)
				VariableNames(82) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728536), StringTable.GetString(728599), 1480, 1679, CenterComboBox, GroupTop3, BottomSpacing, "", 0, 0, 0)
				dlg.BeginScan()
				' This column's combos differ from the first column's only in their label and
				' tooltip strings and their ids. Every positional argument matches, so the two
				' columns stay aligned row for row.
				VariableNames(83) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728604), StringTable.GetString(728665), 1478, 1677, CenterComboBox, 0, RowHeight, "", 0, 0, 0)
				dlg.EndScan()
				VariableNames(85) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728680), StringTable.GetString(670510), 1481, 1680, CenterComboBox, GroupTop2, BottomSpacing, "", 0, 0, 0)
				VariableNames(86) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728747), StringTable.GetString(670537), 1482, 1681, CenterComboBox, GroupTop3, BottomSpacing, "", 0, 0, 0)
				dlg.BeginScan()
				' The spacer of 10 in slot 32 sits between the combo grid and the first text-box
				' grid. The second copy repeats it as slot 29 at the same place.
				VariableNames(32) = dlg.BuildSpacer(10)
				' Heading slot 87 opens the first text-box grid. The second grid's heading is slot
				' 75 with a different string, while several row titles and labels reuse the same
				' string ids in both grids.
				VariableNames(87) = dlg.BuildHeadingPanel(StringTable.GetString(728814), 0, 0, 0)
				' The text-box grid uses its own tops: 160, 284, 408 and 408 + 119 = 527. From
				' here on, GroupTop values no longer match the combo grid.
				GroupTop1 = 160
				GroupTop2 = GroupTop1 + 124
				GroupTop3 = GroupTop2 + 124
				GroupTop4 = GroupTop3 + 119
				dlg.SaveLevel()
				' This grid's title (slot 109) and its 223-wide line (slot 110) both take
				' GroupTop2, which is 284 here. The second grid's counterparts, slots 14 and 93,
				' take GroupTop1 instead.
				VariableNames(109) = dlg.BuildLabelTitle(StringTable.GetString(728917), GroupTop2, 0, 0, 0)
				VariableNames(110) = dlg.BuildLine(223, GroupTop2, 0, 0)
				VariableNames(111) = dlg.BuildLabelTitle(StringTable.GetString(728944), 0, 0, 0, 0)
				dlg.EndScan()
				' The row titles go into slots 112, 113, 132 and 133, at 160, 284, 408 and 527, in
				' row order. These slot numbers are not contiguous, so any list of this grid's
				' slots must name these exact indices.
				VariableNames(112) = dlg.BuildLabelTitle(StringTable.GetString(728965), GroupTop1, 0, 0, 0)
				VariableNames(113) = dlg.BuildLabelTitle(StringTable.GetString(728986), GroupTop2, 0, 0, 0)
				VariableNames(132) = dlg.BuildLabelTitle(StringTable.GetString(729015), GroupTop3, 0, 0, 0)
				VariableNames(133) = dlg.BuildLabelTitle(StringTable.GetString(729052), GroupTop4, 0, 0, 0)
				dlg.BeginScan()
				' The header line in slot 114 is followed by the four row lines in slots 115, 116,
				' 134 and 135. The first four lines are 100 wide and the last is 104. Each row
				' line is preceded by its own EndScan, and a single BeginScan follows the last.
				VariableNames(114) = dlg.BuildLine(100, 0, 0, 0)
				dlg.EndScan()
				VariableNames(115) = dlg.BuildLine(100, GroupTop1, 0, 0)
				dlg.EndScan()
				VariableNames(116) = dlg.BuildLine(100, GroupTop2, 0, 0)
				dlg.EndScan()
				VariableNames(134) = dlg.BuildLine(100, GroupTop3, 0, 0)
				dlg.EndScan()
				VariableNames(135) = dlg.BuildLine(104, GroupTop4, 0, 0)
				dlg.BeginScan()
				' SetPosition(2) is called once in each text-box grid, right after the BeginScan
				' that follows the row lines and before the first column label.
				dlg.SetPosition(2)
				' CenterTextBox is widened to 100 for the text boxes of this grid only. It is set
				' back to 80 before the combo grid is repeated.
				CenterTextBox = 100
				' The first column holds label 118, text boxes 119 and 120 (ids 1688 and 1686) on
				' rows one and two, and labels 121 and 138 on rows three and four. The second
				' column mirrors it with 124, then 125 and 126 (ids 1689 and 1687), then 127 and
				' 139. The ids therefore alternate between the columns.
				VariableNames(118) = dlg.BuildLabel(StringTable.GetString(729083), 0, 0, 0, 0)
				dlg.EndScan()
				' Compared with the combos, the text boxes pass 0 where a combo passes its second
				' id, CenterTextBox (100) where a combo passes CenterComboBox, and 0 in the eighth
				' position where a combo passes RowHeight or BottomSpacing.
				VariableNames(119) = dlg.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(729096), StringTable.GetString(98078), 1688, 0, CenterTextBox, GroupTop1, 0, "", 0, 0, 0, 0)
				VariableNames(120) = dlg.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(729137), StringTable.GetString(93776), 1686, 0, CenterTextBox, GroupTop2, 0, "", 0, 0, 0, 0)
				VariableNames(121) = dlg.BuildLabel(StringTable.GetString(729200), GroupTop3, 0, 0, 0)
				VariableNames(138) = dlg.BuildLabel(StringTable.GetString(729217), GroupTop4, 0, 0, 0)
				dlg.BeginScan()
				VariableNames(124) = dlg.BuildLabel(StringTable.GetString(729232), 0, 0, 0, 0)
				dlg.EndScan()
				VariableNames(125) = dlg.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(729245), StringTable.GetString(107135), 1689, 0, CenterTextBox, GroupTop1, 0, "", 0, 0, 0, 0)
				VariableNames(126) = dlg.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(729286), StringTable.GetString(94183), 1687, 0, CenterTextBox, GroupTop2, 0, "", 0, 0, 0, 0)
				VariableNames(127) = dlg.BuildLabel(StringTable.GetString(729349), GroupTop3, 0, 0, 0)
				VariableNames(139) = dlg.BuildLabel(StringTable.GetString(729366), GroupTop4, 0, 0, 0)
				dlg.BeginScan()
				' The spacers in slots 117 and 123 pass -5 and sit on either side of the
				' full-width line in slot 173. The second grid repeats this spacer, line, spacer
				' pattern as slots 78, 79 and 80.
				VariableNames(117) = dlg.BuildSpacer(-5)
				VariableNames(173) = dlg.BuildLine(LineWidth, 0, 0, 0)
				VariableNames(123) = dlg.BuildSpacer(-5)
				' Title slot 146 reuses string 728965, the same string given to this grid's first
				' row title in slot 112.
				VariableNames(146) = dlg.BuildLabelTitle(StringTable.GetString(728965), 0, 0, 0, 0)
				dlg.EndScan()
				' Worked values: these labels sit five below each row top, at 165, 289 and 413, in
				' slots 73, 74 and 81. The fourth row gets no label in this block.
				VariableNames(73) = dlg.BuildLabel(StringTable.GetString(729381), GroupTop1 + 5, 0, 0, 0)
				VariableNames(74) = dlg.BuildLabel(StringTable.GetString(729396), GroupTop2 + 5, 0, 0, 0)
				VariableNames(81) = dlg.BuildLabel(StringTable.GetString(729411), GroupTop3 + 5, 0, 0, 0)
				dlg.BeginScan()
				' After a spacer of 2 and a second full-width line in slot 161, slot 147 holds a
				' spacer of 0 and slot 144 a label. The second grid repeats this block as slots
				' 143, 142, 129 and 128.
				VariableNames(145) = dlg.BuildSpacer(2)
				VariableNames(161) = dlg.BuildLine(LineWidth, 0, 0, 0)
				VariableNames(147) = dlg.BuildSpacer(0)
				VariableNames(144) = dlg.BuildLabel(StringTable.GetString(729426), 0, 0, 0, 0)
				dlg.EndScan()
				' Labels 225 and 226 take the fixed values 250 and 420 rather than a GroupTop
				' value, so changing the grid tops does not alter their arguments. The second grid
				' passes the same values for slots 223 and 224.
				VariableNames(225) = dlg.BuildLabel(StringTable.GetString(729479), 250, 0, 0, 0)
				VariableNames(226) = dlg.BuildLabel(StringTable.GetString(729518), 420, 0, 0, 0)
				dlg.BeginScan()
				' Checkbox1 holds the heading text, so both copies of the combo grid show the same
				' heading. The copy below passes the same arguments and ids (1477 to 1482 with
				' 1676 to 1681) as the first copy, but stores its results into slots 60 and 64 to
				' 72.
				VariableNames(60) = dlg.BuildHeadingPanel(Checkbox1, 0, 0, 0)
				' These values are reset before the combo grid is repeated. The text-box grid
				' above left CenterTextBox at 100 and GroupTop1 to GroupTop4 at 160, 284, 408 and
				' 527. Without this reset, the second copy would be laid out with those values.
				CenterTextBox = 80
				CenterComboBox = 140
				RowHeight = 80
				BottomSpacing = 3
				GroupTop1 = 125
				GroupTop2 = GroupTop1 + CenterComboBox + 20
				GroupTop3 = GroupTop2 + CenterComboBox + 15
				' The second copy maps onto the first slot for slot. Titles 42, 45 and 47 become
				' 70, 71 and 72. Combos 48, 59 and 82 become 65, 68 and 69. Combos 83, 85 and 86
				' become 64, 66 and 67, and heading 41 becomes 60. A change to either copy should
				' be made to its counterpart too.
				VariableNames(70) = dlg.BuildLabelTitle(StringTable.GetString(728320), GroupTop1 - 11, 0, 0, 0)
				dlg.EndScan()
				VariableNames(71) = dlg.BuildLabelTitle(StringTable.GetString(728337), GroupTop2 + 1, 0, 0, 0)
				VariableNames(72) = dlg.BuildLabelTitle(StringTable.GetString(728376), GroupTop3 + 1, 0, 0, 0)
				dlg.BeginScan()
				VariableNames(65) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728415), StringTable.GetString(111410), 1477, 1676, CenterComboBox, 0, RowHeight, "", 0, 0, 0)
				dlg.EndScan()
				VariableNames(68) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728468), StringTable.GetString(728531), 1479, 1678, CenterComboBox, GroupTop2, BottomSpacing, "", 0, 0, 0)
				VariableNames(69) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728536), StringTable.GetString(728599), 1480, 1679, CenterComboBox, GroupTop3, BottomSpacing, "", 0, 0, 0)
				dlg.BeginScan()
				VariableNames(64) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728604), StringTable.GetString(728665), 1478, 1677, CenterComboBox, 0, RowHeight, "", 0, 0, 0)
				dlg.EndScan()
				VariableNames(66) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728680), StringTable.GetString(670510), 1481, 1680, CenterComboBox, GroupTop2, BottomSpacing, "", 0, 0, 0)
				VariableNames(67) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(728747), StringTable.GetString(670537), 1482, 1681, CenterComboBox, GroupTop3, BottomSpacing, "", 0, 0, 0)
				dlg.BeginScan()
				VariableNames(29) = dlg.BuildSpacer(10)
				VariableNames(75) = dlg.BuildHeadingPanel(StringTable.GetString(729567), 0, 0, 0)
				' This variant of the text-box grid uses tops 164, 288, 412 and 412 + 70 = 482.
				GroupTop1 = 164
				GroupTop2 = GroupTop1 + 124
				GroupTop3 = GroupTop2 + 124
				GroupTop4 = GroupTop3 + 70
				dlg.SaveLevel()
				VariableNames(14) = dlg.BuildLabelTitle(StringTable.GetString(728917), GroupTop1, 0, 0, 0)
				VariableNames(93) = dlg.BuildLine(223, GroupTop1, 0, 0)
				VariableNames(16) = dlg.BuildLabelTitle(StringTable.GetString(728944), 0, 0, 0, 0)
				dlg.EndScan()
				' The row titles of this grid go into slots 8, 9, 130 and 131, at 164, 288, 412
				' and 482.
				VariableNames(8) = dlg.BuildLabelTitle(StringTable.GetString(728986), GroupTop1, 0, 0, 0)
				VariableNames(9) = dlg.BuildLabelTitle(StringTable.GetString(729015), GroupTop2, 0, 0, 0)
				VariableNames(130) = dlg.BuildLabelTitle(StringTable.GetString(728965), GroupTop3, 0, 0, 0)
				VariableNames(131) = dlg.BuildLabelTitle(StringTable.GetString(729052), GroupTop4, 0, 0, 0)
				dlg.BeginScan()
				VariableNames(76) = dlg.BuildLine(100, 0, 0, 0)
				dlg.EndScan()
				' The header line is slot 76, and the four row lines are slots 49, 94, 136 and
				' 137, with widths 100, 100, 50 and 156. No EndScan separates these row lines,
				' unlike the first grid's row lines.
				VariableNames(49) = dlg.BuildLine(100, GroupTop1, 0, 0)
				VariableNames(94) = dlg.BuildLine(100, GroupTop2, 0, 0)
				VariableNames(136) = dlg.BuildLine(50, GroupTop3, 0, 0)
				VariableNames(137) = dlg.BuildLine(156, GroupTop4, 0, 0)
				dlg.BeginScan()
				dlg.SetPosition(2)
				' This assignment is needed because CenterTextBox was reset to 80 before the
				' second combo grid. Without it, this grid's four text boxes would receive 80
				' instead of 100.
				CenterTextBox = 100
				VariableNames(10) = dlg.BuildLabel(StringTable.GetString(729083), 0, 0, 0, 0)
				dlg.EndScan()
				' This grid's text boxes use ids 1682 to 1685. The earlier grid uses 1686 to 1689.
				VariableNames(1) = dlg.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(729137), StringTable.GetString(93776), 1682, 0, CenterTextBox, GroupTop1, 0, "", 0, 0, 0, 0)
				VariableNames(2) = dlg.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(729638), StringTable.GetString(91650), 1683, 0, CenterTextBox, GroupTop2, 0, "", 0, 0, 0, 0)
				' The row-three labels here sit at GroupTop3 + 4 = 416, while the row-four labels,
				' slots 140 and 141, sit exactly at 482.
				VariableNames(12) = dlg.BuildLabel(StringTable.GetString(729701), GroupTop3 + 4, 0, 0, 0)
				VariableNames(140) = dlg.BuildLabel(StringTable.GetString(729716), GroupTop4, 0, 0, 0)
				dlg.BeginScan()
				' The second column holds label 11, text boxes 3 and 4 (ids 1684 and 1685) and
				' labels 13 and 141. The ids therefore run 1682 and 1683 down the first column and
				' 1684 and 1685 down the second, rather than alternating as in the first grid.
				VariableNames(11) = dlg.BuildLabel(StringTable.GetString(729232), 0, 0, 0, 0)
				dlg.EndScan()
				VariableNames(3) = dlg.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(729286), StringTable.GetString(94183), 1684, 0, CenterTextBox, GroupTop1, 0, "", 0, 0, 0, 0)
				VariableNames(4) = dlg.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(729753), StringTable.GetString(91125), 1685, 0, CenterTextBox, GroupTop2, 0, "", 0, 0, 0, 0)
				VariableNames(13) = dlg.BuildLabel(StringTable.GetString(729816), GroupTop3 + 4, 0, 0, 0)
				VariableNames(141) = dlg.BuildLabel(StringTable.GetString(729831), GroupTop4, 0, 0, 0)
				dlg.BeginScan()
				VariableNames(78) = dlg.BuildSpacer(-5)
				VariableNames(79) = dlg.BuildLine(LineWidth, 0, 0, 0)
				VariableNames(80) = dlg.BuildSpacer(-5)
				VariableNames(17) = dlg.BuildLabelTitle(StringTable.GetString(728965), 0, 0, 0, 0)
				dlg.EndScan()
				' These labels sit five below the first three row tops, at 169, 293 and 417, in
				' slots 27, 37 and 38.
				VariableNames(27) = dlg.BuildLabel(StringTable.GetString(729396), GroupTop1 + 5, 0, 0, 0)
				VariableNames(37) = dlg.BuildLabel(StringTable.GetString(729411), GroupTop2 + 5, 0, 0, 0)
				VariableNames(38) = dlg.BuildLabel(StringTable.GetString(729868), GroupTop3 + 5, 0, 0, 0)
				dlg.BeginScan()
				VariableNames(143) = dlg.BuildSpacer(2)
				VariableNames(142) = dlg.BuildLine(LineWidth, 0, 0, 0)
				VariableNames(129) = dlg.BuildSpacer(0)
				VariableNames(128) = dlg.BuildLabel(StringTable.GetString(729426), 0, 0, 0, 0)
				dlg.EndScan()
				VariableNames(223) = dlg.BuildLabel(StringTable.GetString(729479), 250, 0, 0, 0)
				VariableNames(224) = dlg.BuildLabel(StringTable.GetString(729518), 420, 0, 0, 0)
				dlg.BeginScan()
				' The section under heading 107 places each subheading (448, 447, 446) before its
				' own controls. The two variable text boxes, slots 426 and 421, use ids 1691 and
				' 1692 and share tooltip 574589 and the arguments 2, 400, 0 and GroupLeft.
				VariableNames(107) = dlg.BuildHeadingPanel(StringTable.GetString(615138), 0, 0, 0)
				VariableNames(448) = dlg.BuildSubHeadingPanel(StringTable.GetString(729881), 0, 0, 0, 0)
				VariableNames(426) = dlg.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(584477), StringTable.GetString(574589), 1691, 2, 400, 0, GroupLeft, "", 0, 0)
				VariableNames(421) = dlg.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(615262), StringTable.GetString(574589), 1692, 2, 400, 0, GroupLeft, "", 0, 0)
				VariableNames(447) = dlg.BuildSubHeadingPanel(StringTable.GetString(578256), 0, 0, 0, 0)
				' Slot 442, id 1491, is the only box under subheading 447. The five boxes under
				' subheading 446 follow.
				VariableNames(442) = dlg.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(578309), StringTable.GetString(575152), 1491, Button22, 0, GroupLeft, "", 0, 0, 0)
				VariableNames(446) = dlg.BuildSubHeadingPanel(StringTable.GetString(615512), 0, 0, 0, 0)
				' The five single-variable boxes share id 1693 and tooltip 575152. Only their
				' labels differ.
				VariableNames(434) = dlg.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(718871), StringTable.GetString(575152), 1693, Button22, 0, GroupLeft, "", 0, 0, 0)
				VariableNames(435) = dlg.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(718950), StringTable.GetString(575152), 1693, Button22, 0, GroupLeft, "", 0, 0, 0)
				VariableNames(436) = dlg.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(718997), StringTable.GetString(575152), 1693, Button22, 0, GroupLeft, "", 0, 0, 0)
				VariableNames(437) = dlg.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(719044), StringTable.GetString(575152), 1693, Button22, 0, GroupLeft, "", 0, 0, 0)
				VariableNames(438) = dlg.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(719091), StringTable.GetString(575152), 1693, Button22, 0, GroupLeft, "", 0, 0, 0)
				' Heading 432 starts a group whose checkbox, list and combo (slots 91, 43 and 44)
				' take the consecutive values 131, 132 and 133. The list and the combo also pass
				' 68 and 200 in the same two positions.
				VariableNames(432) = dlg.BuildHeadingPanel(StringTable.GetString(729956), 0, 0, 0)
				VariableNames(91) = dlg.BuildCheckBox(StringTable.GetString(729999), 0, 131, 0, StringTable.GetString(730088), 0, 0)
				VariableNames(43) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(730107), 0, 1612, 132, 190, 68, 200, "", 0, 0, 0)
				VariableNames(44) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(730180), StringTable.GetString(118566), 814, 133, 0, 68, 200, "", 0, 0, 0)

				' This section's combos and lists carry the id pairs 645/1560 (slot 23), 647/1563
				' (slot 25), 69/1561 (slot 24), 89/141 (slot 26) and 784/1747 (slot 35).
				dlg.Push(180, 120, True)
				VariableNames(222) = dlg.BuildHeadingPanel(StringTable.GetString(730251), 0, 0, 0)
				VariableNames(23) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(730326), StringTable.GetString(585968), 645, 1560, 0, 0, 0, "", 0, 0, 0)
				VariableNames(25) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(643971), 1, 647, 1563, 0, 0, 0, "", 0, 0, 0)
				VariableNames(24) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(643954), StringTable.GetString(5602), 69, 1561, 0, 0, 0, "", 0, 0, 0)
				VariableNames(26) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(598735), 0, 89, 141, 0, 0, 0, "", 0, 0, 0)
				VariableNames(35) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(681076), StringTable.GetString(675612), 784, 1747, 0, 0, 0, "", 0, 0, 0)
				' Heading 217 holds two combos, slots 218 and 219, each passing 60 in the sixth
				' position. Slot 219 reuses first id 69 from slot 24 but pairs it with 137.
				VariableNames(217) = dlg.BuildHeadingPanel(StringTable.GetString(730363), 0, 0, 0)
				VariableNames(218) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(730460), StringTable.GetString(5602), 813, 135, 60, 0, 0, "", 0, 0, 0)
				VariableNames(219) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(730481), StringTable.GetString(91650), 69, 137, 60, 0, 0, "", 0, 0, 0)

				' Both combos here, slots 6 and 5, pass 90 and 118. They are built before EndScan,
				' and the label in slot 221, at the fixed value 247, is built after it.
				dlg.Push(88, 110, True)
				VariableNames(84) = dlg.BuildHeadingPanel(StringTable.GetString(730536), 0, 0, 0)
				VariableNames(6) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(730599), StringTable.GetString(576136), 51, 134, 90, 0, 118, "", 0, 0, 0)
				VariableNames(5) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(584679), StringTable.GetString(5748), 1606, 147, 90, 0, 118, "", 0, 0, 0)
				dlg.EndScan()
				VariableNames(221) = dlg.BuildLabel(StringTable.GetString(29085), 247, 0, 0, 0)
				dlg.BeginScan()
				' Heading 77 covers three checkboxes with ids 1325, 1326 and 1327. Only slot 207
				' passes 1 as its second argument, and only slot 422 carries a tooltip string.
				VariableNames(77) = dlg.BuildHeadingPanel(StringTable.GetString(730632), 0, 0, 0)
				VariableNames(207) = dlg.BuildCheckBox(StringTable.GetString(730673), 1, 1325, 0, "", 0, 0)
				VariableNames(220) = dlg.BuildCheckBox(StringTable.GetString(730718), 0, 1326, 0, "", 0, 0)
				VariableNames(422) = dlg.BuildCheckBox(StringTable.GetString(667277), 0, 1327, 0, StringTable.GetString(730759), 0, 0)
				' GroupTop1 is reused here as a horizontal offset, 27 past dlg.FirstColumn as read
				' at this point. It serves both nested sets of four checkboxes, ids 162 and 174.
				GroupTop1 = dlg.FirstColumn + 27
				' Each nested set of four is introduced by a spacer of 5, in slots 423 and 431.
				' The sets are separated by the spacer of 10 in slot 424 and the checkbox in slot
				' 430 (id 1328). Both sets use the same four label strings. The first set passes 1
				' only for its first checkbox, while the second passes 1 for all four.
				VariableNames(423) = dlg.BuildSpacer(5) 'horiz separation line
				VariableNames(425) = dlg.BuildCheckBox(StringTable.GetString(667389), 1, 162, GroupTop1, "", 0, 0)
				VariableNames(428) = dlg.BuildCheckBox(StringTable.GetString(667465), 0, 162, GroupTop1, "", 0, 0)
				VariableNames(429) = dlg.BuildCheckBox(StringTable.GetString(667510), 0, 162, GroupTop1, "", 0, 0)
				VariableNames(427) = dlg.BuildCheckBox(StringTable.GetString(667416), 0, 162, GroupTop1, "", 0, 0)
				VariableNames(424) = dlg.BuildSpacer(10)
				VariableNames(430) = dlg.BuildCheckBox(StringTable.GetString(667843), 0, 1328, 0, StringTable.GetString(730810), 0, 0)
				VariableNames(431) = dlg.BuildSpacer(5) 'horiz separation line
				VariableNames(433) = dlg.BuildCheckBox(StringTable.GetString(667389), 1, 174, GroupTop1, "", 0, 0)
				VariableNames(440) = dlg.BuildCheckBox(StringTable.GetString(667465), 1, 174, GroupTop1, "", 0, 0)
				VariableNames(441) = dlg.BuildCheckBox(StringTable.GetString(667510), 1, 174, GroupTop1, "", 0, 0)
				VariableNames(439) = dlg.BuildCheckBox(StringTable.GetString(667416), 1, 174, GroupTop1, "", 0, 0)

				' From here on, GroupTop1 to GroupTop3 no longer hold the earlier tops. Left1
				' (290), Left3 (350) and ColumnWidth (160) place the shared two-column groups.
				' Left2 (400) and ColumnWidth3 (150) size the lists in the per-procedure branches;
				' some of those branches use ColumnWidth3 + 10 = 160 or ColumnWidth3 - 35 = 115.
				GroupTop1 = 260
				GroupTop2 = 480
				GroupTop3 = 490
				ColumnWidth2 = 420
				ColumnWidth = 160
				ColumnWidth3 = 150
				Left1 = 290
				Left2 = 400
				Left3 = 350
				' As at the start of the other two shared option groups, Push here receives only
				' 170 and 110, without the third argument.
				dlg.Push(170, 110)
				VariableNames(95) = dlg.BuildHeadingPanel(StringTable.GetString(730853), 0, 0, 0)
				' Every two-column option group below follows the same call order: SaveLevel, the
				' left subheading and its checkboxes, MarkLevel, RestoreLevel, the right
				' subheading at Left3 with checkboxes at Left3 + 10, ReturnToMark, then
				' AddSequence. A new group should keep this order.
				dlg.SaveLevel()
				' The left column holds subheading 150 at Left1, then checkboxes 159 and 158 (id
				' 1694), 153, 155, 156 and 157 (id 148), and 154 (id 1695). Left-column checkboxes
				' pass 0 as their position, while right-column ones pass Left3 + 10 = 360.
				VariableNames(150) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), Left1, 0, 0, 0)
				VariableNames(159) = dlg.BuildCheckBox(StringTable.GetString(730975), 0, 1694, 0, "", 0, 0)
				VariableNames(158) = dlg.BuildCheckBox(StringTable.GetString(730988), 1, 1694, 0, "", 0, 0)
				VariableNames(153) = dlg.BuildCheckBox(StringTable.GetString(617153), 0, 148, 0, "", 0, 0)
				VariableNames(154) = dlg.BuildCheckBox(StringTable.GetString(731055), 1, 1695, 0, "", 0, 0)
				VariableNames(155) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 148, 0, "", 0, 0)
				VariableNames(156) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 148, 0, "", 0, 0)
				VariableNames(157) = dlg.BuildCheckBox(StringTable.GetString(731232), 0, 148, 0, "", 0, 0)
				dlg.MarkLevel()
				dlg.RestoreLevel()
				' The right subheading passes both Left1 and Left3, which are 290 and 350, where
				' the left subheading passes Left1 and 0.
				VariableNames(151) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), Left1, Left3, 0, 0)
				VariableNames(22) = dlg.BuildCheckBox(StringTable.GetString(731261), 0, 149, Left3 + 10, "", 0, 0)
				VariableNames(160) = dlg.BuildCheckBox(StringTable.GetString(731272), 0, 149, Left3 + 10, "", 0, 0)
				' This inner subheading passes ColumnWidth (160) first and 2 last, where the other
				' subheadings pass Left1 and 0. The same shape recurs for slots 239 and 252. Each
				' time, the checkbox below it uses id 1870 and repeats the subheading's own
				' string.
				VariableNames(152) = dlg.BuildSubHeadingPanel(StringTable.GetString(731309), ColumnWidth, Left3, 0, 2)
				VariableNames(21) = dlg.BuildCheckBox(StringTable.GetString(731309), 0, 1870, Left3 + 10, "", 0, 0)
				dlg.ReturnToMark()
				' The indices in each AddSequence array are exactly the slots filled by the group
				' just built, listed in build order rather than numeric order (159 comes before
				' 158). A control added to or removed from a group must be added to or removed
				' from its array as well.
				dlg.AddSequence(New Integer() {150, 159, 158, 153, 154, 155, 156, 157, 151, 22, 160, 152, 21})

				' Each procedure adds its own group right after the shared group above it. The
				' order of the Case branches does not matter, but the position of each Select
				' between the shared groups does. Branch 332 places its columns with Left1 and
				' Left3, while branches 335 to 338 pass literals 290, 350 and 360. These equal
				' Left1, Left3 and Left3 + 10 today, but they will not follow those variables if
				' the variables change.
				Select Case ButtonId
					' Across all three per-procedure Selects, the option-group checkboxes draw
					' their ids from fixed sets. Procedure 332 uses 2500, 2503 and 2504.
					' Procedures 335 and 336 both use 2508 and 2509, 337 uses 2506 and 2507, and
					' 338 uses 2512 and 2513.
					Case 332
						' tw21 is set only in this branch and is read only by the list stored in
						' slot 413.
						tw21 = StringTable.GetString(731328)
						far = ""
						end3 = ""
						VariableNames(412) = dlg.BuildHeadingPanel(StringTable.GetString(731379), 0, 0, 0)
						' Worked example: with string 731468 written as P and separator 37148 as
						' S, the text passed to this list is P + tw21 + S + tw21, so tw21 appears
						' twice. The list's first id 1461 is followed in the later 332 branches by
						' 1462 and 1463, and all three are paired with 2537.
						VariableNames(413) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(685283), 0, 1461, 2537, 330, 0, 105, StringTable.GetString(731468) & tw21 & StringTable.GetString(37148) & tw21, 0, 0, 0)
						dlg.SaveLevel()
						VariableNames(163) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), Left1, 0, 0, 0)
						' All six left-column checkboxes use id 2503, and only slot 167 passes 1
						' as its second argument. The right column uses 2500 for five checkboxes
						' and 2504 for slot 178.
						VariableNames(167) = dlg.BuildCheckBox(StringTable.GetString(730975), 1, 2503, 0, "", 0, 0)
						VariableNames(168) = dlg.BuildCheckBox(StringTable.GetString(730988), 0, 2503, 0, "", 0, 0)
						VariableNames(169) = dlg.BuildCheckBox(StringTable.GetString(731479), 0, 2503, 0, "", 0, 0)
						VariableNames(170) = dlg.BuildCheckBox(StringTable.GetString(731510), 0, 2503, 0, "", 0, 0)
						VariableNames(171) = dlg.BuildCheckBox(StringTable.GetString(731595), 0, 2503, 0, "", 0, 0)
						VariableNames(172) = dlg.BuildCheckBox(StringTable.GetString(731626), 0, 2503, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(164) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), Left1, Left3, 0, 0)
						VariableNames(174) = dlg.BuildCheckBox(StringTable.GetString(731659), 0, 2500, Left3 + 10, "", 0, 0)
						VariableNames(175) = dlg.BuildCheckBox(StringTable.GetString(731688), 0, 2500, Left3 + 10, "", 0, 0)
						VariableNames(176) = dlg.BuildCheckBox(StringTable.GetString(731737), 0, 2500, Left3 + 10, "", 0, 0)
						VariableNames(177) = dlg.BuildCheckBox(StringTable.GetString(731788), 0, 2500, Left3 + 10, "", 0, 0)
						VariableNames(184) = dlg.BuildCheckBox(StringTable.GetString(731857), 0, 2500, Left3 + 10, "", 0, 0)
						VariableNames(178) = dlg.BuildCheckBox(StringTable.GetString(731912), 0, 2504, Left3 + 10, "", 0, 0)
						dlg.ReturnToMark()
						' The 14 entries are subheading 163, the six left checkboxes, subheading
						' 164, then the six right checkboxes in build order: 174 to 177, then 184,
						' then 178.
						dlg.AddSequence(New Integer() {163, 167, 168, 169, 170, 171, 172, 164, 174, 175, 176, 177, 184, 178})
					Case 335
						VariableNames(414) = dlg.BuildHeadingPanel(StringTable.GetString(731971), 0, 0, 0)
						' The lists in the 335 branches use first ids 1465, 1466 and 1467 with
						' second ids 1696, 1698 and 1700. The 336 branches use 1468 to 1470 with
						' 1697, 1699 and 1701.
						VariableNames(415) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(732070), 1, 1465, 1696, Left2, 0, ColumnWidth3, StringTable.GetString(732115), 0, 0, 0)
						' BoxLeft1 is read from dlg.FirstColumn after the list is built and is
						' passed to the combo that follows. BoxLeft2 and BoxLeft3 repeat this
						' pattern in the later 335 branches.
						BoxLeft1 = dlg.FirstColumn
						' Both combos carry label 732140 and pass BoxLeft1 and 180, differing only
						' in their ids (1471/1704 and 1472/1702) and tooltips. The first is built
						' before EndScan and the second after it.
						VariableNames(341) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(732140), StringTable.GetString(101048), 1471, 1704, 0, BoxLeft1, 180, "", 0, 0, 0)
						dlg.EndScan()
						VariableNames(369) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(732140), StringTable.GetString(732199), 1472, 1702, 0, BoxLeft1, 180, "", 0, 0, 0)
						dlg.BeginScan()
						dlg.SaveLevel()
						' The left column here holds three checkboxes with id 2508, and only the
						' last one, slot 346, passes 1. The right column holds three with id 2509.
						' The 336, 337 and 338 branches of this Select follow the same shape, each
						' passing 1 only for its third left checkbox.
						VariableNames(342) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						VariableNames(344) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2508, 0, "", 0, 0)
						VariableNames(345) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2508, 0, "", 0, 0)
						VariableNames(346) = dlg.BuildCheckBox(StringTable.GetString(731232), 1, 2508, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(343) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(347) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2509, 360, "", 0, 0)
						VariableNames(348) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2509, 360, "", 0, 0)
						VariableNames(349) = dlg.BuildCheckBox(StringTable.GetString(732306), 0, 2509, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {342, 344, 345, 346, 343, 347, 348, 349})
					Case 336
						VariableNames(416) = dlg.BuildHeadingPanel(StringTable.GetString(732335), 0, 0, 0)
						' In the 336 branch, the list and both combos pass ColumnWidth3 + 10 =
						' 160. The combos pass 0 as their position rather than a value read from
						' FirstColumn, and they reuse first ids 1472 and 1471 with 1703 and 1705.
						VariableNames(417) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(732070), 1, 1468, 1697, Left2, 0, ColumnWidth3 + 10, StringTable.GetString(732426), 0, 0, 0)
						VariableNames(302) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(732445), StringTable.GetString(732199), 1472, 1703, 0, 0, ColumnWidth3 + 10, "", 0, 0, 0)
						dlg.EndScan()
						VariableNames(339) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(732445), StringTable.GetString(101048), 1471, 1705, 0, 0, ColumnWidth3 + 10, "", 0, 0, 0)
						dlg.BeginScan()
						dlg.SaveLevel()
						VariableNames(101) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						VariableNames(196) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2508, 0, "", 0, 0)
						VariableNames(197) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2508, 0, "", 0, 0)
						VariableNames(198) = dlg.BuildCheckBox(StringTable.GetString(731232), 1, 2508, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(100) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(199) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2509, 360, "", 0, 0)
						VariableNames(200) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2509, 360, "", 0, 0)
						VariableNames(201) = dlg.BuildCheckBox(StringTable.GetString(732306), 0, 2509, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {101, 196, 197, 198, 100, 199, 200, 201})
					Case 337
						VariableNames(99) = dlg.BuildHeadingPanel(StringTable.GetString(732494), 0, 0, 0)
						' The 337 branch builds no list, only a single combo with ids 1476/1715
						' passing 157.
						VariableNames(28) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(732638), StringTable.GetString(101048), 1476, 1715, 0, 0, 157, "", 0, 0, 0)
						dlg.SaveLevel()
						VariableNames(33) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						VariableNames(193) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2506, 0, "", 0, 0)
						VariableNames(194) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2506, 0, "", 0, 0)
						VariableNames(195) = dlg.BuildCheckBox(StringTable.GetString(731232), 1, 2506, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(40) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(61) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2507, 360, "", 0, 0)
						VariableNames(62) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2507, 360, "", 0, 0)
						VariableNames(63) = dlg.BuildCheckBox(StringTable.GetString(732306), 0, 2507, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {33, 193, 194, 195, 40, 61, 62, 63})
					Case 338
						VariableNames(208) = dlg.BuildHeadingPanel(StringTable.GetString(732685), 0, 0, 0)
						' The 338 branch builds two combos with ids 1471/2511 and 1472/2510, each
						' passing 170. No EndScan separates them, unlike the paired combos of the
						' 335 and 336 branches.
						VariableNames(53) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(616549), StringTable.GetString(576136), 1471, 2511, 0, 0, 170, "", 0, 0, 0)
						VariableNames(56) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(616607), StringTable.GetString(732768), 1472, 2510, 0, 0, 170, "", 0, 0, 0)
						dlg.SaveLevel()
						VariableNames(209) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						VariableNames(210) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2512, 0, "", 0, 0)
						VariableNames(211) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2512, 0, "", 0, 0)
						VariableNames(212) = dlg.BuildCheckBox(StringTable.GetString(731232), 1, 2512, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(213) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(214) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2513, 360, "", 0, 0)
						VariableNames(215) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2513, 360, "", 0, 0)
						VariableNames(216) = dlg.BuildCheckBox(StringTable.GetString(732306), 0, 2513, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {209, 210, 211, 212, 213, 214, 215, 216})
				End Select
				' This shared group repeats the first shared group's right column (ids 149 and
				' 1870). Its left column has six checkboxes, all with id 148, where the first
				' shared group has seven, so its sequence holds 12 entries instead of 13.
				dlg.Push(170, 110)
				VariableNames(227) = dlg.BuildHeadingPanel(StringTable.GetString(732779), 0, 0, 0)

				dlg.SaveLevel()
				VariableNames(228) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), Left1, 0, 0, 0)
				VariableNames(230) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 148, 0, "", 0, 0)
				VariableNames(231) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 148, 0, "", 0, 0)
				VariableNames(232) = dlg.BuildCheckBox(StringTable.GetString(731232), 0, 148, 0, "", 0, 0)
				VariableNames(233) = dlg.BuildCheckBox(StringTable.GetString(732862), 0, 148, 0, "", 0, 0)
				VariableNames(234) = dlg.BuildCheckBox(StringTable.GetString(732891), 0, 148, 0, "", 0, 0)
				VariableNames(235) = dlg.BuildCheckBox(StringTable.GetString(732938), 0, 148, 0, "", 0, 0)
				dlg.MarkLevel()
				dlg.RestoreLevel()
				VariableNames(229) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), Left1, Left3, 0, 0)
				VariableNames(236) = dlg.BuildCheckBox(StringTable.GetString(731261), 0, 149, Left3 + 10, "", 0, 0)
				VariableNames(237) = dlg.BuildCheckBox(StringTable.GetString(731272), 0, 149, Left3 + 10, "", 0, 0)
				VariableNames(239) = dlg.BuildSubHeadingPanel(StringTable.GetString(731309), ColumnWidth, Left3, 0, 2)
				VariableNames(238) = dlg.BuildCheckBox(StringTable.GetString(731309), 0, 1870, Left3 + 10, "", 0, 0)
				dlg.ReturnToMark()
				' Subheading 239 comes before checkbox 238 in the array because that is the order
				' in which they were built.
				dlg.AddSequence(New Integer() {228, 230, 231, 232, 233, 234, 235, 229, 236, 237, 239, 238})

				' The second set of per-procedure groups follows the same pattern as the first,
				' with each procedure using its own ids and slots.
				Select Case ButtonId
					Case 332
						VariableNames(96) = dlg.BuildHeadingPanel(StringTable.GetString(732951), 0, 0, 0)
						' The second 332 list passes 350 where the first passes 330, and it
						' carries no extra text.
						VariableNames(98) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(685283), 0, 1462, 2537, 350, 0, 105, "", 0, 0, 0)
						dlg.SaveLevel()
						VariableNames(254) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), Left1, 0, 0, 0)
						VariableNames(256) = dlg.BuildCheckBox(StringTable.GetString(730975), 0, 2503, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(255) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), Left1, Left3, 0, 0)
						' The right column of this 332 group holds a single checkbox, with id
						' 2504.
						VariableNames(257) = dlg.BuildCheckBox(StringTable.GetString(733026), 0, 2504, Left3 + 10, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {254, 256, 255, 257})

					Case 335
						VariableNames(460) = dlg.BuildHeadingPanel(StringTable.GetString(733053), 0, 0, 0)
						' The 335 list here passes ColumnWidth3 (150). Its combos at BoxLeft2 pass
						' 170 and use ids 1474/1707 and 1473/1706. In the 335, 336 and 338
						' branches of this Select and the next, the 1473 and 1474 pair takes the
						' place of the 1471 and 1472 pair used in the first per-procedure Select.
						VariableNames(461) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(732070), 1, 1466, 1698, Left2, 0, ColumnWidth3, StringTable.GetString(733138), 0, 0, 0)
						BoxLeft2 = dlg.FirstColumn
						VariableNames(464) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(733163), StringTable.GetString(661053), 1474, 1707, 0, BoxLeft2, 170, "", 0, 0, 0)
						dlg.EndScan()
						VariableNames(379) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(733163), StringTable.GetString(733220), 1473, 1706, 0, BoxLeft2, 170, "", 0, 0, 0)
						dlg.BeginScan()
						dlg.SaveLevel()
						VariableNames(465) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						' No checkbox in this Select passes 1 as its second argument, unlike every
						' branch of the first per-procedure Select.
						VariableNames(354) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2508, 0, "", 0, 0)
						VariableNames(355) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2508, 0, "", 0, 0)
						VariableNames(356) = dlg.BuildCheckBox(StringTable.GetString(731232), 0, 2508, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(466) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(357) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2509, 360, "", 0, 0)
						VariableNames(358) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2509, 360, "", 0, 0)
						VariableNames(359) = dlg.BuildCheckBox(StringTable.GetString(732306), 0, 2509, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {465, 354, 355, 356, 466, 357, 358, 359})
					Case 336
						VariableNames(303) = dlg.BuildHeadingPanel(StringTable.GetString(733227), 0, 0, 0)
						VariableNames(467) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(732070), 1, 1469, 1699, Left2, 0, ColumnWidth3, StringTable.GetString(733304), 0, 0, 0)
						' The 336 combos pass 148 with position 0.
						VariableNames(304) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(733323), StringTable.GetString(661466), 1473, 1709, 0, 0, 148, "", 0, 0, 0)
						dlg.EndScan()
						VariableNames(322) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(733323), StringTable.GetString(661053), 1474, 1708, 0, 0, 148, "", 0, 0, 0)
						dlg.BeginScan()
						dlg.SaveLevel()
						VariableNames(305) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						VariableNames(307) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2508, 0, "", 0, 0)
						VariableNames(308) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2508, 0, "", 0, 0)
						VariableNames(309) = dlg.BuildCheckBox(StringTable.GetString(731232), 0, 2508, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(306) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(310) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2509, 360, "", 0, 0)
						VariableNames(311) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2509, 360, "", 0, 0)
						VariableNames(312) = dlg.BuildCheckBox(StringTable.GetString(732306), 0, 2509, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {305, 307, 308, 309, 306, 310, 311, 312})
					Case 337
						VariableNames(286) = dlg.BuildHeadingPanel(StringTable.GetString(733370), 0, 0, 0)
						' The 337 branch again builds a single combo, here with ids 1475/1714
						' passing 120.
						VariableNames(30) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(733514), StringTable.GetString(661053), 1475, 1714, 0, 0, 120, "", 0, 0, 0)
						dlg.SaveLevel()
						VariableNames(287) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						VariableNames(289) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2506, 0, "", 0, 0)
						VariableNames(290) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2506, 0, "", 0, 0)
						VariableNames(291) = dlg.BuildCheckBox(StringTable.GetString(731232), 0, 2506, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(288) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(292) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2507, 360, "", 0, 0)
						VariableNames(293) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2507, 360, "", 0, 0)
						VariableNames(294) = dlg.BuildCheckBox(StringTable.GetString(732306), 0, 2507, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {287, 289, 290, 291, 288, 292, 293, 294})
					Case 338
						VariableNames(396) = dlg.BuildHeadingPanel(StringTable.GetString(733549), 0, 0, 0)
						VariableNames(54) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(616549), StringTable.GetString(733622), 1474, 1724, 0, 0, 170, "", 0, 0, 0)
						' This combo passes an empty tooltip string, as does its counterpart in
						' slot 58.
						VariableNames(57) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(616607), "", 1473, 1723, 0, 0, 170, "", 0, 0, 0)
						dlg.SaveLevel()
						VariableNames(408) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						VariableNames(398) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2512, 0, "", 0, 0)
						VariableNames(399) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2512, 0, "", 0, 0)
						VariableNames(400) = dlg.BuildCheckBox(StringTable.GetString(731232), 0, 2512, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(409) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(401) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2513, 360, "", 0, 0)
						VariableNames(402) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2513, 360, "", 0, 0)
						VariableNames(403) = dlg.BuildCheckBox(StringTable.GetString(732306), 0, 2513, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {408, 398, 399, 400, 409, 401, 402, 403})
				End Select
				' The third shared group has eight left checkboxes with id 148 (slots 243 to 245,
				' 420, and 246 to 249). Its right column holds one checkbox with id 2499 (slot
				' 250) and the 1870 subgroup. Slot 420 sits in the sequence at its build position,
				' between 245 and 246.
				dlg.Push(170, 110)
				VariableNames(240) = dlg.BuildHeadingPanel(StringTable.GetString(733629), 0, 0, 0)

				dlg.SaveLevel()
				VariableNames(241) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), Left1, 0, 0, 0)
				VariableNames(243) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 148, 0, "", 0, 0)
				VariableNames(244) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 148, 0, "", 0, 0)
				VariableNames(245) = dlg.BuildCheckBox(StringTable.GetString(733722), 0, 148, 0, "", 0, 0)
				VariableNames(420) = dlg.BuildCheckBox(StringTable.GetString(733757), 0, 148, 0, "", 0, 0)
				VariableNames(246) = dlg.BuildCheckBox(StringTable.GetString(733780), 0, 148, 0, "", 0, 0)
				VariableNames(247) = dlg.BuildCheckBox(StringTable.GetString(731595), 0, 148, 0, "", 0, 0)
				VariableNames(248) = dlg.BuildCheckBox(StringTable.GetString(733815), 0, 148, 0, "", 0, 0)
				VariableNames(249) = dlg.BuildCheckBox(StringTable.GetString(733828), 0, 148, 0, "", 0, 0)
				dlg.MarkLevel()
				dlg.RestoreLevel()
				VariableNames(242) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), Left1, Left3, 0, 0)
				VariableNames(250) = dlg.BuildCheckBox(StringTable.GetString(733853), 0, 2499, Left3 + 10, "", 0, 0)
				VariableNames(252) = dlg.BuildSubHeadingPanel(StringTable.GetString(731309), ColumnWidth, Left3, 0, 2)
				VariableNames(251) = dlg.BuildCheckBox(StringTable.GetString(731309), 0, 1870, Left3 + 10, "", 0, 0)
				dlg.ReturnToMark()
				dlg.AddSequence(New Integer() {241, 243, 244, 245, 420, 246, 247, 248, 249, 242, 250, 252, 251})

				' Each procedure's group is smaller in this Select: 332 has two left checkboxes
				' and one right, while 335 to 338 have two on each side.
				Select Case ButtonId
					Case 332
						VariableNames(102) = dlg.BuildHeadingPanel(StringTable.GetString(733888), 0, 0, 0)
						VariableNames(103) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(685283), 0, 1463, 2537, 350, 0, 105, "", 0, 0, 0)
						dlg.SaveLevel()
						VariableNames(259) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), Left1, 0, 0, 0)
						VariableNames(261) = dlg.BuildCheckBox(StringTable.GetString(733973), 0, 2503, 0, "", 0, 0)
						VariableNames(262) = dlg.BuildCheckBox(StringTable.GetString(731595), 0, 2503, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(260) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), Left1, Left3, 0, 0)
						VariableNames(263) = dlg.BuildCheckBox(StringTable.GetString(731261), 0, 2500, Left3 + 10, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {259, 261, 262, 260, 263})
					Case 335
						VariableNames(470) = dlg.BuildHeadingPanel(StringTable.GetString(734014), 0, 0, 0)
						' ColumnWidth3 - 35 gives 115 for this list.
						VariableNames(471) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(734109), 1, 1467, 1700, Left2, 0, ColumnWidth3 - 35, StringTable.GetString(734140), 0, 0, 0)
						BoxLeft3 = dlg.FirstColumn
						' The combos at BoxLeft3 pass 215.
						VariableNames(361) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(734167), StringTable.GetString(661053), 1474, 1713, 0, BoxLeft3, 215, "", 0, 0, 0)
						dlg.EndScan()
						VariableNames(389) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(734167), StringTable.GetString(733220), 1473, 1712, 0, BoxLeft3, 215, "", 0, 0, 0)
						dlg.BeginScan()
						dlg.SaveLevel()
						VariableNames(362) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						VariableNames(364) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2508, 0, "", 0, 0)
						VariableNames(365) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2508, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(363) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(366) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2509, 360, "", 0, 0)
						VariableNames(367) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2509, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {362, 364, 365, 363, 366, 367})
					Case 336
						VariableNames(313) = dlg.BuildHeadingPanel(StringTable.GetString(734234), 0, 0, 0)
						VariableNames(473) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(734109), 1, 1470, 1701, Left2, 0, ColumnWidth3 - 35, StringTable.GetString(734321), 0, 0, 0)
						' Slot 332 here is an array index that only coincides with procedure id
						' 332. These combos pass 190.
						VariableNames(314) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(734340), StringTable.GetString(661466), 1473, 1710, 0, 0, 190, "", 0, 0, 0)
						dlg.EndScan()
						VariableNames(332) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(734340), StringTable.GetString(661053), 1474, 1711, 0, 0, 190, "", 0, 0, 0)
						dlg.BeginScan()
						dlg.SaveLevel()
						VariableNames(315) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						VariableNames(317) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2508, 0, "", 0, 0)
						VariableNames(318) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2508, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(316) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(319) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2509, 360, "", 0, 0)
						VariableNames(320) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2509, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {315, 317, 318, 316, 319, 320})
					Case 337
						VariableNames(295) = dlg.BuildHeadingPanel(StringTable.GetString(734399), 0, 0, 0)
						' The 337 combo uses ids 1475/1722 and passes 162.
						VariableNames(31) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(734547), StringTable.GetString(661053), 1475, 1722, 0, 0, 162, "", 0, 0, 0)
						dlg.SaveLevel()
						VariableNames(296) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						VariableNames(298) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2506, 0, "", 0, 0)
						VariableNames(299) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2506, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(297) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(300) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2507, 360, "", 0, 0)
						VariableNames(301) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2507, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {296, 298, 299, 297, 300, 301})
					Case 338
						VariableNames(397) = dlg.BuildHeadingPanel(StringTable.GetString(734594), 0, 0, 0)
						' The 338 combos use ids 1474/1430 and 1473/1429, each passing 170.
						VariableNames(55) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(616549), StringTable.GetString(733622), 1474, 1430, 0, 0, 170, "", 0, 0, 0)
						VariableNames(58) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(616607), "", 1473, 1429, 0, 0, 170, "", 0, 0, 0)
						dlg.SaveLevel()
						VariableNames(410) = dlg.BuildSubHeadingPanel(StringTable.GetString(730950), 290, 0, 0, 0)
						VariableNames(404) = dlg.BuildCheckBox(StringTable.GetString(731134), 0, 2512, 0, "", 0, 0)
						VariableNames(405) = dlg.BuildCheckBox(StringTable.GetString(731183), 0, 2512, 0, "", 0, 0)
						dlg.MarkLevel()
						dlg.RestoreLevel()
						VariableNames(411) = dlg.BuildSubHeadingPanel(StringTable.GetString(731261), 290, 350, 0, 0)
						VariableNames(406) = dlg.BuildCheckBox(StringTable.GetString(732208), 0, 2513, 360, "", 0, 0)
						VariableNames(407) = dlg.BuildCheckBox(StringTable.GetString(732257), 0, 2513, 360, "", 0, 0)
						dlg.ReturnToMark()
						dlg.AddSequence(New Integer() {410, 404, 405, 411, 406, 407})
				End Select

				' This section first builds heading 443 with lists using the id pairs 5/278 and
				' 4/285, then heading 92 with the six lists that share 1607 and 2514.
				dlg.Push(160, 115, True)
				VariableNames(443) = dlg.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
				VariableNames(450) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
				VariableNames(451) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 0, 0, 0, "", 0, 0, 0)
				VariableNames(92) = dlg.BuildHeadingPanel(StringTable.GetString(617379), 0, 0, 0)
				' These lists share ids 1607 and 2514 and differ only in their label and third
				' argument (2, 6, 6, 4, 5 and 3).
				VariableNames(457) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(624449), 2, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
				VariableNames(7) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(617422), 6, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
				VariableNames(19) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(734677), 6, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
				VariableNames(15) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(734716), 4, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
				VariableNames(20) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(692512), 5, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
				VariableNames(456) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(651161), 3, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
				dlg.EndScan()
				' Checkbox slot 88 (id 483) passes 330 as its position. It is built between
				' EndScan and BeginScan, after the last of the six lists.
				VariableNames(88) = dlg.BuildCheckBox(StringTable.GetString(669917), 0, 483, 330, "", 0, 0)
				dlg.BeginScan()
				VariableNames(444) = dlg.BuildHeadingPanel(StringTable.GetString(669544), 0, 0, 0)
				VariableNames(453) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(669577), 1, 91, 175, 0, 0, 0, "", 0, 0, 0)
				' The list in slot 454 (ids 1504/176) passes 225 and extra text 734763, while slot
				' 453 (91/175) passes zeros. The combo in slot 459 continues the run with 177.
				VariableNames(454) = dlg.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(669620), 1, 1504, 176, 225, 0, 0, StringTable.GetString(734763), 0, 0, 0)
				' The title's position is computed at the moment of the call as dlg.FirstColumn +
				' dlg.Padding - 3.
				VariableNames(458) = dlg.BuildLabelTitle(StringTable.GetString(669684), dlg.FirstColumn + dlg.Padding - 3, 0, 0, 0)
				' The combo passes 300 in the sixth position, with zeros for the other numeric
				' arguments.
				VariableNames(459) = dlg.BuildButton(_ButtonType.Combo_4, StringTable.GetString(669759), StringTable.GetString(28070), 1505, 177, 300, 0, 0, "", 0, 0, 0)

				' The chart section makes a single SaveLevel call right after its heading, and the
				' three RestoreLevel calls below all follow it.
				dlg.Push(165, 80, True)
				VariableNames(265) = dlg.BuildHeadingPanel(StringTable.GetString(734806), 0, 0, 0)
				dlg.SaveLevel()
				' All four chart checkboxes share id 184. The first two, slots 268 and 269, pass 1
				' as their second argument, and the other two pass 0. The first passes 0 as its
				' position, and the rest pass ChartLeft1 to ChartLeft3.
				VariableNames(268) = dlg.BuildCheckBox(StringTable.GetString(411654), 1, 184, 0, "", 0, 0)
				' Each chart button receives VariableNames itself and the slot one above its own:
				' 273 → 274, 277 → 278, 279 → 280, 281 → 282. Keep that pairing when adding a
				' column.
				VariableNames(273) = dlg.BuildButtonCommand(_ButtonType.ButtonBarChart2_72, 274, VariableNames, 0, 0, 0, 1, 1, 0, 0, 0)

				' ChartStart is read after the first chart checkbox and its button are built. The
				' next three columns are spaced 160 apart, so for FirstColumn = 20 they fall at
				' 180, 340 and 500. Each column's button is passed its column position minus 1.
				ChartStart = dlg.FirstColumn
				ChartLeft1 = ChartStart + 160
				ChartLeft2 = ChartLeft1 + 160
				ChartLeft3 = ChartLeft2 + 160

				' Each chart column begins with RestoreLevel, matched against the single SaveLevel
				' made after the heading.
				dlg.RestoreLevel()
				VariableNames(269) = dlg.BuildCheckBox(StringTable.GetString(674557), 1, 184, ChartLeft1, "", 0, 0)
				' VariableNames is an array, so the callee works on the same array that was just
				' ReDim'd, not a copy. Anything it stores there is returned to the caller with the
				' rest.
				VariableNames(277) = dlg.BuildButtonCommand(_ButtonType.ButtonBarChart2_72, 278, VariableNames, 0, ChartLeft1 - 1, 0, 1, 1, 0, 0, 0)
				dlg.RestoreLevel()
				VariableNames(270) = dlg.BuildCheckBox(StringTable.GetString(674588), 0, 184, ChartLeft2, "", 0, 0)
				VariableNames(279) = dlg.BuildButtonCommand(_ButtonType.ButtonBarChart2_72, 280, VariableNames, 0, ChartLeft2 - 1, 0, 1, 1, 0, 0, 0)
				dlg.RestoreLevel()
				VariableNames(271) = dlg.BuildCheckBox(StringTable.GetString(674625), 0, 184, ChartLeft3, "", 0, 0)
				VariableNames(281) = dlg.BuildButtonCommand(_ButtonType.ButtonBarChart2_72, 282, VariableNames, 0, ChartLeft3 - 1, 0, 1, 1, 0, 0, 0)
				' A spacer of -15 in slot 275 follows the last chart column.
				VariableNames(275) = dlg.BuildSpacer(-15)

				' Slot 276 holds the last control built. It is a checkbox with id 297 that passes
				' 1 and position 0, and after it the method returns with every assigned slot
				' filled.
				VariableNames(276) = dlg.BuildCheckBox(StringTable.GetString(670280), 1, 297, 0, "", 0, 0)


		End Select
	End Sub
End Module
End Namespace
