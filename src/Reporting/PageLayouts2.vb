' Fills in one of several fixed page descriptions chosen by an integer Id. BuildPage sets a title
' and a slot count, reallocates the caller's string array, and stores in numbered slots the
' strings returned by a long series of calls on the passed ButtonWidthCalculator. All text comes
' from StringTable by numeric key, and in several cases one call depends on
' ReportSettings.OutputStyle. The calls on PD run strictly in sequence, with Push,
' SaveLevel/RestoreLevel, MarkLevel, SetYOffset, EndScan/BeginScan and direct reads of
' PD.FirstColumn placed between the Build calls, so their relative order is part of each layout.
' The cases share a skeleton but differ in slot numbers, arguments and text keys, so each one has
' to be edited on its own.
Imports FENBEFEN.Enums

Namespace Reporting

''' <summary>
''' Friend keeps the module visible only within its assembly. It holds no fields, so BuildPage keeps
''' all working values in locals and in the objects passed to it.
''' </summary>
Friend Module PageLayouts2
    ''' <summary>
    ''' Id is read but never reassigned. strTitle, intItems and SD are outputs, and PD is both read
    ''' and changed. An Id that matches no Case falls through the Select, which has no Case Else, so
    ''' the caller's strTitle, intItems and SD come back exactly as passed. Because PD is ByRef, the
    ''' write to PD.FirstColumn in case 382 reaches the caller even if ButtonWidthCalculator were a
    ''' structure.
    ''' </summary>
    Public Sub BuildPage(ByRef Id As Integer, ByRef strTitle As String, ByRef intItems As Integer, ByRef SD() As String, ByRef PD As ButtonMetrics.ButtonWidthCalculator)
        ' The locals for all cases are declared together. Visual Basic starts each Integer at 0
        ' and each String at Nothing on every call, so no value carries over from one call of
        ' BuildPage to the next.
        Dim VarPart As String, VarList As String, ItemPart As String, ItemList As String, OptionsText As String
        Dim ListLeft As Integer, ListWidth As Integer, HeadingWidth As Integer, CheckWidth As Integer
        Dim Top0 As Integer, Top1 As Integer, Top2 As Integer, Top3 As Integer, Top4 As Integer
        Dim ComboWidth As Integer, ComboHeight As Integer, SpareWidth As Integer, ColumnStep As Integer
        Dim Column1 As Integer, Column2 As Integer, Column3 As Integer, Column4 As Integer
        Dim SelectLeft As Integer, SelectLeft2 As Integer, ListHeight As Integer
        Dim BoxWidth As Integer, PanelWidth As Integer, SpareLeft As Integer, ComboSpan As Integer, ComboTop As Integer

        ' The cases are independent blocks with no fall-through, listed from 389 down to 380. Ids
        ' 387 and 388, and any id outside that range, reach End Select with nothing changed.
        Select Case Id
            ' Case 389 builds, in order: a heading with three single-variable boxes; two parallel
            ' groups, each of two variable boxes and two lists; two repeated blocks, each ending
            ' in an action command; a section of two combos; a two-column check-box group; a
            ' two-part list group; a plots group; and a closing options list with ten check boxes.
            Case 389
                strTitle = StringTable.GetString(767071)
                ' intItems is the upper bound given to ReDim, so SD gets 280 slots, 0 through 279.
                ' The highest slot this case writes is SD(279), so raising any index above 279
                ' would throw IndexOutOfRangeException at run time.
                intItems = 279
                ' ReDim without Preserve replaces the caller's array. Earlier contents are
                ' dropped, and every slot not written below stays Nothing. No line in this method
                ' writes SD(0).
                ReDim SD(intItems)
                ' In this case each Push is followed by a BuildHeadingPanel call before any other
                ' control is built. The Boolean third argument appears on three of the seven Push
                ' calls: this one, the one before the SD(208) heading, and the one before the
                ' SD(210) heading.
                PD.Push(110, 200, True)
                ' Slot numbers do not follow build order. The first control built goes to SD(202)
                ' and the next to SD(1), so the index, not the position in this list, is what ties
                ' a slot to its control.
                SD(202) = PD.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                SD(1) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(653625), StringTable.GetString(574821), 1487, 0, 0, 0, "", 0, 0, 0)
                SD(2) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(653650), StringTable.GetString(575152), 1489, 0, 0, 0, "", 0, 0, 0)
                SD(4) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(633837), StringTable.GetString(575152), 1491, 0, 0, 0, "", 0, 0, 0)
                SD(82) = PD.BuildHeadingPanel(StringTable.GetString(767198), 0, 0, 0)
                ' This pair of variable text boxes passes 812 and 811 together with 3 and 460. The
                ' matching pair at SD(70)/SD(71) passes 814 and 813, and case 386 lowers these to
                ' 808/807 and 810/809 with 420.
                SD(3) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649403), StringTable.GetString(630534), 812, 3, 460, 0, 0, "", 0, 0)
                SD(98) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649428), StringTable.GetString(649461), 811, 3, 460, 0, 0, StringTable.GetString(653673), 0, 0)
                ' VarPart is fetched once and joined repeatedly. VarList therefore holds the text
                ' for key 5586, one VarPart, the text for key 560517, and eleven more VarPart
                ' copies, twelve copies in all. Changing the repeat count changes the item text
                ' given to SD(204).
                VarPart = StringTable.GetString(653696)
                VarList = StringTable.GetString(5586) & VarPart & StringTable.GetString(560517) & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart
                ' ListLeft 143 and ListWidth 168 feed both lists below. The same values are
                ' assigned again before the second group, so editing only one pair of assignments
                ' makes the two groups differ.
                ListLeft = 143
                ListWidth = 168
                ' SD(204) is given VarList, while SD(203) is given an empty string. The two calls
                ' also differ in text key and in the 1376/1377, 214/213 and 250/160 arguments.
                SD(204) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649628), 0, 1376, 214, 250, ListLeft, ListWidth, VarList, 0, 0, 0)
                SD(203) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649691), 0, 1377, 213, 160, ListLeft, ListWidth, "", 0, 0, 0)
                SD(83) = PD.BuildHeadingPanel(StringTable.GetString(767245), 0, 0, 0)
                SD(70) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649403), StringTable.GetString(630534), 814, 3, 460, 0, 0, "", 0, 0)
                SD(71) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649428), StringTable.GetString(649461), 813, 3, 460, 0, 0, StringTable.GetString(767328), 0, 0)
                ' VarPart is reassigned from a different key before the second group, and VarList
                ' is rebuilt with the same twelve-copy pattern. SD(72) therefore gets its own
                ' list, while SD(204) keeps the one built above.
                VarPart = StringTable.GetString(767347)
                VarList = StringTable.GetString(5586) & VarPart & StringTable.GetString(560517) & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart
                ListLeft = 143
                ListWidth = 168
                SD(72) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649628), 0, 1376, 214, 250, ListLeft, ListWidth, VarList, 0, 0, 0)
                SD(73) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649691), 0, 1377, 213, 160, ListLeft, ListWidth, "", 0, 0, 0)
                PD.Push(140, 120, True)
                SD(208) = PD.BuildHeadingPanel(StringTable.GetString(767356), 0, 0, 0)
                ItemPart = StringTable.GetString(653707)
                ' ItemList is five copies of ItemPart followed by the text for key 653730. The
                ' later block at SD(161) builds its list the same way from keys 767490 and 767513.
                ItemList = ItemPart & ItemPart & ItemPart & ItemPart & ItemPart & StringTable.GetString(653730)
                SD(110) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649856), 0, 1371, 203, 150, 0, 60, ItemList, 0, 0, 0)
                ' Every EndScan in this method is followed by a BeginScan later in the same case.
                ' Most calls made between the two pass an explicit left position instead of 0.
                ' PD.FirstColumn is read at the moment of the call, so if it were 30 the combo's
                ' left argument would be 350.
                PD.EndScan()
                SD(128) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(649869), StringTable.GetString(20296), 1373, 1523, 50, PD.FirstColumn + 320, 220, "", 0, 0, 0)
                ' Only the label key depends on ReportSettings.OutputStyle: 0 selects key 131239,
                ' and any other value selects key 28140. The slot SD(66) and the arguments 409,
                ' 567, 0, 60, 0, 0 are the same in both branches, so the branches must be edited
                ' together.
                If ReportSettings.OutputStyle = 0 Then
                    SD(66) = PD.ActionCommand(StringTable.GetString(131239), 409, 567, 0, 60, 0, 0)
                Else
                    SD(66) = PD.ActionCommand(StringTable.GetString(28140), 409, 567, 0, 60, 0, 0)
                End If
                PD.BeginScan()
                ' The two scroll boxes differ in text key, in the 1498/408 argument, and in the
                ' twelfth argument, 0 for SD(148) and 1 for SD(67). Both take PD.FirstColumn as
                ' read after BeginScan.
                SD(148) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(649944), "", 1498, 9, 530, PD.FirstColumn, 60, "", 0, 0, 0, 1)
                SD(67) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(514687), "", 408, 9, 530, PD.FirstColumn, 60, "", 0, 0, 1, 1)
                SD(6) = PD.BuildCheckBox(StringTable.GetString(617884), 0, 218, 0, "", 0, 0)
                PD.EndScan()
                ' SD(191) is built after EndScan with 200 and 362 and no width, and it closes the
                ' first repeated block. The second block ends with the same call, stored in
                ' SD(167).
                SD(191) = PD.ActionCommand(StringTable.GetString(649999), 200, 362, 0, 0, 0, 0)
                PD.BeginScan()
                ' This second block repeats the heading, list, combo, action command, two scroll
                ' boxes, check box and closing command of the SD(208) block with the same
                ' arguments, but stores them in SD(160) through SD(167). Its heading and list
                ' items come from different keys.
                SD(160) = PD.BuildHeadingPanel(StringTable.GetString(767405), 0, 0, 0)
                ItemPart = StringTable.GetString(767490)
                ItemList = ItemPart & ItemPart & ItemPart & ItemPart & ItemPart & StringTable.GetString(767513)
                SD(161) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649856), 0, 1371, 203, 150, 0, 60, ItemList, 0, 0, 0)
                PD.EndScan()
                SD(162) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(649869), StringTable.GetString(20296), 1373, 1523, 50, PD.FirstColumn + 320, 220, "", 0, 0, 0)
                If ReportSettings.OutputStyle = 0 Then
                    SD(163) = PD.ActionCommand(StringTable.GetString(131239), 409, 567, 0, 60, 0, 0)
                Else
                    SD(163) = PD.ActionCommand(StringTable.GetString(28140), 409, 567, 0, 60, 0, 0)
                End If
                PD.BeginScan()
                SD(164) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(649944), "", 1498, 9, 530, PD.FirstColumn, 60, "", 0, 0, 0, 1)
                SD(165) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(514687), "", 408, 9, 530, PD.FirstColumn, 60, "", 0, 0, 1, 1)
                SD(166) = PD.BuildCheckBox(StringTable.GetString(617884), 0, 218, 0, "", 0, 0)
                PD.EndScan()
                SD(167) = PD.ActionCommand(StringTable.GetString(649999), 200, 362, 0, 0, 0, 0)
                PD.BeginScan()
                ' A new Push follows BeginScan directly, so the scan bracket is reopened before
                ' the SD(210) section starts.
                PD.Push(140, 120, True)
                SD(210) = PD.BuildHeadingPanel(StringTable.GetString(604126), 0, 0, 0)
                SD(10) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(5768), 40, 16, 0, 0, 0, "", 0, 0, 0)
                SD(9) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(767546), StringTable.GetString(653849), 618, 1486, 0, 0, 0, "", 0, 0, 0)
                ' From here to the end of the case, each Push passes two arguments and no Boolean.
                PD.Push(125, 110)
                SD(130) = PD.BuildHeadingPanel(StringTable.GetString(576102), 0, 0, 0)
                SD(5) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587516), StringTable.GetString(578556), 9, 142, 110, 0, 90, "", 0, 0, 0)
                ' HeadingWidth is set before SaveLevel and read by both first-column sub-headings.
                ' It becomes 290 before the second column, so SD(213) and SD(215) get 260 and
                ' SD(217) gets 290.
                HeadingWidth = 260
                SD(211) = PD.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                ' The first column's controls lie between SaveLevel and MarkLevel. The second
                ' column's controls follow RestoreLevel and SetYOffset(330), so these calls must
                ' stay in this order around the two runs.
                PD.SaveLevel()
                SD(213) = PD.BuildSubHeadingPanel(StringTable.GetString(642518), HeadingWidth, 0, 0, 0)
                ' The check boxes pass 1 or 0 as their second argument and 226 as their third.
                ' SD(25) is the exception, with 931.
                SD(196) = PD.BuildCheckBox(StringTable.GetString(634084), 1, 226, 0, "", 0, 0)
                SD(19) = PD.BuildCheckBox(StringTable.GetString(107140), 0, 226, 0, "", 0, 0)
                SD(215) = PD.BuildSubHeadingPanel(StringTable.GetString(11508), HeadingWidth, 0, 0, 0)
                SD(23) = PD.BuildCheckBox(StringTable.GetString(609790), 1, 226, 0, "", 0, 0)
                SD(25) = PD.BuildCheckBox(StringTable.GetString(650234), 0, 931, 0, "", 0, 0)
                SD(24) = PD.BuildCheckBox(StringTable.GetString(653950), 0, 226, 0, "", 0, 0)
                PD.MarkLevel()
                PD.RestoreLevel()
                PD.SetYOffset(330)
                HeadingWidth = 290
                ' CheckWidth is read further down by the two action commands SD(75) and SD(76). A
                ' local Integer starts at 0, so moving this assignment below them would pass 0
                ' without any error.
                CheckWidth = 140
                SD(217) = PD.BuildSubHeadingPanel(StringTable.GetString(643001), HeadingWidth, 0, 0, 0)
                SD(26) = PD.BuildCheckBox(StringTable.GetString(13674), 0, 226, 0, "", 0, 0)
                SD(27) = PD.BuildCheckBox(StringTable.GetString(767587), 0, 226, 0, "", 0, 0)
                SD(29) = PD.BuildCheckBox(StringTable.GetString(654168), 0, 226, 0, "", 0, 0)
                ' Both combos take PD.FirstColumn + 23 as read at each call. SD(18) also passes
                ' 140 in the position where SD(17) passes 0.
                SD(18) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(654187), StringTable.GetString(654236), 621, 1482, 140, PD.FirstColumn + 23, 0, "", 0, 0, 0)
                SD(17) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(654255), StringTable.GetString(101062), 620, 1481, 0, PD.FirstColumn + 23, 0, "", 0, 0, 0)
                ' The array lists the SD indexes of every control built since the SD(211) heading,
                ' in build order: 213, 196, 19, 215, 23, 25, 24, then 217, 26, 27, 29, 18, 17. A
                ' control added to or removed from this group needs the same change here, or the
                ' list and the group will differ.
                PD.AddSequence(New Integer() {213, 196, 19, 215, 23, 25, 24, 217, 26, 27, 29, 18, 17})
                PD.Push(154, 110)
                SD(240) = PD.BuildHeadingPanel(StringTable.GetString(650969), 0, 0, 0)
                ' SD(14) passes 90 and no items, and SD(188) is a combo with 50 and 260. Every
                ' case with an SD(240) heading builds this same pair.
                SD(14) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 90, 0, 0, "", 0, 0, 0)
                SD(188) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(651000), StringTable.GetString(91640), 627, 413, 50, 0, 260, "", 0, 0, 0)
                SD(241) = PD.BuildHeadingPanel(StringTable.GetString(580485), 0, 0, 0)
                SD(15) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 90, 0, 0, "", 0, 0, 0)
                ' After SaveLevel the first seven lists are built. MarkLevel and RestoreLevel then
                ' come before SetLevels(340, 130, 110), which stands where SetYOffset stood in the
                ' check-box group, and the remaining six lists follow.
                PD.SaveLevel()
                ' All thirteen lists here share 132, 38 and 70. They differ only in text key and
                ' in the third argument, which is 1, 3, 4, 5 or 6.
                SD(46) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(36975), 1, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(47) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(634156), 1, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(48) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767618), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(41) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(602114), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(38) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767639), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(39) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654379), 4, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(63) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767648), 4, 132, 38, 70, 0, 0, "", 0, 0, 0)
                PD.MarkLevel()
                PD.RestoreLevel()
                PD.SetLevels(340, 130, 110)
                SD(40) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625837), 6, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(43) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654396), 6, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(44) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(629119), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(45) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654425), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(42) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(662718), 3, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(68) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767683), 3, 132, 38, 70, 0, 0, "", 0, 0, 0)
                ' SD(15), built just before SaveLevel, leads the sequence. The thirteen list slots
                ' follow in build order, fourteen entries in all.
                PD.AddSequence(New Integer() {15, 46, 47, 48, 41, 38, 39, 63, 40, 43, 44, 45, 42, 68})
                PD.Push(120, 110)
                ' Top0 to Top4 work out to 35, 45, 195, 345 and 495, each step after the first
                ' adding 150. This case reads Top2, Top3 and Top4, the last also as Top4 - 20 =
                ' 475.
                Top0 = 35
                Top1 = Top0 + 10
                Top2 = Top1 + 150
                Top3 = Top2 + 150
                Top4 = Top3 + 150
                SD(212) = PD.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                PD.SaveLevel()
                ' SavePosition pairs with the RestorePosition that follows ReturnToMark. The first
                ' plot group and the SD(74) block are built between them.
                PD.SavePosition()
                SD(77) = PD.BuildSubHeadingPanel(StringTable.GetString(654463), 400, 0, 0, 0)
                SD(37) = PD.BuildCheckBox(StringTable.GetString(654502), 1, 226, 0, "", 0, 0)
                ' Every plot command in this method passes SD itself and an index one higher than
                ' the slot that receives its result, here 179 for SD(178). Each such index in this
                ' method stays within the bounds set by ReDim.
                SD(178) = PD.ScatterPlotCommand(_PlotSubType.OneGroup, 179, SD, 0, 0, 1, 1)
                PD.MarkLevel()
                PD.RestoreLevel()
                ' With Top4 at 495 this offset is 475, which is 20 less than the Top4 used for
                ' SD(35) below.
                PD.SetYOffset(Top4 - 20)
                SD(74) = PD.BuildSubHeadingPanel(StringTable.GetString(650601), 160, 0, 0, 0)
                ' Both action commands pass CheckWidth, 140, in the fifth position. Their second
                ' arguments are 204 and 205.
                SD(75) = PD.ActionCommand(StringTable.GetString(650664), 204, 0, 0, CheckWidth, 0, 0)
                SD(76) = PD.ActionCommand(StringTable.GetString(650687), 205, 0, 0, CheckWidth, 0, 0)
                PD.ReturnToMark()
                PD.RestorePosition()
                SD(78) = PD.BuildSubHeadingPanel(StringTable.GetString(651554), 0, 0, 0, 0)
                ' After this SaveLevel four plot groups are built. The first uses no SetYOffset.
                ' Each of the other three is preceded by RestoreLevel and SetYOffset with Top2,
                ' Top3 or Top4, that is 195, 345 or 495, so one SaveLevel serves three
                ' RestoreLevel calls.
                PD.SaveLevel()
                SD(33) = PD.BuildCheckBox(StringTable.GetString(654543), 1, 226, 0, "", 0, 0)
                ' SD(243), SD(114) and SD(255) use _PlotSubType.ResidvsX, while SD(64) below uses
                ' ResidvsRow. Each plot command comes directly after its check box.
                SD(243) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 244, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top2)
                SD(32) = PD.BuildCheckBox(StringTable.GetString(593139), 1, 226, 0, "", 0, 0)
                SD(114) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 115, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top3)
                SD(34) = PD.BuildCheckBox(StringTable.GetString(593174), 1, 226, 0, "", 0, 0)
                SD(255) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 256, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top4)
                SD(35) = PD.BuildCheckBox(StringTable.GetString(593106), 1, 226, 0, "", 0, 0)
                SD(64) = PD.ScatterPlotCommand(_PlotSubType.ResidvsRow, 65, SD, 0, 0, 1, 1)
                ' No RestoreLevel or Push comes before this heading, unlike the plot groups above.
                ' SD(218) and SD(16) are therefore built straight after the Top4 group.
                SD(218) = PD.BuildHeadingPanel(StringTable.GetString(595343), 0, 0, 0)
                ' SD(16) passes 1703 here and in case 386, but 1702 in cases 384 and 383.
                SD(16) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654624), 0, 1703, 1480, 0, 0, 0, "", 0, 0, 0)
                PD.Push(125, 200)
                SD(278) = PD.BuildHeadingPanel(StringTable.GetString(580780), 0, 0, 0)
                ' OptionsText supplies the items for SD(50). Cases 389 and 386 use key 767714,
                ' cases 384 and 383 use key 769037, and case 382 uses key 651797 for its SD(260).
                OptionsText = StringTable.GetString(767714)
                SD(50) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580860), 0, 631, 1511, 0, 0, 0, OptionsText, 0, 0, 0)
                SD(51) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(580891), StringTable.GetString(575152), 1509, 0, 0, 0, "", 0, 0, 0)
                SD(279) = PD.BuildSubHeadingPanel(StringTable.GetString(580932), 0, 0, 0, 0)
                ' This SaveLevel opens the final run of ten check boxes, SD(52) to SD(60) plus
                ' SD(195), built out of slot order and each passing 0 and 1510. No RestoreLevel or
                ' AddSequence follows before the case ends.
                PD.SaveLevel()
                SD(52) = PD.BuildCheckBox(StringTable.GetString(767797), 0, 1510, 0, "", 0, 0)
                SD(53) = PD.BuildCheckBox(StringTable.GetString(767587), 0, 1510, 0, "", 0, 0)
                SD(59) = PD.BuildCheckBox(StringTable.GetString(767844), 0, 1510, 0, "", 0, 0)
                SD(60) = PD.BuildCheckBox(StringTable.GetString(767869), 0, 1510, 0, "", 0, 0)
                SD(54) = PD.BuildCheckBox(StringTable.GetString(767896), 0, 1510, 0, "", 0, 0)
                SD(58) = PD.BuildCheckBox(StringTable.GetString(654856), 0, 1510, 0, "", 0, 0)
                SD(55) = PD.BuildCheckBox(StringTable.GetString(648941), 0, 1510, 0, "", 0, 0)
                SD(56) = PD.BuildCheckBox(StringTable.GetString(648972), 0, 1510, 0, "", 0, 0)
                SD(57) = PD.BuildCheckBox(StringTable.GetString(767923), 0, 1510, 0, "", 0, 0)
                SD(195) = PD.BuildCheckBox(StringTable.GetString(414827), 0, 1510, 0, "", 0, 0)

            ' Case 386 follows case 389 closely. It differs in the SD(82) and SD(208) heading
            ' keys, in passing 808/807 and 810/809 with 420 to the variable text boxes, in the
            ' extra SD(69)/SD(61)/SD(62) block after the first lists, and in the key for check box
            ' SD(59).
            Case 386
                strTitle = StringTable.GetString(767071)
                intItems = 279
                ' The array again has 280 slots. The added SD(61), SD(62) and SD(69) all fall
                ' inside that bound.
                ReDim SD(intItems)
                PD.Push(110, 200, True)
                SD(202) = PD.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                SD(1) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(653625), StringTable.GetString(574821), 1487, 0, 0, 0, "", 0, 0, 0)
                SD(2) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(653650), StringTable.GetString(575152), 1489, 0, 0, 0, "", 0, 0, 0)
                SD(4) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(633837), StringTable.GetString(575152), 1491, 0, 0, 0, "", 0, 0, 0)
                SD(82) = PD.BuildHeadingPanel(StringTable.GetString(767980), 0, 0, 0)
                SD(3) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649403), StringTable.GetString(630534), 808, 3, 420, 0, 0, "", 0, 0)
                SD(98) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649428), StringTable.GetString(649461), 807, 3, 420, 0, 0, StringTable.GetString(653673), 0, 0)
                VarPart = StringTable.GetString(653696)
                VarList = StringTable.GetString(5586) & VarPart & StringTable.GetString(560517) & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart
                ListLeft = 143
                ListWidth = 168
                SD(204) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649628), 0, 1376, 214, 250, ListLeft, ListWidth, VarList, 0, 0, 0)
                SD(203) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649691), 0, 1377, 213, 160, ListLeft, ListWidth, "", 0, 0, 0)
                ' The extra block is a sub-heading, a list with its own items, and a combo built
                ' between EndScan and BeginScan at left 365 with 120 and 100. Case 383 builds the
                ' same list and combo under a heading panel stored in SD(60).
                SD(69) = PD.BuildSubHeadingPanel(StringTable.GetString(768047), 0, 0, 0, 0)
                SD(61) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768096), 0, 1700, 617, 200, 0, 0, StringTable.GetString(768123), 0, 0, 0)
                PD.EndScan()
                SD(62) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(768134), StringTable.GetString(28070), 1701, 618, 120, 365, 100, "", 0, 0, 0)
                PD.BeginScan()
                SD(83) = PD.BuildHeadingPanel(StringTable.GetString(767245), 0, 0, 0)
                SD(70) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649403), StringTable.GetString(630534), 810, 3, 420, 0, 0, "", 0, 0)
                SD(71) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649428), StringTable.GetString(649461), 809, 3, 420, 0, 0, StringTable.GetString(767328), 0, 0)
                VarPart = StringTable.GetString(767347)
                VarList = StringTable.GetString(5586) & VarPart & StringTable.GetString(560517) & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart
                ListLeft = 143
                ListWidth = 168
                SD(72) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649628), 0, 1376, 214, 250, ListLeft, ListWidth, VarList, 0, 0, 0)
                SD(73) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649691), 0, 1377, 213, 160, ListLeft, ListWidth, "", 0, 0, 0)
                PD.Push(140, 120, True)
                ' Heading key 768179 replaces the 767356 of case 389. The list and combo below are
                ' unchanged.
                SD(208) = PD.BuildHeadingPanel(StringTable.GetString(768179), 0, 0, 0)
                ItemPart = StringTable.GetString(653707)
                ItemList = ItemPart & ItemPart & ItemPart & ItemPart & ItemPart & StringTable.GetString(653730)
                SD(110) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649856), 0, 1371, 203, 150, 0, 60, ItemList, 0, 0, 0)
                PD.EndScan()
                SD(128) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(649869), StringTable.GetString(20296), 1373, 1523, 50, PD.FirstColumn + 320, 220, "", 0, 0, 0)
                ' ReportSettings.OutputStyle is read while BuildPage runs. SD holds the returned
                ' string, so a later change to the setting does not alter an array already built.
                If ReportSettings.OutputStyle = 0 Then
                    SD(66) = PD.ActionCommand(StringTable.GetString(131239), 409, 567, 0, 60, 0, 0)
                Else
                    SD(66) = PD.ActionCommand(StringTable.GetString(28140), 409, 567, 0, 60, 0, 0)
                End If
                PD.BeginScan()
                SD(148) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(649944), "", 1498, 9, 530, PD.FirstColumn, 60, "", 0, 0, 0, 1)
                SD(67) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(514687), "", 408, 9, 530, PD.FirstColumn, 60, "", 0, 0, 1, 1)
                SD(6) = PD.BuildCheckBox(StringTable.GetString(617884), 0, 218, 0, "", 0, 0)
                PD.EndScan()
                SD(191) = PD.ActionCommand(StringTable.GetString(649999), 200, 362, 0, 0, 0, 0)
                PD.BeginScan()
                SD(160) = PD.BuildHeadingPanel(StringTable.GetString(767405), 0, 0, 0)
                ItemPart = StringTable.GetString(767490)
                ItemList = ItemPart & ItemPart & ItemPart & ItemPart & ItemPart & StringTable.GetString(767513)
                SD(161) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649856), 0, 1371, 203, 150, 0, 60, ItemList, 0, 0, 0)
                PD.EndScan()
                SD(162) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(649869), StringTable.GetString(20296), 1373, 1523, 50, PD.FirstColumn + 320, 220, "", 0, 0, 0)
                If ReportSettings.OutputStyle = 0 Then
                    SD(163) = PD.ActionCommand(StringTable.GetString(131239), 409, 567, 0, 60, 0, 0)
                Else
                    SD(163) = PD.ActionCommand(StringTable.GetString(28140), 409, 567, 0, 60, 0, 0)
                End If
                PD.BeginScan()
                SD(164) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(649944), "", 1498, 9, 530, PD.FirstColumn, 60, "", 0, 0, 0, 1)
                SD(165) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(514687), "", 408, 9, 530, PD.FirstColumn, 60, "", 0, 0, 1, 1)
                SD(166) = PD.BuildCheckBox(StringTable.GetString(617884), 0, 218, 0, "", 0, 0)
                PD.EndScan()
                SD(167) = PD.ActionCommand(StringTable.GetString(649999), 200, 362, 0, 0, 0, 0)
                PD.BeginScan()
                PD.Push(140, 120, True)
                SD(210) = PD.BuildHeadingPanel(StringTable.GetString(604126), 0, 0, 0)
                SD(10) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(5768), 40, 16, 0, 0, 0, "", 0, 0, 0)
                SD(9) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(767546), StringTable.GetString(653849), 618, 1486, 0, 0, 0, "", 0, 0, 0)
                PD.Push(125, 110)
                SD(130) = PD.BuildHeadingPanel(StringTable.GetString(576102), 0, 0, 0)
                SD(5) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587516), StringTable.GetString(578556), 9, 142, 110, 0, 90, "", 0, 0, 0)
                HeadingWidth = 260
                SD(211) = PD.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                PD.SaveLevel()
                SD(213) = PD.BuildSubHeadingPanel(StringTable.GetString(642518), HeadingWidth, 0, 0, 0)
                SD(196) = PD.BuildCheckBox(StringTable.GetString(634084), 1, 226, 0, "", 0, 0)
                SD(19) = PD.BuildCheckBox(StringTable.GetString(107140), 0, 226, 0, "", 0, 0)
                SD(215) = PD.BuildSubHeadingPanel(StringTable.GetString(11508), HeadingWidth, 0, 0, 0)
                SD(23) = PD.BuildCheckBox(StringTable.GetString(609790), 1, 226, 0, "", 0, 0)
                SD(25) = PD.BuildCheckBox(StringTable.GetString(650234), 0, 931, 0, "", 0, 0)
                SD(24) = PD.BuildCheckBox(StringTable.GetString(653950), 0, 226, 0, "", 0, 0)
                PD.MarkLevel()
                PD.RestoreLevel()
                PD.SetYOffset(330)
                HeadingWidth = 290
                CheckWidth = 140
                SD(217) = PD.BuildSubHeadingPanel(StringTable.GetString(643001), HeadingWidth, 0, 0, 0)
                SD(26) = PD.BuildCheckBox(StringTable.GetString(13674), 0, 226, 0, "", 0, 0)
                SD(27) = PD.BuildCheckBox(StringTable.GetString(767587), 0, 226, 0, "", 0, 0)
                SD(29) = PD.BuildCheckBox(StringTable.GetString(654168), 0, 226, 0, "", 0, 0)
                SD(18) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(654187), StringTable.GetString(654236), 621, 1482, 140, PD.FirstColumn + 23, 0, "", 0, 0, 0)
                SD(17) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(654255), StringTable.GetString(101062), 620, 1481, 0, PD.FirstColumn + 23, 0, "", 0, 0, 0)
                ' The thirteen-entry order matches case 389, because this check-box group is built
                ' identically there.
                PD.AddSequence(New Integer() {213, 196, 19, 215, 23, 25, 24, 217, 26, 27, 29, 18, 17})
                PD.Push(154, 110)
                SD(240) = PD.BuildHeadingPanel(StringTable.GetString(650969), 0, 0, 0)
                SD(14) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 90, 0, 0, "", 0, 0, 0)
                SD(188) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(651000), StringTable.GetString(91640), 627, 413, 50, 0, 260, "", 0, 0, 0)
                SD(241) = PD.BuildHeadingPanel(StringTable.GetString(580485), 0, 0, 0)
                SD(15) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 90, 0, 0, "", 0, 0, 0)
                PD.SaveLevel()
                SD(46) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(36975), 1, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(47) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(634156), 1, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(48) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767618), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(41) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(602114), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(38) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767639), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(39) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654379), 4, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(63) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767648), 4, 132, 38, 70, 0, 0, "", 0, 0, 0)
                PD.MarkLevel()
                PD.RestoreLevel()
                PD.SetLevels(340, 130, 110)
                SD(40) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625837), 6, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(43) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654396), 6, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(44) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(629119), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(45) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654425), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(42) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(662718), 3, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(68) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767683), 3, 132, 38, 70, 0, 0, "", 0, 0, 0)
                PD.AddSequence(New Integer() {15, 46, 47, 48, 41, 38, 39, 63, 40, 43, 44, 45, 42, 68})
                PD.Push(120, 110)
                ' The same constants as case 389 give 35, 45, 195, 345 and 495. No Top value
                ' depends on PD, so every case that sets them gets these numbers.
                Top0 = 35
                Top1 = Top0 + 10
                Top2 = Top1 + 150
                Top3 = Top2 + 150
                Top4 = Top3 + 150
                SD(212) = PD.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                PD.SaveLevel()
                PD.SavePosition()
                SD(77) = PD.BuildSubHeadingPanel(StringTable.GetString(654463), 400, 0, 0, 0)
                SD(37) = PD.BuildCheckBox(StringTable.GetString(654502), 1, 226, 0, "", 0, 0)
                SD(178) = PD.ScatterPlotCommand(_PlotSubType.OneGroup, 179, SD, 0, 0, 1, 1)
                PD.MarkLevel()
                PD.RestoreLevel()
                PD.SetYOffset(Top4 - 20)
                SD(74) = PD.BuildSubHeadingPanel(StringTable.GetString(650601), 160, 0, 0, 0)
                SD(75) = PD.ActionCommand(StringTable.GetString(650664), 204, 0, 0, CheckWidth, 0, 0)
                SD(76) = PD.ActionCommand(StringTable.GetString(650687), 205, 0, 0, CheckWidth, 0, 0)
                PD.ReturnToMark()
                PD.RestorePosition()
                SD(78) = PD.BuildSubHeadingPanel(StringTable.GetString(651554), 0, 0, 0, 0)
                PD.SaveLevel()
                SD(33) = PD.BuildCheckBox(StringTable.GetString(654543), 1, 226, 0, "", 0, 0)
                SD(243) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 244, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top2)
                SD(32) = PD.BuildCheckBox(StringTable.GetString(593139), 1, 226, 0, "", 0, 0)
                SD(114) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 115, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top3)
                SD(34) = PD.BuildCheckBox(StringTable.GetString(593174), 1, 226, 0, "", 0, 0)
                SD(255) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 256, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top4)
                SD(35) = PD.BuildCheckBox(StringTable.GetString(593106), 1, 226, 0, "", 0, 0)
                SD(64) = PD.ScatterPlotCommand(_PlotSubType.ResidvsRow, 65, SD, 0, 0, 1, 1)
                SD(218) = PD.BuildHeadingPanel(StringTable.GetString(595343), 0, 0, 0)
                SD(16) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654624), 0, 1703, 1480, 0, 0, 0, "", 0, 0, 0)
                PD.Push(125, 200)
                SD(278) = PD.BuildHeadingPanel(StringTable.GetString(580780), 0, 0, 0)
                OptionsText = StringTable.GetString(767714)
                SD(50) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580860), 0, 631, 1511, 0, 0, 0, OptionsText, 0, 0, 0)
                SD(51) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(580891), StringTable.GetString(575152), 1509, 0, 0, 0, "", 0, 0, 0)
                SD(279) = PD.BuildSubHeadingPanel(StringTable.GetString(580932), 0, 0, 0, 0)
                PD.SaveLevel()
                SD(52) = PD.BuildCheckBox(StringTable.GetString(767797), 0, 1510, 0, "", 0, 0)
                SD(53) = PD.BuildCheckBox(StringTable.GetString(767587), 0, 1510, 0, "", 0, 0)
                ' Key 768248 here replaces the 767844 used for SD(59) in case 389. The other nine
                ' check boxes in this run match.
                SD(59) = PD.BuildCheckBox(StringTable.GetString(768248), 0, 1510, 0, "", 0, 0)
                SD(60) = PD.BuildCheckBox(StringTable.GetString(767869), 0, 1510, 0, "", 0, 0)
                SD(54) = PD.BuildCheckBox(StringTable.GetString(767896), 0, 1510, 0, "", 0, 0)
                SD(58) = PD.BuildCheckBox(StringTable.GetString(654856), 0, 1510, 0, "", 0, 0)
                SD(55) = PD.BuildCheckBox(StringTable.GetString(648941), 0, 1510, 0, "", 0, 0)
                SD(56) = PD.BuildCheckBox(StringTable.GetString(648972), 0, 1510, 0, "", 0, 0)
                SD(57) = PD.BuildCheckBox(StringTable.GetString(767923), 0, 1510, 0, "", 0, 0)
                SD(195) = PD.BuildCheckBox(StringTable.GetString(414827), 0, 1510, 0, "", 0, 0)

            ' Case 385 has no EndScan/BeginScan, no AddSequence and no ReportSettings branch. It
            ' builds: a heading with one single-variable box, three variable boxes and a check
            ' box; an eight-box check group; a list group; a plots group; and a last heading with
            ' two TextBoxSingleVarOutput_49 boxes.
            Case 385
                strTitle = StringTable.GetString(581048)
                ' intItems 293 gives 294 slots. SD(293), the last heading, is the highest slot
                ' written, so the bound is exactly tight.
                intItems = 293
                ReDim SD(intItems)
                ' Push(155, 390) opens the page with no Boolean, unlike the 110, 200, True used by
                ' cases 389, 386, 384 and 383.
                PD.Push(155, 390)
                SD(242) = PD.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                SD(1) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(768273), StringTable.GetString(574821), 619, 200, 0, 0, "", 0, 0, 0)
                ' These three variable boxes pass 620, 621 and 622 with 3 and 0, not the 460 or
                ' 420 of the other cases. They share key 574589 for their second text.
                SD(2) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(768312), StringTable.GetString(574589), 620, 3, 0, 0, 0, "", 0, 0)
                SD(3) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(768353), StringTable.GetString(574589), 621, 3, 0, 0, 0, "", 0, 0)
                SD(4) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(768396), StringTable.GetString(574589), 622, 3, 0, 0, 0, "", 0, 0)
                SD(5) = PD.BuildCheckBox(StringTable.GetString(617884), 0, 218, 0, "", 0, 0)
                PD.Push(180, 100)
                SD(248) = PD.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                ' No MarkLevel or RestoreLevel follows this SaveLevel. The eight check boxes run
                ' straight on into the SD(250) heading, and the next SaveLevel comes in the plots
                ' section.
                PD.SaveLevel()
                SD(213) = PD.BuildCheckBox(StringTable.GetString(634084), 1, 226, 0, "", 0, 0)
                SD(212) = PD.BuildCheckBox(StringTable.GetString(201097), 1, 226, 0, "", 0, 0)
                SD(215) = PD.BuildCheckBox(StringTable.GetString(768439), 1, 226, 0, "", 0, 0)
                ' Three of these check boxes pass 931 instead of 226 as their third argument:
                ' SD(223), SD(225) and SD(226).
                SD(223) = PD.BuildCheckBox(StringTable.GetString(601885), 0, 931, 0, "", 0, 0)
                SD(225) = PD.BuildCheckBox(StringTable.GetString(768508), 1, 931, 0, "", 0, 0)
                SD(226) = PD.BuildCheckBox(StringTable.GetString(768605), 1, 931, 0, "", 0, 0)
                SD(216) = PD.BuildCheckBox(StringTable.GetString(200858), 1, 226, 0, "", 0, 0)
                SD(222) = PD.BuildCheckBox(StringTable.GetString(625780), 0, 226, 0, "", 0, 0)
                SD(250) = PD.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                SD(211) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                SD(210) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                SD(251) = PD.BuildSubHeadingPanel(StringTable.GetString(580485), 0, 0, 0, 0)
                ' The nine lists after the sub-heading share 244 and 901 and pass 0 in each later
                ' position. They differ in key and in the third argument, which is 4 or 5.
                SD(190) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(411188), 4, 244, 901, 0, 0, 0, "", 0, 0, 0)
                SD(195) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(411081), 4, 244, 901, 0, 0, 0, "", 0, 0, 0)
                SD(191) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768684), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                SD(192) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768723), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                SD(193) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768754), 4, 244, 901, 0, 0, 0, "", 0, 0, 0)
                SD(194) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768779), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                SD(196) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768796), 4, 244, 901, 0, 0, 0, "", 0, 0, 0)
                SD(197) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(650404), 5, 244, 901, 0, 0, 0, "", 0, 0, 0)
                SD(198) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768843), 4, 244, 901, 0, 0, 0, "", 0, 0, 0)
                PD.Push(110, 110)
                SD(249) = PD.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                ' A scatter plot and a histogram are built between SaveLevel and RestoreLevel.
                ' After RestoreLevel and SetYOffset(328), a second scatter plot and a probability
                ' plot follow, each directly after its check box.
                PD.SaveLevel()
                SD(233) = PD.BuildCheckBox(StringTable.GetString(593139), 0, 226, 0, "", 0, 0)
                SD(124) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 125, SD, 0, 0, 1, 1)
                SD(232) = PD.BuildCheckBox(StringTable.GetString(39112), 1, 226, 0, "", 0, 0)
                ' HistogramCommand takes the subtype, the next index 255, SD, and one more value:
                ' 0 here, while case 382 passes Top1 there.
                SD(254) = PD.HistogramCommand(_HistoPlotSubType.Regular, 255, SD, 0)
                PD.RestoreLevel()
                PD.SetYOffset(328)
                SD(234) = PD.BuildCheckBox(StringTable.GetString(625991), 0, 226, 0, "", 0, 0)
                SD(24) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 25, SD, 0, 0, 1, 1)
                SD(231) = PD.BuildCheckBox(StringTable.GetString(366437), 1, 226, 0, "", 0, 0)
                ' ProbabilityPlotCommand takes 259, one past its own slot 258, then SD and two
                ' zeros. Case 382 passes Top2 as the first of these.
                SD(258) = PD.ProbabilityPlotCommand(_ProbPlotSubType.ManyGroups, 259, SD, 0, 0)
                PD.Push(115, 200)
                SD(293) = PD.BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
                ' Both output boxes pass 227 and share key 575152 for their second text, so only
                ' their first keys differ.
                SD(182) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(602079), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
                SD(183) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(602114), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)

            ' Case 384 shares title key 653498 with case 383 and most of its structure with case
            ' 389. It adds a list-and-combo block under SD(207), the check boxes SD(20), SD(30),
            ' SD(31), SD(21), SD(197) and SD(198), and the lists SD(49) and SD(107). It has a
            ' single repeated block instead of two.
            Case 384
                strTitle = StringTable.GetString(653498)
                intItems = 279
                ReDim SD(intItems)
                PD.Push(110, 200, True)
                SD(202) = PD.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                SD(1) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(653625), StringTable.GetString(574821), 1487, 0, 0, 0, "", 0, 0, 0)
                SD(2) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(653650), StringTable.GetString(575152), 1489, 0, 0, 0, "", 0, 0, 0)
                ' This variable-box pair passes 220 and 219. SD(4) is built after the two lists
                ' here, whereas case 389 builds it before its variable boxes.
                SD(3) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649403), StringTable.GetString(630534), 220, 3, 460, 0, 0, "", 0, 0)
                SD(98) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649428), StringTable.GetString(649461), 219, 3, 460, 0, 0, StringTable.GetString(653673), 0, 0)
                VarPart = StringTable.GetString(653696)
                VarList = StringTable.GetString(5586) & VarPart & StringTable.GetString(560517) & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart
                ListLeft = 143
                ListWidth = 168
                SD(204) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649628), 0, 1376, 214, 250, ListLeft, ListWidth, VarList, 0, 0, 0)
                SD(203) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649691), 0, 1377, 213, 160, ListLeft, ListWidth, "", 0, 0, 0)
                SD(4) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(633837), StringTable.GetString(575152), 1491, 0, 0, 0, "", 0, 0, 0)
                ' Two heading panels, SD(81) and then SD(208), are built back to back with no
                ' control between them.
                SD(81) = PD.BuildHeadingPanel(StringTable.GetString(653185), 0, 0, 0)
                SD(208) = PD.BuildHeadingPanel(StringTable.GetString(649771), 0, 0, 0)
                ItemPart = StringTable.GetString(653707)
                ItemList = ItemPart & ItemPart & ItemPart & ItemPart & ItemPart & StringTable.GetString(653730)
                SD(110) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649856), 0, 1371, 203, 150, 0, 60, ItemList, 0, 0, 0)
                PD.EndScan()
                SD(128) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(649869), StringTable.GetString(20296), 1373, 1523, 50, PD.FirstColumn + 320, 220, "", 0, 0, 0)
                If ReportSettings.OutputStyle = 0 Then
                    SD(66) = PD.ActionCommand(StringTable.GetString(131239), 409, 567, 0, 60, 0, 0)
                Else
                    SD(66) = PD.ActionCommand(StringTable.GetString(28140), 409, 567, 0, 60, 0, 0)
                End If
                PD.BeginScan()
                SD(148) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(649944), "", 1498, 9, 530, PD.FirstColumn, 60, "", 0, 0, 0, 1)
                SD(67) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(514687), "", 408, 9, 530, PD.FirstColumn, 60, "", 0, 0, 1, 1)
                SD(6) = PD.BuildCheckBox(StringTable.GetString(617884), 0, 218, 0, "", 0, 0)
                PD.EndScan()
                SD(191) = PD.ActionCommand(StringTable.GetString(649999), 200, 362, 0, 0, 0, 0)
                PD.BeginScan()
                SD(207) = PD.BuildHeadingPanel(StringTable.GetString(646720), 0, 0, 0)
                ' SD(11) takes its items from key 653759, and SD(12) is a combo with 60 and 274.
                ' Case 381 builds the same pair as SD(211) and SD(212), with 1485 and 1512 in
                ' place of 1483 and 237 and a different item key.
                SD(11) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(606133), 0, 622, 1483, 250, 0, 110, StringTable.GetString(653759), 0, 0, 0)
                SD(12) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(653401), StringTable.GetString(28073), 1374, 237, 60, 0, 274, "", 0, 0, 0)
                PD.Push(140, 120, True)
                SD(210) = PD.BuildHeadingPanel(StringTable.GetString(604126), 0, 0, 0)
                ' This combo uses key 91645 for its second text, where cases 389 and 386 use 5768.
                SD(10) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(91645), 40, 16, 0, 0, 0, "", 0, 0, 0)
                SD(9) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(767546), StringTable.GetString(653849), 618, 1486, 0, 0, 0, "", 0, 0, 0)
                PD.Push(125, 110)
                SD(130) = PD.BuildHeadingPanel(StringTable.GetString(576102), 0, 0, 0)
                ' The last numeric argument of this combo is 0 here, 90 in cases 389 and 386, and
                ' 85 in case 383.
                SD(5) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587516), StringTable.GetString(578556), 9, 142, 110, 0, 0, "", 0, 0, 0)
                HeadingWidth = 260
                SD(211) = PD.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                PD.SaveLevel()
                ' The first column here has four sub-headings, SD(213), SD(214), SD(215) and
                ' SD(216), before MarkLevel. The second column below is the same SD(217) group as
                ' in case 389.
                SD(213) = PD.BuildSubHeadingPanel(StringTable.GetString(642518), HeadingWidth, 0, 0, 0)
                SD(196) = PD.BuildCheckBox(StringTable.GetString(634084), 1, 226, 0, "", 0, 0)
                SD(20) = PD.BuildCheckBox(StringTable.GetString(601858), 1, 226, 0, "", 0, 0)
                SD(19) = PD.BuildCheckBox(StringTable.GetString(107140), 0, 226, 0, "", 0, 0)
                SD(214) = PD.BuildSubHeadingPanel(StringTable.GetString(646720), HeadingWidth, 0, 0, 0)
                SD(30) = PD.BuildCheckBox(StringTable.GetString(646978), 1, 226, 0, "", 0, 0)
                SD(31) = PD.BuildCheckBox(StringTable.GetString(647007), 1, 226, 0, "", 0, 0)
                SD(215) = PD.BuildSubHeadingPanel(StringTable.GetString(11508), HeadingWidth, 0, 0, 0)
                SD(23) = PD.BuildCheckBox(StringTable.GetString(609790), 1, 226, 0, "", 0, 0)
                SD(25) = PD.BuildCheckBox(StringTable.GetString(650234), 0, 931, 0, "", 0, 0)
                SD(24) = PD.BuildCheckBox(StringTable.GetString(653950), 0, 226, 0, "", 0, 0)
                SD(216) = PD.BuildSubHeadingPanel(StringTable.GetString(653985), HeadingWidth, 0, 0, 0)
                SD(21) = PD.BuildCheckBox(StringTable.GetString(768880), 1, 226, 0, "", 0, 0)
                SD(197) = PD.BuildCheckBox(StringTable.GetString(654051), 1, 226, 0, "", 0, 0)
                SD(198) = PD.BuildCheckBox(StringTable.GetString(654092), 1, 226, 0, "", 0, 0)
                PD.MarkLevel()
                PD.RestoreLevel()
                PD.SetYOffset(330)
                HeadingWidth = 290
                CheckWidth = 140
                SD(217) = PD.BuildSubHeadingPanel(StringTable.GetString(643001), HeadingWidth, 0, 0, 0)
                SD(26) = PD.BuildCheckBox(StringTable.GetString(13674), 0, 226, 0, "", 0, 0)
                SD(27) = PD.BuildCheckBox(StringTable.GetString(767587), 0, 226, 0, "", 0, 0)
                SD(29) = PD.BuildCheckBox(StringTable.GetString(654168), 0, 226, 0, "", 0, 0)
                SD(18) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(654187), StringTable.GetString(654236), 621, 1482, 140, PD.FirstColumn + 23, 0, "", 0, 0, 0)
                SD(17) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(654255), StringTable.GetString(101062), 620, 1481, 0, PD.FirstColumn + 23, 0, "", 0, 0, 0)
                ' Twenty-one entries: the four first-column sub-headings with their check boxes,
                ' then SD(217) and its five controls, again in build order.
                PD.AddSequence(New Integer() {213, 196, 20, 19, 214, 30, 31, 215, 23, 25, 24, 216, 21, 197, 198, 217, 26, 27, 29, 18, 17})
                PD.Push(154, 110)
                SD(240) = PD.BuildHeadingPanel(StringTable.GetString(650969), 0, 0, 0)
                SD(14) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 90, 0, 0, "", 0, 0, 0)
                SD(188) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(651000), StringTable.GetString(91640), 627, 413, 50, 0, 260, "", 0, 0, 0)
                SD(241) = PD.BuildHeadingPanel(StringTable.GetString(580485), 0, 0, 0)
                SD(15) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 90, 0, 0, "", 0, 0, 0)
                PD.SaveLevel()
                SD(46) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(36975), 1, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(47) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(634156), 1, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(48) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767618), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(41) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(602114), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                ' SD(49) in this run and SD(107) in the second run are the lists this case adds to
                ' the case 389 set. The sequence below lists them in their built positions,
                ' sixteen entries in all.
                SD(49) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768959), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(38) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768978), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(39) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654379), 4, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(63) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768997), 4, 132, 38, 70, 0, 0, "", 0, 0, 0)
                PD.MarkLevel()
                PD.RestoreLevel()
                PD.SetLevels(340, 130, 110)
                SD(40) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625837), 6, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(43) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654396), 6, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(44) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(629119), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(45) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654425), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(107) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654456), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(42) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(769020), 3, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(68) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767683), 3, 132, 38, 70, 0, 0, "", 0, 0, 0)
                PD.AddSequence(New Integer() {15, 46, 47, 48, 41, 49, 38, 39, 63, 40, 43, 44, 45, 107, 42, 68})
                PD.Push(120, 110)
                Top0 = 35
                Top1 = Top0 + 10
                Top2 = Top1 + 150
                Top3 = Top2 + 150
                Top4 = Top3 + 150
                SD(212) = PD.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                PD.SaveLevel()
                PD.SavePosition()
                SD(77) = PD.BuildSubHeadingPanel(StringTable.GetString(654463), 400, 0, 0, 0)
                SD(37) = PD.BuildCheckBox(StringTable.GetString(654502), 1, 226, 0, "", 0, 0)
                SD(178) = PD.ScatterPlotCommand(_PlotSubType.OneGroup, 179, SD, 0, 0, 1, 1)
                PD.MarkLevel()
                PD.RestoreLevel()
                PD.SetYOffset(Top4 - 20)
                SD(74) = PD.BuildSubHeadingPanel(StringTable.GetString(650601), 160, 0, 0, 0)
                SD(75) = PD.ActionCommand(StringTable.GetString(650664), 204, 0, 0, CheckWidth, 0, 0)
                SD(76) = PD.ActionCommand(StringTable.GetString(650687), 205, 0, 0, CheckWidth, 0, 0)
                PD.ReturnToMark()
                PD.RestorePosition()
                SD(78) = PD.BuildSubHeadingPanel(StringTable.GetString(651554), 0, 0, 0, 0)
                PD.SaveLevel()
                SD(33) = PD.BuildCheckBox(StringTable.GetString(654543), 1, 226, 0, "", 0, 0)
                SD(243) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 244, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top2)
                SD(32) = PD.BuildCheckBox(StringTable.GetString(593139), 1, 226, 0, "", 0, 0)
                SD(114) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 115, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top3)
                SD(34) = PD.BuildCheckBox(StringTable.GetString(593174), 1, 226, 0, "", 0, 0)
                SD(255) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 256, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top4)
                SD(35) = PD.BuildCheckBox(StringTable.GetString(593106), 1, 226, 0, "", 0, 0)
                SD(64) = PD.ScatterPlotCommand(_PlotSubType.ResidvsRow, 65, SD, 0, 0, 1, 1)
                SD(218) = PD.BuildHeadingPanel(StringTable.GetString(595343), 0, 0, 0)
                SD(16) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654624), 0, 1702, 1480, 0, 0, 0, "", 0, 0, 0)
                PD.Push(125, 200)
                SD(278) = PD.BuildHeadingPanel(StringTable.GetString(580780), 0, 0, 0)
                OptionsText = StringTable.GetString(769037)
                SD(50) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580860), 0, 631, 1511, 0, 0, 0, OptionsText, 0, 0, 0)
                SD(51) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(580891), StringTable.GetString(575152), 1509, 0, 0, 0, "", 0, 0, 0)
                SD(279) = PD.BuildSubHeadingPanel(StringTable.GetString(580932), 0, 0, 0, 0)
                PD.SaveLevel()
                ' These nine check boxes differ from cases 389 and 386 in keys and in order. Here
                ' SD(52) to SD(59) run in slot order, then SD(195).
                SD(52) = PD.BuildCheckBox(StringTable.GetString(654762), 0, 1510, 0, "", 0, 0)
                SD(53) = PD.BuildCheckBox(StringTable.GetString(767587), 0, 1510, 0, "", 0, 0)
                SD(54) = PD.BuildCheckBox(StringTable.GetString(13674), 0, 1510, 0, "", 0, 0)
                SD(55) = PD.BuildCheckBox(StringTable.GetString(648941), 0, 1510, 0, "", 0, 0)
                SD(56) = PD.BuildCheckBox(StringTable.GetString(648972), 0, 1510, 0, "", 0, 0)
                SD(57) = PD.BuildCheckBox(StringTable.GetString(654797), 0, 1510, 0, "", 0, 0)
                SD(58) = PD.BuildCheckBox(StringTable.GetString(654856), 0, 1510, 0, "", 0, 0)
                SD(59) = PD.BuildCheckBox(StringTable.GetString(769114), 0, 1510, 0, "", 0, 0)
                SD(195) = PD.BuildCheckBox(StringTable.GetString(414827), 0, 1510, 0, "", 0, 0)

            ' Case 383 matches case 384 apart from the SD(60)/SD(61)/SD(62) block after SD(4) and
            ' the 85 passed to the SD(5) combo.
            Case 383
                strTitle = StringTable.GetString(653498)
                intItems = 279
                ReDim SD(intItems)
                PD.Push(110, 200, True)
                SD(202) = PD.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                SD(1) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(653625), StringTable.GetString(574821), 1487, 0, 0, 0, "", 0, 0, 0)
                SD(2) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(653650), StringTable.GetString(575152), 1489, 0, 0, 0, "", 0, 0, 0)
                SD(3) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649403), StringTable.GetString(630534), 220, 3, 460, 0, 0, "", 0, 0)
                SD(98) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649428), StringTable.GetString(649461), 219, 3, 460, 0, 0, StringTable.GetString(653673), 0, 0)
                VarPart = StringTable.GetString(653696)
                VarList = StringTable.GetString(5586) & VarPart & StringTable.GetString(560517) & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart
                ListLeft = 143
                ListWidth = 168
                SD(204) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649628), 0, 1376, 214, 250, ListLeft, ListWidth, VarList, 0, 0, 0)
                SD(203) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649691), 0, 1377, 213, 160, ListLeft, ListWidth, "", 0, 0, 0)
                SD(4) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(633837), StringTable.GetString(575152), 1491, 0, 0, 0, "", 0, 0, 0)
                ' Slot 60 here holds a heading panel built from key 768047. Case 386 builds the
                ' same text as the sub-heading SD(69), so the same list and combo sit under
                ' different slot numbers in the two cases.
                SD(60) = PD.BuildHeadingPanel(StringTable.GetString(768047), 0, 0, 0)
                SD(61) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768096), 0, 1700, 617, 200, 0, 0, StringTable.GetString(768123), 0, 0, 0)
                PD.EndScan()
                ' The combo's left of 365 is a fixed number, not derived from PD.FirstColumn as
                ' the SD(128) combo's left is.
                SD(62) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(768134), StringTable.GetString(28070), 1701, 618, 120, 365, 100, "", 0, 0, 0)
                PD.BeginScan()
                SD(81) = PD.BuildHeadingPanel(StringTable.GetString(653185), 0, 0, 0)
                SD(208) = PD.BuildHeadingPanel(StringTable.GetString(649771), 0, 0, 0)
                ItemPart = StringTable.GetString(653707)
                ItemList = ItemPart & ItemPart & ItemPart & ItemPart & ItemPart & StringTable.GetString(653730)
                SD(110) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649856), 0, 1371, 203, 150, 0, 60, ItemList, 0, 0, 0)
                PD.EndScan()
                SD(128) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(649869), StringTable.GetString(20296), 1373, 1523, 50, PD.FirstColumn + 320, 220, "", 0, 0, 0)
                If ReportSettings.OutputStyle = 0 Then
                    SD(66) = PD.ActionCommand(StringTable.GetString(131239), 409, 567, 0, 60, 0, 0)
                Else
                    SD(66) = PD.ActionCommand(StringTable.GetString(28140), 409, 567, 0, 60, 0, 0)
                End If
                PD.BeginScan()
                SD(148) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(649944), "", 1498, 9, 530, PD.FirstColumn, 60, "", 0, 0, 0, 1)
                SD(67) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(514687), "", 408, 9, 530, PD.FirstColumn, 60, "", 0, 0, 1, 1)
                SD(6) = PD.BuildCheckBox(StringTable.GetString(617884), 0, 218, 0, "", 0, 0)
                PD.EndScan()
                SD(191) = PD.ActionCommand(StringTable.GetString(649999), 200, 362, 0, 0, 0, 0)
                PD.BeginScan()
                SD(207) = PD.BuildHeadingPanel(StringTable.GetString(646720), 0, 0, 0)
                SD(11) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(606133), 0, 622, 1483, 250, 0, 110, StringTable.GetString(653759), 0, 0, 0)
                SD(12) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(653401), StringTable.GetString(28073), 1374, 237, 60, 0, 274, "", 0, 0, 0)
                PD.Push(140, 120, True)
                SD(210) = PD.BuildHeadingPanel(StringTable.GetString(604126), 0, 0, 0)
                SD(10) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(91645), 40, 16, 0, 0, 0, "", 0, 0, 0)
                SD(9) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(767546), StringTable.GetString(653849), 618, 1486, 0, 0, 0, "", 0, 0, 0)
                PD.Push(125, 110)
                SD(130) = PD.BuildHeadingPanel(StringTable.GetString(576102), 0, 0, 0)
                SD(5) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587516), StringTable.GetString(578556), 9, 142, 110, 0, 85, "", 0, 0, 0)
                HeadingWidth = 260
                SD(211) = PD.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                PD.SaveLevel()
                SD(213) = PD.BuildSubHeadingPanel(StringTable.GetString(642518), HeadingWidth, 0, 0, 0)
                SD(196) = PD.BuildCheckBox(StringTable.GetString(634084), 1, 226, 0, "", 0, 0)
                SD(20) = PD.BuildCheckBox(StringTable.GetString(601858), 1, 226, 0, "", 0, 0)
                SD(19) = PD.BuildCheckBox(StringTable.GetString(107140), 0, 226, 0, "", 0, 0)
                SD(214) = PD.BuildSubHeadingPanel(StringTable.GetString(646720), HeadingWidth, 0, 0, 0)
                SD(30) = PD.BuildCheckBox(StringTable.GetString(646978), 1, 226, 0, "", 0, 0)
                SD(31) = PD.BuildCheckBox(StringTable.GetString(647007), 1, 226, 0, "", 0, 0)
                SD(215) = PD.BuildSubHeadingPanel(StringTable.GetString(11508), HeadingWidth, 0, 0, 0)
                SD(23) = PD.BuildCheckBox(StringTable.GetString(609790), 1, 226, 0, "", 0, 0)
                SD(25) = PD.BuildCheckBox(StringTable.GetString(650234), 0, 931, 0, "", 0, 0)
                SD(24) = PD.BuildCheckBox(StringTable.GetString(653950), 0, 226, 0, "", 0, 0)
                SD(216) = PD.BuildSubHeadingPanel(StringTable.GetString(653985), HeadingWidth, 0, 0, 0)
                SD(21) = PD.BuildCheckBox(StringTable.GetString(768880), 1, 226, 0, "", 0, 0)
                SD(197) = PD.BuildCheckBox(StringTable.GetString(654051), 1, 226, 0, "", 0, 0)
                SD(198) = PD.BuildCheckBox(StringTable.GetString(654092), 1, 226, 0, "", 0, 0)
                PD.MarkLevel()
                PD.RestoreLevel()
                PD.SetYOffset(330)
                HeadingWidth = 290
                CheckWidth = 140
                SD(217) = PD.BuildSubHeadingPanel(StringTable.GetString(643001), HeadingWidth, 0, 0, 0)
                SD(26) = PD.BuildCheckBox(StringTable.GetString(13674), 0, 226, 0, "", 0, 0)
                SD(27) = PD.BuildCheckBox(StringTable.GetString(767587), 0, 226, 0, "", 0, 0)
                SD(29) = PD.BuildCheckBox(StringTable.GetString(654168), 0, 226, 0, "", 0, 0)
                SD(18) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(654187), StringTable.GetString(654236), 621, 1482, 140, PD.FirstColumn + 23, 0, "", 0, 0, 0)
                SD(17) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(654255), StringTable.GetString(101062), 620, 1481, 0, PD.FirstColumn + 23, 0, "", 0, 0, 0)
                ' The order matches case 384, since the first-column group and its controls are
                ' built identically there.
                PD.AddSequence(New Integer() {213, 196, 20, 19, 214, 30, 31, 215, 23, 25, 24, 216, 21, 197, 198, 217, 26, 27, 29, 18, 17})
                PD.Push(154, 110)
                SD(240) = PD.BuildHeadingPanel(StringTable.GetString(650969), 0, 0, 0)
                SD(14) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 90, 0, 0, "", 0, 0, 0)
                SD(188) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(651000), StringTable.GetString(91640), 627, 413, 50, 0, 260, "", 0, 0, 0)
                SD(241) = PD.BuildHeadingPanel(StringTable.GetString(580485), 0, 0, 0)
                SD(15) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 90, 0, 0, "", 0, 0, 0)
                PD.SaveLevel()
                SD(46) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(36975), 1, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(47) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(634156), 1, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(48) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767618), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(41) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(602114), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(49) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768959), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(38) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768978), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(39) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654379), 4, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(63) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768997), 4, 132, 38, 70, 0, 0, "", 0, 0, 0)
                PD.MarkLevel()
                PD.RestoreLevel()
                PD.SetLevels(340, 130, 110)
                SD(40) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625837), 6, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(43) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654396), 6, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(44) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(629119), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(45) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654425), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(107) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654456), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(42) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(769020), 3, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(68) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(767683), 3, 132, 38, 70, 0, 0, "", 0, 0, 0)
                PD.AddSequence(New Integer() {15, 46, 47, 48, 41, 49, 38, 39, 63, 40, 43, 44, 45, 107, 42, 68})
                PD.Push(120, 110)
                Top0 = 35
                Top1 = Top0 + 10
                Top2 = Top1 + 150
                Top3 = Top2 + 150
                Top4 = Top3 + 150
                SD(212) = PD.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                PD.SaveLevel()
                PD.SavePosition()
                SD(77) = PD.BuildSubHeadingPanel(StringTable.GetString(654463), 400, 0, 0, 0)
                SD(37) = PD.BuildCheckBox(StringTable.GetString(654502), 1, 226, 0, "", 0, 0)
                SD(178) = PD.ScatterPlotCommand(_PlotSubType.OneGroup, 179, SD, 0, 0, 1, 1)
                PD.MarkLevel()
                PD.RestoreLevel()
                ' Top4 - 20 is 475 here as in cases 389, 386 and 384, so the SD(74) block starts
                ' at the same offset in all four.
                PD.SetYOffset(Top4 - 20)
                SD(74) = PD.BuildSubHeadingPanel(StringTable.GetString(650601), 160, 0, 0, 0)
                SD(75) = PD.ActionCommand(StringTable.GetString(650664), 204, 0, 0, CheckWidth, 0, 0)
                SD(76) = PD.ActionCommand(StringTable.GetString(650687), 205, 0, 0, CheckWidth, 0, 0)
                PD.ReturnToMark()
                PD.RestorePosition()
                SD(78) = PD.BuildSubHeadingPanel(StringTable.GetString(651554), 0, 0, 0, 0)
                PD.SaveLevel()
                SD(33) = PD.BuildCheckBox(StringTable.GetString(654543), 1, 226, 0, "", 0, 0)
                SD(243) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 244, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top2)
                SD(32) = PD.BuildCheckBox(StringTable.GetString(593139), 1, 226, 0, "", 0, 0)
                SD(114) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 115, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top3)
                SD(34) = PD.BuildCheckBox(StringTable.GetString(593174), 1, 226, 0, "", 0, 0)
                SD(255) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 256, SD, 0, 0, 1, 1)
                PD.RestoreLevel()
                PD.SetYOffset(Top4)
                SD(35) = PD.BuildCheckBox(StringTable.GetString(593106), 1, 226, 0, "", 0, 0)
                SD(64) = PD.ScatterPlotCommand(_PlotSubType.ResidvsRow, 65, SD, 0, 0, 1, 1)
                SD(218) = PD.BuildHeadingPanel(StringTable.GetString(595343), 0, 0, 0)
                SD(16) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654624), 0, 1702, 1480, 0, 0, 0, "", 0, 0, 0)
                PD.Push(125, 200)
                SD(278) = PD.BuildHeadingPanel(StringTable.GetString(580780), 0, 0, 0)
                OptionsText = StringTable.GetString(769037)
                SD(50) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580860), 0, 631, 1511, 0, 0, 0, OptionsText, 0, 0, 0)
                SD(51) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(580891), StringTable.GetString(575152), 1509, 0, 0, 0, "", 0, 0, 0)
                SD(279) = PD.BuildSubHeadingPanel(StringTable.GetString(580932), 0, 0, 0, 0)
                PD.SaveLevel()
                SD(52) = PD.BuildCheckBox(StringTable.GetString(654762), 0, 1510, 0, "", 0, 0)
                SD(53) = PD.BuildCheckBox(StringTable.GetString(767587), 0, 1510, 0, "", 0, 0)
                SD(54) = PD.BuildCheckBox(StringTable.GetString(13674), 0, 1510, 0, "", 0, 0)
                SD(55) = PD.BuildCheckBox(StringTable.GetString(648941), 0, 1510, 0, "", 0, 0)
                SD(56) = PD.BuildCheckBox(StringTable.GetString(648972), 0, 1510, 0, "", 0, 0)
                SD(57) = PD.BuildCheckBox(StringTable.GetString(654797), 0, 1510, 0, "", 0, 0)
                SD(58) = PD.BuildCheckBox(StringTable.GetString(654856), 0, 1510, 0, "", 0, 0)
                SD(59) = PD.BuildCheckBox(StringTable.GetString(769114), 0, 1510, 0, "", 0, 0)
                SD(195) = PD.BuildCheckBox(StringTable.GetString(414827), 0, 1510, 0, "", 0, 0)

            ' Case 382 passes explicit Top values to its plots instead of using SetYOffset between
            ' them. It gives nearly every check box its own third argument (370, 371, 372 and so
            ' on), and it ends by setting PD.FirstColumn and calling RestoreLevel.
            Case 382
                strTitle = StringTable.GetString(579284)
                ' The array has 361 slots, 0 to 360. The highest slot written is SD(355), the
                ' second-column sub-heading, and the plot commands' paired indexes reach 342.
                intItems = 360
                ReDim SD(intItems)
                ' Push takes False here, and -2 and -4 as its third argument further down, where
                ' other cases pass True or nothing.
                PD.Push(65, 460, False)
                SD(6) = PD.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                SD(204) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(36975), StringTable.GetString(574821), 615, 200, 0, 0, "", 0, 0, 0)
                SD(205) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(769151), StringTable.GetString(574589), 616, 3, 0, 0, 0, "", 0, 0)
                PD.Push(224, 300, -2)
                SD(347) = PD.BuildHeadingPanel(StringTable.GetString(650078), 0, 0, 0)
                ' ComboWidth 90 and ComboHeight 130 are passed to all three combos, so the three
                ' change together when either value changes.
                ComboWidth = 90
                ComboHeight = 130
                SD(207) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(650135), StringTable.GetString(578556), 9, 411, ComboWidth, 0, ComboHeight, "", 0, 0, 0)
                SD(100) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(633633), StringTable.GetString(579946), 9, 1552, ComboWidth, 0, ComboHeight, "", 0, 0, 0)
                SD(28) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(584679), StringTable.GetString(5748), 1602, 412, ComboWidth, 0, ComboHeight, "", 0, 0, 0)
                PD.EndScan()
                ' The label's left is PD.FirstColumn + ComboWidth + ComboHeight + 2, that is
                ' PD.FirstColumn + 222. With PD.FirstColumn at 10 it would be 232, and changing
                ' either combo value moves this label.
                SD(29) = PD.BuildLabel(StringTable.GetString(29085), PD.FirstColumn + ComboWidth + ComboHeight + 2, 0, 0, 0)
                PD.BeginScan()
                SD(325) = PD.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                ' HeadingWidth 300 is used by the first-column sub-headings and becomes 265 for
                ' SD(355).
                HeadingWidth = 300
                SpareWidth = 140
                ' With ColumnStep 143, Column1 is PD.FirstColumn + 156, Column2 is PD.FirstColumn
                ' + 299 and Column3 is PD.FirstColumn + 442, each using PD.FirstColumn as read
                ' here. Column4 is taken after SD(348) is built, as PD.FirstColumn + 10.
                ColumnStep = 143
                Column1 = PD.FirstColumn + ColumnStep + 13
                Column2 = Column1 + ColumnStep
                Column3 = Column2 + ColumnStep
                PD.SaveLevel()
                SD(348) = PD.BuildSubHeadingPanel(StringTable.GetString(642518), HeadingWidth, 0, 0, 0)
                Column4 = PD.FirstColumn + 10
                ' These check boxes pass third arguments from 370 to 388, with SD(242) at 422,
                ' instead of the repeated 226 of the other cases.
                SD(257) = PD.BuildCheckBox(StringTable.GetString(634084), 1, 370, 0, "", 0, 0)
                SD(212) = PD.BuildCheckBox(StringTable.GetString(201097), 1, 371, 0, "", 0, 0)
                SD(213) = PD.BuildCheckBox(StringTable.GetString(625506), 0, 372, 0, "", 0, 0)
                SD(350) = PD.BuildSubHeadingPanel(StringTable.GetString(609790), HeadingWidth, 0, 0, 0)
                SD(214) = PD.BuildCheckBox(StringTable.GetString(650160), 1, 373, 0, "", 0, 0)
                SD(215) = PD.BuildCheckBox(StringTable.GetString(650199), 1, 375, 0, "", 0, 0)
                SD(242) = PD.BuildCheckBox(StringTable.GetString(650234), 1, 422, 0, "", 0, 0)
                SD(351) = PD.BuildSubHeadingPanel(StringTable.GetString(200858), HeadingWidth, 0, 0, 0)
                SD(288) = PD.BuildCheckBox(StringTable.GetString(200858), 1, 377, 0, "", 0, 0)
                SD(352) = PD.BuildSubHeadingPanel(StringTable.GetString(586361), HeadingWidth, 0, 0, 0)
                SD(255) = PD.BuildCheckBox(StringTable.GetString(597571), 1, 379, 0, "", 0, 0)
                SD(256) = PD.BuildCheckBox(StringTable.GetString(769160), 0, 380, 0, "", 0, 0)
                SD(353) = PD.BuildSubHeadingPanel(StringTable.GetString(650377), HeadingWidth, 0, 0, 0)
                SD(225) = PD.BuildCheckBox(StringTable.GetString(625531), 0, 388, 0, "", 0, 0)
                PD.MarkLevel()
                PD.RestoreLevel()
                ' SetYOffset takes PD.FirstColumn + 310, read after RestoreLevel, instead of the
                ' fixed 330 of the other cases. With PD.FirstColumn at 20 the offset would be 330.
                PD.SetYOffset(PD.FirstColumn + 310)
                HeadingWidth = 265
                SD(355) = PD.BuildSubHeadingPanel(StringTable.GetString(643001), HeadingWidth, 0, 0, 0)
                SD(106) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(560522), 1, 1381, 414, 150, 0, 50, "", 0, 0, 0)
                SD(221) = PD.BuildCheckBox(StringTable.GetString(650762), 0, 393, 0, "", 0, 0)
                SD(222) = PD.BuildCheckBox(StringTable.GetString(650815), 1, 394, 0, "", 0, 0)
                SD(223) = PD.BuildCheckBox(StringTable.GetString(13674), 0, 395, 0, "", 0, 0)
                ' Twenty entries: every sub-heading and control of both columns, from SD(348) to
                ' SD(223), in build order.
                PD.AddSequence(New Integer() {348, 257, 212, 213, 350, 214, 215, 242, 351, 288, 352, 255, 256, 353, 225, 355, 106, 221, 222, 223})
                PD.Push(115, 100)
                SD(330) = PD.BuildHeadingPanel(StringTable.GetString(650969), 0, 0, 0)
                SD(210) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 90, 0, 120, "", 0, 0, 0)
                SD(248) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(651000), StringTable.GetString(91640), 627, 413, 50, 0, 260, "", 0, 0, 0)
                SD(331) = PD.BuildHeadingPanel(StringTable.GetString(580485), 0, 0, 0)
                ' SelectLeft 125 is passed as the last layout argument to SD(211) and the first
                ' six lists. The second run uses SelectLeft2, 240, and all eleven lists share
                ' ListHeight 70.
                SelectLeft = 125
                SD(211) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 90, 0, SelectLeft, "", 0, 0, 0)
                PD.SaveLevel()
                PD.SavePosition()
                ListHeight = 70
                SD(251) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(651091), 0, 132, 38, ListHeight, 0, SelectLeft, "", 0, 0, 0)
                SD(60) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(651126), 0, 132, 38, ListHeight, 0, SelectLeft, "", 0, 0, 0)
                SD(252) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580639), 4, 132, 38, ListHeight, 0, SelectLeft, "", 0, 0, 0)
                SD(253) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(598706), 5, 132, 38, ListHeight, 0, SelectLeft, "", 0, 0, 0)
                SD(57) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(651161), 4, 132, 38, ListHeight, 0, SelectLeft, "", 0, 0, 0)
                SD(249) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(598693), 0, 132, 38, ListHeight, 0, SelectLeft, "", 0, 0, 0)
                PD.MarkLevel()
                PD.RestoreLevel()
                ' The second run's offset is PD.FirstColumn + 260, also read after RestoreLevel.
                PD.SetYOffset(PD.FirstColumn + 260)
                SelectLeft2 = 240
                SD(56) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(651186), 0, 132, 38, ListHeight, 0, SelectLeft2, "", 0, 0, 0)
                SD(250) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(651217), 5, 132, 38, ListHeight, 0, SelectLeft2, "", 0, 0, 0)
                SD(254) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(651294), 0, 132, 38, ListHeight, 0, SelectLeft2, "", 0, 0, 0)
                SD(259) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(651353), 0, 132, 38, ListHeight, 0, SelectLeft2, "", 0, 0, 0)
                SD(58) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(651396), 0, 132, 38, ListHeight, 0, SelectLeft2, "", 0, 0, 0)
                ' Twelve entries: SD(211), then the six first-run lists and the five second-run
                ' lists in build order.
                PD.AddSequence(New Integer() {211, 251, 60, 252, 253, 57, 249, 56, 250, 254, 259, 58})
                PD.Push(137, 110, -4)
                SD(20) = PD.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                ' Here the Top values (35, 45, 195, 345, 495) are passed directly as arguments.
                ' Top0 goes to the two wide sub-headings, and Top1 to Top4 go to the check boxes
                ' and plots.
                Top0 = 35
                Top1 = Top0 + 10
                Top2 = Top1 + 150
                Top3 = Top2 + 150
                Top4 = Top3 + 150
                PD.SaveLevel()
                ' SaveLevel is followed at once by RestoreLevel around the single sub-heading
                ' SD(37). SD(41), at Top3 - 10 = 335, is therefore built right after a
                ' RestoreLevel.
                SD(37) = PD.BuildSubHeadingPanel(StringTable.GetString(651503), 270, Top0, 0, 0)
                PD.RestoreLevel()
                SD(41) = PD.BuildSubHeadingPanel(StringTable.GetString(634183), 120, Top3 - 10, 0, 0)
                PD.SaveLevel()
                ' This check box and the histogram after it both take Top1, 45. The probability
                ' pair below takes Top2, 195, and the SD(157) scatter pair takes Top3, 345.
                SD(232) = PD.BuildCheckBox(StringTable.GetString(39112), 1, 39, Top1, "", 0, 0)
                SD(84) = PD.HistogramCommand(_HistoPlotSubType.Regular, 85, SD, Top1)
                PD.RestoreLevel()
                SD(231) = PD.BuildCheckBox(StringTable.GetString(366437), 1, 40, Top2, "", 0, 0)
                SD(88) = PD.ProbabilityPlotCommand(_ProbPlotSubType.ManyGroups, 89, SD, Top2, 0)
                PD.MarkLevel()
                PD.RestoreLevel()
                SD(157) = PD.BuildCheckBox(StringTable.GetString(634183), 0, 41, Top3, "", 0, 0)
                SD(273) = PD.ScatterPlotCommand(_PlotSubType.OneGroup, 274, SD, Top3, 0, 1, 1)
                ' BuildSpacer(11) separates the first plot column from SD(39), which passes 600
                ' and Top0 as SD(37) passes 270 and Top0.
                SD(36) = PD.BuildSpacer(11)
                SD(39) = PD.BuildSubHeadingPanel(StringTable.GetString(651554), 600, Top0, 0, 0)
                PD.SaveLevel()
                ' The four residual pairs use Top1 to Top4 in turn (45, 195, 345 and 495). Each
                ' pair after the first is preceded by a RestoreLevel.
                SD(234) = PD.BuildCheckBox(StringTable.GetString(593174), 1, 44, Top1, "", 0, 0)
                SD(108) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 109, SD, Top1, 0, 1, 1)
                PD.RestoreLevel()
                SD(235) = PD.BuildCheckBox(StringTable.GetString(593106), 0, 43, Top2, "", 0, 0)
                SD(341) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 342, SD, Top2, 0, 1, 1)
                PD.RestoreLevel()
                SD(233) = PD.BuildCheckBox(StringTable.GetString(593139), 0, 45, Top3, "", 0, 0)
                SD(303) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 304, SD, Top3, 0, 1, 1)
                PD.RestoreLevel()
                SD(239) = PD.BuildCheckBox(StringTable.GetString(643664), 0, 42, Top4, "", 0, 0)
                SD(284) = PD.ScatterPlotCommand(_PlotSubType.ResidvsX, 285, SD, Top4, 0, 1, 1)
                ' This sequence follows the sub-headings, not build order. It lists SD(37) with
                ' the histogram and probability pairs, then SD(41) with SD(157), although SD(41)
                ' was built before them. Each plot command adds both its own slot and its paired
                ' index, such as 84 and 85.
                PD.AddSequence(New Integer() {37, 232, 84, 85, 231, 88, 89, 41, 157, 273, 274, 39, 234, 108, 109, 235, 341, 342, 233, 303, 304, 239, 284, 285})
                PD.RestoreLevel()
                ' BuildSpacer takes -6 here and 11 above. Its result is kept in SD(32) just before
                ' the final Push.
                SD(32) = PD.BuildSpacer(-6)
                PD.Push(130, 220)
                SD(262) = PD.BuildHeadingPanel(StringTable.GetString(580780), 0, 0, 0)
                OptionsText = StringTable.GetString(651797)
                SD(260) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580860), 0, 631, 1511, 0, 0, 0, OptionsText, 0, 0, 0)
                SD(261) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(580891), StringTable.GetString(575152), 1509, 0, 0, 0, "", 0, 0, 0)
                SD(263) = PD.BuildSubHeadingPanel(StringTable.GetString(580932), 0, 0, 0, 0)
                PD.SaveLevel()
                ' Eight check boxes fill the consecutive slots SD(182) to SD(189), all passing 0
                ' and 1510.
                SD(182) = PD.BuildCheckBox(StringTable.GetString(644428), 0, 1510, 0, "", 0, 0)
                SD(183) = PD.BuildCheckBox(StringTable.GetString(13674), 0, 1510, 0, "", 0, 0)
                SD(184) = PD.BuildCheckBox(StringTable.GetString(648896), 0, 1510, 0, "", 0, 0)
                SD(185) = PD.BuildCheckBox(StringTable.GetString(648941), 0, 1510, 0, "", 0, 0)
                SD(186) = PD.BuildCheckBox(StringTable.GetString(648972), 0, 1510, 0, "", 0, 0)
                SD(187) = PD.BuildCheckBox(StringTable.GetString(649003), 0, 1510, 0, "", 0, 0)
                SD(188) = PD.BuildCheckBox(StringTable.GetString(649060), 0, 1510, 0, "", 0, 0)
                SD(189) = PD.BuildCheckBox(StringTable.GetString(649103), 0, 1510, 0, "", 0, 0)
                ' PD.FirstColumn is set to 288 after the last control and before the closing
                ' RestoreLevel. This is the only write to PD.FirstColumn in this method, and the
                ' caller sees the new value.
                PD.FirstColumn = 288
                PD.RestoreLevel()

            ' Case 381 opens with a four-argument Push and places several combos and lists at left
            ' positions worked out from ListLeft, PanelWidth and ComboSpan. It has one repeated
            ' block and ends with nine lists built after SetState(110, 80).
            Case 381
                strTitle = StringTable.GetString(769243)
                ' The array has 254 slots. The highest slots written are SD(251) to SD(253): the
                ' last heading, list and combo of the fourth section.
                intItems = 253
                ReDim SD(intItems)
                ' BoxWidth 200 is passed to the three single-variable boxes SD(13), SD(4) and
                ' SD(11). ListLeft 143 is shared by the combos and by the two VarList lists below.
                BoxWidth = 200
                PD.Push(110, 120, 0, True)
                ListLeft = 143
                PanelWidth = 424
                SpareLeft = 91
                ComboSpan = 90
                SD(221) = PD.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                SD(13) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(769342), StringTable.GetString(574821), 692, BoxWidth, 0, 0, "", 0, 0, 0)
                PD.EndScan()
                ' These arguments work out to ComboSpan + 80 = 170 and PanelWidth - 30 = 394,
                ' followed by 40.
                SD(3) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(769367), 0, 1499, 61, ComboSpan + 80, PanelWidth - 30, 40, "", 0, 0, 0)
                PD.BeginScan()
                ' ComboTop, 60, is passed to SD(5) and SD(6), while SD(7) passes 50 in that
                ' position.
                ComboTop = 60
                SD(4) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(769392), StringTable.GetString(574821), 1528, BoxWidth, 0, 0, "", 0, 0, 0)
                ' The label's left is PD.FirstColumn + 15, read after BeginScan.
                SD(12) = PD.BuildLabel(StringTable.GetString(769405), PD.FirstColumn + 15, 0, 0, 0)
                PD.EndScan()
                ' The left positions step from ListLeft: 143 for SD(5), 303 for SD(6) and 465 for
                ' SD(7). Each call passes ComboSpan, 90, in the position before the left.
                SD(5) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(769432), StringTable.GetString(28070), 1599, 365, ComboSpan, ListLeft, ComboTop, "", 0, 0, 0)
                SD(6) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(769457), StringTable.GetString(5586), 1598, 366, ComboSpan, ListLeft + 160, ComboTop, "", 0, 0, 0)
                SD(7) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(659394), 0, 1597, 367, ComboSpan, ListLeft + 322, 50, "", 0, 0, 0)
                PD.BeginScan()
                ' BuildSpacer(3) comes before the variable boxes, which pass 2 where the other
                ' cases pass 3.
                SD(8) = PD.BuildSpacer(3)
                SD(9) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649403), StringTable.GetString(630534), 363, 2, 460, 0, 0, "", 0, 0)
                SD(10) = PD.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649428), StringTable.GetString(649461), 219, 2, 460, 0, 0, StringTable.GetString(659421), 0, 0)
                VarPart = StringTable.GetString(659444)
                VarList = StringTable.GetString(5586) & VarPart & StringTable.GetString(560517) & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart & VarPart
                ListWidth = 168
                ' The list pair uses slots 226 and 225 here instead of 204 and 203, with the same
                ' keys and ListWidth 168.
                SD(226) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649628), 0, 1376, 214, 250, ListLeft, ListWidth, VarList, 0, 0, 0)
                SD(225) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649691), 0, 1377, 213, 160, ListLeft, ListWidth, "", 0, 0, 0)
                SD(11) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(633837), StringTable.GetString(575152), 1490, BoxWidth, 0, 0, "", 0, 0, 0)
                SD(80) = PD.BuildHeadingPanel(StringTable.GetString(653185), 0, 0, 0)
                SD(230) = PD.BuildHeadingPanel(StringTable.GetString(649771), 0, 0, 0)
                ItemPart = StringTable.GetString(653707)
                ItemList = ItemPart & ItemPart & ItemPart & ItemPart & ItemPart & StringTable.GetString(653730)
                SD(110) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649856), 0, 1371, 203, 150, 0, 60, ItemList, 0, 0, 0)
                PD.EndScan()
                SD(128) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(649869), StringTable.GetString(20296), 1373, 1523, 50, PD.FirstColumn + 320, 220, "", 0, 0, 0)
                If ReportSettings.OutputStyle = 0 Then
                    SD(66) = PD.ActionCommand(StringTable.GetString(131239), 409, 567, 0, 60, 0, 0)
                Else
                    SD(66) = PD.ActionCommand(StringTable.GetString(28140), 409, 567, 0, 60, 0, 0)
                End If
                PD.BeginScan()
                ' Both scroll boxes pass 8 where the other cases pass 9. SD(17), the check box in
                ' this block, passes 1 and 707 instead of 0 and 218.
                SD(148) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(649944), "", 1498, 8, 530, PD.FirstColumn, 60, "", 0, 0, 0, 1)
                SD(67) = PD.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(514687), "", 408, 8, 530, PD.FirstColumn, 60, "", 0, 0, 1, 1)
                SD(17) = PD.BuildCheckBox(StringTable.GetString(659455), 1, 707, 0, "", 0, 0)
                PD.EndScan()
                SD(191) = PD.ActionCommand(StringTable.GetString(649999), 200, 362, 0, 0, 0, 0)
                PD.BeginScan()
                SD(229) = PD.BuildHeadingPanel(StringTable.GetString(646720), 0, 0, 0)
                SD(211) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(606133), 0, 622, 1485, 250, 0, 110, StringTable.GetString(659476), 0, 0, 0)
                SD(212) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(653401), StringTable.GetString(28073), 1374, 1512, 60, 0, 274, "", 0, 0, 0)
                PD.Push(140, 120, True)
                ' This section ends with SD(251) to SD(253): a heading, a list with items from key
                ' 659672, and a combo passing 400. These follow two combos that other cases also
                ' build, but with different keys here.
                SD(232) = PD.BuildHeadingPanel(StringTable.GetString(659533), 0, 0, 0)
                SD(210) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(91645), 40, 1539, 0, 0, 0, "", 0, 0, 0)
                SD(209) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(653814), StringTable.GetString(621477), 618, 1538, 0, 0, 0, "", 0, 0, 0)
                SD(251) = PD.BuildHeadingPanel(StringTable.GetString(659568), 0, 0, 0)
                SD(252) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(659645), 0, 1424, 189, 80, 0, 0, StringTable.GetString(659672), 0, 0, 0)
                SD(253) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(659725), StringTable.GetString(659768), 1425, 188, 400, 0, 0, "", 0, 0, 0)
                PD.Push(90, 110)
                SD(130) = PD.BuildHeadingPanel(StringTable.GetString(576102), 0, 0, 0)
                SD(205) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587516), StringTable.GetString(578556), 9, 142, 0, 0, 0, "", 0, 0, 0)
                SD(233) = PD.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                ' After SaveLevel come four sub-headings and six check boxes with HeadingWidth
                ' 260. Unlike the matching group in other cases, no MarkLevel, RestoreLevel or
                ' AddSequence follows.
                PD.SaveLevel()
                HeadingWidth = 260
                SD(235) = PD.BuildSubHeadingPanel(StringTable.GetString(659783), HeadingWidth, 0, 0, 0)
                SD(196) = PD.BuildCheckBox(StringTable.GetString(634084), 1, 226, 0, "", 0, 0)
                SD(236) = PD.BuildSubHeadingPanel(StringTable.GetString(646720), HeadingWidth, 0, 0, 0)
                SD(30) = PD.BuildCheckBox(StringTable.GetString(646978), 1, 226, 0, "", 0, 0)
                SD(31) = PD.BuildCheckBox(StringTable.GetString(647007), 1, 226, 0, "", 0, 0)
                SD(237) = PD.BuildSubHeadingPanel(StringTable.GetString(11508), HeadingWidth, 0, 0, 0)
                SD(23) = PD.BuildCheckBox(StringTable.GetString(609790), 1, 226, 0, "", 0, 0)
                SD(24) = PD.BuildCheckBox(StringTable.GetString(659798), 1, 226, 0, "", 0, 0)
                SD(238) = PD.BuildSubHeadingPanel(StringTable.GetString(653985), HeadingWidth, 0, 0, 0)
                SD(197) = PD.BuildCheckBox(StringTable.GetString(769488), 1, 226, 0, "", 0, 0)
                PD.Push(110, 110)
                SD(240) = PD.BuildHeadingPanel(StringTable.GetString(650969), 0, 0, 0)
                SD(14) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 90, 0, 0, "", 0, 0, 0)
                SD(188) = PD.BuildButton(_ButtonType.Combo_4, StringTable.GetString(651000), StringTable.GetString(91640), 627, 413, 50, 0, 260, "", 0, 0, 0)
                SD(241) = PD.BuildHeadingPanel(StringTable.GetString(580485), 0, 0, 0)
                ' SetState(110, 80) is called in this case alone, between the SD(241) heading and
                ' its first list.
                PD.SetState(110, 80)
                SD(15) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 90, 0, 0, "", 0, 0, 0)
                ' Nine lists follow SaveLevel with the shared 132, 38, 70 arguments. No second
                ' run, RestoreLevel or AddSequence closes this group before the case ends.
                PD.SaveLevel()
                SD(40) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(769547), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(42) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(617447), 4, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(41) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(768959), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(45) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654425), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(39) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(598693), 3, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(47) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(663866), 4, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(44) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(122518), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(107) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654456), 4, 132, 38, 70, 0, 0, "", 0, 0, 0)
                SD(43) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(769558), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)

            ' Case 380 is the smallest: 21 slots, of which 14 are written, with no SaveLevel, scan
            ' bracket, AddSequence or plots. Slots 0, 11, 12 and 17 to 20 stay Nothing.
            Case 380
                strTitle = StringTable.GetString(743195)
                intItems = 20
                ReDim SD(intItems)
                ' Push(190, 200, True) gives this page its own first-section numbers, and a later
                ' Push(110, 110) starts the check-box section.
                PD.Push(190, 200, True)
                SD(13) = PD.BuildHeadingPanel(StringTable.GetString(743240), 0, 0, 0)
                SD(9) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(743265), 0, 1493, 1449, 100, 0, 0, "", 0, 0, 0)
                SD(10) = PD.BuildHeadingPanel(StringTable.GetString(746203), 0, 0, 0)
                ' The five single-variable boxes pass 1949, 1948, 1945, 1944 and 1943, all with
                ' key 574821 for their second text. In build order they take slots 2, 3, 1, 15 and
                ' 16.
                SD(2) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(746212), StringTable.GetString(574821), 1949, 0, 0, 0, "", 0, 0, 0)
                SD(3) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(746271), StringTable.GetString(574821), 1948, 0, 0, 0, "", 0, 0, 0)
                SD(1) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(746326), StringTable.GetString(574821), 1945, 0, 0, 0, "", 0, 0, 0)
                SD(14) = PD.BuildHeadingPanel(StringTable.GetString(746459), 0, 0, 0)
                SD(15) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(746470), StringTable.GetString(574821), 1944, 0, 0, 0, "", 0, 0, 0)
                SD(16) = PD.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(746505), StringTable.GetString(574821), 1943, 0, 0, 0, "", 0, 0, 0)
                PD.Push(110, 110)
                SD(4) = PD.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                ' Both check boxes pass 1 and 226, the pair common in cases 389 to 383.
                SD(6) = PD.BuildCheckBox(StringTable.GetString(746548), 1, 226, 0, "", 0, 0)
                SD(5) = PD.BuildCheckBox(StringTable.GetString(746581), 1, 226, 0, "", 0, 0)
                SD(7) = PD.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                ' The final list passes 5 and 278 as the SD(14) and SD(210) lists of other cases
                ' do, but with key 577111 and 0 in the following position, as in case 385.
                SD(8) = PD.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577111), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
        End Select
    End Sub

End Module

End Namespace
