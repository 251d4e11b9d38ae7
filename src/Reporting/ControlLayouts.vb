' Builds the control array for one of the numbered layouts 41 to 50. The Select Case picks the
' layout and writes back a version string from the string table and the highest slot index, both
' through ByRef arguments. It then resizes the caller's array to that bound and fills chosen slots
' with values returned by the shared builder. Push, SaveLevel, RestoreLevel, SetYOffset and, in
' two layouts, MarkLevel and ReturnToMark are called between the Build calls in a fixed sequence,
' so the order of lines matters even though the slot numbers jump around. Slot 0 and every slot a
' layout does not list stay Nothing.
Namespace Reporting
Module ControlLayouts

	''' <summary>
	''' All five parameters are ByRef. layoutNumber is only read, version and lastIndex are outputs,
	''' and controls is replaced by the ReDim. builder is called but never reassigned, so the caller
	''' keeps the same object, which has received the chosen layout's calls.
	''' </summary>
	Public Sub FillControlLayout(ByRef layoutNumber As Integer, ByRef version As String, ByRef lastIndex As Integer, ByRef controls As String(), ByRef builder As ButtonMetrics.ButtonWidthCalculator)
' There is no Case Else. A number such as 40 or 51 matches nothing, so version, lastIndex and
' controls come back as the caller passed them and the builder receives no calls.
Select Case layoutNumber
	Case 41
		' Layouts 41, 44, 46, 48 and 50 all take their version from this same table entry. Layouts
		' 42 and 45 share another entry, 47 and 49 a third, and 43 uses its own.
		version = StringTable.GetString(581048)
		' 94 is the highest slot this layout writes (the heading in slot 94), so the array holds
		' 95 entries, 0 to 94. Giving a new control slot 95 means raising this number first;
		' otherwise the assignment throws IndexOutOfRangeException.
		lastIndex = 94

		' ReDim without Preserve drops whatever the caller's array held and allocates a new array
		' whose entries are all Nothing. Because the parameter is ByRef, the caller's variable
		' refers to the new array afterwards.
		ReDim controls(lastIndex)

		' Every layout calls Push before its first Build call, and every later Push is followed at
		' once by a heading panel. Each Push therefore marks where one run of controls ends and
		' the next begins in the builder's sequence.
		builder.Push(155, 110)
		' Slot numbers do not follow build order: this heading goes into slot 73 while the
		' controls under it take slots 1, 2 and 30. Moving lines changes the order the builder
		' sees without changing any slot, and renumbering a slot changes nothing the builder sees.
		controls(73) = builder.BuildHeadingPanel(StringTable.GetString(605397), 0, 0, 0)
		controls(1) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(606017), StringTable.GetString(574589), 1252, 3, 420, 0, 0, "", 0, 0)
		controls(2) = builder.BuildCheckBox(StringTable.GetString(603542), 0, 581, 0, "", 0, 0)
		controls(30) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(603571), 0, 1711, 614, 250, 0, 0, "", 0, 0, 0)
		controls(74) = builder.BuildHeadingPanel(StringTable.GetString(603602), 0, 0, 0)
		' Slot 11 is built here, under the second heading and before slots 3 to 10, which shows
		' again that index order is not build order.
		controls(11) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(603641), StringTable.GetString(93776), 125, 584, 0, 0, 0, "", 0, 0, 0)
		controls(92) = builder.BuildHeadingPanel(StringTable.GetString(606569), 0, 0, 0)
		controls(4) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(606614), 1, 119, 613, 140, 0, 0, "", 0, 0, 0)
		controls(94) = builder.BuildHeadingPanel(StringTable.GetString(604000), 0, 0, 0)
		controls(3) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(604039), StringTable.GetString(93776), 121, 580, 0, 0, 0, "", 0, 0, 0)
		controls(5) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(604076), StringTable.GetString(28070), 122, 583, 0, 0, 0, "", 0, 0, 0)
		controls(6) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(604103), StringTable.GetString(28070), 120, 586, 0, 0, 0, "", 0, 0, 0)
		controls(93) = builder.BuildHeadingPanel(StringTable.GetString(606066), 0, 0, 0)
		controls(7) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(606133), 1, 123, 610, 150, 0, 0, StringTable.GetString(606655), 0, 0, 0)
		' Each sub-heading in this file comes directly after a numbered button whose trailing text
		' argument is a table entry rather than an empty string. This one follows slot 7, and
		' layout 46 shows the same pattern twice.
		controls(75) = builder.BuildSubHeadingPanel(StringTable.GetString(606446), 0, 0, 0, 0)
		controls(8) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(606272), StringTable.GetString(606513), 124, 609, 0, 0, 185, "", 0, 0, 0)
		controls(9) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(606520), StringTable.GetString(606742), 124, 612, 0, 0, 185, "", 0, 0, 0)
		controls(10) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(606749), StringTable.GetString(101055), 124, 1253, 0, 0, 185, "", 0, 0, 0)
		builder.Push(110, 110)
		controls(76) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
		controls(13) = builder.BuildCheckBox(StringTable.GetString(582549), 1, 226, 0, "", 0, 0)
		controls(12) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(604391), 2, 126, 568, 150, 0, 0, "", 0, 0, 0)
		controls(78) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
		' The pair (0, 3, 207) under label 577090 and (0, 5, 278) under label 580454 follows the
		' heading entry 577061 in every layout except 43. Layout 43 builds only the first of the
		' pair, under a different heading, and the slot numbers change from layout to layout.
		controls(17) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
		controls(16) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
		controls(18) = builder.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(605802), "", 346, 0, 420, 0, 0, "", 0, 0, 0, 0)
		builder.Push(135, 110)
		controls(77) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
		' SaveLevel comes after the heading. RestoreLevel and SetYOffset(328) follow the first
		' check box and its plot, so check box 15 and the plot in slot 28 are built after the
		' builder is restored rather than straight after slot 24. The restore followed by
		' SetYOffset(328) recurs in layouts 41, 42, 43, 46 and 48.
		builder.SaveLevel()
		controls(14) = builder.BuildCheckBox(StringTable.GetString(604424), 1, 226, 0, "", 0, 0)
		' LinePlotCommand receives slot index 25 and the whole array, and its result is stored in
		' slot 24. Every plot command in this file follows this n and n+1 pairing, so both slots
		' must stay free of other controls and within lastIndex. The array it receives already
		' holds every control stored before this call.
		controls(24) = builder.LinePlotCommand(PlotWriter.ChartState.Alternate, 25, controls, 0)
		builder.RestoreLevel()
		builder.SetYOffset(328)
		controls(15) = builder.BuildCheckBox(StringTable.GetString(606323), 1, 226, 0, "", 0, 0)
		controls(28) = builder.LinePlotCommand(PlotWriter.ChartState.Standard, 29, controls, 0)
		controls(31) = builder.BuildHeadingPanel(StringTable.GetString(604515), 0, 0, 0)
		controls(32) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(604564), 1, 1713, 822, 170, 0, 0, "", 0, 0, 0)
		' The last Push opens the final run, which holds two multi-line output text boxes. The
		' same heading entry, 599292, heads the final run in layouts 41, 43, 44, 46 and 48.
		builder.Push(80, 420)
		controls(91) = builder.BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
		controls(19) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(604605), StringTable.GetString(600304), 227, 3, 0, 0, 0, "", 0, 0)
		controls(20) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(602114), StringTable.GetString(600304), 227, 3, 0, 0, 0, "", 0, 0)
	Case 42
		version = StringTable.GetString(574462)
		' 92 is the highest slot written, the heading in slot 92. Slots 18 to 23 and 33 to 72,
		' among others, are never written by this layout.
		lastIndex = 92

		ReDim controls(lastIndex)

		builder.Push(145, 110)
		controls(73) = builder.BuildHeadingPanel(StringTable.GetString(603458), 0, 0, 0)
		' Unlike layout 41, slot 1 here is a single-variable text box built with
		' BuildPlainControl. Slots 2 and 30 repeat layout 41's check box and numbered button with
		' identical arguments, so a change to either may need making in both layouts.
		controls(1) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(603499), StringTable.GetString(574821), 1246, 200, 0, 0, "", 0, 0, 0)
		controls(2) = builder.BuildCheckBox(StringTable.GetString(603542), 0, 581, 0, "", 0, 0)
		controls(30) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(603571), 0, 1711, 614, 250, 0, 0, "", 0, 0, 0)
		controls(74) = builder.BuildHeadingPanel(StringTable.GetString(603682), 0, 0, 0)
		controls(3) = builder.BuildCheckBox(StringTable.GetString(603729), 1, 589, 0, "", 0, 0)
		controls(4) = builder.BuildCheckBox(StringTable.GetString(603752), 0, 1247, 0, "", 0, 0)
		controls(5) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(603777), 0, 128, 590, 0, 0, 0, "", 0, 0, 0)
		controls(6) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(603820), 0, 128, 1254, 0, 0, 0, "", 0, 0, 0)
		controls(92) = builder.BuildHeadingPanel(StringTable.GetString(604000), 0, 0, 0)
		controls(7) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(606800), StringTable.GetString(93776), 121, 582, 0, 0, 0, "", 0, 0, 0)
		builder.Push(150, 110)
		controls(76) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
		controls(13) = builder.BuildCheckBox(StringTable.GetString(606817), 1, 226, 0, "", 0, 0)
		controls(78) = builder.BuildHeadingPanel(StringTable.GetString(606846), 0, 0, 0)
		controls(8) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(606931), StringTable.GetString(91650), 129, 594, 0, 0, 0, "", 0, 0, 0)
		controls(9) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(606976), StringTable.GetString(20302), 129, 592, 0, 0, 0, "", 0, 0, 0)
		controls(10) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(607011), StringTable.GetString(28070), 129, 593, 0, 0, 0, "", 0, 0, 0)
		' Slots 10 and 11 pass the same pair 129 and 593 and differ only in their label and
		' default table entries.
		controls(11) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(607050), StringTable.GetString(5602), 129, 593, 0, 0, 0, "", 0, 0, 0)
		controls(79) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
		controls(17) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
		controls(16) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
		' This run has the same shape as layout 41's: Push(135, 110), the same heading entry, and
		' two check-box-and-plot parts split by RestoreLevel and SetYOffset(328). Here the second
		' part builds two check boxes, slots 14 and 15, before its plot.
		builder.Push(135, 110)
		controls(77) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
		builder.SaveLevel()
		controls(12) = builder.BuildCheckBox(StringTable.GetString(605011), 1, 226, 0, "", 0, 0)
		controls(24) = builder.LinePlotCommand(PlotWriter.ChartState.Grouped, 25, controls, 0)
		builder.RestoreLevel()
		builder.SetYOffset(328)
		controls(14) = builder.BuildCheckBox(StringTable.GetString(607089), 1, 226, 0, "", 0, 0)
		controls(15) = builder.BuildCheckBox(StringTable.GetString(607112), 1, 226, 0, "", 0, 0)
		' The plot in slot 28 is built after both check boxes 14 and 15, so the array it receives
		' already has both set.
		controls(28) = builder.LinePlotCommand(PlotWriter.ChartState.Detailed, 29, controls, 0)
		controls(31) = builder.BuildHeadingPanel(StringTable.GetString(605030), 0, 0, 0)
		controls(32) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(604564), 1, 1712, 823, 170, 0, 0, "", 0, 0, 0)
	Case 43
		version = StringTable.GetString(607129)
		' 127 is the highest slot written, the heading in slot 127. In this layout the headings
		' use slots 103 to 107, 126 and 127 instead of starting at 73.
		lastIndex = 127

		ReDim controls(lastIndex)

		' This run contains the only SetXOffset call in the file: buttons 1 to 4 are built before
		' it, and the heading in slot 104 and everything after it are built after it.
		builder.Push(178, 320)
		controls(103) = builder.BuildHeadingPanel(StringTable.GetString(607182), 0, 0, 0)
		controls(1) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(607231), StringTable.GetString(607268), 136, 595, 0, 0, 0, "", 0, 0, 0)
		controls(2) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(607275), "", 136, 596, 0, 0, 0, "", 0, 0, 0)
		controls(3) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(607316), "", 136, 1248, 0, 0, 0, "", 0, 0, 0)
		controls(4) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(607363), "", 136, 1249, 0, 0, 0, "", 0, 0, 0)
		builder.SetXOffset(110)
		controls(104) = builder.BuildHeadingPanel(StringTable.GetString(604000), 0, 0, 0)
		' Slot 7 is built with exactly the same arguments as slot 7 in layout 42, so a change to
		' that control has to be made in both places.
		controls(7) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(606800), StringTable.GetString(93776), 121, 582, 0, 0, 0, "", 0, 0, 0)
		controls(127) = builder.BuildHeadingPanel(StringTable.GetString(607414), 0, 0, 0)
		controls(19) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(607451), StringTable.GetString(101062), 137, 598, 0, 0, 0, "", 0, 0, 0)
		controls(20) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(146681), StringTable.GetString(5768), 120, 597, 0, 0, 0, "", 0, 0, 0)
		builder.Push(175, 110)
		controls(105) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
		controls(11) = builder.BuildCheckBox(StringTable.GetString(604299), 1, 226, 0, "", 0, 0)
		controls(12) = builder.BuildCheckBox(StringTable.GetString(607484), 1, 226, 0, "", 0, 0)
		controls(107) = builder.BuildHeadingPanel(StringTable.GetString(604785), 0, 0, 0)
		controls(5) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(604828), StringTable.GetString(91650), 69, 591, 0, 0, 0, "", 0, 0, 0)
		controls(6) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(606931), StringTable.GetString(91650), 69, 594, 0, 0, 0, "", 0, 0, 0)
		controls(13) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
		builder.Push(110, 110)
		controls(106) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
		' Between SaveLevel and RestoreLevel, two check-box-and-plot pairs are built: check box 9
		' with plot slots 54 and 55, then check box 10 with 58 and 59. The third pair, check box 8
		' with 24 and 25, follows SetYOffset(328). Slots 54 to 59 must stay unused by other
		' controls.
		builder.SaveLevel()
		controls(9) = builder.BuildCheckBox(StringTable.GetString(607521), 1, 226, 0, "", 0, 0)
		controls(54) = builder.LinePlotCommand(PlotWriter.ChartState.Stacked, 55, controls, 0)
		controls(10) = builder.BuildCheckBox(StringTable.GetString(607564), 1, 226, 0, "", 0, 0)
		controls(58) = builder.LinePlotCommand(PlotWriter.ChartState.Detailed, 59, controls, 0)
		builder.RestoreLevel()
		builder.SetYOffset(328)
		controls(8) = builder.BuildCheckBox(StringTable.GetString(605011), 1, 226, 0, "", 0, 0)
		controls(24) = builder.LinePlotCommand(PlotWriter.ChartState.Grouped, 25, controls, 0)
		' Push(91, 200) starts the final run, which here holds one single-variable output box
		' built with BuildPlainControl instead of multi-line output boxes.
		builder.Push(91, 200)
		controls(126) = builder.BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
		controls(18) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(607591), StringTable.GetString(575152), 753, 0, 0, 0, "", 0, 0, 0)
	Case 44
		version = StringTable.GetString(581048)
		' 68 is above the highest slot this layout writes, 65 (the final heading). Slots 66 to 68
		' are therefore always Nothing, along with every other slot not listed.
		lastIndex = 68

		ReDim controls(lastIndex)

		builder.Push(121, 420)
		controls(52) = builder.BuildHeadingPanel(StringTable.GetString(597242), 0, 0, 0)
		controls(3) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(607616), StringTable.GetString(574589), 759, 3, 0, 0, 0, "", 0, 0)
		controls(4) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(607641), StringTable.GetString(574589), 759, 3, 0, 0, 0, "", 0, 0)
		controls(5) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(607666), StringTable.GetString(600304), 240, 3, 0, 0, 0, "", 0, 0)
		controls(53) = builder.BuildHeadingPanel(StringTable.GetString(7887), 0, 0, 0)
		controls(1) = builder.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(607703), StringTable.GetString(352851), 760, 0, 220, 0, 0, "", 0, 0, 0, 0)
		controls(2) = builder.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(607736), StringTable.GetString(352848), 760, 0, 220, 0, 0, "", 0, 0, 0, 0)
		controls(54) = builder.BuildHeadingPanel(StringTable.GetString(46966), 0, 0, 0)
		controls(6) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(583949), StringTable.GetString(20316), 238, 758, 110, 0, 0, "", 0, 0, 0)
		builder.Push(157, 110)
		controls(55) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
		' The seven check boxes in slots 12 to 18 are built in one run with no SaveLevel. Only
		' slot 18 passes 0 as its second argument; the rest pass 1.
		controls(12) = builder.BuildCheckBox(StringTable.GetString(201097), 1, 226, 0, "", 0, 0)
		controls(13) = builder.BuildCheckBox(StringTable.GetString(607769), 1, 226, 0, "", 0, 0)
		controls(14) = builder.BuildCheckBox(StringTable.GetString(607806), 1, 226, 0, "", 0, 0)
		controls(15) = builder.BuildCheckBox(StringTable.GetString(607851), 1, 226, 0, "", 0, 0)
		controls(16) = builder.BuildCheckBox(StringTable.GetString(607888), 1, 226, 0, "", 0, 0)
		controls(17) = builder.BuildCheckBox(StringTable.GetString(607959), 1, 226, 0, "", 0, 0)
		controls(18) = builder.BuildCheckBox(StringTable.GetString(608018), 0, 226, 0, "", 0, 0)
		controls(57) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
		' Slot 8 is built under the same heading as the recurring numbered-button pair, ahead of
		' it, so slots 11 and 10 follow it in the sequence.
		controls(8) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(608031), StringTable.GetString(20296), 236, 1201, 0, 0, 0, "", 0, 0, 0)
		controls(11) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
		controls(10) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
		builder.Push(70, 110)
		controls(56) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
		controls(19) = builder.BuildCheckBox(StringTable.GetString(608078), 1, 226, 0, "", 0, 0)
		' ScatterPlotCommand keeps the same n and n+1 pairing as the line plots, storing into slot
		' 34 and receiving 35, but takes four trailing numbers. Every scatter call in this file
		' passes 0, 0, 1, 1.
		controls(34) = builder.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.PCA, 35, controls, 0, 0, 1, 1)
		controls(58) = builder.BuildHeadingPanel(StringTable.GetString(595343), 0, 0, 0)
		controls(9) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(608103), 0, 27, 635, 0, 0, 0, "", 0, 0, 0)
		' The final run's two multi-line output boxes pass 471 as their fourth argument, where the
		' output boxes of layouts 41 and 46 pass 227.
		builder.Push(85, 420)
		controls(65) = builder.BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
		controls(20) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(608124), StringTable.GetString(600304), 471, 3, 0, 0, 0, "", 0, 0)
		controls(21) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(608147), StringTable.GetString(600304), 471, 3, 0, 0, 0, "", 0, 0)
	Case 45
		version = StringTable.GetString(574462)
		' 67 equals the highest slot written, the heading in slot 67.
		lastIndex = 67

		ReDim controls(lastIndex)

		builder.Push(167, 400)
		controls(60) = builder.BuildHeadingPanel(StringTable.GetString(608170), 0, 0, 0)
		controls(1) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(608217), StringTable.GetString(579421), 636, 3, 0, 0, 0, "", 0, 0)
		controls(61) = builder.BuildHeadingPanel(StringTable.GetString(608250), 0, 0, 0)
		controls(2) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(608367), StringTable.GetString(600304), 637, 3, 0, 0, 0, "", 0, 0)
		controls(62) = builder.BuildHeadingPanel(StringTable.GetString(608416), 0, 0, 0)
		controls(3) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(608467), StringTable.GetString(575152), 638, 200, 0, 0, "", 0, 0, 0)
		controls(4) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(608504), StringTable.GetString(575152), 642, 200, 0, 0, "", 0, 0, 0)
		controls(63) = builder.BuildHeadingPanel(StringTable.GetString(46966), 0, 0, 0)
		controls(6) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(608543), StringTable.GetString(20296), 133, 640, 110, 0, 0, "", 0, 0, 0)
		' Slot 20 is built before slots 18 and 19 even though its index is larger.
		controls(20) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(608574), StringTable.GetString(608609), 659, 1595, 110, 0, 0, "", 0, 0, 0)
		controls(18) = builder.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(608630), StringTable.GetString(143770), 691, 0, 220, 0, 0, "", 0, 0, 0, 0)
		controls(19) = builder.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(608649), StringTable.GetString(608678), 691, 0, 220, 0, 0, "", 0, 0, 0, 0)
		builder.Push(120, 110)
		controls(64) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
		controls(11) = builder.BuildCheckBox(StringTable.GetString(608693), 1, 226, 0, "", 0, 0)
		controls(12) = builder.BuildCheckBox(StringTable.GetString(608724), 1, 226, 0, "", 0, 0)
		controls(13) = builder.BuildCheckBox(StringTable.GetString(608761), 1, 226, 0, "", 0, 0)
		controls(14) = builder.BuildCheckBox(StringTable.GetString(608804), 1, 226, 0, "", 0, 0)
		' Slots 15 and 16 share the arguments 2, 172 and 639 and differ only in their label entry.
		' Slot 17, built after the next Push, uses the same three numbers.
		controls(15) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(608839), 2, 172, 639, 0, 0, 0, "", 0, 0, 0)
		controls(16) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(608864), 2, 172, 639, 0, 0, 0, "", 0, 0, 0)
		controls(66) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
		controls(7) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(608889), 0, 173, 641, 0, 0, 0, "", 0, 0, 0)
		controls(10) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
		controls(9) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
		builder.Push(150, 115)
		controls(65) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
		controls(17) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(608916), 2, 172, 639, 0, 0, 0, "", 0, 0, 0)
		' The scatter plot goes into slot 24 with 25 passed in. It is built after slot 17, so slot
		' 17 is already present in the array it receives.
		controls(24) = builder.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroups, 25, controls, 0, 0, 1, 1)
		controls(67) = builder.BuildHeadingPanel(StringTable.GetString(595343), 0, 0, 0)
		controls(8) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(608959), 2, 27, 635, 0, 0, 95, "", 0, 0, 0)
	Case 46
		version = StringTable.GetString(581048)
		' 150 is the highest slot written, the final heading. Headings use slots 121 to 129 and
		' 150, and the third scatter plot uses slots 132 and 133.
		lastIndex = 150

		ReDim controls(lastIndex)

		' This is the only Push in the file with a third argument, True. Every other Push passes
		' two numbers.
		builder.Push(176, 110, True)
		controls(121) = builder.BuildHeadingPanel(StringTable.GetString(608988), 0, 0, 0)
		controls(1) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(609017), StringTable.GetString(574821), 298, 200, 0, 0, "", 0, 0, 0)
		controls(122) = builder.BuildHeadingPanel(StringTable.GetString(583677), 0, 0, 0)
		controls(3) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(583720), StringTable.GetString(574589), 1179, 3, 400, 0, 0, "", 0, 0)
		controls(123) = builder.BuildHeadingPanel(StringTable.GetString(604126), 0, 0, 0)
		controls(4) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(609054), 0, 29, 300, 200, 0, 0, StringTable.GetString(609091), 0, 0, 0)
		controls(124) = builder.BuildSubHeadingPanel(StringTable.GetString(609110), 0, 0, 0, 0)
		controls(2) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(609183), "", 28, 299, 320, 0, 0, "", 0, 0, 0)
		controls(125) = builder.BuildHeadingPanel(StringTable.GetString(609224), 0, 0, 0)
		controls(5) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(609277), 0, 30, 1177, 0, 0, 0, StringTable.GetString(609316), 0, 0, 0)
		controls(126) = builder.BuildSubHeadingPanel(StringTable.GetString(609347), 0, 0, 0, 0)
		controls(6) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(91645), 139, 16, 0, 0, 0, "", 0, 0, 0)
		controls(7) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(609400), StringTable.GetString(609437), 53, 232, 0, 0, 0, "", 0, 0, 0)
		controls(8) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(609446), StringTable.GetString(579946), 53, 233, 0, 0, 0, "", 0, 0, 0)
		builder.Push(110, 110)
		controls(127) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
		' This run builds check boxes 14 to 23 after SaveLevel, then calls MarkLevel, RestoreLevel
		' and SetYOffset(270), and then builds check boxes 24 to 32.
		builder.SaveLevel()
		controls(14) = builder.BuildCheckBox(StringTable.GetString(609485), 0, 226, 0, "", 0, 0)
		controls(15) = builder.BuildCheckBox(StringTable.GetString(609508), 0, 226, 0, "", 0, 0)
		controls(16) = builder.BuildCheckBox(StringTable.GetString(609559), 0, 226, 0, "", 0, 0)
		controls(17) = builder.BuildCheckBox(StringTable.GetString(609598), 0, 226, 0, "", 0, 0)
		controls(18) = builder.BuildCheckBox(StringTable.GetString(609649), 0, 226, 0, "", 0, 0)
		controls(19) = builder.BuildCheckBox(StringTable.GetString(609698), 1, 226, 0, "", 0, 0)
		controls(20) = builder.BuildCheckBox(StringTable.GetString(609735), 1, 226, 0, "", 0, 0)
		controls(21) = builder.BuildCheckBox(StringTable.GetString(609790), 0, 226, 0, "", 0, 0)
		controls(22) = builder.BuildCheckBox(StringTable.GetString(609837), 1, 226, 0, "", 0, 0)
		controls(23) = builder.BuildCheckBox(StringTable.GetString(609880), 1, 226, 0, "", 0, 0)
		' MarkLevel is called before RestoreLevel, so whatever it records is taken after check box
		' 23 and before the restore. Layout 48 uses the same order, with SetYOffset(250).
		builder.MarkLevel()
		builder.RestoreLevel()
		builder.SetYOffset(270)
		controls(24) = builder.BuildCheckBox(StringTable.GetString(609917), 0, 226, 0, "", 0, 0)
		controls(25) = builder.BuildCheckBox(StringTable.GetString(609950), 1, 226, 0, "", 0, 0)
		controls(26) = builder.BuildCheckBox(StringTable.GetString(610003), 1, 226, 0, "", 0, 0)
		controls(27) = builder.BuildCheckBox(StringTable.GetString(610048), 0, 226, 0, "", 0, 0)
		controls(28) = builder.BuildCheckBox(StringTable.GetString(610103), 1, 226, 0, "", 0, 0)
		controls(29) = builder.BuildCheckBox(StringTable.GetString(610156), 1, 226, 0, "", 0, 0)
		controls(30) = builder.BuildCheckBox(StringTable.GetString(610213), 0, 226, 0, "", 0, 0)
		controls(31) = builder.BuildCheckBox(StringTable.GetString(610250), 0, 226, 0, "", 0, 0)
		controls(32) = builder.BuildCheckBox(StringTable.GetString(610285), 0, 226, 0, "", 0, 0)
		' Dim indices(18) gives 19 elements, indices 0 to 18, which matches the 19 values of the
		' loop from 14 to 32. Index 14 goes to indices(0), 23 to indices(9) and 32 to indices(18).
		' A longer loop without a larger bound would throw IndexOutOfRangeException.
		Dim indices(18) As Integer
		For index As Integer = 14 To 32
			indices(index - 14) = index
		Next
		' The list names every check box built since SaveLevel, 14 to 32, in slot order. It is
		' passed before ReturnToMark; layout 48 passes the same kind of list as an array literal.
		builder.AddSequence(indices)
		' ReturnToMark closes the split run before the next heading, pairing with the MarkLevel
		' call made after check box 23. Layout 48 uses the same pairing.
		builder.ReturnToMark()
		controls(129) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
		controls(13) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(610318), 0, 32, 234, 0, 0, 0, "", 0, 0, 0)
		controls(12) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
		controls(10) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
		controls(11) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 0, 0, 0, "", 0, 0, 0)
		builder.Push(110, 110)
		controls(128) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
		builder.SaveLevel()
		controls(33) = builder.BuildCheckBox(StringTable.GetString(610347), 0, 226, 0, "", 0, 0)
		' Scatter pairs 64 and 65, and 68 and 69, are built between SaveLevel and RestoreLevel
		' after check boxes 33 and 34. The third pair, 132 and 133, comes after SetYOffset(328)
		' and check box 35, and all three use the same plot subtype.
		controls(64) = builder.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroups, 65, controls, 0, 0, 1, 1)
		controls(34) = builder.BuildCheckBox(StringTable.GetString(610376), 0, 226, 0, "", 0, 0)
		controls(68) = builder.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroups, 69, controls, 0, 0, 1, 1)
		builder.RestoreLevel()
		builder.SetYOffset(328)
		controls(35) = builder.BuildCheckBox(StringTable.GetString(610407), 0, 226, 0, "", 0, 0)
		controls(132) = builder.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroups, 133, controls, 0, 0, 1, 1)
		' The final run starts with one single-variable output box, then four multi-line output
		' boxes in slots 40 to 43. All five pass 227 as their fourth argument.
		builder.Push(207, 370)
		controls(150) = builder.BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
		controls(39) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(610450), StringTable.GetString(575152), 227, 200, 0, 0, "", 0, 0, 0)
		controls(40) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(610483), StringTable.GetString(600304), 227, 3, 0, 0, 0, "", 0, 0)
		controls(41) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(610538), StringTable.GetString(600304), 227, 3, 0, 0, 0, "", 0, 0)
		controls(42) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(610607), StringTable.GetString(600304), 227, 3, 0, 0, 0, "", 0, 0)
		controls(43) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(610668), StringTable.GetString(600304), 227, 3, 0, 0, 0, "", 0, 0)
	Case 47
		version = StringTable.GetString(577829)
		' 18 is the highest slot written, the heading in slot 18. Slots 0, 13 and 17 stay Nothing.
		lastIndex = 18

		ReDim controls(lastIndex)

		builder.Push(176, 200)
		controls(14) = builder.BuildHeadingPanel(StringTable.GetString(608988), 0, 0, 0)
		' Slot 1 uses the same label and default entries as layout 46's slot 1 but passes 0
		' instead of 200 in the fifth position. Slot 2 matches layout 46's slot 3 except that it
		' passes 223 where layout 46 passes 1179.
		controls(1) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(609017), StringTable.GetString(574821), 298, 0, 0, 0, "", 0, 0, 0)
		controls(15) = builder.BuildHeadingPanel(StringTable.GetString(583677), 0, 0, 0)
		controls(2) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(583720), StringTable.GetString(574589), 223, 3, 400, 0, 0, "", 0, 0)
		builder.Push(110, 110)
		controls(16) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
		' Check boxes 6 and 7 reuse the label entries of layout 46's slots 14 and 15 but pass 1
		' where layout 46 passes 0.
		controls(6) = builder.BuildCheckBox(StringTable.GetString(609485), 1, 226, 0, "", 0, 0)
		controls(7) = builder.BuildCheckBox(StringTable.GetString(609508), 1, 226, 0, "", 0, 0)
		controls(8) = builder.BuildCheckBox(StringTable.GetString(610703), 1, 226, 0, "", 0, 0)
		controls(9) = builder.BuildCheckBox(StringTable.GetString(610774), 1, 226, 0, "", 0, 0)
		controls(10) = builder.BuildCheckBox(StringTable.GetString(610819), 1, 226, 0, "", 0, 0)
		controls(11) = builder.BuildCheckBox(StringTable.GetString(610866), 1, 226, 0, "", 0, 0)
		controls(12) = builder.BuildCheckBox(StringTable.GetString(610901), 1, 226, 0, "", 0, 0)
		controls(18) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
		' Slots 5, 3 and 4 are built with the same arguments as layout 46's slots 12, 10 and 11.
		' This layout has no plot run and no final output run, and it ends with this group.
		controls(5) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
		controls(3) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
		controls(4) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 0, 0, 0, "", 0, 0, 0)
	Case 48
		version = StringTable.GetString(581048)
		' 112 is the highest slot written, the heading in slot 112. Headings use slots 92 to 97,
		' 110, 111 and 112.
		lastIndex = 112

		ReDim controls(lastIndex)

		builder.Push(165, 110)
		controls(92) = builder.BuildHeadingPanel(StringTable.GetString(610926), 0, 0, 0)
		controls(1) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(597945), StringTable.GetString(579421), 1258, 3, 410, 0, 0, "", 0, 0)
		controls(2) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(610957), 0, 33, 306, 160, 0, 0, "", 0, 0, 0)
		controls(93) = builder.BuildHeadingPanel(StringTable.GetString(610994), 0, 0, 0)
		controls(5) = builder.BuildCheckBox(StringTable.GetString(611053), 0, 2553, 0, "", 0, 0)
		controls(4) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(597353), 0, 35, 311, 160, 0, 0, "", 0, 0, 0)
		controls(9) = builder.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(611124), StringTable.GetString(611153), 314, 0, 0, 0, 0, "", 0, 0, 0, 0)
		controls(8) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(28076), 236, 313, 0, 0, 0, "", 0, 0, 0)
		controls(111) = builder.BuildHeadingPanel(StringTable.GetString(611160), 0, 0, 0)
		' CInt converts the text of table entry 28070, the same entry that other calls pass as a
		' text default. If that text does not read as an integer, CInt throws InvalidCastException
		' and the layout stops part-filled.
		controls(3) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(611189), CInt(StringTable.GetString(28070)), 34, 310, 0, 0, 0, "", 0, 0, 0)
		controls(6) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(611222), StringTable.GetString(20296), 236, 316, 0, 0, 0, "", 0, 0, 0)
		controls(112) = builder.BuildHeadingPanel(StringTable.GetString(611259), 0, 0, 0)
		controls(7) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(611298), StringTable.GetString(28076), 236, 317, 0, 0, 0, "", 0, 0, 0)
		builder.Push(125, 110)
		controls(94) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
		builder.SaveLevel()
		controls(16) = builder.BuildCheckBox(StringTable.GetString(201097), 1, 226, 0, "", 0, 0)
		controls(17) = builder.BuildCheckBox(StringTable.GetString(579079), 1, 226, 0, "", 0, 0)
		controls(18) = builder.BuildCheckBox(StringTable.GetString(611345), 1, 226, 0, "", 0, 0)
		controls(19) = builder.BuildCheckBox(StringTable.GetString(611378), 1, 226, 0, "", 0, 0)
		controls(20) = builder.BuildCheckBox(StringTable.GetString(611415), 1, 226, 0, "", 0, 0)
		controls(21) = builder.BuildCheckBox(StringTable.GetString(611452), 1, 226, 0, "", 0, 0)
		controls(22) = builder.BuildCheckBox(StringTable.GetString(611485), 1, 226, 0, "", 0, 0)
		controls(23) = builder.BuildCheckBox(StringTable.GetString(611516), 1, 226, 0, "", 0, 0)
		' The MarkLevel, RestoreLevel and SetYOffset order is the same as in layout 46, but the
		' offset here is 250 instead of 270.
		builder.MarkLevel()
		builder.RestoreLevel()
		builder.SetYOffset(250)
		controls(26) = builder.BuildCheckBox(StringTable.GetString(611543), 1, 226, 0, "", 0, 0)
		controls(27) = builder.BuildCheckBox(StringTable.GetString(611580), 1, 226, 0, "", 0, 0)
		controls(28) = builder.BuildCheckBox(StringTable.GetString(611613), 1, 226, 0, "", 0, 0)
		controls(29) = builder.BuildCheckBox(StringTable.GetString(611640), 0, 226, 0, "", 0, 0)
		controls(30) = builder.BuildCheckBox(StringTable.GetString(582886), 1, 226, 0, "", 0, 0)
		controls(31) = builder.BuildCheckBox(StringTable.GetString(611677), 1, 226, 0, "", 0, 0)
		' The array literal lists the 14 check boxes built since SaveLevel: slots 16 to 23 and 26
		' to 31. Slots 24 and 25 are not in it, because slot 24 is filled only later in the plot
		' run and slot 25 is never written in this layout.
		builder.AddSequence(New Integer() {16, 17, 18, 19, 20, 21, 22, 23, 26, 27, 28, 29, 30, 31})
		builder.ReturnToMark()
		controls(96) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
		controls(14) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(611702), StringTable.GetString(611735), 237, 305, 0, 0, 0, "", 0, 0, 0)
		controls(12) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
		controls(11) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
		builder.Push(173, 110)
		controls(95) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
		' Scatter pairs 44 and 45, and 74 and 75, are split by RestoreLevel and SetYOffset(328),
		' just as the line plots are in layout 41. Check box 32 precedes the first pair and check
		' box 24 the second.
		builder.SaveLevel()
		controls(32) = builder.BuildCheckBox(StringTable.GetString(611746), 1, 226, 0, "", 0, 0)
		controls(44) = builder.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.PCA, 45, controls, 0, 0, 1, 1)
		builder.RestoreLevel()
		builder.SetYOffset(328)
		controls(24) = builder.BuildCheckBox(StringTable.GetString(611769), 1, 226, 0, "", 0, 0)
		controls(74) = builder.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.PCA, 75, controls, 0, 0, 1, 1)
		controls(97) = builder.BuildHeadingPanel(StringTable.GetString(595343), 0, 0, 0)
		controls(15) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(611796), StringTable.GetString(20302), 236, 315, 0, 0, 0, "", 0, 0, 0)
		' The final run's two output boxes differ in their fourth argument: slot 35 passes 227 and
		' slot 36 passes 2554.
		builder.Push(126, 420)
		controls(110) = builder.BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
		controls(35) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(611849), StringTable.GetString(600304), 227, 3, 0, 0, 0, "", 0, 0)
		controls(36) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(611878), StringTable.GetString(600304), 2554, 3, 0, 0, 0, "", 0, 0)
	Case 49
		version = StringTable.GetString(577829)
		' 17 is the highest slot written, the heading in slot 17. Slots 0 and 12 stay Nothing.
		lastIndex = 17

		ReDim controls(lastIndex)

		builder.Push(134, 200)
		controls(13) = builder.BuildHeadingPanel(StringTable.GetString(611917), 0, 0, 0)
		controls(1) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(611946), StringTable.GetString(579421), 1255, 3, 420, 0, 0, "", 0, 0)
		controls(14) = builder.BuildHeadingPanel(StringTable.GetString(578256), 0, 0, 0)
		controls(2) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(578309), StringTable.GetString(575152), 140, 0, 0, 0, "", 0, 0, 0)
		controls(15) = builder.BuildHeadingPanel(StringTable.GetString(46966), 0, 0, 0)
		' Slot 3 is built with exactly the arguments of layout 50's slot 6, and slot 2 matches
		' layout 50's slot 3, so these controls are kept in step across the two layouts.
		controls(3) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(419974), StringTable.GetString(587415), 140, 542, 110, 0, 0, "", 0, 0, 0)
		builder.Push(110, 110)
		controls(16) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
		controls(6) = builder.BuildCheckBox(StringTable.GetString(611977), 1, 226, 0, "", 0, 0)
		controls(7) = builder.BuildCheckBox(StringTable.GetString(612014), 1, 226, 0, "", 0, 0)
		controls(8) = builder.BuildCheckBox(StringTable.GetString(612041), 1, 226, 0, "", 0, 0)
		controls(9) = builder.BuildCheckBox(StringTable.GetString(612078), 1, 226, 0, "", 0, 0)
		controls(10) = builder.BuildCheckBox(StringTable.GetString(579079), 0, 226, 0, "", 0, 0)
		controls(11) = builder.BuildCheckBox(StringTable.GetString(612115), 0, 226, 0, "", 0, 0)
		' Like layout 47, this layout ends after the recurring pair of numbered buttons, with no
		' plot run and no final output run.
		controls(17) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
		controls(5) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
		controls(4) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
	Case 50
		version = StringTable.GetString(581048)
		' 55 is the highest slot written, the final heading. The plot-run heading sits in slot 26,
		' and slots such as 7, 20 to 23 and 30 to 41 stay Nothing.
		lastIndex = 55

		ReDim controls(lastIndex)

		builder.Push(134, 200)
		controls(42) = builder.BuildHeadingPanel(StringTable.GetString(597242), 0, 0, 0)
		controls(1) = builder.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(611946), StringTable.GetString(574589), 239, 3, 420, 0, 0, "", 0, 0)
		controls(2) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(612150), StringTable.GetString(574821), 681, 0, 0, 0, "", 0, 0, 0)
		controls(43) = builder.BuildHeadingPanel(StringTable.GetString(595118), 0, 0, 0)
		controls(3) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(578309), StringTable.GetString(575152), 140, 0, 0, 0, "", 0, 0, 0)
		controls(4) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(581831), StringTable.GetString(575152), 353, 0, 0, 0, "", 0, 0, 0)
		controls(44) = builder.BuildHeadingPanel(StringTable.GetString(46966), 0, 0, 0)
		controls(5) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(612183), StringTable.GetString(5602), 69, 683, 110, 0, 0, "", 0, 0, 0)
		controls(6) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(419974), StringTable.GetString(587415), 140, 542, 110, 0, 0, "", 0, 0, 0)
		builder.Push(110, 110)
		controls(45) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
		controls(10) = builder.BuildCheckBox(StringTable.GetString(612014), 1, 226, 0, "", 0, 0)
		controls(11) = builder.BuildCheckBox(StringTable.GetString(612041), 1, 226, 0, "", 0, 0)
		controls(12) = builder.BuildCheckBox(StringTable.GetString(612206), 1, 226, 0, "", 0, 0)
		controls(13) = builder.BuildCheckBox(StringTable.GetString(612245), 1, 226, 0, "", 0, 0)
		controls(14) = builder.BuildCheckBox(StringTable.GetString(612280), 1, 226, 0, "", 0, 0)
		controls(47) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
		controls(9) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
		controls(8) = builder.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
		builder.Push(125, 110)
		controls(26) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
		controls(15) = builder.BuildCheckBox(StringTable.GetString(612313), 1, 226, 0, "", 0, 0)
		' CumulativeFailurePlotCommand is used only here. It keeps the n and n+1 pairing, storing
		' into slot 24 and receiving 25, and takes three trailing numbers. It follows check box 15
		' with no SaveLevel around it.
		controls(24) = builder.CumulativeFailurePlotCommand(FENBEFEN.Enums._PlotSubType.ItemResponse, 25, controls, 0, 0, 0)
		controls(48) = builder.BuildHeadingPanel(StringTable.GetString(595343), 0, 0, 0)
		' Slots 28 and 29 are built before slots 16, 17 and 18 and share 686 as their fifth
		' argument.
		controls(28) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(74403), StringTable.GetString(612400), 1354, 686, 0, 0, 0, "", 0, 0, 0)
		controls(29) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(74386), StringTable.GetString(612409), 1355, 686, 0, 0, 0, "", 0, 0, 0)
		controls(16) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(612416), StringTable.GetString(101062), 178, 685, 0, 0, 0, "", 0, 0, 0)
		controls(17) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(612455), StringTable.GetString(91645), 1357, 684, 0, 0, 0, "", 0, 0, 0)
		controls(18) = builder.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(612496), StringTable.GetString(20296), 1356, 562, 0, 0, 0, "", 0, 0, 0)
		' Push(110, 200) starts the final run, whose heading uses a different table entry from the
		' final headings of layouts 41, 43, 44, 46 and 48. The run holds one single-variable
		' output box.
		builder.Push(110, 200)
		controls(55) = builder.BuildHeadingPanel(StringTable.GetString(597830), 0, 0, 0)
		controls(19) = builder.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(612525), StringTable.GetString(575152), 682, 0, 0, 0, "", 0, 0, 0)
End Select
End Sub

End Module
End Namespace
