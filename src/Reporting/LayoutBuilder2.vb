' Fills a String array of control definitions for one of two layouts, chosen by procedure id: 162
' gets one layout, and 421, 422 and 423 share a second one with a few per-id differences. Each
' control comes back as a String from a call on the caller's layout builder and is stored at a
' fixed slot index. The slot number does not set placement. Placement follows the order of the
' builder's own calls (Push, BeginScan/EndScan, SaveLevel/RestoreLevel/MarkLevel, SetYOffset)
' between the Build calls. After some groups, the slot indexes of that group are passed to
' AddSequence. Every visible text is looked up in StringTable by number.
Imports FENBEFEN.Enums

Namespace Reporting
''' <summary>
''' The module has one routine and no fields. All state for a call therefore lives in the ByRef
''' arguments and in the layout object passed in.
''' </summary>
Module LayoutBuilder2
    ''' <summary>
    ''' routineName, maxIndex, controls and layout are written or mutated, and procedureId is only
    ''' read. There is no Case Else. For any id other than 162, 421, 422 or 423, the caller gets
    ''' back its own routineName, maxIndex and array unchanged, and no layout call is made.
    ''' </summary>
    Public Sub FillControls(ByRef procedureId As Integer, ByRef routineName As String, ByRef maxIndex As Integer, ByRef controls() As String, ByRef layout As ButtonMetrics.ButtonWidthCalculator)
        Select Case procedureId
            ' The two branches share no code, even though most slot numbers and builder arguments
            ' repeat between them. A change to a control that both layouts build has to be made in
            ' each branch separately.
            Case 162

                ' Both branches look up the same string id here, so routineName alone does not
                ' tell 162 apart from 421 to 423.
                routineName = StringTable.GetString(653498) ' routine name

                ' maxIndex must be at least the highest slot written below, which is 253
                ' (controls(253)). Any larger index would throw IndexOutOfRangeException at its
                ' assignment.
                maxIndex = 253
                ' ReDim without Preserve drops whatever array the caller passed and creates 254
                ' slots, 0 to 253, all Nothing. Slots this branch never assigns come back as
                ' Nothing, for example 0, 13 and 18.
                ReDim controls(maxIndex)
                ' This Push runs before any Build call in the branch. Later Push calls with three
                ' or two arguments begin the decimals, output-location, listing, plots and storage
                ' groups.
                layout.Push(110, 120, 0, True)

                Dim selText As Integer, selList1 As Integer, selLabel1 As Integer
                ' selList1 plus selLabel1 is 424 + 91 = 515 here. The 421 to 423 branch uses 398 +
                ' 117, which is also 515, so only the split between the two values changes.
                selText = 143 : selList1 = 424 : selLabel1 = 91   ' selText, selList1, selLabel1
                Dim selCheck As Integer, groupHeight As Integer, corrHeight As Integer
                ' selCheck (90) is passed in the same argument position to list 3, combos 5 and 6,
                ' and list 7.
                selCheck = 90                                         ' selCheck
                ' Slot 221 is filled before slot 1. Slot numbers are only storage keys, and the
                ' order of these statements is what the layout builder sees.
                controls(221) = layout.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)
                ' Title #1
                controls(1) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(629108), StringTable.GetString(574821), 1534, 200, 0, 0, "", 0, 0, 0)

                ' EndScan and BeginScan alternate through the branch, starting here with EndScan.
                ' Each is a bare call that only affects the layout object, so moving a Build call
                ' across one changes the state it is built under.
                layout.EndScan() ' Spacer5
                ' This list gets selList1 (424) and selLabel1 (91) in the positions where combos 5
                ' and 6 get a selText-based value and groupHeight (60).
                controls(3) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(659257), 1, 634, 1535, selCheck, selList1, selLabel1,
                                                         "", 0, 0, 0)

                layout.BeginScan()  ' Checkbox #1
                ' Slots 2, 4 and 11 share the second string 575152 and the argument 200. They
                ' differ only in title string and in 1533, 1531 and 1491.
                controls(2) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(659296), StringTable.GetString(575152), 1533, 200, 0, 0, "", 0, 0, 0)
                ' Number of Rows
                groupHeight = 60
                controls(4) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(659319), StringTable.GetString(575152), 1531, 200, 0, 0, "", 0, 0, 0)
                ' layout.FirstColumn is read when this statement runs, so the label's x argument
                ' reflects the builder state after the calls above, plus 15.
                controls(12) = layout.BuildLabel(StringTable.GetString(598678), layout.FirstColumn + 15, 0,
                                                 0, 0)
                layout.EndScan() ' Spacer5
                ' group names
                controls(5) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(659334), StringTable.GetString(28070), 264,
                                                 302, selCheck, selText, groupHeight, "", 0, 0, 0)

                ' group var names
                controls(6) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(659365), StringTable.GetString(5586), 264, 303, selCheck,
                                                 selText + 160, groupHeight, "", 0, 0, 0)
                ' selText + 322 = 465, continuing the 143 and 143 + 160 = 303 used by the two
                ' combos above. This list passes a fixed 50 where they pass groupHeight (60).
                controls(7) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(659394), 0, 633, 301, selCheck, selText + 322, 50, "", 0, 0, 0)
                layout.BeginScan() ' Checkbox #1
                ' Spacers occupy slots like any control, so slot 8 is taken by BuildSpacer(3).
                controls(8) = layout.BuildSpacer(3)
                ' Slots 9 and 10 share the type and the arguments 2 and 460, and differ in strings
                ' and in 220 and 219. Only slot 10 passes a non-empty list string (659421).
                controls(9) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649403), StringTable.GetString(630534), 220, 2, 460, 0, 0, "", 0, 0)
                ' indicatespreadData, output to spread
                controls(10) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(649428), StringTable.GetString(649461), 219, 2, 460, 0, 0,
                                                          StringTable.GetString(659421), 0, 0)
                ' The separator is looked up once and reused. correlationItems becomes the 5586
                ' string, one separator, the 560517 string, then eleven more separators in a row.
                Dim columnSeparator As String = StringTable.GetString(659444)
                Dim correlationItems As String
                correlationItems = StringTable.GetString(5586) & columnSeparator & StringTable.GetString(560517) & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator

                ' corrHeight (168) is passed to both correlation lists, 226 and 225, which also
                ' both take selText (143) just before it. They differ in 250 versus 160 and in
                ' their ids 1376/214 and 1377/213.
                corrHeight = 168

                ' correlation output
                controls(226) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649628), 0, 1376, 214, 250, selText, corrHeight, correlationItems, 0, 0, 0)
                'correlation input
                controls(225) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649691), 0, 1377, 213, 160, selText, corrHeight, "", 0, 0, 0)

                ' num groups
                controls(11) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(633837), StringTable.GetString(575152), 1491, 200, 0, 0, "", 0, 0, 0)

                ' Slots 80 and 230 are two headings built back to back with no control between
                ' them. Only this branch builds slot 80.
                controls(80) = layout.BuildHeadingPanel(StringTable.GetString(653185), 0, 0, 0)
                controls(230) = layout.BuildHeadingPanel(StringTable.GetString(649771), 0, 0, 0)
                Dim controlItems As String
                Dim controlItem As String = StringTable.GetString(653707)
                ' controlItems is the 653707 string repeated five times followed by the 653730
                ' string. The other branch builds it the same way from the same ids.
                controlItems = controlItem & controlItem & controlItem & controlItem & controlItem & StringTable.GetString(653730)
                'control
                controls(110) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649856), 0, 1371, 203, 150, 0, 60, controlItems, 0, 0, 0)
                layout.EndScan() ' Spacer5
                ' output matrix name
                controls(128) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(649869), StringTable.GetString(20296), 1373, 1523, 50, layout.FirstColumn + 320, 220, "", 0, 0, 0)

                ' OutputStyle is read at build time. 0 selects string 131239, and any other value,
                ' negative included, selects 28140. Both arms pass the same 409, 567, 0, 60, 0, 0,
                ' so only the text differs.
                If ReportSettings.OutputStyle = 0 Then
                    ' radio buttons
                    controls(66) = layout.ActionCommand(StringTable.GetString(131239),
                                                        409, 567, 0, 60, 0, 0) 'horizontal radiobuttons
                Else
                    controls(66) = layout.ActionCommand(StringTable.GetString(28140), 409, 567, 0, 60, 0, 0) 'horizontal radiobuttons
                End If
                'radio button layout
                layout.BeginScan() ' Checkbox #1
                ' decimals to label output box (1)
                controls(148) = layout.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(649944), "", 1498, 8, 530, layout.FirstColumn, 60, "", 0, 0, 0, 1)

                ' decimals to var output box (1)
                controls(67) = layout.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(514687), "", 408, 8, 530, layout.FirstColumn, 60, "", 0, 0, 1, 1)

                'array output ref cell
                controls(17) = layout.BuildCheckBox(StringTable.GetString(659455), 1, 706, 0, "", 0, 0)
                ' Only command 191 is built between this EndScan and the BeginScan right after it.
                layout.EndScan() ' Spacer5
                'spinner limit:

                controls(191) = layout.ActionCommand(StringTable.GetString(649999),
                                                     200, 362, 0, 0, 0, 0)
                layout.BeginScan() ' Checkbox #1

                'decimals input, use matrix
                controls(229) = layout.BuildHeadingPanel(StringTable.GetString(646720), 0, 0, 0)
                ' Slots 229, 211 and 212 belong only to this branch. In the other branch BeginScan
                ' goes straight to the next Push, so these slots stay Nothing there.
                controls(211) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(606133), 0, 622, 1483, 250, 0, 110, StringTable.GetString(659476), 0, 0, 0)
                controls(212) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(653401), StringTable.GetString(28073), 1374, 1512, 60, 0, 274, "", 0, 0, 0)

                ' This Push starts the group of slots 232, 210, 209, 251, 252 and 253. The other
                ' branch builds the same six with identical arguments after an identical Push.
                layout.Push(140, 120, True)

                controls(232) = layout.BuildHeadingPanel(StringTable.GetString(659533), 0, 0, 0)
                ' decimals input
                controls(210) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(91645), 40, 1539, 0, 0, 0, "", 0, 0, 0)

                ' Significance Level
                controls(209) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(653814), StringTable.GetString(653849), 618, 1538, 0, 0, 0, "", 0, 0, 0)
                ' Slot 253, built just below, is the highest index written and the reason maxIndex
                ' is 253.
                controls(251) = layout.BuildHeadingPanel(StringTable.GetString(659568), 0, 0, 0)
                'line output location
                controls(252) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(659645), 0, 1424, 187, 80, 0, 0, StringTable.GetString(659672), 0, 0, 0)
                'line actual output
                controls(253) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(659725), StringTable.GetString(659768), 1425, 188, 400, 0, 0, "", 0, 0, 0)
                ' This two-argument Push begins the output-location heading 130, the combo 205 and
                ' the alerts heading 233.
                layout.Push(90, 110)
                ' check output location

                controls(130) = layout.BuildHeadingPanel(StringTable.GetString(576102), 0, 0, 0)

                ' Print scatterplot check
                controls(205) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587516), StringTable.GetString(578556), 9, 142, 0, 0, 0, "", 0, 0, 0)
                'alerts
                controls(233) = layout.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                ' This SaveLevel pairs with the RestoreLevel at the tab comment below, with
                ' MarkLevel called just before that restore. The three are bare calls, so their
                ' Save, Mark, Restore order must stay around the alerts checks between them.
                layout.SaveLevel()
                'one-degree polynomial
                Dim panelWidth As Integer
                ' 260 goes to sub-headings 235, 236, 237 and 238. panelWidth is set to 290 before
                ' slot 70, so slots 70 and 239 get 290. The other branch uses 425 and then 150.
                panelWidth = 260

                controls(235) = layout.BuildSubHeadingPanel(StringTable.GetString(659783), panelWidth, 0,
                                                            0,
                                                            0)
                ' Most alerts checks pass 1 then 226. Slot 19 passes 0 then 226, and slot 25
                ' passes 0 then 931. In the other branch, slots 23 and 24 pass 0.
                controls(196) = layout.BuildCheckBox(StringTable.GetString(634084), 1, 226, 0, "", 0, 0)

                ' Slots 236, 30 and 31 belong only to this branch. The other branch builds
                ' sub-heading 100 and check 101 in this position.
                controls(236) = layout.BuildSubHeadingPanel(StringTable.GetString(646720), panelWidth, 0,
                                                            0,
                                                            0)
                controls(30) = layout.BuildCheckBox(StringTable.GetString(646978), 1, 226, 0, "", 0, 0)
                controls(31) = layout.BuildCheckBox(StringTable.GetString(647007), 1, 226, 0, "", 0, 0)

                controls(237) = layout.BuildSubHeadingPanel(StringTable.GetString(11508), panelWidth, 0, 0, 0)
                controls(23) = layout.BuildCheckBox(StringTable.GetString(609790), 1, 226, 0, "", 0, 0)
                controls(25) = layout.BuildCheckBox(StringTable.GetString(601885), 0, 931, 0, "", 0, 0)
                ' The other branch builds slot 24 with string 662629 and 0 instead of 659798 and
                ' 1.
                controls(24) = layout.BuildCheckBox(StringTable.GetString(659798), 1, 226, 0, "", 0, 0)

                controls(238) = layout.BuildSubHeadingPanel(StringTable.GetString(653985), panelWidth,
                                                            0,
                                                            0,
                                                            0)
                controls(197) = layout.BuildCheckBox(StringTable.GetString(654051), 1, 226, 0, "", 0, 0)
                controls(198) = layout.BuildCheckBox(StringTable.GetString(654092), 1, 226, 0, "", 0, 0)

                ' Slot 19 follows the 197/198 pair under the same sub-heading and passes 0 where
                ' they pass 1.
                controls(19) = layout.BuildCheckBox(StringTable.GetString(659861), 0, 226, 0, "", 0, 0)
                layout.MarkLevel()

                layout.RestoreLevel() 'tab
                ' Right after RestoreLevel, the offset is set to 330 for the single-plot
                ' sub-heading and its three commands. The other branch uses 470 at the same point.
                layout.SetYOffset(330)
                panelWidth = 290                                        ' tab one plot
                ' plotsWidth (140) goes, in the same argument position, to commands 71, 72 and 73
                ' here and to 75 and 76 in the plots group.
                Dim plotsWidth As Integer = 140                         ' plots width


                controls(70) = layout.BuildSubHeadingPanel(StringTable.GetString(650601),
                                                           panelWidth,
                                                           0,
                                                           0,
                                                           0)
                ' The second arguments 204, 205 and 206 pair with string ids 650664, 650687 and
                ' 650706. Slots 75 and 76 later reuse 204 and 205 with the same strings.
                controls(71) = layout.ActionCommand(StringTable.GetString(650664),
                                                    204, 0, 0, plotsWidth, 0, 0)

                controls(72) = layout.ActionCommand(StringTable.GetString(650687),
                                                    205, 0, 0, plotsWidth, 0, 0)

                controls(73) = layout.ActionCommand(StringTable.GetString(650706),
                                                    206, 0, 0, plotsWidth, 0, 0)

                controls(239) = layout.BuildSubHeadingPanel(StringTable.GetString(643001), panelWidth,
                                                            0,
                                                            0,
                                                            0)
                ' These five checks are built in the order 26, 29, 27, 34, 28, and AddSequence
                ' lists them in that same order. The lists follow build order, not index order.
                controls(26) = layout.BuildCheckBox(StringTable.GetString(13674), 0, 226, 0, "", 0, 0)
                controls(29) = layout.BuildCheckBox(StringTable.GetString(659918), 0, 226, 0, "", 0, 0)
                controls(27) = layout.BuildCheckBox(StringTable.GetString(659959), 0, 226, 0, "", 0, 0)
                controls(34) = layout.BuildCheckBox(StringTable.GetString(660000), 0, 226, 0, "", 0, 0)
                controls(28) = layout.BuildCheckBox(StringTable.GetString(654135), 0, 226, 0, "", 0, 0)
                controls(20) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(660061), 1, 636, 1537, 135, 0, 145, "", 0, 0, 0)

                ' This list matches the build order exactly, from sub-heading 235 to list 20,
                ' headings and commands included. Heading 233 is not in it. When a control is
                ' added to or moved within this group, this list is the second place that names
                ' it.
                layout.AddSequence(New Integer() {235, 196, 236, 30, 31, 237, 23, 25, 24, 238, 197, 198, 19, 70, 71, 72, 73, 239,
                                                  26, 29, 27, 34, 28, 20})

                'tab
                layout.Push(110, 110)
                controls(240) = layout.BuildHeadingPanel(StringTable.GetString(650969), 0, 0, 0)

                controls(14) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 90, 0, 0, "", 0, 0, 0)
                'var names
                controls(188) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(651000), StringTable.GetString(91640), 627, 413, 50, 0, 260, "", 0, 0, 0)

                controls(241) = layout.BuildHeadingPanel(StringTable.GetString(580485), 0, 0, 0)
                ' SetState(80, 80) comes after heading 241 and before list 15. Heading 241 is
                ' built under the earlier state, and everything from list 15 on is built under the
                ' new one.
                layout.SetState(80, 80)
                controls(15) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 90, 0, 0, "", 0, 0, 0)
                ' One SaveLevel serves three runs: 47, 41, 39, 46 first; then RestoreLevel and
                ' SetLevels(220, 124, 80) for 40, 43, 44, 45; then RestoreLevel and SetLevels(450,
                ' 75, 80) for 107 and 42. No SaveLevel occurs between the two restores.
                layout.SaveLevel()
                ' These ten lists share 132, 38 and 70 and differ in title and in the third
                ' argument: 47 takes 1, 40 and 43 take 7, and the rest take 5.
                controls(47) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(629108), 1, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(41) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(602114), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(39) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654379), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(46) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(660104), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                layout.RestoreLevel()
                layout.SetLevels(220, 124, 80)
                controls(40) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625837), 7, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(43) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654396), 7, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(44) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(629119), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(45) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654425), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                layout.RestoreLevel()
                ' The other branch passes 35 instead of 75 as the second argument here and gives
                ' slot 42 the string 662718.
                layout.SetLevels(450, 75, 80)
                controls(107) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654456), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(42) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(660119), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                ' List 15 is built just before the SaveLevel but is not in this sequence. The
                ' other branch lists it first.
                layout.AddSequence(New Integer() {47, 41, 39, 46, 40, 43, 44, 45, 107, 42})

                layout.Push(110, 110)

                Dim plotTop As Integer = 35
                ' Rows step by 190: plotRow1 = 35 + 10 = 45, plotRow2 = 45 + 190 = 235, plotRow3 =
                ' 235 + 190 = 425, plotRow4 = 615.
                Dim plotRow1 As Integer = plotTop + 10
                Dim plotRow2 As Integer = plotRow1 + 190
                Dim plotRow3 As Integer = plotRow2 + 190
                Dim plotRow4 As Integer = plotRow3 + 190

                ' 4 panels

                controls(234) = layout.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                ' SavePosition and SaveLevel both come before sub-heading 77, the first control of
                ' the plots group after heading 234.
                layout.SavePosition()
                layout.SaveLevel()
                controls(77) = layout.BuildSubHeadingPanel(StringTable.GetString(660140),
                                                           360, 0,
                                                           0,
                                                           0)
                ' The offset becomes plotRow3 (425) after sub-heading 77. The RestoreLevel that
                ' follows returns to the level saved before slot 77, and then sub-heading 74 is
                ' built.
                layout.SetYOffset(plotRow3)
                layout.RestoreLevel()

                controls(74) = layout.BuildSubHeadingPanel(StringTable.GetString(650601),
                                                           160, 0,
                                                           0,
                                                           0)
                ' A new SaveLevel after sub-heading 74 is the point the next RestoreLevel returns
                ' to. Check 33 and plot 84 are then placed at row 45.
                layout.SaveLevel()
                layout.SetYOffset(plotRow1)
                controls(33) = layout.BuildCheckBox(StringTable.GetString(660191), 0, 226, 0, "", 0, 0)

                ' The whole controls array goes in with a second index (85). Slot 85 is never
                ' assigned by name in this routine, yet the AddSequence below lists it after 84,
                ' as it lists 89 after 88. The same call shape pairs 244, 65, 69, 250 and 115 with
                ' their plots. Each call passes ResidvsX and 0, 0, 1, 1.
                controls(84) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 85, controls, 0, 0, 1, 1)
                ' bar plot
                layout.RestoreLevel()
                ' Row two (235) holds check 35 and plot 88, with the companion index 89.
                layout.SetYOffset(plotRow2)
                controls(35) = layout.BuildCheckBox(StringTable.GetString(660234), 0, 226, 0, "", 0, 0)

                controls(88) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 89, controls, 0, 0, 1, 1)
                ' histogram
                layout.MarkLevel()
                ' MarkLevel is taken just before this RestoreLevel, and ReturnToMark below goes
                ' back to it after commands 75 and 76 are built.
                layout.RestoreLevel()
                ' plotRow3 + 20 = 445, twenty more than the 425 offset set after sub-heading 77.
                layout.SetYOffset(plotRow3 + 20)

                ' Commands 75 and 76 repeat the 204/205 arguments and strings of commands 71 and
                ' 72, both with width plotsWidth (140).
                controls(75) = layout.ActionCommand(StringTable.GetString(650664), 204, 0, 0, plotsWidth, 0, 0)

                controls(76) = layout.ActionCommand(StringTable.GetString(650687), 205, 0, 0, plotsWidth, 0, 0)
                'qq plot

                layout.ReturnToMark()

                ' After ReturnToMark the offset goes back to plotRow1 (45), the row of checks 33,
                ' 37 and 32, before sub-heading 78 is built.
                layout.SetYOffset(plotRow1)

                ' This list covers the first column, 77 through 76, including companions 85 and
                ' 89. The other branch builds the same column but has no AddSequence call for it.
                layout.AddSequence(New Integer() {77, 33, 84, 85, 35, 88, 89, 74, 75, 76})


                controls(78) = layout.BuildSubHeadingPanel(StringTable.GetString(660279), 0, 0, 0, 0)
                ' Each column repeats the same pattern: SaveLevel, a check and plot at row 45,
                ' RestoreLevel, then a check and plot at row 235.
                layout.SaveLevel()
                controls(37) = layout.BuildCheckBox(StringTable.GetString(660328), 0, 226, 0, "", 0, 0)
                controls(243) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 244, controls, 0, 0, 1, 1)
                'box plot
                layout.RestoreLevel()
                layout.SetYOffset(plotRow2)
                controls(48) = layout.BuildCheckBox(StringTable.GetString(660365), 0, 226, 0, "", 0, 0)

                ' Slot 64 takes companion index 65. Neither is named in any AddSequence list in
                ' this routine.
                controls(64) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 65, controls, 0, 0, 1, 1)
                'scatterplot
                layout.SetYOffset(plotRow1)

                ' The offset was reset to 45 just before, so sub-heading 79 starts at the same row
                ' as sub-heading 78.
                controls(79) = layout.BuildSubHeadingPanel(StringTable.GetString(660404), 0, 0, 0, 0)
                layout.SaveLevel()
                controls(32) = layout.BuildCheckBox(StringTable.GetString(660457), 0, 226, 0, "", 0, 0)
                controls(68) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 69, controls, 0, 0, 1, 1)
                'line plot
                layout.RestoreLevel()
                layout.SetYOffset(plotRow2)
                controls(36) = layout.BuildCheckBox(StringTable.GetString(660508), 0, 226, 0, "", 0, 0)

                controls(249) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 250, controls, 0, 0, 1, 1)
                'histogram
                layout.RestoreLevel()
                ' Both RestoreLevel calls in this column come after the SaveLevel that follows
                ' sub-heading 79. The third row (425) holds check 16 and plot 114.
                layout.SetYOffset(plotRow3)
                controls(16) = layout.BuildCheckBox(StringTable.GetString(660553), 0, 226, 0, "", 0, 0)
                controls(114) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 115, controls, 0, 0, 1, 1)

                ' This Push starts the storage group: heading 21, list 50, output box 51,
                ' sub-heading 22, then sixteen checks in two runs of eight.
                layout.Push(125, 200)
                controls(21) = layout.BuildHeadingPanel(StringTable.GetString(580780), 0, 0, 0)

                ' The storage list's items string is one table entry, looked up once and passed
                ' whole to list 50.
                Dim storageItems As String = StringTable.GetString(660600)
                controls(50) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580860), 0, 631, 1511, 0, 0, 0, storageItems, 0, 0, 0)
                ' Only slot 51 uses TextBoxSingleVarOutput_49. All sixteen checks below pass 1510,
                ' where the alerts checks pass 226 or 931.
                controls(51) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(580891), StringTable.GetString(575152), 1509, 0, 0, 0, "", 0, 0, 0)
                controls(22) = layout.BuildSubHeadingPanel(StringTable.GetString(580932), 0, 0, 0, 0)

                ' The second run of checks is placed from this saved level, through the
                ' RestoreLevel after check 59.
                layout.SaveLevel()

                controls(52) = layout.BuildCheckBox(StringTable.GetString(654762), 0, 1510, 0, "", 0, 0)
                controls(53) = layout.BuildCheckBox(StringTable.GetString(660732), 0, 1510, 0, "", 0, 0)
                controls(54) = layout.BuildCheckBox(StringTable.GetString(660737), 0, 1510, 0, "", 0, 0)
                controls(55) = layout.BuildCheckBox(StringTable.GetString(660752), 0, 1510, 0, "", 0, 0)
                controls(56) = layout.BuildCheckBox(StringTable.GetString(660777), 0, 1510, 0, "", 0, 0)
                controls(57) = layout.BuildCheckBox(StringTable.GetString(351483), 0, 1510, 0, "", 0, 0)
                controls(58) = layout.BuildCheckBox(StringTable.GetString(468125), 0, 1510, 0, "", 0, 0)
                controls(59) = layout.BuildCheckBox(StringTable.GetString(660782), 0, 1510, 0, "", 0, 0)
                layout.RestoreLevel()
                ' After RestoreLevel, the second run of eight checks gets the offset 270.
                layout.SetYOffset(270)
                controls(171) = layout.BuildCheckBox(StringTable.GetString(660821), 0, 1510, 0, "", 0, 0)
                ' Slots 172, 175 and 176 reuse string ids 659918, 659959 and 660000 from alerts
                ' checks 29, 27 and 34.
                controls(172) = layout.BuildCheckBox(StringTable.GetString(659918), 0, 1510, 0, "", 0, 0)
                controls(173) = layout.BuildCheckBox(StringTable.GetString(660860), 0, 1510, 0, "", 0, 0)
                controls(174) = layout.BuildCheckBox(StringTable.GetString(654891), 0, 1510, 0, "", 0, 0)
                controls(175) = layout.BuildCheckBox(StringTable.GetString(659959), 0, 1510, 0, "", 0, 0)
                controls(176) = layout.BuildCheckBox(StringTable.GetString(660000), 0, 1510, 0, "", 0, 0)
                controls(177) = layout.BuildCheckBox(StringTable.GetString(660911), 0, 1510, 0, "", 0, 0)
                controls(178) = layout.BuildCheckBox(StringTable.GetString(414827), 0, 1510, 0, "", 0, 0)
                ' All sixteen storage checks are listed in index order, which here is also build
                ' order. Heading 21, list 50, box 51 and sub-heading 22 are left out.
                layout.AddSequence(New Integer() {52, 53, 54, 55, 56, 57, 58, 59, 171, 172, 173, 174, 175, 176, 177, 178})

            ' Two nested Select Case blocks on procedureId pick the summary section and the text
            ' of check 101. Each nested block covers exactly 421, 422 and 423, so one arm always
            ' runs inside this branch.
            Case 421, 422, 423
                'short manova procedure

                routineName = StringTable.GetString(653498) ' routine name

                maxIndex = 253
                ' The bound and the fresh array are the same as for id 162. Slots 80, 229, 211,
                ' 212, 236, 30 and 31 are never built here and stay Nothing.
                ReDim controls(maxIndex)
                layout.Push(110, 120, 0, True)
                ' selText and selCheck keep 143 and 90. selList1 and selLabel1 become 398 and 117
                ' instead of 424 and 91.
                Dim selText As Integer, selList1 As Integer, selLabel1 As Integer, groupHeight As Integer, corrHeight As Integer
                'selText, selList1, selLabel1
                selText = 143 : selList1 = 398 : selLabel1 = 117
                Dim selCheck As Integer
                selCheck = 90 ' selCheck
                controls(221) = layout.BuildHeadingPanel(StringTable.GetString(143841), 0, 0, 0)

                'Title #1
                controls(1) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(629108), StringTable.GetString(574821), 1534, 200, 0, 0, "", 0, 0, 0)

                layout.EndScan() ' Spacer5
                ' Same call as list 3 in the other branch, except that 398 and 117 replace 424 and
                ' 91.
                controls(3) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(659257), 1, 634, 1535, selCheck, selList1, selLabel1, "", 0, 0, 0)

                layout.BeginScan()  ' Checkbox #1
                ' matrix check
                controls(90) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(629631), StringTable.GetString(574821), 608, 200, 0, 0, "", 0, 0, 0)
                ' Slot 90 (argument 608) and combo 99 (arguments 1551 and 649, with selList1 and
                ' selLabel1 in the same positions as list 3) exist only in this branch. Each sits
                ' in its own scan stretch.
                layout.EndScan() ' Spacer5
                ' var or group level

                controls(99) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(657499), "", 1551, 649, selCheck, selList1, selLabel1, "", 0, 0, 0)
                layout.BeginScan()  ' Checkbox #1
                controls(2) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(659296), StringTable.GetString(575152), 1533, 200, 0, 0, "", 0, 0, 0)
                ' Number of Rows
                groupHeight = 60
                controls(4) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(659319), StringTable.GetString(575152), 1531, 200, 0, 0, "", 0, 0, 0)
                ' As in the other branch, FirstColumn is read at this point, so the label follows
                ' the builder state left by the calls above.
                controls(12) = layout.BuildLabel(StringTable.GetString(598678), layout.FirstColumn + 15, 0,
                                                 0, 0)
                layout.EndScan() ' Spacer5

                ' group names

                controls(5) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(659334), StringTable.GetString(28070), 264,
                                                 302, selCheck, selText, groupHeight, "", 0, 0, 0)
                ' group var names
                controls(6) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(659365), StringTable.GetString(5586), 264, 303, selCheck,
                                                 selText + 160, groupHeight, "", 0, 0, 0)
                controls(7) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(659394), 0, 633, 301, selCheck, selText + 322, 50, "", 0, 0, 0)
                layout.BeginScan() ' Checkbox #1
                controls(8) = layout.BuildSpacer(3)
                ' Slot 11 is built right after spacer 8 here, but after the correlation lists for
                ' id 162. Its arguments are unchanged.
                controls(11) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVar_5, StringTable.GetString(633837), StringTable.GetString(575152), 1491, 200, 0, 0, "", 0, 0, 0)

                ' This block fills slots 93 to 98 and 102. Ids 421 and 422 share their structure
                ' and differ in heading, in 651 versus 666 and in combo and label strings. Id 423
                ' builds slot 94 as a combo, passes 245 instead of 225, and builds no slot 98.
                Select Case procedureId
                    Case 421
                        ' summary options
                        controls(93) = layout.BuildHeadingPanel(StringTable.GetString(615580), 0, 0, 0)
                        ' Same title 660924 and items string 660963 as for id 422. Only 651
                        ' differs from 422's 666.
                        controls(94) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(660924), 1, 1441, 651, 110, 0, 225,
                                                                  StringTable.GetString(660963), 0, 0, 0)
                        'label summary options
                        controls(95) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(660982), StringTable.GetString(661053), 1548, 668, 110, 0, 225, "", 0,
                                                          0,
                                                          0)
                        'summary options
                        controls(96) = layout.BuildSpacer(10)
                        ' In every arm, slot 102 is built before slot 97 and uses text 661062.
                        controls(102) = layout.BuildLabel(StringTable.GetString(661062), 0, 0, 0, 0)
                        ' center data
                        controls(97) = layout.BuildLabel(StringTable.GetString(661212), 0, 0, 0, 0)
                        ' scale data
                        controls(98) = layout.BuildLabel(StringTable.GetString(661283), 0, 0, 0, 0)
                        ' cross product
                    Case 422
                        ' summary options
                        controls(93) = layout.BuildHeadingPanel(StringTable.GetString(661354), 0, 0, 0)
                        controls(94) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(660924), 1, 1441, 666, 110, 0, 225,
                                                                  StringTable.GetString(660963), 0, 0, 0)
                        'label summary options
                        controls(95) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(661403), StringTable.GetString(661466), 1548, 669, 110, 0, 225, "", 0,
                                                          0,
                                                          0)
                        'summary options
                        controls(96) = layout.BuildSpacer(10)
                        controls(102) = layout.BuildLabel(StringTable.GetString(661062), 0, 0, 0, 0)
                        ' center data
                        controls(97) = layout.BuildLabel(StringTable.GetString(661475), 0, 0, 0, 0)
                        ' scale data
                        controls(98) = layout.BuildLabel(StringTable.GetString(661538), 0, 0, 0, 0)
                        ' cross product
                    Case 423
                        ' summary options
                        controls(93) = layout.BuildHeadingPanel(StringTable.GetString(616377), 0, 0, 0)

                        ' For 423, slots 94 and 95 are both combos, with ids 1550/677 and
                        ' 1549/678.
                        controls(94) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(661601), StringTable.GetString(661053), 1550, 677, 110, 0, 245, "", 0, 0, 0)
                        'summary options
                        controls(95) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(661676), StringTable.GetString(661466), 1549, 678, 110, 0, 245, "", 0,
                                                          0,
                                                          0)
                        'summary options
                        controls(96) = layout.BuildSpacer(10)
                        ' No slot 98 is built in this arm, so for 423 it keeps the Nothing from
                        ' the ReDim.
                        controls(102) = layout.BuildLabel(StringTable.GetString(661062), 0, 0, 0, 0)
                        'center data
                        controls(97) = layout.BuildLabel(StringTable.GetString(661751), 0, 0, 0, 0)
                        ' scale data
                End Select

                ' Heading 92 and check 91 follow the summary block for all three ids. Check 91 is
                ' the only check box in this routine given a non-empty list string (661964).
                controls(92) = layout.BuildHeadingPanel(StringTable.GetString(661878), 0, 0, 0)
                ' add labels
                controls(91) = layout.BuildCheckBox(StringTable.GetString(661921), 0, 699, 0, StringTable.GetString(661964), 0, 0)
                ' Slots 9 and 10 keep the 220/219, 2 and 460 arguments from id 162. Their titles
                ' differ, and they share the second string 600304.
                controls(9) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(662009), StringTable.GetString(600304), 220, 2, 460, 0, 0, "", 0, 0)
                ' indicatespreadData, output to spread
                controls(10) = layout.BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, StringTable.GetString(662048), StringTable.GetString(600304), 219, 2, 460, 0, 0,
                                                          StringTable.GetString(659421), 0, 0)

                Dim columnSeparator As String = StringTable.GetString(659444)
                Dim correlationItems As String
                ' Built the same way as the id 162 string: two table entries, one separator
                ' between them, and eleven separators after.
                correlationItems = StringTable.GetString(5586) & columnSeparator & StringTable.GetString(560517) & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator & columnSeparator

                corrHeight = 168

                ' correlation output
                controls(226) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(662095), 0, 1376, 214, 250, selText, corrHeight, correlationItems, 0, 0, 0)
                'correlation input
                controls(225) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(662160), 0, 1377, 213, 160, selText, corrHeight, "", 0, 0, 0)
                ' Heading 230 follows correlation input list 225 directly. No heading 80 comes
                ' before it in this branch.
                controls(230) = layout.BuildHeadingPanel(StringTable.GetString(649771), 0, 0, 0)

                Dim controlItem As String
                Dim controlItems As String
                controlItem = StringTable.GetString(653707)
                controlItems = controlItem & controlItem & controlItem & controlItem & controlItem & StringTable.GetString(653730)

                'control
                controls(110) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(649856), 0, 1371, 203, 150, 0, 60, controlItems, 0, 0, 0)
                layout.EndScan() ' Spacer5
                ' output matrix name
                controls(128) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(649869), StringTable.GetString(20296), 1373, 1523, 50, layout.FirstColumn + 320, 220, "", 0, 0, 0)

                ' This is the same OutputStyle switch, with the same arguments, as for id 162.
                If ReportSettings.OutputStyle = 0 Then
                    ' radio buttons
                    controls(66) = layout.ActionCommand(StringTable.GetString(131239),
                                                        409, 567, 0, 60, 0, 0) 'horizontal radiobuttons
                Else
                    controls(66) = layout.ActionCommand(StringTable.GetString(28140), 409, 567, 0, 60, 0, 0) 'horizontal radiobuttons
                End If
                'radio button layout
                layout.BeginScan() ' Checkbox #1
                ' decimals to label output box (1)
                controls(148) = layout.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(649944), "", 1498, 8, 530, layout.FirstColumn, 60, "", 0, 0, 0, 1)

                ' decimals to var output box (1)
                controls(67) = layout.BuildSizedButton(_ButtonType.TextBoxScroll_33, StringTable.GetString(514687), "", 408, 8, 530, layout.FirstColumn, 60, "", 0, 0, 1, 1)

                'array output ref cell
                controls(17) = layout.BuildCheckBox(StringTable.GetString(659455), 1, 706, 0, "", 0, 0)
                layout.EndScan() ' Spacer5
                'spinner limit:

                controls(191) = layout.ActionCommand(StringTable.GetString(649999),
                                                     200, 362, 0, 0, 0, 0)
                ' BeginScan is followed directly by the three-argument Push. The decimals-input
                ' group built at this point for id 162 is absent here.
                layout.BeginScan() ' Checkbox #1


                layout.Push(140, 120, True)

                controls(232) = layout.BuildHeadingPanel(StringTable.GetString(659533), 0, 0, 0)
                'decimals input
                controls(210) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(583859), StringTable.GetString(91645), 40, 1539, 0, 0, 0, "", 0, 0, 0)

                ' Significance Level
                controls(209) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(653814), StringTable.GetString(653849), 618, 1538, 0, 0, 0, "", 0, 0, 0)
                controls(251) = layout.BuildHeadingPanel(StringTable.GetString(659568), 0, 0, 0)
                'line output location
                controls(252) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(659645), 0, 1424, 187, 80, 0, 0, StringTable.GetString(659672), 0, 0, 0)
                'line actual output
                controls(253) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(659725), StringTable.GetString(659768), 1425, 188, 400, 0, 0, "", 0, 0, 0)
                layout.Push(90, 110)
                ' check output location

                controls(130) = layout.BuildHeadingPanel(StringTable.GetString(576102), 0, 0, 0)

                ' Print scatterplot check
                controls(205) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(587516), StringTable.GetString(578556), 9, 142, 0, 0, 0, "", 0, 0, 0)
                'alerts
                controls(233) = layout.BuildHeadingPanel(StringTable.GetString(575971), 0, 0, 0)
                ' This is the same Save, Mark, Restore frame as the alerts column for id 162.
                ' Here, panelWidth 425 goes to all five sub-headings 235, 100, 237, 238 and 239.
                layout.SaveLevel()
                'one-degree polynomial
                Dim panelWidth As Integer
                panelWidth = 425
                controls(235) = layout.BuildSubHeadingPanel(StringTable.GetString(659783), panelWidth, 0,
                                                            0,
                                                            0)
                controls(196) = layout.BuildCheckBox(StringTable.GetString(634084), 1, 226, 0, "", 0, 0)

                controls(100) = layout.BuildSubHeadingPanel(StringTable.GetString(348075), panelWidth, 0,
                                                            0,
                                                            0)
                ' Only the string changes among the three arms, and each passes 1 and 226.
                Select Case procedureId
                    Case 421
                        controls(101) = layout.BuildCheckBox(StringTable.GetString(662225), 1, 226, 0, "", 0,
                                                             0)
                    Case 422
                        controls(101) = layout.BuildCheckBox(StringTable.GetString(662365), 1, 226, 0, "", 0,
                                                             0)
                    Case 423
                        controls(101) = layout.BuildCheckBox(StringTable.GetString(662497), 1, 226, 0, "", 0,
                                                             0)
                End Select

                controls(237) = layout.BuildSubHeadingPanel(StringTable.GetString(11508), panelWidth, 0, 0, 0)
                ' Slot 23 passes 0 here where id 162 passes 1. Slot 25 keeps 0 and 931.
                controls(23) = layout.BuildCheckBox(StringTable.GetString(609790), 0, 226, 0, "", 0, 0)
                controls(25) = layout.BuildCheckBox(StringTable.GetString(601885), 0, 931, 0, "", 0, 0)
                controls(24) = layout.BuildCheckBox(StringTable.GetString(662629), 0, 226, 0, "", 0, 0)

                controls(238) = layout.BuildSubHeadingPanel(StringTable.GetString(653985), panelWidth,
                                                            0,
                                                            0,
                                                            0)
                controls(197) = layout.BuildCheckBox(StringTable.GetString(654051), 1, 226, 0, "", 0, 0)
                controls(198) = layout.BuildCheckBox(StringTable.GetString(654092), 1, 226, 0, "", 0, 0)

                controls(19) = layout.BuildCheckBox(StringTable.GetString(659861), 0, 226, 0, "", 0, 0)
                ' Sub-heading 239, its five checks and list 20 come before MarkLevel here, but
                ' after the single-plot commands for id 162. The AddSequence below follows this
                ' branch's build order.
                controls(239) = layout.BuildSubHeadingPanel(StringTable.GetString(643001), panelWidth,
                                                            0,
                                                            0,
                                                            0)
                controls(26) = layout.BuildCheckBox(StringTable.GetString(13674), 0, 226, 0, "", 0, 0)
                controls(29) = layout.BuildCheckBox(StringTable.GetString(659918), 0, 226, 0, "", 0, 0)
                controls(27) = layout.BuildCheckBox(StringTable.GetString(659959), 0, 226, 0, "", 0, 0)
                controls(34) = layout.BuildCheckBox(StringTable.GetString(660000), 0, 226, 0, "", 0, 0)
                controls(28) = layout.BuildCheckBox(StringTable.GetString(654135), 0, 226, 0, "", 0, 0)
                controls(20) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(660061), 1, 636, 1537, 135, 0, 145, "", 0, 0, 0)
                layout.MarkLevel()

                layout.RestoreLevel() 'tab
                ' The offset is 470 here versus 330 for id 162, and panelWidth drops to 150 for
                ' sub-heading 70.
                layout.SetYOffset(470)

                panelWidth = 150                                        ' tab one plot
                Dim plotsWidth As Integer = 140                         ' plots width


                controls(70) = layout.BuildSubHeadingPanel(StringTable.GetString(650601),
                                                           panelWidth,
                                                           0,
                                                           0,
                                                           0)
                controls(71) = layout.ActionCommand(StringTable.GetString(650664),
                                                    204, 0, 0, plotsWidth, 0, 0)

                controls(72) = layout.ActionCommand(StringTable.GetString(650687),
                                                    205, 0, 0, plotsWidth, 0, 0)

                controls(73) = layout.ActionCommand(StringTable.GetString(650706),
                                                    206, 0, 0, plotsWidth, 0, 0)

                ' The list matches this branch's build order exactly, with 100 and 101 where id
                ' 162 has 236, 30 and 31.
                layout.AddSequence(New Integer() {235, 196, 100, 101, 237, 23, 25, 24, 238, 197, 198, 19, 239, 26, 29, 27, 34, 28, 20, 70, 71, 72, 73})
                'tab
                layout.Push(110, 110)
                controls(240) = layout.BuildHeadingPanel(StringTable.GetString(650969), 0, 0, 0)

                controls(14) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580454), 0, 5, 278, 90, 0, 0, "", 0, 0, 0)
                'var names
                controls(188) = layout.BuildButton(_ButtonType.Combo_4, StringTable.GetString(651000), StringTable.GetString(91640), 627, 413, 50, 0, 260, "", 0, 0, 0)

                controls(241) = layout.BuildHeadingPanel(StringTable.GetString(580485), 0, 0, 0)
                layout.SetState(80, 80)
                controls(15) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(577090), 0, 3, 207, 90, 0, 0, "", 0, 0, 0)
                layout.SaveLevel()
                controls(47) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(629108), 1, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(41) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(602114), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(39) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654379), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(46) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(660104), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                layout.RestoreLevel()
                layout.SetLevels(220, 124, 80)
                controls(40) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(625837), 7, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(43) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654396), 7, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(44) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(629119), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(45) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654425), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                layout.RestoreLevel()
                ' The second argument is 35 here, where id 162 passes 75.
                layout.SetLevels(450, 35, 80)
                controls(107) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(654456), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                controls(42) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(662718), 5, 132, 38, 70, 0, 0, "", 0, 0, 0)
                ' Starts with list 15, which id 162 leaves out of its listing sequence. The other
                ' ten follow in build order.
                layout.AddSequence(New Integer() {15, 47, 41, 39, 46, 40, 43, 44, 45, 107, 42})
                layout.Push(110, 110)

                Dim plotTop As Integer = 35
                ' Same rows as for id 162: 45, 235, 425 and 615.
                Dim plotRow1 As Integer = plotTop + 10
                Dim plotRow2 As Integer = plotRow1 + 190
                Dim plotRow3 As Integer = plotRow2 + 190
                Dim plotRow4 As Integer = plotRow3 + 190

                ' The plots group repeats the id 162 calls, offsets and slots step for step,
                ' including the ScatterPlotCommand companion indexes.
                controls(234) = layout.BuildHeadingPanel(StringTable.GetString(577165), 0, 0, 0)
                layout.SavePosition()
                layout.SaveLevel()
                controls(77) = layout.BuildSubHeadingPanel(StringTable.GetString(660140),
                                                           360, 0,
                                                           0,
                                                           0)
                layout.SetYOffset(plotRow3)
                layout.RestoreLevel()
                controls(74) = layout.BuildSubHeadingPanel(StringTable.GetString(650601),
                                                           160, 0,
                                                           0,
                                                           0)
                layout.SaveLevel()
                layout.SetYOffset(plotRow1)
                controls(33) = layout.BuildCheckBox(StringTable.GetString(660191), 0, 226, 0, "", 0, 0)
                controls(84) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 85, controls, 0, 0, 1, 1)
                ' bar plot
                layout.RestoreLevel()
                layout.SetYOffset(plotRow2)
                controls(35) = layout.BuildCheckBox(StringTable.GetString(660234), 0, 226, 0, "", 0, 0)

                controls(88) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 89, controls, 0, 0, 1, 1)
                'histogram
                layout.MarkLevel()

                layout.RestoreLevel()
                layout.SetYOffset(plotRow3 + 20)
                controls(75) = layout.ActionCommand(StringTable.GetString(650664), 204, 0, 0, plotsWidth, 0, 0)

                controls(76) = layout.ActionCommand(StringTable.GetString(650687), 205, 0, 0, plotsWidth, 0, 0)
                ' Returns to the MarkLevel taken after plot 88. The offset is then reset to
                ' plotRow1 (45) before sub-heading 78.
                layout.ReturnToMark()

                layout.SetYOffset(plotRow1)
                controls(78) = layout.BuildSubHeadingPanel(StringTable.GetString(660279), 0, 0, 0, 0)
                layout.SaveLevel()
                controls(37) = layout.BuildCheckBox(StringTable.GetString(660328), 0, 226, 0, "", 0, 0)
                controls(243) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 244, controls, 0, 0, 1, 1)
                'box plot
                layout.RestoreLevel()
                layout.SetYOffset(plotRow2)
                controls(48) = layout.BuildCheckBox(StringTable.GetString(660365), 0, 226, 0, "", 0, 0)

                controls(64) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 65, controls, 0, 0, 1, 1)
                'scatterplot
                layout.SetYOffset(plotRow1)

                controls(79) = layout.BuildSubHeadingPanel(StringTable.GetString(660404), 0, 0, 0, 0)
                layout.SaveLevel()
                controls(32) = layout.BuildCheckBox(StringTable.GetString(660457), 0, 226, 0, "", 0, 0)
                controls(68) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 69, controls, 0, 0, 1, 1)
                'line plot
                layout.RestoreLevel()
                layout.SetYOffset(plotRow2)
                controls(36) = layout.BuildCheckBox(StringTable.GetString(660508), 0, 226, 0, "", 0, 0)

                controls(249) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 250, controls, 0, 0, 1, 1)
                'histogram
                layout.RestoreLevel()
                layout.SetYOffset(plotRow3)
                controls(16) = layout.BuildCheckBox(StringTable.GetString(660553), 0, 226, 0, "", 0, 0)
                ' Plot 114 pairs with companion index 115 at row 425, after a second RestoreLevel
                ' to the level saved after sub-heading 79.
                controls(114) = layout.ScatterPlotCommand(_PlotSubType.ResidvsX, 115, controls, 0, 0, 1, 1)

                ' The storage group matches id 162 in slots, strings and the 1510 argument for all
                ' sixteen checks.
                layout.Push(125, 200)
                controls(21) = layout.BuildHeadingPanel(StringTable.GetString(580780), 0, 0, 0)

                Dim storageItems As String = StringTable.GetString(660600)
                controls(50) = layout.BuildNumberedButton(_ButtonType.List_1, StringTable.GetString(580860), 0, 631, 1511, 0, 0, 0, storageItems, 0, 0, 0)
                controls(51) = layout.BuildPlainControl(_ButtonType.TextBoxSingleVarOutput_49, StringTable.GetString(580891), StringTable.GetString(575152), 1509, 0, 0, 0, "", 0, 0, 0)
                controls(22) = layout.BuildSubHeadingPanel(StringTable.GetString(580932), 0, 0, 0, 0)

                layout.SaveLevel()

                controls(52) = layout.BuildCheckBox(StringTable.GetString(654762), 0, 1510, 0, "", 0, 0)

                controls(53) = layout.BuildCheckBox(StringTable.GetString(660732), 0, 1510, 0, "", 0, 0)
                controls(54) = layout.BuildCheckBox(StringTable.GetString(660737), 0, 1510, 0, "", 0, 0)
                controls(55) = layout.BuildCheckBox(StringTable.GetString(660752), 0, 1510, 0, "", 0, 0)
                controls(56) = layout.BuildCheckBox(StringTable.GetString(660777), 0, 1510, 0, "", 0, 0)
                controls(57) = layout.BuildCheckBox(StringTable.GetString(351483), 0, 1510, 0, "", 0, 0)
                controls(58) = layout.BuildCheckBox(StringTable.GetString(468125), 0, 1510, 0, "", 0, 0)
                controls(59) = layout.BuildCheckBox(StringTable.GetString(660782), 0, 1510, 0, "", 0, 0)
                layout.RestoreLevel()
                ' Same 270 offset for the second run of eight checks as for id 162.
                layout.SetYOffset(270)
                controls(171) = layout.BuildCheckBox(StringTable.GetString(660821), 0, 1510, 0, "", 0, 0)

                controls(172) = layout.BuildCheckBox(StringTable.GetString(659918), 0, 1510, 0, "", 0, 0)
                controls(173) = layout.BuildCheckBox(StringTable.GetString(660860), 0, 1510, 0, "", 0, 0)
                controls(174) = layout.BuildCheckBox(StringTable.GetString(654891), 0, 1510, 0, "", 0, 0)
                controls(175) = layout.BuildCheckBox(StringTable.GetString(659959), 0, 1510, 0, "", 0, 0)
                controls(176) = layout.BuildCheckBox(StringTable.GetString(660000), 0, 1510, 0, "", 0, 0)
                controls(177) = layout.BuildCheckBox(StringTable.GetString(660911), 0, 1510, 0, "", 0, 0)
                controls(178) = layout.BuildCheckBox(StringTable.GetString(414827), 0, 1510, 0, "", 0, 0)
                ' Same sixteen indexes in the same order as for id 162.
                layout.AddSequence(New Integer() {52, 53, 54, 55, 56, 57, 58, 59, 171, 172, 173, 174, 175, 176, 177, 178})
        End Select

    End Sub
End Module
End Namespace
