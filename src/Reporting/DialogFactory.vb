Imports FENBEFEN.Enums

Namespace Reporting
    ''' <summary>
    ''' Fills the controls of one dialog page per call. The page is chosen by pageId, and the
    ''' results go back only through the ByRef parameters.
    ''' </summary>
    Module DialogFactory
        ''' <summary>
        ''' caption, lastIndex and items are outputs; pageId is only read and never assigned. For
        ''' 94, 95 and any pageId without a case below, all three come back exactly as the caller
        ''' passed them, so the caller keeps its previous array and caption. Every other case builds
        ''' items as a sparse array. Slot numbers act as identifiers, not positions, slots that are
        ''' not assigned stay Nothing, and slot 0 is never written in any case.
        ''' </summary>
        Public Sub BuildDialogPage(ByRef pageId As Integer, ByRef caption As String, ByRef lastIndex As Integer, ByRef items() As String, ByRef builder As ButtonMetrics.ButtonWidthCalculator)
            ' Each Case matches one exact pageId and there is no Case Else. A value outside 91 to
            ' 100, like 94 and 95, therefore makes no call on StringTable or on builder. Only the
            ' cases that do match ever touch the builder.
            Select Case pageId
                ' Slots 1 to 5, 9, 10, 12, 13, 18 and 19 are written. Slots 6 to 8, 11, 14 to 17,
                ' 20 and 21 stay Nothing, so code that reads the array has to skip those gaps.
                Case 91
                    ' The caption and the first heading use the same string id, 143841, which
                    ' cases 92 and 93 also use for their caption.
                    caption = StringTable.GetString(143841)
                    lastIndex = 21
                    ' ReDim without Preserve allocates a new array of lastIndex + 1 slots, so
                    ' nothing from the caller's array survives. lastIndex must be at least the
                    ' highest slot written in the case, or the assignment throws
                    ' IndexOutOfRangeException. Here it gives slots 0 to 21; the highest slot
                    ' written is 19, and 21 is the number passed to the command builder at the
                    ' end.
                    ReDim items(lastIndex)
                    ' Every case calls Push once, right after ReDim and before its first Build
                    ' call. Later Push calls come right before a new heading panel.
                    builder.Push(180, 200)
                    ' Heading 10 is the first Build call even though its slot is above the text
                    ' boxes 1 to 5. The order of calls on builder follows the source lines, not
                    ' the slot numbers.
                    items(10) = builder.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                    ' The three text boxes share their type and second string id. Their numeric
                    ' ids run 1207, 1206, 1208, not in ascending order. Case 92 builds the same
                    ' first string ids with 1286, 1287 and 1288, so the string id does not fix the
                    ' number.
                    items(1) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(619973), StringTable.GetString(574821), 1207, 0, 0, 0, "", 0, 0, 0)
                    items(2) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(619928), StringTable.GetString(574821), 1206, 0, 0, 0, "", 0, 0, 0)
                    items(3) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(623187), StringTable.GetString(574821), 1208, 0, 0, 0, "", 0, 0, 0)
                    ' Slots 4 and 5 switch the second string id from 574821 to 575152. Cases 96,
                    ' 97, 98 and 100 also pair 575152 with single-variable text boxes.
                    items(4) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(595149), StringTable.GetString(575152), 167, 0, 0, 0, "", 0, 0, 0)
                    ' This is the only control in the method built with TextBoxSingleVar_13; the
                    ' other single-variable text boxes pass TextBoxSingleVar_5 or
                    ' TextBoxSingleVarOutput_49. Its id, 1154, stands apart from the 1206 to 1208
                    ' run above.
                    items(5) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_13, StringTable.GetString(595204), StringTable.GetString(575152), 1154, 0, 0, 0, "", 0, 0, 0)
                    ' Heading 18 is built before list buttons 12 and 13, so it comes first in call
                    ' order despite its higher slot.
                    items(18) = builder.BuildHeadingPanel(StringTable.GetString(581802), 0, 0, 0)
                    ' String 580454 with 0, 5, 278 recurs in cases 92, 93, 96, 97, 98 and 100.
                    ' Cases 91 and 92 pass 110 in the argument after 278, while the others pass 0
                    ' there, so the shared call differs by that one argument.
                    items(12) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 110, 0, 0, "", 0, 0, 0)
                    ' Slot 13 uses the 577138, 0, 4, 285 combination, which cases 93, 96 and 100
                    ' build with 0 in place of 110.
                    items(13) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 110, 0, 0, "", 0, 0, 0)
                    ' Heading 19 is the last slot filled before the command. When the command call
                    ' runs, items already holds every other control of this page.
                    items(19) = builder.BuildHeadingPanel(StringTable.GetString(390249), 0, 0, 0)
                    ' The command receives items as it stands here, with slots 1 to 5, 10, 12, 13,
                    ' 18 and 19 already filled. It also receives 21, which no control in this case
                    ' is written to.
                    items(9) = builder.BuildButtonCommand(_ButtonType.ButtonScatterPlot3D_52, 21, items, 0, 0, 0, 1, 1, 0, 0, 0)
                ' This case is a smaller form of case 91. It has the same caption and the same
                ' first three text-box string ids, one list button instead of two, and a surface
                ' plot command. Slots 1 to 6, 8 and 9 are filled, and only 0 and 7 stay Nothing.
                Case 92
                    caption = StringTable.GetString(143841)
                    lastIndex = 9
                    ReDim items(lastIndex)
                    ' Push gets 150 where case 91 passes 180. The second value, 200, is the same
                    ' in both cases.
                    builder.Push(150, 200)
                    items(8) = builder.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                    items(1) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(619973), StringTable.GetString(574821), 1286, 0, 0, 0, "", 0, 0, 0)
                    items(2) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(619928), StringTable.GetString(574821), 1287, 0, 0, 0, "", 0, 0, 0)
                    items(3) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(623187), StringTable.GetString(574821), 1288, 0, 0, 0, "", 0, 0, 0)
                    ' Unlike case 91, a heading takes a low slot here. Heading 5 sits between text
                    ' box 3 and list button 4 by slot number, and it is built before slot 4.
                    items(5) = builder.BuildHeadingPanel(StringTable.GetString(581802), 0, 0, 0)
                    items(4) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 110, 0, 0, "", 0, 0, 0)
                    ' The closing heading uses string 527204, where case 91 uses 390249 for the
                    ' heading built just before its command.
                    items(9) = builder.BuildHeadingPanel(StringTable.GetString(527204), 0, 0, 0)
                    ' Same pattern as case 91: the command is stored in slot 6 and given 7, a slot
                    ' no line in this case writes. lastIndex 9 is the heading slot built just
                    ' above.
                    items(6) = builder.BuildButtonCommand(_ButtonType.ButtonSurfacePlot3D_53, 7, items, 0, 0, 0, 1, 1, 0, 0, 0)
                ' This case uses more builder methods than 91 and 92: a variable text box, a sized
                ' button, numbered buttons, check boxes and combos. It makes no command call, so
                ' items holds only headings and controls returned by Build calls.
                Case 93
                    caption = StringTable.GetString(143841)
                    lastIndex = 18
                    ReDim items(lastIndex)
                    ' This case has no command button. Headings sit at 16, 17 and 18, and
                    ' lastIndex 18 is the last of them. Slots 10 and 15 stay Nothing.
                    builder.Push(120, 110)
                    items(16) = builder.BuildHeadingPanel(StringTable.GetString(597242), 0, 0, 0)
                    ' BuildVariableTextBox gets 3 and 420 after the id 1170. Case 96 passes the
                    ' same 3 and 420 for its slots 1 and 2, while cases 97 and 98 pass 5 and 0.
                    items(1) = builder.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(618003), StringTable.GetString(574589), 1170, 3, 420, 0, 0, "", 0, 0)
                    items(17) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    ' BuildSizedButton takes one more trailing argument than BuildButton. Here the
                    ' values after id 700 are 0 and 320.
                    items(2) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(421850), StringTable.GetString(623226), 700, 0, 320, 0, 0, "", 0, 0, 0, 0)
                    items(3) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                    items(4) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 0, 0, 0, "", 0, 0, 0)
                    items(5) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                    ' Slots 6 and 7 pass 1 as their first number, where the other list buttons of
                    ' this case pass 0. Their next values, 91 and 156, are larger than the 3 to 5
                    ' used above.
                    items(6) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(623233), 1, 91, 286, 0, 0, 0, "", 0, 0, 0)
                    items(7) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(623274), 1, 156, 369, 0, 0, 0, "", 0, 0, 0)
                    ' Check boxes 8 and 9 pass 279 and 272. Most check boxes in cases 96 to 100
                    ' pass 226 in that position.
                    items(8) = builder.BuildCheckBox(StringTable.GetString(623313), 0, 279, 0, "", 0, 0)
                    items(9) = builder.BuildCheckBox(StringTable.GetString(623356), 0, 272, 0, "", 0, 0)
                    items(18) = builder.BuildHeadingPanel(StringTable.GetString(623381), 0, 0, 0)
                    ' Combos 11 to 13 share 168, with 276, 283 and 277 after it. The pair 168 and
                    ' 276 recurs in case 96 at slot 37, and string 74386 of slot 12 appears again
                    ' in case 97 at slot 236.
                    items(11) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(623390), StringTable.GetString(623403), 168, 276, 0, 0, 0, "", 0, 0, 0)
                    items(12) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(74386), StringTable.GetString(28061), 168, 283, 0, 0, 0, "", 0, 0, 0)
                    items(13) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(623410), StringTable.GetString(101062), 168, 277, 0, 0, 0, "", 0, 0, 0)
                    ' Slot 14 is the only combo here with 169 and 368, and it is the last call of
                    ' case 93.
                    items(14) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(543237), StringTable.GetString(623431), 169, 368, 0, 0, 0, "", 0, 0, 0)
                ' Cases 94 and 95 are empty Case blocks: they match and leave the Select, which
                ' has the same effect as no match because there is no Case Else. If a Case Else is
                ' ever added, removing these two blocks would let it run for 94 and 95.
                Case 94
                Case 95
                ' This case fills 1 to 12, 14 to 31, 33, 35 to 41, 44 to 47, 50 to 52, 55 and 57
                ' to 63. Slots 0, 13, 32, 34, 42, 43, 48, 49, 53, 54 and 56 stay Nothing. Its
                ' three Push calls pass 145/200, 150/110 and 210/110.
                Case 96
                    caption = StringTable.GetString(623440)
                    lastIndex = 63
                    ' lastIndex 63 matches heading slot 63, the highest slot written. The heading
                    ' panels of this case use 58 to 63, above all control slots.
                    ReDim items(lastIndex)
                    ' The first Push covers heading 58 with text boxes 1 to 5, then heading 59
                    ' with sized buttons 10 and 11.
                    builder.Push(145, 200)
                    items(58) = builder.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                    ' Slots 1 and 2 take ids 853 and 854. The run continues with 855, 856 and 857
                    ' on slots 3 to 5 and 858 to 860 on slots 6 to 9, while slots 10 and 11 both
                    ' use 861.
                    items(1) = builder.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(623495), StringTable.GetString(574589), 853, 3, 420, 0, 0, "", 0, 0)
                    items(2) = builder.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(623536), StringTable.GetString(574589), 854, 3, 420, 0, 0, "", 0, 0)
                    items(3) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(623581), StringTable.GetString(575152), 855, 0, 0, 0, "", 0, 0, 0)
                    items(4) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(623612), StringTable.GetString(575152), 856, 0, 0, 0, "", 0, 0, 0)
                    ' Sized button 5 passes an empty second string, where buttons 10 and 11 pass
                    ' string ids. It also passes 300 where they pass 110.
                    items(5) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(623647), "", 857, 0, 300, 0, 0, "", 0, 0, 0, 0)
                    items(59) = builder.BuildHeadingPanel(StringTable.GetString(623680), 0, 0, 0)
                    ' Slots 10 and 11 share id 861 and differ only in their two string ids.
                    items(10) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(623715), StringTable.GetString(5602), 861, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    items(11) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(623746), StringTable.GetString(9447), 861, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    ' This Push opens the check box section with 150 and 110, the same pair case
                    ' 97 uses before heading 248. Case 98 uses 135 at that point.
                    builder.Push(150, 110)
                    items(60) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                    ' The layout calls around the check box groups run in a fixed order. SaveLevel
                    ' comes before the first group and MarkLevel after it. Each later group starts
                    ' with RestoreLevel followed by SetYOffset (243, then 370). ReturnToMark
                    ' follows once all groups are built, before AddSequence and the next heading.
                    builder.SaveLevel()
                    ' The first group holds check boxes 14 to 18. Their first numbers are 1, 1, 0,
                    ' 1, 0, and all of them pass 226.
                    items(14) = builder.BuildCheckBox(StringTable.GetString(623777), 1, 226, 0, "", 0, 0)
                    items(15) = builder.BuildCheckBox(StringTable.GetString(11433), 1, 226, 0, "", 0, 0)
                    items(16) = builder.BuildCheckBox(StringTable.GetString(623788), 0, 226, 0, "", 0, 0)
                    items(17) = builder.BuildCheckBox(StringTable.GetString(204463), 1, 226, 0, "", 0, 0)
                    items(18) = builder.BuildCheckBox(StringTable.GetString(623837), 0, 226, 0, "", 0, 0)
                    builder.MarkLevel()
                    builder.RestoreLevel()
                    builder.SetYOffset(243)
                    ' The second group mixes first numbers 1, 1, 1, 0, 0 across its five boxes,
                    ' all built after the 243 offset is set.
                    items(19) = builder.BuildCheckBox(StringTable.GetString(623882), 1, 226, 0, "", 0, 0)
                    items(20) = builder.BuildCheckBox(StringTable.GetString(623895), 1, 226, 0, "", 0, 0)
                    items(21) = builder.BuildCheckBox(StringTable.GetString(463422), 1, 226, 0, "", 0, 0)
                    items(23) = builder.BuildCheckBox(StringTable.GetString(413761), 0, 226, 0, "", 0, 0)
                    items(28) = builder.BuildCheckBox(StringTable.GetString(623902), 0, 226, 0, "", 0, 0)
                    builder.RestoreLevel()
                    builder.SetYOffset(370)
                    ' In the third group only 24 passes 226. Slots 25 and 57 pass 1574 and 2108,
                    ' and 57 is the only box in this group with first number 1.
                    items(24) = builder.BuildCheckBox(StringTable.GetString(623911), 0, 226, 0, "", 0, 0)
                    items(25) = builder.BuildCheckBox(StringTable.GetString(623940), 0, 1574, 0, "", 0, 0)
                    items(57) = builder.BuildCheckBox(StringTable.GetString(623999), 1, 2108, 0, "", 0, 0)
                    ' Spacer 40 and label titles 50 to 52 follow the third group's check boxes in
                    ' call order but are not in the AddSequence list.
                    items(40) = builder.BuildSpacer(-5)
                    items(50) = builder.BuildLabelTitle(StringTable.GetString(624034), 0, 0, 0, 0)
                    items(51) = builder.BuildLabelTitle(StringTable.GetString(624129), 0, 0, 0, 0)
                    items(52) = builder.BuildLabelTitle(StringTable.GetString(624228), 0, 0, 0, 0)
                    builder.ReturnToMark()
                    ' The sequence lists every check box slot from the three groups in the order
                    ' they were built, not in numeric order, so 23 and 28 come before 24. Spacer
                    ' 40 and the label titles 50 to 52 are left out. Slot 22 is not a check box
                    ' here; it holds a combo built further down.
                    builder.AddSequence({14, 15, 16, 17, 18, 19, 20, 21, 23, 28, 24, 25, 57})
                    ' Heading 61 uses string 577061, which is also used by heading 17 of case 93,
                    ' heading 250 of cases 97 and 98, and heading 158 of case 100. Each of these
                    ' headings is followed within a few calls by a 580454, 0, 5, 278 list button.
                    items(61) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    ' SaveLevel opens a second grouped block. It holds combos, a spacer and a
                    ' sized button rather than check boxes.
                    builder.SaveLevel()
                    ' Combo 27 is built before 26, and the AddSequence below lists them as 27, 26,
                    ' which matches call order.
                    items(27) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(597787), StringTable.GetString(609437), 650, 1571, 0, 0, 0, "", 0, 0, 0)
                    items(26) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(624329), StringTable.GetString(624376), 649, 1570, 0, 0, 0, "", 0, 0, 0)
                    items(35) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(624385), StringTable.GetString(5768), 298, 1000, 0, 0, 0, "", 0, 0, 0)
                    items(41) = builder.BuildSpacer(5)
                    ' Sized button 29 is the last call before MarkLevel. It passes 450, where the
                    ' other sized buttons of this case pass 300, 110 or 0.
                    items(29) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(605802), "", 346, 0, 450, 0, 0, "", 0, 0, 0, 0)
                    builder.MarkLevel()
                    builder.RestoreLevel()
                    ' SetLevels is given three values here (350, 110, 110), right after
                    ' RestoreLevel. It stands in place of the SetYOffset call used by the check
                    ' box groups.
                    builder.SetLevels(350, 110, 110)
                    items(30) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                    items(31) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 0, 0, 0, "", 0, 0, 0)
                    ' Slot 33 passes 1 and 91 like slot 6 of case 93, but 1569 where that one
                    ' passes 286.
                    items(33) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(624420), 1, 91, 1569, 0, 0, 0, "", 0, 0, 0)
                    ' This sequence does not follow build order: 29 was built before 30, 31 and 33
                    ' but is listed last. Spacer 41 is left out.
                    builder.AddSequence({27, 26, 35, 30, 31, 33, 29})
                    ' ReturnToMark runs after AddSequence here. The check box block above and both
                    ' grouped blocks of case 97 call ReturnToMark first.
                    builder.ReturnToMark()
                    ' Sub-heading 62 comes before list buttons 44 to 47, which share 132 and 284.
                    ' Only 44 passes 1 as its first number; the other three pass 3.
                    items(62) = builder.BuildSubHeadingPanel(StringTable.GetString(580485), 0, 0, 0, 0)
                    items(44) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(624449), 1, 132, 284, 0, 0, 0, "", 0, 0, 0)
                    items(45) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(624464), 3, 132, 284, 0, 0, 0, "", 0, 0, 0)
                    items(46) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(624479), 3, 132, 284, 0, 0, 0, "", 0, 0, 0)
                    items(47) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(624488), 3, 132, 284, 0, 0, 0, "", 0, 0, 0)
                    ' Slot 36 holds a sub-heading placed below the combos 37 to 39 that follow it.
                    items(36) = builder.BuildSubHeadingPanel(StringTable.GetString(624509), 0, 0, 0, 0)
                    items(37) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(624612), StringTable.GetString(624633), 168, 276, 0, 0, 0, "", 0, 0, 0)
                    items(38) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(624642), StringTable.GetString(28061), 168, 1572, 0, 0, 0, "", 0, 0, 0)
                    items(39) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(624669), StringTable.GetString(624696), 168, 1573, 0, 0, 0, "", 0, 0, 0)
                    ' The third Push starts the last section. It holds heading 63, text box 6,
                    ' list 7, sized buttons 8 and 9, heading 55 and combos 22 and 12.
                    builder.Push(210, 110)
                    items(63) = builder.BuildHeadingPanel(StringTable.GetString(624703), 0, 0, 0)
                    items(6) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(624750), StringTable.GetString(575152), 858, 200, 0, 0, "", 0, 0, 0)
                    ' List 7 passes 239, 859 and 180. The 859 sits between 858 on slot 6 and 860
                    ' on slots 8 and 9.
                    items(7) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(624789), 0, 239, 859, 180, 0, 0, "", 0, 0, 0)
                    items(8) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(624814), "", 860, 0, 0, 0, 0, "", 0, 0, 0, 0)
                    items(9) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(624851), "", 860, 0, 0, 0, 0, "", 0, 0, 0, 0)
                    ' Slot 55 takes a heading panel in the last section, below the 58 to 63 range
                    ' of the other headings. Only the two combos follow it.
                    items(55) = builder.BuildHeadingPanel(StringTable.GetString(624888), 0, 0, 0)
                    ' Combos 22 and 12 fill gaps in the lower slots; 22 sits between check box
                    ' slots 21 and 23.
                    items(22) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(624939), StringTable.GetString(624994), 565, 864, 0, 0, 0, "", 0, 0, 0)
                    items(12) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(625009), StringTable.GetString(118566), 564, 863, 0, 0, 0, "", 0, 0, 0)
                ' Cases 97 and 98 share caption 581048. Case 97 uses four Push calls: 175/390,
                ' 150/110, 110/110 and 115/200.
                Case 97
                    caption = StringTable.GetString(581048)
                    ' lastIndex 293 is the heading built last in this case. The other headings use
                    ' 242 to 251, and the controls use 182 to 239 plus the lower slots 24, 30, 44,
                    ' 52, 124 and 141 to 142, with 254 and 258 for the plot commands.
                    lastIndex = 293
                    ReDim items(lastIndex)
                    builder.Push(175, 390)
                    ' Headings 242 to 245 alternate with one control each: text box 204, text box
                    ' 206, variable text box 205 and combo 237.
                    items(242) = builder.BuildHeadingPanel(StringTable.GetString(583595), 0, 0, 0)
                    items(204) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(583632), StringTable.GetString(574821), 222, 200, 0, 0, "", 0, 0, 0)
                    items(243) = builder.BuildHeadingPanel(StringTable.GetString(614148), 0, 0, 0)
                    items(206) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(614179), StringTable.GetString(575152), 224, 200, 0, 0, "", 0, 0, 0)
                    items(244) = builder.BuildHeadingPanel(StringTable.GetString(583677), 0, 0, 0)
                    ' This variable text box passes 5 and 0, where cases 93 and 96 pass 3 and 420.
                    items(205) = builder.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(583720), StringTable.GetString(574589), 223, 5, 0, 0, 0, "", 0, 0)
                    items(245) = builder.BuildHeadingPanel(StringTable.GetString(625074), 0, 0, 0)
                    ' Combo 237 passes 243, 900 and 110. Case 98 builds slot 237 with 111, 904 and
                    ' other string ids.
                    items(237) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(625117), StringTable.GetString(625160), 243, 900, 110, 0, 0, "", 0, 0, 0)
                    items(246) = builder.BuildSubHeadingPanel(StringTable.GetString(625171), 0, 0, 0, 0)
                    ' This block holds the seven check boxes 207, 208 and 217 to 221, all with
                    ' 896. After SetLevels it builds three sized buttons with 898.
                    builder.SaveLevel()
                    items(207) = builder.BuildCheckBox(StringTable.GetString(625200), 0, 896, 0, "", 0, 0)
                    items(208) = builder.BuildCheckBox(StringTable.GetString(625245), 0, 896, 0, "", 0, 0)
                    items(217) = builder.BuildCheckBox(StringTable.GetString(625286), 0, 896, 0, "", 0, 0)
                    items(218) = builder.BuildCheckBox(StringTable.GetString(625323), 0, 896, 0, "", 0, 0)
                    items(219) = builder.BuildCheckBox(StringTable.GetString(625356), 1, 896, 0, "", 0, 0)
                    items(220) = builder.BuildCheckBox(StringTable.GetString(625385), 1, 896, 0, "", 0, 0)
                    items(221) = builder.BuildCheckBox(StringTable.GetString(625410), 1, 896, 0, "", 0, 0)
                    builder.MarkLevel()
                    builder.RestoreLevel()
                    ' SetLevels takes 255, 80, 110 here. Case 96 passes 350, 110, 110 at the
                    ' matching point of its combo block.
                    builder.SetLevels(255, 80, 110)
                    ' Spacer 2 uses the low slot 30 and stays out of the AddSequence list.
                    items(30) = builder.BuildSpacer(2)
                    items(235) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(74403), "", 898, 0, 0, 0, 0, "", 0, 0, 0, 0)
                    items(236) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(74386), "", 898, 0, 0, 0, 0, "", 0, 0, 0, 0)
                    ' Slot 229 is built after 235 and 236, and the sequence lists 235, 236, 229,
                    ' which matches call order.
                    items(229) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(623410), "", 898, 0, 0, 0, 0, "", 0, 0, 0, 0)
                    builder.ReturnToMark()
                    ' Covers the seven check boxes and the three text boxes in build order. Spacer
                    ' 30 is left out.
                    builder.AddSequence({207, 208, 217, 218, 219, 220, 221, 235, 236, 229})
                    ' Sub-heading 247 and check box 238 use the same string 625431. Check box 238
                    ' also passes 625448 as its trailing string, where most check boxes pass "".
                    items(247) = builder.BuildSubHeadingPanel(StringTable.GetString(625431), 0, 0, 0, 0)
                    items(238) = builder.BuildCheckBox(StringTable.GetString(625431), 0, 899, 0, StringTable.GetString(625448), 0, 0)
                    ' Combo 184 passes 100 in a later position where other combos pass 0. It is
                    ' the last call under the first Push.
                    items(184) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(625461), StringTable.GetString(91645), 242, 897, 0, 0, 100, "", 0, 0, 0)
                    ' Push(150, 110) opens the check box groups.
                    builder.Push(150, 110)
                    items(248) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                    builder.SaveLevel()
                    items(212) = builder.BuildCheckBox(StringTable.GetString(201097), 1, 226, 0, "", 0, 0)
                    items(213) = builder.BuildCheckBox(StringTable.GetString(625506), 1, 226, 0, "", 0, 0)
                    items(225) = builder.BuildCheckBox(StringTable.GetString(625531), 1, 226, 0, "", 0, 0)
                    items(226) = builder.BuildCheckBox(StringTable.GetString(625566), 1, 226, 0, "", 0, 0)
                    items(227) = builder.BuildCheckBox(StringTable.GetString(625589), 1, 226, 0, "", 0, 0)
                    items(230) = builder.BuildCheckBox(StringTable.GetString(625612), 1, 226, 0, "", 0, 0)
                    ' Slot 224 is built last in group one, after 230, and the AddSequence below
                    ' keeps that order.
                    items(224) = builder.BuildCheckBox(StringTable.GetString(625663), 1, 226, 0, "", 0, 0)
                    builder.MarkLevel()
                    builder.RestoreLevel()
                    ' The second group sits at offset 270, where case 96's second group uses 243.
                    builder.SetYOffset(270)
                    items(239) = builder.BuildCheckBox(StringTable.GetString(625714), 1, 226, 0, "", 0, 0)
                    items(214) = builder.BuildCheckBox(StringTable.GetString(625735), 1, 226, 0, "", 0, 0)
                    items(215) = builder.BuildCheckBox(StringTable.GetString(609790), 1, 226, 0, "", 0, 0)
                    ' Slot 223 is the only box in these groups built with 0 and 931, and case 98
                    ' repeats the same call.
                    items(223) = builder.BuildCheckBox(StringTable.GetString(601885), 0, 931, 0, "", 0, 0)
                    items(216) = builder.BuildCheckBox(StringTable.GetString(200858), 1, 226, 0, "", 0, 0)
                    items(222) = builder.BuildCheckBox(StringTable.GetString(625780), 0, 226, 0, "", 0, 0)
                    builder.ReturnToMark()
                    ' Thirteen check boxes in build order. 223 is included even though it was
                    ' built with 931 where the others use 226.
                    builder.AddSequence({212, 213, 225, 226, 227, 230, 224, 239, 214, 215, 223, 216, 222})
                    ' Heading 250 precedes list buttons 211 and 210, built in that order. Slot 211
                    ' uses 577090 with 3 and 207, as slot 5 of case 93 and slot 19 of case 100 do.
                    items(250) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    items(211) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                    items(210) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                    items(251) = builder.BuildSubHeadingPanel(StringTable.GetString(580485), 0, 0, 0, 0)
                    ' Six list buttons share 244 and 901 and differ in their first number: 5 for
                    ' 190, 192, 193 and 194, and 7 for 195 and 191. Case 98 has no slot 191.
                    items(190) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625837), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(195) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625878), 7, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(191) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625903), 7, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(192) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625908), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(193) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625929), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(194) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625942), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    ' Push(110, 110) opens the plot group; case 98 does the same, and case 100
                    ' uses it twice.
                    builder.Push(110, 110)
                    items(249) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                    ' This SaveLevel pairs with the RestoreLevel further down. No MarkLevel,
                    ' ReturnToMark or AddSequence follows in this group.
                    builder.SaveLevel()
                    ' Check box 141 is built before its command at 44, so items(141) is already
                    ' filled when that command runs. The same order pairs 142 with 52, 232 with
                    ' 254, 231 with 258, 233 with 124 and 234 with 24.
                    items(141) = builder.BuildCheckBox(StringTable.GetString(625951), 1, 226, 0, "", 0, 0)
                    ' Each plot command is stored in its own slot and is given the next slot
                    ' number (45 here) together with items. None of 45, 53, 255, 259, 125 or 25 is
                    ' written by any other line in this case, so keep those numbers free when
                    ' adding controls. At the time of each call, only the slots assigned above it
                    ' hold controls.
                    items(44) = builder.ScatterPlotCommand(_PlotSubType.RidgeReg, 45, items, 0, 0, 1, 1)
                    items(142) = builder.BuildCheckBox(StringTable.GetString(625974), 1, 226, 0, "", 0, 0)
                    ' Command 52 runs after command 44 was stored, so the items passed here
                    ' already holds slot 44.
                    items(52) = builder.ScatterPlotCommand(_PlotSubType.VIF, 53, items, 0, 0, 1, 1)
                    items(232) = builder.BuildCheckBox(StringTable.GetString(39112), 1, 226, 0, "", 0, 0)
                    ' HistogramCommand takes one trailing number after items, against two for
                    ' ProbabilityPlotCommand and four for ScatterPlotCommand.
                    items(254) = builder.HistogramCommand(_HistoPlotSubType.Regular, 255, items, 0)
                    builder.RestoreLevel()
                    ' Offset 328 comes before check boxes 231, 233 and 234 and their commands, and
                    ' case 98 repeats it.
                    builder.SetYOffset(328)
                    items(231) = builder.BuildCheckBox(StringTable.GetString(366437), 1, 226, 0, "", 0, 0)
                    items(258) = builder.ProbabilityPlotCommand(_ProbPlotSubType.ManyGroups, 259, items, 0, 0)
                    items(233) = builder.BuildCheckBox(StringTable.GetString(593139), 0, 226, 0, "", 0, 0)
                    ' Slots 124 and 24 both get ResidvsX scatter commands, paired with check boxes
                    ' 233 and 234.
                    items(124) = builder.ScatterPlotCommand(_PlotSubType.ResidvsX, 125, items, 0, 0, 1, 1)
                    items(234) = builder.BuildCheckBox(StringTable.GetString(625991), 0, 226, 0, "", 0, 0)
                    items(24) = builder.ScatterPlotCommand(_PlotSubType.ResidvsX, 25, items, 0, 0, 1, 1)
                    ' The last Push starts the section that holds heading 293 and the two output
                    ' text boxes.
                    builder.Push(115, 200)
                    items(293) = builder.BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
                    ' Both output text boxes share id 227 and second string 575152, and differ
                    ' only in their first string.
                    items(182) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(602079), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
                    items(183) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(602114), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
                Case 98
                    ' Case 98 uses the same lastIndex and the same slot numbers as case 97 for
                    ' every control the two cases share. It never writes 30, 184, 191, 207, 208,
                    ' 217 to 221, 229, 235, 236, 238, 246 or 247, so those slots stay Nothing here
                    ' while case 97 fills them.
                    caption = StringTable.GetString(581048)
                    lastIndex = 293
                    ReDim items(lastIndex)
                    builder.Push(175, 390)
                    items(242) = builder.BuildHeadingPanel(StringTable.GetString(583595), 0, 0, 0)
                    items(204) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(583632), StringTable.GetString(574821), 222, 200, 0, 0, "", 0, 0, 0)
                    items(243) = builder.BuildHeadingPanel(StringTable.GetString(614148), 0, 0, 0)
                    items(206) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(614179), StringTable.GetString(575152), 224, 200, 0, 0, "", 0, 0, 0)
                    items(244) = builder.BuildHeadingPanel(StringTable.GetString(583677), 0, 0, 0)
                    items(205) = builder.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(583720), StringTable.GetString(574589), 223, 5, 0, 0, 0, "", 0, 0)
                    ' Heading 245 uses 604126 where case 97 uses 625074. Combo 237 below also
                    ' differs from case 97 in its strings and in 111 and 904.
                    items(245) = builder.BuildHeadingPanel(StringTable.GetString(604126), 0, 0, 0)
                    items(237) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(626024), StringTable.GetString(28070), 111, 904, 110, 0, 0, "", 0, 0, 0)
                    ' The second group starts with Push(135, 110), where case 97 uses Push(150,
                    ' 110) at the same point.
                    builder.Push(135, 110)
                    items(248) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                    builder.SaveLevel()
                    items(212) = builder.BuildCheckBox(StringTable.GetString(201097), 1, 226, 0, "", 0, 0)
                    items(213) = builder.BuildCheckBox(StringTable.GetString(625506), 1, 226, 0, "", 0, 0)
                    items(225) = builder.BuildCheckBox(StringTable.GetString(625531), 1, 226, 0, "", 0, 0)
                    items(226) = builder.BuildCheckBox(StringTable.GetString(625566), 1, 226, 0, "", 0, 0)
                    items(227) = builder.BuildCheckBox(StringTable.GetString(625589), 1, 226, 0, "", 0, 0)
                    items(230) = builder.BuildCheckBox(StringTable.GetString(625612), 1, 226, 0, "", 0, 0)
                    items(224) = builder.BuildCheckBox(StringTable.GetString(625663), 1, 226, 0, "", 0, 0)
                    builder.MarkLevel()
                    builder.RestoreLevel()
                    builder.SetYOffset(270)
                    ' Slots 239, 214 and 215 take string ids 626051, 626088 and 626127, other than
                    ' those used by case 97.
                    items(239) = builder.BuildCheckBox(StringTable.GetString(626051), 1, 226, 0, "", 0, 0)
                    items(214) = builder.BuildCheckBox(StringTable.GetString(626088), 1, 226, 0, "", 0, 0)
                    items(215) = builder.BuildCheckBox(StringTable.GetString(626127), 1, 226, 0, "", 0, 0)
                    items(223) = builder.BuildCheckBox(StringTable.GetString(601885), 0, 931, 0, "", 0, 0)
                    items(216) = builder.BuildCheckBox(StringTable.GetString(200858), 1, 226, 0, "", 0, 0)
                    items(222) = builder.BuildCheckBox(StringTable.GetString(625780), 0, 226, 0, "", 0, 0)
                    builder.ReturnToMark()
                    ' This is the same sequence as in case 97, because the same thirteen slots are
                    ' built in the same order.
                    builder.AddSequence({212, 213, 225, 226, 227, 230, 224, 239, 214, 215, 223, 216, 222})
                    items(250) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    items(211) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                    items(210) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                    items(251) = builder.BuildSubHeadingPanel(StringTable.GetString(580485), 0, 0, 0, 0)
                    ' This run leaves out slot 191, so it has five list buttons.
                    items(190) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625837), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(195) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625878), 7, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(192) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625908), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(193) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625929), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    items(194) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625942), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                    builder.Push(110, 110)
                    items(249) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                    builder.SaveLevel()
                    ' Check box 141 uses 626158. Apart from the two scatter subtypes, this is the
                    ' only change from case 97 in the plot group.
                    items(141) = builder.BuildCheckBox(StringTable.GetString(626158), 1, 226, 0, "", 0, 0)
                    ' Both scatter commands in this case use ManyGroups, where case 97 uses
                    ' RidgeReg for slot 44 and VIF for slot 52.
                    items(44) = builder.ScatterPlotCommand(_PlotSubType.ManyGroups, 45, items, 0, 0, 1, 1)
                    items(142) = builder.BuildCheckBox(StringTable.GetString(625974), 1, 226, 0, "", 0, 0)
                    items(52) = builder.ScatterPlotCommand(_PlotSubType.ManyGroups, 53, items, 0, 0, 1, 1)
                    items(232) = builder.BuildCheckBox(StringTable.GetString(39112), 1, 226, 0, "", 0, 0)
                    items(254) = builder.HistogramCommand(_HistoPlotSubType.Regular, 255, items, 0)
                    builder.RestoreLevel()
                    builder.SetYOffset(328)
                    items(231) = builder.BuildCheckBox(StringTable.GetString(366437), 1, 226, 0, "", 0, 0)
                    items(258) = builder.ProbabilityPlotCommand(_ProbPlotSubType.ManyGroups, 259, items, 0, 0)
                    items(233) = builder.BuildCheckBox(StringTable.GetString(593139), 0, 226, 0, "", 0, 0)
                    items(124) = builder.ScatterPlotCommand(_PlotSubType.ResidvsX, 125, items, 0, 0, 1, 1)
                    items(234) = builder.BuildCheckBox(StringTable.GetString(625991), 0, 226, 0, "", 0, 0)
                    items(24) = builder.ScatterPlotCommand(_PlotSubType.ResidvsX, 25, items, 0, 0, 1, 1)
                    ' The final section matches case 97 call for call.
                    builder.Push(115, 200)
                    items(293) = builder.BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
                    items(182) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(602079), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
                    items(183) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(602114), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
                ' This case uses a single Push (195, 200), no grouping calls and no commands.
                Case 99
                    caption = StringTable.GetString(602893)
                    lastIndex = 12
                    ' lastIndex 12 is the check box written last in this case. Headings occupy 9,
                    ' 10 and 11 between the control slots, and slot 2 stays Nothing.
                    ReDim items(lastIndex)
                    builder.Push(195, 200)
                    items(9) = builder.BuildHeadingPanel(StringTable.GetString(602199), 0, 0, 0)
                    ' Combos 3 to 6 share 284 and 972. Slots 3 to 5 share second string 622646,
                    ' and slot 6 passes an empty one.
                    items(3) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(626179), StringTable.GetString(622646), 284, 972, 0, 0, 0, "", 0, 0, 0)
                    items(4) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(626202), StringTable.GetString(622646), 284, 972, 0, 0, 0, "", 0, 0, 0)
                    items(5) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(626231), StringTable.GetString(622646), 284, 972, 0, 0, 0, "", 0, 0, 0)
                    items(6) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(626270), "", 284, 972, 0, 0, 0, "", 0, 0, 0)
                    items(11) = builder.BuildSubHeadingPanel(StringTable.GetString(626309), 0, 0, 0, 0)
                    ' Lists 7 and 8 share 285 and 110, with ids 974 and 975, and differ in their
                    ' first number, 0 and 1.
                    items(7) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(626346), 0, 285, 974, 110, 0, 0, "", 0, 0, 0)
                    items(8) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(626401), 1, 285, 975, 110, 0, 0, "", 0, 0, 0)
                    items(10) = builder.BuildHeadingPanel(StringTable.GetString(602647), 0, 0, 0)
                    ' Check box 12 passes 1 where most check boxes pass 226, and it adds the
                    ' trailing string 623036.
                    items(12) = builder.BuildCheckBox(StringTable.GetString(602672), 0, 1, 0, StringTable.GetString(623036), 0, 0)
                    ' Output text box 1 is built last, after heading 10 and check box 12, so it
                    ' follows them in call order despite having the lowest slot.
                    items(1) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(623045), StringTable.GetString(574821), 782, 0, 0, 0, "", 0, 0, 0)
                ' This case uses Push 215/200 once and 110/110 twice. Heading panels sit at 151 to
                ' 155, 158, 162 and 163, and sub-headings at 156, 157, 160, 161 and 193.
                Case 100
                    caption = StringTable.GetString(574462)
                    lastIndex = 193
                    ' lastIndex 193 is the sub-heading built inside the options group. No slot
                    ' above it is used, and the heading panels here sit at 151 to 163.
                    ReDim items(lastIndex)
                    builder.Push(215, 200)
                    items(151) = builder.BuildHeadingPanel(StringTable.GetString(626458), 0, 0, 0)
                    items(1) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(626485), StringTable.GetString(574821), 1265, 0, 0, 0, "", 0, 0, 0)
                    items(2) = builder.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(626514), StringTable.GetString(601598), 361, 0, 110, 0, 0, "", 0, 0, 0, 0)
                    ' Heading 154 is built before 152 and 153, so slot order and call order differ
                    ' among these headings.
                    items(154) = builder.BuildHeadingPanel(StringTable.GetString(578256), 0, 0, 0)
                    items(5) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(578309), StringTable.GetString(575152), 1266, 0, 0, 0, "", 0, 0, 0)
                    items(152) = builder.BuildHeadingPanel(StringTable.GetString(626571), 0, 0, 0)
                    items(3) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(626602), StringTable.GetString(575152), 358, 0, 0, 0, "", 0, 0, 0)
                    items(153) = builder.BuildHeadingPanel(StringTable.GetString(608988), 0, 0, 0)
                    items(4) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(620967), StringTable.GetString(575152), 1267, 0, 0, 0, "", 0, 0, 0)
                    items(155) = builder.BuildHeadingPanel(StringTable.GetString(46966), 0, 0, 0)
                    items(7) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(626635), StringTable.GetString(5586), 250, 920, 110, 0, 0, "", 0, 0, 0)
                    ' Slot 69 holds a list button with 220, placed among the check box slots 59 to
                    ' 70 used further down.
                    items(69) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(626668), 0, 249, 915, 220, 0, 0, "", 0, 0, 0)
                    items(156) = builder.BuildSubHeadingPanel(StringTable.GetString(366437), 0, 0, 0, 0)
                    items(15) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(626733), 0, 252, 922, 110, 0, 0, "", 0, 0, 0)
                    items(9) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(626774), StringTable.GetString(626801), 253, 923, 220, 0, 0, "", 0, 0, 0)
                    items(41) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(626814), StringTable.GetString(101069), 254, 924, 110, 0, 0, "", 0, 0, 0)
                    items(157) = builder.BuildSubHeadingPanel(StringTable.GetString(347279), 0, 0, 0, 0)
                    items(12) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(5768), 69, 16, 110, 0, 0, "", 0, 0, 0)
                    items(13) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(626851), StringTable.GetString(604188), 14, 360, 110, 0, 0, "", 0, 0, 0)
                    builder.Push(110, 110)
                    items(162) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                    ' Six check boxes are built in the order 66, 59, 68, 60, 62, 61. None of them
                    ' is grouped with SaveLevel or listed in an AddSequence.
                    items(66) = builder.BuildCheckBox(StringTable.GetString(626900), 1, 226, 0, "", 0, 0)
                    items(59) = builder.BuildCheckBox(StringTable.GetString(626939), 1, 226, 0, "", 0, 0)
                    items(68) = builder.BuildCheckBox(StringTable.GetString(626972), 1, 226, 0, "", 0, 0)
                    items(60) = builder.BuildCheckBox(StringTable.GetString(627009), 1, 226, 0, "", 0, 0)
                    items(62) = builder.BuildCheckBox(StringTable.GetString(611977), 1, 226, 0, "", 0, 0)
                    items(61) = builder.BuildCheckBox(StringTable.GetString(627048), 1, 226, 0, "", 0, 0)
                    ' Sub-heading 193 is built after the check boxes and holds the highest slot,
                    ' which is why lastIndex is 193.
                    items(193) = builder.BuildSubHeadingPanel(StringTable.GetString(576102), 0, 0, 0, 0)
                    items(8) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587516), StringTable.GetString(578556), 9, 142, 0, 0, 0, "", 0, 0, 0)
                    items(158) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    items(19) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                    items(16) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                    items(20) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 0, 0, 0, "", 0, 0, 0)
                    items(160) = builder.BuildSubHeadingPanel(StringTable.GetString(627085), 0, 0, 0, 0)
                    ' Combos 10 and 11 pass 240, where the combos above pass 110, 220 or 0.
                    items(10) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(118605), StringTable.GetString(627170), 247, 913, 240, 0, 0, "", 0, 0, 0)
                    items(11) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(627185), StringTable.GetString(627198), 248, 914, 240, 0, 0, "", 0, 0, 0)
                    items(161) = builder.BuildSubHeadingPanel(StringTable.GetString(580485), 0, 0, 0, 0)
                    items(18) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(627207), StringTable.GetString(28070), 72, 364, 0, 0, 0, "", 0, 0, 0)
                    ' This second Push(110, 110) repeats the pair used before heading 162.
                    builder.Push(110, 110)
                    items(163) = builder.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                    ' This case calls SaveLevel and RestoreLevel but never MarkLevel, ReturnToMark
                    ' or AddSequence, unlike the grouped check boxes in cases 96 to 98.
                    builder.SaveLevel()
                    items(63) = builder.BuildCheckBox(StringTable.GetString(627236), 1, 226, 0, "", 0, 0)
                    ' Line plot commands follow the plot command pattern: slot 24 gets the command
                    ' and 25 is passed along with items. 25, 75, 29 and 79 are not written by any
                    ' other line in this case.
                    items(24) = builder.LinePlotCommand(PlotWriter.ChartState.FirstSeries, 25, items, 0)
                    ' Check box 64 comes before its line command at 74 with 75, the same
                    ' check-box-then-command pairing as in cases 97 and 98.
                    items(64) = builder.BuildCheckBox(StringTable.GetString(627271), 1, 226, 0, "", 0, 0)
                    items(74) = builder.LinePlotCommand(PlotWriter.ChartState.SecondSeries, 75, items, 0)
                    ' Spacer 50 and combo 17 are built inside the plot group, between the second
                    ' command and RestoreLevel.
                    items(50) = builder.BuildSpacer(-10)
                    items(17) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(11362), StringTable.GetString(5819), 66, 918, 0, 0, 0, "", 0, 0, 0)
                    ' This RestoreLevel pairs with the SaveLevel before slot 63. The group has no
                    ' MarkLevel.
                    builder.RestoreLevel()
                    builder.SetYOffset(328)
                    ' The second plot group starts at the same SetYOffset(328) that cases 97 and
                    ' 98 use for their plot groups.
                    items(65) = builder.BuildCheckBox(StringTable.GetString(627322), 1, 226, 0, "", 0, 0)
                    ' Line commands 24, 74 and 28 use FirstSeries, SecondSeries and ThirdSeries,
                    ' in that order.
                    items(28) = builder.LinePlotCommand(PlotWriter.ChartState.ThirdSeries, 29, items, 0)
                    items(70) = builder.BuildCheckBox(StringTable.GetString(366437), 1, 226, 0, "", 0, 0)
                    ' This is the last call, the only scatter command in case 100 and the only use
                    ' of ManyGroupsTrendLine. When it runs, items holds every other control of the
                    ' page.
                    items(78) = builder.ScatterPlotCommand(_PlotSubType.ManyGroupsTrendLine, 79, items, 0, 0, 1, 1)
            End Select
        End Sub
    End Module
End Namespace
