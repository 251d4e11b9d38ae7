' Fills a string array with descriptors for one layout, chosen by a call code; only code 400 is
' handled. Each stored entry is returned by a method of the passed
' ButtonMetrics.ButtonWidthCalculator, which is fed captions looked up in StringTable by numeric
' id and column positions worked out once at the top of the branch. Calls to Push, EndScan,
' BeginScan, SaveLevel, RestoreLevel and SetYOffset return nothing that is used, so they matter
' only for their effect on the calculator, and each Build call runs under whatever those calls
' left before it. Moving a Build call across one of them can change its result. The caller gets
' the title string, the top slot index and the filled array back through the ByRef parameters.
Namespace Reporting
    Module LayoutBuilder3
        ''' <summary>
        ''' Every parameter is ByRef. For sCall 400 the method overwrites ps, SIn and sSI. For any
        ''' other value it returns with all three untouched, so a caller must not assume sSI was
        ''' resized. widthCalc is the caller's own object, so whatever the calls below leave in it
        ''' is still there after the method returns.
        ''' </summary>
        Public Sub BuildControlLayout(ByRef sCall As Integer, ByRef ps As String, ByRef SIn As Integer, ByRef sSI() As String, ByRef widthCalc As ButtonMetrics.ButtonWidthCalculator)

            ' Holds item-list text and is reused for the List_1 controls at slots 85, 55, 88 and
            ' 96. It is reloaded just before each of them, so no value carries from one control to
            ' the next.
            Dim sTmp As String

            ' Code 400 is the only branch, and there is no Case Else.
            Select Case sCall
                Case 400
                    ps = StringTable.GetString(584272)
                    ' SIn is the upper bound handed back to the caller, and the ReDim below sizes
                    ' the array from it, giving slots 0 through 319 (320 entries). The highest
                    ' slot written below is 319, so using a slot number above 319 also needs SIn
                    ' raised.
                    SIn = 319
                    ' ReDim without Preserve discards whatever array the caller passed in, and any
                    ' slot not assigned below stays Nothing. Assignments are sparse and out of
                    ' order (81, 63, 126, 7, ...), so a control is identified by its slot number,
                    ' not by where it appears in this code.
                    ReDim sSI(SIn)

                    '   COL coordinates in descriptions
                    Dim c2X = 4
                    Dim c3X = 11

                    '   Common Parameter column
                    Dim cpX = 120
                    '   Group 1 Column
                    Dim c1X = 215
                    '   position value in a col
                    Dim xPosStep = c1X + 32
                    '   Group 2
                    Dim c2aX = c1X + 220
                    '   Column 2 starting position (x)
                    Dim c2bX = c1X + 240
                    ' With c1X = 215, the derived columns are xPosStep = 247, c2aX = 435 and c2bX
                    ' = 455. Changing c1X shifts all three together, while cpX stays at 120 on its
                    ' own.
                    Dim dh As Integer
                    Dim w As Integer
                    Dim dd As Integer
                    Dim xx As Integer

                    ' dh = 44 is the last position-style argument given to every BuildSizedButton
                    ' call below (slots 116, 117, 69, 114, 115).
                    dh = 44

                    ' Push gets c1X (215) and 220, the same 220 that separates c2aX from c1X.
                    ' Every Build call up to the next Push, at the Unequal N heading, comes after
                    ' this call.
                    widthCalc.Push(c1X, 220, True)

                    sSI(81) = widthCalc.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                    sSI(63) = widthCalc.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(598892), StringTable.GetString(574821), 5, 0, 0, 0, 0, "", 0, 0)

                    sSI(126) = widthCalc.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(620967), StringTable.GetString(574821), 6, 0, 0, 0, 0, "", 0, 0)
                    ' Slots 7 and 8 pass cpX = 120, 45 and c1X - 10 = 205 as their position
                    ' arguments. They differ from each other only in strings and in the two
                    ' numbers before cpX.
                    sSI(7) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(777518), StringTable.GetString(2626), 1728, 1041, cpX, 45, c1X - 10, "", 0, 0, 0)
                    sSI(8) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(777561), StringTable.GetString(2606), 1729, 1040, cpX, 45, c1X - 10, "", 0, 0, 0)

                    sSI(121) = widthCalc.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5, StringTable.GetString(720141), StringTable.GetString(574821), 6, 0, 0, 0, 0, "", 0, 0)

                    sSI(2) = widthCalc.BuildHeadingPanel(StringTable.GetString(602893), 0, 0, 0)
                    ' Unlike slots 7 and 8, slot 54 passes fixed numbers (60, 0, 0) rather than
                    ' column variables.
                    sSI(54) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(777604), StringTable.GetString(20296), 1824, 1021, 60, 0, 0, "", 0, 0, 0)


                    ' w = 380 is the width argument for slots 6, 5 and 10. It is set to 300 before
                    ' slot 201.
                    w = 380
                    sSI(6) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(777663), 0, 1736, 35, w, 0, 0, StringTable.GetString(777726), 0, 0, 0)

                    ' widthCalc.Padding is read at this moment, so any change to Padding by the
                    ' calls above changes this argument. With a Padding of 30, for example, slot 5
                    ' gets 20.
                    sSI(5) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(777739), StringTable.GetString(777800), 1737, 1022, w, 45, widthCalc.Padding - 10, "", 0, 0, 0)


                    sSI(105) = widthCalc.BuildLabelTitle(StringTable.GetString(777839), 0, 0, 0, 0)

                    ' Every EndScan in this method is followed, after one or two controls given
                    ' explicit position arguments (xPosStep, c2aX, c2bX, xx + 100 or fixed
                    ' numbers), by a BeginScan. The pairs never nest, and ordinary controls sit
                    ' outside them.
                    widthCalc.EndScan()


                    ' Slots 116 and 117 differ in caption, in field argument (33 vs 34) and in x
                    ' argument: xPosStep = 247 vs c2aX = 435. This puts one in each group column.
                    ' Slots 114 and 115 repeat the same 33/34 and column split.
                    sSI(116) = widthCalc.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(777894), StringTable.GetString(5768), 33, 0, cpX, xPosStep, dh, "", 0, 0, 0, 0)
                    sSI(117) = widthCalc.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(777901), StringTable.GetString(5768), 34, 0, cpX, c2aX, dh, "", 0, 0, 0, 0)
                    widthCalc.BeginScan()


                    sSI(66) = widthCalc.BuildLabelTitle(StringTable.GetString(777908), 0, 0, 0, 0)

                    widthCalc.EndScan()

                    ' Slot 69 has only a group-1 partner, so this pair holds a single sized
                    ' control.
                    sSI(69) = widthCalc.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(777969), StringTable.GetString(101069), 1203, 0, cpX, xPosStep, dh, "", 0, 0, 0, 0)
                    widthCalc.BeginScan()

                    sSI(106) = widthCalc.BuildLabelTitle(StringTable.GetString(777974), 0, 0, 0, 0)

                    widthCalc.EndScan()

                    sSI(114) = widthCalc.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(778027), StringTable.GetString(101062), 33, 0, cpX, xPosStep, dh, "", 0, 0, 0, 0)
                    sSI(115) = widthCalc.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3, StringTable.GetString(778036), StringTable.GetString(101062), 34, 0, cpX, c2aX, dh, "", 0, 0, 0, 0)
                    widthCalc.BeginScan()

                    sSI(11) = widthCalc.BuildHeadingPanel(StringTable.GetString(191267), 0, 0, 0)

                    dd = widthCalc.Padding - 10
                    ' Slot 10 reuses w = 380 from slot 6, and the two differ in the second numeric
                    ' argument (1 vs 0) and the field argument (1738 vs 1736).
                    sSI(10) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(778045), 1, 1738, 35, w, 0, 0, "", 0, 0, 0)

                    sSI(14) = widthCalc.BuildHeadingPanel(StringTable.GetString(20552), 0, 0, 0)

                    ' Slot 40 is the subheading for the design list at slot 41, whose item text is
                    ' built below.
                    sSI(40) = widthCalc.BuildSubHeadingPanel(StringTable.GetString(778106), 0, 0, 0, 0)

                    '   Available designs
                    Dim s1, s1a, s1b, s1c As String
                    Dim s2, s2a, s2b, s2c As String
                    Dim s3, s3a, s3b, s3c As String
                    Dim s4, s4a, s4b, s4c As String
                    Dim s5, s5a, s5b, s5c As String
                    Dim s6, s6a, s6b, s6c As String
                    Dim s7, s7a, s7b, s7c As String
                    Dim s8, s8a, s8b, s8c As String
                    Dim s9, s9a, s9b, s9c As String
                    Dim sLbl1, sLbl2, sLbl3, sLbl4, sLbl5, sLbl6, sLbl7, sLbl8, sLbl9 As String
                    Dim sss As String

                    ' Each of the nine design entries joins three table strings in a, b, c order
                    ' with no separator, so swapping the parts changes the text that reaches slot
                    ' 41.
                    s1a = StringTable.GetString(778143)
                    s1b = StringTable.GetString(778305)
                    s1c = StringTable.GetString(778467)
                    s1 = s1a & s1b & s1c
                    s2a = StringTable.GetString(778629)
                    s2b = StringTable.GetString(778791)
                    s2c = StringTable.GetString(778953)
                    s2 = s2a & s2b & s2c
                    s3a = StringTable.GetString(779115)
                    s3b = StringTable.GetString(779277)
                    s3c = StringTable.GetString(779439)
                    s3 = s3a & s3b & s3c
                    s4a = StringTable.GetString(779601)
                    s4b = StringTable.GetString(779763)
                    s4c = StringTable.GetString(779925)
                    s4 = s4a & s4b & s4c
                    s5a = StringTable.GetString(780087)
                    s5b = StringTable.GetString(780249)
                    s5c = StringTable.GetString(780411)
                    s5 = s5a & s5b & s5c
                    s6a = StringTable.GetString(780573)
                    s6b = StringTable.GetString(780735)
                    s6c = StringTable.GetString(780897)
                    s6 = s6a & s6b & s6c
                    s7a = StringTable.GetString(781059)
                    s7b = StringTable.GetString(781221)
                    s7c = StringTable.GetString(781383)
                    s7 = s7a & s7b & s7c
                    s8a = StringTable.GetString(781545)
                    s8b = StringTable.GetString(781707)
                    s8c = StringTable.GetString(781869)
                    s8 = s8a & s8b & s8c
                    s9a = StringTable.GetString(782031)
                    s9b = StringTable.GetString(782193)
                    s9c = StringTable.GetString(782355)
                    s9 = s9a & s9b & s9c

                    ' One label per design entry, used in the same position within each appended
                    ' group below.
                    sLbl1 = StringTable.GetString(782517)
                    sLbl2 = StringTable.GetString(782598)
                    sLbl3 = StringTable.GetString(782679)
                    sLbl4 = StringTable.GetString(782760)
                    sLbl5 = StringTable.GetString(782841)
                    sLbl6 = StringTable.GetString(782922)
                    sLbl7 = StringTable.GetString(783003)
                    sLbl8 = StringTable.GetString(783084)
                    sLbl9 = StringTable.GetString(783165)
                    ' sss starts empty so the first append carries no earlier text. Each following
                    ' line appends one entry, its label and a closing table string, in that order,
                    ' nine times. After two lines, for example, sss is s1 & sLbl1 & t1 & s2 &
                    ' sLbl2 & t2, where t1 and t2 are the closing strings.
                    sss = ""
                    sss = sss & s1 & sLbl1 & StringTable.GetString(783246)
                    sss = sss & s2 & sLbl2 & StringTable.GetString(783406)
                    sss = sss & s3 & sLbl3 & StringTable.GetString(783574)
                    sss = sss & s4 & sLbl4 & StringTable.GetString(783691)
                    sss = sss & s5 & sLbl5 & StringTable.GetString(783798)
                    sss = sss & s6 & sLbl6 & StringTable.GetString(783903)
                    sss = sss & s7 & sLbl7 & StringTable.GetString(783922)
                    sss = sss & s8 & sLbl8 & StringTable.GetString(784056)
                    sss = sss & s9 & sLbl9 & StringTable.GetString(784188)
                    ' Slot 41 is the only control given this combined text as its item argument.
                    ' Its width is 300, with 1 as the second numeric argument.
                    sSI(41) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(784257), 1, 1825, 1037, 300, 0, 0, sss, 0, 0, 0)


                    ' Slots 64 and 65 share the same caption string and the 1037 argument. They
                    ' differ only in field argument (1758 vs 1759) and width (130 vs 360).
                    sSI(64) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(784290), 0, 1758, 1037, 130, 0, 0, "", 0, 0, 0)
                    sSI(65) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(784290), 0, 1759, 1037, 360, 0, 0, "", 0, 0, 0)


                    ' Slot 315 passes its own table string as item text, unlike slots 64 and 65,
                    ' which pass "".
                    sSI(315) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(784333), 0, 1823, 1037, 220, 0, 0, StringTable.GetString(784380), 0, 0, 0)
                    ' Slots 122 and 123 are built from the same subheading string and the same
                    ' arguments.
                    sSI(122) = widthCalc.BuildSubHeadingPanel(StringTable.GetString(784467), 0, 0, 0, 0)
                    sSI(123) = widthCalc.BuildSubHeadingPanel(StringTable.GetString(784467), 0, 0, 0, 0)

                    '   Output select
                    sSI(70) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(576136), 9, 52, cpX, 0, 0, "", 0, 0, 0)

                    sTmp = StringTable.GetString(784518)

                    ' sTmp was loaded on the line above and becomes the item text. The same
                    ' load-then-build step repeats for slots 55, 88 and 96.
                    sSI(85) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(784700), 1, 1732, 1035, 190, 0, 0, sTmp, 0, 0, 0)
                    widthCalc.EndScan()

                    ' Slots 86 and 87 sit at c2bX = 455 with width 120 and 25. The same two
                    ' captions come back in pairs 56/57, 89/90 and 97/98. The later pairs pass
                    ' 1039 and 1044 where these pass 1036 and 1038.
                    sSI(86) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(784749), StringTable.GetString(28070), 1735, 1036, 120, c2bX, 25, "", 0, 0, 0)
                    sSI(87) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(784768), StringTable.GetString(28070), 1734, 1038, 120, c2bX, 25, "", 0, 0, 0)
                    widthCalc.BeginScan()


                    '   Choose lists next to it
                    w = 300
                    ' FirstColumn and Padding are read from widthCalc when each call runs, so
                    ' these arguments reflect whatever the preceding BeginScan and Build calls
                    ' left in the calculator.
                    sSI(201) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(784787), StringTable.GetString(784850), 1757, 1038, w, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)
                    ' dd = 300 gives the same width as w to slots 316, 58 and their later
                    ' counterparts. Because it is a separate variable, those widths can be changed
                    ' without touching the 201–204 controls.
                    dd = 300
                    sSI(316) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(784895), StringTable.GetString(784950), 1757, 1038, dd, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)
                    sSI(58) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(784961), StringTable.GetString(5586), 1757, 1038, dd, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)

                    sTmp = StringTable.GetString(785010)
                    ' Same shape as slot 85 (1732, 1035, width 190), with its own caption and item
                    ' text.
                    sSI(55) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(785194), 1, 1732, 1035, 190, 0, 0, sTmp, 0, 0, 0)
                    widthCalc.EndScan()

                    sSI(56) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(784749), StringTable.GetString(28070), 1735, 1036, 120, c2bX, 25, "", 0, 0, 0)
                    sSI(57) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(784768), StringTable.GetString(28070), 1734, 1038, 120, c2bX, 25, "", 0, 0, 0)
                    widthCalc.BeginScan()


                    ' This block mirrors the one above: slots 202, 317 and 59 take the places of
                    ' 201, 316 and 58 with different captions.
                    sSI(202) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(785251), StringTable.GetString(784850), 1757, 1038, w, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)
                    sSI(317) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(785322), StringTable.GetString(784950), 1757, 1038, dd, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)

                    ' Slot 59 passes an empty second string where slot 58 passed a table string.
                    ' Slots 60 and 61 do the same.
                    sSI(59) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(785381), "", 1757, 1038, dd, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)

                    sSI(95) = widthCalc.BuildSubHeadingPanel(StringTable.GetString(785434), 0, 0, 0, 0)


                    ' Slot 71 repeats the 9, 52, cpX arguments of slot 70 and opens the second
                    ' half of the output selection.
                    sSI(71) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(581637), StringTable.GetString(609437), 9, 52, cpX, 0, 0, "", 0, 0, 0)

                    sTmp = StringTable.GetString(785483)

                    sSI(88) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(785665), 1, 1733, 1037, 190, 0, 0, sTmp, 0, 0, 0)
                    widthCalc.EndScan()

                    sSI(89) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(784749), StringTable.GetString(28070), 1735, 1039, 120, c2bX, 25, "", 0, 0, 0)
                    sSI(90) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(784768), StringTable.GetString(28070), 1734, 1044, 120, c2bX, 25, "", 0, 0, 0)
                    widthCalc.BeginScan()

                    sSI(203) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(785712), StringTable.GetString(785773), 1757, 1038, w, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)
                    sSI(318) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(785812), StringTable.GetString(784950), 1757, 1038, dd, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)
                    sSI(60) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(785867), "", 1757, 1038, dd, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)

                    sTmp = StringTable.GetString(785916)
                    ' Slot 102 is built between loading sTmp and using it for slot 96. sTmp
                    ' reaches slot 96 unchanged because slot 102 passes "" as its item text.
                    sSI(102) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(786098), 0, 1755, 1037, 110, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)
                    sSI(96) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(786163), 1, 1733, 1037, 190, 0, 0, sTmp, 0, 0, 0)
                    widthCalc.EndScan()

                    sSI(97) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(784749), StringTable.GetString(28070), 1735, 1039, 120, c2bX, 25, "", 0, 0, 0)
                    sSI(98) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(784768), StringTable.GetString(28070), 1734, 1044, 120, c2bX, 25, "", 0, 0, 0)
                    widthCalc.BeginScan()

                    sSI(204) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(786218), StringTable.GetString(785773), 1757, 1038, w, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)
                    sSI(319) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(786287), StringTable.GetString(784950), 1757, 1038, dd, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)
                    sSI(61) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(786346), "", 1757, 1038, dd, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)

                    ' Slots 100 and 101 close this group before the Push that starts the Unequal N
                    ' section.
                    sSI(100) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(786399), 0, 1755, 1037, 110, widthCalc.FirstColumn, widthCalc.Padding, "", 0, 0, 0)
                    sSI(101) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(786472), 0, 1756, 1037, 300, 0, 0, "", 0, 0, 0)

                    widthCalc.Push(115, 110, True)

                    '=================================================================================================
                    '   Unequal N option
                    '=================================================================================================

                    '   Unequal group option
                    sSI(170) = widthCalc.BuildHeadingPanel(StringTable.GetString(786535), 0, 0, 0)

                    '   Unequal N values for 3 groups
                    sSI(171) = widthCalc.BuildCheckBox(StringTable.GetString(786586), 1, 11, 0, "", 0, 0)
                    ' Check boxes in the Unequal N section mostly pass 1 as their first numeric
                    ' argument. Those in the later section pass 0, except slots 313 and 314.
                    sSI(172) = widthCalc.BuildCheckBox(StringTable.GetString(786629), 1, 11, 0, "", 0, 0)
                    ' Of slots 171 to 173, only slot 173 passes a fifth string argument.
                    sSI(173) = widthCalc.BuildCheckBox(StringTable.GetString(786684), 1, 11, 0, StringTable.GetString(786793), 0, 0)
                    widthCalc.EndScan()

                    ' Slot 142 uses fixed numbers (60, 420, 118) instead of column variables, and
                    ' sits inside its own EndScan/BeginScan pair.
                    sSI(142) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(584679), StringTable.GetString(5748), 1602, 50, 60, 420, 118, "", 0, 0, 0)
                    widthCalc.BeginScan()


                    sSI(174) = widthCalc.BuildCheckBox(StringTable.GetString(201097), 1, 11, 0, "", 0, 0)

                    '   Unequal N values for 4 groups
                    sSI(175) = widthCalc.BuildCheckBox(StringTable.GetString(786804), 1, 11, 0, "", 0, 0)
                    sSI(176) = widthCalc.BuildCheckBox(StringTable.GetString(786841), 1, 11, 0, "", 0, 0)
                    sSI(177) = widthCalc.BuildCheckBox(StringTable.GetString(786870), 1, 11, 0, "", 0, 0)

                    '   Unequal N values for 10 groups
                    sSI(178) = widthCalc.BuildCheckBox(StringTable.GetString(786897), 1, 11, 0, "", 0, 0)
                    sSI(312) = widthCalc.BuildCheckBox(StringTable.GetString(786962), 1, 11, 0, "", 0, 0)

                    ' xx is FirstColumn as read at this point plus 25. Slots 17 to 19 get xx, and
                    ' slot 20 gets xx + 100. A FirstColumn of 100, for example, gives xx = 125 and
                    ' 225 for slot 20.
                    xx = widthCalc.FirstColumn + 25
                    sSI(311) = widthCalc.BuildSubHeadingPanel(StringTable.GetString(787073), 0, 0, 0, 0)
                    sSI(17) = widthCalc.BuildCheckBox(StringTable.GetString(787229), 1, 11, xx, "", 0, 0)
                    sSI(18) = widthCalc.BuildCheckBox(StringTable.GetString(787280), 1, 11, xx, "", 0, 0)
                    ' Slot 19 passes 0 as its first numeric argument, where slots 17 and 18 pass
                    ' 1, and it also passes an extra string.
                    sSI(19) = widthCalc.BuildCheckBox(StringTable.GetString(787331), 0, 11, xx, StringTable.GetString(787368), 0, 0)

                    widthCalc.EndScan()

                    sSI(20) = widthCalc.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4, StringTable.GetString(787377), "", 1752, 1022, 320, xx + 100, 3, "", 0, 0, 0)
                    widthCalc.BeginScan()

                    '=================================================================================================
                    '   8.1
                    '=================================================================================================
                    sSI(301) = widthCalc.BuildHeadingPanel(StringTable.GetString(787400), 0, 0, 0)
                    ' Several captions here reuse the string ids of the Unequal N check boxes
                    ' (786586 for slots 171, 302 and 181; 786804 for 175, 305 and 185). The
                    ' matching boxes therefore show the same text in different sections.
                    sSI(302) = widthCalc.BuildCheckBox(StringTable.GetString(786586), 0, 11, 0, "", 0, 0)
                    sSI(303) = widthCalc.BuildCheckBox(StringTable.GetString(352901), 0, 11, 0, "", 0, 0)
                    sSI(304) = widthCalc.BuildCheckBox(StringTable.GetString(787465), 0, 11, 0, "", 0, 0)

                    sSI(305) = widthCalc.BuildCheckBox(StringTable.GetString(786804), 0, 11, 0, "", 0, 0)

                    sSI(306) = widthCalc.BuildCheckBox(StringTable.GetString(786841), 0, 11, 0, "", 0, 0)
                    sSI(307) = widthCalc.BuildCheckBox(StringTable.GetString(787528), 0, 11, 0, "", 0, 0)
                    sSI(313) = widthCalc.BuildCheckBox(StringTable.GetString(786962), 1, 11, 0, "", 0, 0)
                    ' A second heading starts at slot 180. Its check boxes use slots 181 to 188
                    ' plus 236 and 314, so the slot numbers in this run are not contiguous.
                    sSI(180) = widthCalc.BuildHeadingPanel(StringTable.GetString(787557), 0, 0, 0)
                    sSI(181) = widthCalc.BuildCheckBox(StringTable.GetString(786586), 0, 11, 0, "", 0, 0)
                    sSI(236) = widthCalc.BuildCheckBox(StringTable.GetString(352901), 0, 11, 0, "", 0, 0)

                    sSI(182) = widthCalc.BuildCheckBox(StringTable.GetString(787465), 0, 11, 0, "", 0, 0)
                    sSI(183) = widthCalc.BuildCheckBox(StringTable.GetString(787622), 0, 11, 0, "", 0, 0)

                    sSI(184) = widthCalc.BuildCheckBox(StringTable.GetString(201097), 0, 11, 0, "", 0, 0)

                    sSI(185) = widthCalc.BuildCheckBox(StringTable.GetString(786804), 0, 11, 0, "", 0, 0)

                    sSI(186) = widthCalc.BuildCheckBox(StringTable.GetString(786841), 0, 11, 0, "", 0, 0)
                    sSI(187) = widthCalc.BuildCheckBox(StringTable.GetString(787528), 0, 11, 0, "", 0, 0)

                    sSI(188) = widthCalc.BuildCheckBox(StringTable.GetString(786897), 0, 11, 0, "", 0, 0)
                    ' Slot 314 matches slot 313 above: same caption id and 1 as the first numeric
                    ' argument.
                    sSI(314) = widthCalc.BuildCheckBox(StringTable.GetString(786962), 1, 11, 0, "", 0, 0)

                    '=================================================================================================

                    widthCalc.Push(115, 110, True)

                    ' The heading at slot 84 and its lists are built after the second Push(115,
                    ' 110, True), with the same arguments used to start the Unequal N section.
                    sSI(84) = widthCalc.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                    ' Slots 72 and 73 pass 0 for width, unlike every other List_1 here.
                    sSI(72) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
                    sSI(73) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 0, 0, 0, "", 0, 0, 0)

                    sSI(150) = widthCalc.BuildHeadingPanel(StringTable.GetString(580485), 0, 0, 0)
                    ' Slots 151 to 161 all share 1607, 76, width 120 and 260. They vary only in
                    ' caption and in the second numeric argument (0, 7, 6, 4, 3, 8).
                    sSI(151) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(411188), 0, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                    sSI(152) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(787697), 0, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                    sSI(153) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(758467), 7, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                    sSI(154) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(662718), 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                    sSI(155) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(122366), 4, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                    sSI(156) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(787716), 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                    sSI(157) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(787741), 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                    sSI(158) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(787762), 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                    sSI(159) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(787807), 6, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                    sSI(160) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(651161), 3, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                    sSI(161) = widthCalc.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1, StringTable.GetString(787826), 8, 1607, 76, 120, 0, 260, "", 0, 0, 0)
                    ' Third Push with the same 115, 110, True arguments, placed before the heading
                    ' that leads into the label columns.
                    widthCalc.Push(115, 110, True)

                    sSI(83) = widthCalc.BuildHeadingPanel(StringTable.GetString(787855), 0, 0, 0)
                    ' SaveLevel runs once, after heading 83 and before the first label column.
                    ' RestoreLevel is then called after that column and again after the second
                    ' one.
                    widthCalc.SaveLevel()

                    ' Check boxes 166, 109 and 163 pass 108 where the others pass 11. Each one
                    ' heads a column of nine GroupSequenceCommand calls.
                    sSI(166) = widthCalc.BuildCheckBox(StringTable.GetString(787918), 1, 108, 0, "", 0, 0)

                    '   Response, Limits and rounding options
                    sSI(167) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.Radial, 168, sSI, 0, 0, 1, 1)
                    '   Item Response Plot
                    sSI(280) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.ItemResponse, 281, sSI, 0, 0, 1, 1)
                    '   Y with Data Labels
                    sSI(282) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.WithDataLabels, 283, sSI, 0, 0, 1, 1)
                    '   Box-Cox Plot
                    sSI(284) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.BoxCoxLambda, 285, sSI, 0, 0, 1, 1)
                    '   Diagonal Line
                    sSI(286) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.DiagonalLine, 287, sSI, 0, 0, 1, 1)
                    '   Lag Plot
                    sSI(288) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.LagPlot, 289, sSI, 0, 0, 1, 1)
                    '   Michaelis-Menten Plot
                    sSI(290) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.MichaelisMenten, 291, sSI, 0, 0, 1, 1)
                    '   Reference Plot
                    sSI(292) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.ReferencePlot, 293, sSI, 0, 0, 1, 1)
                    '   Resid v. X with Local Regression Line
                    sSI(294) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.ResidvsXwMdlwLoess, 295, sSI, 0, 0, 1, 1)

                    ' Ends the first column before SetYOffset moves on to the Y label column.
                    widthCalc.RestoreLevel()

                    '   Make a column for labels
                    '   Y label
                    widthCalc.SetYOffset(600 - 365)
                    ' 600 - 365 gives an offset of 235 for the Y label column. The X column below
                    ' uses 600 - 160 = 440, so the two columns start 205 apart.
                    sSI(109) = widthCalc.BuildCheckBox(StringTable.GetString(787961), 0, 108, 0, "", 0, 0)
                    ' Each GroupSequenceCommand receives sSI itself and the index one above the
                    ' slot its result is stored in (110 with 111, 240 with 241, and so on). Those
                    ' neighbouring slots are tied to these calls. The trailing 0, 0, 1, 1 are the
                    ' same in all 27 such calls.
                    sSI(110) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.OneGroup, 111, sSI, 0, 0, 1, 1)
                    sSI(240) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.ResidvsX, 241, sSI, 0, 0, 1, 1)
                    sSI(242) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.AbsResidvsX, 243, sSI, 0, 0, 1, 1)
                    sSI(244) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.RStudentvsX, 245, sSI, 0, 0, 1, 1)
                    sSI(246) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.ResidvsRow, 247, sSI, 0, 0, 1, 1)
                    sSI(248) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.SerialCorr, 249, sSI, 0, 0, 1, 1)
                    sSI(250) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.CurveFitManyGroups, 251, sSI, 0, 0, 1, 1)
                    sSI(252) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.FromProcedure, 253, sSI, 0, 0, 1, 1)
                    sSI(254) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.RidgeReg, 255, sSI, 0, 0, 1, 1)
                    ' Second RestoreLevel, after the Y column and before the X column.
                    widthCalc.RestoreLevel()

                    '   X label
                    widthCalc.SetYOffset(600 - 160)
                    ' Check box 163 heads the X label column and passes 108, like slots 166 and
                    ' 109.
                    sSI(163) = widthCalc.BuildCheckBox(StringTable.GetString(787992), 0, 108, 0, "", 0, 0)

                    sSI(164) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.VIF, 165, sSI, 0, 0, 1, 1)
                    sSI(260) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.NonDetects, 261, sSI, 0, 0, 1, 1)
                    sSI(262) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.PCA, 263, sSI, 0, 0, 1, 1)
                    sSI(264) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsConnected, 265, sSI, 0, 0, 1, 1)
                    sSI(266) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.OneGroupConnected, 267, sSI, 0, 0, 1, 1)
                    sSI(268) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.OneGroupTrendLine, 269, sSI, 0, 0, 1, 1)
                    sSI(270) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsTrendLine, 271, sSI, 0, 0, 1, 1)
                    sSI(272) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsTrendLineNoLegend, 273, sSI, 0, 0, 1, 1)
                    ' Slot 274 with index 275 closes the X column. The nine calls here run from
                    ' 164 through 274.
                    sSI(274) = widthCalc.GroupSequenceCommand(FENBEFEN.Enums._PlotSubType.L_Abbe, 275, sSI, 0, 0, 1, 1)

                    ' After the two columns at 235 and 440, the offset is set to 35 for the
                    ' closing titles.
                    widthCalc.SetYOffset(35)


                    sSI(209) = widthCalc.BuildLabelTitle(StringTable.GetString(788015), 0, 0, 0, 0)


                    ' BuildSpacer(10) separates title 209 from the nine titles that follow.
                    sSI(196) = widthCalc.BuildSpacer(10)

                    ' Titles 227 to 235 fill nine consecutive slots and are the last entries
                    ' written before the method returns.
                    sSI(227) = widthCalc.BuildLabelTitle(StringTable.GetString(788092), 0, 0, 0, 0)
                    sSI(228) = widthCalc.BuildLabelTitle(StringTable.GetString(788139), 0, 0, 0, 0)
                    sSI(229) = widthCalc.BuildLabelTitle(StringTable.GetString(788210), 0, 0, 0, 0)
                    sSI(230) = widthCalc.BuildLabelTitle(StringTable.GetString(788283), 0, 0, 0, 0)
                    sSI(231) = widthCalc.BuildLabelTitle(StringTable.GetString(788358), 0, 0, 0, 0)
                    sSI(232) = widthCalc.BuildLabelTitle(StringTable.GetString(788457), 0, 0, 0, 0)
                    sSI(233) = widthCalc.BuildLabelTitle(StringTable.GetString(788558), 0, 0, 0, 0)
                    sSI(234) = widthCalc.BuildLabelTitle(StringTable.GetString(788615), 0, 0, 0, 0)
                    sSI(235) = widthCalc.BuildLabelTitle(StringTable.GetString(788696), 0, 0, 0, 0)
            End Select

        End Sub
    End Module
End Namespace
