' Builds the option-dialog layout for one report code. BuildPageLayout picks a branch by iCode,
' looks up the help-file name in StringTable, sizes saInpArr, and fills chosen slots with strings
' returned by builder methods on the caller's ButtonWidthCalculator. pobjOpt is used only inside a
' With block, so whatever position or level it holds carries from one builder call to the next.
' The order of calls therefore matters as much as the slot each result lands in. The slot number
' identifies a row for the caller, while the call sequence decides what pobjOpt has been told
' before that row is built. Codes 57, 418, 419 and 420 share one branch and use inner selects for
' their differences.
Imports FENBEFEN.Enums

Namespace Reporting
   ''' <summary>
   ''' As a Friend module, its single method can be called only from inside the same assembly, and
   ''' callers reach it without an instance.
   ''' </summary>
   Friend Module PageLayouts4
      ''' <summary>
      ''' Contract for callers: pobjOpt must not be Nothing for any listed code, because every
      ''' branch dereferences it at once. Whatever array the caller passes in saInpArr is discarded
      ''' by ReDim without Preserve, so no rows leak between calls. iRow comes back as the upper
      ''' bound, so the array holds iRow + 1 entries, and any entry a branch does not assign stays
      ''' Nothing. No branch writes slot 0. iCode is never changed, even though it is ByRef.
      ''' </summary>
      Public Sub BuildPageLayout(ByRef iCode As Integer, _
                                 ByRef sHelpFile As String, _
                                 ByRef iRow As Integer, _
                                 ByRef saInpArr() As String, _
                                 ByRef pobjOpt As ButtonMetrics.ButtonWidthCalculator)

         ' Code 60, and any code not listed, assigns nothing. sHelpFile, iRow and saInpArr then
         ' return exactly as the caller passed them, including any array left from an earlier
         ' call.
         Select Case iCode
            '------------------------------------------------------------------
            Case 51
               ' The help-file name is fetched by string-table id. Codes 52 and 53 share one id,
               ' and codes 54 and 58 share another, so changing that string affects both dialogs
               ' in each pair.
               sHelpFile = StringTable.GetString(584272)
               iRow = 179
               ReDim saInpArr(iRow)
               With pobjOpt
                  ' Every branch starts with a Push before its first builder, so the first heading
                  ' is built against the state that Push sets rather than whatever pobjOpt held
                  ' from an earlier call.
                  .Push(145, 110)
                  ' Slot numbers do not follow build order here: slot 102 is built before slot 85.
                  ' Reordering these lines changes the layout pobjOpt produces even though the
                  ' slots stay the same.
                  saInpArr(102) = .BuildHeadingPanel(StringTable.GetString(574509), 0, 0, 0)
                  saInpArr(85) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(574546), StringTable.GetString(574589), 77, 3, 400, 0, 0, "", 0, 0)
                  .Push(110, 110, -2, True)
                  saInpArr(151) = .BuildHeadingPanel(StringTable.GetString(201097), 0, 0, 0)
                  saInpArr(175) = .BuildCheckBox(StringTable.GetString(201097), 1, 78, 0, "", 0, 0)
                  saInpArr(174) = .BuildHeadingPanel(StringTable.GetString(593673), 0, 0, 0)
                  saInpArr(152) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(584679), StringTable.GetString(5748), 1602, 79, 60, 0, 118, "", 0, 0, 0)
                  ' There is no BeginScan before this EndScan in this branch, so it acts on
                  ' whatever state the preceding Push calls left on pobjOpt. The label and list
                  ' built next sit outside any BeginScan/EndScan bracket.
                  .EndScan()
                  saInpArr(153) = .BuildLabel(StringTable.GetString(29085), 215, 0, 0, 0)
                  saInpArr(155) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(612560), 0, 1604, 80, 140, 270, 55, "", 0, 0, 0)
                  ' From here on, rows alternate between BeginScan/EndScan brackets and
                  ' unbracketed rows. Any row moved across one of these calls is built under a
                  ' different pobjOpt state.
                  .BeginScan()
                  saInpArr(154) = .BuildCheckBox(StringTable.GetString(612575), 1, 81, 0, "", 0, 0)
                  saInpArr(176) = .BuildCheckBox(StringTable.GetString(612654), 0, 82, 0, StringTable.GetString(612729), 0, 0)
                  .EndScan()
                  saInpArr(177) = .BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(612742), StringTable.GetString(101062), 83, 0, 90, 340, 30, "", 0, 0, 0, 0)
                  .BeginScan()
                  saInpArr(179) = .BuildCheckBox(StringTable.GetString(612761), 0, 84, 0, "", 0, 0)
                  saInpArr(132) = .BuildCheckBox(StringTable.GetString(612828), 0, 85, 0, StringTable.GetString(596832), 0, 0)
                  .EndScan()
                  saInpArr(140) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(585064), StringTable.GetString(585115), 1605, 51, 123, 271, 124, "", 0, 0, 0)
                  saInpArr(156) = .BuildLabel(StringTable.GetString(29085), 520, 0, 0, 0)
                  .BeginScan()
                  saInpArr(135) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(585132), StringTable.GetString(585171), 645, 1560, 90, 58, 95, "", 0, 0, 0)
                  .EndScan()
                  saInpArr(139) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(585180), 1, 647, 1563, 120, 271, 124, "", 0, 0, 0)
                  .BeginScan()
                  saInpArr(137) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(585219), StringTable.GetString(5602), 69, 1561, 90, 58, 95, "", 0, 0, 0)
                  .EndScan()
                  saInpArr(138) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(585250), 0, 89, 141, 120, 271, 124, "", 0, 0, 0)
                  .BeginScan()
                  saInpArr(178) = .BuildCheckBox(StringTable.GetString(612903), 0, 86, 0, "", 0, 0)
                  saInpArr(105) = .BuildHeadingPanel(StringTable.GetString(585461), 0, 0, 0)
                  saInpArr(89) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(576136), 9, 52, 90, 0, 70, "", 0, 0, 0)
                  saInpArr(87) = .BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(612952), StringTable.GetString(118566), 87, 0, 90, 0, 70, "", 0, 0, 0, 0)
                  .EndScan()
                  saInpArr(157) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(585499), 0, 1610, 88, 215, 230, 35, "", 0, 0, 0)
                  .BeginScan()
                  saInpArr(158) = .BuildSubHeadingPanel(StringTable.GetString(585506), 0, 0, 0, 0)
                  saInpArr(159) = .BuildCheckBox(StringTable.GetString(347389), 1, 90, 0, "", 0, 0)
                  .EndScan()
                  saInpArr(167) = .BuildCheckBox(StringTable.GetString(596895), 0, 92, 155, "", 0, 0)
                  .BeginScan()
                  saInpArr(160) = .BuildCheckBox(StringTable.GetString(585775), 0, 95, 0, StringTable.GetString(612967), 0, 0)
                  .EndScan()
                  saInpArr(161) = .BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(612742), StringTable.GetString(101062), 96, 0, 90, 125, 30, "", 0, 0, 0, 0)
                  .AddSequence(New Integer() {159, 160, 161, 167})
                  .BeginScan()
                  saInpArr(162) = .BuildSubHeadingPanel(StringTable.GetString(201493), 0, 0, 0, 0)
                  saInpArr(133) = .BuildCheckBox(StringTable.GetString(585863), 0, 97, 0, StringTable.GetString(596942), 0, 0)
                  .EndScan()
                  saInpArr(134) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(585913), StringTable.GetString(585968), 651, 37, 0, 240, 145, "", 0, 0, 0)
                  .BeginScan()
                  saInpArr(93) = .BuildCheckBox(StringTable.GetString(596955), 0, 98, 0, StringTable.GetString(596996), 0, 0)
                  .EndScan()
                  saInpArr(88) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(597007), StringTable.GetString(101055), 97, 99, 0, 240, 165, "", 0, 0, 0)
                  .BeginScan()
                  saInpArr(166) = .BuildCheckBox(StringTable.GetString(597072), 1, 271, 0, StringTable.GetString(586068), 0, 0)
                  ' The fourth argument is read from pobjOpt.FirstColumn at the moment of each
                  ' call, so these three offsets depend on the state left by the preceding
                  ' BeginScan and on every earlier builder in the branch.
                  saInpArr(30) = .BuildCheckBox(StringTable.GetString(586095), 1, 185, .FirstColumn + 27, "", 0, 0)
                  saInpArr(31) = .BuildCheckBox(StringTable.GetString(586130), 1, 194, .FirstColumn + 27, "", 0, 0)
                  saInpArr(32) = .BuildCheckBox(StringTable.GetString(586195), 1, 195, .FirstColumn + 27, "", 0, 0)
                  saInpArr(163) = .BuildHeadingPanel(StringTable.GetString(586361), 0, 0, 0)
                  saInpArr(164) = .BuildCheckBox(StringTable.GetString(586384), 1, 105, 0, StringTable.GetString(597123), 0, 0)
                  .EndScan()
                  saInpArr(165) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(586438), StringTable.GetString(576136), 9, 54, 90, 240, 130, "", 0, 0, 0)
                  .BeginScan()
                  ' This Push follows a BeginScan that has no matching EndScan later in the
                  ' branch.
                  .Push(115, 110, True) 'Vert Off
                  saInpArr(107) = .BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                  ' The same list row (string 580454 with 5 and 278) recurs in every branch of
                  ' this file: slot 14 in 52, slot 11 in 53, slot 10 in 54, slot 7 in 56, slot 9
                  ' in 57, and slot 5 in 58. Only the code-57 copy passes 115 as its width
                  ' argument. Each copy must be edited separately.
                  saInpArr(91) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(168) = .BuildHeadingPanel(StringTable.GetString(580485), 0, 0, 0)
                  ' The four list rows in slots 169 to 172 share every numeric argument except the
                  ' third (0, 0, 7, 6), so they differ only by that value and their label.
                  saInpArr(169) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580514), 0, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                  saInpArr(170) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(586562), 0, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                  saInpArr(171) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(586643), 7, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                  saInpArr(172) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580639), 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                  .Push(115, 110) 'Vert On
                  saInpArr(106) = .BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                  .SaveLevel()
                  saInpArr(94) = .BuildCheckBox(StringTable.GetString(39112), 1, 108, 0, "", 0, 0)
                  ' Every plot-command call in this file passes the slot index one above the slot
                  ' that receives its result, together with the whole array: here 24 and 25. The
                  ' higher slot (25 here, and 29, 148 and 122 below) is never assigned directly in
                  ' this branch. It must not be reused for another row, and it must stay within
                  ' iRow.
                  saInpArr(24) = .HistogramCommand(_HistoPlotSubType.Regular, 25, saInpArr, 0)
                  .RestoreLevel()
                  .SetYOffset(230)
                  saInpArr(95) = .BuildCheckBox(StringTable.GetString(366437), 1, 108, 0, "", 0, 0)
                  ' This pair follows the same N/N+1 rule, with the result in slot 28 and 29
                  ' passed in.
                  saInpArr(28) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 29, saInpArr, 0, 0)
                  .RestoreLevel()
                  .SetYOffset(440)
                  saInpArr(97) = .BuildCheckBox(StringTable.GetString(597136), 0, 108, 0, "", 0, 0)
                  ' The scatter command takes three more trailing arguments than the histogram
                  ' command. 0, 0, 1, 1 is the tail used by every scatter call in the file.
                  saInpArr(147) = .ScatterPlotCommand(_PlotSubType.OneGroup, 148, saInpArr, 0, 0, 1, 1)
                  .SetYOffset(35)
                  saInpArr(173) = .BuildSubHeadingPanel(StringTable.GetString(597183), 0, 0, 0, 0)
                  saInpArr(120) = .BuildCheckBox(StringTable.GetString(586684), 0, 108, 0, "", 0, 0)
                  ' This is the last plot in the branch. It reserves slot 122, which 179 easily
                  ' covers.
                  saInpArr(121) = .HistogramCommand(_HistoPlotSubType.Regular, 122, saInpArr, 0)
               End With

            '------------------------------------------------------------------
            Case 52
               sHelpFile = StringTable.GetString(581048)

               iRow = 108
               ReDim saInpArr(iRow)

               With pobjOpt
                  .Push(130, 110)
                  saInpArr(82) = .BuildHeadingPanel(StringTable.GetString(610926), 0, 0, 0)
                  saInpArr(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(612980), StringTable.GetString(579421), 624, 3, 420, 0, 0, "", 0, 0)
                  saInpArr(2) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(613013), 0, 174, 623, 155, 0, 0, "", 0, 0, 0)
                  saInpArr(83) = .BuildHeadingPanel(StringTable.GetString(46966), 0, 0, 0)
                  saInpArr(3) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(613046), 0, 175, 625, 0, 0, 0, StringTable.GetString(613075), 0, 0, 0)
                  saInpArr(85) = .BuildSubHeadingPanel(StringTable.GetString(613128), 0, 0, 0, 0)
                  saInpArr(5) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(613167), StringTable.GetString(28070), 69, 627, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(6) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(613198), StringTable.GetString(28073), 69, 627, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(7) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(613229), StringTable.GetString(20296), 69, 626, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(84) = .BuildSubHeadingPanel(StringTable.GetString(613262), 0, 0, 0, 0)
                  .SetPosition(174)
                  saInpArr(4) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(613307), 1, 176, 630, 140, 0, 0, "", 0, 0, 0)
                  saInpArr(8) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(613352), StringTable.GetString(5768), 69, 628, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(9) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(613403), StringTable.GetString(5602), 69, 629, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(10) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(613454), StringTable.GetString(604188), 177, 631, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(11) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(613489), StringTable.GetString(582230), 177, 632, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(12) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(613526), StringTable.GetString(582230), 177, 633, 0, 0, 0, "", 0, 0, 0)
                  .Push(110, 110)
                  saInpArr(88) = .BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                  ' The four checkboxes pass identical arguments apart from their labels. Their
                  ' relative order on the page comes only from call order.
                  saInpArr(17) = .BuildCheckBox(StringTable.GetString(608804), 1, 226, 0, "", 0, 0)
                  saInpArr(18) = .BuildCheckBox(StringTable.GetString(613561), 1, 226, 0, "", 0, 0)
                  saInpArr(19) = .BuildCheckBox(StringTable.GetString(582549), 1, 226, 0, "", 0, 0)
                  saInpArr(20) = .BuildCheckBox(StringTable.GetString(613592), 1, 226, 0, "", 0, 0)
                  saInpArr(87) = .BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                  saInpArr(15) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(14) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                  .Push(90, 110)
                  saInpArr(86) = .BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                  ' Each scatter block gets its own restore: the first pair is built from the
                  ' saved level, then RestoreLevel and SetYOffset(328) start the second pair from
                  ' that same level. The offset 328 is also used by codes 53 and 54.
                  .SaveLevel()
                  saInpArr(21) = .BuildCheckBox(StringTable.GetString(613633), 1, 226, 0, "", 0, 0)
                  ' This follows the same N/N+1 reservation as the other plot commands: the result
                  ' goes to 34 and 35 is passed, then 38 and 39 below.
                  saInpArr(34) = .ScatterPlotCommand(_PlotSubType.PCA, 35, saInpArr, 0, 0, 1, 1)
                  .RestoreLevel()
                  .SetYOffset(328)
                  saInpArr(22) = .BuildCheckBox(StringTable.GetString(613648), 1, 226, 0, "", 0, 0)
                  saInpArr(38) = .ScatterPlotCommand(_PlotSubType.PCA, 39, saInpArr, 0, 0, 1, 1)
                  saInpArr(89) = .BuildHeadingPanel(StringTable.GetString(595343), 0, 0, 0)
                  saInpArr(16) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(608959), 1, 27, 635, 0, 0, 0, "", 0, 0, 0)
                  ' The last group uses the output variant of the multi-line text box (type 99)
                  ' instead of the input variant (type 0) used at the top. This pattern repeats in
                  ' codes 53 and 56.
                  .Push(130, 370)
                  saInpArr(108) = .BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
                  saInpArr(23) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(613685), StringTable.GetString(600304), 634, 3, 0, 0, 0, "", 0, 0)
               End With

            '------------------------------------------------------------------
            Case 53
               sHelpFile = StringTable.GetString(581048)

               iRow = 117
               ReDim saInpArr(iRow)

               With pobjOpt
                  .Push(173, 110)
                  saInpArr(94) = .BuildHeadingPanel(StringTable.GetString(610926), 0, 0, 0)
                  saInpArr(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(597945), StringTable.GetString(579421), 2279, 3, 400, 0, 0, "", 0, 0)
                  saInpArr(2) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(610957), 0, 33, 306, 160, 0, 0, "", 0, 0, 0)
                  saInpArr(95) = .BuildHeadingPanel(StringTable.GetString(610994), 0, 0, 0)
                  saInpArr(5) = .BuildCheckBox(StringTable.GetString(611053), 0, 2553, 0, "", 0, 0)
                  saInpArr(4) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(597353), 0, 35, 311, 160, 0, 0, "", 0, 0, 0)
                  saInpArr(9) = .BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(611124), StringTable.GetString(611153), 314, 0, 0, 0, 0, "", 0, 0, 0, 0)
                  saInpArr(8) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(28076), 236, 313, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(96) = .BuildHeadingPanel(StringTable.GetString(613722), 0, 0, 0)
                  saInpArr(37) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(613785), 0, 41, 307, 160, 0, 0, "", 0, 0, 0)
                  saInpArr(97) = .BuildHeadingPanel(StringTable.GetString(613810), 0, 0, 0)
                  saInpArr(3) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(611189), 0, 34, 310, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(6) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(613863), 0, 42, 308, 160, 0, 0, "", 0, 0, 0)
                  saInpArr(7) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(613916), StringTable.GetString(5768), 43, 309, 0, 0, 0, "", 0, 0, 0)
                  .Push(120, 110)
                  saInpArr(99) = .BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                  ' This branch combines SaveLevel, MarkLevel, RestoreLevel and ReturnToMark. The
                  ' first column of eight checkboxes is built from the saved level. MarkLevel is
                  ' then called before RestoreLevel, the second column starts at offset 250, and
                  ' ReturnToMark runs only after that column and its sequence. Adding rows to
                  ' either column must keep this bracketing.
                  .SaveLevel()
                  saInpArr(16) = .BuildCheckBox(StringTable.GetString(201097), 1, 226, 0, "", 0, 0)
                  saInpArr(17) = .BuildCheckBox(StringTable.GetString(579079), 1, 226, 0, "", 0, 0)
                  saInpArr(18) = .BuildCheckBox(StringTable.GetString(611345), 1, 226, 0, "", 0, 0)
                  saInpArr(19) = .BuildCheckBox(StringTable.GetString(611378), 1, 226, 0, "", 0, 0)
                  saInpArr(20) = .BuildCheckBox(StringTable.GetString(611415), 1, 226, 0, "", 0, 0)
                  saInpArr(21) = .BuildCheckBox(StringTable.GetString(611452), 1, 226, 0, "", 0, 0)
                  saInpArr(22) = .BuildCheckBox(StringTable.GetString(611485), 1, 226, 0, "", 0, 0)
                  saInpArr(23) = .BuildCheckBox(StringTable.GetString(611516), 1, 226, 0, "", 0, 0)
                  .MarkLevel()
                  .RestoreLevel()
                  .SetYOffset(250)
                  saInpArr(26) = .BuildCheckBox(StringTable.GetString(611543), 1, 226, 0, "", 0, 0)
                  saInpArr(27) = .BuildCheckBox(StringTable.GetString(611580), 1, 226, 0, "", 0, 0)
                  saInpArr(28) = .BuildCheckBox(StringTable.GetString(611613), 1, 226, 0, "", 0, 0)
                  saInpArr(29) = .BuildCheckBox(StringTable.GetString(611640), 0, 226, 0, "", 0, 0)
                  saInpArr(30) = .BuildCheckBox(StringTable.GetString(582886), 1, 226, 0, "", 0, 0)
                  saInpArr(31) = .BuildCheckBox(StringTable.GetString(611677), 1, 226, 0, "", 0, 0)
                  saInpArr(34) = .BuildCheckBox(StringTable.GetString(613967), 1, 226, 0, "", 0, 0)
                  ' A spacer with a negative argument (-8) is stored in slot 40 between the last
                  ' checkbox and the label. Elsewhere in the file, spacers are built with 10.
                  saInpArr(40) = .BuildSpacer(-8)
                  saInpArr(92) = .BuildLabel(StringTable.GetString(614008), 0, 0, 0, 0)
                  ' The fifteen indices are exactly the checkbox slots built since SaveLevel: 16
                  ' to 23 and 26 to 31, plus 34. The spacer in slot 40 and the label in slot 92
                  ' are left out. The later checkboxes in slots 24 and 32 are not part of this
                  ' sequence.
                  .AddSequence(New Integer() {16, 17, 18, 19, 20, 21, 22, 23, 26, 27, 28, 29, 30, 31, 34})
                  ' The sub-heading and buttons that follow are built only after ReturnToMark, so
                  ' they do not continue below the second column.
                  .ReturnToMark()
                  saInpArr(117) = .BuildSubHeadingPanel(StringTable.GetString(576102), 0, 0, 0, 0)
                  saInpArr(13) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(578556), 9, 304, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(101) = .BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                  saInpArr(14) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(611702), StringTable.GetString(611735), 237, 305, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(12) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(11) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                  ' This Push repeats the branch's opening arguments (173, 110) for the plot
                  ' group.
                  .Push(173, 110)
                  saInpArr(100) = .BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                  .SaveLevel()
                  saInpArr(32) = .BuildCheckBox(StringTable.GetString(611746), 1, 226, 0, "", 0, 0)
                  ' As in code 52, the two scatter blocks are separated by RestoreLevel and
                  ' SetYOffset(328). They reserve slots 45 and 75.
                  saInpArr(44) = .ScatterPlotCommand(_PlotSubType.PCA, 45, saInpArr, 0, 0, 1, 1)
                  .RestoreLevel()
                  .SetYOffset(328)
                  saInpArr(24) = .BuildCheckBox(StringTable.GetString(611769), 1, 226, 0, "", 0, 0)
                  saInpArr(74) = .ScatterPlotCommand(_PlotSubType.PCA, 75, saInpArr, 0, 0, 1, 1)
                  saInpArr(102) = .BuildHeadingPanel(StringTable.GetString(595343), 0, 0, 0)
                  saInpArr(15) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(611796), StringTable.GetString(20302), 236, 315, 0, 0, 0, "", 0, 0, 0)
                  ' The output group passes 207 as Push's first argument, while codes 52 and 56
                  ' pass 130 and 157. Its two output boxes fill slots 35 and 36.
                  .Push(207, 370)
                  saInpArr(115) = .BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
                  saInpArr(35) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(611849), StringTable.GetString(600304), 227, 3, 0, 0, 0, "", 0, 0)
                  saInpArr(36) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(614081), StringTable.GetString(600304), 471, 3, 0, 0, 0, "", 0, 0)
               End With

            '------------------------------------------------------------------
            Case 54
               sHelpFile = StringTable.GetString(574462)

               ' 128 exceeds the highest slot this branch touches (113, reserved by the last
               ' scatter call), so slots 114 to 128 and other gaps stay Nothing.
               iRow = 128
               ReDim saInpArr(iRow)

               With pobjOpt
                  .Push(176, 200)
                  saInpArr(104) = .BuildHeadingPanel(StringTable.GetString(583595), 0, 0, 0)
                  ' The single-variable control goes through BuildPlainControl, whose argument
                  ' list is shorter than BuildVariableTextBox's.
                  saInpArr(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(583632), StringTable.GetString(574821), 1171, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(106) = .BuildHeadingPanel(StringTable.GetString(583677), 0, 0, 0)
                  saInpArr(3) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(583720), StringTable.GetString(579421), 223, 4, 400, 0, 0, "", 0, 0)
                  saInpArr(105) = .BuildHeadingPanel(StringTable.GetString(614148), 0, 0, 0)
                  saInpArr(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(614179), StringTable.GetString(575152), 224, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(107) = .BuildHeadingPanel(StringTable.GetString(601473), 0, 0, 0)
                  saInpArr(5) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(614212), 0, 138, 236, 110, 0, 0, "", 0, 0, 0)
                  saInpArr(4) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(614255), StringTable.GetString(20311), 69, 22, 110, 0, 0, "", 0, 0, 0)
                  .Push(110, 110)
                  saInpArr(108) = .BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                  saInpArr(6) = .BuildCheckBox(StringTable.GetString(201097), 0, 226, 0, "", 0, 0)
                  saInpArr(103) = .BuildCheckBox(StringTable.GetString(614294), 0, 226, 0, "", 0, 0)
                  saInpArr(110) = .BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                  saInpArr(11) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(10) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                  .Push(120, 110)
                  saInpArr(109) = .BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                  ' Unlike codes 52 and 53, two checkbox-and-scatter pairs are built before the
                  ' first RestoreLevel. Only the third pair starts from the restored level plus
                  ' offset 328.
                  .SaveLevel()
                  saInpArr(7) = .BuildCheckBox(StringTable.GetString(614345), 1, 226, 0, "", 0, 0)
                  saInpArr(24) = .ScatterPlotCommand(_PlotSubType.ManyGroups, 25, saInpArr, 0, 0, 1, 1)
                  saInpArr(8) = .BuildCheckBox(StringTable.GetString(614374), 1, 226, 0, "", 0, 0)
                  saInpArr(28) = .ScatterPlotCommand(_PlotSubType.ManyGroups, 29, saInpArr, 0, 0, 1, 1)
                  .RestoreLevel()
                  .SetYOffset(328)
                  saInpArr(9) = .BuildCheckBox(StringTable.GetString(614401), 1, 226, 0, "", 0, 0)
                  ' This is the third ManyGroups scatter. It reserves slot 113, the highest index
                  ' this branch uses.
                  saInpArr(112) = .ScatterPlotCommand(_PlotSubType.ManyGroups, 113, saInpArr, 0, 0, 1, 1)
               End With

            '------------------------------------------------------------------
            Case 56
               sHelpFile = StringTable.GetString(582109)

               ' Slots 0, 5 and 16 to 18 are never assigned in this branch, so an iRow of 18
               ' leaves them as Nothing. The highest slot written is 15.
               iRow = 18
               ReDim saInpArr(iRow)

               With pobjOpt
                  .Push(155, 420)
                  saInpArr(11) = .BuildHeadingPanel(StringTable.GetString(597242), 0, 0, 0)
                  saInpArr(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(614416), StringTable.GetString(579421), 1173, 3, 0, 0, 0, "", 0, 0)
                  ' Both inputs in this group use the multi-line input type. They differ only in
                  ' label, prompt string and the fourth argument (1173 versus 240).
                  saInpArr(2) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(607666), StringTable.GetString(600304), 240, 3, 0, 0, 0, "", 0, 0)
                  saInpArr(12) = .BuildHeadingPanel(StringTable.GetString(46966), 0, 0, 0)
                  saInpArr(3) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(614461), 0, 44, 242, 200, 0, 0, "", 0, 0, 0)
                  saInpArr(4) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(614496), 0, 45, 241, 110, 0, 0, "", 0, 0, 0)
                  .Push(110, 110)
                  saInpArr(13) = .BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                  saInpArr(8) = .BuildCheckBox(StringTable.GetString(614541), 0, 226, 0, "", 0, 0)
                  saInpArr(14) = .BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                  saInpArr(6) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(610318), 0, 46, 243, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(7) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                  ' Push(157, 410) starts the output group. Its two output boxes pass identical
                  ' arguments apart from their labels.
                  .Push(157, 410)
                  saInpArr(15) = .BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
                  saInpArr(9) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(614576), StringTable.GetString(600304), 471, 3, 0, 0, 0, "", 0, 0)
                  saInpArr(10) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLineOutput_99, StringTable.GetString(614619), StringTable.GetString(600304), 471, 3, 0, 0, 0, "", 0, 0)
               End With

            '------------------------------------------------------------------
            Case 57, 418, 419, 420
               sHelpFile = StringTable.GetString(614664)

               ' Only the upper bound varies here: 43 for code 57 and 50 for the other three. Code
               ' 57's array cannot hold slots 44 to 50, so those rows must stay out of its path.
               Select Case iCode
                  Case 57
                     iRow = 43
                  Case 418
                     iRow = 50
                  Case 419
                     iRow = 50
                  Case 420
                     iRow = 50
               End Select
               ReDim saInpArr(iRow)

               With pobjOpt
                  ' Every code in this shared branch builds this opening group identically. Rows
                  ' up to slot 43 are common to all four codes.
                  .Push(150, 110, True)
                  saInpArr(7) = .BuildRow(StringTable.GetString(614719), 0, 1541, 2336, StringTable.GetString(614758), 145, 470)
                  saInpArr(29) = .BuildHeadingPanel(StringTable.GetString(614871), 0, 0, 0)
                  saInpArr(2) = .BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(614896), StringTable.GetString(97862), 2516, 0, 0, 0, 178, "", 0, 0, 0, 0)
                  saInpArr(1) = .BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(614949), StringTable.GetString(5768), 2515, 0, 0, 0, 178, "", 0, 0, 0, 0)
                  ' Slot 43 is the top index for code 57, so this spacer fills the last entry of
                  ' its array.
                  saInpArr(43) = .BuildSpacer(10)
                  saInpArr(37) = .BuildLabel(StringTable.GetString(614982), 0, 0, 0, 0)
                  saInpArr(28) = .BuildHeadingPanel(StringTable.GetString(615138), 0, 0, 0)
                  saInpArr(30) = .BuildSubHeadingPanel(StringTable.GetString(615167), 0, 0, 0, 0)
                  saInpArr(10) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(615262), StringTable.GetString(574589), 2337, 2, 400, 0, 0, "", 0, 0)
                  saInpArr(17) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(615303), StringTable.GetString(28070), 1542, 2338, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(38) = .BuildSpacer(10)
                  saInpArr(39) = .BuildLabel(StringTable.GetString(615336), 0, 0, 0, 0)
                  saInpArr(31) = .BuildSubHeadingPanel(StringTable.GetString(578256), 0, 0, 0, 0)
                  saInpArr(11) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(578309), StringTable.GetString(575152), 1491, 200, 0, 0, "", 0, 0, 0)
                  saInpArr(35) = .BuildSubHeadingPanel(StringTable.GetString(615512), 0, 0, 0, 0)
                  saInpArr(8) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(615543), StringTable.GetString(600304), 2339, 2, 400, 0, 0, "", 0, 0)

                  Select Case iCode
                     Case 57
                     Case 418
                        ' Codes 418 and 419 differ only in the heading string, the fourth argument
                        ' of slot 18 (544 versus 588), the label and fourth argument of slot 3,
                        ' and the two closing labels. Slot 45 is identical in both.
                        saInpArr(44) = .BuildHeadingPanel(StringTable.GetString(615580), 0, 0, 0)
                        saInpArr(18) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(615637), 1, 1441, 544, 0, 0, 178, StringTable.GetString(615682), 0, 0, 0)
                        saInpArr(45) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(615701), StringTable.GetString(581628), 39, 546, 0, 0, 178, "", 0, 0, 0)
                        saInpArr(3) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(615742), StringTable.GetString(609437), 39, 547, 0, 0, 178, "", 0, 0, 0)
                        saInpArr(46) = .BuildSpacer(10)
                        saInpArr(47) = .BuildLabel(StringTable.GetString(615789), 0, 0, 0, 0)
                        saInpArr(48) = .BuildLabel(StringTable.GetString(615912), 0, 0, 0, 0)
                     Case 419
                        saInpArr(44) = .BuildHeadingPanel(StringTable.GetString(616035), 0, 0, 0)
                        saInpArr(18) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(615637), 1, 1441, 588, 0, 0, 178, StringTable.GetString(615682), 0, 0, 0)
                        saInpArr(45) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(615701), StringTable.GetString(581628), 39, 546, 0, 0, 178, "", 0, 0, 0)
                        saInpArr(3) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(616108), StringTable.GetString(609437), 39, 579, 0, 0, 178, "", 0, 0, 0)
                        saInpArr(46) = .BuildSpacer(10)
                        saInpArr(47) = .BuildLabel(StringTable.GetString(616147), 0, 0, 0, 0)
                        saInpArr(48) = .BuildLabel(StringTable.GetString(616262), 0, 0, 0, 0)
                     ' Code 420 is the only code that writes slots 49 and 50, which is why its
                     ' bound is 50. For 418 and 419, those two slots stay Nothing. It also changes
                     ' the second argument of slot 18 to 0 and passes 1547 or 1444 where 418 and
                     ' 419 pass 39.
                     Case 420
                        saInpArr(44) = .BuildHeadingPanel(StringTable.GetString(616377), 0, 0, 0)
                        saInpArr(18) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(616426), 0, 1451, 601, 0, 0, 178, StringTable.GetString(616465), 0, 0, 0)
                        saInpArr(45) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(615701), StringTable.GetString(581628), 1547, 546, 0, 0, 178, "", 0, 0, 0)
                        saInpArr(3) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(616510), StringTable.GetString(609437), 1444, 605, 0, 0, 178, "", 0, 0, 0)
                        saInpArr(49) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(616549), StringTable.GetString(616598), 1547, 606, 0, 0, 178, "", 0, 0, 0)
                        saInpArr(50) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(616607), StringTable.GetString(616656), 1547, 607, 0, 0, 178, "", 0, 0, 0)
                        saInpArr(46) = .BuildSpacer(10)
                        saInpArr(47) = .BuildLabel(StringTable.GetString(616665), 0, 0, 0, 0)
                        saInpArr(48) = .BuildLabel(StringTable.GetString(616875), 0, 0, 0, 0)
                  End Select

                  ' Push(61, 110) begins the section common to all four codes again after the
                  ' per-code block.
                  .Push(61, 110)
                  saInpArr(32) = .BuildHeadingPanel(StringTable.GetString(617009), 0, 0, 0)
                  saInpArr(12) = .BuildCheckBox(StringTable.GetString(617009), 1, 2517, 0, "", 0, 0)
                  saInpArr(33) = .BuildHeadingPanel(StringTable.GetString(593673), 0, 0, 0)
                  saInpArr(4) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(584679), StringTable.GetString(5748), 1602, 2518, 60, 0, 118, "", 0, 0, 0)
                  .EndScan()
                  saInpArr(34) = .BuildLabel(StringTable.GetString(29085), 215, 0, 0, 0)
                  .BeginScan()
                  saInpArr(13) = .BuildCheckBox(StringTable.GetString(617032), 1, 2519, 0, "", 0, 0)
                  saInpArr(14) = .BuildCheckBox(StringTable.GetString(617065), 1, 2519, 0, "", 0, 0)
                  saInpArr(15) = .BuildCheckBox(StringTable.GetString(617082), 0, 2519, 0, "", 0, 0)
                  saInpArr(16) = .BuildCheckBox(StringTable.GetString(617153), 0, 2519, 0, "", 0, 0)
                  saInpArr(36) = .BuildHeadingPanel(StringTable.GetString(585461), 0, 0, 0)
                  saInpArr(5) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(576136), 51, 2520, 0, 0, 0, "", 0, 0, 0)

                  Select Case iCode
                     Case 57
                        saInpArr(3) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(617178), StringTable.GetString(581628), 39, 2521, 0, 0, 0, "", 0, 0, 0)
                        .EndScan()
                        saInpArr(18) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(585499), 0, 1615, 2522, 215, 230, 35, "", 0, 0, 0)
                        .BeginScan()
                  End Select

                  ' These four checkboxes follow whichever path the select above took. For code 57
                  ' they come after the BeginScan at 384, and for 418 to 420 after the BeginScan
                  ' at 371.
                  saInpArr(19) = .BuildCheckBox(StringTable.GetString(617193), 1, 2523, 0, "", 0, 0)
                  saInpArr(20) = .BuildCheckBox(StringTable.GetString(617236), 1, 2523, 0, "", 0, 0)
                  saInpArr(21) = .BuildCheckBox(StringTable.GetString(617263), 0, 2523, 0, "", 0, 0)
                  saInpArr(27) = .BuildCheckBox(StringTable.GetString(617322), 0, 2523, 0, "", 0, 0)
                  ' Push(120, 130) starts the closing group. In the common list rows, 115 is
                  ' passed as the width argument, unlike the other branches' copies.
                  .Push(120, 130)
                  saInpArr(40) = .BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                  saInpArr(9) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 115, 0, 0, "", 0, 0, 0)
                  saInpArr(41) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 115, 0, 0, "", 0, 0, 0)
                  saInpArr(42) = .BuildHeadingPanel(StringTable.GetString(617379), 0, 0, 0)
                  ' The six list rows in slots 6 and 22 to 26 share 1607 and 2514 and differ only
                  ' in label and third argument. Slots 25 and 26 pass 7, and the rest pass 0.
                  saInpArr(6) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(617422), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(22) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(423895), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(23) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(13121), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(24) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(584679), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(25) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(617447), 7, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(26) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(617464), 7, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
               End With

            '------------------------------------------------------------------
            Case 58
               sHelpFile = StringTable.GetString(574462)

               ' The highest slot written is 40. Slot 15 is reserved by the scatter call, so 41 to
               ' 46 and the other gaps remain Nothing.
               iRow = 46
               ReDim saInpArr(iRow)

               With pobjOpt
                  ' Code 54 starts with Push(176, 200) and the same help file. Here the second
                  ' argument is 390, and the text boxes pass 0 where code 54 passes 400.
                  .Push(176, 390)
                  saInpArr(34) = .BuildHeadingPanel(StringTable.GetString(617501), 0, 0, 0)
                  saInpArr(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(617540), StringTable.GetString(574589), 1194, 4, 0, 0, 0, "", 0, 0)
                  saInpArr(36) = .BuildHeadingPanel(StringTable.GetString(583677), 0, 0, 0)
                  saInpArr(2) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(583720), StringTable.GetString(579421), 223, 4, 0, 0, 0, "", 0, 0)
                  saInpArr(3) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(617591), StringTable.GetString(600304), 238, 4, 0, 0, 0, "", 0, 0)
                  saInpArr(37) = .BuildHeadingPanel(StringTable.GetString(601473), 0, 0, 0)
                  saInpArr(4) = .BuildButton(_ButtonType.Combo_4, StringTable.GetString(617630), StringTable.GetString(20311), 69, 269, 110, 0, 0, "", 0, 0, 0)
                  .Push(110, 110)
                  saInpArr(38) = .BuildHeadingPanel(StringTable.GetString(592984), 0, 0, 0)
                  saInpArr(32) = .BuildCheckBox(StringTable.GetString(617667), 1, 226, 0, "", 0, 0)
                  saInpArr(33) = .BuildCheckBox(StringTable.GetString(617692), 0, 226, 0, "", 0, 0)
                  saInpArr(40) = .BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                  saInpArr(6) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
                  saInpArr(5) = .BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                  ' This group builds a single scatter block with no SaveLevel or RestoreLevel
                  ' around it. The result goes to slot 14, and slot 15 is reserved.
                  .Push(110, 110)
                  saInpArr(39) = .BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                  saInpArr(7) = .BuildCheckBox(StringTable.GetString(614345), 1, 226, 0, "", 0, 0)
                  saInpArr(14) = .ScatterPlotCommand(_PlotSubType.ManyGroups, 15, saInpArr, 0, 0, 1, 1)
               End With

            '------------------------------------------------------------------
            Case 60

         End Select

      End Sub

   End Module
End Namespace
