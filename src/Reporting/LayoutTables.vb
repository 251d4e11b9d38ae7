' Builds the control definitions for one of several numbered report dialogs. The integer code
' picks a branch, and each branch does three things: it sets the dialog title, resizes the string
' array to a fixed upper bound, and fills chosen slots of that array with definitions returned by
' builder methods on one shared calculator. Between builder calls, a branch adjusts the calculator
' with Push, SaveLevel/RestoreLevel, MarkLevel/ReturnToMark, SetYOffset, SetState and
' EndScan/BeginScan, so each definition depends on the calls made before it. AddSequence records
' an ordering over slot numbers that is separate from the slot numbers themselves. Code 110 is
' handed on to a second parser with the same arguments.
Namespace Reporting
''' <summary>
''' A Module, so FillLayout is shared and is called without creating an instance.
''' </summary>
Module LayoutTables
    ''' <summary>
    ''' d selects the layout and is only read. e receives the title, g receives the array's upper
    ''' bound, and i is replaced by a new array of definitions. j is only read and called, never
    ''' reassigned, so its state changes remain with the caller. There is no Case Else, so a code
    ''' outside 101 to 110 leaves e, g and i exactly as the caller passed them.
    ''' </summary>
    Public Sub FillLayout(ByRef d As Integer, ByRef e As String, ByRef g As Integer, ByRef i() As String, ByRef j As ButtonMetrics.ButtonWidthCalculator)
' Each Case below is its own block scope in Visual Basic, which is why the local s can be declared
' with Dim in more than one branch.
Select Case d
Case 101
e=StringTable.GetString(574462)
' g is an upper bound, not a count: ReDim i(191) yields 192 elements numbered 0 to 191. Slot 191
' is the highest one assigned in this branch, for the subheading, so any lower bound would throw
' IndexOutOfRangeException there.
g=191
' ReDim without Preserve throws away whatever array the caller passed. Because i is ByRef, the
' caller's variable now refers to the new array. Slots this branch never assigns, such as 0, 3 and
' 6, stay Nothing.
Redim i(g)
' In this branch every Push is followed straight away by a BuildHeadingPanel, so each group opens
' with its heading. Headings take slots 151 to 161 and 191, while controls use low slots up to 79,
' so the two ranges never collide.
j.Push(215,200)
i(151)=j.BuildHeadingPanel(StringTable.GetString(626458),0,0,0)
i(1)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(626485),StringTable.GetString(574821),1265,0,0,0,"",0,0,0)
' BuildSizedButton takes the same leading arguments as BuildButton plus one extra trailing
' integer. Here the 110 sits in the same position as the width-like 110 given to the Combo_4
' buttons below.
i(2)=j.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBox_3,StringTable.GetString(626514),StringTable.GetString(601598),361,0,110,0,0,"",0,0,0,0)
i(153)=j.BuildHeadingPanel(StringTable.GetString(578256),0,0,0)
i(5)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(578309),StringTable.GetString(575152),1266,0,0,0,"",0,0,0)
i(152)=j.BuildHeadingPanel(StringTable.GetString(608988),0,0,0)
i(4)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(620967),StringTable.GetString(575152),1267,0,0,0,"",0,0,0)
i(154)=j.BuildHeadingPanel(StringTable.GetString(46966),0,0,0)
' The same list definition, with 249, 915 and 220, appears again in branch 102 under slot 69. That
' call adds 315 in a later argument position.
i(69)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(626668),0,249,915,220,0,0,"",0,0,0)
i(7)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627363),StringTable.GetString(5586),250,925,110,0,0,"",0,0,0)
i(9)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627390),StringTable.GetString(28070),250,926,110,0,0,"",0,0,0)
i(155)=j.BuildSubHeadingPanel(StringTable.GetString(347279),0,0,0,0)
i(12)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(583859),StringTable.GetString(5768),69,1268,110,0,0,"",0,0,0)
i(13)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(626851),StringTable.GetString(604188),14,360,110,0,0,"",0,0,0)
' This starts a new group of six check boxes that differ only in their text. They all pass 1 and
' 226 in the same positions.
j.Push(110,110)
i(156)=j.BuildHeadingPanel(StringTable.GetString(575971),0,0,0)
i(66)=j.BuildCheckBox(StringTable.GetString(626900),1,226,0,"",0,0)
i(59)=j.BuildCheckBox(StringTable.GetString(626939),1,226,0,"",0,0)
i(68)=j.BuildCheckBox(StringTable.GetString(626972),1,226,0,"",0,0)
i(60)=j.BuildCheckBox(StringTable.GetString(627009),1,226,0,"",0,0)
i(62)=j.BuildCheckBox(StringTable.GetString(611977),1,226,0,"",0,0)
i(61)=j.BuildCheckBox(StringTable.GetString(627048),1,226,0,"",0,0)
i(191)=j.BuildSubHeadingPanel(StringTable.GetString(576102),0,0,0,0)
i(8)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(587516),StringTable.GetString(578556),9,142,0,0,0,"",0,0,0)
i(158)=j.BuildHeadingPanel(StringTable.GetString(577061),0,0,0)
i(19)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577090),0,3,207,0,0,0,"",0,0,0)
i(16)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(580454),0,5,278,0,0,0,"",0,0,0)
i(20)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577138),0,4,285,0,0,0,"",0,0,0)
i(160)=j.BuildSubHeadingPanel(StringTable.GetString(627085),0,0,0,0)
i(10)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(118605),StringTable.GetString(627170),247,913,240,0,0,"",0,0,0)
i(11)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627185),StringTable.GetString(627198),248,914,240,0,0,"",0,0,0)
i(161)=j.BuildSubHeadingPanel(StringTable.GetString(580485),0,0,0,0)
i(18)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627207),StringTable.GetString(28070),72,364,0,0,0,"",0,0,0)
j.Push(110,110)
i(157)=j.BuildHeadingPanel(StringTable.GetString(577165),0,0,0)
' The calls form two runs from one saved state. The first runs from SaveLevel to RestoreLevel:
' check box 63, line plot 24, spacer 50 and combo 17, then check box 64 and line plot 74. The
' second follows SetYOffset(328). Moving a builder call across RestoreLevel moves it from the
' first run into the second.
j.SaveLevel()
i(63)=j.BuildCheckBox(StringTable.GetString(627236),1,226,0,"",0,0)
' LinePlotCommand receives the whole array i plus the index 25, one above the slot 24 that takes
' its result. Every plot command in this module follows the same rule: the companion index is the
' target slot plus one (74 with 75, 28 with 29, 78 with 79).
i(24)=j.LinePlotCommand(PlotWriter.ChartState.Reliability,25,i,0)
i(64)=j.BuildCheckBox(StringTable.GetString(627417),1,226,0,"",0,0)
i(74)=j.LinePlotCommand(PlotWriter.ChartState.Survival,75,i,0)
' A spacer of -10 comes before the combo and, in other branches, a spacer of 15 comes after one.
' The spacers have slots of their own (here 50), so they sit in the array beside the controls.
i(50)=j.BuildSpacer(-10)
i(17)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(11362),StringTable.GetString(5819),66,918,0,0,0,"",0,0,0)
j.RestoreLevel()
j.SetYOffset(328)
i(65)=j.BuildCheckBox(StringTable.GetString(627322),1,226,0,"",0,0)
i(28)=j.LinePlotCommand(PlotWriter.ChartState.Hazard,29,i,0)
i(70)=j.BuildCheckBox(StringTable.GetString(366437),1,226,0,"",0,0)
' The scatter plot command takes three trailing integers (0, 1, 1) beyond the array and its
' companion index 79.
i(78)=j.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsTrendLine,79,i,0,0,1,1)
Case 102
e=StringTable.GetString(586765)
' 308 is the highest slot this branch uses, for the subheading in slot 308. Slot numbers mean
' different things in each branch: slot 191 is an output box here but a subheading in branch 101.
g=308
Redim i(g)
' This Push takes four arguments (200, 200, -3, True), where the other branches pass two or three.
j.Push(200,200,-3,True)
i(242)=j.BuildHeadingPanel(StringTable.GetString(627466),0,0,0)
i(1)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(626485),StringTable.GetString(574821),937,0,0,0,"",0,0,0)
i(155)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(627495),StringTable.GetString(575152),938,0,0,0,"",0,0,0)
i(2)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(626514),StringTable.GetString(118566),257,361,120,0,0,"",0,0,0)
i(245)=j.BuildHeadingPanel(StringTable.GetString(578256),0,0,0)
i(5)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(578309),StringTable.GetString(575152),1270,0,0,0,"",0,0,0)
i(243)=j.BuildHeadingPanel(StringTable.GetString(626571),0,0,0)
i(3)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(626602),StringTable.GetString(575152),940,0,0,0,"",0,0,0)
' j.FirstColumn and j.Padding are read at the moment each call is made, so these four combos
' depend on the calculator's state after the Push and builder calls above them. Each of the four
' adds 10 to one and subtracts 10 from the other.
i(156)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627536),StringTable.GetString(28070),264,939,120,j.FirstColumn+10,j.Padding-10,"",0,0,0)
i(157)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627565),StringTable.GetString(5586),264,941,120,j.FirstColumn+10,j.Padding-10,"",0,0,0)
i(158)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627592),StringTable.GetString(20296),264,942,120,j.FirstColumn+10,j.Padding-10,"",0,0,0)
i(159)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627617),StringTable.GetString(20302),264,943,120,j.FirstColumn+10,j.Padding-10,"",0,0,0)
i(244)=j.BuildHeadingPanel(StringTable.GetString(608988),0,0,0)
i(4)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(620967),StringTable.GetString(575152),1267,0,0,0,"",0,0,0)
i(246)=j.BuildHeadingPanel(StringTable.GetString(627650),0,0,0)
' The loop builds a token string. It starts from one fixed piece, then adds a separator eight
' times, each followed by a prefix and a number for K = 174 to 181. The & operator turns K into
' its decimal text, so s ends up holding 64 numbered tokens: 174 through 181, eight times over.
' These are the same slot numbers as the eight check boxes built below.
Dim s = StringTable.GetString(5586)
For L = 1 To 8
s &= StringTable.GetString(627689)
For K = 174 To 181
s &= StringTable.GetString(50054) & K
Next K
Next L
' FormatNumberList is called with an empty second argument, and its result replaces s. The list in
' slot 160 then receives it together with the count 8.
s = j.FormatNumberList(s,"")
i(160)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(364574),8,265,1269,120,0,0,s,0,0,0)
i(247)=j.BuildSubHeadingPanel(StringTable.GetString(627700),0,0,0,0)
' SaveLevel opens a two-column block. MarkLevel is called after the first four check boxes and
' before RestoreLevel, so the mark is taken at the end of the left run. SetYOffset(233) then
' starts the right run, and ReturnToMark resumes from the recorded mark once that run is finished.
j.SaveLevel()
i(174)=j.BuildCheckBox(StringTable.GetString(570712),1,1271,0,"",0,0)
i(175)=j.BuildCheckBox(StringTable.GetString(627745),1,1271,0,"",0,0)
i(176)=j.BuildCheckBox(StringTable.GetString(627772),1,1271,0,"",0,0)
i(177)=j.BuildCheckBox(StringTable.GetString(627789),1,1271,0,"",0,0)
j.MarkLevel()
j.RestoreLevel()
j.SetYOffset(233)
i(178)=j.BuildCheckBox(StringTable.GetString(627812),1,1271,0,"",0,0)
i(179)=j.BuildCheckBox(StringTable.GetString(627835),1,1271,0,"",0,0)
i(180)=j.BuildCheckBox(StringTable.GetString(202358),1,1271,0,"",0,0)
i(181)=j.BuildCheckBox(StringTable.GetString(363273),1,1271,0,"",0,0)
j.ReturnToMark()
' The sequence lists the eight check boxes in creation order, which here is also numeric order.
j.AddSequence(New Integer(){174,175,176,177,178,179,180,181})
i(250)=j.BuildHeadingPanel(StringTable.GetString(46966),0,0,0)
i(7)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627854),StringTable.GetString(5586),246,911,120,0,0,"",0,0,0)
j.Push(155,120)
i(251)=j.BuildHeadingPanel(StringTable.GetString(604126),0,0,0)
j.SaveLevel()
' Both column subheadings in this block pass 280 as their second argument, where the other
' subheadings pass 0.
i(252)=j.BuildSubHeadingPanel(StringTable.GetString(627911),280,0,0,0)
i(166)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627956),StringTable.GetString(5768),69,950,0,0,0,"",0,0,0)
i(167)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627997),StringTable.GetString(91645),69,949,0,0,0,"",0,0,0)
i(168)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(628022),StringTable.GetString(628047),266,946,0,0,0,"",0,0,0)
i(169)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(628056),StringTable.GetString(606513),267,947,0,0,0,"",0,0,0)
i(170)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(628085),StringTable.GetString(28073),268,948,0,0,0,"",0,0,0)
j.MarkLevel()
j.RestoreLevel()
j.SetYOffset(332)
i(253)=j.BuildSubHeadingPanel(StringTable.GetString(628108),280,0,0,0)
' SetState(145,120) comes right after the right-hand subheading, so only the five combos that
' follow are built after it.
j.SetState(145,120)
i(12)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(583859),StringTable.GetString(5768),69,1272,0,0,0,"",0,0,0)
i(161)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(628139),StringTable.GetString(5602),69,944,0,0,0,"",0,0,0)
i(13)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(582199),StringTable.GetString(628174),14,360,0,0,0,"",0,0,0)
i(152)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(628197),StringTable.GetString(101048),261,934,0,0,0,"",0,0,0)
i(162)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(628230),StringTable.GetString(101055),261,945,0,0,0,"",0,0,0)
j.ReturnToMark()
' The sequence follows creation order, not slot order. It lists the left subheading 252 and its
' combos 166 to 170, then the right subheading 253 and its combos 12, 161, 13, 152 and 162.
' Headings are included alongside controls.
j.AddSequence(New Integer(){252,166,167,168,169,170,253,12,161,13,152,162})
i(254)=j.BuildSubHeadingPanel(StringTable.GetString(628261),0,0,0,0)
i(154)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(10202),StringTable.GetString(628288),263,936,0,0,0,"",0,0,0)
i(171)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(628305),StringTable.GetString(199037),278,951,0,0,0,"",0,0,0)
i(153)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(628346),StringTable.GetString(199037),278,935,0,0,0,"",0,0,0)
i(15)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(628387),0,252,922,0,0,0,"",0,0,0)
i(255)=j.BuildHeadingPanel(StringTable.GetString(628420),0,0,0)
i(36)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(628449),1,276,962,180,0,0,"",0,0,0)
i(37)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(628484),StringTable.GetString(91645),277,963,0,0,0,"",0,0,0)
i(40)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(628519),1,275,961,0,0,0,"",0,0,0)
i(69)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(628554),0,249,915,220,0,315,"",0,0,0)
' Push(166,110) opens the options group. That group uses the same Save, Mark, Restore, offset and
' ReturnToMark sequence as above, this time with an offset of 260.
j.Push(166,110)
i(256)=j.BuildHeadingPanel(StringTable.GetString(575971),0,0,0)
j.SaveLevel()
i(66)=j.BuildCheckBox(StringTable.GetString(626900),1,226,0,"",0,0)
i(59)=j.BuildCheckBox(StringTable.GetString(626939),1,226,0,"",0,0)
i(68)=j.BuildCheckBox(StringTable.GetString(626972),1,226,0,"",0,0)
i(60)=j.BuildCheckBox(StringTable.GetString(628655),1,226,0,"",0,0)
i(33)=j.BuildCheckBox(StringTable.GetString(628696),1,226,0,"",0,0)
j.MarkLevel()
j.RestoreLevel()
j.SetYOffset(260)
i(62)=j.BuildCheckBox(StringTable.GetString(611977),1,226,0,"",0,0)
i(61)=j.BuildCheckBox(StringTable.GetString(627048),1,226,0,"",0,0)
i(34)=j.BuildCheckBox(StringTable.GetString(628725),1,226,0,"",0,0)
i(9)=j.BuildCheckBox(StringTable.GetString(628766),1,226,0,"",0,0)
i(225)=j.BuildCheckBox(StringTable.GetString(628831),1,226,0,"",0,0)
j.ReturnToMark()
' Ten check boxes are listed: the left column 66, 59, 68, 60 and 33, then the right column 62, 61,
' 34, 9 and 225. That is creation order. Sorting these numbers would put 9 first and break the
' order.
j.AddSequence(New Integer(){66,59,68,60,33,62,61,34,9,225})
i(308)=j.BuildSubHeadingPanel(StringTable.GetString(576102),0,0,0,0)
i(8)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(587516),StringTable.GetString(578556),9,142,0,0,0,"",0,0,0)
i(257)=j.BuildHeadingPanel(StringTable.GetString(577061),0,0,0)
i(19)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577090),0,3,207,0,0,0,"",0,0,0)
i(16)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(580454),0,5,278,0,0,0,"",0,0,0)
i(20)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577138),0,4,285,0,0,0,"",0,0,0)
i(258)=j.BuildSubHeadingPanel(StringTable.GetString(628890),0,0,0,0)
i(10)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(118605),StringTable.GetString(627170),247,913,220,0,0,"",0,0,0)
i(11)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627185),StringTable.GetString(627198),248,914,220,0,0,"",0,0,0)
i(259)=j.BuildSubHeadingPanel(StringTable.GetString(628967),0,0,0,0)
i(35)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(629032),StringTable.GetString(629085),247,960,220,0,0,"",0,0,0)
i(260)=j.BuildSubHeadingPanel(StringTable.GetString(580485),0,0,0,0)
i(18)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(629108),StringTable.GetString(28070),72,953,0,0,0,"",0,0,0)
i(173)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(629119),StringTable.GetString(28073),72,954,0,0,0,"",0,0,0)
j.Push(110,110)
i(261)=j.BuildHeadingPanel(StringTable.GetString(629144),0,0,0)
' A single SaveLevel serves three runs here. RestoreLevel is called twice, with SetYOffset(238)
' and then SetYOffset(438). MarkLevel is taken after the first run, so ReturnToMark goes back past
' the second and third runs to the point after check box 64 and plot 134.
j.SaveLevel()
i(64)=j.BuildCheckBox(StringTable.GetString(629187),1,226,0,"",0,0)
i(134)=j.LinePlotCommand(PlotWriter.ChartState.CumulativeIncidence,135,i,0)
j.MarkLevel()
j.RestoreLevel()
j.SetYOffset(238)
' These two check boxes pass 0 in the second argument, where most check boxes pass 1.
i(65)=j.BuildCheckBox(StringTable.GetString(627322),0,226,0,"",0,0)
i(138)=j.LinePlotCommand(PlotWriter.ChartState.CumulativeHazard,139,i,0)
j.RestoreLevel()
j.SetYOffset(438)
i(172)=j.BuildCheckBox(StringTable.GetString(629238),0,226,0,"",0,0)
i(74)=j.LinePlotCommand(PlotWriter.ChartState.HazardRatio,75,i,0)
j.ReturnToMark()
i(264)=j.BuildSubHeadingPanel(StringTable.GetString(629271),0,0,0,0)
' These check boxes pass 956 and 957 in the third argument instead of the 226 used by most check
' boxes.
i(24)=j.BuildCheckBox(StringTable.GetString(629302),1,956,0,"",0,0)
i(25)=j.BuildCheckBox(StringTable.GetString(629347),1,957,0,"",0,0)
' Slot 42 takes a heading even though the other headings in this branch use slots 242 to 308. Slot
' numbers are not grouped by kind here.
i(42)=j.BuildHeadingPanel(StringTable.GetString(629376),0,0,0)
i(70)=j.BuildCheckBox(StringTable.GetString(629302),1,226,0,"",0,0)
i(21)=j.BuildCheckBox(StringTable.GetString(629425),1,226,0,"",0,0)
i(78)=j.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsTrendLine,79,i,0,0,1,1)
i(262)=j.BuildHeadingPanel(StringTable.GetString(595343),0,0,0)
i(17)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(11362),StringTable.GetString(5602),81,918,0,0,0,"",0,0,0)
i(263)=j.BuildSubHeadingPanel(StringTable.GetString(629452),0,0,0,0)
i(26)=j.BuildCheckBox(StringTable.GetString(629485),0,958,0,"",0,0)
' Push(140,125) opens the final group of read-only output boxes. Every one of them passes 227 and
' the same second string, and they differ only in their first string.
j.Push(140,125)
i(303)=j.BuildHeadingPanel(StringTable.GetString(599292),0,0,0)
j.SaveLevel()
' The left subheadings pass 295 and the right ones pass 285. A first-string text is reused across
' subgroups: the strings for slots 182 and 187 are repeated in slots 232 and 233, and 187's string
' appears once more in slot 193.
i(304)=j.BuildSubHeadingPanel(StringTable.GetString(629522),295,0,0,0)
i(182)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629559),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(187)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629631),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(183)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629644),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(184)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629679),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(185)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629714),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(186)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629747),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(306)=j.BuildSubHeadingPanel(StringTable.GetString(629780),295,0,0,0)
i(232)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629559),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(233)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629631),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(226)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629821),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(229)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629858),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(227)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629889),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(230)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629922),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(228)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629949),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(231)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629982),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
' RestoreLevel and SetYOffset(340) start the right column. Unlike the earlier blocks there is no
' MarkLevel or ReturnToMark, and the branch ends after the right column.
j.RestoreLevel()
j.SetYOffset(340)
i(305)=j.BuildSubHeadingPanel(StringTable.GetString(630009),285,0,0,0)
' SetState(130,125) is issued after each right-hand subheading, both here and under slot 307.
j.SetState(130,125)
i(188)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(630044),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(193)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(629631),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(189)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(630067),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(190)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(630104),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(191)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(630141),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(192)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(630176),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(307)=j.BuildSubHeadingPanel(StringTable.GetString(630211),285,0,0,0)
j.SetState(130,125)
i(234)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(630248),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(237)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(630279),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(235)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(630314),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(238)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(630341),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(236)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(630372),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
i(239)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(630399),StringTable.GetString(629586),227,0,0,0,"",0,0,0)
' The sequence has 30 entries: four subheadings, each followed by its output boxes (6, 6, 8 and 6
' of them). The order is creation order, so the left column's two groups come before the right
' column's two.
j.AddSequence(New Integer(){304,182,187,183,184,185,186,305,188,193,189,190,191,192,306,232,233,226,229,227,230,228,231,307,234,237,235,238,236,239})
Case 103
e=StringTable.GetString(630430)
' The highest slot this branch assigns directly is 188, and 189 is passed as a plot companion
' index. The bound of 212 therefore leaves slots above 188 that no line here fills.
g=212
Redim i(g)
' Push(190,110,-4) takes three integer arguments.
j.Push(190,110,-4)
i(174)=j.BuildHeadingPanel(StringTable.GetString(627466),0,0,0)
' In this branch the single-variable text boxes pass 240 in the fifth argument, where branches 101
' and 102 pass 0.
i(1)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(630499),StringTable.GetString(574821),937,240,0,0,"",0,0,0)
i(155)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(627495),StringTable.GetString(575152),938,240,0,0,"",0,0,0)
i(2)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(626514),StringTable.GetString(118566),257,361,0,0,0,"",0,0,0)
i(175)=j.BuildHeadingPanel(StringTable.GetString(626571),0,0,0)
i(3)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(626602),StringTable.GetString(575152),940,240,0,0,"",0,0,0)
i(156)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627536),StringTable.GetString(28070),264,939,0,0,0,"",0,0,0)
i(157)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627565),StringTable.GetString(5586),264,941,0,0,0,"",0,0,0)
i(158)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627592),StringTable.GetString(20296),264,942,0,0,0,"",0,0,0)
i(159)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(627617),StringTable.GetString(20302),264,943,0,0,0,"",0,0,0)
i(176)=j.BuildHeadingPanel(StringTable.GetString(583677),0,0,0)
' BuildVariableTextBox takes one argument fewer than BuildPlainControl. Here it receives 2 and 385
' after its identifier.
i(4)=j.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0,StringTable.GetString(583720),StringTable.GetString(630534),1273,2,385,0,0,"",0,0)
i(178)=j.BuildHeadingPanel(StringTable.GetString(630653),0,0,0)
i(15)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(630684),StringTable.GetString(630717),933,240,0,0,"",0,0,0)
i(9)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(630794),StringTable.GetString(5979),258,929,0,0,0,"",0,0,0)
i(41)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(630813),StringTable.GetString(630832),259,930,0,0,0,"",0,0,0)
i(177)=j.BuildHeadingPanel(StringTable.GetString(578256),0,0,0)
i(5)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(578309),StringTable.GetString(575152),1270,240,0,0,"",0,0,0)
i(179)=j.BuildHeadingPanel(StringTable.GetString(630845),0,0,0)
i(160)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(364574),7,279,921,130,0,0,"",0,0,0)
i(180)=j.BuildHeadingPanel(StringTable.GetString(630894),0,0,0)
i(8)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(587516),StringTable.GetString(578556),9,142,0,0,0,"",0,0,0)
j.Push(172,110)
i(181)=j.BuildHeadingPanel(StringTable.GetString(604126),0,0,0)
i(12)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(583859),StringTable.GetString(5819),69,16,0,0,0,"",0,0,0)
i(13)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(626851),StringTable.GetString(604188),14,360,0,0,0,"",0,0,0)
i(152)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(630917),StringTable.GetString(101048),261,934,0,0,0,"",0,0,0)
i(153)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(630960),StringTable.GetString(199037),262,1274,0,0,0,"",0,0,0)
i(154)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(10202),StringTable.GetString(630991),263,936,0,0,0,"",0,0,0)
j.Push(110,110)
i(182)=j.BuildHeadingPanel(StringTable.GetString(575971),0,0,0)
i(66)=j.BuildCheckBox(StringTable.GetString(626900),1,226,0,"",0,0)
i(59)=j.BuildCheckBox(StringTable.GetString(626939),1,226,0,"",0,0)
i(68)=j.BuildCheckBox(StringTable.GetString(626972),1,226,0,"",0,0)
i(60)=j.BuildCheckBox(StringTable.GetString(587485),1,226,0,"",0,0)
' The two lists that follow are built after SetPosition(198). SetPosition(110) afterwards goes
' back to the 110 that Push(110,110) passed for this panel, before lists 19 and 16 are built.
j.SetPosition(198)
i(62)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(631008),1,256,928,0,0,0,"",0,0,0)
i(61)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(631055),1,256,928,0,0,0,"",0,0,0)
i(184)=j.BuildHeadingPanel(StringTable.GetString(577061),0,0,0)
j.SetPosition(110)
i(19)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577090),0,3,207,0,0,0,"",0,0,0)
i(16)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(580454),0,5,278,0,0,0,"",0,0,0)
' SetState(330,260) comes before the two combos in slots 11 and 10. Those combos are built in the
' order 11, then 10. SetState(110,110) after the subheading returns to the Push values.
j.SetState(330,260)
i(11)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631118),StringTable.GetString(631201),248,914,0,0,0,"",0,0,0)
i(10)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631208),StringTable.GetString(540729),247,913,0,0,0,"",0,0,0)
i(186)=j.BuildSubHeadingPanel(StringTable.GetString(580485),0,0,0,0)
j.SetState(110,110)
i(18)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(629108),StringTable.GetString(28070),72,953,0,0,0,"",0,0,0)
i(173)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(629119),StringTable.GetString(28073),72,954,0,0,0,"",0,0,0)
i(128)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631315),StringTable.GetString(28070),72,955,0,0,0,"",0,0,0)
j.Push(125,90)
i(183)=j.BuildHeadingPanel(StringTable.GetString(577165),0,0,0)
' Each column repeats the pattern: check box, scatter plot, spacer -10, combo, spacer 15. The
' right column starts from the saved state with the same offset of 328 that branch 101 uses.
j.SaveLevel()
i(64)=j.BuildCheckBox(StringTable.GetString(631330),1,226,0,"",0,0)
i(134)=j.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroups,135,i,0,0,1,1)
i(30)=j.BuildSpacer(-10)
' These combos pass 2556 and 2557 in the fifth argument, while the matching combo in the right
' column passes 918.
i(17)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631367),StringTable.GetString(5602),81,2556,0,0,0,"",0,0,0)
i(31)=j.BuildSpacer(15)
i(70)=j.BuildCheckBox(StringTable.GetString(631414),1,226,0,"",0,0)
i(138)=j.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroups,139,i,0,0,1,1)
i(32)=j.BuildSpacer(-10)
i(108)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631437),StringTable.GetString(5602),81,2557,0,0,0,"",0,0,0)
j.RestoreLevel()
j.SetYOffset(328)
i(65)=j.BuildCheckBox(StringTable.GetString(631486),1,226,0,"",0,0)
i(188)=j.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroups,189,i,0,0,1,1)
i(33)=j.BuildSpacer(-10)
i(38)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631437),StringTable.GetString(5602),81,918,0,0,0,"",0,0,0)
i(34)=j.BuildSpacer(15)
i(63)=j.BuildCheckBox(StringTable.GetString(631535),1,226,0,"",0,0)
i(94)=j.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroups,95,i,0,0,1,1)
' The sequence alternates by row across the two columns. It takes the left block 64, 134, 135 and
' 17, then the right block 65, 188, 189 and 38, then 70, 138, 139 and 108 on the left, then 63, 94
' and 95 on the right. Spacer slots 30 to 34 are left out, and each plot's companion index follows
' its slot directly.
j.AddSequence(New Integer(){64,134,135,17,65,188,189,38,70,138,139,108,63,94,95})
Case 104
e=StringTable.GetString(602893)
' With g = 7 the array holds slots 0 to 7. This branch assigns 1 and 3 to 7, so slots 0 and 2 stay
' Nothing.
g=7
Redim i(g)
j.Push(137,110)
i(5)=j.BuildHeadingPanel(StringTable.GetString(602199),0,0,0)
i(3)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(602247),1,286,976,0,0,0,"",0,0,0)
i(4)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631572),StringTable.GetString(622646),287,977,420,0,0,"",0,0,0)
i(6)=j.BuildHeadingPanel(StringTable.GetString(602647),0,0,0)
' This check box is the only kind here that passes a non-empty fifth argument. Branch 105 passes a
' different string in the same position.
i(7)=j.BuildCheckBox(StringTable.GetString(602672),0,1,0,StringTable.GetString(623036),0,0)
i(1)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(623045),StringTable.GetString(574821),783,0,0,0,"",0,0,0)
Case 105
e=StringTable.GetString(602170)
g=44
Redim i(g)
' Push(245,130,True) takes a Boolean as its third argument instead of the integer used in branch
' 103.
j.Push(245,130,True)
i(43)=j.BuildHeadingPanel(StringTable.GetString(602199),0,0,0)
i(1)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631607),StringTable.GetString(20311),293,982,0,0,0,"",0,0,0)
i(2)=j.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0,StringTable.GetString(631632),StringTable.GetString(600304),983,3,327,0,0,"",0,0)
i(25)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631707),StringTable.GetString(5586),296,993,0,0,0,"",0,0,0)
i(4)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(613013),0,292,984,0,0,0,"",0,0,0)
i(5)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631744),StringTable.GetString(165885),291,985,0,0,0,"",0,0,0)
i(6)=j.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBoxScroll_33,StringTable.GetString(631773),StringTable.GetString(631844),979,5,327,0,0,"",0,0,0,0)
i(8)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631879),StringTable.GetString(20296),290,981,0,0,0,"",0,0,0)
' This combo passes an empty string where the other combos pass a looked-up second string. Branch
' 108's secondary combos do the same.
i(11)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631910),"",289,980,327,0,0,"",0,0,0)
i(3)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(578620),StringTable.GetString(91125),40,995,0,0,0,"",0,0,0)
i(14)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(631973),StringTable.GetString(20305),294,989,0,0,0,"",0,0,0)
i(13)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(632008),StringTable.GetString(20305),294,988,0,0,0,"",0,0,0)
i(10)=j.BuildCheckBox(StringTable.GetString(583775),1,987,0,"",0,0)
i(31)=j.BuildHeadingPanel(StringTable.GetString(602647),0,0,0)
' SetState(155,200) comes right after the heading, so only the output section that follows is
' built after it.
j.SetState(155,200)
i(41)=j.BuildCheckBox(StringTable.GetString(602672),0,1,0,StringTable.GetString(632039),0,0)
i(7)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(602742),StringTable.GetString(574821),986,0,0,0,"",0,0,0)
i(27)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVarOutput_49,StringTable.GetString(632080),StringTable.GetString(575152),994,0,0,0,"",0,0,0)
i(32)=j.BuildSubHeadingPanel(StringTable.GetString(632125),0,0,0,0)
i(23)=j.BuildCheckBox(StringTable.GetString(632156),0,992,0,"",0,0)
i(24)=j.BuildCheckBox(StringTable.GetString(632237),0,991,0,"",0,0)
j.Push(110,120)
i(34)=j.BuildHeadingPanel(StringTable.GetString(575971),0,0,0)
i(16)=j.BuildCheckBox(StringTable.GetString(632276),1,226,0,"",0,0)
i(17)=j.BuildCheckBox(StringTable.GetString(632303),1,226,0,"",0,0)
i(18)=j.BuildCheckBox(StringTable.GetString(632344),1,226,0,"",0,0)
i(22)=j.BuildCheckBox(StringTable.GetString(632391),1,226,0,"",0,0)
i(26)=j.BuildCheckBox(StringTable.GetString(632446),1,226,0,"",0,0)
' The last two check boxes in this group pass 0 in the second argument, where the five before them
' pass 1.
i(19)=j.BuildCheckBox(StringTable.GetString(632467),0,226,0,"",0,0)
i(20)=j.BuildCheckBox(StringTable.GetString(632514),0,226,0,"",0,0)
i(35)=j.BuildHeadingPanel(StringTable.GetString(577061),0,0,0)
i(21)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577090),0,3,207,0,0,0,"",0,0,0)
i(15)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(421850),StringTable.GetString(5586),295,990,0,0,0,"",0,0,0)
Case 106
e=StringTable.GetString(574462)
g=20
Redim i(g)
' Push(105,200) opens the first group. Two later Push(110,110) calls each open a group headed
' straight away, the second of which ends with a connected scatter plot whose companion index is
' 19.
j.Push(105,200)
i(12)=j.BuildHeadingPanel(StringTable.GetString(143841),0,0,0)
i(1)=j.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0,StringTable.GetString(632573),StringTable.GetString(574589),1003,3,420,0,0,"",0,0)
i(2)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(605463),StringTable.GetString(574821),1004,0,0,0,"",0,0,0)
i(3)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(623581),StringTable.GetString(575152),1005,0,0,0,"",0,0,0)
i(13)=j.BuildHeadingPanel(StringTable.GetString(632602),0,0,0)
i(4)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(632619),StringTable.GetString(5586),299,1002,110,0,0,"",0,0,0)
j.Push(110,110)
i(14)=j.BuildHeadingPanel(StringTable.GetString(575971),0,0,0)
i(9)=j.BuildCheckBox(StringTable.GetString(632638),1,226,0,"",0,0)
i(10)=j.BuildCheckBox(StringTable.GetString(617009),0,226,0,"",0,0)
i(16)=j.BuildHeadingPanel(StringTable.GetString(577061),0,0,0)
i(8)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577090),0,3,207,0,0,0,"",0,0,0)
i(6)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(580454),0,5,278,0,0,0,"",0,0,0)
i(7)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577138),0,4,285,0,0,0,"",0,0,0)
j.Push(110,110)
i(20)=j.BuildHeadingPanel(StringTable.GetString(577165),0,0,0)
i(11)=j.BuildCheckBox(StringTable.GetString(605011),1,226,0,"",0,0)
i(18)=j.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.ManyGroupsConnected,19,i,0,0,1,1)
Case 107
e=StringTable.GetString(143841)
g=22
Redim i(g)
j.Push(180,200)
i(10)=j.BuildHeadingPanel(StringTable.GetString(143841),0,0,0)
i(2)=j.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0,StringTable.GetString(632659),StringTable.GetString(574589),2748,3,400,0,0,"",0,0)
i(1)=j.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0,StringTable.GetString(632702),StringTable.GetString(574589),2749,3,400,0,0,"",0,0)
i(3)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(595149),StringTable.GetString(575152),167,0,0,0,"",0,0,0)
' This is the only control in this branch built with TextBoxSingleVar_13 rather than
' TextBoxSingleVar_5.
i(8)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_13,StringTable.GetString(595204),StringTable.GetString(575152),1154,0,0,0,"",0,0,0)
i(6)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(595245),StringTable.GetString(575152),140,0,0,0,"",0,0,0)
i(7)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(614179),StringTable.GetString(575152),224,0,0,0,"",0,0,0)
i(18)=j.BuildHeadingPanel(StringTable.GetString(581802),0,0,0)
' SetXOffset(110) is set before the three lists. SetXOffset(200) below, before slot 5, matches the
' second value given to Push(180,200).
j.SetXOffset(110)
i(22)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(595368),6,301,562,0,0,0,"",0,0,0)
i(12)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(580454),0,5,278,0,0,0,"",0,0,0)
i(13)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577138),0,4,285,0,0,0,"",0,0,0)
i(19)=j.BuildHeadingPanel(StringTable.GetString(402535),0,0,0)
' Unlike every other plot command here, this one passes 0 as its companion index, along with the
' trailing values 0, 1, 1 and 1.
i(9)=j.ScatterPlotCommand(FENBEFEN.Enums._PlotSubType.OneGroup,0,i,0,1,1,1)
i(11)=j.BuildHeadingPanel(StringTable.GetString(619741),0,0,0)
j.SetXOffset(200)
i(5)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(595300),StringTable.GetString(575152),472,0,0,0,"",0,0,0)
Case 108
e=StringTable.GetString(574462)
g=178
Redim i(g)
' Worked values: wid = 100, hig = 217, high = 217 - 17 = 200, raw = 60, wod = 60 + 100 + 140 =
' 300, haw = 410, low = 300 - 2 = 298, hew = 410 - 2 = 408. Push then receives 60 - 32 = 28.
Dim wid=100
Dim hig=217
Dim high=hig-17
Dim raw=60
Dim wod=raw+wid+140
Dim haw=410
Dim low=wod-2
Dim hew=haw-2
j.Push(raw-32,200,True)
i(142)=j.BuildHeadingPanel(StringTable.GetString(574509),0,0,0)
i(1)=j.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0,StringTable.GetString(574546),StringTable.GetString(574589),1012,0,420,0,145,"",0,0)
i(143)=j.BuildHeadingPanel(StringTable.GetString(632749),0,0,0)
i(11)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(632782),StringTable.GetString(574821),1013,0,0,145,"",0,0,0)
i(144)=j.BuildHeadingPanel(StringTable.GetString(632817),0,0,0)
' EndScan and BeginScan always come in that order, as a pair, in branches 108 and 109. Each branch
' therefore ends after a BeginScan. The calls between each pair pass explicit horizontal-looking
' values (low, hew, wod and haw, 180, 350, 520, 207, 210, 390), while the calls outside pass 0 or
' raw.
i(110)=j.BuildLabelTitle(StringTable.GetString(632848),raw,0,0,0)
j.EndScan()
i(111)=j.BuildLabelTitle(StringTable.GetString(64492),low,0,0,0)
i(112)=j.BuildLabelTitle(StringTable.GetString(574726),hew,0,0,0)
j.BeginScan()
' s is rebuilt from an empty string before each of the five groups, by repeating one fixed piece
' nine times. It is used only two controls later, in the second list of the group, after the plain
' text box and the first list.
Dim s=""
For ii=1 To 9
s &= StringTable.GetString(574751)
Next
i(2)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(632897),StringTable.GetString(575152),1014,0,0,0,StringTable.GetString(574862),0,0,0)
j.EndScan()
' The two lists in each group pass wid with wod, and hig with haw. That makes 100 with 300, and
' 217 with 410, followed by 1 and then a fixed string or the formatted s.
i(3)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574871),0,160,1011,wid,wod,1,StringTable.GetString(574898),0,0,0)
i(4)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574907),0,159,262,hig,haw,1,j.FormatNumberList(s,""),0,0,0)
j.BeginScan()
' The three combos in each group pass high = 200, hew = 408 and 20. Only the first has a looked-up
' second string; the other two pass an empty one.
i(34)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(574948),StringTable.GetString(574987),158,263,high,hew,20,"",0,0,0)
i(35)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575004),"",158,263,high,hew,20,"",0,0,0)
i(36)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575043),"",158,263,high,hew,20,"",0,0,0)
s = ""
For ii=1 To 9
s &= StringTable.GetString(575082)
Next
i(5)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(632964),StringTable.GetString(575152),1014,0,0,0,StringTable.GetString(575215),0,0,0)
j.EndScan()
i(6)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574871),0,160,1011,wid,wod,1,StringTable.GetString(575224),0,0,0)
i(7)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574907),0,159,262,hig,haw,1,j.FormatNumberList(s,""),0,0,0)
j.BeginScan()
i(38)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(574948),StringTable.GetString(574987),158,263,high,hew,20,"",0,0,0)
i(39)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575004),"",158,263,high,hew,20,"",0,0,0)
i(40)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575043),"",158,263,high,hew,20,"",0,0,0)
s = ""
For ii=1 To 9
s &= StringTable.GetString(575233)
Next
i(8)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(633031),StringTable.GetString(575152),1014,0,0,0,StringTable.GetString(575303),0,0,0)
j.EndScan()
i(9)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574871),0,160,1011,wid,wod,1,StringTable.GetString(575312),0,0,0)
i(10)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574907),0,159,262,hig,haw,1,j.FormatNumberList(s,""),0,0,0)
j.BeginScan()
i(42)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(574948),StringTable.GetString(574987),158,263,high,hew,20,"",0,0,0)
i(43)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575004),"",158,263,high,hew,20,"",0,0,0)
i(44)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575043),"",158,263,high,hew,20,"",0,0,0)
' The second heading repeats the title-label pattern using raw, low and hew. Its three groups use
' 1015 instead of 1014 for their plain text boxes.
i(145)=j.BuildHeadingPanel(StringTable.GetString(633098),0,0,0)
i(113)=j.BuildLabelTitle(StringTable.GetString(633127),raw,0,0,0)
j.EndScan()
i(114)=j.BuildLabelTitle(StringTable.GetString(64492),low,0,0,0)
i(115)=j.BuildLabelTitle(StringTable.GetString(574726),hew,0,0,0)
j.BeginScan()
s = ""
For ii=1 To 9
s &= StringTable.GetString(575415)
Next
i(14)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(633174),StringTable.GetString(574821),1015,0,0,0,StringTable.GetString(575485),0,0,0)
j.EndScan()
i(15)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574871),0,160,1011,wid,wod,1,StringTable.GetString(575496),0,0,0)
i(16)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574907),0,159,262,hig,haw,1,j.FormatNumberList(s,""),0,0,0)
j.BeginScan()
i(50)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(574948),StringTable.GetString(574987),158,263,high,hew,20,"",0,0,0)
i(51)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575004),"",158,263,high,hew,20,"",0,0,0)
i(52)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575043),"",158,263,high,hew,20,"",0,0,0)
s=""
For ii=1 To 9
s &= StringTable.GetString(575507)
Next
i(17)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(633239),StringTable.GetString(575152),1015,0,0,0,StringTable.GetString(575577),0,0,0)
j.EndScan()
i(18)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574871),0,160,1011,wid,wod,1,StringTable.GetString(575588),0,0,0)
i(19)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574907),0,159,262,hig,haw,1,j.FormatNumberList(s,""),0,0,0)
j.BeginScan()
i(54)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(574948),StringTable.GetString(574987),158,263,high,hew,20,"",0,0,0)
i(55)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575004),"",158,263,high,hew,20,"",0,0,0)
i(56)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575043),"",158,263,high,hew,20,"",0,0,0)
s=""
For ii=1 To 9
s &= StringTable.GetString(575599)
Next
i(20)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(633304),StringTable.GetString(575152),1015,0,0,0,StringTable.GetString(575669),0,0,0)
j.EndScan()
i(21)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574871),0,160,1011,wid,wod,1,StringTable.GetString(575680),0,0,0)
i(22)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(574907),0,159,262,hig,haw,1,j.FormatNumberList(s,""),0,0,0)
j.BeginScan()
i(58)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(574948),StringTable.GetString(574987),158,263,high,hew,20,"",0,0,0)
i(59)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575004),"",158,263,high,hew,20,"",0,0,0)
i(60)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(575043),"",158,263,high,hew,20,"",0,0,0)
i(146)=j.BuildHeadingPanel(StringTable.GetString(577604),0,0,0)
i(131)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577643),0,304,1016,390,0,145,"",0,0,0)
i(132)=j.BuildSizedButton(FENBEFEN.Enums._ButtonType.TextBoxScroll_33,StringTable.GetString(577680),"",1151,3,420,0,145,"",0,0,0,0)
i(133)=j.BuildCheckBox(StringTable.GetString(633369),0,267,0,"",0,0)
j.Push(110,110)
i(155)=j.BuildHeadingPanel(StringTable.GetString(575971),0,0,0)
i(77)=j.BuildCheckBox(StringTable.GetString(576000),1,226,0,"",0,0)
' Three column runs are built at 180, 350 and 520, 170 apart, with the check boxes at 0 built
' outside the scan pair. Creation order is 77, 23, 25, 80, then 78, 24, 26. The sequence instead
' groups by column: 77 and 78, then 23 and 24, 25 and 26, then 80.
j.EndScan()
i(23)=j.BuildCheckBox(StringTable.GetString(633484),1,226,180,"",0,0)
i(25)=j.BuildCheckBox(StringTable.GetString(633515),1,226,350,"",0,0)
i(80)=j.BuildCheckBox(StringTable.GetString(576077),1,226,520,"",0,0)
j.BeginScan()
i(78)=j.BuildCheckBox(StringTable.GetString(576021),1,226,0,"",0,0)
j.EndScan()
i(24)=j.BuildCheckBox(StringTable.GetString(633544),1,226,180,"",0,0)
i(26)=j.BuildCheckBox(StringTable.GetString(633569),1,226,350,"",0,0)
j.BeginScan()
j.AddSequence(New Integer(){77,78,23,24,25,26,80})
i(156)=j.BuildSubHeadingPanel(StringTable.GetString(576102),0,0,0,0)
i(73)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(633606),StringTable.GetString(576136),9,1017,0,0,130,"",0,0,0)
i(72)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(633633),StringTable.GetString(609437),9,1019,0,0,130,"",0,0,0)
i(173)=j.BuildHeadingPanel(StringTable.GetString(576145),0,0,0)
' The left column holds seven check boxes, each passing its own third argument (1344 to 1346 and
' 1596 to 1599). The right column starts from RestoreLevel with SetYOffset(320).
j.SaveLevel()
i(82)=j.BuildCheckBox(StringTable.GetString(576246),0,1344,0,"",0,0)
i(83)=j.BuildCheckBox(StringTable.GetString(576301),0,1345,0,"",0,0)
i(84)=j.BuildCheckBox(StringTable.GetString(576366),0,1346,0,"",0,0)
i(135)=j.BuildCheckBox(StringTable.GetString(576393),0,1596,0,"",0,0)
i(136)=j.BuildCheckBox(StringTable.GetString(576454),0,1597,0,"",0,0)
i(137)=j.BuildCheckBox(StringTable.GetString(576527),0,1598,0,"",0,0)
i(138)=j.BuildCheckBox(StringTable.GetString(576600),0,1599,0,"",0,0)
j.RestoreLevel()
' SavePosition is called between RestoreLevel and SetYOffset(320). The matching RestorePosition is
' called after AddSequence has recorded all fourteen check boxes in creation order, before the
' subheading in slot 174 is built.
j.SavePosition()
j.SetYOffset(320)
i(85)=j.BuildCheckBox(StringTable.GetString(576661),0,1347,0,"",0,0)
i(140)=j.BuildCheckBox(StringTable.GetString(576696),0,1600,0,"",0,0)
i(86)=j.BuildCheckBox(StringTable.GetString(576737),0,1349,0,"",0,0)
i(87)=j.BuildCheckBox(StringTable.GetString(576772),0,1350,0,"",0,0)
i(88)=j.BuildCheckBox(StringTable.GetString(576801),0,1351,0,"",0,0)
i(141)=j.BuildCheckBox(StringTable.GetString(576836),0,1601,0,"",0,0)
i(134)=j.BuildCheckBox(StringTable.GetString(576929),0,28,0,"",0,0)
j.AddSequence(New Integer(){82,83,84,135,136,137,138,85,140,86,87,88,141,134})
j.RestorePosition()
i(174)=j.BuildSubHeadingPanel(StringTable.GetString(576996),0,0,0,0)
i(89)=j.BuildButton(FENBEFEN.Enums._ButtonType.Combo_4,StringTable.GetString(577017),StringTable.GetString(576136),9,1018,0,0,0,"",0,0,0)
i(139)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577036),0,132,1518,0,0,0,"",0,0,0)
i(157)=j.BuildHeadingPanel(StringTable.GetString(577061),0,0,0)
i(74)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577090),0,3,207,0,0,0,"",0,0,0)
i(75)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(580454),0,5,278,0,0,0,"",0,0,0)
i(76)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577138),0,4,285,0,0,0,"",0,0,0)
j.Push(100,120)
i(65)=j.BuildHeadingPanel(StringTable.GetString(577165),0,0,0)
i(57)=j.BuildCheckBox(StringTable.GetString(577190),1,226,0,"",0,0)
' The two labels are built at 0 and 207 around an EndScan/BeginScan pair. The two bar-chart
' commands under them follow the same split, at 0 and 210, with companion indices 32 and 95.
i(102)=j.BuildLabelTitle(StringTable.GetString(577217),0,0,0,0)
j.EndScan()
i(103)=j.BuildLabelTitle(StringTable.GetString(577258),207,0,0,0)
j.BeginScan()
i(31)=j.BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonBarChart1_71,32,i,2,0,0,1,1,0,0,0)
j.EndScan()
i(94)=j.BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonBarChart2_72,95,i,2,210,0,1,1,0,0,0)
j.BeginScan()
i(93)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(577299),1,141,259,0,0,0,"",0,0,0)
i(116)=j.BuildSpacer(15)
i(81)=j.BuildCheckBox(StringTable.GetString(633670),1,226,0,"",0,0)
' This bar-chart command receives companion index 64, one above its slot 63, and the same trailing
' values as the first chart command.
i(63)=j.BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonBarChart2_72,64,i,2,0,0,1,1,0,0,0)
Case 109
e=StringTable.GetString(143841)
g=10
Redim i(g)
j.Push(115,110)
i(8)=j.BuildHeadingPanel(StringTable.GetString(143841),0,0,0)
i(1)=j.BuildVariableTextBox(FENBEFEN.Enums._ButtonType.TextBoxVarsMultiLine_0,StringTable.GetString(618003),StringTable.GetString(574589),1226,3,435,0,0,"",0,0)
i(2)=j.BuildPlainControl(FENBEFEN.Enums._ButtonType.TextBoxSingleVar_5,StringTable.GetString(581831),StringTable.GetString(575152),704,200,0,0,"",0,0,0)
' The list in slot 3 passes 390, and it is the only call in this branch inside an
' EndScan/BeginScan pair.
j.EndScan()
i(3)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(623090),0,73,705,0,390,0,"",0,0,0)
j.BeginScan()
i(9)=j.BuildHeadingPanel(StringTable.GetString(623125),0,0,0)
i(4)=j.BuildNumberedButton(FENBEFEN.Enums._ButtonType.List_1,StringTable.GetString(580454),0,5,278,0,0,0,"",0,0,0)
i(10)=j.BuildHeadingPanel(StringTable.GetString(623154),0,0,0)
' This bar-chart command passes 0 in the argument position where branch 108 passes 2.
i(6)=j.BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonBarChart2_72,7,i,0,0,0,1,1,0,0,0)
Case 110
' The same ByRef arguments are passed on, so for code 110 the called method alone decides e, g, i
' and the changes made to j.
GroupRecordParser.FillLayout(d,e,g,i,j)
End Select

End Sub
End Module
End Namespace
