' Builds the control layout for one procedure's dialog page and returns the page title, the
' control count and an array of built control strings through ByRef parameters. The caller passes
' a procedure id and a ButtonMetrics.ButtonWidthCalculator, and every control string comes from
' that builder. The order of the builder's positioning calls (Push, SetPosition, EndScan,
' BeginScan, SetState and the level calls) runs alongside the build calls, so statements must not
' be reordered. Only id 136 produces content; every other id returns with the outputs unchanged.
Imports FENBEFEN.Enums
Namespace Reporting
Module FormLayout
    ''' <summary>
    ''' The controls array is indexed by fixed slot number rather than build order. Headings and
    ''' label titles use slots 101 to 118, and input controls use slots 1 to 97.
    ''' </summary>
    Public Sub BuildPage(ByRef procedureId As Integer, ByRef windowTitle As String, ByRef controlCount As Integer, ByRef controls() As String, ByRef builder As ButtonMetrics.ButtonWidthCalculator)
        Select Case procedureId
            Case 131 'SEM 1991 Simulation

            Case 132 'OneProp Samp Size

            Case 133 'TWOProp Samp Size

            Case 134 'TWOProp Power

            Case 135 'Correlation Power

            Case 136 'OneVar Test

                windowTitle = StringTable.GetString(634196)
                ' controlCount becomes the array's upper bound, and it matches the highest slot
                ' used, 118.
                controlCount = 118
                ' ReDim without Preserve discards the caller's array and creates slots 0 to 118.
                ' Slots never assigned below, such as 0, 76 to 80, 98 to 100 and 107 to 109, stay
                ' Nothing.
                ReDim controls(controlCount)

                builder.Push(123, 200) 'Dist Phase

                controls(101) = builder.BuildHeadingPanel(StringTable.GetString(634253), 0, 0, 0)

                controls(1) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(634290), StringTable.GetString(574821), 1379, 0, 0, 0, "", 0, 0, 0)
                controls(102) = builder.BuildHeadingPanel(StringTable.GetString(634329), 0, 0, 0)
                controls(81) = builder.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(634370), StringTable.GetString(600304), 1383, 2, 420, 0, 0, "", 0, 0)
                controls(82) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(581831), StringTable.GetString(575152), 1384, 0, 0, 0, "", 0, 0, 0)

                controls(103) = builder.BuildHeadingPanel(StringTable.GetString(634405), 0, 0, 0)

                'Numeric inputs
                Dim L As Integer = 3
                ' The first grid reads only L, Top and Right. Bottom is first read by the
                ' three-argument Push after the grid.
                Dim Top As Integer = 280
                Dim Bottom As Integer = 200
                Dim Right As Integer = 220

                builder.SetPosition(L)
                controls(114) = builder.BuildLabelTitle(StringTable.GetString(634466), 0, 0, 0, 0)
                builder.EndScan()
                ' This column label receives Top, the same 280 that each combo in the rows below
                ' receives as its last positional argument.
                controls(115) = builder.BuildLabelTitle(StringTable.GetString(634505), Top, 0, 0, 0)
                builder.BeginScan()

                Dim I As Integer
                ' Nine rows run for I = 2, 4, ..., 18, and the text box takes the even slot while
                ' its combo takes the next odd slot, filling slots 2 to 19. I / 2 runs from 1 to
                ' 9, so I = 6 passes 3 to MathHelper.CommonLog.
                For I = 2 To 18 Step 2
                    controls(I) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(634538) & MathHelper.CommonLog(I / 2) & StringTable.GetString(634583), StringTable.GetString(575152), 1377, 0, 0, 0, "", 0, 0, 0)
                    ' EndScan and BeginScan appear in pairs throughout the page, and each EndScan
                    ' here is matched by the BeginScan after the combo.
                    builder.EndScan()
                    controls(I + 1) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(634592), "", 561, 1378, Right, Top, 0, "", 0, 0, 0)
                    builder.BeginScan()
                Next I
                L = 3
                ' Top and Bottom keep their values and Right drops to 130. M and M2 add a second
                ' combo column, with 425 as its last argument and 140 before it.
                Top = 280 : Bottom = 200
                Dim M As Integer = 425
                Right = 130
                Dim M2 As Integer = 140

                builder.Push(L, Bottom, -3)
                controls(104) = builder.BuildHeadingPanel(StringTable.GetString(634641), 0, 0, 0)
                controls(117) = builder.BuildLabelTitle(StringTable.GetString(634690), 0, 0, 0, 0)
                builder.EndScan()
                ' Slots 116 and 118 get Top and M, the same 280 and 425 the row combos receive
                ' last, which pairs each label with one combo column.
                controls(116) = builder.BuildLabelTitle(StringTable.GetString(634731), Top, 0, 0, 0)
                controls(118) = builder.BuildLabelTitle(StringTable.GetString(634764), M, 0, 0, 0)
                builder.BeginScan()

                'Want
                For I = 25 To 73 Step 3
                    ' Only the first row passes string 574821 as its second text, as slot 1 does,
                    ' while later rows pass 575152 as slot 82 does. Both branches call EndScan, so
                    ' the split changes only that string.
                    If I = 25 Then
                        controls(I) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(634797) & MathHelper.CommonLog(1 + (I - 24) / 3) & StringTable.GetString(634583), StringTable.GetString(574821), 1380, 0, 0, 0, "", 0, 0, 0)
                        builder.EndScan()
                    Else
                        controls(I) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(634797) & MathHelper.CommonLog(1 + (I - 24) / 3) & StringTable.GetString(634583), StringTable.GetString(575152), 1380, 0, 0, 0, "", 0, 0, 0)
                        builder.EndScan()
                    End If
                    controls(I + 1) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(634844), StringTable.GetString(28070), 562, 1381, Right, Top, 0, "", 0, 0, 0)
                    controls(I + 2) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(634893), "", 563, 1382, M2, M, 0, "", 0, 0, 0)
                    builder.BeginScan()
                Next I

                'correlation
                controls(105) = builder.BuildHeadingPanel(StringTable.GetString(423281), 0, 0, 0)
                ' The order here is SaveLevel, slots 20 and 21, MarkLevel, RestoreLevel,
                ' SetLevels, combos 22 and 24, then ReturnToMark. Moving a build call across these
                ' changes the builder state it is built under.
                builder.SetState(135, 200)
                builder.SaveLevel()
                controls(20) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(624750), StringTable.GetString(574821), 1386, 171, 0, 0, "", 0, 0, 0)
                controls(21) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(624789), 0, 239, 1392, 0, 0, 0, "", 0, 0, 0)
                builder.MarkLevel()
                builder.RestoreLevel()
                builder.SetLevels(400, 118, 120)
                controls(22) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(634942), StringTable.GetString(601598), 564, 863, 0, 0, 0, "", 0, 0, 0)
                controls(24) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(634975), StringTable.GetString(624994), 565, 864, 0, 0, 0, "", 0, 0, 0)
                builder.ReturnToMark()
                ' The sequence names slots 20, 21, 22 and 24 only. Slot 23 is built afterwards
                ' under SetState(135, 171), whose 171 matches the fifth argument given to slot 20.
                builder.AddSequence(New Integer() {20, 21, 22, 24})
                controls(106) = builder.BuildHeadingPanel(StringTable.GetString(635002), 0, 0, 0)

                builder.SetState(135, 171)
                controls(23) = builder.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(635025), StringTable.GetString(574821), 1385, 0, 0, 0, "", 0, 0, 0)
                builder.Push(170, 110)
                controls(110) = builder.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                ' Check boxes 87 to 89 share 1 and 226. Boxes 94 and 95 pass 0 and box 96 passes
                ' 1, and 95 and 96 share 1390.
                controls(87) = builder.BuildCheckBox(StringTable.GetString(581947), 1, 226, 0, "", 0, 0)
                controls(88) = builder.BuildCheckBox(StringTable.GetString(635068), 1, 226, 0, "", 0, 0)
                controls(89) = builder.BuildCheckBox(StringTable.GetString(635105), 1, 226, 0, "", 0, 0)
                controls(94) = builder.BuildCheckBox(StringTable.GetString(635136), 0, 1389, 0, "", 0, 0)
                controls(95) = builder.BuildCheckBox(StringTable.GetString(635171), 0, 1390, 0, "", 0, 0)
                controls(96) = builder.BuildCheckBox(StringTable.GetString(635216), 1, 1390, 0, "", 0, 0)
                controls(111) = builder.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
                controls(97) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(609054), 3, 566, 1393, 150, 0, 0, "", 0, 0, 0)
                controls(112) = builder.BuildSubHeadingPanel(StringTable.GetString(635267), 0, 0, 0, 0)
                ' Combos 83, 84 and 86 pass 111 as the fourth argument while 85 passes 554, and 83
                ' and 84 also share 1387.
                controls(83) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635324), StringTable.GetString(20311), 111, 1387, 0, 0, 0, "", 0, 0, 0)
                controls(84) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635365), StringTable.GetString(20308), 111, 1387, 0, 0, 0, "", 0, 0, 0)
                controls(85) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635412), StringTable.GetString(28073), 554, 1388, 0, 0, 0, "", 0, 0, 0)
                controls(86) = builder.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635431), StringTable.GetString(20305), 111, 1391, 0, 0, 0, "", 0, 0, 0)
                controls(113) = builder.BuildSubHeadingPanel(StringTable.GetString(580485), 0, 0, 0, 0)
                ' These four lists share 72 and 284, and only 91 passes 3 as its third argument.
                controls(90) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(635466), 0, 72, 284, 0, 0, 0, "", 0, 0, 0)
                controls(91) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(635483), 3, 72, 284, 0, 0, 0, "", 0, 0, 0)
                controls(92) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(622376), 0, 72, 284, 0, 0, 0, "", 0, 0, 0)
                controls(93) = builder.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(598693), 0, 72, 284, 0, 0, 0, "", 0, 0, 0)

                'SEM 1991 Post Simulation Process
            Case 137

            ' Ids 137 to 140, like 131 to 135, have no statements, and there is no Case Else. For
            ' these ids and any other id, the ByRef outputs keep the values the caller passed in.
            Case 138

            Case 139

            Case 140

                'SEM 1991 Exact Simulation

        End Select

    End Sub
End Module
End Namespace
