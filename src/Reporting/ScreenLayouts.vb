' Describes dialog screens as arrays of control definitions, plus a small height formula. For a
' supported command code, BuildScreen sets the dialog title, resizes the caller's ButtonList and
' fills chosen slots with the strings returned by builder calls on the passed Layout object. Every
' control comes from the same Layout instance in a fixed sequence, so the order of calls is part
' of the layout. Paired calls bracket groups of controls: EndScan/BeginScan,
' SaveLevel/RestoreLevel, MarkLevel/ReturnToMark and SavePosition/RestorePosition. ComputeHeight
' is separate and uses no state from BuildScreen.
Imports FENBEFEN.Enums

Namespace Reporting
Module ScreenLayouts


#Region "Dialog Methods"

''' <summary>
''' Returns 18 units per item plus 6, and counts any MenuID below 1 as 1. The result is therefore
''' never less than 24.
''' </summary>
Public Function ComputeHeight(ByVal MenuID As Integer) As Integer

    Dim nButtonsAdded As Integer

    ' Worked values: MenuID 5 gives 5*18+6 = 96, and MenuID 0 or -3 both give 1*18+6 = 24. Under
    ' VB's default checked integer arithmetic, MenuID of 119304647 or more overflows Int32 and
    ' throws OverflowException.
    nButtonsAdded = Math.Max(MenuID, 1) * 18 + 6

    Return nButtonsAdded

End Function


