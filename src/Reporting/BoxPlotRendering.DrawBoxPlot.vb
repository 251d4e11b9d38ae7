' Draws one box plot, or a high/low error-bar plot, into a metafile. It first maps the group and
' numeric roles onto four axis slots according to the orientation. It then expands the weighted
' input rows into one entry per observation and derives both axis ranges from the data and from
' the enabled plot features. After laying out the labels, legend, scales and pixel mappings, it
' draws each element in the sequence that AssignObjectOrder writes into bp.SubOrder. The order
' matters: ranges must be set before ScaleAxes, scales before ComputeSlopeIntercept, and the slope
' and intercept before any drawing call.
Option Strict Off
Option Explicit On

Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports FENBEFEN.Enums

Imports DrawingTypes = Reporting.ScatterPlots
Namespace Reporting
Partial Module BoxPlotRendering

    ''' <summary>
    ''' Renders one box plot into the metafile named in BoxParm.SPL.MetaFileName. It
    ''' returns early when that metafile cannot be opened or when the worker reports cancellation.
    ''' Either early return also skips the label finalization at the end, so RestoreLabel runs
    ''' only after every ordered object has been drawn.
    ''' </summary>
    Public Sub DrawBoxPlot(ByRef BoxParm As BoxPlotInStructure, ByRef bp As BoxPlotStructure, ByRef Worker As System.ComponentModel.BackgroundWorker)

        ' DensityPoints, DensityTrace, YVals, YOrder, GroupStart, BoxLabels and Summaries are
        ' filled by PrepareBoxData or PrepareErrorBarData (the density pair only by
        ' PrepareBoxData) and by CalculateDensity. They are then passed to every DrawBoxElements
        ' call, so they carry the computed plot data from loading through to drawing.
        Dim DensityPoints(,) As CategoryModels.DensityPoint
        Dim DensityTrace As DrawingTypes.DensityTraceType
        Dim Summaries() As DrawingTypes.FiveNumberSummaryType
        Dim ObjectIndex() As Integer
        Dim ObjectCount As Integer
        Dim YOrder() As Integer
        Dim OutOfAxisRange As Boolean
        Dim XValue As Double
        Dim GroupStart() As Integer
        Dim YOutOfRange As Boolean
        Dim BoxLabels() As String
        Dim UserDelta As Double
        Dim YValue As Double
        Dim YVals() As Double
        Dim ErrLower() As Double
        Dim ErrUpper() As Double
        Dim UVals() As Double

        Dim aHortHi As Integer
        Dim aBoxLong As Integer
        Dim aBoxNum As Integer
        Dim aVert1 As Integer
        Dim aVert2 As Integer
        Dim aHort1 As Integer

        Dim z As Integer
        Dim l As Integer
        Dim ShowLegendLines As Boolean
        Dim NumRows As Integer
        Dim DumCnt As Integer
        Dim BoxData() As DrawingTypes.PlotArrayType
        Dim CountY As Integer
        Dim FreqHoldup As Boolean
        Dim SortIndex() As Integer
        ' IndexStore, SortIndex, NumTempIndex and NumTempStore run parallel to BoxData: index k of
        ' each belongs to the k-th expanded observation, with index 0 unused. All five arrays are
        ' grown and trimmed together, so a new parallel array must be resized at the same points.
        Dim IndexStore() As Double
        Dim MaxXData1 As Double
        Dim MinXData1 As Double
        Dim NumTempIndex() As Integer
        Dim NumTempStore() As Integer
        Dim Boxx1 As Integer
        Dim Max2XData As Double
        Dim Min2XData As Double
        Dim Boxx2 As Integer
        Dim MaxNumHoriz As Integer
        Dim Boxy2 As Integer
        Dim MaxYData2 As Double
        Dim MinYData2 As Double
        Dim Max2YData As Double
        Dim Min2YData As Double
        Dim MaxYData As Double
        Dim MinYData As Double
        Dim MaxNumVert As Integer
        Dim Boxy1 As Integer
        Dim OrderIndex As Integer
        Dim OrderVal As Integer
        Dim ShowHortGrid As Boolean
        Dim ShowVertGrid As Boolean
        Dim ReverseHort As Boolean
        Dim ShowHortTicks As Boolean
        Dim ReverseVert As Boolean
        Dim ShowVertTicks As Boolean
        Dim ShowConnect As Integer

        'Initialize Variables
        Call bp.ClearStructures()

        ' An existing non-empty file at the target path is deleted before CreateMetafile builds a
        ' new one; a zero-length file is left in place.
        If FileHelper.GetLength(BoxParm.SPL.MetaFileName) <> 0 Then Call FileHelper.DeleteFile(BoxParm.SPL.MetaFileName)

        'Initialize Graphics Variables
        bp.ProcDataInputType = BoxParm.SPL.ProcDataInputType
        bp.MFName = BoxParm.SPL.MetaFileName
        Call bp.Meta.Initialize(bp.PD.Orientation)

        Call bp.PD.Initialize()

        'SET UP THE VARIABLE AXIS ASSIGNMENTS

        aHort1 = 2
        ' These fixed slot numbers index the titles, the title and label positions and the
        ' interior box, and they do not change with orientation. The orientation-dependent roles
        ' are kept separately in Meta.HiHort, LoHort, HiVert and LoVert.
        aHortHi = 3
        aVert1 = 0
        aVert2 = 1

        ' Orientation 0 puts the group axes in slots 2 and 3 as the horizontal pair and the
        ' numeric axes in slots 0 and 1 as the vertical pair. Any other value leaves the slot
        ' fields as Meta.Initialize set them.
        Select Case bp.PD.Orientation
            Case 0
                bp.Meta.HiGrp = 2
                bp.Meta.LoGrp = 3
                bp.Meta.LoNum = 0
                bp.Meta.HiNum = 1

                bp.Meta.HiHort = bp.Meta.HiGrp
                bp.Meta.LoHort = bp.Meta.LoGrp
                bp.Meta.HiVert = bp.Meta.HiNum
                bp.Meta.LoVert = bp.Meta.LoNum

                bp.Meta.HortDirection = 3
                bp.Meta.VertDirection = 5
                bp.Meta.Rotated = False
            ' Orientation 1 swaps the roles: the numeric axes take slots 3 and 2 and become
            ' horizontal, the group axes take slots 1 and 0 and become vertical, and Rotated is
            ' set.
            Case 1
                bp.Meta.HiGrp = 1
                bp.Meta.LoGrp = 0
                bp.Meta.LoNum = 3
                bp.Meta.HiNum = 2

                bp.Meta.HiHort = bp.Meta.HiNum
                bp.Meta.LoHort = bp.Meta.LoNum
                bp.Meta.HiVert = bp.Meta.HiGrp
                bp.Meta.LoVert = bp.Meta.LoGrp

                bp.Meta.HortDirection = 5
                bp.Meta.VertDirection = 3
                bp.Meta.Rotated = True

                'To be totally safe, I must deep copy the axes
                '   because object variables point to the same memory location 
                Dim AxesTemp(3) As DrawingTypes.AxisParmsType
                Dim xAxis As Integer
                For xAxis = 0 To 3
                    AxesTemp(xAxis) = bp.Axis(xAxis).Clone
                Next xAxis
                ' Reversing the slots keeps every role's settings. Slot 2 (HiGrp under orientation
                ' 0) moves to slot 1 (HiGrp here), slot 3 moves to 0 (LoGrp), slot 0 moves to 3
                ' (LoNum) and slot 1 moves to 2 (HiNum).
                bp.Axis(0) = AxesTemp(3).Clone
                bp.Axis(1) = AxesTemp(2).Clone
                bp.Axis(2) = AxesTemp(1).Clone
                bp.Axis(3) = AxesTemp(0).Clone
        End Select

        'Set Pointer variables for axes
        aBoxLong = bp.Meta.iX
        aBoxNum = bp.Meta.iY

        ' Both Using blocks dispose the metafile and the graphics on every way out, including the
        ' cancellation Exit Sub statements further down. A metafile that fails to open ends the
        ' call before anything is drawn.
        Using MFile As Metafile = AxisUtil.CreateMetafile(bp.MFName)
            If IsNothing(MFile) Then Exit Sub

            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(MFile)

                g.SmoothingMode = SmoothingMode.AntiAlias
                g.TextRenderingHint = ReportSettings.OutputTextRenderingHint

                Call HistogramDefinitions.InitializeHP(bp.HP)

                ' These pair each group axis with the numeric axis it crosses (the slots chosen by
                ' the orientation), so they must run after the Meta slot assignments above.
                Call AxisUtil.SyncAxes(bp.Axis(bp.Meta.HiGrp), bp.Axis(bp.Meta.LoNum))
                Call AxisUtil.SyncAxes(bp.Axis(bp.Meta.LoGrp), bp.Axis(bp.Meta.HiNum))

                Call AxisDrawer.InitializeAxis(bp.Meta.HiGrp, bp.Axis(bp.Meta.HiGrp))
                Call AxisDrawer.InitializeAxis(bp.Meta.LoGrp, bp.Axis(bp.Meta.LoGrp))
                Call AxisDrawer.InitializeAxis(bp.Meta.LoNum, bp.Axis(bp.Meta.LoNum))
                Call AxisDrawer.InitializeAxis(bp.Meta.HiNum, bp.Axis(bp.Meta.HiNum))

                ' Each count is clamped to at least 1, so the name and lookup arrays always have a
                ' usable slot. Names are stored from index 1 and index 0 stays empty.
                bp.BD.NumGroups = MathHelper.Max(BoxParm.SPL.NumGroups, 1)
                bp.BD.NumGrp1s = MathHelper.Max(BoxParm.SPL.NumGrp1s, 1)
                bp.BD.NumGrp2s = MathHelper.Max(BoxParm.SPL.NumGrp2s, 1)

                ReDim bp.BD.GroupName(bp.BD.NumGroups)
                ReDim bp.BD.Grp1Name(bp.BD.NumGrp1s)
                ReDim bp.BD.Grp2Name(bp.BD.NumGrp2s)

                For z = 1 To bp.BD.NumGroups
                    bp.BD.GroupName(z) = BoxParm.SPL.GroupName(z)
                Next z
                For z = 1 To bp.BD.NumGrp1s
                    bp.BD.Grp1Name(z) = BoxParm.SPL.Grp1Name(z)
                Next z
                For z = 1 To bp.BD.NumGrp2s
                    bp.BD.Grp2Name(z) = BoxParm.SPL.Grp2Name(z)
                Next z

                ' Unlike BD.NumGroups, PD.NumGroups takes the unclamped count, so it can be 0.
                bp.PD.NumGroups = BoxParm.SPL.NumGroups
                NumRows = BoxParm.SPL.NumRows
                CountY = 0
                ' BoxData starts at the input row count and grows inside the loop when frequencies
                ' push the entry count past it.
                ReDim BoxData(NumRows)

                'Get the maximum and minimum of the box variable and the number variable.
                MaxNumHoriz = bp.Axis(bp.Meta.HiGrp).Scale
                MaxNumVert = bp.Axis(bp.Meta.LoNum).Scale
                Min2XData = bp.Axis(bp.Meta.LoGrp).Ref.MinPlot
                Max2XData = bp.Axis(bp.Meta.LoGrp).Ref.MaxPlot

                Min2YData = bp.Axis(bp.Meta.LoNum).Ref.MinPlot
                Max2YData = bp.Axis(bp.Meta.LoNum).Ref.MaxPlot

                ' Extremes start at opposite sentinels, so the first accepted value replaces both
                ' the minimum and the maximum. A sentinel still present later means no value was
                ' seen.
                MinXData1 = 1.7E+308
                MaxXData1 = -1.7E+308
                MinYData2 = 1.7E+308
                MaxYData2 = -1.7E+308
                MinYData = 1.7E+308
                MaxYData = -1.7E+308

                ReDim IndexStore(NumRows)
                ReDim SortIndex(NumRows)
                ReDim NumTempIndex(NumRows)
                ReDim NumTempStore(NumRows)
                FreqHoldup = False

                ' These lookups are sized from the clamped counts, so every row's Grp1, Grp2 and
                ' Group must lie within NumGrp1s, NumGrp2s and NumGroups when they are stored in
                ' the loop.
                ReDim bp.BD.iGroup(bp.BD.NumGrp1s, bp.BD.NumGrp2s)
                ReDim bp.BD.iGrp1(bp.BD.NumGroups)
                ReDim bp.BD.iGrp2(bp.BD.NumGroups)

                ' FreqHoldup is set only when the init type is not Page2Init and bp.Ex.Custom is
                ' False. In that case the loop also tracks raw Y extremes, and ApplyAxisScaling
                ' runs after loading.
                If BoxParm.SPL.GraphicsInitType <> _GraphicsInitType.Page2Init Then
                    If bp.Ex.Custom = False Then
                        FreqHoldup = True
                    End If
                End If


#Region " Load Data"

                ' Only rows with a positive F are used. A row whose checked Y comes back as
                ' Missing adds no entries and does not move the X range.
                For z = 1 To BoxParm.SPL.NumRows
                    If BoxParm.XYData(z).F > 0 Then
                        Call PlotWriter2.CheckValueOutOfRange(BoxParm.XYData(z).Grp1, MaxNumHoriz, Min2XData, Max2XData, XValue, OutOfAxisRange)
                        Call PlotWriter2.CheckValueOutOfRange(BoxParm.XYData(z).Y, MaxNumVert, Min2YData, Max2YData, YValue, YOutOfRange)
                        If YValue <> Missing Then

                            ' F is rounded by CInt to a copy count: F of 3 adds three identical
                            ' entries, and F of 2.6 adds three.
                            For l = 1 To CInt(BoxParm.XYData(z).F)
                                CountY = CountY + 1
                                ' Storage grows in steps of 1000. For example, with NumRows at 10,
                                ' the eleventh entry grows all five parallel arrays to 1010.
                                If CountY > NumRows Then
                                    NumRows += 1000
                                    ReDim Preserve BoxData(NumRows)
                                    ReDim Preserve IndexStore(NumRows)
                                    ReDim Preserve SortIndex(NumRows)
                                    ReDim Preserve NumTempIndex(NumRows)
                                    ReDim Preserve NumTempStore(NumRows)
                                End If

                                ' IndexStore holds each entry's Y in the numeric axis's scaled
                                ' form, the same value as YScaled. NumTempStore keeps the entry's
                                ' group so that group order can be rebuilt after ranking.
                                IndexStore(CountY) = AxisUtil.AxisScale(YValue, bp.Axis(bp.Meta.LoNum).Scale, bp.Axis(bp.Meta.LoNum).LogBaseId)
                                NumTempStore(CountY) = BoxParm.XYData(z).Group

                                With BoxData(CountY)
                                    .X = XValue
                                    .Y = YValue
                                    .Group = BoxParm.XYData(z).Group
                                    .Grp1 = BoxParm.XYData(z).Grp1
                                    .Grp2 = BoxParm.XYData(z).Grp2
                                    .F = BoxParm.XYData(z).F
                                    .Text = BoxParm.XYData(z).Text
                                    .YScaled = AxisUtil.AxisScale(.Y, bp.Axis(bp.Meta.LoNum).Scale, bp.Axis(bp.Meta.LoNum).LogBaseId)

                                    ' For the high/low input types, the error fields are
                                    ' range-checked like Y. ConstantError and NoError use
                                    ' UserDelta, while AbsoluteError uses the upper and lower
                                    ' bounds. Other input types leave ErrY as loaded.
                                    Select Case BoxParm.SPL.ProcDataInputType
                                        Case _ProcDataInputType.HiLoBaseBoxX, _ProcDataInputType.HiLoBaseBoxY, _ProcDataInputType.HiLoBoxX, _ProcDataInputType.HiLoBoxY
                                            Select Case BoxParm.SPL.YErrorInputType
                                                Case _UserErrorInputType.NoError
                                                    Call PlotWriter2.CheckValueOutOfRange(BoxParm.XYData(z).ErrY.UserDelta, MaxNumVert, Min2YData, Max2YData, UserDelta, YOutOfRange)
                                                    .ErrY.UserDelta = UserDelta
                                                Case _UserErrorInputType.ConstantError
                                                    Call PlotWriter2.CheckValueOutOfRange(BoxParm.XYData(z).ErrY.UserDelta, MaxNumVert, Min2YData, Max2YData, UserDelta, YOutOfRange)
                                                    .ErrY.UserDelta = UserDelta
                                                Case _UserErrorInputType.AbsoluteError

                                                    Call PlotWriter2.CheckValueOutOfRange(BoxParm.XYData(z).ErrY.UserUpperBound, MaxNumVert, Min2YData, Max2YData, UserDelta, YOutOfRange)
                                                    .ErrY.UserUpperBound = UserDelta

                                                    Call PlotWriter2.CheckValueOutOfRange(BoxParm.XYData(z).ErrY.UserLowerBound, MaxNumVert, Min2YData, Max2YData, UserDelta, YOutOfRange)
                                                    .ErrY.UserLowerBound = UserDelta

                                            End Select
                                    End Select

                                    ' These map (Grp1, Grp2) to Group and Group back to its Grp1
                                    ' and Grp2. A later row with the same key overwrites the
                                    ' earlier one.
                                    bp.BD.iGroup(.Grp1, .Grp2) = .Group
                                    bp.BD.iGrp1(.Group) = .Grp1
                                    bp.BD.iGrp2(.Group) = .Grp2
                                End With

                            Next l

                            ' X extremes are updated once per row, not once per copy, because
                            ' every copy of a row shares its X.
                            If XValue > MaxXData1 Then MaxXData1 = XValue
                            If XValue < MinXData1 Then MinXData1 = XValue

                            ' These extremes use the raw YValue, not the scaled one, and are only
                            ' used for the ApplyAxisScaling call.
                            If FreqHoldup Then
                                If YValue > MaxYData Then MaxYData = YValue
                                If YValue < MinYData Then MinYData = YValue
                            End If

                        End If
                    End If
                Next z

                ' PD.N is the expanded entry count. The trims leave every parallel array at
                ' indices 0..CountY.
                bp.PD.N = CountY

                ReDim Preserve BoxData(CountY)
                ReDim Preserve IndexStore(CountY)
                ReDim Preserve SortIndex(CountY)
                ReDim Preserve NumTempIndex(CountY)
                ReDim Preserve NumTempStore(CountY)

                If FreqHoldup Then Call ApplyAxisScaling(bp.PD.N, MinYData, MaxYData, bp.Axis(bp.Meta.LoNum), BoxData, BoxParm.SPL.ProcDataInputType)

                ' High/low input types build error-bar data and take their range from it. All
                ' other types build box data and widen the range in stages.
                Select Case BoxParm.SPL.ProcDataInputType
                    Case _ProcDataInputType.HiLoBaseBoxX, _ProcDataInputType.HiLoBaseBoxY, _ProcDataInputType.HiLoBoxX, _ProcDataInputType.HiLoBoxY
                        Call PrepareErrorBarData(BoxParm.SPL.YErrorInputType, bp, BoxData, YVals, ErrUpper, ErrLower, YOrder, GroupStart, BoxLabels, Summaries)
                        Call DetermineMinAndMaxOfDataSet(MaxYData2, MinYData2, bp, YVals, ErrUpper, ErrLower, YOrder)

                        ' With NoError on a Page2Init plot, the error-bar line is turned off.
                        If BoxParm.SPL.YErrorInputType = _UserErrorInputType.NoError Then
                            If BoxParm.SPL.GraphicsInitType = _GraphicsInitType.Page2Init Then bp.ErrBar.ShowLine = _BooleanType.FalseBoolean
                        End If

                    Case Else
                        ' PrepareBoxData must run first because it fills YVals, YOrder and
                        ' Summaries. Each ExpandRange call then receives the running
                        ' MaxYData2/MinYData2 for its feature.
                        Call PrepareBoxData(bp, BoxData, YVals, YOrder, GroupStart, BoxLabels, DensityTrace, DensityPoints, Summaries)
                        Call ExpandRangeForSummary(MaxYData2, MinYData2, bp, Summaries, GroupStart, YVals, YOrder)
                        Call ExpandRangeForBoxes(MaxYData2, MinYData2, bp, YVals, YOrder)
                        Call ExpandRangeForWhiskers(MaxYData2, MinYData2, bp, YVals, YOrder)
                        Call ExpandRangeForMeans(MaxYData2, MinYData2, bp, YVals, YOrder)
                        Call ExpandRangeForOutliers(MaxYData2, MinYData2, bp, YVals, YOrder)
                        Call ExpandRangeForExtras(MaxYData2, MinYData2, bp, YVals, YOrder)
                        ' If no feature moved a bound off its sentinel, the bound falls back to
                        ' the values YOrder lists last and first.
                        If Math.Abs(MaxYData2) = 1.7E+308 Then MaxYData2 = YVals(YOrder(bp.PD.N))
                        If Math.Abs(MinYData2) = 1.7E+308 Then MinYData2 = YVals(YOrder(1))

                End Select
#End Region
#Region "Calc. Assign./Modes"
                ' With no entries, the ranges are built from the last checked X and Y with a width
                ' of 1. With no usable rows at all, both values are still 0, giving 0 to 1.
                If CountY = 0 Then
                    MinXData1 = XValue
                    MaxXData1 = XValue + 1
                    MinYData2 = YValue
                    MaxYData2 = YValue + 1
                End If

                ' When bp.HP.Active is set, the unique values of the scaled Y are counted and, if
                ' there are no more than MaxUniques, copied into HP.U. Otherwise HP.U is left as
                ' it was.
                If bp.HP.Active Then
                    bp.HP.NumUniques = 0
                    Call ProgressReporter.GetUniqueValues(CountY, IndexStore, bp.HP.NumUniques, UVals)
                    If bp.HP.NumUniques <= bp.HP.MaxUniques Then
                        ReDim bp.HP.U(bp.HP.NumUniques)
                        For z = 1 To bp.HP.NumUniques
                            bp.HP.U(z) = UVals(z)
                        Next z
                    End If
                    ' RankIndices fills SortIndex from IndexStore. NumTempIndex(z) then holds the
                    ' group of the entry ranked z, which CalculateIndexPositions uses later.
                    Call ArraySorter.RankIndices(CountY, IndexStore, SortIndex)
                    For z = 1 To CountY
                        NumTempIndex(z) = NumTempStore(SortIndex(z))
                    Next z
                    bp.HP.N = CountY
                    bp.HP.NumGroups = BoxParm.SPL.NumGroups
                    bp.HP.Bound1 = bp.Meta.AxisLoc(0)
                    bp.HP.Bound2 = bp.Meta.AxisLoc(1)
                End If

                ' The group range is padded so the end boxes sit inside the axis. With one factor,
                ' groups 1 to 4 span 0 to 5; with two factors they span 0.5 to 4.5. Other factor
                ' counts are not padded.
                Select Case bp.NumFactors

                    Case 1
                        MinXData1 = MinXData1 - 1
                        MaxXData1 = MaxXData1 + 1
                    Case 2
                        MinXData1 = MinXData1 - 0.5
                        MaxXData1 = MaxXData1 + 0.5
                End Select

                ' Both group axes receive the same data range, and both numeric axes do the same
                ' below.
                bp.Axis(bp.Meta.HiGrp).Ref.DataMax = MaxXData1
                bp.Axis(bp.Meta.HiGrp).Ref.DataMin = MinXData1

                bp.Axis(bp.Meta.LoGrp).Ref.DataMax = MaxXData1
                bp.Axis(bp.Meta.LoGrp).Ref.DataMin = MinXData1

                ' When Scale is 2, each bound is used as an exponent of LogBaseId + 2. For
                ' example, with LogBaseId 0, a MinYData2 of 3 becomes 8.
                If bp.Axis(bp.Meta.LoNum).Scale = 2 Then
                    MinYData2 = (bp.Axis(bp.Meta.LoNum).LogBaseId + 2) ^ MinYData2
                    MaxYData2 = (bp.Axis(bp.Meta.LoNum).LogBaseId + 2) ^ MaxYData2
                End If

                bp.Axis(bp.Meta.LoNum).Ref.DataMax = MaxYData2
                bp.Axis(bp.Meta.LoNum).Ref.DataMin = MinYData2
                bp.Axis(bp.Meta.HiNum).Ref.DataMax = MaxYData2
                bp.Axis(bp.Meta.HiNum).Ref.DataMin = MinYData2

                ' Difference plots pull zero into the numeric range: a range of 2 to 9 becomes 0
                ' to 9. This runs after DataMin/DataMax were stored, so only the ScaleAxes call
                ' below sees the zero.
                If bp.ProcDataInputType = _ProcDataInputType.DiffsPlot Or bp.ProcDataInputType = _ProcDataInputType.DiffsPlot1 Then
                    If MaxYData2 > 0 And MinYData2 > 0 Then
                        MinYData2 = 0
                    ElseIf MaxYData2 < 0 And MinYData2 < 0 Then
                        MaxYData2 = 0
                    End If
                End If

                ' Each cancellation check leaves through the Using blocks, so the partly drawn
                ' metafile is still disposed.
                If Worker.CancellationPending Then
                    Exit Sub
                End If

                ReDim Preserve BoxData(CountY)

                'AXIS CONVERSION
                Call AxisDrawer.SetAxisVisibility(bp.Axis(bp.Meta.LoGrp).Line.Active, bp.Axis(bp.Meta.LoGrp).Ref.Active, bp.Meta.ShowAxis(bp.Meta.LoNum), bp.Meta.ShowAxis(bp.Meta.HiNum))
                Call AxisDrawer.SetAxisVisibility(bp.Axis(bp.Meta.LoNum).Line.Active, bp.Axis(bp.Meta.LoNum).Ref.Active, bp.Meta.ShowAxis(bp.Meta.LoGrp), bp.Meta.ShowAxis(bp.Meta.HiGrp))

                bp.PD.LogScale(aBoxLong) = bp.Axis(bp.Meta.HiGrp).Scale
                bp.PD.LogScale(aBoxNum) = bp.Axis(bp.Meta.LoNum).Scale

                ' The group axes are scaled from the padded X range and the numeric axes from the
                ' possibly zero-extended Y range.
                Call AxisUtil.ScaleAxes(bp.Axis(bp.Meta.HiGrp), bp.Axis(bp.Meta.LoGrp), MinXData1, MaxXData1)
                Call AxisUtil.ScaleAxes(bp.Axis(bp.Meta.LoNum), bp.Axis(bp.Meta.HiNum), MinYData2, MaxYData2)
                ' Horizontal Axis Calculations for H-Plot
                If bp.HP.Active Then
                    ' Tick placement uses the entry count, and CalculateIndexPositions relies on
                    ' SortIndex and NumTempIndex built under the same HP.Active test above.
                    Call HistogramDefinitions.CalculateAxisTickPosition(CountY, bp.HP, bp.Axis(bp.Meta.HiNum), bp.Axis(bp.Meta.LoNum))
                    Call HistogramDefinitions.CalculateIndexPositions(bp.HP, IndexStore, SortIndex, NumTempIndex)
                End If

                ' For PlotKind.Second, DetermineDiffsAxis gets the input and error types, the
                ' error-bar settings and the labels.
                If bp.PlotType = PlotKind.Second Then
                    Call DetermineDiffsAxis(BoxParm.SPL.ProcDataInputType, BoxParm.SPL.YErrorInputType, bp.ErrBar, BoxParm.SPL.GraphicsInitType, BoxParm.SPL.Labels)
                End If
#End Region
#Region "Label Layout"
                ' Every label adjusted here has a matching RestoreLabel call after drawing. Adding
                ' or removing a label means changing both lists.
                Call PlotWriter2.AdjustLabel(bp.Axis(bp.Meta.HiGrp).Label, BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Axis(bp.Meta.LoGrp).Label, BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Axis(bp.Meta.LoNum).Label, BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Axis(bp.Meta.HiNum).Label, BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Labs.Title1(aHort1), BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Labs.Title2(aHort1), BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Labs.Title1(aHortHi), BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Labs.Title2(aHortHi), BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Labs.Title1(aVert1), BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Labs.Title2(aVert1), BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Labs.Title1(aVert2), BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Labs.Title2(aVert2), BoxParm.SPL)
                For z = 1 To bp.Labs.NumComments
                    Call PlotWriter2.AdjustLabel(bp.Labs.Comments(z), BoxParm.SPL)
                Next z
                Call PlotWriter2.AdjustLabel(bp.Legend.Label, BoxParm.SPL)
                Call PlotWriter2.AdjustLabel(bp.Legend.Label2, BoxParm.SPL)

                If Worker.CancellationPending Then
                    Exit Sub
                End If

#End Region
#Region " Axis Scaling"

                With bp
                    ' Numeric axis formats are computed before ActuallyCalculateAxisText measures
                    ' the tick text below.
                    Call PlotWriter2.ComputeAxisFormat(.Axis(.Meta.LoNum))
                    Call PlotWriter2.ComputeAxisFormat(.Axis(.Meta.HiNum))
                End With

                ' The group axes get their scale setup with the live graphics, so it depends on
                ' the text rendering settings applied above.
                Call SetupAxisScale(bp.NumFactors, bp.Axis(bp.Meta.HiGrp), BoxParm.SPL, g, False)
                Call SetupAxisScale(bp.NumFactors, bp.Axis(bp.Meta.LoGrp), BoxParm.SPL, g, False)
                ' These final ranges feed ComputeSlopeIntercept below.
                bp.Meta.Max(aBoxLong) = bp.Axis(bp.Meta.HiGrp).Ref.Maximum
                bp.Meta.Min(aBoxLong) = bp.Axis(bp.Meta.HiGrp).Ref.Minimum
                bp.Meta.Max(aBoxNum) = bp.Axis(bp.Meta.LoNum).Ref.Maximum
                bp.Meta.Min(aBoxNum) = bp.Axis(bp.Meta.LoNum).Ref.Minimum

                ' Box.YMin/YMax come from the numeric axis and XMin/XMax from the group axis,
                ' after scaling has settled their final limits.
                bp.Box.YMin = bp.Axis(bp.Meta.LoNum).Ref.Minimum
                bp.Box.YMax = bp.Axis(bp.Meta.LoNum).Ref.Maximum
                bp.Box.XMin = bp.Axis(bp.Meta.LoGrp).Ref.Minimum
                bp.Box.XMax = bp.Axis(bp.Meta.LoGrp).Ref.Maximum

                ' Tick text is measured only after both scaling and formatting are finished,
                ' because it depends on the final minimum, maximum and format.
                Call LineStyles.ActuallyCalculateAxisText(bp.Axis(bp.Meta.LoNum), g, 0.0#)
                Call LineStyles.ActuallyCalculateAxisText(bp.Axis(bp.Meta.HiNum), g, 0.0#)
                Call LineStyles.ActuallyCalculateAxisText(bp.Axis(bp.Meta.LoGrp), g, 0.0#)
                Call LineStyles.ActuallyCalculateAxisText(bp.Axis(bp.Meta.HiGrp), g, 0.0#)

#End Region

#Region " Assign Lines to Axes"
                ' The extra lines are bound to the first two grid-line slots before any drawing
                ' uses them.
                Call AxisUtil.AssignLinesToAxes(bp.NumExtraLines, bp.ExtraLines, bp.ExtraLineAddEnds, bp.GridLine1(0), bp.GridLine2(0), bp.GridLine1(1), bp.GridLine2(1))

#End Region
#Region " Legend"

                ShowLegendLines = False
                ' One factor gives a legend row per Grp1; more factors give a row per Grp2. Both
                ' are capped at ReportSettings.MaxLegendRows.
                If bp.NumFactors = 1 Then
                    DumCnt = MathHelper.GetMinimum(bp.BD.NumGrp1s, ReportSettings.MaxLegendRows)
                    For z = 1 To DumCnt
                        bp.Legend.GLab(z).ShowGroup = True
                    Next z
                    ' Legend lines are shown as soon as any connecting-line option is on and its
                    ' matching TLab entry is shown. The TLab numbering differs between the
                    ' one-factor and multi-factor branches.
                    If bp.Box.Side(0).ShowConnectBetween And bp.Legend.TLab(1).Show Then ShowLegendLines = True
                    If bp.Box.ShowConnectBetween50 And bp.Legend.TLab(2).Show Then ShowLegendLines = True
                    If bp.Box.Side(1).ShowConnectBetween And bp.Legend.TLab(3).Show Then ShowLegendLines = True
                    If bp.Box.ShowConnectBetweenMeans And bp.Legend.TLab(4).Show Then ShowLegendLines = True
                    ' On PercentileFrm1 forms, an active LegendBP also turns legend lines on.
                    If (bp.Formtype = _FormType.PercentileFrm1) Then
                        If bp.LegendBP.Active = _BooleanType.TrueBoolean Then ShowLegendLines = True
                    End If
                    Call LegendDrawer.InitLegend(bp.BD.NumGrp1s, ShowLegendLines, bp.Legend)
                Else
                    DumCnt = MathHelper.GetMinimum(bp.BD.NumGrp2s, ReportSettings.MaxLegendRows)
                    For z = 1 To DumCnt
                        bp.Legend.GLab(z).ShowGroup = True
                    Next z
                    If bp.Box.Side(0).ShowConnectBetween And bp.Legend.TLab(1).Show Then ShowLegendLines = True
                    If bp.Box.ShowConnectBetween50 And bp.Legend.TLab(2).Show Then ShowLegendLines = True
                    If bp.Box.Side(1).ShowConnectBetween And bp.Legend.TLab(3).Show Then ShowLegendLines = True
                    If bp.Box.Side(0).ShowConnectWithin And bp.Legend.TLab(4).Show Then ShowLegendLines = True
                    If bp.Box.ShowConnectWithin50 And bp.Legend.TLab(5).Show Then ShowLegendLines = True
                    If bp.Box.Side(1).ShowConnectWithin And bp.Legend.TLab(6).Show Then ShowLegendLines = True
                    If bp.Box.ShowConnectBetweenMeans And bp.Legend.TLab(7).Show Then ShowLegendLines = True
                    If bp.Box.ShowConnectWithinMeans And bp.Legend.TLab(8).Show Then ShowLegendLines = True
                    Call LegendDrawer.InitLegend(bp.BD.NumGrp2s, ShowLegendLines, bp.Legend)
                End If

                ' The legend is built in two DrawFormLegend passes. The first pass leaves
                ' NumEntries set.
                Call LegendDrawer.SetupLegend(1, bp.Legend, g)
                Call DrawFormLegend(1, bp, g)
                ' ReDim without Preserve discards entries written by the first pass and sizes the
                ' array from its count plus 10 before the second pass fills it.
                ReDim bp.Legend.Entry(bp.Legend.NumEntries + 10)
                Call DrawFormLegend(2, bp, g)

                ' Legend parameters are calculated from the data area size after both passes.
                Call LegendDrawer.CalculateLegendParmsType(bp.PD.DataWidth, bp.PD.DataHeight, bp.Legend)

#End Region
#Region " Plotting: Background And Lines"

                If Worker.CancellationPending Then
                    Exit Sub
                End If

                ' The page background fill and frame cover the whole metafile, from 0 to RightEdge
                ' and from 0 to Bottom.
                Call LoadBoxPlotBackGround(bp, g)
                If bp.PD.ShowBackgroundFill Then
                    Call LineStyles.DrawBoxBackground(bp.PD.BackgroundTransparency, bp.PD.BackgroundFill, 0, bp.Meta.RightEdge, 0, bp.Meta.Bottom, g)
                End If
                If bp.PD.ShowBackgroundFrame Then Call LineStyles.DrawOutline(bp.PD.BackgroundFrame, 0, bp.Meta.RightEdge, 0, bp.Meta.Bottom, g)

                'Draw the White Box Inside
                Boxx1 = bp.Meta.AxisLoc(aVert1) - bp.Meta.iExtend(aVert1)
                ' Each interior edge is the axis position pushed outward by that slot's iExtend.
                ' For example, AxisLoc(0) of 100 with iExtend(0) of 5 gives Boxx1 of 95.
                Boxx2 = bp.Meta.AxisLoc(aVert2) + bp.Meta.iExtend(aVert2)
                Boxy1 = bp.Meta.AxisLoc(aHort1) - bp.Meta.iExtend(aHort1)
                Boxy2 = bp.Meta.AxisLoc(aHortHi) + bp.Meta.iExtend(aHortHi)
                If bp.PD.ShowInteriorFill Then Call LineStyles.DrawBoxBackground(bp.PD.InteriorTransparency, bp.PD.InteriorFill, Boxx1, Boxx2, Boxy1, Boxy2, g)

#End Region
#Region " Axis Loc & Pos."
                ' The numeric range is mapped onto the positions of the two group axes, which
                ' bound it, and the group range onto the positions of the two numeric axes.
                Call PlotMath.ComputeSlopeIntercept(bp.Meta.Min(aBoxNum), bp.Meta.Max(aBoxNum), MathHelper.GetDouble(bp.Meta.AxisLoc(bp.Meta.LoGrp), 0), MathHelper.GetDouble(bp.Meta.AxisLoc(bp.Meta.HiGrp), 0), bp.Meta.Intercept(aBoxNum), bp.Meta.Slope(aBoxNum))
                Call PlotMath.ComputeSlopeIntercept(bp.Meta.Min(aBoxLong), bp.Meta.Max(aBoxLong), MathHelper.GetDouble(bp.Meta.AxisLoc(bp.Meta.LoNum), 0), MathHelper.GetDouble(bp.Meta.AxisLoc(bp.Meta.HiNum), 0), bp.Meta.Intercept(aBoxLong), bp.Meta.Slope(aBoxLong))
                ' Both axes of a pair share one mapping, so paired axes place the same value at
                ' the same position.
                bp.Axis(bp.Meta.LoGrp).Intercept = bp.Meta.Intercept(aBoxLong)
                bp.Axis(bp.Meta.LoGrp).Slope = bp.Meta.Slope(aBoxLong)
                bp.Axis(bp.Meta.HiGrp).Intercept = bp.Meta.Intercept(aBoxLong)
                bp.Axis(bp.Meta.HiGrp).Slope = bp.Meta.Slope(aBoxLong)
                bp.Axis(bp.Meta.LoNum).Intercept = bp.Meta.Intercept(aBoxNum)
                bp.Axis(bp.Meta.LoNum).Slope = bp.Meta.Slope(aBoxNum)
                bp.Axis(bp.Meta.HiNum).Intercept = bp.Meta.Intercept(aBoxNum)
                bp.Axis(bp.Meta.HiNum).Slope = bp.Meta.Slope(aBoxNum)

#End Region
#Region " Draw Axis"

                If Worker.CancellationPending Then
                    Exit Sub
                End If

                ' All four axes get a -1 pass before any ordered object is drawn.
                Call PlotShapeDrawer.DrawAxis(-1, bp.Axis(bp.Meta.LoVert), bp.Meta, g)
                Call PlotShapeDrawer.DrawAxis(-1, bp.Axis(bp.Meta.HiVert), bp.Meta, g)
                Call PlotShapeDrawer.DrawAxis(-1, bp.Axis(bp.Meta.HiHort), bp.Meta, g)
                Call PlotShapeDrawer.DrawAxis(-1, bp.Axis(bp.Meta.LoHort), bp.Meta, g)

#End Region
#Region " Draw Objects In Order"
                ' Density is calculated and the draw order assigned just before the loop, from the
                ' data prepared during loading.
                Call CalculateDensity(bp, BoxData, YVals, YOrder, GroupStart, DensityTrace, DensityPoints, Summaries)
                Call AssignObjectOrder(bp)
                Call AxisUtil.InitializeIndex(0, ObjectCount, ObjectIndex)

                ' The loop covers 0 through NumOrderDisplayed inclusive and checks for
                ' cancellation before each object. Order values with no matching case draw
                ' nothing.
                For OrderIndex = 0 To bp.NumOrderDisplayed
                    If Worker.CancellationPending Then
                        Exit Sub
                    End If
                    OrderVal = bp.SubOrder(OrderIndex)
                    Select Case OrderVal
                        ' Titles use the fixed slot numbers, so their positions do not follow
                        ' orientation.
                        Case 0
                            Call PlotWriter2.DrawHorizontalLabel(bp.Meta.AxisLoc(aVert1), bp.Meta.AxisLoc(aVert2), bp.Meta.iPlot(aVert1), bp.Meta.iPlot(aVert2), bp.Meta.Title1(aHort1), aHort1, bp.Labs.Title1(aHort1), g)
                            Call PlotWriter2.DrawHorizontalLabel(bp.Meta.AxisLoc(aVert1), bp.Meta.AxisLoc(aVert2), bp.Meta.iPlot(aVert1), bp.Meta.iPlot(aVert2), bp.Meta.Title2(aHort1), aHort1, bp.Labs.Title2(aHort1), g)
                            Call PlotWriter2.DrawHorizontalLabel(bp.Meta.AxisLoc(aVert1), bp.Meta.AxisLoc(aVert2), bp.Meta.iPlot(aVert1), bp.Meta.iPlot(aVert2), bp.Meta.Title1(aHortHi), aHortHi, bp.Labs.Title1(aHortHi), g)
                            Call PlotWriter2.DrawHorizontalLabel(bp.Meta.AxisLoc(aVert1), bp.Meta.AxisLoc(aVert2), bp.Meta.iPlot(aVert1), bp.Meta.iPlot(aVert2), bp.Meta.Title2(aHortHi), aHortHi, bp.Labs.Title2(aHortHi), g)
                            Call PlotWriter2.DrawVerticalLabel(bp.Meta.Title1(aVert1), bp.Meta.AxisLoc(aHort1), bp.Meta.AxisLoc(aHortHi), aVert1, bp.Labs.Title1(aVert1), g)
                            Call PlotWriter2.DrawVerticalLabel(bp.Meta.Title2(aVert1), bp.Meta.AxisLoc(aHort1), bp.Meta.AxisLoc(aHortHi), aVert1, bp.Labs.Title2(aVert1), g)
                            Call PlotWriter2.DrawVerticalLabel(bp.Meta.Title1(aVert2), bp.Meta.AxisLoc(aHort1), bp.Meta.AxisLoc(aHortHi), aVert2, bp.Labs.Title1(aVert2), g)
                            Call PlotWriter2.DrawVerticalLabel(bp.Meta.Title2(aVert2), bp.Meta.AxisLoc(aHort1), bp.Meta.AxisLoc(aHortHi), aVert2, bp.Labs.Title2(aVert2), g)
                        ' Axis labels are placed at the fixed label locations but take their text
                        ' from the axis in each orientation-dependent role.
                        Case 1
                            Call PlotWriter2.DrawHorizontalLabel(bp.Meta.AxisLoc(aVert1), bp.Meta.AxisLoc(aVert2), bp.Meta.AxisLoc(aVert1), bp.Meta.AxisLoc(aVert2), bp.Meta.AxisLabelLoc(aHort1), bp.Meta.HiHort, bp.Axis(bp.Meta.HiHort).Label, g)
                            Call PlotWriter2.DrawHorizontalLabel(bp.Meta.AxisLoc(aVert1), bp.Meta.AxisLoc(aVert2), bp.Meta.AxisLoc(aVert1), bp.Meta.AxisLoc(aVert2), bp.Meta.AxisLabelLoc(aHortHi), bp.Meta.LoHort, bp.Axis(bp.Meta.LoHort).Label, g)
                            Call PlotWriter2.DrawVerticalLabel(bp.Meta.AxisLabelLoc(aVert1), bp.Meta.AxisLoc(aHort1), bp.Meta.AxisLoc(aHortHi), bp.Meta.LoVert, bp.Axis(bp.Meta.LoVert).Label, g)
                            Call PlotWriter2.DrawVerticalLabel(bp.Meta.AxisLabelLoc(aVert2), bp.Meta.AxisLoc(aHort1), bp.Meta.AxisLoc(aHortHi), bp.Meta.HiVert, bp.Axis(bp.Meta.HiVert).Label, g)
                        ' Only one horizontal grid is drawn: LoHort's grid is used only when
                        ' HiHort has neither a major nor a minor grid. Extra lines of kind 0 are
                        ' drawn in this step.
                        Case 2
                            ShowHortGrid = False
                            If bp.Axis(bp.Meta.HiHort).GridMajor.Active <> 0 Then ShowHortGrid = True
                            If bp.Axis(bp.Meta.HiHort).GridMinor.Active <> 0 Then ShowHortGrid = True
                            If ShowHortGrid Then Call PlotShapeDrawer.DrawAxis(2, bp.Axis(bp.Meta.HiHort), bp.Meta, g)
                            If Not ShowHortGrid Then
                                If bp.Axis(bp.Meta.LoHort).GridMajor.Active <> 0 Then ShowHortGrid = True
                                If bp.Axis(bp.Meta.LoHort).GridMinor.Active <> 0 Then ShowHortGrid = True
                                If ShowHortGrid Then Call PlotShapeDrawer.DrawAxis(2, bp.Axis(bp.Meta.LoHort), bp.Meta, g)
                            End If
                            Call LineStyles.DrawExtraLines(0, bp.Meta, bp.NumExtraLines, bp.ExtraLines, bp.ExtraLineAddEnds, bp.Axis(bp.Meta.LoVert), bp.Axis(bp.Meta.HiHort), g)
                        ' The vertical grid works the same way, preferring LoVert over HiVert, and
                        ' draws the kind 1 extra lines.
                        Case 3
                            ShowVertGrid = False
                            If bp.Axis(bp.Meta.LoVert).GridMajor.Active <> 0 Then ShowVertGrid = True
                            If bp.Axis(bp.Meta.LoVert).GridMinor.Active <> 0 Then ShowVertGrid = True
                            If ShowVertGrid Then Call PlotShapeDrawer.DrawAxis(3, bp.Axis(bp.Meta.LoVert), bp.Meta, g)
                            If Not ShowVertGrid Then
                                If bp.Axis(bp.Meta.HiVert).GridMajor.Active <> 0 Then ShowVertGrid = True
                                If bp.Axis(bp.Meta.HiVert).GridMinor.Active <> 0 Then ShowVertGrid = True
                                If ShowVertGrid Then Call PlotShapeDrawer.DrawAxis(3, bp.Axis(bp.Meta.HiVert), bp.Meta, g)
                            End If
                            Call LineStyles.DrawExtraLines(1, bp.Meta, bp.NumExtraLines, bp.ExtraLines, bp.ExtraLineAddEnds, bp.Axis(bp.Meta.LoVert), bp.Axis(bp.Meta.HiHort), g)
                        Case 4
                            ' An axis line is drawn only when Line.Active equals exactly 1.
                            If bp.Axis(bp.Meta.HiHort).Line.Active = 1 Then Call PlotShapeDrawer.DrawAxis(4, bp.Axis(bp.Meta.HiHort), bp.Meta, g)
                            If bp.Axis(bp.Meta.LoHort).Line.Active = 1 Then Call PlotShapeDrawer.DrawAxis(4, bp.Axis(bp.Meta.LoHort), bp.Meta, g)
                        ' Horizontal tick labels are reversed only when ReverseGroupAxisOrder is
                        ' set and the orientation is 0, where the group axes are horizontal.
                        Case 5
                            If bp.ReverseGroupAxisOrder <> 0 Then
                                ReverseHort = (bp.PD.Orientation = 0)
                            Else
                                ReverseHort = False
                            End If
                            If bp.Axis(bp.Meta.HiHort).Ref.Active <> 0 Then Call PlotMath.DrawTickLabels(bp.Axis(bp.Meta.HiHort), g, ReverseHort)
                            If bp.Axis(bp.Meta.LoHort).Ref.Active <> 0 Then Call PlotMath.DrawTickLabels(bp.Axis(bp.Meta.LoHort), g, ReverseHort)
                        ' Tick marks are tested per axis, so both horizontal axes can show ticks.
                        Case 6
                            ShowHortTicks = False
                            If bp.Axis(bp.Meta.HiHort).TickMajor.Active <> 0 Then ShowHortTicks = True
                            If bp.Axis(bp.Meta.HiHort).TickMinor.Active <> 0 Then ShowHortTicks = True
                            If ShowHortTicks Then Call PlotShapeDrawer.DrawAxis(6, bp.Axis(bp.Meta.HiHort), bp.Meta, g)
                            ShowHortTicks = False
                            If bp.Axis(bp.Meta.LoHort).TickMajor.Active <> 0 Then ShowHortTicks = True
                            If bp.Axis(bp.Meta.LoHort).TickMinor.Active <> 0 Then ShowHortTicks = True
                            If ShowHortTicks Then Call PlotShapeDrawer.DrawAxis(6, bp.Axis(bp.Meta.LoHort), bp.Meta, g)
                        Case 7
                            If bp.Axis(bp.Meta.LoVert).Line.Active = 1 Then Call PlotShapeDrawer.DrawAxis(7, bp.Axis(bp.Meta.LoVert), bp.Meta, g)
                            If bp.Axis(bp.Meta.HiVert).Line.Active = 1 Then Call PlotShapeDrawer.DrawAxis(7, bp.Axis(bp.Meta.HiVert), bp.Meta, g)
                        ' In orientation 1 the vertical tick labels are reversed by default, and
                        ' ReverseGroupAxisOrder turns that off. In orientation 0 they are never
                        ' reversed.
                        Case 8
                            If bp.ReverseGroupAxisOrder <> 0 Then
                                ReverseVert = False
                            Else
                                ReverseVert = (bp.PD.Orientation = 1)
                            End If
                            If bp.Axis(bp.Meta.LoVert).Ref.Active <> 0 Then Call PlotMath.DrawTickLabels(bp.Axis(bp.Meta.LoVert), g, ReverseVert)
                            If bp.Axis(bp.Meta.HiVert).Ref.Active <> 0 Then Call PlotMath.DrawTickLabels(bp.Axis(bp.Meta.HiVert), g, ReverseVert)
                        Case 9
                            ShowVertTicks = False
                            If bp.Axis(bp.Meta.LoVert).TickMajor.Active <> 0 Then ShowVertTicks = True
                            If bp.Axis(bp.Meta.LoVert).TickMinor.Active <> 0 Then ShowVertTicks = True
                            If ShowVertTicks Then Call PlotShapeDrawer.DrawAxis(9, bp.Axis(bp.Meta.LoVert), bp.Meta, g)
                            ShowVertTicks = False
                            If bp.Axis(bp.Meta.HiVert).TickMajor.Active <> 0 Then ShowVertTicks = True
                            If bp.Axis(bp.Meta.HiVert).TickMinor.Active <> 0 Then ShowVertTicks = True
                            If ShowVertTicks Then Call PlotShapeDrawer.DrawAxis(9, bp.Axis(bp.Meta.HiVert), bp.Meta, g)
                        ' Codes 10, 11, 12, 14 and 15 call DrawBoxElements unconditionally, while
                        ' 13, 16 and 17 call it only when their options are on.
                        Case 10
                            Call DrawBoxElements(10, bp, YVals, YOrder, GroupStart, BoxLabels, DensityTrace, DensityPoints, Summaries, g)
                        Case 11
                            Call DrawBoxElements(11, bp, YVals, YOrder, GroupStart, BoxLabels, DensityTrace, DensityPoints, Summaries, g)
                        Case 12
                            Call DrawBoxElements(12, bp, YVals, YOrder, GroupStart, BoxLabels, DensityTrace, DensityPoints, Summaries, g)
                        Case 15
                            Call DrawBoxElements(15, bp, YVals, YOrder, GroupStart, BoxLabels, DensityTrace, DensityPoints, Summaries, g)
                        Case 14
                            Call DrawBoxElements(14, bp, YVals, YOrder, GroupStart, BoxLabels, DensityTrace, DensityPoints, Summaries, g)
                        ' Connecting lines are drawn if any one of the eight within, between, 50
                        ' or means options is nonzero.
                        Case 16
                            ShowConnect = 0
                            If bp.Box.Side(0).ShowConnectWithin <> 0 Then ShowConnect = 1
                            If bp.Box.Side(1).ShowConnectWithin <> 0 Then ShowConnect = 1
                            If bp.Box.Side(0).ShowConnectBetween <> 0 Then ShowConnect = 1
                            If bp.Box.Side(1).ShowConnectBetween <> 0 Then ShowConnect = 1
                            If bp.Box.ShowConnectBetween50 <> 0 Then ShowConnect = 1
                            If bp.Box.ShowConnectWithin50 <> 0 Then ShowConnect = 1
                            If bp.Box.ShowConnectBetweenMeans <> 0 Then ShowConnect = 1
                            If bp.Box.ShowConnectWithinMeans <> 0 Then ShowConnect = 1
                            If ShowConnect <> 0 Then Call DrawBoxElements(16, bp, YVals, YOrder, GroupStart, BoxLabels, DensityTrace, DensityPoints, Summaries, g)
                        Case 17
                            ' Extensions are drawn when either side's box extension or the median
                            ' extension is enabled.
                            If bp.Box.Side(0).ShowBoxExtensions Or bp.Box.Side(1).ShowBoxExtensions Or bp.Box.ShowMedianExtension Then
                                Call DrawBoxElements(17, bp, YVals, YOrder, GroupStart, BoxLabels, DensityTrace, DensityPoints, Summaries, g)
                            End If
                        Case 13
                            'ADD DOT PLOT
                            If bp.Box.ShowDotPlot <> 0 Then Call DrawBoxElements(13, bp, YVals, YOrder, GroupStart, BoxLabels, DensityTrace, DensityPoints, Summaries, g)
                        Case 18
                            ' Lines, extra symbols, comments and the legend are drawn only when
                            ' they have content or are switched on.
                            If bp.NumLines > 0 Then Call PlotShapeDrawer.DrawActiveLines(bp.Meta.Rotated, bp.NumLines, bp.Line, bp.Meta, bp.Axis(bp.Meta.LoVert), bp.Axis(bp.Meta.HiHort), g)
                        Case 19
                            If bp.ExtraSymbols.NumRefs > 0 Then Call DrawExtraSymbols(bp, g)
                        Case 20
                            For z = 1 To bp.Labs.NumComments
                                Call PlotShapeDrawer.DrawComment(bp.Meta.Rotated, bp.Labs.Comments(z), bp.Axis(bp.Meta.LoVert), bp.Axis(bp.Meta.LoHort), bp.Meta, g)
                            Next z
                        Case 21
                            If bp.Legend.ShowLegend <> 0 Then Call DrawLegend(bp, g)
                    End Select
                Next OrderIndex

#End Region
            End Using
        End Using

#Region " Finalize Labels"

        ' Labels are restored after the Using blocks end, so the metafile is already disposed by
        ' the time they return to their pre-layout state.
        Call PlotWriter2.RestoreLabel(bp.Axis(bp.Meta.HiGrp).Label)
        Call PlotWriter2.RestoreLabel(bp.Axis(bp.Meta.LoGrp).Label)
        Call PlotWriter2.RestoreLabel(bp.Axis(bp.Meta.LoNum).Label)
        Call PlotWriter2.RestoreLabel(bp.Axis(bp.Meta.HiNum).Label)
        Call PlotWriter2.RestoreLabel(bp.Labs.Title1(aHort1))
        Call PlotWriter2.RestoreLabel(bp.Labs.Title2(aHort1))
        Call PlotWriter2.RestoreLabel(bp.Labs.Title1(aHortHi))
        Call PlotWriter2.RestoreLabel(bp.Labs.Title2(aHortHi))
        Call PlotWriter2.RestoreLabel(bp.Labs.Title1(aVert1))
        Call PlotWriter2.RestoreLabel(bp.Labs.Title2(aVert1))
        Call PlotWriter2.RestoreLabel(bp.Labs.Title1(aVert2))
        Call PlotWriter2.RestoreLabel(bp.Labs.Title2(aVert2))
        For z = 1 To bp.Labs.NumComments
            Call PlotWriter2.RestoreLabel(bp.Labs.Comments(z))
        Next z
        Call PlotWriter2.RestoreLabel(bp.Legend.Label)
        Call PlotWriter2.RestoreLabel(bp.Legend.Label2)

#End Region
    End Sub



End Module
End Namespace
