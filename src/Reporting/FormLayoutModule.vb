' Builds the layout description for one settings form as an array of strings, using a builder
' object. A numeric form code selects the layout. The routine checks the code against four
' accepted values, picks a help file name and sizes the output array. It then fills chosen slots
' by calling the builder's Build methods one after another, with calls such as Push, BeginScan,
' EndScan, SetPosition, SaveLevel and RestoreLevel placed between them, so the order of calls is
' part of the layout. Most of the form is shared by the four codes, and nested Select blocks on
' the same code add the parts that differ. Results reach the caller only through ByRef parameters.
Namespace Reporting
''' <summary>
''' Holds a single layout routine; because it is a Module, that routine is shared and is called
''' without creating an instance.
''' </summary>
Module FormLayoutModule
    ''' <summary>
    ''' Every parameter is ByRef, but only HelpFileName, MaxButtons and Buttons are assigned here.
    ''' BaseB is used only through its methods and properties, and S only selects branches. If S is
    ''' not 339, 349, 350 or 351, the outer Select matches nothing, so all three outputs keep the
    ''' values the caller passed in, including a Buttons array that is not resized.
    ''' </summary>
    Sub BuildControls(ByRef S As Integer, ByRef HelpFileName As String, ByRef MaxButtons As Integer, ByRef Buttons() As String, ByRef BaseB As ButtonMetrics.ButtonWidthCalculator)

        Select Case S
            Case 339, 349, 350, 351
                ' Codes 349, 350 and 351 read the same string-table entry and so share one help
                ' file name; only 339 reads a different entry.
                Select Case S
                    Case 339
                        HelpFileName = StringTable.GetString(734853)
                    Case 351
                        HelpFileName = StringTable.GetString(735041)
                    Case 349
                        HelpFileName = StringTable.GetString(735041)
                    Case 350
                        HelpFileName = StringTable.GetString(735041)
                End Select
                ' The upper bound of 520 must cover the highest slot written below, which is 511,
                ' filled for codes 339, 351 and 349.
                MaxButtons = 520
                ' ReDim without Preserve creates a fresh array of 521 elements, indices 0 through
                ' 520, and drops whatever the caller's array held. Any slot that no call below
                ' assigns stays Nothing, and which slots get filled depends on S.
                ReDim Buttons(MaxButtons)
                Dim AR, MA, msg, msg2, Caption As String
                Dim LeftCol As Integer = 605
                ' The arguments are written as sums, so this first Push receives 110 and 110 with
                ' the flag True. Each later block of panels calls Push again with its own values
                ' before building.
                BaseB.Push(100 + 10, 100 + 10, True)
                Dim YSize As Integer = 135
                Dim XSize As Integer = 210
                ' MA is computed before AR, and both use an empty second argument, but the caption
                ' puts AR first.
                MA = BaseB.FormatNumberList(StringTable.GetString(735191), "")
                AR = BaseB.FormatNumberList(StringTable.GetString(728182), "")
                msg = AR
                msg2 = MA
                ' msg and msg2 are plain copies of AR and MA, so Caption is AR, then the separator
                ' string, then MA.
                Caption = msg & StringTable.GetString(37148) & msg2
                ' The slot number only decides where each result lands in Buttons and does not
                ' follow creation order; for example, slot 108 is filled here, well before slots
                ' 60, 70 or 1.
                Buttons(108) = BaseB.BuildRow(StringTable.GetString(614719), 0, 1450, 1280, Caption, 145, 250)
                Dim targ As String = StringTable.GetString(728281)
                Buttons(60) = BaseB.BuildHeadingPanel(targ, 0, 0, 0)
                ' TextSize starts at -1 and is set to 100 before its only uses, the four text
                ' boxes built with BuildSizedButton further down.
                Dim TextSize As Integer = -1
                Dim Size1 As Integer = 140
                Dim Width1 As Integer = 80
                Dim Dec1 As Integer = 3
                Dim beginvars As Integer = 125
                ' Column starts are chained from beginvars using the control size Size1 plus fixed
                ' gaps: endvars = 125 + 140 + 20 = 285, and begincovars = 285 + 140 + 15 = 440.
                Dim endvars As Integer = beginvars + Size1 + 20
                Dim begincovars As Integer = endvars + Size1 + 15
                ' This title is placed 11 units left of its column (125 - 11 = 114), while the
                ' next two titles are shifted 1 unit right, to 286 and 441.
                Buttons(70) = BaseB.BuildLabelTitle(StringTable.GetString(728320), beginvars - 11, 0, 0, 0)
                BaseB.EndScan()
                Buttons(71) = BaseB.BuildLabelTitle(StringTable.GetString(728337), endvars + 1, 0, 0, 0)
                Buttons(72) = BaseB.BuildLabelTitle(StringTable.GetString(728376), begincovars + 1, 0, 0, 0)
                ' From here each row follows the same sequence: BeginScan, the item for the
                ' leftmost position with column argument 0, EndScan, and then the items placed at
                ' endvars and begincovars. New rows added to this grid need the same sequence.
                BaseB.BeginScan()
                Buttons(65) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(735535), StringTable.GetString(735608), 1477, 1281, Size1, 0, Width1, "", 0, 0, 0)
                BaseB.EndScan()
                Buttons(68) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(735617), StringTable.GetString(199614), 1479, 1291, Size1, endvars, Dec1, "", 0, 0, 0)
                Buttons(69) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(735690), StringTable.GetString(199621), 1480, 1292, Size1, begincovars, Dec1, "", 0, 0, 0)
                BaseB.BeginScan()
                Buttons(64) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(735763), StringTable.GetString(735836), 1478, 1282, Size1, 0, Width1, "", 0, 0, 0)
                BaseB.EndScan()
                Buttons(66) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(735845), StringTable.GetString(199614), 1481, 1293, Size1, endvars, Dec1, "", 0, 0, 0)
                Buttons(67) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(735918), StringTable.GetString(199621), 1482, 1294, Size1, begincovars, Dec1, "", 0, 0, 0)
                BaseB.BeginScan()
                Buttons(29) = BaseB.BuildSpacer(10)
                Buttons(75) = BaseB.BuildHeadingPanel(StringTable.GetString(729567), 0, 0, 0)
                ' The second grid reuses the same three variables with a fixed spacing of 124,
                ' giving 164, 288 and 412, and beginoptions adds 70 for a fourth column at 482.
                ' Any later code that reads these variables sees these new values, not the first
                ' grid's values.
                beginvars = 164
                endvars = beginvars + 124
                begincovars = endvars + 124
                Dim beginoptions As Integer = begincovars + 70
                BaseB.SaveLevel()
                Buttons(14) = BaseB.BuildLabelTitle(StringTable.GetString(728917), beginvars, 0, 0, 0)
                Buttons(93) = BaseB.BuildLine(223, beginvars, 0, 0)
                Buttons(16) = BaseB.BuildLabelTitle(StringTable.GetString(728944), 0, 0, 0, 0)
                BaseB.EndScan()
                Buttons(8) = BaseB.BuildLabelTitle(StringTable.GetString(728986), beginvars, 0, 0, 0)
                Buttons(9) = BaseB.BuildLabelTitle(StringTable.GetString(729015), endvars, 0, 0, 0)
                Buttons(130) = BaseB.BuildLabelTitle(StringTable.GetString(728965), begincovars, 0, 0, 0)
                Buttons(131) = BaseB.BuildLabelTitle(StringTable.GetString(735991), beginoptions, 0, 0, 0)
                BaseB.BeginScan()
                Buttons(76) = BaseB.BuildLine(100, 0, 0, 0)
                BaseB.EndScan()
                ' Each grid column gets its own rule line. The widths 100, 100, 50 and 156 are
                ' written as constants and are not derived from the column spacing.
                Buttons(49) = BaseB.BuildLine(100, beginvars, 0, 0)
                Buttons(94) = BaseB.BuildLine(100, endvars, 0, 0)
                Buttons(136) = BaseB.BuildLine(50, begincovars, 0, 0)
                Buttons(137) = BaseB.BuildLine(156, beginoptions, 0, 0)
                BaseB.BeginScan()
                ' SetPosition(2) is called just before the first data row of this grid. TextSize
                ' is fixed at 100 here so that the text boxes in the next two rows all receive the
                ' same size.
                BaseB.SetPosition(2)
                TextSize = 100
                Buttons(10) = BaseB.BuildLabel(StringTable.GetString(729083), 0, 0, 0, 0)
                BaseB.EndScan()
                ' The text boxes pass TextSize as their size argument and the column start as
                ' their placement. The labels at begincovars are moved 4 units right, to 416.
                Buttons(1) = BaseB.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(736030), StringTable.GetString(93776), 1320, 0, TextSize, beginvars, 0, "", 0, 0, 0, 0)
                Buttons(2) = BaseB.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(736049), StringTable.GetString(91650), 1321, 0, TextSize, endvars, 0, "", 0, 0, 0, 0)
                Buttons(12) = BaseB.BuildLabel(StringTable.GetString(729701), begincovars + 4, 0, 0, 0)
                Buttons(140) = BaseB.BuildLabel(StringTable.GetString(729716), beginoptions, 0, 0, 0)
                BaseB.BeginScan()
                Buttons(11) = BaseB.BuildLabel(StringTable.GetString(729232), 0, 0, 0, 0)
                BaseB.EndScan()
                Buttons(3) = BaseB.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(736068), StringTable.GetString(94183), 1322, 0, TextSize, beginvars, 0, "", 0, 0, 0, 0)
                Buttons(4) = BaseB.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(736087), StringTable.GetString(91125), 1323, 0, TextSize, endvars, 0, "", 0, 0, 0, 0)
                Buttons(13) = BaseB.BuildLabel(StringTable.GetString(729816), begincovars + 4, 0, 0, 0)
                Buttons(141) = BaseB.BuildLabel(StringTable.GetString(729831), beginoptions, 0, 0, 0)
                BaseB.BeginScan()
                ' Spacers take signed values: -5 on both sides of the line built with width
                ' LeftCol (605), and -15 near the end. Other spacers use 0, 2, 3, 5 and 10.
                Buttons(78) = BaseB.BuildSpacer(-5)
                Buttons(79) = BaseB.BuildLine(LeftCol, 0, 0, 0)
                Buttons(80) = BaseB.BuildSpacer(-5)
                Buttons(17) = BaseB.BuildLabelTitle(StringTable.GetString(728965), 0, 0, 0, 0)
                BaseB.EndScan()
                ' These labels sit 5 units right of their column starts, at 169, 293 and 417.
                Buttons(27) = BaseB.BuildLabel(StringTable.GetString(729396), beginvars + 5, 0, 0, 0)
                Buttons(37) = BaseB.BuildLabel(StringTable.GetString(729411), endvars + 5, 0, 0, 0)
                Buttons(38) = BaseB.BuildLabel(StringTable.GetString(729868), begincovars + 5, 0, 0, 0)
                BaseB.BeginScan()
                Buttons(50) = BaseB.BuildSpacer(3)
                Buttons(51) = BaseB.BuildLabelTitle(StringTable.GetString(736106), 0, 0, 0, 0)
                BaseB.EndScan()
                Buttons(52) = BaseB.BuildLabel(StringTable.GetString(736151), beginvars + 5, 0, 0, 0)
                Buttons(53) = BaseB.BuildLabel(StringTable.GetString(736166), endvars + 5, 0, 0, 0)
                BaseB.BeginScan()
                Buttons(54) = BaseB.BuildSpacer(3)
                Buttons(143) = BaseB.BuildSpacer(2)
                Buttons(142) = BaseB.BuildLine(LeftCol, 0, 0, 0)
                Buttons(129) = BaseB.BuildSpacer(0)
                Buttons(128) = BaseB.BuildLabel(StringTable.GetString(729426), 0, 0, 0, 0)
                BaseB.EndScan()
                ' These two labels use fixed columns 250 and 420 instead of the computed grid
                ' columns.
                Buttons(223) = BaseB.BuildLabel(StringTable.GetString(729479), 250, 0, 0, 0)
                Buttons(224) = BaseB.BuildLabel(StringTable.GetString(729518), 420, 0, 0, 0)
                BaseB.BeginScan()
                Buttons(107) = BaseB.BuildHeadingPanel(StringTable.GetString(615138), 0, 0, 0)
                Buttons(448) = BaseB.BuildSubHeadingPanel(StringTable.GetString(729881), 0, 0, 0, 0)
                ' Both multi-line variable boxes pass the same arguments 2, 400, 0 and YSize (135)
                ' and the same second string ID; only their caption IDs and the numbers 1278 and
                ' 1279 differ.
                Buttons(426) = BaseB.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(633745), StringTable.GetString(574589), 1278, 2, 400, 0, YSize, "", 0, 0)
                Buttons(421) = BaseB.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(633768), StringTable.GetString(574589), 1279, 2, 400, 0, YSize, "", 0, 0)
                Buttons(447) = BaseB.BuildSubHeadingPanel(StringTable.GetString(578256), 0, 0, 0, 0)
                ' Single-variable boxes use XSize (210) and YSize (135). The five boxes in slots
                ' 434 to 438 also share 1693 and differ only in their caption strings.
                Buttons(442) = BaseB.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(578309), StringTable.GetString(575152), 1491, XSize, 0, YSize, "", 0, 0, 0)
                Buttons(446) = BaseB.BuildSubHeadingPanel(StringTable.GetString(615512), 0, 0, 0, 0)
                Buttons(434) = BaseB.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(718871), StringTable.GetString(575152), 1693, XSize, 0, YSize, "", 0, 0, 0)
                Buttons(435) = BaseB.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(718950), StringTable.GetString(575152), 1693, XSize, 0, YSize, "", 0, 0, 0)
                Buttons(436) = BaseB.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(718997), StringTable.GetString(575152), 1693, XSize, 0, YSize, "", 0, 0, 0)
                Buttons(437) = BaseB.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(719044), StringTable.GetString(575152), 1693, XSize, 0, YSize, "", 0, 0, 0)
                Buttons(438) = BaseB.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(719091), StringTable.GetString(575152), 1693, XSize, 0, YSize, "", 0, 0, 0)
                Buttons(432) = BaseB.BuildHeadingPanel(StringTable.GetString(729956), 0, 0, 0)
                Buttons(91) = BaseB.BuildCheckBox(StringTable.GetString(729999), 0, 131, 0, StringTable.GetString(730088), 0, 0)
                Buttons(43) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(730107), 0, 1612, 132, 190, 68, 200, "", 0, 0, 0)
                Buttons(44) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(730180), StringTable.GetString(118566), 814, 133, 0, 68, 200, "", 0, 0, 0)
                ' This Push uses 88 and 110. Every Push in this routine passes True as its third
                ' argument, except the one used only for code 339 further down.
                BaseB.Push(88, 110, True)
                Buttons(84) = BaseB.BuildHeadingPanel(StringTable.GetString(730536), 0, 0, 0)
                Buttons(6) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(730599), StringTable.GetString(576136), 51, 134, 90, 0, 118, "", 0, 0, 0)
                Buttons(5) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(584679), StringTable.GetString(5748), 1606, 147, 90, 0, 118, "", 0, 0, 0)
                BaseB.EndScan()
                Buttons(221) = BaseB.BuildLabel(StringTable.GetString(29085), 247, 0, 0, 0)
                BaseB.BeginScan()
                Buttons(77) = BaseB.BuildHeadingPanel(StringTable.GetString(730632), 0, 0, 0)
                Buttons(207) = BaseB.BuildCheckBox(StringTable.GetString(730673), 1, 1325, 0, "", 0, 0)
                Buttons(220) = BaseB.BuildCheckBox(StringTable.GetString(730718), 1, 1326, 0, "", 0, 0)
                Buttons(422) = BaseB.BuildCheckBox(StringTable.GetString(667277), 0, 1327, 0, StringTable.GetString(730759), 0, 0)
                ' FirstColumn is read from the builder at this point, after all the calls above.
                ' The indented check boxes that follow are placed 27 units to the right of it.
                beginvars = BaseB.FirstColumn + 27
                Buttons(423) = BaseB.BuildSpacer(5)
                ' Two groups of four check boxes use the same four caption IDs. The first group
                ' passes 162, with only its first box given 1. The second group passes 174, with
                ' all four boxes given 1.
                Buttons(425) = BaseB.BuildCheckBox(StringTable.GetString(667389), 1, 162, beginvars, "", 0, 0)
                Buttons(428) = BaseB.BuildCheckBox(StringTable.GetString(667465), 0, 162, beginvars, "", 0, 0)
                Buttons(429) = BaseB.BuildCheckBox(StringTable.GetString(667510), 0, 162, beginvars, "", 0, 0)
                Buttons(427) = BaseB.BuildCheckBox(StringTable.GetString(667416), 0, 162, beginvars, "", 0, 0)
                Buttons(424) = BaseB.BuildSpacer(10)
                Buttons(430) = BaseB.BuildCheckBox(StringTable.GetString(667843), 0, 1328, 0, StringTable.GetString(730810), 0, 0)
                Buttons(431) = BaseB.BuildSpacer(5)
                Buttons(433) = BaseB.BuildCheckBox(StringTable.GetString(667389), 1, 174, beginvars, "", 0, 0)
                Buttons(440) = BaseB.BuildCheckBox(StringTable.GetString(667465), 1, 174, beginvars, "", 0, 0)
                Buttons(441) = BaseB.BuildCheckBox(StringTable.GetString(667510), 1, 174, beginvars, "", 0, 0)
                Buttons(439) = BaseB.BuildCheckBox(StringTable.GetString(667416), 1, 174, beginvars, "", 0, 0)
                beginvars = 260
                endvars = 480
                begincovars = 490
                Dim colx As Integer = 420
                Dim ListWidth As Integer = 160
                Dim BoxHeight As Integer = 150
                Dim x3 As Integer = 290
                Dim col1 As Integer = 400
                Dim TextHeight As Integer = 250
                ' Push with 170 and 110 starts the section where the code-specific panels are
                ' added.
                BaseB.Push(170, 110, True)
                Buttons(95) = BaseB.BuildHeadingPanel(StringTable.GetString(730853), 0, 0, 0)
                ' These four check boxes are built for every accepted code; 148 is shared by the
                ' first pair and 1694 by the second pair.
                Buttons(461) = BaseB.BuildCheckBox(StringTable.GetString(736181), 1, 148, 0, "", 0, 0)
                Buttons(462) = BaseB.BuildCheckBox(StringTable.GetString(617153), 0, 148, 0, "", 0, 0)
                Buttons(463) = BaseB.BuildCheckBox(StringTable.GetString(730975), 0, 1694, 0, "", 0, 0)
                Buttons(464) = BaseB.BuildCheckBox(StringTable.GetString(730988), 1, 1694, 0, "", 0, 0)
                ' This block depends on the code. Codes 339, 351 and 349 fill slot 498 and slots
                ' in the range 469 to 483, while 350 fills slots 506 and 487 to 489. Only 339
                ' fills 482 and 483, and only 351 and 349 fill 471.
                Select Case S
                    Case 339
                        Buttons(498) = BaseB.BuildHeadingPanel(StringTable.GetString(736210), 0, 0, 0)
                        Buttons(469) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(685283), 0, 1484, 2540, 380, 0, 130, StringTable.GetString(736301), 0, 0, 0)
                        Buttons(470) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(736338), StringTable.GetString(118566), 771, 2541, 0, 0, 130, "", 0, 0, 0)
                        Buttons(476) = BaseB.BuildCheckBox(StringTable.GetString(736377), 0, 2543, 0, "", 0, 0)
                        Buttons(479) = BaseB.BuildCheckBox(StringTable.GetString(736406), 0, 2543, 0, "", 0, 0)
                        Buttons(482) = BaseB.BuildCheckBox(StringTable.GetString(736429), 1, 2543, 0, "", 0, 0)
                        Buttons(483) = BaseB.BuildCheckBox(StringTable.GetString(736454), 0, 2543, 0, "", 0, 0)
                    Case 351
                        Buttons(498) = BaseB.BuildHeadingPanel(StringTable.GetString(731971), 0, 0, 0)
                        Buttons(469) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(732070), 1, 1465, 1331, 420, 0, 180, StringTable.GetString(736533), 0, 0, 0)
                        Buttons(470) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(732140), StringTable.GetString(101048), 1471, 1336, 0, 0, 180, "", 0, 0, 0)
                        Buttons(471) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(732140), StringTable.GetString(732199), 1472, 1335, 0, 0, 180, "", 0, 0, 0)
                        Buttons(476) = BaseB.BuildCheckBox(StringTable.GetString(736377), 1, 1319, 0, "", 0, 0)
                        Buttons(479) = BaseB.BuildCheckBox(StringTable.GetString(736406), 1, 1319, 0, "", 0, 0)
                    Case 349
                        Buttons(498) = BaseB.BuildHeadingPanel(StringTable.GetString(732335), 0, 0, 0)
                        Buttons(469) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(732070), 1, 1468, 1332, 420, 0, 160, StringTable.GetString(736533), 0, 0, 0)
                        ' For 349 the two combos are swapped compared with 351: the one passing
                        ' 1472 goes into slot 470 and the one passing 1471 goes into slot 471.
                        ' Their captions and the numbers 1339 and 1340 also differ from those used
                        ' for 351.
                        Buttons(470) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(732445), StringTable.GetString(732199), 1472, 1340, 0, 0, 160, "", 0, 0, 0)
                        Buttons(471) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(732445), StringTable.GetString(101048), 1471, 1339, 0, 0, 160, "", 0, 0, 0)
                        Buttons(476) = BaseB.BuildCheckBox(StringTable.GetString(736377), 1, 1329, 0, "", 0, 0)
                        Buttons(479) = BaseB.BuildCheckBox(StringTable.GetString(736406), 1, 1329, 0, "", 0, 0)
                    Case 350
                        Buttons(506) = BaseB.BuildHeadingPanel(StringTable.GetString(736552), 0, 0, 0)
                        Buttons(487) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(616549), StringTable.GetString(101041), 771, 2544, 0, 0, 0, "", 0, 0, 0)
                        Buttons(488) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(616607), StringTable.GetString(736633), 771, 2545, 0, 0, 0, "", 0, 0, 0)
                        Buttons(489) = BaseB.BuildCheckBox(StringTable.GetString(736642), 1, 1330, 0, "", 0, 0)
                End Select
                ' Push with 95 and 110 opens the second code-specific section. It first builds a
                ' heading and two check boxes that are shared by all four codes.
                BaseB.Push(95, 110, True)
                Buttons(496) = BaseB.BuildHeadingPanel(StringTable.GetString(736701), 0, 0, 0)
                Buttons(465) = BaseB.BuildCheckBox(StringTable.GetString(736788), 0, 148, 0, "", 0, 0)
                Buttons(466) = BaseB.BuildCheckBox(StringTable.GetString(730975), 0, 148, 0, "", 0, 0)
                ' This block follows the same split as the one above. Codes 339, 351 and 349 fill
                ' slots 510, 511, 473 and 484, with 474 added only for 351 and 349, while 350
                ' fills slots 507 and 490 to 492.
                Select Case S
                    Case 339
                        Buttons(510) = BaseB.BuildHeadingPanel(StringTable.GetString(736831), 0, 0, 0)
                        Buttons(511) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(685283), 0, 1485, 2540, 380, 0, 130, "", 0, 0, 0)
                        Buttons(473) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(736920), StringTable.GetString(101062), 772, 2542, 0, 0, 130, "", 0, 0, 0)
                        Buttons(484) = BaseB.BuildCheckBox(StringTable.GetString(736377), 0, 2543, 0, "", 0, 0)
                    Case 351
                        Buttons(510) = BaseB.BuildHeadingPanel(StringTable.GetString(733053), 0, 0, 0)
                        Buttons(511) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(732070), 0, 1466, 1333, 420, 0, 180, StringTable.GetString(736949), 0, 0, 0)
                        Buttons(473) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(733163), StringTable.GetString(661053), 1474, 1337, 0, 0, 180, "", 0, 0, 0)
                        Buttons(474) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(733163), StringTable.GetString(733220), 1473, 1338, 0, 0, 180, "", 0, 0, 0)
                        Buttons(484) = BaseB.BuildCheckBox(StringTable.GetString(736377), 0, 1319, 0, "", 0, 0)
                    Case 349
                        Buttons(510) = BaseB.BuildHeadingPanel(StringTable.GetString(733227), 0, 0, 0)
                        Buttons(511) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(732070), 0, 1469, 1334, 420, 0, 150, StringTable.GetString(736949), 0, 0, 0)
                        Buttons(473) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(733323), StringTable.GetString(733220), 1473, 1342, 0, 0, 150, "", 0, 0, 0)
                        Buttons(474) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(733323), StringTable.GetString(661053), 1474, 1341, 0, 0, 150, "", 0, 0, 0)
                        Buttons(484) = BaseB.BuildCheckBox(StringTable.GetString(736377), 0, 1329, 0, "", 0, 0)
                    Case 350
                        Buttons(507) = BaseB.BuildHeadingPanel(StringTable.GetString(736968), 0, 0, 0)
                        Buttons(490) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(616549), StringTable.GetString(679041), 772, 2546, 0, 0, 165, "", 0, 0, 0)
                        Buttons(491) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(616607), StringTable.GetString(607268), 772, 2547, 0, 0, 165, "", 0, 0, 0)
                        Buttons(492) = BaseB.BuildCheckBox(StringTable.GetString(737039), 0, 1330, 0, "", 0, 0)
                End Select
                ' Only code 339 adds this extra panel. The Case 351 branch is empty, and 349 and
                ' 350 match no case, so for those three codes this block builds nothing and calls
                ' no Push.
                Select Case S
                    Case 339
                        ' This is the only Push in the routine called with two arguments.
                        BaseB.Push(165, 110)
                        Buttons(497) = BaseB.BuildHeadingPanel(StringTable.GetString(733629), 0, 0, 0)
                        Buttons(467) = BaseB.BuildCheckBox(StringTable.GetString(737088), 0, 148, 0, "", 0, 0)
                        Buttons(468) = BaseB.BuildCheckBox(StringTable.GetString(737141), 0, 148, 0, "", 0, 0)
                    Case 351
                End Select
                BaseB.Push(160, 115, True)
                Buttons(443) = BaseB.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                Buttons(450) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                Buttons(451) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 0, 0, 0, "", 0, 0, 0)
                Buttons(92) = BaseB.BuildHeadingPanel(StringTable.GetString(617379), 0, 0, 0)
                ' These eight lists all pass 1607 and 2514. They differ only in caption and in the
                ' third argument, which runs 0, 0, 2, 6, 6, 6, 5 and 3 in call order.
                Buttons(508) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(13121), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                Buttons(509) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(737178), 0, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                Buttons(457) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(624449), 2, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                Buttons(7) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(617422), 6, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                Buttons(19) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(734677), 6, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                Buttons(15) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(734716), 6, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                Buttons(20) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(692512), 5, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                Buttons(456) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(651161), 3, 1607, 2514, 0, 0, 0, "", 0, 0, 0)
                BaseB.EndScan()
                ' Built after EndScan, this check box is placed at column 330 instead of column 0.
                Buttons(88) = BaseB.BuildCheckBox(StringTable.GetString(669917), 0, 483, 330, "", 0, 0)
                BaseB.BeginScan()
                Buttons(444) = BaseB.BuildHeadingPanel(StringTable.GetString(669544), 0, 0, 0)
                Buttons(453) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(669577), 1, 91, 175, 0, 0, 0, "", 0, 0, 0)
                Buttons(454) = BaseB.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(669620), 1, 1504, 176, 225, 0, 0, StringTable.GetString(734763), 0, 0, 0)
                ' The column is calculated when this call is made: the builder's current
                ' FirstColumn plus its Padding, minus 3.
                Buttons(458) = BaseB.BuildLabelTitle(StringTable.GetString(669684), BaseB.FirstColumn + BaseB.Padding - 3, 0, 0, 0)
                Buttons(459) = BaseB.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(669759), StringTable.GetString(28070), 1505, 177, 300, 0, 0, "", 0, 0, 0)
                BaseB.Push(165, 80, True)
                Buttons(265) = BaseB.BuildHeadingPanel(StringTable.GetString(734806), 0, 0, 0)
                ' Column positions are chained from Pos1: 35, 45 (35 + 10), 195, 345 and 505. The
                ' check boxes below use Pos2 and Pos3.
                Dim Pos1 As Integer = 35
                Dim Pos2 As Integer = Pos1 + 10
                Dim Pos3 As Integer = Pos2 + 150
                Dim Pos4 As Integer = Pos3 + 150
                Dim Pos5 As Integer = Pos4 + 160
                ' SaveLevel and RestoreLevel enclose the first check box and its bar-chart
                ' command. The second check box and command, at Pos3, are built only after the
                ' level saved here has been restored.
                BaseB.SaveLevel()
                Buttons(268) = BaseB.BuildCheckBox(StringTable.GetString(737201), 1, 184, Pos2, "", 0, 0)
                ' BuildButtonCommand receives the Buttons array itself together with 274. When the
                ' call is made, the array holds only the slots filled above, so moving this call
                ' earlier or later changes what the array contains at that point.
                Buttons(273) = BaseB.BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonBarChart2_72, 274, Buttons, 0, Pos2, 0, 1, 1, 0, 0, 0)
                BaseB.RestoreLevel()
                Buttons(269) = BaseB.BuildCheckBox(StringTable.GetString(737226), 1, 184, Pos3, "", 0, 0)
                Buttons(277) = BaseB.BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonBarChart2_72, 278, Buttons, 0, Pos3, 0, 1, 1, 0, 0, 0)
                Buttons(275) = BaseB.BuildSpacer(-15)
                ' After a -15 spacer, this check box is placed 11 units to the right of the
                ' builder's FirstColumn as read at this call, and it is the last control built for
                ' every accepted code.
                Buttons(276) = BaseB.BuildCheckBox(StringTable.GetString(670280), 1, 297, BaseB.FirstColumn + 11, "", 0, 0)
        End Select
    End Sub

End Module
End Namespace
