' Builds the control list for one dialog chosen by its numeric id. The routine picks a case, sets
' the title from the string table, re-sizes the caller's items array and stores one built string
' per fixed slot number. Every control comes from a method on the passed ButtonWidthCalculator.
' Calls such as Push, SaveLevel, RestoreLevel, MarkLevel, ReturnToMark, SetYOffset, EndScan and
' BeginScan return nothing, so their effect lies in the calculator and depends on exactly where
' they sit among the builder calls. Slot numbers also serve as identifiers, both in the
' AddSequence arrays and in the extra slot numbers handed to the plot commands.
Imports FENBEFEN.Enums

Namespace Reporting
    ''' <summary>
    ''' The module holds a single routine and no fields. Nothing carries over between calls except
    ''' what sits in the caller's arguments and inside the layout object.
    ''' </summary>
    Module DialogLayouts
        ''' <summary>
        ''' All five parameters are ByRef, but only title, maxIndex, items and the state inside
        ''' layout are written; dialogId is only read by the Select. The array is replaced by ReDim
        ''' rather than filled in place, so callers must read both maxIndex and items after the
        ''' call. Slots that a case never assigns stay Nothing, so anything walking the array has to
        ''' skip empty entries.
        ''' </summary>
        Public Sub BuildDialogLayout(ByRef dialogId As Integer, ByRef title As String, ByRef maxIndex As Integer, ByRef items() As String, ByRef layout As ButtonMetrics.ButtonWidthCalculator)
            ' There is no Case Else. An id with no Case, such as 283 or 300, matches nothing and
            ' the routine returns normally. In that event title, maxIndex and items keep whatever
            ' values the caller passed in.
            Select Case dialogId
                ' Dialog 282 has three Push stages, ten heading panels and about thirty controls.
                ' Its heading panels use slots in the 50s, 60s and 90s, while the data controls
                ' mostly use numbers below 50.
                Case 282
                    title = StringTable.GetString(582109)
                    maxIndex = 100
                    ' ReDim allocates maxIndex + 1 entries, so 100 gives slots 0 to 100. The
                    ' highest slot written in this case is 99, and slot 0 is never set. Writing a
                    ' slot above 100 here would throw IndexOutOfRangeException, so raise maxIndex
                    ' before adding one.
                    ReDim items(maxIndex)
                    ' The first Push comes before any builder call, as in each filled case. The
                    ' trailing True appears on some Push calls and not on others; for example,
                    ' every Push in dialog 286 passes only two numbers.
                    layout.Push(175, 380, True)
                    items(92) = layout.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                    ' For BuildVariableTextBox and the other builders, the two strings after the
                    ' button type are both string-table lookups. Argument positions differ between
                    ' builders, so copy a neighbouring call of the same builder rather than one of
                    ' another kind.
                    items(1) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(696280), StringTable.GetString(579421), 2562, 3, 0, 0, 0, "", 0, 0)
                    items(7) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(608504), StringTable.GetString(575152), 2564, 200, 0, 0, "", 0, 0, 0)
                    items(99) = layout.BuildSubHeadingPanel(StringTable.GetString(696321), 0, 0, 0, 0)
                    ' Both lists share the number 1763 and differ only in the next number, 2549
                    ' versus 2550, plus their labels and slots. The combos below follow the same
                    ' shape, with 164 shared and 672, 673 and 674 running on.
                    items(25) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(696346), 0, 1763, 2549, 110, 0, 0, "", 0, 0, 0)
                    items(15) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(696395), 0, 1763, 2550, 110, 0, 0, "", 0, 0, 0)
                    ' This accumulator holds the option text for the first list. It must start
                    ' empty because the loop only appends to it.
                    Dim listItems As String = ""
                    items(96) = layout.BuildHeadingPanel(StringTable.GetString(696434), 0, 0, 0)
                    ' The loop appends the same string-table entry seven times, so
                    ' FormatNumberList receives seven identical pieces. The loop counter is unused
                    ' in the body, and changing the upper bound changes only the piece count.
                    For index As Integer = 1 To 7
                        listItems = listItems & StringTable.GetString(696521)
                    Next
                    ' The option-list string is the ninth argument of BuildNumberedButton;
                    ' FormatNumberList's second argument is an empty string in every call in this
                    ' file. The numbers 3, 1762, 1060 and 300 repeat exactly on the twin list in
                    ' slot 10.
                    items(30) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(696546), 3, 1762, 1060, 300, 0, 0, layout.FormatNumberList(listItems, ""), 0, 0, 0)
                    items(98) = layout.BuildSubHeadingPanel(StringTable.GetString(581571), 0, 0, 0, 0)
                    ' Slots 21 to 24 form a block that reappears with identical arguments in slots
                    ' 11 to 14 after the second list. Only the slots, the heading slots and the
                    ' list text differ, so an edit to one block usually belongs in the other too.
                    items(21) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(581628), 164, 672, 100, 0, 0, "", 0, 0, 0)
                    items(22) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(581637), StringTable.GetString(581628), 164, 673, 100, 0, 0, "", 0, 0, 0)
                    items(23) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(581648), StringTable.GetString(581661), 164, 674, 100, 0, 0, "", 0, 0, 0)
                    items(24) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(581707), 0, 11, 1061, 110, 0, 0, "", 0, 0, 0)
                    items(95) = layout.BuildHeadingPanel(StringTable.GetString(696583), 0, 0, 0)
                    ' The reset is required here. Without it, the second loop would append to the
                    ' first list's seven pieces and slot 10 would receive fourteen.
                    listItems = ""
                    For index As Integer = 1 To 7
                        ' This loop has the same seven-fold shape as the first, but with a
                        ' different string id. That id is the only thing telling the two option
                        ' lists apart.
                        listItems = listItems & StringTable.GetString(696660)
                    Next
                    items(10) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(696546), 3, 1762, 1060, 300, 0, 0, layout.FormatNumberList(listItems, ""), 0, 0, 0)
                    items(94) = layout.BuildSubHeadingPanel(StringTable.GetString(581571), 0, 0, 0, 0)
                    items(11) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(581628), 164, 672, 100, 0, 0, "", 0, 0, 0)
                    items(12) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(581637), StringTable.GetString(581628), 164, 673, 100, 0, 0, "", 0, 0, 0)
                    items(13) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(581648), StringTable.GetString(581661), 164, 674, 100, 0, 0, "", 0, 0, 0)
                    items(14) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(581707), 0, 11, 1061, 110, 0, 0, "", 0, 0, 0)
                    items(62) = layout.BuildHeadingPanel(StringTable.GetString(696685), 0, 0, 0)
                    ' DendrogramCommand receives the items array itself, plus the number 46. Slot
                    ' 46 is not assigned anywhere else in this case.
                    items(45) = layout.DendrogramCommand(_ContourSubType.Plot, 46, items, 0)
                    ' The number 238 appears with 2462 and 2463 here, and with 2461 on the last
                    ' combo of the next stage; keep the three in step if they are renumbered.
                    items(16) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(146482), StringTable.GetString(20302), 238, 2462, 110, 0, 0, "", 0, 0, 0)
                    items(26) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(146646), StringTable.GetString(20302), 238, 2463, 110, 0, 0, "", 0, 0, 0)
                    ' The second Push stage uses 200 and 110 with True. The heading, checkboxes,
                    ' lists and combos up to the next Push come after it.
                    layout.Push(200, 110, True)
                    items(57) = layout.BuildHeadingPanel(StringTable.GetString(241040), 0, 0, 0)
                    ' All four checkboxes pass 1 and 226. The first reuses text id 696685, the
                    ' same id used by the heading in slot 62.
                    items(41) = layout.BuildCheckBox(StringTable.GetString(696685), 1, 226, 0, "", 0, 0)
                    items(19) = layout.BuildCheckBox(StringTable.GetString(696722), 1, 226, 0, "", 0, 0)
                    items(20) = layout.BuildCheckBox(StringTable.GetString(696753), 1, 226, 0, "", 0, 0)
                    items(40) = layout.BuildCheckBox(StringTable.GetString(696784), 1, 226, 0, "", 0, 0)
                    ' A 577061 heading followed by a 580454 list (5, 278) and/or a 577090 list (3,
                    ' 207) recurs in every filled dialog. Keep those number pairs identical if the
                    ' lists are edited across dialogs.
                    items(58) = layout.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    items(17) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                    items(18) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                    items(43) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(581978), StringTable.GetString(5979), 829, 1900, 110, 0, 0, "", 0, 0, 0)
                    items(56) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(696817), StringTable.GetString(91645), 238, 2461, 110, 0, 0, "", 0, 0, 0)
                    ' The third and last stage of this dialog holds only a heading and one text
                    ' control, which passes 324 and 220.
                    layout.Push(180, 120, True)
                    items(63) = layout.BuildHeadingPanel(StringTable.GetString(696878), 0, 0, 0)
                    items(42) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(582050), StringTable.GetString(575152), 324, 220, 0, 0, "", 0, 0, 0)
                    Exit Sub
                ' Dialog 286 is the largest case: it has five Push stages and three AddSequence
                ' calls. Slot 349 is written near the end, so the array is exactly full at the
                ' top, and any new slot above 349 needs maxIndex raised.
                Case 286
                    title = StringTable.GetString(696991)
                    maxIndex = 349
                    ReDim items(maxIndex)
                    layout.Push(243, 200)
                    items(316) = layout.BuildHeadingPanel(StringTable.GetString(617501), 0, 0, 0)
                    ' The three multi-line boxes here each pass 330 where dialog 282's box passed
                    ' 0. Their numbers 222, 1515 and 2154 differ, as do the label-side ids.
                    items(204) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(642091), StringTable.GetString(574589), 222, 2, 330, 0, 0, "", 0, 0)
                    items(317) = layout.BuildHeadingPanel(StringTable.GetString(646035), 0, 0, 0)
                    items(205) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(646094), StringTable.GetString(646165), 1515, 3, 330, 0, 0, "", 0, 0)
                    items(318) = layout.BuildHeadingPanel(StringTable.GetString(646264), 0, 0, 0)
                    items(247) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(646331), StringTable.GetString(646410), 2154, 3, 330, 0, 0, "", 0, 0)
                    ' The second numbers 2155 and 2156 continue on from the 2154 of the text box
                    ' in slot 247, and the first numbers 1135 and 1136 are likewise consecutive.
                    items(314) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(646517), 0, 1135, 2155, 0, 0, 0, "", 0, 0, 0)
                    items(315) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(646566), 0, 1136, 2156, 0, 0, 0, "", 0, 0, 0)
                    items(319) = layout.BuildHeadingPanel(StringTable.GetString(604126), 0, 0, 0)
                    items(54) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(697066), StringTable.GetString(91645), 40, 16, 110, 0, 0, "", 0, 0, 0)
                    items(53) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(697137), StringTable.GetString(604188), 1181, 2551, 110, 0, 0, "", 0, 0, 0)
                    items(320) = layout.BuildHeadingPanel(StringTable.GetString(634024), 0, 0, 0)
                    items(207) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(642244), StringTable.GetString(578556), 9, 142, 110, 0, 0, "", 0, 0, 0)
                    items(100) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(642299), StringTable.GetString(609437), 9, 1552, 110, 0, 0, "", 0, 0, 0)
                    ' This Push carries two numbers only, 140 and 120, like every Push in this
                    ' dialog.
                    layout.Push(140, 120)
                    items(321) = layout.BuildHeadingPanel(StringTable.GetString(577604), 0, 0, 0)
                    items(243) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577643), 1, 161, 1517, 0, 0, 0, "", 0, 0, 0)
                    items(246) = layout.BuildCheckBox(StringTable.GetString(633369), 0, 267, 0, "", 0, 0)
                    items(322) = layout.BuildSubHeadingPanel(StringTable.GetString(697176), 0, 0, 0, 0)
                    items(244) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(631879), StringTable.GetString(20296), 290, 1523, 0, 0, 0, "", 0, 0, 0)
                    ' BuildSizedButton takes one more trailing argument than BuildButton; this
                    ' call passes 1498, 12 and 450 before its zeros.
                    items(245) = layout.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(577680), StringTable.GetString(646967), 1498, 12, 450, 0, 0, "", 0, 0, 0, 0)
                    layout.Push(135, 110)
                    items(323) = layout.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                    ' This is a two-column checkbox block. SaveLevel precedes the first column,
                    ' MarkLevel and RestoreLevel come between the columns, and SetYOffset(330)
                    ' comes before the second column. ReturnToMark follows the second column.
                    ' Dialog 288's checkbox block uses the same order with SetYOffset(300).
                    layout.SaveLevel()
                    ' The sub-headings inside this block pass 290 where most sub-headings in the
                    ' file pass 0.
                    items(326) = layout.BuildSubHeadingPanel(StringTable.GetString(642518), 290, 0, 0, 0)
                    items(257) = layout.BuildCheckBox(StringTable.GetString(634084), 1, 226, 0, "", 0, 0)
                    items(212) = layout.BuildCheckBox(StringTable.GetString(201097), 0, 226, 0, "", 0, 0)
                    items(213) = layout.BuildCheckBox(StringTable.GetString(625506), 0, 226, 0, "", 0, 0)
                    items(327) = layout.BuildSubHeadingPanel(StringTable.GetString(11508), 290, 0, 0, 0)
                    items(214) = layout.BuildCheckBox(StringTable.GetString(647034), 1, 226, 0, "", 0, 0)
                    ' This is the only checkbox in the first column that passes 931 instead of
                    ' 226.
                    items(242) = layout.BuildCheckBox(StringTable.GetString(601885), 1, 931, 0, "", 0, 0)
                    items(215) = layout.BuildCheckBox(StringTable.GetString(609790), 1, 226, 0, "", 0, 0)
                    items(328) = layout.BuildSubHeadingPanel(StringTable.GetString(200858), 290, 0, 0, 0)
                    items(216) = layout.BuildCheckBox(StringTable.GetString(647127), 1, 226, 0, "", 0, 0)
                    ' MarkLevel has to come after the first column's last checkbox and before
                    ' RestoreLevel. Swapping those two calls changes the state that ReturnToMark
                    ' later works from.
                    layout.MarkLevel()
                    layout.RestoreLevel()
                    layout.SetYOffset(330)
                    items(329) = layout.BuildSubHeadingPanel(StringTable.GetString(586361), 290, 0, 0, 0)
                    items(256) = layout.BuildCheckBox(StringTable.GetString(642742), 1, 226, 0, "", 0, 0)
                    items(330) = layout.BuildSubHeadingPanel(StringTable.GetString(643001), 290, 0, 0, 0)
                    items(221) = layout.BuildCheckBox(StringTable.GetString(650762), 0, 226, 0, "", 0, 0)
                    items(222) = layout.BuildCheckBox(StringTable.GetString(650815), 1, 226, 0, "", 0, 0)
                    items(223) = layout.BuildCheckBox(StringTable.GetString(13674), 0, 226, 0, "", 0, 0)
                    layout.ReturnToMark()
                    ' The sixteen slots listed are exactly the sub-headings and checkboxes built
                    ' since SaveLevel, in build order: ten from the first column and six from the
                    ' second. A control added inside the block without being listed here is left
                    ' out of this sequence.
                    layout.AddSequence(New Integer() {326, 257, 212, 213, 327, 214, 242, 215, 328, 216, 329, 256, 330, 221, 222, 223})
                    items(325) = layout.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    ' This checkbox passes 1594 rather than the 226 used by most checkboxes in
                    ' this dialog.
                    items(106) = layout.BuildCheckBox(StringTable.GetString(642491), 1, 1594, 0, "", 0, 0)
                    items(211) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                    items(210) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                    items(248) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(648075), StringTable.GetString(91640), 627, 1504, 0, 0, 0, "", 0, 0, 0)
                    items(332) = layout.BuildSubHeadingPanel(StringTable.GetString(580485), 0, 0, 0, 0)
                    ' Unlike the checkbox block above, this list block has MarkLevel and
                    ' RestoreLevel but no ReturnToMark. Its second half is preceded by
                    ' SetLevels(310, 100, 110) instead of SetYOffset.
                    layout.SaveLevel()
                    ' All seven lists share 132 and 1518. Only their labels and the third argument
                    ' differ: 5, 5, 5 and 4 in this half, then 0, 4 and 0 after SetLevels.
                    items(253) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(629119), 5, 132, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(251) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625837), 5, 132, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(250) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(645755), 5, 132, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(252) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(634156), 4, 132, 1518, 0, 0, 0, "", 0, 0, 0)
                    layout.MarkLevel()
                    layout.RestoreLevel()
                    layout.SetLevels(310, 100, 110)
                    items(249) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(36980), 0, 132, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(259) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(36975), 4, 132, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(254) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(648108), 0, 132, 1518, 0, 0, 0, "", 0, 0, 0)
                    ' Seven slots are listed, in build order across both halves of the list block.
                    layout.AddSequence(New Integer() {253, 251, 250, 252, 249, 259, 254})
                    layout.Push(110, 110)
                    items(324) = layout.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                    ' This plot block uses SaveLevel, then RestoreLevel and SetYOffset(328)
                    ' between its halves, with no MarkLevel or ReturnToMark.
                    layout.SaveLevel()
                    items(232) = layout.BuildCheckBox(StringTable.GetString(39112), 1, 226, 0, "", 0, 0)
                    ' Each plot command follows the checkbox built just before it. The command
                    ' receives the array and a second slot number: 2 here, then 42, 62, 162, 142,
                    ' 333 and 88. Those numbers are assigned nowhere else in this case.
                    items(21) = layout.HistogramCommand(_HistoPlotSubType.Regular, 2, items, 0)
                    items(231) = layout.BuildCheckBox(StringTable.GetString(366437), 1, 226, 0, "", 0, 0)
                    items(91) = layout.ProbabilityPlotCommand(_ProbPlotSubType.ManyGroups, 42, items, 0, 0)
                    items(157) = layout.BuildCheckBox(StringTable.GetString(634183), 1, 226, 0, "", 0, 0)
                    ' The scatter commands in this dialog all end with 0, 0, 1, 1; only the
                    ' subtype and the second slot number change between them.
                    items(101) = layout.ScatterPlotCommand(_PlotSubType.OneGroup, 62, items, 0, 0, 1, 1)
                    items(239) = layout.BuildCheckBox(StringTable.GetString(643664), 1, 226, 0, "", 0, 0)
                    items(81) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 162, items, 0, 0, 1, 1)
                    layout.RestoreLevel()
                    layout.SetYOffset(328)
                    items(235) = layout.BuildCheckBox(StringTable.GetString(593106), 1, 226, 0, "", 0, 0)
                    items(121) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 142, items, 0, 0, 1, 1)
                    items(233) = layout.BuildCheckBox(StringTable.GetString(593139), 1, 226, 0, "", 0, 0)
                    items(202) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 333, items, 0, 0, 1, 1)
                    items(234) = layout.BuildCheckBox(StringTable.GetString(593174), 1, 226, 0, "", 0, 0)
                    items(87) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 88, items, 0, 0, 1, 1)
                    ' The sequence is seven triples, one per plot: a checkbox slot, the command's
                    ' result slot, and the number passed to that command. For example, 232, 21, 2
                    ' comes from the checkbox in slot 232 and the histogram in slot 21 that was
                    ' given 2; 7 × 3 = 21 entries.
                    layout.AddSequence(New Integer() {232, 21, 2, 231, 91, 42, 157, 101, 62, 239, 81, 162, 235, 121, 142, 233, 202, 333, 234, 87, 88})
                    ' The last stage of dialog 286 uses Push with 125 and 200.
                    layout.Push(125, 200)
                    items(348) = layout.BuildHeadingPanel(StringTable.GetString(580780), 0, 0, 0)
                    ' This option text is a single lookup passed straight in as the ninth
                    ' argument. Unlike the looped lists in dialogs 282 and 288, it does not go
                    ' through FormatNumberList.
                    Dim listOptions As String = StringTable.GetString(697318)
                    items(260) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580860), 0, 631, 1511, 0, 0, 0, listOptions, 0, 0, 0)
                    ' The output box passes 1509, next to the 1511 of the list above and the 1510
                    ' shared by all six checkboxes below.
                    items(261) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(580891), StringTable.GetString(575152), 1509, 0, 0, 0, "", 0, 0, 0)
                    items(349) = layout.BuildSubHeadingPanel(StringTable.GetString(580932), 0, 0, 0, 0)
                    ' All six checkboxes pass 0 and 1510. Their slots skip 184 and 187, which stay
                    ' Nothing in this case.
                    items(182) = layout.BuildCheckBox(StringTable.GetString(644428), 0, 1510, 0, "", 0, 0)
                    items(183) = layout.BuildCheckBox(StringTable.GetString(13674), 0, 1510, 0, "", 0, 0)
                    items(185) = layout.BuildCheckBox(StringTable.GetString(648941), 0, 1510, 0, "", 0, 0)
                    items(186) = layout.BuildCheckBox(StringTable.GetString(648972), 0, 1510, 0, "", 0, 0)
                    items(188) = layout.BuildCheckBox(StringTable.GetString(649060), 0, 1510, 0, "", 0, 0)
                    items(189) = layout.BuildCheckBox(StringTable.GetString(649103), 0, 1510, 0, "", 0, 0)
                    Exit Sub
                ' Dialog 287 is mainly a grid of labels. Its maxIndex of 114 leaves slots 113 and
                ' 114 unused, since the highest slot written is 112. Its first Push passes -3 as
                ' the third argument, where other calls pass True.
                Case 287
                    title = StringTable.GetString(697389)
                    maxIndex = 114
                    ReDim items(maxIndex)
                    layout.Push(190, 110, -3)
                    items(103) = layout.BuildHeadingPanel(StringTable.GetString(697442), 0, 0, 0)
                    items(109) = layout.BuildLabelTitle(StringTable.GetString(697473), 0, 0, 0, 0)
                    ' The numbers 1998, 1999 and 2000 run across slots 1, 3 and 4, here and in the
                    ' two combos that follow later.
                    items(1) = layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(697556), StringTable.GetString(697651), 1998, 5, 590, 0, 2, "", 0, 0, 0, 0)
                    items(104) = layout.BuildSubHeadingPanel(StringTable.GetString(697664), 0, 0, 0, 0)
                    items(3) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(697749), StringTable.GetString(418065), 884, 1999, 0, 0, 0, "", 0, 0, 0)
                    items(80) = layout.BuildHeadingPanel(StringTable.GetString(697804), 0, 0, 0)
                    ' columnLeft = 35 and rowOffset = -7 drive the label grid below. The first
                    ' label in each column passes 0 as its fourth argument, and each later label
                    ' passes rowOffset.
                    Dim columnLeft As Integer = 35
                    Dim rowOffset As Integer = -7
                    ' The sub-heading in slot 7 passes 420, while the one in slot 16 is built
                    ' between EndScan and BeginScan with 170 and 470. The 470 matches the left
                    ' value of the third label column below.
                    items(7) = layout.BuildSubHeadingPanel(StringTable.GetString(697855), 420, 0, 0, 0)
                    layout.EndScan()
                    items(16) = layout.BuildSubHeadingPanel(StringTable.GetString(697900), 170, 470, 0, 0)
                    layout.BeginScan()
                    layout.SaveLevel()
                    ' The first column holds eleven labels (slots 6, 8, 9, 10, 70, 11, 12, 37, 77,
                    ' 79, 71), all at left 35.
                    items(6) = layout.BuildLabel(StringTable.GetString(697941), columnLeft, 0, 0, 0)
                    items(8) = layout.BuildLabel(StringTable.GetString(697982), columnLeft, 0, rowOffset, 0)
                    items(9) = layout.BuildLabel(StringTable.GetString(698035), columnLeft, 0, rowOffset, 0)
                    items(10) = layout.BuildLabel(StringTable.GetString(698078), columnLeft, 0, rowOffset, 0)
                    items(70) = layout.BuildLabel(StringTable.GetString(698113), columnLeft, 0, rowOffset, 0)
                    items(11) = layout.BuildLabel(StringTable.GetString(698160), columnLeft, 0, rowOffset, 0)
                    items(12) = layout.BuildLabel(StringTable.GetString(698199), columnLeft, 0, rowOffset, 0)
                    items(37) = layout.BuildLabel(StringTable.GetString(698234), columnLeft, 0, rowOffset, 0)
                    items(77) = layout.BuildLabel(StringTable.GetString(698281), columnLeft, 0, rowOffset, 0)
                    items(79) = layout.BuildLabel(StringTable.GetString(698318), columnLeft, 0, rowOffset, 0)
                    items(71) = layout.BuildLabel(StringTable.GetString(698367), columnLeft, 0, rowOffset, 0)
                    ' The second column starts after RestoreLevel. Like the first column, its
                    ' opening label passes 0 instead of rowOffset, and it also holds eleven
                    ' labels.
                    layout.RestoreLevel()
                    Dim secondColumnLeft As Integer = 232
                    items(38) = layout.BuildLabel(StringTable.GetString(698406), secondColumnLeft, 0, 0, 0)
                    items(74) = layout.BuildLabel(StringTable.GetString(698457), secondColumnLeft, 0, rowOffset, 0)
                    items(39) = layout.BuildLabel(StringTable.GetString(698498), secondColumnLeft, 0, rowOffset, 0)
                    items(72) = layout.BuildLabel(StringTable.GetString(698539), secondColumnLeft, 0, rowOffset, 0)
                    items(13) = layout.BuildLabel(StringTable.GetString(698582), secondColumnLeft, 0, rowOffset, 0)
                    items(69) = layout.BuildLabel(StringTable.GetString(698615), secondColumnLeft, 0, rowOffset, 0)
                    items(5) = layout.BuildLabel(StringTable.GetString(698636), secondColumnLeft, 0, rowOffset, 0)
                    items(76) = layout.BuildLabel(StringTable.GetString(698695), secondColumnLeft, 0, rowOffset, 0)
                    items(14) = layout.BuildLabel(StringTable.GetString(698730), secondColumnLeft, 0, rowOffset, 0)
                    items(75) = layout.BuildLabel(StringTable.GetString(698769), secondColumnLeft, 0, rowOffset, 0)
                    items(15) = layout.BuildLabel(StringTable.GetString(698812), secondColumnLeft, 0, rowOffset, 0)
                    ' MarkLevel comes after the second column here, not after the first as in the
                    ' two-column blocks. ReturnToMark then follows the five-label third column.
                    layout.MarkLevel()
                    layout.RestoreLevel()
                    Dim thirdColumnLeft As Integer = 470
                    items(17) = layout.BuildLabel(StringTable.GetString(698851), thirdColumnLeft, 0, 0, 0)
                    items(73) = layout.BuildLabel(StringTable.GetString(698880), thirdColumnLeft, 0, rowOffset, 0)
                    items(18) = layout.BuildLabel(StringTable.GetString(698919), thirdColumnLeft, 0, rowOffset, 0)
                    items(19) = layout.BuildLabel(StringTable.GetString(698950), thirdColumnLeft, 0, rowOffset, 0)
                    items(36) = layout.BuildLabel(StringTable.GetString(698977), thirdColumnLeft, 0, rowOffset, 0)
                    layout.ReturnToMark()
                    items(20) = layout.BuildHeadingPanel(StringTable.GetString(699034), 0, 0, 0)
                    ' The second label group repeats the pattern. The sub-heading in slot 91
                    ' passes 110, and the bracketed one in slot 78 passes 470 and 165.
                    items(91) = layout.BuildSubHeadingPanel(StringTable.GetString(699077), 110, 0, 0, 0)
                    layout.EndScan()
                    items(78) = layout.BuildSubHeadingPanel(StringTable.GetString(699110), 470, 165, 0, 0)
                    layout.BeginScan()
                    layout.SaveLevel()
                    ' columnLeft still holds 35 at this point, so this assignment changes nothing
                    ' unless the earlier value is edited.
                    columnLeft = 35
                    items(101) = layout.BuildLabel(StringTable.GetString(699201), columnLeft, 0, 0, 0)
                    items(110) = layout.BuildLabel(StringTable.GetString(699226), columnLeft, 0, rowOffset, 0)
                    items(111) = layout.BuildLabel(StringTable.GetString(699247), columnLeft, 0, rowOffset, 0)
                    items(112) = layout.BuildLabel(StringTable.GetString(699262), columnLeft, 0, rowOffset, 0)
                    layout.RestoreLevel()
                    ' The lower block's second column sits at 162 instead of the 232 used in the
                    ' upper block, and holds five labels.
                    Dim lowerSecondColumnLeft As Integer = 162
                    items(34) = layout.BuildLabel(StringTable.GetString(699287), lowerSecondColumnLeft, 0, 0, 0)
                    items(35) = layout.BuildLabel(StringTable.GetString(699352), lowerSecondColumnLeft, 0, rowOffset, 0)
                    items(33) = layout.BuildLabel(StringTable.GetString(699413), lowerSecondColumnLeft, 0, rowOffset, 0)
                    items(31) = layout.BuildLabel(StringTable.GetString(699464), lowerSecondColumnLeft, 0, rowOffset, 0)
                    items(32) = layout.BuildLabel(StringTable.GetString(699501), lowerSecondColumnLeft, 0, rowOffset, 0)
                    layout.MarkLevel()
                    layout.RestoreLevel()
                    Dim lowerThirdColumnLeft As Integer = 405
                    ' The last two labels pass rowOffset - 5 = -12. They are the only labels in
                    ' the file that pass neither 0 nor rowOffset as the fourth argument.
                    items(81) = layout.BuildLabel(StringTable.GetString(699524), lowerThirdColumnLeft, 0, 0, 0)
                    items(83) = layout.BuildLabel(StringTable.GetString(699615), lowerThirdColumnLeft, 0, rowOffset - 5, 0)
                    items(102) = layout.BuildLabel(StringTable.GetString(699698), lowerThirdColumnLeft, 0, rowOffset - 5, 0)
                    layout.ReturnToMark()
                    items(84) = layout.BuildHeadingPanel(StringTable.GetString(699787), 0, 0, 0)
                    ' This SaveLevel has no RestoreLevel before the next Push.
                    layout.SaveLevel()
                    ' columnLeft becomes 255 for three label rows paired as (85, 90), (86, 88) and
                    ' (87, 89). Each right-hand label is bracketed by EndScan and BeginScan and
                    ' uses columnLeft. The left-hand labels pass 0 as their second argument.
                    columnLeft = 255
                    items(85) = layout.BuildLabel(StringTable.GetString(699878), 0, 0, 0, 0)
                    layout.EndScan()
                    items(90) = layout.BuildLabel(StringTable.GetString(699933), columnLeft, 0, 0, 0)
                    layout.BeginScan()
                    items(86) = layout.BuildLabel(StringTable.GetString(699980), 0, 0, rowOffset, 0)
                    layout.EndScan()
                    items(88) = layout.BuildLabel(StringTable.GetString(700053), columnLeft, 0, 0, 0)
                    layout.BeginScan()
                    items(87) = layout.BuildLabel(StringTable.GetString(700108), 0, 0, rowOffset, 0)
                    layout.EndScan()
                    items(89) = layout.BuildLabel(StringTable.GetString(700135), columnLeft, 0, 0, 0)
                    layout.BeginScan()
                    ' A new Push stage with 290 and 200 follows directly after the last BeginScan.
                    layout.Push(290, 200)
                    items(105) = layout.BuildHeadingPanel(StringTable.GetString(700214), 0, 0, 0)
                    ' The output text box passes 1026; the combo after it continues the 1998–2000
                    ' run with 885 and 2000.
                    items(30) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(700303), StringTable.GetString(575152), 1026, 0, 0, 0, "", 0, 0, 0)
                    items(4) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(700350), StringTable.GetString(5586), 885, 2000, 110, 0, 0, "", 0, 0, 0)
                    layout.Push(135, 110)
                    items(92) = layout.BuildHeadingPanel(StringTable.GetString(618323), 0, 0, 0)
                    items(28) = layout.BuildCheckBox(StringTable.GetString(700437), 1, 226, 0, "", 0, 0)
                    items(94) = layout.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    items(24) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                    items(96) = layout.BuildSubHeadingPanel(StringTable.GetString(700474), 0, 0, 0, 0)
                    ' These controls pair 89 with 141, then 557 with 1371 and 558 with 1372.
                    items(21) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(598735), 0, 89, 141, 0, 0, 0, "", 0, 0, 0)
                    items(22) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(598768), StringTable.GetString(101062), 557, 1371, 0, 0, 0, "", 0, 0, 0)
                    items(23) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(598809), StringTable.GetString(598848), 558, 1372, 0, 0, 0, "", 0, 0, 0)
                    items(95) = layout.BuildSubHeadingPanel(StringTable.GetString(617379), 0, 0, 0, 0)
                    ' The three lists are identical apart from their labels and slots, all passing
                    ' 244 and 901.
                    items(25) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(700561), 0, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(26) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(700596), 0, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(27) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(700633), 0, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    layout.Push(110, 110)
                    items(93) = layout.BuildHeadingPanel(StringTable.GetString(700670), 0, 0, 0)
                    items(29) = layout.BuildCheckBox(StringTable.GetString(39112), 1, 226, 0, "", 0, 0)
                    ' The histogram command gets the array and slot 54, following the checkbox in
                    ' slot 29; this case makes no AddSequence call.
                    items(53) = layout.HistogramCommand(_HistoPlotSubType.Regular, 54, items, 0)
                    Exit Sub
                ' Dialog 288 has seven Push stages and calls SetState after a number of headings.
                ' Slot 259 is written near the end, so maxIndex 259 fits exactly, and any new slot
                ' above it needs maxIndex raised.
                Case 288
                    title = StringTable.GetString(700693)
                    maxIndex = 259
                    ReDim items(maxIndex)
                    layout.Push(215, 200)
                    items(229) = layout.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                    ' The numbers 2687 and 2688 here, and 2689 and 2690 on the variable boxes, are
                    ' consecutive. The control in slot 11 breaks the run with 1013.
                    items(1) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(598892), StringTable.GetString(574821), 2687, 0, 0, 0, "", 0, 0, 0)
                    items(11) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(632782), StringTable.GetString(574821), 1013, 0, 0, 0, "", 0, 0, 0)
                    items(20) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(700837), StringTable.GetString(575152), 2688, 0, 0, 0, "", 0, 0, 0)
                    ' Both multi-line boxes pass 335, close to the 330 used in dialog 286.
                    items(3) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(700888), StringTable.GetString(600304), 2689, 2, 335, 0, 0, "", 0, 0)
                    items(2) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(700951), StringTable.GetString(600304), 2690, 3, 335, 0, 0, "", 0, 0)
                    items(235) = layout.BuildHeadingPanel(StringTable.GetString(701018), 0, 0, 0)
                    ' Here SetState directly follows a heading panel, as does every SetState call
                    ' in this case, and it passes the same 60 and 480 as a later Push.
                    layout.SetState(60, 480)
                    ' The scroll box passes an empty second string, and the checkbox after it
                    ' passes 95 where most checkboxes pass 0.
                    items(8) = layout.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(578384), "", 2693, 2, 0, 0, 0, "", 0, 0, 0, 0)
                    items(17) = layout.BuildCheckBox(StringTable.GetString(387269), 1, 2552, 95, "", 0, 0)
                    items(131) = layout.BuildHeadingPanel(StringTable.GetString(701057), 0, 0, 0)
                    layout.SetState(60, 480)
                    items(175) = layout.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(578384), "", 2695, 2, 0, 0, 0, "", 0, 0, 0, 0)
                    ' This checkbox and the scroll box above use 2614 and 2695, which recur
                    ' unchanged on each repeated scroll row further down.
                    items(176) = layout.BuildCheckBox(StringTable.GetString(701124), 0, 2614, 95, "", 0, 0)
                    layout.EndScan()
                    ' The plain control with 2694, 135, 380 and 60 is built between EndScan and
                    ' BeginScan. It recurs ten times in this case, always with the same numbers
                    ' and text ids.
                    items(177) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701161), StringTable.GetString(629586), 2694, 135, 380, 60, "", 0, 0, 0)
                    layout.BeginScan()
                    items(146) = layout.BuildHeadingPanel(StringTable.GetString(701190), 0, 0, 0)
                    layout.SetState(60, 270)
                    ' This list passes 1 as its third argument, while the four later lists with
                    ' the same 1183 and 2594 pass 0.
                    items(207) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(224138), 1, 1183, 2594, 0, 0, 0, "", 0, 0, 0)
                    layout.EndScan()
                    items(208) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701161), StringTable.GetString(629586), 2694, 135, 380, 60, "", 0, 0, 0)
                    layout.BeginScan()
                    items(234) = layout.BuildHeadingPanel(StringTable.GetString(701259), 0, 0, 0)
                    layout.SetState(110, 200)
                    items(12) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(691196), 1, 1184, 2595, 0, 0, 0, "", 0, 0, 0)
                    ' Push with 215 and 340 starts the stage that holds six rows, each a text box
                    ' and a combo.
                    layout.Push(215, 340)
                    items(183) = layout.BuildHeadingPanel(StringTable.GetString(701290), 0, 0, 0)
                    items(239) = layout.BuildSubHeadingPanel(StringTable.GetString(701345), 0, 0, 0, 0)
                    items(224) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690723), StringTable.GetString(204463), 1220, 2704, 0, 0, 0, "", 0, 0, 0)
                    items(240) = layout.BuildSubHeadingPanel(StringTable.GetString(701398), 0, 0, 0, 0)
                    ' precisionOffset is passed as the seventh argument of each row's text box,
                    ' and comboOffset as the eighth argument of each row's combo.
                    Dim precisionOffset As Integer = 3
                    Dim comboOffset As Integer = 180
                    items(256) = layout.BuildLabelTitle(StringTable.GetString(657679), 0, 0, 0, 0)
                    layout.EndScan()
                    ' The column title is placed at layout.FirstColumn + 180 - 3 = FirstColumn +
                    ' 177, which is three less than the comboOffset passed to the combos below.
                    ' The same gap of three appears between the titles at 207 and the bar chart at
                    ' 210 in the last stage.
                    items(257) = layout.BuildLabelTitle(StringTable.GetString(690723), layout.FirstColumn + comboOffset - 3, 0, 0, 0)
                    layout.BeginScan()
                    ' There are six rows, (148, 180), (203, 204), (205, 206), (211, 212), (216,
                    ' 217) and (220, 221). Only each text box's label differs between rows, while
                    ' every combo passes the same label, ids and 1220/2703.
                    items(148) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701465), StringTable.GetString(629586), 2702, 135, 0, precisionOffset, "", 0, 0, 0)
                    layout.EndScan()
                    items(180) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690799), StringTable.GetString(204463), 1220, 2703, 0, 0, comboOffset, "", 0, 0, 0)
                    layout.BeginScan()
                    items(203) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701520), StringTable.GetString(629586), 2702, 135, 0, precisionOffset, "", 0, 0, 0)
                    layout.EndScan()
                    items(204) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690799), StringTable.GetString(204463), 1220, 2703, 0, 0, comboOffset, "", 0, 0, 0)
                    layout.BeginScan()
                    items(205) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701575), StringTable.GetString(629586), 2702, 135, 0, precisionOffset, "", 0, 0, 0)
                    layout.EndScan()
                    items(206) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690799), StringTable.GetString(204463), 1220, 2703, 0, 0, comboOffset, "", 0, 0, 0)
                    layout.BeginScan()
                    items(211) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701630), StringTable.GetString(629586), 2702, 135, 0, precisionOffset, "", 0, 0, 0)
                    layout.EndScan()
                    items(212) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690799), StringTable.GetString(204463), 1220, 2703, 0, 0, comboOffset, "", 0, 0, 0)
                    layout.BeginScan()
                    items(216) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701685), StringTable.GetString(629586), 2702, 135, 0, precisionOffset, "", 0, 0, 0)
                    layout.EndScan()
                    items(217) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690799), StringTable.GetString(204463), 1220, 2703, 0, 0, comboOffset, "", 0, 0, 0)
                    layout.BeginScan()
                    items(220) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701740), StringTable.GetString(629586), 2702, 135, 0, precisionOffset, "", 0, 0, 0)
                    layout.EndScan()
                    items(221) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690799), StringTable.GetString(204463), 1220, 2703, 0, 0, comboOffset, "", 0, 0, 0)
                    layout.BeginScan()
                    ' This stage opens with Push using 60 and 480, the same pair given to SetState
                    ' earlier. Its first row has a scroll box, a checkbox and the bracketed plain
                    ' control.
                    layout.Push(60, 480)
                    items(153) = layout.BuildHeadingPanel(StringTable.GetString(701795), 0, 0, 0)
                    items(178) = layout.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(578384), "", 2695, 2, 0, 0, 0, "", 0, 0, 0, 0)
                    items(179) = layout.BuildCheckBox(StringTable.GetString(701124), 0, 2614, 95, "", 0, 0)
                    layout.EndScan()
                    items(190) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701161), StringTable.GetString(629586), 2694, 135, 380, 60, "", 0, 0, 0)
                    layout.BeginScan()
                    ' A spacer of 15 comes before each of the three later scroll rows. Their slots
                    ' are (181, 182, 191), (184, 185, 189) and (187, 188, 192), so the
                    ' plain-control slots do not follow row order.
                    items(110) = layout.BuildSpacer(15)
                    items(181) = layout.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(578384), "", 2695, 2, 0, 0, 0, "", 0, 0, 0, 0)
                    items(182) = layout.BuildCheckBox(StringTable.GetString(701124), 0, 2614, 95, "", 0, 0)
                    layout.EndScan()
                    items(191) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701161), StringTable.GetString(629586), 2694, 135, 380, 60, "", 0, 0, 0)
                    layout.BeginScan()
                    items(111) = layout.BuildSpacer(15)
                    items(184) = layout.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(578384), "", 2695, 2, 0, 0, 0, "", 0, 0, 0, 0)
                    items(185) = layout.BuildCheckBox(StringTable.GetString(701124), 0, 2614, 95, "", 0, 0)
                    layout.EndScan()
                    items(189) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701161), StringTable.GetString(629586), 2694, 135, 380, 60, "", 0, 0, 0)
                    layout.BeginScan()
                    items(112) = layout.BuildSpacer(15)
                    items(187) = layout.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(578384), "", 2695, 2, 0, 0, 0, "", 0, 0, 0, 0)
                    items(188) = layout.BuildCheckBox(StringTable.GetString(701124), 0, 2614, 95, "", 0, 0)
                    layout.EndScan()
                    items(192) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701161), StringTable.GetString(629586), 2694, 135, 380, 60, "", 0, 0, 0)
                    layout.BeginScan()
                    items(226) = layout.BuildHeadingPanel(StringTable.GetString(701862), 0, 0, 0)
                    ' Four rows follow, each a 1183/2594 list plus the bracketed plain control:
                    ' (209, 210), (214, 215), (218, 219) and (222, 223).
                    layout.SetState(60, 270)
                    items(209) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(224138), 0, 1183, 2594, 0, 0, 0, "", 0, 0, 0)
                    layout.EndScan()
                    items(210) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701161), StringTable.GetString(629586), 2694, 135, 380, 60, "", 0, 0, 0)
                    layout.BeginScan()
                    items(214) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(224138), 0, 1183, 2594, 0, 0, 0, "", 0, 0, 0)
                    layout.EndScan()
                    items(215) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701161), StringTable.GetString(629586), 2694, 135, 380, 60, "", 0, 0, 0)
                    layout.BeginScan()
                    items(218) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(224138), 0, 1183, 2594, 0, 0, 0, "", 0, 0, 0)
                    layout.EndScan()
                    items(219) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701161), StringTable.GetString(629586), 2694, 135, 380, 60, "", 0, 0, 0)
                    layout.BeginScan()
                    items(222) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(224138), 0, 1183, 2594, 0, 0, 0, "", 0, 0, 0)
                    layout.EndScan()
                    items(223) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(701161), StringTable.GetString(629586), 2694, 135, 380, 60, "", 0, 0, 0)
                    layout.BeginScan()
                    ' This Push carries True, like the next Push and the first and second Push
                    ' calls of dialog 282.
                    layout.Push(130, 200, True)
                    items(258) = layout.BuildHeadingPanel(StringTable.GetString(46966), 0, 0, 0)
                    Dim optionList As String = ""
                    Dim firstPrefix As String = StringTable.GetString(691113)
                    Dim secondPrefix As String = StringTable.GetString(691152)
                    Dim suffix As String = StringTable.GetString(691191)
                    ' The text is built from five groups with the 37148 lookup between each
                    ' neighbouring pair: three of secondPrefix & suffix, one of firstPrefix &
                    ' suffix, and a final firstPrefix & secondPrefix. That gives five groups and
                    ' four separators.
                    optionList = secondPrefix & suffix & StringTable.GetString(37148) & secondPrefix & suffix & StringTable.GetString(37148) & secondPrefix & suffix & StringTable.GetString(37148) & firstPrefix & suffix & StringTable.GetString(37148) & firstPrefix & secondPrefix
                    items(13) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(691229), 0, 1217, 2685, 0, 0, 0, layout.FormatNumberList(optionList, ""), 0, 0, 0)
                    items(6) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(691262), StringTable.GetString(574821), 2692, 0, 0, 0, "", 0, 0, 0)
                    items(5) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(691301), StringTable.GetString(575152), 2691, 0, 0, 0, "", 0, 0, 0)
                    items(225) = layout.BuildCheckBox(StringTable.GetString(701929), 0, 2682, 0, "", 0, 0)
                    items(132) = layout.BuildSubHeadingPanel(StringTable.GetString(691338), 0, 0, 0, 0)
                    ' SetState(215, 110) is called after this sub-heading and again after the next
                    ' sub-heading and the following heading, three times in this group.
                    layout.SetState(215, 110)
                    items(49) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(691417), StringTable.GetString(20305), 69, 2722, 0, 0, 0, "", 0, 0, 0)
                    items(200) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(691478), StringTable.GetString(91650), 69, 2723, 0, 0, 0, "", 0, 0, 0)
                    items(198) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587318), StringTable.GetString(28070), 1218, 2684, 0, 0, 0, "", 0, 0, 0)
                    items(228) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(691539), StringTable.GetString(653849), 1182, 2681, 0, 0, 0, "", 0, 0, 0)
                    items(133) = layout.BuildSubHeadingPanel(StringTable.GetString(675459), 0, 0, 0, 0)
                    layout.SetState(215, 110)
                    items(47) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(691584), StringTable.GetString(607268), 266, 2724, 0, 0, 0, "", 0, 0, 0)
                    items(48) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(628056), StringTable.GetString(607268), 267, 2679, 0, 0, 0, "", 0, 0, 0)
                    items(53) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(626851), StringTable.GetString(691615), 1182, 2593, 0, 0, 0, "", 0, 0, 0)
                    items(46) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(691624), StringTable.GetString(91645), 69, 2680, 0, 0, 0, "", 0, 0, 0)
                    items(45) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(578620), StringTable.GetString(5839), 69, 950, 0, 0, 0, "", 0, 0, 0)
                    items(242) = layout.BuildHeadingPanel(StringTable.GetString(582748), 0, 0, 0)
                    layout.SetState(215, 110)
                    ' The three combos share 140 and 542, and differ only in their text ids and
                    ' slots.
                    items(201) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(691665), StringTable.GetString(691718), 140, 542, 0, 0, 0, "", 0, 0, 0)
                    items(253) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(691729), StringTable.GetString(621477), 140, 542, 0, 0, 0, "", 0, 0, 0)
                    items(254) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(691758), StringTable.GetString(621477), 140, 542, 0, 0, 0, "", 0, 0, 0)
                    items(199) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(691793), StringTable.GetString(20311), 69, 2721, 0, 0, 0, "", 0, 0, 0)
                    ' Push with 100, 110 and True begins the stage that holds the six-row list
                    ' grid.
                    layout.Push(100, 110, True)
                    items(147) = layout.BuildHeadingPanel(StringTable.GetString(656841), 0, 0, 0)
                    items(236) = layout.BuildSubHeadingPanel(StringTable.GetString(701994), 0, 0, 0, 0)
                    optionList = ""
                    ' The loop builds seven pieces. Pieces 1 to 4 and 6 use 702052, piece 5 uses
                    ' 702047, and piece 7 uses 94145, so the output depends on the two special
                    ' indexes staying within 1 To 7.
                    For index As Integer = 1 To 7
                        If index = 5 Then
                            optionList = optionList & StringTable.GetString(702047)
                        ElseIf index = 7 Then
                            optionList = optionList & StringTable.GetString(94145)
                        Else
                            optionList = optionList & StringTable.GetString(702052)
                        End If
                    Next
                    ' The list passes 1221 and 2700 with 150, and its option text comes from the
                    ' loop above.
                    items(145) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(702059), 0, 1221, 2700, 150, 0, 0, layout.FormatNumberList(optionList, ""), 0, 0, 0)
                    items(14) = layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(632619), "", 2701, 0, 0, 0, 0, "", 0, 0, 0, 0)
                    items(237) = layout.BuildSubHeadingPanel(StringTable.GetString(702082), 0, 0, 0, 0)
                    ' These values place the six rows below. textWidth and listWidth are both 135
                    ' but kept separate, and firstRowTop (370) and secondRowTop (505) go to the
                    ' two combos of each row. listLeft (223) is shared by the column title and
                    ' every list.
                    Dim textLeftOffset As Integer = 45
                    Dim listLeft As Integer = 223
                    Dim firstRowTop As Integer = 370
                    Dim secondRowTop As Integer = 505
                    Dim textWidth As Integer = 135
                    Dim listWidth As Integer = 135
                    Dim sizedLeft As Integer = 105
                    Dim comboLeft As Integer = 105
                    ' SetPosition(13) runs once before the title row and is not repeated per row.
                    layout.SetPosition(13)
                    items(230) = layout.BuildLabelTitle(StringTable.GetString(574693), 0, 0, 0, 0)
                    layout.EndScan()
                    ' The title is placed at listLeft, so it shares its left value (223) with all
                    ' six lists.
                    items(231) = layout.BuildLabelTitle(StringTable.GetString(702059), listLeft, 0, 0, 0)
                    layout.BeginScan()
                    optionList = ""
                    ' Each row builds an eight-piece list. Pieces 1 to 4, 6 and 7 share one id,
                    ' while pieces 5 and 8 each use their own; for example, row 1 yields six
                    ' copies of 702162 with 702149 at position 5 and 690185 at position 8.
                    For index As Integer = 1 To 8
                        If index = 5 Then
                            optionList = optionList & StringTable.GetString(702149)
                        ElseIf index = 8 Then
                            optionList = optionList & StringTable.GetString(690185)
                        Else
                            optionList = optionList & StringTable.GetString(702162)
                        End If
                    Next
                    ' The text box comes before EndScan. The list, sized box and two combos all
                    ' sit inside the bracket and pass their explicit positions.
                    items(130) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(702183), StringTable.GetString(629586), 2696, textWidth, textLeftOffset, 0, "", 0, 0, 0)
                    layout.EndScan()
                    items(4) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(690267), 0, 1219, 2697, listWidth, listLeft, 0, layout.FormatNumberList(optionList, ""), 0, 0, 0)
                    ' The sized box passes 105, 370 and 65, and the two combos pass 105 with 370
                    ' and 505 respectively plus 20.
                    items(144) = layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(690304), "", 2698, 0, sizedLeft, firstRowTop, 65, "", 0, 0, 0, 0)
                    items(34) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690339), StringTable.GetString(690360), 1222, 2699, comboLeft, firstRowTop, 20, "", 0, 0, 0)
                    items(35) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690369), "", 1222, 2699, comboLeft, secondRowTop, 20, "", 0, 0, 0)
                    layout.BeginScan()
                    ' Row 2 repeats row 1 with slots 60, 7, 36, 38 and 39. Only the three ids in
                    ' the loop and the text box label differ.
                    optionList = ""
                    For index As Integer = 1 To 8
                        If index = 5 Then
                            optionList = optionList & StringTable.GetString(702232)
                        ElseIf index = 8 Then
                            optionList = optionList & StringTable.GetString(92751)
                        Else
                            optionList = optionList & StringTable.GetString(702245)
                        End If
                    Next
                    items(60) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(702264), StringTable.GetString(629586), 2696, textWidth, textLeftOffset, 0, "", 0, 0, 0)
                    layout.EndScan()
                    items(7) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(690267), 0, 1219, 2697, listWidth, listLeft, 0, layout.FormatNumberList(optionList, ""), 0, 0, 0)
                    items(36) = layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(690304), "", 2698, 0, sizedLeft, firstRowTop, 65, "", 0, 0, 0, 0)
                    items(38) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690339), StringTable.GetString(690360), 1222, 2699, comboLeft, firstRowTop, 20, "", 0, 0, 0)
                    items(39) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690369), "", 1222, 2699, comboLeft, secondRowTop, 20, "", 0, 0, 0)
                    layout.BeginScan()
                    ' Row 3 repeats the pattern with slots 149, 10, 40, 42 and 43.
                    optionList = ""
                    For index As Integer = 1 To 8
                        If index = 5 Then
                            optionList = optionList & StringTable.GetString(702313)
                        ElseIf index = 8 Then
                            optionList = optionList & StringTable.GetString(91650)
                        Else
                            optionList = optionList & StringTable.GetString(702326)
                        End If
                    Next
                    items(149) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(702345), StringTable.GetString(629586), 2696, textWidth, textLeftOffset, 0, "", 0, 0, 0)
                    layout.EndScan()
                    items(10) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(690267), 0, 1219, 2697, listWidth, listLeft, 0, layout.FormatNumberList(optionList, ""), 0, 0, 0)
                    items(40) = layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(690304), "", 2698, 0, sizedLeft, firstRowTop, 65, "", 0, 0, 0, 0)
                    items(42) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690339), StringTable.GetString(690360), 1222, 2699, comboLeft, firstRowTop, 20, "", 0, 0, 0)
                    items(43) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690369), "", 1222, 2699, comboLeft, secondRowTop, 20, "", 0, 0, 0)
                    layout.BeginScan()
                    ' Row 4 repeats the pattern with slots 150, 16, 44, 50 and 51.
                    optionList = ""
                    For index As Integer = 1 To 8
                        If index = 5 Then
                            optionList = optionList & StringTable.GetString(702394)
                        ElseIf index = 8 Then
                            optionList = optionList & StringTable.GetString(93734)
                        Else
                            optionList = optionList & StringTable.GetString(702407)
                        End If
                    Next
                    items(150) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(702426), StringTable.GetString(629586), 2696, textWidth, textLeftOffset, 0, "", 0, 0, 0)
                    layout.EndScan()
                    items(16) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(690267), 0, 1219, 2697, listWidth, listLeft, 0, layout.FormatNumberList(optionList, ""), 0, 0, 0)
                    items(44) = layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(690304), "", 2698, 0, sizedLeft, firstRowTop, 65, "", 0, 0, 0, 0)
                    items(50) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690339), StringTable.GetString(690360), 1222, 2699, comboLeft, firstRowTop, 20, "", 0, 0, 0)
                    items(51) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690369), "", 1222, 2699, comboLeft, secondRowTop, 20, "", 0, 0, 0)
                    layout.BeginScan()
                    ' Row 5 repeats the pattern with slots 151, 19, 52, 54 and 55.
                    optionList = ""
                    For index As Integer = 1 To 8
                        If index = 5 Then
                            optionList = optionList & StringTable.GetString(702475)
                        ElseIf index = 8 Then
                            optionList = optionList & StringTable.GetString(98078)
                        Else
                            optionList = optionList & StringTable.GetString(702488)
                        End If
                    Next
                    items(151) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(702507), StringTable.GetString(629586), 2696, textWidth, textLeftOffset, 0, "", 0, 0, 0)
                    layout.EndScan()
                    items(19) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(690267), 0, 1219, 2697, listWidth, listLeft, 0, layout.FormatNumberList(optionList, ""), 0, 0, 0)
                    items(52) = layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(690304), "", 2698, 0, sizedLeft, firstRowTop, 65, "", 0, 0, 0, 0)
                    items(54) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690339), StringTable.GetString(690360), 1222, 2699, comboLeft, firstRowTop, 20, "", 0, 0, 0)
                    items(55) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690369), "", 1222, 2699, comboLeft, secondRowTop, 20, "", 0, 0, 0)
                    layout.BeginScan()
                    ' Row 6 repeats the pattern with slots 152, 22, 56, 58 and 59, and the
                    ' BeginScan after it closes the grid.
                    optionList = ""
                    For index As Integer = 1 To 8
                        If index = 5 Then
                            optionList = optionList & StringTable.GetString(702556)
                        ElseIf index = 8 Then
                            optionList = optionList & StringTable.GetString(106612)
                        Else
                            optionList = optionList & StringTable.GetString(702569)
                        End If
                    Next
                    items(152) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(702588), StringTable.GetString(629586), 2696, textWidth, textLeftOffset, 0, "", 0, 0, 0)
                    layout.EndScan()
                    items(22) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(690267), 0, 1219, 2697, listWidth, listLeft, 0, layout.FormatNumberList(optionList, ""), 0, 0, 0)
                    items(56) = layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(690304), "", 2698, 0, sizedLeft, firstRowTop, 65, "", 0, 0, 0, 0)
                    items(58) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690339), StringTable.GetString(690360), 1222, 2699, comboLeft, firstRowTop, 20, "", 0, 0, 0)
                    items(59) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(690369), "", 1222, 2699, comboLeft, secondRowTop, 20, "", 0, 0, 0)
                    layout.BeginScan()
                    items(238) = layout.BuildHeadingPanel(StringTable.GetString(702637), 0, 0, 0)
                    ' SetState(127, 420) follows the heading, and the box below passes 2740.
                    layout.SetState(127, 420)
                    items(9) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(702746), StringTable.GetString(600304), 2740, 2, 0, 0, 0, "", 0, 0)
                    layout.Push(110, 110)
                    items(155) = layout.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                    ' Checkbox block: the first column runs from 2705 to 2716 and the second from
                    ' 2710 to 2741, out of numeric order. Boxes 25, 135 and 136 pass 0 and
                    ' layout.FirstColumn + 22, while the rest pass 0 there.
                    layout.SaveLevel()
                    items(77) = layout.BuildCheckBox(StringTable.GetString(634084), 1, 2705, 0, "", 0, 0)
                    items(78) = layout.BuildCheckBox(StringTable.GetString(691818), 1, 2706, 0, "", 0, 0)
                    items(23) = layout.BuildCheckBox(StringTable.GetString(638479), 1, 2707, 0, "", 0, 0)
                    items(25) = layout.BuildCheckBox(StringTable.GetString(691855), 0, 2715, layout.FirstColumn + 22, "", 0, 0)
                    items(57) = layout.BuildCheckBox(StringTable.GetString(693031), 1, 2708, 0, "", 0, 0)
                    items(86) = layout.BuildCheckBox(StringTable.GetString(693088), 1, 2709, 0, "", 0, 0)
                    items(135) = layout.BuildCheckBox(StringTable.GetString(692050), 0, 2716, layout.FirstColumn + 22, "", 0, 0)
                    layout.MarkLevel()
                    layout.RestoreLevel()
                    ' This is the same two-column order as dialog 286's checkbox block, with 300
                    ' in place of 330.
                    layout.SetYOffset(300)
                    items(88) = layout.BuildCheckBox(StringTable.GetString(693151), 1, 2711, 0, "", 0, 0)
                    items(26) = layout.BuildCheckBox(StringTable.GetString(693196), 1, 2712, 0, "", 0, 0)
                    items(136) = layout.BuildCheckBox(StringTable.GetString(692280), 0, 2717, layout.FirstColumn + 22, "", 0, 0)
                    items(24) = layout.BuildCheckBox(StringTable.GetString(692337), 0, 2710, 0, "", 0, 0)
                    items(18) = layout.BuildCheckBox(StringTable.GetString(692382), 0, 2713, 0, "", 0, 0)
                    items(251) = layout.BuildCheckBox(StringTable.GetString(693247), 0, 2741, 0, "", 0, 0)
                    items(21) = layout.BuildCheckBox(StringTable.GetString(692423), 0, 2714, 0, "", 0, 0)
                    layout.ReturnToMark()
                    ' The fourteen slots are listed in build order, seven from each column.
                    layout.AddSequence(New Integer() {77, 78, 23, 25, 57, 86, 135, 88, 26, 136, 24, 18, 251, 21})
                    items(156) = layout.BuildSubHeadingPanel(StringTable.GetString(576102), 0, 0, 0, 0)
                    ' This combo passes 58 as its eighth argument, the position where most combos
                    ' in this case pass 0.
                    items(73) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(576136), 9, 2720, 0, 0, 58, "", 0, 0, 0)
                    items(157) = layout.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    items(74) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 75, "", 0, 0, 0)
                    ' This combo passes 50 and 260 where most pass 0, and the checkbox after it
                    ' passes 1553.
                    items(259) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(651000), StringTable.GetString(91640), 627, 413, 50, 0, 260, "", 0, 0, 0)
                    items(252) = layout.BuildCheckBox(StringTable.GetString(642470), 1, 1553, 0, "", 0, 0)
                    items(241) = layout.BuildSubHeadingPanel(StringTable.GetString(580485), 0, 0, 0, 0)
                    layout.SaveLevel()
                    ' SetXOffset(70) follows SaveLevel directly. The second half uses
                    ' SetLevels(250, 90, 70), whose last value is also 70.
                    layout.SetXOffset(70)
                    items(80) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(692452), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    ' Of the eight lists sharing 244 and 901, this is the only one that passes 7;
                    ' the rest pass 5.
                    items(81) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(598706), 7, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(82) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(598693), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(83) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(692481), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    layout.RestoreLevel()
                    layout.SetLevels(250, 90, 70)
                    items(84) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(622416), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(85) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(692512), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(87) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(692537), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(72) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(692562), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    ' Eight list slots are listed in build order across both halves.
                    layout.AddSequence(New Integer() {80, 81, 82, 83, 84, 85, 87, 72})
                    ' The last stage of dialog 288 uses Push with 100 and 120.
                    layout.Push(100, 120)
                    items(96) = layout.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                    items(75) = layout.BuildCheckBox(StringTable.GetString(577190), 1, 226, 0, "", 0, 0)
                    items(102) = layout.BuildLabelTitle(StringTable.GetString(577217), 0, 0, 0, 0)
                    layout.EndScan()
                    ' The second column title is placed at 207, three less than the 210 passed to
                    ' the second bar chart command.
                    items(103) = layout.BuildLabelTitle(StringTable.GetString(577258), 207, 0, 0, 0)
                    layout.BeginScan()
                    ' Each bar chart command gets the array and a second slot number: 32 here and
                    ' 65 for the bracketed one. Neither slot is assigned anywhere else in this
                    ' case.
                    items(31) = layout.BuildButtonCommand(_ButtonType.ButtonBarChart1_71, 32, items, 2, 0, 0, 1, 1, 0, 0, 0)
                    layout.EndScan()
                    items(64) = layout.BuildButtonCommand(_ButtonType.ButtonBarChart2_72, 65, items, 2, 210, 0, 1, 1, 0, 0, 0)
                    layout.BeginScan()
                    items(128) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(693321), 1, 141, 259, 0, 0, 0, "", 0, 0, 0)
                    items(113) = layout.BuildSpacer(15)
                    items(76) = layout.BuildCheckBox(StringTable.GetString(693366), 1, 226, 0, "", 0, 0)
                    ' The final scatter command passes slot 95, which is assigned nowhere else in
                    ' this case.
                    items(94) = layout.ScatterPlotCommand(_PlotSubType.ManyGroupsConnected, 95, items, 0, 0, 1, 1)
                    Exit Sub
                ' Ids 289 to 296 are listed but return at once, leaving title, maxIndex and items
                ' as the caller passed them. From the outputs alone, a caller cannot tell these
                ' ids apart from ids with no Case.
                Case 289
                    Exit Sub
                Case 290
                    Exit Sub
                Case 291
                    Exit Sub
                Case 292
                    Exit Sub
                Case 293
                    Exit Sub
                Case 294
                    Exit Sub
                Case 295
                    Exit Sub
                Case 296
                    Exit Sub
                Case 297
                    ' Dialogs 297, 298 and 299 share title id 577829, and 297 and 299 are close
                    ' copies of each other.
                    title = StringTable.GetString(577829)
                    maxIndex = 40
                    ' Slots run from 0 to 40; the highest written below is 34.
                    ReDim items(maxIndex)
                    ' Push with 170 and 200 is shared with dialog 299.
                    layout.Push(170, 200)
                    items(25) = layout.BuildHeadingPanel(StringTable.GetString(597242), 0, 0, 0)
                    items(2) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(618824), StringTable.GetString(574821), 2725, 0, 0, 0, "", 0, 0, 0)
                    items(8) = layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(702785), StringTable.GetString(702818), 2726, 0, 120, 0, 0, "", 0, 0, 0, 0)
                    items(1) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(702833), StringTable.GetString(575152), 2727, 0, 0, 0, "", 0, 0, 0)
                    ' This spacer passes -8 and sits in slot 34; in dialog 299 the same spacer
                    ' sits in slot 33.
                    items(34) = layout.BuildSpacer(-8)
                    items(10) = layout.BuildCheckBox(StringTable.GetString(702886), 1, 2728, 205, "", 0, 0)
                    items(3) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(702919), StringTable.GetString(600304), 2729, 3, 410, 0, 0, "", 0, 0)
                    items(4) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(577377), StringTable.GetString(600304), 2730, 3, 410, 0, 0, "", 0, 0)
                    items(5) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(595204), StringTable.GetString(575152), 2731, 0, 0, 0, "", 0, 0, 0)
                    items(27) = layout.BuildHeadingPanel(StringTable.GetString(582017), 0, 0, 0)
                    items(6) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(702970), StringTable.GetString(575152), 2732, 0, 0, 0, "", 0, 0, 0)
                    ' This heading and the combo in slot 33 (1284, 2733) exist only in dialog 297.
                    ' Because of them, the later heading slots here run 29 to 32, while dialog 299
                    ' uses 28 to 31.
                    items(28) = layout.BuildHeadingPanel(StringTable.GetString(703017), 0, 0, 0)
                    items(33) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(703078), 1284, 2733, 120, 0, 0, "", 0, 0, 0)
                    items(29) = layout.BuildHeadingPanel(StringTable.GetString(703099), 0, 0, 0)
                    items(26) = layout.BuildLabelTitle(StringTable.GetString(703132), 0, 0, 0, 0)
                    ' The list passes 570 and then 2 in the eighth position. Dialog 299 passes the
                    ' same values but uses 1214 where this call uses 1282.
                    items(9) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703189), 0, 1282, 2734, 570, 0, 2, "", 0, 0, 0)
                    items(22) = layout.BuildSpacer(10)
                    ' These three controls use 1279/2735, 1283/2736 and 1281/2737. Dialog 299
                    ' swaps the first two for 1285/2739 and 1280/2738 and makes its list pass 1.
                    items(20) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(703258), StringTable.GetString(28070), 1279, 2735, 120, 0, 0, "", 0, 0, 0)
                    items(24) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703303), 0, 1283, 2736, 180, 0, 0, "", 0, 0, 0)
                    items(19) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(703342), StringTable.GetString(703373), 1281, 2737, 120, 0, 0, "", 0, 0, 0)
                    ' Push with 200 and 110 begins the checkbox and list stage, again shared with
                    ' dialog 299.
                    layout.Push(200, 110)
                    items(30) = layout.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                    items(12) = layout.BuildCheckBox(StringTable.GetString(626900), 1, 226, 0, "", 0, 0)
                    items(14) = layout.BuildCheckBox(StringTable.GetString(703392), 1, 226, 0, "", 0, 0)
                    items(13) = layout.BuildCheckBox(StringTable.GetString(703439), 1, 226, 0, "", 0, 0)
                    ' Of the four checkboxes, this is the only one passing 0. Dialog 299 adds a
                    ' fifth checkbox in slot 18.
                    items(15) = layout.BuildCheckBox(StringTable.GetString(703605), 0, 226, 0, "", 0, 0)
                    items(31) = layout.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    items(11) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                    items(32) = layout.BuildSubHeadingPanel(StringTable.GetString(182854), 0, 0, 0, 0)
                    ' The four lists share 234 and 1518 and pass 5, 5, 2 and 2.
                    items(16) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703650), 5, 234, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(23) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703709), 5, 234, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(17) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703754), 2, 234, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(21) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703795), 2, 234, 1518, 0, 0, 0, "", 0, 0, 0)
                    Exit Sub
                ' Dialog 298 has maxIndex 27, but its highest slot written is 25, so slots 0, 7,
                ' 9, 10, 26 and 27 stay Nothing.
                Case 298
                    title = StringTable.GetString(577829)
                    maxIndex = 27
                    ReDim items(maxIndex)
                    layout.Push(180, 200)
                    items(19) = layout.BuildHeadingPanel(StringTable.GetString(597242), 0, 0, 0)
                    items(1) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(703846), StringTable.GetString(574821), 2670, 0, 0, 0, "", 0, 0, 0)
                    items(8) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(595204), StringTable.GetString(575152), 2673, 0, 0, 0, "", 0, 0, 0)
                    items(20) = layout.BuildHeadingPanel(StringTable.GetString(582017), 0, 0, 0)
                    items(6) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(703905), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
                    items(21) = layout.BuildHeadingPanel(StringTable.GetString(703956), 0, 0, 0)
                    items(5) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(704001), StringTable.GetString(20305), 286, 2674, 110, 0, 0, "", 0, 0, 0)
                    ' The option text is a single lookup passed straight in, without
                    ' FormatNumberList.
                    items(3) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(704036), 0, 1209, 2675, 250, 0, 0, StringTable.GetString(704089), 0, 0, 0)
                    items(22) = layout.BuildSubHeadingPanel(StringTable.GetString(704112), 0, 0, 0, 0)
                    items(2) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(618824), StringTable.GetString(574821), 2671, 0, 0, 0, "", 0, 0, 0)
                    ' The sized box passes 150, while the matching box in dialogs 297 and 299
                    ' passes 120.
                    items(4) = layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(704139), "", 2672, 0, 150, 0, 0, "", 0, 0, 0, 0)
                    ' Push with 110 and 110 begins the checkbox and list stage.
                    layout.Push(110, 110)
                    items(23) = layout.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                    items(12) = layout.BuildCheckBox(StringTable.GetString(676010), 1, 226, 0, "", 0, 0)
                    items(13) = layout.BuildCheckBox(StringTable.GetString(704194), 1, 226, 0, "", 0, 0)
                    items(14) = layout.BuildCheckBox(StringTable.GetString(704225), 1, 226, 0, "", 0, 0)
                    items(15) = layout.BuildCheckBox(StringTable.GetString(704268), 0, 226, 0, "", 0, 0)
                    items(18) = layout.BuildCheckBox(StringTable.GetString(704341), 0, 226, 0, "", 0, 0)
                    items(24) = layout.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    items(11) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                    items(25) = layout.BuildSubHeadingPanel(StringTable.GetString(182854), 0, 0, 0, 0)
                    ' The two lists pass 2 and then 5, the reverse of the 5-then-2 order in
                    ' dialogs 297 and 299.
                    items(16) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(704422), 2, 234, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(17) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(704443), 5, 234, 1518, 0, 0, 0, "", 0, 0, 0)
                    Exit Sub
                ' Dialog 299 has maxIndex 40, and its highest slot written is 33, so slots 34 to
                ' 40 and several lower slots stay Nothing.
                Case 299
                    title = StringTable.GetString(577829)
                    maxIndex = 40
                    ReDim items(maxIndex)
                    layout.Push(170, 200)
                    items(25) = layout.BuildHeadingPanel(StringTable.GetString(597242), 0, 0, 0)
                    items(2) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(618824), StringTable.GetString(574821), 2725, 0, 0, 0, "", 0, 0, 0)
                    items(8) = layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(702785), StringTable.GetString(702818), 2726, 0, 120, 0, 0, "", 0, 0, 0, 0)
                    items(1) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(702833), StringTable.GetString(575152), 2727, 0, 0, 0, "", 0, 0, 0)
                    items(33) = layout.BuildSpacer(-8)
                    items(10) = layout.BuildCheckBox(StringTable.GetString(702886), 1, 2728, 205, "", 0, 0)
                    items(3) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(702919), StringTable.GetString(600304), 2729, 3, 410, 0, 0, "", 0, 0)
                    items(4) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(577377), StringTable.GetString(600304), 2730, 3, 410, 0, 0, "", 0, 0)
                    items(5) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(595204), StringTable.GetString(575152), 2731, 0, 0, 0, "", 0, 0, 0)
                    items(27) = layout.BuildHeadingPanel(StringTable.GetString(582017), 0, 0, 0)
                    items(6) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(702970), StringTable.GetString(575152), 2732, 0, 0, 0, "", 0, 0, 0)
                    items(28) = layout.BuildHeadingPanel(StringTable.GetString(703099), 0, 0, 0)
                    items(26) = layout.BuildLabelTitle(StringTable.GetString(703132), 0, 0, 0, 0)
                    ' This list differs from dialog 297 only in its first number, 1214 instead of
                    ' 1282.
                    items(9) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703189), 0, 1214, 2734, 570, 0, 2, "", 0, 0, 0)
                    items(22) = layout.BuildSpacer(10)
                    items(20) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(703258), StringTable.GetString(28070), 1285, 2739, 120, 0, 0, "", 0, 0, 0)
                    ' The list passes 1 as its third argument, while its counterpart in dialog 297
                    ' passes 0.
                    items(24) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703303), 1, 1280, 2738, 180, 0, 0, "", 0, 0, 0)
                    items(19) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(703342), StringTable.GetString(703373), 1281, 2737, 120, 0, 0, "", 0, 0, 0)
                    layout.Push(200, 110)
                    items(29) = layout.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                    items(12) = layout.BuildCheckBox(StringTable.GetString(626900), 1, 226, 0, "", 0, 0)
                    items(14) = layout.BuildCheckBox(StringTable.GetString(703392), 1, 226, 0, "", 0, 0)
                    items(13) = layout.BuildCheckBox(StringTable.GetString(703439), 1, 226, 0, "", 0, 0)
                    items(15) = layout.BuildCheckBox(StringTable.GetString(703605), 0, 226, 0, "", 0, 0)
                    ' This fifth checkbox, slot 18 with 704468, exists only in this dialog.
                    items(18) = layout.BuildCheckBox(StringTable.GetString(704468), 0, 226, 0, "", 0, 0)
                    items(30) = layout.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    items(11) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                    items(31) = layout.BuildSubHeadingPanel(StringTable.GetString(182854), 0, 0, 0, 0)
                    ' These four lists match dialog 297's in ids, numbers and slots.
                    items(16) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703650), 5, 234, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(23) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703709), 5, 234, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(17) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703754), 2, 234, 1518, 0, 0, 0, "", 0, 0, 0)
                    items(21) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(703795), 2, 234, 1518, 0, 0, 0, "", 0, 0, 0)
                    Exit Sub
            End Select
        End Sub
    End Module
End Namespace