''' <summary>
''' All five parameters are ByRef, so the dialog title, the slot count and the filled array go back
''' to the caller through them. An unrecognised cmdPtr matches no Case, which leaves DialogName,
''' nButtons and ButtonList exactly as the caller passed them. Inside a matched case, ReDim discards
''' the caller's earlier array, and every slot the case does not assign stays Nothing. Slot 0 is
''' never assigned by any case.
''' </summary>
Public Sub BuildScreen(ByRef cmdPtr As Integer, ByRef DialogName As String, ByRef nButtons As Integer, ByRef ButtonList() As String, ByRef Layout As ButtonMetrics.ButtonWidthCalculator)

    ' Only case 150 sets TickPt. It is fetched once and then passed as the text argument of a
    ' single list control.
    Dim TickPt As String

    ' One Case per dialog. Codes 141 to 145 and 415 to 417 share one dialog body, and inner checks
    ' on cmdPtr switch individual controls within it.
    Select Case cmdPtr
        ' Codes 141 to 144 match none of the inner branches on cmdPtr below. They therefore get
        ' only the shared controls, with slots such as 4, 5, 27, 129 and 75 left Nothing.
        Case 141, 142, 143, 144, 145, 415, 416, 417
            DialogName = StringTable.GetString(584272)
            ' With ReDim ButtonList(nButtons) the array holds indices 0 to 234, which is 235
            ' elements. The highest slot this case writes is 201, so the bound has headroom.
            nButtons = 234
            ReDim ButtonList(nButtons)

            ' This first Push takes True as its third argument, as the Push at 86 also does. Later
            ' Push calls in this case pass only two arguments.
            Call Layout.Push(170, 200, True)
            ButtonList(191) = Layout.BuildHeadingPanel(StringTable.GetString(635504), 0, 0, 0)

            ' The three text boxes in this column share their second string and their trailing
            ' zero arguments, and differ only in the label string and the number 494, 1473 or
            ' 1474.
            ButtonList(3) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(635539), StringTable.GetString(574821), 494, 0, 0, 0, "", 0, 0, 0)
            ButtonList(192) = Layout.BuildHeadingPanel(StringTable.GetString(635588), 0, 0, 0)
            ButtonList(1) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(635621), StringTable.GetString(574821), 1473, 0, 0, 0, "", 0, 0, 0)
            ButtonList(2) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(635658), StringTable.GetString(574821), 1474, 0, 0, 0, "", 0, 0, 0)
            ButtonList(193) = Layout.BuildHeadingPanel(StringTable.GetString(635695), 0, 0, 0)

            ' SetXOffset runs for every code in this case, including 141 to 144, which then place
            ' no control before the Push at 86.
            Call Layout.SetXOffset(160)
            ' Each code places its two combos in slots 4 and 5. 145 uses its own label strings,
            ' while 415, 416 and 417 share another pair. All four codes pass the same numbers 615
            ' with 495 or 496 and width argument 110.
            If cmdPtr = 145 Then
                ButtonList(4) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635728), StringTable.GetString(352836), 615, 495, 110, 0, 0, "", 0, 0, 0)
                ButtonList(5) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635745), StringTable.GetString(352842), 615, 496, 110, 0, 0, "", 0, 0, 0)
            ElseIf cmdPtr = 415 Then
                ' For 415, slots 145 and 69 are filled here in the first column. For 145, the same
                ' slot numbers are filled later in the plot-settings block at 101 to 106. The
                ' branches are exclusive, so no slot is written twice.
                ButtonList(4) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635762), StringTable.GetString(352836), 615, 495, 110, 0, 0, "", 0, 0, 0)
                ButtonList(5) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635803), StringTable.GetString(352842), 615, 496, 110, 0, 0, "", 0, 0, 0)

                ButtonList(150) = Layout.BuildHeadingPanel(StringTable.GetString(615580), 0, 0, 0)

                ' BuildNumberedButton is called with a 0 in third position and a second string
                ' argument in ninth position. The same two strings recur in the 416 branch.
                ButtonList(145) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(635844), 0, 1441, 512, 110, 0, 0, StringTable.GetString(635881), 0, 0, 0)


                ' BuildSizedButton takes one more trailing numeric argument than BuildButton.
                ' Otherwise its argument order matches.
                ButtonList(69) = Layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(615742), StringTable.GetString(28070), 1312, 0, 110, 0, 0, "", 0, 0, 0, 0)
                ' A positive spacer of 10 separates the text box from the two labels that follow.
                ' Case 150 also uses a negative spacer.
                ButtonList(70) = Layout.BuildSpacer(10)
                ButtonList(71) = Layout.BuildLabel(StringTable.GetString(635900), 0, 0, 0, 0)
                ButtonList(72) = Layout.BuildLabel(StringTable.GetString(635951), 0, 0, 0, 0)
            ElseIf cmdPtr = 416 Then
                ' The 416 branch mirrors 415 with four differences: the heading string, 519
                ' instead of 512 on the list, the text-box strings and 1298 instead of 1312, and
                ' the two label strings. A change to the shared parts must be repeated in both
                ' branches.
                ButtonList(4) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635762), StringTable.GetString(352836), 615, 495, 110, 0, 0, "", 0, 0, 0)
                ButtonList(5) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635803), StringTable.GetString(352842), 615, 496, 110, 0, 0, "", 0, 0, 0)
                ButtonList(150) = Layout.BuildHeadingPanel(StringTable.GetString(616035), 0, 0, 0)

                ButtonList(145) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(635844), 0, 1441, 519, 110, 0, 0, StringTable.GetString(635881), 0, 0, 0)


                ButtonList(69) = Layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(616108), StringTable.GetString(28070), 1298, 0, 110, 0, 0, "", 0, 0, 0, 0)
                ButtonList(70) = Layout.BuildSpacer(10)
                ButtonList(71) = Layout.BuildLabel(StringTable.GetString(636002), 0, 0, 0, 0)
                ButtonList(72) = Layout.BuildLabel(StringTable.GetString(636053), 0, 0, 0, 0)
            ElseIf cmdPtr = 417 Then
                ' The 417 branch leaves slots 69, 145 and 72 empty. Instead it uses slots 6, 7 and
                ' 28, with a single label at 71.
                ButtonList(4) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635762), StringTable.GetString(352836), 615, 495, 110, 0, 0, "", 0, 0, 0)
                ButtonList(5) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(635803), StringTable.GetString(352842), 615, 496, 110, 0, 0, "", 0, 0, 0)

                ButtonList(150) = Layout.BuildHeadingPanel(StringTable.GetString(616377), 0, 0, 0)

                ButtonList(6) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(636104), StringTable.GetString(91645), 1444, 1099, 110, 0, 0, "", 0, 0, 0)
                ' An EndScan is always followed by exactly one control and then BeginScan. The
                ' same bracket appears at 89, 104, 154, 232 and 311. Keep each pair around its
                ' single control when moving code, or the controls that follow are built between
                ' an unmatched EndScan and BeginScan.
                Call Layout.EndScan()
                ' The fourth argument here is 320, where most BuildCheckBox calls pass 0.
                ButtonList(7) = Layout.BuildCheckBox(StringTable.GetString(636153), 1, 1129, 320, "", 0, 0)
                Call Layout.BeginScan()
                ButtonList(28) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(636170), StringTable.GetString(636219), 1483, 1098, 110, 0, 0, "", 0, 0, 0)

                ButtonList(70) = Layout.BuildSpacer(10)
                ButtonList(71) = Layout.BuildLabel(StringTable.GetString(636244), 0, 0, 0, 0)

            End If

            ' This second Push begins the column that holds the shared settings after the
            ' code-specific first column.
            Call Layout.Push(110, 110, True)
            ButtonList(200) = Layout.BuildHeadingPanel(StringTable.GetString(584584), 0, 0, 0)
            ' The same label and value strings, with 1602, appear in case 147 at 231, paired there
            ' with 2268 instead of 349.
            ButtonList(8) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(584679), StringTable.GetString(5748), 1602, 349, 60, 0, 118, "", 0, 0, 0)
            Call Layout.EndScan()

            ' The label takes 215 as its second argument and is the single control inside this
            ' EndScan/BeginScan bracket.
            ButtonList(152) = Layout.BuildLabel(StringTable.GetString(29085), 215, 0, 0, 0)
            Call Layout.BeginScan()

            ButtonList(12) = Layout.BuildCheckBox(StringTable.GetString(636394), 1, 355, 0, "", 0, 0)
            ButtonList(13) = Layout.BuildCheckBox(StringTable.GetString(636481), 1, 357, 0, "", 0, 0)

            ButtonList(196) = Layout.BuildHeadingPanel(StringTable.GetString(585461), 0, 0, 0)

            ' This second branch on cmdPtr puts a combo in slot 27 for 145 and 415 to 417 only.
            ' For 141 to 144 the heading at 97 is followed directly by the subheading at 121.
            Select Case cmdPtr
                Case 145
                    ' Only 145 passes 92 as the seventh argument and adds slots 69 and 145 here.
                    ' The other three codes pass 60 and add nothing further.
                    ButtonList(27) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(576136), 9, 1479, 90, 0, 92, "", 0, 0, 0)

                    ButtonList(69) = Layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(636548), StringTable.GetString(118566), 508, 0, 90, 0, 92, "", 0, 0, 0, 0)
                    Call Layout.EndScan()
                    ' This list is the only one in the case with nonzero sixth and seventh
                    ' arguments, 215 and 235, and it sits inside its own EndScan/BeginScan
                    ' bracket.
                    ButtonList(145) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(636575), 0, 1600, 498, 215, 235, 35, "", 0, 0, 0)
                    Call Layout.BeginScan()

                Case 415
                    ' The 415, 416 and 417 combos differ only in the fifth argument: 1311, 1300 or
                    ' 1304.
                    ButtonList(27) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(576136), 9, 1311, 90, 0, 60, "", 0, 0, 0)


                Case 416
                    ButtonList(27) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(576136), 9, 1300, 90, 0, 60, "", 0, 0, 0)


                Case 417
                    ButtonList(27) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(576136), 9, 1304, 90, 0, 60, "", 0, 0, 0)


            End Select
            ' The subheading is built for every code in this case, including 141 to 144, even
            ' though only the checkbox at 133 follows it for those codes.
            ButtonList(153) = Layout.BuildSubHeadingPanel(StringTable.GetString(585506), 0, 0, 0, 0)


            ' For 417, four checkboxes replace the single slot 129 used by 145, 415 and 416. They
            ' are built in the order 14, 36, 15, 37. Call order, not slot number, decides the
            ' sequence in which Layout receives them.
            Select Case cmdPtr
                Case 145, 415, 416
                    ButtonList(129) = Layout.BuildCheckBox(StringTable.GetString(636582), 1, 499, 0, "", 0, 0)
                Case 417
                    ButtonList(14) = Layout.BuildCheckBox(StringTable.GetString(636637), 1, 523, 0, "", 0, 0)
                    ButtonList(36) = Layout.BuildCheckBox(StringTable.GetString(636789), 1, 524, 0, "", 0, 0)
                    ButtonList(15) = Layout.BuildCheckBox(StringTable.GetString(636931), 1, 525, 0, "", 0, 0)
                    ButtonList(37) = Layout.BuildCheckBox(StringTable.GetString(637056), 1, 526, 0, "", 0, 0)
            End Select
            ' Slot 130 is filled for all eight codes in this case, whatever the branch above
            ' chose.
            ButtonList(130) = Layout.BuildCheckBox(StringTable.GetString(637131), 1, 500, 0, "", 0, 0)


            ButtonList(201) = Layout.BuildSubHeadingPanel(StringTable.GetString(201493), 0, 0, 0, 0)

            ' Both branches build the same three indented checkboxes, 30 to 32. They differ only
            ' in slot 75's label string and its number, 501 or 541. An edit to slots 30 to 32 has
            ' to be made twice.
            Select Case cmdPtr
                Case 145, 415, 416
                    ButtonList(75) = Layout.BuildCheckBox(StringTable.GetString(637236), 1, 501, 0, StringTable.GetString(586068), 0, 0)
                    ' Layout.FirstColumn is read at the moment of each call, after all earlier
                    ' builder calls, and 27 is added to it. A FirstColumn of 100 would give 127 as
                    ' the fourth argument.
                    ButtonList(30) = Layout.BuildCheckBox(StringTable.GetString(586095), 1, 343, Layout.FirstColumn + 27, "", 0, 0)
                    ButtonList(31) = Layout.BuildCheckBox(StringTable.GetString(586130), 1, 194, Layout.FirstColumn + 27, "", 0, 0)
                    ButtonList(32) = Layout.BuildCheckBox(StringTable.GetString(586195), 1, 195, Layout.FirstColumn + 27, "", 0, 0)
                Case 417
                    ButtonList(75) = Layout.BuildCheckBox(StringTable.GetString(637368), 1, 541, 0, StringTable.GetString(586068), 0, 0)
                    ButtonList(30) = Layout.BuildCheckBox(StringTable.GetString(586095), 1, 343, Layout.FirstColumn + 27, "", 0, 0)
                    ButtonList(31) = Layout.BuildCheckBox(StringTable.GetString(586130), 1, 194, Layout.FirstColumn + 27, "", 0, 0)
                    ButtonList(32) = Layout.BuildCheckBox(StringTable.GetString(586195), 1, 195, Layout.FirstColumn + 27, "", 0, 0)


            End Select
            ButtonList(163) = Layout.BuildHeadingPanel(StringTable.GetString(586361), 0, 0, 0)
            ButtonList(164) = Layout.BuildCheckBox(StringTable.GetString(586384), 1, 105, 0, StringTable.GetString(597123), 0, 0)
            Call Layout.EndScan()

            ' This combo passes nonzero sixth and seventh arguments, 240 and 130, and is bracketed
            ' by EndScan/BeginScan like the other offset controls.
            ButtonList(165) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(586438), StringTable.GetString(576136), 9, 54, 90, 240, 130, "", 0, 0, 0)
            Call Layout.BeginScan()

            ButtonList(151) = Layout.BuildHeadingPanel(StringTable.GetString(637538), 0, 0, 0)
            ' Unlike most checkboxes in this case, its second argument is 0 rather than 1.
            ButtonList(25) = Layout.BuildCheckBox(StringTable.GetString(637583), 0, 493, 0, "", 0, 0)
            ' Push without a third argument starts the column of list controls. The same two list
            ' calls in slots 10 and 11 appear in cases 147 and 150 under other slot numbers.
            Call Layout.Push(115, 110)
            ButtonList(197) = Layout.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
            ButtonList(10) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
            ButtonList(11) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 0, 0, 0, "", 0, 0, 0)


            ButtonList(199) = Layout.BuildSubHeadingPanel(StringTable.GetString(580485), 0, 0, 0, 0)

            ButtonList(9) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 120, 0, 260, "", 0, 0, 0)
            ' The four lists in slots 19 to 22 share 50 and 1169 and the trailing 120 and 260.
            ' They differ only in the label and the third argument: 5, 5, 7 and 6.
            ButtonList(19) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(586489), 5, 50, 1169, 120, 0, 260, "", 0, 0, 0)
            ButtonList(20) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(586562), 5, 50, 1169, 120, 0, 260, "", 0, 0, 0)
            ButtonList(21) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580620), 7, 50, 1169, 120, 0, 260, "", 0, 0, 0)
            ButtonList(22) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580639), 6, 50, 1169, 120, 0, 260, "", 0, 0, 0)
            Call Layout.Push(110, 110)
            ButtonList(198) = Layout.BuildHeadingPanel(StringTable.GetString(352901), 0, 0, 0)

            ' SaveLevel records a level that each RestoreLevel below returns to before SetYOffset
            ' moves the next group, first by 230 and then by 420.
            Call Layout.SaveLevel()
            ButtonList(16) = Layout.BuildCheckBox(StringTable.GetString(580759), 1, 226, 0, "", 0, 0)
            ' Each plot command is stored in slot n and receives n+1 together with the whole
            ' ButtonList: 34 with 35, 43 with 44, 52 with 53, 64 with 65, and 73 with 74. No other
            ' call in this case assigns those n+1 slots.
            ButtonList(34) = Layout.ScatterPlotCommand(_PlotSubType.ManyGroupsConnected, 35, ButtonList, 0, 0, 1, 1)
            ' SavePosition runs after the first group only, so RestorePosition at 191 returns
            ' there and not to the end of the third group.
            Call Layout.SavePosition()
            Call Layout.RestoreLevel()
            Call Layout.SetYOffset(230)

            ButtonList(17) = Layout.BuildCheckBox(StringTable.GetString(637634), 1, 226, 0, "", 0, 0)
            ButtonList(43) = Layout.ScatterPlotCommand(_PlotSubType.OneGroupConnected, 44, ButtonList, 0, 0, 1, 1)
            Call Layout.RestoreLevel()
            Call Layout.SetYOffset(420)

            ButtonList(18) = Layout.BuildCheckBox(StringTable.GetString(637659), 1, 226, 0, "", 0, 0)
            ButtonList(52) = Layout.ScatterPlotCommand(_PlotSubType.ManyGroups, 53, ButtonList, 0, 0, 1, 1)
            Call Layout.RestorePosition()

            ' A second SaveLevel starts a new base for the last two groups, which are spaced by a
            ' single SetYOffset of 230.
            Call Layout.SaveLevel()

            ButtonList(23) = Layout.BuildCheckBox(StringTable.GetString(637710), 1, 226, 0, "", 0, 0)
            ButtonList(64) = Layout.ScatterPlotCommand(_PlotSubType.ManyGroups, 65, ButtonList, 0, 0, 1, 1)
            Call Layout.RestoreLevel()
            Call Layout.SetYOffset(230)

            ButtonList(24) = Layout.BuildCheckBox(StringTable.GetString(599257), 1, 226, 0, "", 0, 0)
            ' ProbabilityPlotCommand follows the same n and n+1 slot pattern with 73 and 74, but
            ' takes two fewer trailing arguments than ScatterPlotCommand.
            ButtonList(73) = Layout.ProbabilityPlotCommand(_ProbPlotSubType.ManyGroups, 74, ButtonList, 0, 0)

        Case 147
            DialogName = StringTable.GetString(579284)
            nButtons = 140
            ReDim ButtonList(nButtons)

            ' This case reuses its slot numbers with different roles than case 141: slots 111 to
            ' 114 hold headings here. Slot meaning is local to each dialog.
            Call Layout.Push(160, 200)
            ButtonList(111) = Layout.BuildHeadingPanel(StringTable.GetString(626458), 0, 0, 0)
            ButtonList(1) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(626485), StringTable.GetString(574821), 1499, 0, 0, 0, "", 0, 0, 0)
            ButtonList(9) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(637733), StringTable.GetString(118566), 257, 361, 110, 0, 0, "", 0, 0, 0)
            ButtonList(112) = Layout.BuildHeadingPanel(StringTable.GetString(637780), 0, 0, 0)
            ButtonList(2) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(637837), StringTable.GetString(574821), 1495, 0, 0, 0, "", 0, 0, 0)
            ButtonList(4) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(637886), StringTable.GetString(493496), 625, 1496, 160, 0, 0, "", 0, 0, 0)
            ButtonList(6) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(637911), StringTable.GetString(5586), 626, 1497, 160, 0, 0, "", 0, 0, 0)
            ButtonList(113) = Layout.BuildHeadingPanel(StringTable.GetString(637938), 0, 0, 0)
            ButtonList(7) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(620967), StringTable.GetString(575152), 2267, 0, 0, 0, "", 0, 0, 0)
            ButtonList(114) = Layout.BuildHeadingPanel(StringTable.GetString(578256), 0, 0, 0)
            ButtonList(3) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(578309), StringTable.GetString(575152), 1500, 0, 0, 0, "", 0, 0, 0)

            ' This column starts with a Push that passes True. The five checkboxes 18 to 22 then
            ' differ only in their label string.
            Call Layout.Push(130, 110, True)
            ButtonList(120) = Layout.BuildHeadingPanel(StringTable.GetString(638031), 0, 0, 0)
            ButtonList(5) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(638064), StringTable.GetString(638103), 628, 1502, 0, 0, 0, "", 0, 0, 0)
            ButtonList(116) = Layout.BuildHeadingPanel(StringTable.GetString(638110), 0, 0, 0)
            ButtonList(18) = Layout.BuildCheckBox(StringTable.GetString(626900), 1, 226, 0, "", 0, 0)
            ButtonList(19) = Layout.BuildCheckBox(StringTable.GetString(638149), 1, 226, 0, "", 0, 0)
            ButtonList(20) = Layout.BuildCheckBox(StringTable.GetString(638218), 1, 226, 0, "", 0, 0)
            ButtonList(21) = Layout.BuildCheckBox(StringTable.GetString(638285), 1, 226, 0, "", 0, 0)
            ButtonList(22) = Layout.BuildCheckBox(StringTable.GetString(638356), 1, 226, 0, "", 0, 0)
            ButtonList(8) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(638425), StringTable.GetString(638470), 248, 1501, 320, 0, 160, "", 0, 0, 0)
            ButtonList(10) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(584679), StringTable.GetString(5748), 1602, 2268, 60, 0, 160, "", 0, 0, 0)
            ' The label in slot 100 is the single control inside this bracket, with 260 as its
            ' second argument, where case 141 passes 215.
            Call Layout.EndScan()
            ButtonList(100) = Layout.BuildLabel(StringTable.GetString(29085), 260, 0, 0, 0)
            Call Layout.BeginScan()

            ButtonList(126) = Layout.BuildHeadingPanel(StringTable.GetString(638479), 0, 0, 0)
            ButtonList(12) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(13121), StringTable.GetString(578556), 9, 2269, 70, 0, 50, "", 0, 0, 0)
            ButtonList(127) = Layout.BuildSubHeadingPanel(StringTable.GetString(638512), 0, 0, 0, 0)
            ButtonList(30) = Layout.BuildCheckBox(StringTable.GetString(638615), 1, 2270, 0, "", 0, 0)
            ButtonList(31) = Layout.BuildCheckBox(StringTable.GetString(638660), 1, 2271, 0, "", 0, 0)
            ButtonList(128) = Layout.BuildSubHeadingPanel(StringTable.GetString(638723), 0, 0, 0, 0)
            ButtonList(32) = Layout.BuildCheckBox(StringTable.GetString(638818), 0, 2272, 0, "", 0, 0)

            Call Layout.Push(125, 110)
            ButtonList(118) = Layout.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
            ButtonList(16) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
            ButtonList(17) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 0, 0, 0, "", 0, 0, 0)
            ButtonList(119) = Layout.BuildSubHeadingPanel(StringTable.GetString(580485), 0, 0, 0, 0)
            ' All five combos pass 72 and either 953 or 954, and differ in their label and value
            ' strings.
            ButtonList(13) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(627185), StringTable.GetString(28070), 72, 953, 0, 0, 0, "", 0, 0, 0)
            ButtonList(14) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(598706), StringTable.GetString(28073), 72, 954, 0, 0, 0, "", 0, 0, 0)
            ButtonList(39) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(638865), StringTable.GetString(28073), 72, 953, 0, 0, 0, "", 0, 0, 0)
            ButtonList(40) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(580639), StringTable.GetString(28073), 72, 953, 0, 0, 0, "", 0, 0, 0)
            ButtonList(41) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(580620), StringTable.GetString(20305), 72, 954, 0, 0, 0, "", 0, 0, 0)
            ButtonList(122) = Layout.BuildSubHeadingPanel(StringTable.GetString(28743), 0, 0, 0, 0)
            ' BuildSizedButton is given an empty second string and the width argument 450 here.
            ButtonList(23) = Layout.BuildSizedButton(_ButtonType.TextBox_3, StringTable.GetString(638898), "", 1034, 0, 450, 0, 0, "", 0, 0, 0, 0)

            Call Layout.Push(110, 110)
            ButtonList(123) = Layout.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
            ' The level saved here is restored at 265. MarkLevel at 264 records the point after
            ' the first group, and ReturnToMark at 272 resumes from it.
            Call Layout.SaveLevel()
            ButtonList(25) = Layout.BuildCheckBox(StringTable.GetString(638925), 1, 226, 0, "", 0, 0)
            ButtonList(26) = Layout.BuildCheckBox(StringTable.GetString(638978), 1, 226, 0, "", 0, 0)
            ButtonList(42) = Layout.BuildCheckBox(StringTable.GetString(639049), 0, 226, 0, "", 0, 0)
            ButtonList(64) = Layout.LinePlotCommand(PlotWriter.ChartState.FirstSeries, 65, ButtonList, 0)
            ' MarkLevel comes before RestoreLevel, so the mark holds the end of the first group
            ' rather than the saved level.
            Call Layout.MarkLevel()
            Call Layout.RestoreLevel()
            ' The second group is offset by 328, where the scatter groups in case 141 use 230.
            Call Layout.SetYOffset(328)
            ButtonList(27) = Layout.BuildCheckBox(StringTable.GetString(639120), 1, 226, 0, "", 0, 0)
            ButtonList(28) = Layout.BuildCheckBox(StringTable.GetString(639171), 1, 226, 0, "", 0, 0)
            ButtonList(43) = Layout.BuildCheckBox(StringTable.GetString(639240), 0, 226, 0, "", 0, 0)
            ButtonList(68) = Layout.LinePlotCommand(PlotWriter.ChartState.SecondSeries, 69, ButtonList, 0)
            ' The literal lists the slots of both groups in call order, including the n+1 slots 65
            ' and 69 handed to LinePlotCommand. Renumbering any of these controls means editing
            ' this list as well.
            Call Layout.AddSequence(New Integer() {25, 26, 42, 64, 65, 27, 28, 43, 68, 69})
            Call Layout.ReturnToMark()

            ButtonList(124) = Layout.BuildSubHeadingPanel(StringTable.GetString(629452), 0, 0, 0, 0)
            ButtonList(29) = Layout.BuildCheckBox(StringTable.GetString(629485), 0, 958, 0, "", 0, 0)

            ' Ten output text boxes, slots 101 to 110, share the same second string and the number
            ' 227, and differ only in their labels.
            Call Layout.Push(144, 200)
            ButtonList(140) = Layout.BuildHeadingPanel(StringTable.GetString(599292), 0, 0, 0)
            ButtonList(101) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(629631), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
            ButtonList(102) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(639309), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
            ButtonList(103) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(629108), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
            ButtonList(104) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(639332), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
            ButtonList(105) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(639363), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
            ButtonList(106) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(639392), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
            ButtonList(107) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(639435), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
            ButtonList(108) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(639460), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
            ButtonList(109) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(639485), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)
            ButtonList(110) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(639512), StringTable.GetString(575152), 227, 0, 0, 0, "", 0, 0, 0)

        ' The highest slot written in this case is 207, in the subheading at 345, which again
        ' equals nButtons exactly.
        Case 150
            DialogName = StringTable.GetString(581048)
            nButtons = 207
            ReDim ButtonList(nButtons)

            ' Push receives -4 as its third argument here, where other calls pass True or omit it.
            Call Layout.Push(162, 200, -4)
            ButtonList(160) = Layout.BuildHeadingPanel(StringTable.GetString(627466), 0, 0, 0)
            ButtonList(1) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(639541), StringTable.GetString(574821), 1534, 0, 0, 0, "", 0, 0, 0)
            ButtonList(2) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(639590), StringTable.GetString(575152), 1533, 0, 0, 0, "", 0, 0, 0)
            ButtonList(10) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(639631), StringTable.GetString(118566), 637, 1540, 110, 0, 0, "", 0, 0, 0)
            ButtonList(163) = Layout.BuildHeadingPanel(StringTable.GetString(578256), 0, 0, 0)
            ButtonList(8) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(578309), StringTable.GetString(575152), 1491, 0, 0, 0, "", 0, 0, 0)
            ButtonList(161) = Layout.BuildHeadingPanel(StringTable.GetString(626571), 0, 0, 0)
            ButtonList(3) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(626602), StringTable.GetString(575152), 1531, 0, 0, 0, "", 0, 0, 0)
            ButtonList(4) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(627536), StringTable.GetString(28070), 264, 1530, 110, 0, 0, "", 0, 0, 0)
            ButtonList(5) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(639662), StringTable.GetString(5586), 264, 1532, 110, 0, 0, "", 0, 0, 0)
            ButtonList(6) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(639695), 0, 633, 1529, 110, 0, 0, "", 0, 0, 0)
            ButtonList(162) = Layout.BuildHeadingPanel(StringTable.GetString(608988), 0, 0, 0)
            ButtonList(7) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(620967), StringTable.GetString(575152), 2267, 0, 0, 0, "", 0, 0, 0)
            ButtonList(168) = Layout.BuildHeadingPanel(StringTable.GetString(639740), 0, 0, 0)
            ' This checkbox passes a second string in fifth position. The combo after it is the
            ' single control in the following EndScan/BeginScan bracket.
            ButtonList(63) = Layout.BuildCheckBox(StringTable.GetString(639819), 0, 1577, 0, StringTable.GetString(639866), 0, 0)
            Call Layout.EndScan()
            ButtonList(32) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(585913), StringTable.GetString(5819), 651, 1576, 110, 235, 142, "", 0, 0, 0)
            Call Layout.BeginScan()

            ButtonList(164) = Layout.BuildHeadingPanel(StringTable.GetString(46966), 0, 0, 0)
            ButtonList(165) = Layout.BuildSubHeadingPanel(StringTable.GetString(639877), 0, 0, 0, 0)
            ButtonList(69) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(639944), 0, 638, 1541, 110, 0, 0, "", 0, 0, 0)
            ButtonList(70) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(639981), 0, 639, 1542, 110, 0, 0, "", 0, 0, 0)
            ButtonList(166) = Layout.BuildSubHeadingPanel(StringTable.GetString(216592), 0, 0, 0, 0)
            ' The lists in slots 36 and 40 pass 1 as their third argument, where most numbered
            ' lists here pass 0.
            ButtonList(36) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(628449), 1, 276, 962, 170, 0, 0, "", 0, 0, 0)
            ButtonList(37) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(628484), StringTable.GetString(91645), 277, 963, 110, 0, 0, "", 0, 0, 0)
            ButtonList(40) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(628519), 1, 275, 961, 110, 0, 0, "", 0, 0, 0)

            Call Layout.Push(110, 110)
            ButtonList(167) = Layout.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
            ' The pattern matches case 147: two groups of six checkboxes, with MarkLevel after the
            ' first and ReturnToMark after the second. This case offsets the second group by 300.
            Call Layout.SaveLevel()
            ButtonList(66) = Layout.BuildCheckBox(StringTable.GetString(640000), 1, 226, 0, "", 0, 0)
            ButtonList(60) = Layout.BuildCheckBox(StringTable.GetString(640041), 1, 226, 0, "", 0, 0)
            ButtonList(59) = Layout.BuildCheckBox(StringTable.GetString(640080), 1, 226, 0, "", 0, 0)
            ButtonList(68) = Layout.BuildCheckBox(StringTable.GetString(640141), 1, 226, 0, "", 0, 0)
            ButtonList(33) = Layout.BuildCheckBox(StringTable.GetString(640194), 1, 226, 0, "", 0, 0)
            ButtonList(61) = Layout.BuildCheckBox(StringTable.GetString(640231), 1, 226, 0, "", 0, 0)
            Call Layout.MarkLevel()
            Call Layout.RestoreLevel()
            Call Layout.SetYOffset(300)
            ButtonList(62) = Layout.BuildCheckBox(StringTable.GetString(640290), 1, 226, 0, "", 0, 0)
            ButtonList(87) = Layout.BuildCheckBox(StringTable.GetString(640315), 1, 226, 0, "", 0, 0)
            ButtonList(90) = Layout.BuildCheckBox(StringTable.GetString(640356), 1, 226, 0, "", 0, 0)
            ButtonList(152) = Layout.BuildCheckBox(StringTable.GetString(640395), 1, 226, 0, "", 0, 0)
            ButtonList(153) = Layout.BuildCheckBox(StringTable.GetString(640434), 1, 226, 0, "", 0, 0)
            ButtonList(155) = Layout.BuildCheckBox(StringTable.GetString(640473), 1, 226, 0, "", 0, 0)
            ' The twelve slots are listed in call order, which differs from numeric order: 66, 60,
            ' 59, 68, 33, 61, and so on.
            Call Layout.AddSequence(New Integer() {66, 60, 59, 68, 33, 61, 62, 87, 90, 152, 153, 155})
            Call Layout.ReturnToMark()

            ButtonList(207) = Layout.BuildSubHeadingPanel(StringTable.GetString(576102), 0, 0, 0, 0)
            ButtonList(84) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587516), StringTable.GetString(578556), 9, 142, 0, 0, 0, "", 0, 0, 0)
            ButtonList(169) = Layout.BuildHeadingPanel(StringTable.GetString(577061), 0, 0, 0)
            ' The three lists match those in case 141, slots 9 to 11, and in case 147, but they
            ' are stored here in slots 19, 16 and 20.
            ButtonList(19) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 0, 0, 0, "", 0, 0, 0)
            ButtonList(16) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 0, 0, 0, "", 0, 0, 0)
            ButtonList(20) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577138), 0, 4, 285, 0, 0, 0, "", 0, 0, 0)
            ButtonList(171) = Layout.BuildSubHeadingPanel(StringTable.GetString(640510), 0, 0, 0, 0)
            ButtonList(34) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(118605), StringTable.GetString(627170), 247, 913, 320, 0, 0, "", 0, 0, 0)
            ButtonList(11) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(627185), StringTable.GetString(627198), 248, 914, 320, 0, 0, "", 0, 0, 0)
            ButtonList(170) = Layout.BuildSubHeadingPanel(StringTable.GetString(580485), 0, 0, 0, 0)
            ButtonList(18) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(629108), StringTable.GetString(28070), 72, 953, 0, 0, 0, "", 0, 0, 0)
            ButtonList(35) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(629119), StringTable.GetString(28073), 72, 954, 0, 0, 0, "", 0, 0, 0)
            ButtonList(85) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(122382), StringTable.GetString(20302), 72, 954, 0, 0, 0, "", 0, 0, 0)
            ButtonList(79) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(640597), StringTable.GetString(20296), 72, 954, 0, 0, 0, "", 0, 0, 0)

            Call Layout.Push(110, 110)
            ButtonList(172) = Layout.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
            Call Layout.SaveLevel()
            ButtonList(64) = Layout.BuildCheckBox(StringTable.GetString(629187), 1, 226, 0, "", 0, 0)
            ' The line plots follow the n and n+1 slot pattern: 45 with 46, 49 with 50, and 53
            ' with 54. None of those slots is listed in an AddSequence call.
            ButtonList(45) = Layout.LinePlotCommand(PlotWriter.ChartState.ThirdSeries, 46, ButtonList, 0)
            ButtonList(65) = Layout.BuildCheckBox(StringTable.GetString(627322), 0, 226, 0, "", 0, 0)
            ButtonList(49) = Layout.LinePlotCommand(PlotWriter.ChartState.FourthSeries, 50, ButtonList, 0)
            Call Layout.MarkLevel()
            Call Layout.RestoreLevel()
            Call Layout.SetYOffset(328)
            ButtonList(21) = Layout.BuildCheckBox(StringTable.GetString(629238), 0, 226, 0, "", 0, 0)
            ButtonList(53) = Layout.LinePlotCommand(PlotWriter.ChartState.FifthSeries, 54, ButtonList, 0)
            ' This is the only negative spacer. It comes after the last line plot and before the
            ' combo in slot 17, within the second group.
            ButtonList(100) = Layout.BuildSpacer(-10)
            ButtonList(17) = Layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(11362), StringTable.GetString(5819), 66, 918, 0, 0, 0, "", 0, 0, 0)
            ' ReturnToMark resumes layout at the point recorded by MarkLevel at 367, after the
            ' first group. No AddSequence precedes it in this block.
            Call Layout.ReturnToMark()

            ButtonList(206) = Layout.BuildSubHeadingPanel(StringTable.GetString(629271), 0, 0, 0, 0)
            ButtonList(24) = Layout.BuildCheckBox(StringTable.GetString(629302), 1, 956, 0, "", 0, 0)
            ButtonList(25) = Layout.BuildCheckBox(StringTable.GetString(629425), 1, 957, 0, "", 0, 0)
            ButtonList(173) = Layout.BuildHeadingPanel(StringTable.GetString(595343), 0, 0, 0)
            ButtonList(174) = Layout.BuildSubHeadingPanel(StringTable.GetString(629452), 0, 0, 0, 0)
            ButtonList(26) = Layout.BuildCheckBox(StringTable.GetString(629485), 0, 958, 0, "", 0, 0)

            Call Layout.Push(125, 200)
            ButtonList(204) = Layout.BuildHeadingPanel(StringTable.GetString(580780), 0, 0, 0)
            ' TickPt is read from the string table once and used only as the ninth argument of the
            ' list in slot 77.
            TickPt = StringTable.GetString(640610)
            ButtonList(77) = Layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580860), 0, 631, 1511, 0, 0, 0, TickPt, 0, 0, 0)
            ButtonList(78) = Layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(580891), StringTable.GetString(575152), 1509, 0, 0, 0, "", 0, 0, 0)
            ButtonList(205) = Layout.BuildSubHeadingPanel(StringTable.GetString(580932), 0, 0, 0, 0)
            ' The three checkbox groups all return to this one saved level, offset in turn by 0,
            ' 210 and 440, with 6, 4 and 6 checkboxes.
            Call Layout.SaveLevel()
            ButtonList(111) = Layout.BuildCheckBox(StringTable.GetString(640760), 0, 1510, 0, "", 0, 0)
            ButtonList(112) = Layout.BuildCheckBox(StringTable.GetString(640789), 0, 1510, 0, "", 0, 0)
            ButtonList(113) = Layout.BuildCheckBox(StringTable.GetString(640816), 0, 1510, 0, "", 0, 0)
            ButtonList(114) = Layout.BuildCheckBox(StringTable.GetString(640845), 0, 1510, 0, "", 0, 0)
            ButtonList(115) = Layout.BuildCheckBox(StringTable.GetString(640872), 0, 1510, 0, "", 0, 0)
            ButtonList(116) = Layout.BuildCheckBox(StringTable.GetString(640897), 0, 1510, 0, "", 0, 0)
            Call Layout.RestoreLevel()
            Call Layout.SetYOffset(210)
            ButtonList(117) = Layout.BuildCheckBox(StringTable.GetString(640922), 0, 1510, 0, "", 0, 0)
            ButtonList(118) = Layout.BuildCheckBox(StringTable.GetString(640969), 0, 1510, 0, "", 0, 0)
            ButtonList(119) = Layout.BuildCheckBox(StringTable.GetString(641014), 0, 1510, 0, "", 0, 0)
            ButtonList(120) = Layout.BuildCheckBox(StringTable.GetString(641057), 0, 1510, 0, "", 0, 0)
            Call Layout.RestoreLevel()
            Call Layout.SetYOffset(440)
            ButtonList(121) = Layout.BuildCheckBox(StringTable.GetString(641100), 0, 1510, 0, "", 0, 0)
            ButtonList(122) = Layout.BuildCheckBox(StringTable.GetString(641133), 0, 1510, 0, "", 0, 0)
            ButtonList(123) = Layout.BuildCheckBox(StringTable.GetString(641168), 0, 1510, 0, "", 0, 0)
            ButtonList(124) = Layout.BuildCheckBox(StringTable.GetString(641203), 0, 1510, 0, "", 0, 0)
            ButtonList(125) = Layout.BuildCheckBox(StringTable.GetString(641236), 0, 1510, 0, "", 0, 0)
            ButtonList(126) = Layout.BuildCheckBox(StringTable.GetString(641267), 0, 1510, 0, "", 0, 0)
            ' All sixteen checkboxes, slots 111 to 126, are listed in slot order, which is also
            ' their call order. The case ends without a ReturnToMark or RestorePosition.
            Call Layout.AddSequence(New Integer() {111, 112, 113, 114, 115, 116, 117, 118, 119, 120, 121, 122, 123, 124, 125, 126})

    End Select


End Sub


#End Region


End Module
End Namespace
