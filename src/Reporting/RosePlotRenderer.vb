' Renders a rose plot into a metafile and can also generate sample input rows for it. PlotRose
' drives the work: it validates rows into a 1-based point array, sets ranges on the four paired
' axes, substitutes and measures labels, lays out the legend and frame, stores world-to-pixel
' intercepts and slopes on the axes, then walks the plot's drawing order, calls the Draw routines
' layer by layer, and restores the labels afterwards. The Draw routines read that shared state.
' They centre the rose on world point (50, 50), converted through axis 2 for X and axis 0 for Y,
' and they size radii with ComputeScaleFactor of the data area. Data angles come from each point's
' Y and are wrapped into 0..360. They are then either binned around the circle or stacked by
' distinct angle, and the remaining helpers turn angles and radii into screen points, labels and
' rounded scale limits.
Namespace Reporting

    Partial Module RosePlotRenderer

        ''' <summary>
        ''' Fills plotIn with NumGroups × NumPointsPerGroup synthetic rows so a rose can be drawn
        ''' without real data. Rows are numbered 1..NumRows in one run across all groups; slot 0 of
        ''' XYData and of GroupName is allocated by ReDim but never written. Each group gets a name
        ''' made of a table string followed by its number. Every row gets X = 0, and Y is either
        ''' random within the Y limits (Custom) or a deterministic ramp. PlotRose later reads the
        ''' rows by these same 1-based indices.
        ''' </summary>
        Public Sub GeneratePlotData(ByRef limits As ScatterPlots.DataLimitsType, ByRef plotIn As ScatterPlots.RosePlotInType)
            Dim pointCounter As Integer
            Dim labels As ScatterPlots.LabelSubstitutesType
            Dim rowIndex, xIntsOnly, yIntsOnly, firstRow, group, point As Integer
            Dim xMin, xMax, yMin, yMax As Double

            ' The substitutes are reset before they are cloned, so SPL.Labels receives the reset
            ' set. PlotRose later passes SPL to SubstituteLabelText for every axis label, title,
            ' comment and legend label.
            labels.Reset()

            plotIn.SPL.Labels = DirectCast(labels.Clone(), ScatterPlots.LabelSubstitutesType)

            plotIn.SPL.NumGroups = limits.NumGroups
            ' NumRows is the product of the group count and the points per group. For 3 groups of
            ' 4 points it is 12, and XYData is redimensioned to upper bound 12 so that rows 1..12
            ' exist.
            plotIn.SPL.NumRows = limits.NumGroups * limits.NumPointsPerGroup
            ReDim plotIn.XYData(plotIn.SPL.NumRows)

            pointCounter = 0

            xMin = limits.XMin
            xMax = limits.XMax
            yMin = limits.YMin
            yMax = limits.YMax
            xIntsOnly = limits.XIntsOnly
            yIntsOnly = limits.YIntsOnly

            ' GroupName is sized to the group count and filled from index 1, matching the group
            ' numbers written into each row's Group field.
            ReDim plotIn.SPL.GroupName(limits.NumGroups)

            ' rowIndex keeps counting across groups instead of restarting for each one. It is both
            ' the running row number into XYData and a factor in the non-custom Y formula below.
            rowIndex = 0
            For group = 1 To limits.NumGroups
                ' The name is a table string followed by the group number as text, so groups 1, 2
                ' and 3 share the same prefix and differ only in the digit.
                plotIn.SPL.GroupName(group) = StringTable.GetString(60665) & group.ToString()

                For point = 1 To limits.NumPointsPerGroup
                    rowIndex = rowIndex + 1

                    If point = 1 Then firstRow = rowIndex

                    With plotIn.XYData(rowIndex)
                        .Group = group

                        If limits.Custom Then
                            ' With Custom limits, Y is drawn between the stored Y limits. The
                            ' integer-only setting is passed as the Boolean result of testing the
                            ' limit's flag against zero.
                            .Y = AxisUtil.RandomBetween(yMin, yMax, yIntsOnly <> 0)
                        Else
                            ' Without Custom limits, Y grows with both the group number and the
                            ' running row index and is scaled by the total row count. With 2
                            ' groups of 3 points (6 rows), group 1 row 2 gives 1 × 2 × 567 / 6 =
                            ' 189, and group 2 row 5 gives 2 × 5 × 567 / 6 = 945. VB's / operator
                            ' yields a Double, so the quotient is not truncated.
                            .Y = (group * rowIndex * 567) / (limits.NumGroups * limits.NumPointsPerGroup)
                        End If

                        ' X is 0 on every generated row. PlotRose checks X against axis 3's plot
                        ' range, but the rose drawing routines take each point's angle from Y, not
                        ' from X.
                        .X = 0
                    End With
                Next
            Next
        End Sub

        ''' <summary>
        ''' Builds the whole rose into the metafile named by SPL.MetaFileName. The stages run in
        ''' this order: pair and prepare the axes, validate data to set axis ranges, substitute
        ''' labels, format and measure the axes, size the legend, compute the layout, draw the
        ''' backgrounds, store the world-to-pixel mappings on each axis, and finally draw the layers
        ''' in plot.Order sequence. The worker is polled between stages and inside long loops, and a
        ''' pending cancellation returns at once. plot is passed ByRef because its axes, legend,
        ''' Meta and PD fields are written here and read by the drawing routines.
        ''' </summary>
        Public Sub PlotRose(ByRef plotIn As ScatterPlots.RosePlotInType, ByRef plot As ScatterPlots.RosePlotType, ByRef worker As System.ComponentModel.BackgroundWorker)
            Dim order() As Integer
            Dim orderCount As Integer
            Dim xValid As Boolean
            Dim xValue As Double
            Dim yValid As Boolean
            Dim yValue As Double
            Dim commentIndex As Integer

            plot.Meta.SetOrientation(plot.PD.Orientation)

            plot.PD.SetDefaults()

            ' Any file already at that path is deleted before a new metafile is created under the
            ' same name, so a render never builds on the previous output.
            If FileHelper.FileExists(plotIn.SPL.MetaFileName) Then FileHelper.DeleteFile(plotIn.SPL.MetaFileName)
            plot.MFName = plotIn.SPL.MetaFileName

            Using mf As System.Drawing.Imaging.Metafile = AxisUtil.NewMetafile(plot.MFName)

                ' If no metafile could be created, the method returns before any label is
                ' substituted, so there is nothing to restore.
                If IsNothing(mf) Then
                    Exit Sub
                End If

                ' All drawing goes through this Graphics over the metafile. Disposing it at the
                ' end of its Using block ends recording, and that happens before the metafile
                ' itself is disposed.
                Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(mf)
                    gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
                    gr.TextRenderingHint = CType(ReportSettings.TextRenderingQuality, System.Drawing.Text.TextRenderingHint)

                    'initialize the axes first
                    AxisUtil.PairAxes(plot.Axis(2), plot.Axis(0))
                    ' PairAxes links axis 2 with axis 0 and axis 3 with axis 1. Separately, axes 2
                    ' and 3 both receive the X range and mapping, and axes 0 and 1 both receive
                    ' the Y range and mapping, further down.
                    AxisUtil.PairAxes(plot.Axis(3), plot.Axis(1))
                    AxisDrawer.PrepareAxis(2, plot.Axis(2))
                    AxisDrawer.PrepareAxis(3, plot.Axis(3))
                    AxisDrawer.PrepareAxis(0, plot.Axis(0))
                    AxisDrawer.PrepareAxis(1, plot.Axis(1))

                    plot.PD.NumGroups = plotIn.SPL.NumGroups

                    Dim axisText As String
                    Dim group, lastGroup As Integer

                    ' Legend text is set only for the first LegendGroupLimit groups. When there
                    ' are more groups than that, the last named entry also gets a table string
                    ' appended. For example, with a limit of 10 and 14 groups, groups 1..10 are
                    ' named and group 10 carries the suffix.
                    lastGroup = MathHelper.Min(ReportSettings.LegendGroupLimit, plot.PD.NumGroups)
                    For group = 1 To lastGroup
                        plot.Symbols.Group(group).Text = plotIn.SPL.GroupName(group)

                        If plot.PD.NumGroups > ReportSettings.LegendGroupLimit Then
                            If group = ReportSettings.LegendGroupLimit Then plot.Symbols.Group(group).Text = plot.Symbols.Group(group).Text & StringTable.GetString(433444)
                        End If
                    Next

                    '********************************************************************
                    'check the data here
                    Dim points() As ScatterPlots.PlotArrayType
                    Dim pointCount, xScale, yScale, row As Integer
                    Dim xMinPlot, xMaxPlot, yMinPlot, yMaxPlot As Double
                    Dim xMin, xMax, yMin, yMax As Double

                    pointCount = 0

                    ' points is 1-based like XYData and is sized to the full row count. Only the
                    ' first pointCount slots are filled, with rows that pass validation, and the
                    ' array is trimmed to that count once the ranges are known.
                    ReDim points(plotIn.SPL.NumRows)

                    ' The scale types come from axes 2 and 0, while the X plot limits come from
                    ' axis 3 and the Y limits from axis 0.
                    xScale = plot.Axis(2).Scale
                    yScale = plot.Axis(0).Scale

                    xMinPlot = plot.Axis(3).Ref.MinPlot
                    yMinPlot = plot.Axis(0).Ref.MinPlot
                    xMaxPlot = plot.Axis(3).Ref.MaxPlot
                    yMaxPlot = plot.Axis(0).Ref.MaxPlot

                    ' Minimum and maximum start at opposite extremes, so the first valid point
                    ' replaces both of them. If no row is valid they are replaced further down.
                    xMin = 1.0E+308
                    xMax = -1.0E+308

                    yMin = 1.0E+308
                    yMax = -1.0E+308

                    For row = 1 To plotIn.SPL.NumRows
                        With plotIn.XYData(row)
                            ' X is checked against axis 3's plot range, but Y is checked against
                            ' the whole Double range, so Y cannot fail on range alone. The checked
                            ' values and validity flags come back through the ByRef arguments.
                            PlotWriter2.CheckAxisValue(.X, xScale, xMinPlot, xMaxPlot, xValue, xValid)
                            PlotWriter2.CheckAxisValue(.Y, yScale, -1.0E+308, 1.0E+308, yValue, yValid)
                        End With

                        ' A row is kept only when both coordinates pass. Its group number is
                        ' copied unchanged, and the running extremes are widened to include it.
                        If yValid And xValid Then
                            pointCount = pointCount + 1
                            With points(pointCount)
                                .X = xValue
                                .Y = yValue
                                .Group = plotIn.XYData(row).Group
                            End With

                            If xValue > xMax Then xMax = xValue
                            If xValue < xMin Then xMin = xValue

                            If yValue > yMax Then yMax = yValue
                            If yValue < yMin Then yMin = yValue
                        End If
                    Next

                    ' With no valid row, each range falls back to the last checked value with a
                    ' width of 1, so the axes still receive a non-empty range. With zero rows,
                    ' xValue and yValue are never assigned and stay 0, giving 0..1 on both axes.
                    If pointCount = 0 Then 'no valid rows, so use the last values
                        xMin = xValue : xMax = xValue + 1.0
                        yMin = yValue : yMax = yValue + 1.0
                    End If

                    ' Both axes of each pair get the same data extremes, so the second axis of a
                    ' pair scales exactly like the first.
                    plot.Axis(2).Ref.DataMax = xMax
                    plot.Axis(2).Ref.DataMin = xMin

                    plot.Axis(3).Ref.DataMax = xMax
                    plot.Axis(3).Ref.DataMin = xMin

                    plot.Axis(0).Ref.DataMax = yMax
                    plot.Axis(0).Ref.DataMin = yMin

                    plot.Axis(1).Ref.DataMax = yMax
                    plot.Axis(1).Ref.DataMin = yMin

                    ' Exit Sub here leaves through both Using blocks, which still dispose the
                    ' Graphics and the metafile.
                    If worker.CancellationPending Then Exit Sub

                    '********************************************************************
                    'free memory not in use

                    ReDim Preserve points(pointCount)

                    '********************************************************************
                    'set up plot and scaling parms

                    AxisDrawer.InitializeRosePlot(plot)

                    ' PD.N is the count of valid points. DrawDataSymbols, DrawMeanMarks and
                    ' DrawInteriorBins loop over points 1..PD.N, so they never see rejected rows.
                    plot.PD.N = pointCount
                    ' Each axis's scale type is stored under the PD index for its coordinate, from
                    ' axis 2 for X and axis 0 for Y.
                    plot.PD.LogScale(plot.PD.iX) = plot.Axis(2).Scale
                    plot.PD.LogScale(plot.PD.iY) = plot.Axis(0).Scale

                    ' Each pair gets the validated extremes of its coordinate: axes 2 and 3 get
                    ' the X extremes, axes 0 and 1 the Y extremes.
                    AxisUtil.SetAxisPairRange(plot.Axis(2), plot.Axis(3), xMin, xMax)
                    AxisUtil.SetAxisPairRange(plot.Axis(0), plot.Axis(1), yMin, yMax)

                    'load up the labels
                    PlotWriter2.SubstituteLabelText(plot.Axis(2).Label, plotIn.SPL)
                    ' Every axis label, title, comment and legend label is substituted against SPL
                    ' before the measurements, so sizes are taken from the final text. The same
                    ' set is restored after the metafile is closed, so a label added to one list
                    ' must be added to the other as well.
                    PlotWriter2.SubstituteLabelText(plot.Axis(3).Label, plotIn.SPL)

                    PlotWriter2.SubstituteLabelText(plot.Axis(0).Label, plotIn.SPL)
                    PlotWriter2.SubstituteLabelText(plot.Axis(1).Label, plotIn.SPL)

                    PlotWriter2.SubstituteLabelText(plot.Labs.Title1(2), plotIn.SPL)
                    PlotWriter2.SubstituteLabelText(plot.Labs.Title2(2), plotIn.SPL)
                    PlotWriter2.SubstituteLabelText(plot.Labs.Title1(3), plotIn.SPL)
                    PlotWriter2.SubstituteLabelText(plot.Labs.Title2(3), plotIn.SPL)

                    PlotWriter2.SubstituteLabelText(plot.Labs.Title1(0), plotIn.SPL)
                    PlotWriter2.SubstituteLabelText(plot.Labs.Title2(0), plotIn.SPL)
                    PlotWriter2.SubstituteLabelText(plot.Labs.Title1(1), plotIn.SPL)
                    PlotWriter2.SubstituteLabelText(plot.Labs.Title2(1), plotIn.SPL)

                    Dim comment As Integer
                    For comment = 1 To plot.Labs.NumComments
                        PlotWriter2.SubstituteLabelText(plot.Labs.Comments(comment), plotIn.SPL)
                    Next

                    PlotWriter2.SubstituteLabelText(plot.Legend.Label, plotIn.SPL)
                    PlotWriter2.SubstituteLabelText(plot.Legend.Label2, plotIn.SPL)

                    If worker.CancellationPending Then
                        Exit Sub
                    End If

                    '********************************************************************
                    'scale all the axes here

                    PlotWriter2.FormatAxis(plot.Axis(0))
                    ' The axes are formatted before their Minimum and Maximum are copied into
                    ' Meta. Those formatted limits, not the raw data extremes, drive the pixel
                    ' mapping further down.
                    PlotWriter2.FormatAxis(plot.Axis(1))
                    PlotWriter2.FormatAxis(plot.Axis(2))
                    PlotWriter2.FormatAxis(plot.Axis(3))

                    'save off results in meta parms
                    plot.Meta.Max(plot.Meta.iX) = plot.Axis(2).Ref.Maximum
                    ' Meta takes its X limits from axis 2 and its Y limits from axis 0; axes 3 and
                    ' 1 are not read here.
                    plot.Meta.Min(plot.Meta.iX) = plot.Axis(2).Ref.Minimum

                    plot.Meta.Max(plot.Meta.iY) = plot.Axis(0).Ref.Maximum
                    plot.Meta.Min(plot.Meta.iY) = plot.Axis(0).Ref.Minimum

                    axisText = ""

                    AxisDrawer.MeasureAxisLabels(plot.Axis(0), axisText, gr)
                    AxisDrawer.MeasureAxisLabels(plot.Axis(1), axisText, gr)

                    AxisDrawer.MeasureAxisLabels(plot.Axis(3), axisText, gr)
                    AxisDrawer.MeasureAxisLabels(plot.Axis(2), axisText, gr)

                    AxisUtil.AddExtraLines(plot.NumExtraLines, plot.ExtraLines, plot.ExtraLineAddEnds, plot.GridLine1(0), plot.GridLine2(0), plot.GridLine1(1), plot.GridLine2(1))
                    '********************************************************************
                    'set up legend info

                    LegendDrawer.StartLegend(plot.PD.NumGroups, plot.Legend)

                    LegendDrawer.MeasureLegendTitle(1, plot.Legend, gr)

                    LegendDrawer.BuildRoseLegendEntries(1, plot, gr)

                    ' The legend entries are built in two passes. Between them the Entry array is
                    ' re-created with room for NumEntries plus 10. ReDim without Preserve discards
                    ' the earlier contents, so the second pass has to fill every entry it needs.
                    ReDim plot.Legend.Entry(plot.Legend.NumEntries + 10)

                    LegendDrawer.BuildRoseLegendEntries(2, plot, gr)

                    ' The legend is laid out within the data width and height before
                    ' ComputeRoseLayout places the plot.
                    LegendDrawer.LayOutLegend(plot.PD.DataWidth, plot.PD.DataHeight, plot.Legend)

                    If worker.CancellationPending Then
                        Exit Sub
                    End If

                    '********************************************************************
                    'set up meta parms

                    PlotMath.ComputeRoseLayout(plot, gr)

                    ' The inner rectangle is the axis box widened by Meta.iExtend. Left and right
                    ' use extends 0 and 1, while top uses extend 3 and bottom uses extend 2; the
                    ' drawing routines compute their rose box the same way.
                    Dim innerLeft, innerRight, innerTop, innerBottom As Integer

                    '********************************************************************
                    'draw background and frame here

                    If plot.PD.ShowBackgroundFill Then
                        ' The background fill and frame cover the whole output area, from (0, 0)
                        ' to Meta.RightEdge by Meta.Bottom. They are drawn before any layer, so
                        ' every later layer paints over them.
                        PlotShapeDrawer.FillArea(plot.PD.BackgroundTransparency, plot.PD.BackgroundFill, 0, plot.Meta.RightEdge, 0, plot.Meta.Bottom, gr)
                    End If

                    If plot.PD.ShowBackgroundFrame Then
                        PlotShapeDrawer.DrawFrameAtTransparency(plot.PD.BackgroundFrame.Group(0).Transparency, plot.PD.BackgroundFrame, 0, plot.Meta.RightEdge, 0, plot.Meta.Bottom, gr)
                    End If

                    innerLeft = plot.Meta.AxisLoc(0) - plot.Meta.iExtend(0)
                    innerRight = plot.Meta.AxisLoc(1) + plot.Meta.iExtend(1)
                    innerTop = plot.Meta.AxisLoc(2) - plot.Meta.iExtend(3)
                    innerBottom = plot.Meta.AxisLoc(3) + plot.Meta.iExtend(2)

                    If plot.PD.ShowInteriorFill Then
                        PlotShapeDrawer.FillArea(plot.PD.InteriorTransparency, plot.PD.InteriorFill, innerLeft, innerRight, innerTop, innerBottom, gr)
                    End If

                    '********************************************************************
                    'intercept and slope of axes map values to world coordinates

                    PlotMath.MapRangeToPixels(plot.Meta.Min(plot.Meta.iY), plot.Meta.Max(plot.Meta.iY), plot.Meta.AxisLoc(3), plot.Meta.AxisLoc(2), plot.Meta.Intercept(plot.Meta.iY), plot.Meta.Slope(plot.Meta.iY))
                    ' Each MapRangeToPixels call turns a world range and two pixel positions into
                    ' an intercept and slope. Y maps Min to AxisLoc(3) and Max to AxisLoc(2); X
                    ' maps Min to AxisLoc(0) and Max to AxisLoc(1). The results are copied onto
                    ' both axes of each pair because the later WorldToPixel calls read axis 2 for
                    ' X and axis 0 for Y.
                    PlotMath.MapRangeToPixels(plot.Meta.Min(plot.Meta.iX), plot.Meta.Max(plot.Meta.iX), plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1), plot.Meta.Intercept(plot.Meta.iX), plot.Meta.Slope(plot.Meta.iX))

                    plot.Axis(3).Intercept = plot.Meta.Intercept(plot.Meta.iX)
                    plot.Axis(3).Slope = plot.Meta.Slope(plot.Meta.iX)

                    plot.Axis(2).Intercept = plot.Meta.Intercept(plot.Meta.iX)
                    plot.Axis(2).Slope = plot.Meta.Slope(plot.Meta.iX)

                    plot.Axis(0).Intercept = plot.Meta.Intercept(plot.Meta.iY)
                    plot.Axis(0).Slope = plot.Meta.Slope(plot.Meta.iY)

                    plot.Axis(1).Intercept = plot.Meta.Intercept(plot.Meta.iY)
                    plot.Axis(1).Slope = plot.Meta.Slope(plot.Meta.iY)

                    '********************************************************************
                    'draw all axes here

                    If worker.CancellationPending Then
                        Exit Sub
                    End If

                    ' All four axes are drawn with part -1 after the mapping is set, and before
                    ' any layer in the drawing order.
                    PlotShapeDrawer.DrawAxisPart(-1, plot.Axis(0), plot.Meta, gr)
                    PlotShapeDrawer.DrawAxisPart(-1, plot.Axis(1), plot.Meta, gr)
                    PlotShapeDrawer.DrawAxisPart(-1, plot.Axis(2), plot.Meta, gr)
                    PlotShapeDrawer.DrawAxisPart(-1, plot.Axis(3), plot.Meta, gr)

                    Dim orderStep, drawItem, commentLine As Integer

                    ' InitOrderIndices builds the identity table 0..15, so plot.Order(orderStep)
                    ' itself selects the layer. Every plot.Order entry from 0 to NumOrder must
                    ' therefore lie in 0..15. Layers that come later in the order paint over
                    ' earlier ones.
                    InitOrderIndices(orderCount, order)
                    For orderStep = 0 To plot.NumOrder
                        If worker.CancellationPending Then
                            Exit Sub
                        End If

                        ' The drawItem codes are: 0 titles, 1 data symbols, 2 user lines, 3 extra
                        ' symbols, 4 comments, 5 legend, 6 reference circle, 7 interior objects, 8
                        ' magnitude circles, 9 radial axes, 10 magnitude labels, 11 mean lines, 12
                        ' mean symbols, 13 reference labels, 14 major ticks and 15 minor ticks. A
                        ' code not listed draws nothing.
                        drawItem = order(plot.Order(orderStep))

                        Select Case drawItem
                            Case 5
                                '***********************************************************************
                                'draw legend here
                                If plot.Legend.ShowLegend = 0 Then Continue For

                                LegendDrawer.DrawRoseLegend(plot, gr)

                            Case 2
                                '***********************************************************************
                                'draw active lines here

                                If plot.NumLines <= 0 Then Continue For

                                Call PlotShapeDrawer.DrawUserLines(False, plot.NumLines, plot.Line, plot.Meta,
                                                                                        plot.Axis(0), plot.Axis(2), gr)

                            Case 3
                                '********************************************************************
                                'mark extra symbols
                                If plot.ExtraSymbols.NumRefs <= 0 Then Continue For
                                DrawExtraSymbols(plot, gr)

                            Case 1
                                '***********************************************************************
                                'draw symbols here
                                If plot.Symbols.ShowSymbols <> 1 Then Continue For

                                ' Codes 11 and 12 share DrawMeanMarks, and codes 7 and 10 share
                                ' DrawInteriorBins. The code is passed on as drawItem, and each
                                ' routine draws only the part that matches it.
                                Call DrawDataSymbols(drawItem, points, plot, gr, worker)

                            Case 12
                                '***********************************************************************
                                'mean symbols
                                If plot.ShowMeanSymbols <> 1 Then Continue For

                                Call DrawMeanMarks(drawItem, points, plot, gr, worker)

                            Case 11
                                '***********************************************************************
                                'mean lines
                                If plot.ShowMeanLines <> 1 Then Continue For

                                Call DrawMeanMarks(drawItem, points, plot, gr, worker)

                            Case 7
                                '***********************************************************************
                                'interior objects
                                If plot.InteriorObjects = 0 Then Continue For

                                ' DrawInteriorBins bins the data again on each call, so codes 7
                                ' and 10 each repeat the binning but arrive at the same scale.
                                Call DrawInteriorBins(drawItem, points, plot, gr, worker)

                            Case 10
                                '***********************************************************************
                                'magnitude labels
                                If plot.ShowMagnitudeLabels <> 1 Then Continue For

                                Call DrawInteriorBins(drawItem, points, plot, gr, worker)

                            ' Titles at indices 2 and 3 run horizontally across
                            ' AxisLoc(0)..AxisLoc(1). Titles at indices 0 and 1 are written
                            ' vertically along AxisLoc(2)..AxisLoc(3). Each position has a first
                            ' and a second title line.
                            Case 0
                                '***********************************************************************
                                'draw main titles here

                                PlotWriter2.WriteHorizontalTitle(plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1), plot.Meta.iPlot(0), plot.Meta.iPlot(1), plot.Meta.Title1(2), 2, plot.Labs.Title1(2), gr)
                                PlotWriter2.WriteHorizontalTitle(plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1), plot.Meta.iPlot(0), plot.Meta.iPlot(1), plot.Meta.Title2(2), 2, plot.Labs.Title2(2), gr)

                                PlotWriter2.WriteHorizontalTitle(plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1), plot.Meta.iPlot(0), plot.Meta.iPlot(1), plot.Meta.Title1(3), 3, plot.Labs.Title1(3), gr)
                                PlotWriter2.WriteHorizontalTitle(plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1), plot.Meta.iPlot(0), plot.Meta.iPlot(1), plot.Meta.Title2(3), 3, plot.Labs.Title2(3), gr)

                                PlotWriter2.WriteVerticalTitle(plot.Meta.Title1(0), plot.Meta.AxisLoc(2), plot.Meta.AxisLoc(3), 0, plot.Labs.Title1(0), gr)
                                PlotWriter2.WriteVerticalTitle(plot.Meta.Title2(0), plot.Meta.AxisLoc(2), plot.Meta.AxisLoc(3), 0, plot.Labs.Title2(0), gr)

                                PlotWriter2.WriteVerticalTitle(plot.Meta.Title1(1), plot.Meta.AxisLoc(2), plot.Meta.AxisLoc(3), 1, plot.Labs.Title1(1), gr)
                                PlotWriter2.WriteVerticalTitle(plot.Meta.Title2(1), plot.Meta.AxisLoc(2), plot.Meta.AxisLoc(3), 1, plot.Labs.Title2(1), gr)

                            Case 4
                                '***********************************************************************
                                'comments
                                For commentLine = 1 To plot.Labs.NumComments
                                    ' Each comment is placed using axes 0 and 3 together with the
                                    ' Meta layout.
                                    PlotShapeDrawer.WriteComment(False, plot.Labs.Comments(commentLine), plot.Axis(0), plot.Axis(3), plot.Meta, gr)
                                Next

                            Case 6
                                '*********************************************************************
                                'draw reference circle here
                                If plot.ShowReferenceCircle <> 1 Then Continue For

                                Call DrawReferenceCircleAtOrigin(plot, gr, worker)

                            Case 14
                                '*********************************************************************
                                'draw reference circle major tickmarks
                                If plot.ShowReferenceCircleMajorTickmarks <> 1 Then Continue For

                                ' Major ticks and reference labels also need
                                ' ReferenceCircleNumMajorTicks above zero, because their angles
                                ' are fractions of that count.
                                If plot.ReferenceCircleNumMajorTicks > 0 Then Call DrawMajorTickmarksAtOrigin(plot, gr, worker)

                            Case 15
                                '*********************************************************************
                                'draw reference circle minor tickmarks
                                If plot.ShowReferenceCircleMinorTickmarks <> 1 Then Continue For

                                ' Minor ticks need both counts above zero. This line checks the
                                ' minor count, and the wrapper checks the major count.
                                If plot.ReferenceCircleNumMinorTicks > 0 Then Call DrawMinorTickmarksAtOrigin(plot, gr, worker)

                            Case 13
                                '*********************************************************************
                                'draw reference circle labels here
                                If plot.ShowReferenceCircleLabels <> 1 Then Continue For

                                If plot.ReferenceCircleNumMajorTicks > 0 Then Call DrawReferenceLabelsAtOrigin(plot, gr, worker)

                            Case 8
                                '*********************************************************************
                                'draw magnitude circles
                                If plot.ShowMagnitudeCircles <> 1 Then Continue For

                                Call DrawMagnitudeCirclesAtOrigin(plot, gr, worker)

                            ' Radial axes have no show flag of their own; the count alone decides
                            ' whether they are drawn.
                            Case 9
                                '*********************************************************************
                                'draw radial axes
                                If plot.NumRadialAxes > 0 Then Call DrawRadialAxesAtOrigin(plot, gr, worker)

                        End Select
                    Next

                End Using
            End Using

            '********************************************************************
            'free memory not needed anymore

            PlotWriter2.RestoreLabelText(plot.Axis(2).Label)
            ' Restores the same labels that were substituted before drawing, in the same grouping,
            ' after both Using blocks have closed.
            PlotWriter2.RestoreLabelText(plot.Axis(3).Label)

            PlotWriter2.RestoreLabelText(plot.Axis(0).Label)
            PlotWriter2.RestoreLabelText(plot.Axis(1).Label)

            PlotWriter2.RestoreLabelText(plot.Labs.Title1(2))
            PlotWriter2.RestoreLabelText(plot.Labs.Title2(2))

            PlotWriter2.RestoreLabelText(plot.Labs.Title1(3))
            PlotWriter2.RestoreLabelText(plot.Labs.Title2(3))

            PlotWriter2.RestoreLabelText(plot.Labs.Title1(0))
            PlotWriter2.RestoreLabelText(plot.Labs.Title2(0))

            PlotWriter2.RestoreLabelText(plot.Labs.Title1(1))
            PlotWriter2.RestoreLabelText(plot.Labs.Title2(1))

            For commentIndex = 1 To plot.Labs.NumComments
                PlotWriter2.RestoreLabelText(plot.Labs.Comments(commentIndex))
            Next

            PlotWriter2.RestoreLabelText(plot.Legend.Label)
            PlotWriter2.RestoreLabelText(plot.Legend.Label2)

        End Sub

        ''' <summary>
        ''' Draws user-placed symbols at given data coordinates. A reference is valid only when both
        ''' LocationX and LocationY pass IsNumeric, and it is drawn only when Active times Valid is
        ''' nonzero, so an inactive or non-numeric entry is skipped without notice. Coordinates go
        ''' through AxisScale for the axis scale type and then through WorldToPixel with the
        ''' intercepts and slopes PlotRose stored on axes 2 and 0. The symbol therefore lands where
        ''' a data point with the same values would.
        ''' </summary>
        Public Sub DrawExtraSymbols(ByVal plot As ScatterPlots.RosePlotType, ByRef gr As System.Drawing.Graphics)

            Dim symbolIndex As Integer
            Dim xWorld, yWorld As Double
            Dim xPixel, yPixel As Integer

            For symbolIndex = 1 To plot.ExtraSymbols.NumRefs

                With plot.ExtraSymbols.Ref(symbolIndex)
                    .Valid = 0
                    If IsNumeric(.LocationX) Then
                        If IsNumeric(.LocationY) Then
                            .Valid = 1
                        End If
                    End If

                    If .Active * .Valid Then
                        xWorld = AxisUtil.AxisScale(CDbl(plot.ExtraSymbols.Ref(symbolIndex).LocationX), plot.Axis(2).Scale, plot.Axis(2).LogBaseId)
                        yWorld = AxisUtil.AxisScale(CDbl(plot.ExtraSymbols.Ref(symbolIndex).LocationY), plot.Axis(0).Scale, plot.Axis(0).LogBaseId)

                        xPixel = PlotMath.WorldToPixel(xWorld, xWorld, plot.Axis(2).Intercept, plot.Axis(2).Slope)
                        yPixel = PlotMath.WorldToPixel(yWorld, yWorld, plot.Axis(0).Intercept, plot.Axis(0).Slope)

                        PlotShapeDrawer.DrawSymbolAt(plot.ExtraSymbols.Group(symbolIndex), xPixel, yPixel, gr)
                    End If
                End With

            Next

        End Sub

        ''' <summary>
        ''' Places one symbol per valid point around the rose centre. The angle comes from the
        ''' point's Y, and the distance is a base radius plus a stacking offset that pushes repeated
        ''' angles outward. With RawDataBins nonzero, points snap to the midpoints of fixed bins;
        ''' with zero, each distinct angle forms its own stack. Within a stack the groups are placed
        ''' in ascending order, so group 1 sits nearest the centre. Symbols are drawn only when
        ''' drawItem is 1 and ShowSymbols is 1.
        ''' </summary>
        Public Sub DrawDataSymbols(ByVal drawItem As Integer, ByVal points() As ScatterPlots.PlotArrayType, ByVal plot As ScatterPlots.RosePlotType, ByRef gr As System.Drawing.Graphics, ByRef worker As System.ComponentModel.BackgroundWorker)

            Dim offsetX, offsetY As Single
            Dim binGroups() As Integer
            Dim binAngles() As Single
            Dim startAngle, endAngle As Single
            Dim unusedFlag1, unusedFlag2 As Boolean
            Dim xMaxWorld, xMinWorld, yMaxWorld, yMinWorld As Double
            Dim stackOffset As Single
            Dim stackOffsets() As Single
            Dim freqGroups() As Integer
            Dim freqAngles() As Single
            Dim groups() As Integer
            Dim group, maxGroup, unusedZero1, unusedZero2 As Integer
            Dim xMaxPixel, xMinPixel, yMaxPixel, yMinPixel As Integer
            Dim angles() As Double
            Dim pointCount, symbolRadius, unusedZero3 As Integer
            Dim numGroups, numPoints As Integer

            numGroups = plot.PD.NumGroups
            numPoints = plot.PD.N

            'everything goes in one group when no groups are given
            If numGroups < 1 Then numGroups = 1

            ' stats is indexed by group number 0..numGroups. A point whose absolute group number
            ' is 0 is counted under group 1.
            Dim stats(numGroups) As ScatterPlots.GroupStatistics
            unusedZero3 = 0

            Dim counter As ScatterPlots.SliceCounter
            Dim angle As Double
            Dim scale As Single
            Dim x2Max As Double = plot.Axis(3).Ref.Maximum
            Dim x2Min As Double = plot.Axis(3).Ref.Minimum
            Dim y2Max As Double = plot.Axis(0).Ref.Maximum
            Dim y2Min As Double = plot.Axis(0).Ref.Minimum
            Dim statIndex, rowIndex As Integer

            '*********************************************************
            'zero out the group statistics
            For statIndex = 0 To numGroups
                With stats(statIndex)
                    .N = 0
                    .TotalX = 0.0
                    .TotalY = 0.0
                    .TotalXY = 0.0
                    .TotalXX = 0.0
                    .TotalYY = 0.0
                    .UnusedTotal1 = 0.0
                    .UnusedTotal2 = 0.0
                End With
            Next

            Dim sortX, sortY As Boolean
            Dim sortedX() As Double
            Dim sortedXRows() As Integer
            Dim sortedY() As Double
            Dim sortedYRows() As Integer
            Dim xRanks(), yRanks() As Integer
            Dim xValue, yValue As Double

            sortX = False
            sortY = False
            unusedFlag1 = False

            counter.Count = 0
            If sortX Then
                ReDim sortedX(numPoints)
                ReDim sortedXRows(numPoints)
            End If
            If sortY Then
                ReDim sortedY(numPoints)
                ReDim sortedYRows(numPoints)
            End If

            If worker.CancellationPending Then Exit Sub

            'the statistics for each group go in stats(group)
            For rowIndex = 1 To numPoints
                ' Cancellation is polled only every 1000 rows, which keeps the check cheap on
                ' large data.
                If (rowIndex Mod 1000) = 0 Then
                    If worker.CancellationPending Then Exit Sub
                End If
                With points(rowIndex)
                    xValue = AxisUtil.AxisScale(.X, plot.Axis(2).Scale, plot.Axis(2).LogBaseId)
                    yValue = AxisUtil.AxisScale(.Y, plot.Axis(0).Scale, plot.Axis(0).LogBaseId)

                    group = Math.Abs(.Group)
                End With
                If group = 0 Then group = 1

                ' -1.7E+308 marks a missing value after AxisScale. A point is counted only when
                ' neither coordinate carries that marker.
                If xValue <> -1.7E+308 And yValue <> -1.7E+308 Then
                    counter.Count = counter.Count + 1

                    If sortX Then
                        sortedX(counter.Count) = xValue
                        sortedXRows(counter.Count) = rowIndex
                    End If

                    If sortY Then
                        sortedY(counter.Count) = yValue
                        sortedYRows(counter.Count) = rowIndex
                    End If

                    With stats(group)
                        .N += 1
                        .TotalX += xValue
                        .TotalY += yValue
                        .TotalXY += xValue * yValue
                        .TotalXX += xValue * xValue
                        .TotalYY += yValue * yValue
                    End With
                End If
            Next

            If sortX Then
                ReDim xRanks(counter.Count)
                ArraySorter.RankIndices(counter.Count, sortedX, xRanks)
            End If

            If sortY Then
                ReDim yRanks(counter.Count)
                ArraySorter.RankIndices(counter.Count, sortedY, yRanks)
            End If

            If worker.CancellationPending Then Exit Sub

            If worker.CancellationPending Then Exit Sub

            unusedFlag2 = False

            '*********************************************************************************
            'set up where the min radius is

            yMinWorld = AxisUtil.AxisScale(plot.Axis(0).Ref.Minimum, plot.Axis(0).Scale, plot.Axis(0).LogBaseId)
            xMinWorld = AxisUtil.AxisScale(plot.Axis(2).Ref.Minimum, plot.Axis(2).Scale, plot.Axis(2).LogBaseId)
            yMaxWorld = AxisUtil.AxisScale(plot.Axis(0).Ref.Maximum, plot.Axis(0).Scale, plot.Axis(0).LogBaseId)
            xMaxWorld = AxisUtil.AxisScale(plot.Axis(2).Ref.Maximum, plot.Axis(2).Scale, plot.Axis(2).LogBaseId)
            ' The axis limits go through AxisScale and WorldToPixel to find the pixel corners of
            ' the plot box. The rose box below widens them by Meta.iExtend in the same pattern as
            ' the inner frame in PlotRose.
            yMinPixel = PlotMath.WorldToPixel(yMinWorld, yMinWorld, plot.Axis(0).Intercept, plot.Axis(0).Slope)
            yMaxPixel = PlotMath.WorldToPixel(yMaxWorld, yMaxWorld, plot.Axis(0).Intercept, plot.Axis(0).Slope)
            xMinPixel = PlotMath.WorldToPixel(xMinWorld, xMinWorld, plot.Axis(2).Intercept, plot.Axis(2).Slope)
            xMaxPixel = PlotMath.WorldToPixel(xMaxWorld, xMaxWorld, plot.Axis(2).Intercept, plot.Axis(2).Slope)

            unusedZero1 = 0

            If worker.CancellationPending Then
                Exit Sub
            End If

            Dim unusedLines1 As ScatterPlots.LineGroupsStructure = Nothing
            Dim unusedLines2 As ScatterPlots.LineGroupsStructure = Nothing
            Dim unusedLines3 As ScatterPlots.LineGroupsStructure = Nothing
            Dim unusedLines4 As ScatterPlots.LineGroupsStructure = Nothing

            unusedZero2 = 0

            'find out where the rose corner is
            Dim roseLeft, roseRight, roseTop, roseBottom As Integer
            roseLeft = xMinPixel - plot.Meta.iExtend(0)
            roseRight = xMaxPixel + plot.Meta.iExtend(1)
            roseTop = yMaxPixel - plot.Meta.iExtend(3)
            roseBottom = yMinPixel + plot.Meta.iExtend(2)

            '********************************************************************
            'radial multiplier for the symbol size

            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)

            ' ComputeScaleFactor is the smaller data dimension divided by 270. A 540 by 810 data
            ' area gives 2.0, so a RawDataRadius of 30 becomes a 60-pixel base radius. CInt rounds
            ' to the nearest integer, sending halves to the even neighbour.
            symbolRadius = CInt(scale * plot.RawDataRadius)

            '************************************************************************
            'angles run from the reference angle

            startAngle = 0.0F
            ' A start of 0 and an end of 360 give ComputeBarPoint a span of 360, so values pass
            ' through as degrees unchanged.
            endAngle = 360.0F

            'find the largest group and normalize the angles
            maxGroup = 0
            pointCount = 0
            ReDim angles(numPoints)
            ReDim groups(numPoints)

            For rowIndex = 1 To numPoints

                ' The angle is the point's raw Y. Unlike the statistics pass above, no AxisScale
                ' is applied to it.
                angle = CDbl(points(rowIndex).Y)

                ' Only angles without the missing-value marker are kept, packed from index 1. Each
                ' is wrapped by whole turns: 725 becomes 5 and -30 becomes 330, while exactly 360
                ' stays 360 because the loop stops at 360 or below. maxGroup ends up as the
                ' largest raw Group value among the kept points.
                If angle <> -1.7E+308 Then
                    pointCount = pointCount + 1
                    If angle > 360.0 Then
                        Do Until angle <= 360.0
                            angle -= 360.0
                        Loop
                    End If
                    If angle < 0.0 Then
                        Do Until angle >= 0.0
                            angle += 360.0
                        Loop
                    End If
                    angles(pointCount) = angle
                    groups(pointCount) = points(rowIndex).Group

                    If points(rowIndex).Group > maxGroup Then maxGroup = points(rowIndex).Group
                End If

            Next

            'compact away the extra
            ReDim Preserve angles(pointCount)
            ' After compaction, angles and groups hold exactly pointCount entries in slots
            ' 1..pointCount, with slot 0 unused.
            ReDim Preserve groups(pointCount)

            '************************************************************************
            'use fixed bins unless no bins are given
            Dim useBins As Boolean
            useBins = True
            ' A RawDataBins of 0 switches to stacking on distinct angles. Any other value is the
            ' number of equal bins around the circle.
            If plot.RawDataBins = 0 Then useBins = False

            Dim bin, valueIndex, groupIndex, copyIndex, stack, plotted As Integer

            If useBins Then
                'throw the data in fixed bins and work the segments
                Dim binWidth, binStart, binEnd, midAngle As Single
                Dim binCount, maxBinCount As Integer
                Dim binCounts(,) As Integer

                binWidth = 360.0 / plot.RawDataBins

                'zero out the bins
                binCount = 0

                ReDim binCounts(plot.RawDataBins, maxGroup)
                maxBinCount = 0
                ' The bins start at BinOffsetData and run consecutively around the circle. binEnd
                ' is wrapped with NormalizeAngle, so a bin's end can fall below its start.
                binStart = plot.BinOffsetData
                binEnd = binStart + binWidth
                NormalizeAngle(binEnd)

                For bin = 1 To plot.RawDataBins

                    binCount = 0

                    ' When a bin does not cross 0/360, the first bin is closed at both ends, the
                    ' last bin is open at both ends, and the others include only their end, so a
                    ' value on a shared edge goes to the lower bin. With 4 bins and an offset of
                    ' 45, the bins run 45..135, 135..225, 225..315 and 315..45; the value 45 falls
                    ' in bin 1 and 315 in bin 3.
                    If binEnd > binStart Then
                        For valueIndex = 1 To pointCount
                            If bin = 1 Then
                                If angles(valueIndex) >= binStart Then
                                    If angles(valueIndex) <= binEnd Then
                                        binCounts(bin, groups(valueIndex)) = binCounts(bin, groups(valueIndex)) + 1
                                        binCount = binCount + 1
                                    End If
                                End If
                            ElseIf bin = plot.RawDataBins Then
                                If angles(valueIndex) > binStart Then
                                    If angles(valueIndex) < binEnd Then
                                        binCounts(bin, groups(valueIndex)) = binCounts(bin, groups(valueIndex)) + 1
                                        binCount = binCount + 1
                                    End If
                                End If
                            Else
                                If angles(valueIndex) > binStart Then
                                    If angles(valueIndex) <= binEnd Then
                                        binCounts(bin, groups(valueIndex)) = binCounts(bin, groups(valueIndex)) + 1
                                        binCount = binCount + 1
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' A bin that crosses 0/360, where binEnd is not above binStart, takes
                        ' values past its start or before its end, using the same open or closed
                        ' edges as above. In the 4-bin example, bin 4 runs from 315 to 45 and,
                        ' being the last bin, takes values strictly above 315 or strictly below
                        ' 45.
                        For valueIndex = 1 To pointCount
                            If bin = 1 Then
                                If angles(valueIndex) >= binStart Then
                                    binCounts(bin, groups(valueIndex)) = binCounts(bin, groups(valueIndex)) + 1
                                    binCount = binCount + 1
                                End If
                                If angles(valueIndex) <= binEnd Then
                                    binCounts(bin, groups(valueIndex)) = binCounts(bin, groups(valueIndex)) + 1
                                    binCount = binCount + 1
                                End If
                            ElseIf bin = plot.RawDataBins Then
                                If angles(valueIndex) > binStart Then
                                    binCounts(bin, groups(valueIndex)) = binCounts(bin, groups(valueIndex)) + 1
                                    binCount = binCount + 1
                                End If
                                If angles(valueIndex) < binEnd Then
                                    binCounts(bin, groups(valueIndex)) = binCounts(bin, groups(valueIndex)) + 1
                                    binCount = binCount + 1
                                End If
                            Else
                                If angles(valueIndex) > binStart Then
                                    binCounts(bin, groups(valueIndex)) = binCounts(bin, groups(valueIndex)) + 1
                                    binCount = binCount + 1
                                End If
                                If angles(valueIndex) <= binEnd Then
                                    binCounts(bin, groups(valueIndex)) = binCounts(bin, groups(valueIndex)) + 1
                                    binCount = binCount + 1
                                End If
                            End If
                        Next
                    End If

                    ' The next bin starts where this one ended. binEnd is wrapped after each step,
                    ' so the sequence of bins follows the circle.
                    binStart = binEnd
                    binEnd += binWidth

                    NormalizeAngle(binEnd)

                    ' maxBinCount is the largest number of values any bin received across all
                    ' groups. It sets the spacing of the stacks below, so the fullest bin
                    ' stretches to the full stack width.
                    If binCount > maxBinCount Then maxBinCount = binCount
                Next

                ReDim binAngles(pointCount)
                ReDim binGroups(pointCount)
                ReDim stackOffsets(pointCount)

                'stack the symbols in each bin
                plotted = 0

                ' Symbols are laid out bin by bin and group by group, one entry per counted value.
                ' This fills binAngles, binGroups and stackOffsets from index 1 in the order the
                ' final drawing loop reads them.
                For bin = 1 To plot.RawDataBins
                    stack = 0
                    For groupIndex = 1 To maxGroup

                        If binCounts(bin, groupIndex) >= 1 Then
                            For copyIndex = 1 To binCounts(bin, groupIndex)
                                stack = stack + 1
                                plotted = plotted + 1

                                'midpoint of the bin
                                midAngle = ((360.0 / (2 * plot.RawDataBins)) + (((bin - 1) * 360) / plot.RawDataBins)) + plot.BinOffsetData
                                ' The midpoint is half a bin past the bin's start. With 4 bins and
                                ' an offset of 45, bin 1 sits at 45 + 45 = 90, and bin 4 at 45 +
                                ' 270 + 45 = 360, which NormalizeAngle leaves at 360.
                                NormalizeAngle(midAngle)

                                binAngles(plotted) = midAngle
                                binGroups(plotted) = groupIndex

                                If maxBinCount > 1 Then
                                    ' The offsets are spaced evenly so that the last symbol of the
                                    ' fullest bin sits scale × RawDataWidth beyond the base
                                    ' radius. With maxBinCount 5, scale 1 and a width of 40, the
                                    ' offsets are 0, 10, 20, 30 and 40. A single-value maximum
                                    ' puts every symbol at offset 0, which avoids dividing by
                                    ' zero.
                                    stackOffsets(plotted) = ((stack - 1) * scale * plot.RawDataWidth) / (maxBinCount - 1)
                                Else
                                    stackOffsets(plotted) = 0.0F
                                End If
                            Next
                        End If
                    Next
                Next

            Else
                'stack the symbols on each distinct angle
                Dim distinctCount, maxCount, groupDistinct, groupSize, groupMax, position As Integer
                Dim distinctValues(), distinctCounts(), weights() As Double
                Dim groupAngles(), groupValues(), groupCounts() As Double
                Dim freqTotal, groupTotal As Double
                Dim countTable(,) As Integer

                distinctCount = 0
                ReDim distinctValues(0)
                ReDim distinctCounts(0)
                ReDim weights(pointCount)

                For valueIndex = 1 To pointCount
                    weights(valueIndex) = 1.0
                Next
                ' Every angle gets weight 1. The code then reads distinctValues and distinctCounts
                ' from index 1 to distinctCount as the distinct angles and how many points share
                ' each one. maxCount is the largest of those counts.
                ProgressReporter.TabulateWithTotal(pointCount, angles, weights, distinctCount, distinctValues, distinctCounts, freqTotal)

                maxCount = CInt(distinctCounts.Max())
                ReDim countTable(distinctCount, maxGroup)

                ' With more than one group, each group's angles are tabulated separately and
                ' matched back to the overall distinct values with Array.IndexOf, which needs
                ' exact Double equality. A position of 0 or -1 is ignored, so only matches in
                ' slots 1 and up fill countTable(value, group).
                If maxGroup > 1 Then
                    ReDim groupAngles(pointCount)
                    groupDistinct = 0
                    ReDim groupValues(0)
                    ReDim groupCounts(0)
                    For groupIndex = 1 To maxGroup
                        groupSize = 0
                        ' groupAngles and weights are re-created for each group and hold only that
                        ' group's angles, packed from index 1 before they are trimmed to
                        ' groupSize.
                        ReDim groupAngles(pointCount)
                        ReDim weights(pointCount)
                        For valueIndex = 1 To pointCount
                            If groups(valueIndex) = groupIndex Then
                                groupSize = groupSize + 1
                                groupAngles(groupSize) = angles(valueIndex)
                                weights(groupSize) = 1.0
                            End If
                        Next
                        ReDim Preserve groupAngles(groupSize)
                        ReDim Preserve weights(groupSize)
                        ProgressReporter.TabulateWithTotal(groupSize, groupAngles, weights, groupDistinct, groupValues, groupCounts, groupTotal)
                        groupMax = CInt(groupCounts.Max())

                        For valueIndex = 1 To distinctCount
                            position = Array.IndexOf(groupValues, distinctValues(valueIndex))
                            If position > 0 Then
                                countTable(valueIndex, groupIndex) = CInt(groupCounts(position))
                            End If
                        Next
                    Next

                Else
                    ' With at most one group, the overall counts go straight into column 1 of
                    ' countTable.
                    For valueIndex = 1 To distinctCount
                        countTable(valueIndex, 1) = CInt(distinctCounts(valueIndex))
                    Next
                End If

                ReDim freqAngles(pointCount)
                ReDim freqGroups(pointCount)
                ReDim stackOffsets(pointCount)

                plotted = 0

                ' The stacking works as in the binned branch, except that each stack sits on its
                ' exact angle and is spaced by maxCount instead of maxBinCount.
                For valueIndex = 1 To distinctCount
                    stack = 0
                    For groupIndex = 1 To maxGroup
                        If countTable(valueIndex, groupIndex) >= 1 Then
                            For copyIndex = 1 To countTable(valueIndex, groupIndex)
                                stack = stack + 1
                                plotted = plotted + 1
                                freqAngles(plotted) = CSng(distinctValues(valueIndex))
                                freqGroups(plotted) = groupIndex

                                If maxCount > 1 Then
                                    stackOffsets(plotted) = ((stack - 1) * scale * plot.RawDataWidth) / (maxCount - 1)
                                Else
                                    stackOffsets(plotted) = 0.0F
                                End If
                            Next
                        End If
                    Next
                Next

            End If

            Dim originX, originY, pixelX, pixelY, barResult As Single
            Dim roundedX, roundedY As Integer

            ' This loop reads the placement arrays filled by whichever branch ran. xValue is set
            ' to 0, so only the angle in yValue and the stack offset decide the position.
            For valueIndex = 1 To pointCount

                If (valueIndex Mod 1000) = 0 Then
                    If worker.CancellationPending Then Exit Sub
                End If

                xValue = 0.0

                If useBins Then
                    yValue = binAngles(valueIndex)
                    group = binGroups(valueIndex)
                Else
                    yValue = freqAngles(valueIndex)
                    group = freqGroups(valueIndex)
                End If

                stackOffset = stackOffsets(valueIndex)

                '*********************************************************
                'skip values that are not valid
                If group = 0 Then group = 1

                If xValue <> -1.7E+308 And yValue <> -1.7E+308 Then
                    '********************************************************************
                    'the rose origin is at 50,50 in world coordinates
                    originX = 50.0F
                    originY = 50.0F
                    ' WorldToPixel, using the intercepts and slopes PlotRose set on axes 2 and 0,
                    ' turns the world origin into the pixel centre the rose routines draw around.
                    pixelX = PlotMath.WorldToPixel(originX, originX, plot.Axis(2).Intercept, plot.Axis(2).Slope)
                    pixelY = PlotMath.WorldToPixel(originY, originY, plot.Axis(0).Intercept, plot.Axis(0).Slope)

                    'offset of the point from the origin
                    barResult = ComputeBarPoint(offsetX, offsetY, CSng(yValue), symbolRadius, stackOffset, startAngle, endAngle, plot.Direction, plot.ReferenceAngle)

                    ' ComputeBarPoint returns, through its ByRef arguments, the offset from the
                    ' centre for the angle at symbolRadius plus stackOffset. Adding that offset to
                    ' the centre pixel gives the symbol's position.
                    pixelX += offsetX
                    pixelY += offsetY

                    roundedX = CInt(pixelX)
                    roundedY = CInt(pixelY)

                    If drawItem = 1 Then
                        If plot.Symbols.ShowSymbols = 1 Then PlotShapeDrawer.DrawSymbolAt(PlotShapeDrawer.GroupSymbol(group, plot.Symbols), pixelX, pixelY, gr)
                    End If
                End If

            Next

        End Sub

        ''' <summary>
        ''' Wraps a Single angle in place, by whole turns, into 0..360 and keeps 360 itself: 360
        ''' stays 360, 370 becomes 10 and -90 becomes 270. The other angle helpers in this module
        ''' write the same wrapping inline.
        ''' </summary>
        Public Sub NormalizeAngle(ByRef angle As Single)
            If angle >= 360.0F Then
                Do Until angle <= 360.0F
                    angle = angle - 360.0F
                Loop
            End If
            If angle < 0.0F Then
                Do Until angle >= 0.0F
                    angle = angle + 360.0F
                Loop
            End If
        End Sub

        ''' <summary>
        ''' Draws one mark per group at that group's mean direction: a symbol at MeanSymbolRadius
        ''' when drawItem is 12, or a line out to MeanLineRadius when drawItem is 11. The mean is
        ''' circular. Each valid angle's sine and cosine are summed per group, and the direction of
        ''' the averaged vector becomes the mean. Groups with no valid point are skipped.
        ''' </summary>
        Public Sub DrawMeanMarks(ByVal drawItem As Integer, ByVal points() As ScatterPlots.PlotArrayType, ByVal plot As ScatterPlots.RosePlotType, ByRef gr As System.Drawing.Graphics, ByRef worker As System.ComponentModel.BackgroundWorker)

            Dim offsetX, offsetY, endAngle, startAngle As Single
            Dim unusedFlag As Boolean
            Dim xMaxWorld, xMinWorld, yMaxWorld, yMinWorld As Double
            Dim stackOffset As Single
            Dim group As Integer
            Dim counts() As Integer
            Dim xMaxPixel, xMinPixel, yMaxPixel, yMinPixel As Integer
            Dim meanAngles() As Double
            Dim numPoints, numGroups As Integer

            numGroups = plot.PD.NumGroups
            numPoints = plot.PD.N

            'everything goes in one group when no groups are given
            If numGroups < 1 Then numGroups = 1

            Dim stats(numGroups) As ScatterPlots.GroupStatistics
            Dim counter As ScatterPlots.SliceCounter
            Dim scale As Single
            Dim cosSums(), sinSums(), sortedX(), sortedY() As Double
            Dim sortedXRows(), sortedYRows() As Integer
            Dim sortX, sortY As Boolean
            Dim xValue, yValue As Double
            Dim rowIndex, groupIndex As Integer

            '*********************************************************
            'zero out the group statistics
            For group = 0 To numGroups
                With stats(group)
                    .N = 0
                    .TotalX = 0.0
                    .TotalY = 0.0
                    .TotalXY = 0.0
                    .TotalXX = 0.0
                    .TotalYY = 0.0
                    .UnusedTotal1 = 0.0
                    .UnusedTotal2 = 0.0
                End With
            Next

            ReDim sinSums(numGroups)
            ReDim cosSums(numGroups)
            ' sinSums, cosSums, counts and meanAngles are indexed by group number 1..numGroups, in
            ' the same way as stats.
            ReDim counts(numGroups)
            ReDim meanAngles(numGroups)

            sortX = False
            sortY = False
            unusedFlag = False

            counter.Count = 0

            If sortX Then
                ReDim sortedX(numPoints)
                ReDim sortedXRows(numPoints)
            End If
            If sortY Then
                ReDim sortedY(numPoints)
                ReDim sortedYRows(numPoints)
            End If

            If worker.CancellationPending Then Exit Sub

            For rowIndex = 1 To numPoints
                If (rowIndex Mod 1000) = 0 Then
                    If worker.CancellationPending Then Exit Sub
                End If
                With points(rowIndex)
                    xValue = AxisUtil.AxisScale(.X, plot.Axis(2).Scale, plot.Axis(2).LogBaseId)
                    yValue = AxisUtil.AxisScale(.Y, plot.Axis(0).Scale, plot.Axis(0).LogBaseId)
                    group = Math.Abs(.Group)
                End With
                If group = 0 Then group = 1

                ' As in the other routines, a point carrying the -1.7E+308 marker in either
                ' coordinate is left out of both the statistics and the direction sums.
                If xValue <> -1.7E+308 And yValue <> -1.7E+308 Then
                    counter.Count += 1
                    If sortX Then
                        sortedX(counter.Count) = xValue
                        sortedXRows(counter.Count) = rowIndex
                    End If
                    If sortY Then
                        sortedY(counter.Count) = yValue
                        sortedYRows(counter.Count) = rowIndex
                    End If
                    With stats(group)
                        .N += 1
                        .TotalX += xValue
                        .TotalY += yValue
                        .TotalXY += xValue * yValue
                        .TotalXX += xValue * xValue
                        .TotalYY += yValue * yValue
                    End With

                    'sum the direction vectors, average them later
                    sinSums(group) += Math.Sin((6.28318530717958 * yValue) / 360.0)
                    ' Degrees are turned into radians by multiplying by 2π/360. For a group with
                    ' angles 350 and 10, the sines (about -0.174 and 0.174) cancel and the cosines
                    ' (about 0.985 each) add. The averaged vector therefore points along 0 degrees
                    ' instead of the 180 a plain average would give.
                    cosSums(group) += Math.Cos((6.28318530717958 * yValue) / 360.0)
                    counts(group) += 1
                End If
            Next

            For groupIndex = 1 To numGroups

                If counts(groupIndex) > 0 Then
                    ' Each group's sums are divided by its count before ArcTan2, and the result is
                    ' converted from radians back to degrees. A group with no counted point gets
                    ' the -1.7E+308 marker, so both drawing branches skip it.
                    meanAngles(groupIndex) = MathHelper.ArcTan2(sinSums(groupIndex) / counts(groupIndex), cosSums(groupIndex) / counts(groupIndex))
                    meanAngles(groupIndex) = (360.0 * meanAngles(groupIndex)) / 6.28318530717958
                Else
                    meanAngles(groupIndex) = -1.7E+308
                End If
            Next

            '*********************************************************************************
            'set up where the min radius is
            If worker.CancellationPending Then
                Exit Sub
            End If

            yMinWorld = AxisUtil.AxisScale(plot.Axis(0).Ref.Minimum, plot.Axis(0).Scale, plot.Axis(0).LogBaseId)
            xMinWorld = AxisUtil.AxisScale(plot.Axis(2).Ref.Minimum, plot.Axis(2).Scale, plot.Axis(2).LogBaseId)
            yMaxWorld = AxisUtil.AxisScale(plot.Axis(0).Ref.Maximum, plot.Axis(0).Scale, plot.Axis(0).LogBaseId)
            xMaxWorld = AxisUtil.AxisScale(plot.Axis(2).Ref.Maximum, plot.Axis(2).Scale, plot.Axis(2).LogBaseId)

            yMinPixel = PlotMath.WorldToPixel(yMinWorld, yMinWorld, plot.Axis(0).Intercept, plot.Axis(0).Slope)
            yMaxPixel = PlotMath.WorldToPixel(yMaxWorld, yMaxWorld, plot.Axis(0).Intercept, plot.Axis(0).Slope)
            xMinPixel = PlotMath.WorldToPixel(xMinWorld, xMinWorld, plot.Axis(2).Intercept, plot.Axis(2).Slope)
            xMaxPixel = PlotMath.WorldToPixel(xMaxWorld, xMaxWorld, plot.Axis(2).Intercept, plot.Axis(2).Slope)

            If worker.CancellationPending Then
                Exit Sub
            End If

            '********************************************************************
            'find out where the rose corner is
            Dim roseLeft, roseRight, roseTop, roseBottom As Integer

            roseLeft = xMinPixel - plot.Meta.iExtend(0)
            roseRight = xMaxPixel + plot.Meta.iExtend(1)

            roseTop = yMaxPixel - plot.Meta.iExtend(3)
            roseBottom = yMinPixel + plot.Meta.iExtend(2)

            ' The mean symbol and mean line radii use the same min-dimension-over-270 scale as the
            ' data symbols, so they keep their proportion to the data symbols as the plot is
            ' resized.
            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)

            '************************************************************************
            'angles run from the reference angle
            stackOffset = 0.0F
            startAngle = 0.0F
            endAngle = 360.0F

            Dim originX, originY, pixelX, pixelY, barResult As Single

            '***********************************************************************
            'mean symbols
            If drawItem = 12 Then
                Dim symbolRadius As Single

                ' Unlike the data symbol radius, this radius is kept as a Single and not rounded.
                symbolRadius = scale * plot.MeanSymbolRadius

                For groupIndex = 1 To numGroups
                    If (groupIndex Mod 1000) = 0 Then
                        If worker.CancellationPending Then Exit Sub
                    End If

                    group = groupIndex
                    If group = 0 Then group = 1

                    If meanAngles(groupIndex) <> -1.7E+308 Then
                        'the rose origin is at 50,50 in world coordinates
                        originX = 50.0F
                        originY = 50.0F
                        ' The centre is recomputed from world (50, 50) for each group; it is the
                        ' same pixel each time.
                        pixelX = PlotMath.WorldToPixel(originX, originX, plot.Axis(2).Intercept, plot.Axis(2).Slope)
                        pixelY = PlotMath.WorldToPixel(originY, originY, plot.Axis(0).Intercept, plot.Axis(0).Slope)

                        barResult = ComputeBarPoint(offsetX, offsetY, CSng(meanAngles(groupIndex)), symbolRadius, stackOffset, startAngle, endAngle, plot.Direction, plot.ReferenceAngle)

                        pixelX += offsetX
                        pixelY += offsetY

                        If plot.ShowMeanSymbols = 1 Then PlotShapeDrawer.DrawSymbolAt(PlotShapeDrawer.GroupSymbol(group, plot.MeanSymbols), pixelX, pixelY, gr)
                    End If
                Next
            End If

            '*********************************************************************************
            'mean lines
            If drawItem = 11 Then
                Dim baseOffsetX, baseOffsetY As Single
                Dim lineStartX, lineStartY, lineEndX, lineEndY, lineRadius As Single
                Dim centerX, centerY As Single

                lineRadius = scale * plot.MeanLineRadius

                For groupIndex = 1 To numGroups
                    If (groupIndex Mod 1000) = 0 Then
                        If worker.CancellationPending Then Exit Sub
                    End If
                    group = groupIndex
                    If group = 0 Then group = 1

                    If meanAngles(groupIndex) <> -1.7E+308 Then
                        originX = 50.0F
                        originY = 50.0F

                        centerX = PlotMath.WorldToPixel(originX, originX, plot.Axis(2).Intercept, plot.Axis(2).Slope)
                        centerY = PlotMath.WorldToPixel(originY, originY, plot.Axis(0).Intercept, plot.Axis(0).Slope)

                        ' In histogram mode (InteriorObjects 2), ComputeHistogramPoint also
                        ' returns the point on the base ring, so the line starts at the ring
                        ' instead of at the centre. In either mode the line ends lineRadius from
                        ' the centre along the mean angle.
                        If plot.InteriorObjects = 2 Then
                            'the line starts at the histogram base
                            barResult = ComputeHistogramPoint(plot, offsetX, offsetY, baseOffsetX, baseOffsetY, CSng(meanAngles(groupIndex)), lineRadius, stackOffset, startAngle, endAngle, plot.Direction, plot.ReferenceAngle)

                            lineStartX = centerX + baseOffsetX
                            lineStartY = centerY + baseOffsetY
                        Else
                            'the line starts at the origin
                            barResult = ComputeBarPoint(offsetX, offsetY, CSng(meanAngles(groupIndex)), lineRadius, stackOffset, startAngle, endAngle, plot.Direction, plot.ReferenceAngle)
                            lineStartX = centerX
                            lineStartY = centerY
                        End If

                        lineEndX = centerX + offsetX
                        lineEndY = centerY + offsetY

                        ' The line style comes from the group's entry in MeanLines, and
                        ' DrawMeanLine does the actual drawing.
                        If plot.ShowMeanLines = 1 Then DrawMeanLine(plot, PlotShapeDrawer.GroupLine(group, plot.MeanLines.Line), lineStartX, lineStartY, lineEndX, lineEndY, gr)
                    End If
                Next

            End If

        End Sub

        ''' <summary>
        ''' Counts the valid angles into InteriorObjectsBins equal bins per group, optionally turns
        ''' the counts into per-group percentages, and picks the magnitude that maps to the full
        ''' radius. It then draws either the rose petals (drawItem 7) or the magnitude labels
        ''' (drawItem 10). Both uses recompute the bins, so the labels match the scale the petals
        ''' use. Petals are wedges (InteriorObjects 1) or ring segments on a base ring
        ''' (InteriorObjects 2), placed side by side, stacked or overlaid according to GroupDisplay.
        ''' </summary>
        Public Sub DrawInteriorBins(ByVal drawItem As Integer, ByVal points() As ScatterPlots.PlotArrayType, ByVal plot As ScatterPlots.RosePlotType, ByRef gr As System.Drawing.Graphics, ByRef worker As System.ComponentModel.BackgroundWorker)

            Dim counter As ScatterPlots.SliceCounter
            Dim binWidth As Single
            Dim sortedX() As Double
            Dim sortedXRows() As Integer
            Dim sortedY() As Double
            Dim sortedYRows() As Integer
            Dim binStep, petalSpan, fillStart, binEnd, binStart As Single
            Dim binValues(,) As Single
            Dim binSize As Single
            Dim zeroAngle, fullCircle As Single
            Dim unusedFlag As Boolean
            Dim xMaxWorld, xMinWorld, yMaxWorld, yMinWorld As Double
            Dim fillAngle, petalAngle As Single
            Dim groups() As Integer
            Dim group As Integer
            Dim maxValue As Single
            Dim maxGroup As Integer
            Dim baseRadius As Single
            Dim unusedZero1, unusedZero2 As Integer
            Dim fillReference, petalReference As Single
            Dim xMaxPixel, xMinPixel, yMaxPixel, yMinPixel As Integer
            Dim unusedZero3, numPoints As Integer
            Dim angles() As Double
            Dim pointCount As Integer
            Dim numGroups As Integer

            numGroups = plot.PD.NumGroups
            numPoints = plot.PD.N

            'everything goes in one group when no groups are given
            If numGroups < 1 Then numGroups = 1

            Dim barLength As Single
            Dim objectRadius As Integer
            Dim stats(numGroups) As ScatterPlots.GroupStatistics
            unusedZero3 = 0

            Dim scaleMax As Single
            Dim angle As Double
            Dim scale, petalStart, petalWidth, centerX, centerY As Single
            Dim useBins As Boolean
            Dim fillIndex As Integer
            Dim originX, originY As Single
            Dim sortX As Boolean = False
            Dim sortY As Boolean = False
            Dim xValue, yValue As Double
            Dim rowIndex, bin, valueIndex, groupIndex As Integer

            unusedFlag = False

            counter.Count = 0

            If sortX Then
                ReDim sortedX(numPoints)
                ReDim sortedXRows(numPoints)
            End If

            If sortY Then
                ReDim sortedY(numPoints)
                ReDim sortedYRows(numPoints)
            End If

            If worker.CancellationPending Then
                Exit Sub
            End If

            For rowIndex = 1 To numPoints
                If (rowIndex Mod 1000) = 0 Then
                    If worker.CancellationPending Then Exit Sub
                End If

                With points(rowIndex)
                    xValue = AxisUtil.AxisScale(.X, plot.Axis(2).Scale, plot.Axis(2).LogBaseId)
                    yValue = AxisUtil.AxisScale(.Y, plot.Axis(0).Scale, plot.Axis(0).LogBaseId)
                    group = Math.Abs(.Group)
                End With
                If group = 0 Then group = 1

                If xValue <> -1.7E+308 And yValue <> -1.7E+308 Then
                    counter.Count = counter.Count + 1

                    If sortX Then
                        sortedX(counter.Count) = xValue
                        sortedXRows(counter.Count) = rowIndex
                    End If

                    If sortY Then
                        sortedY(counter.Count) = yValue
                        sortedYRows(counter.Count) = rowIndex
                    End If

                    With stats(group)
                        .N = .N + 1
                        .TotalX = .TotalX + xValue
                        .TotalY = .TotalY + yValue
                        .TotalXY = .TotalXY + (xValue * yValue)
                        .TotalXX = .TotalXX + (xValue * xValue)
                        .TotalYY = .TotalYY + (yValue * yValue)
                    End With
                End If
            Next

            If worker.CancellationPending Then
                Exit Sub
            End If

            yMinWorld = AxisUtil.AxisScale(plot.Axis(0).Ref.Minimum, plot.Axis(0).Scale, plot.Axis(0).LogBaseId)
            xMinWorld = AxisUtil.AxisScale(plot.Axis(2).Ref.Minimum, plot.Axis(2).Scale, plot.Axis(2).LogBaseId)
            yMaxWorld = AxisUtil.AxisScale(plot.Axis(0).Ref.Maximum, plot.Axis(0).Scale, plot.Axis(0).LogBaseId)
            xMaxWorld = AxisUtil.AxisScale(plot.Axis(2).Ref.Maximum, plot.Axis(2).Scale, plot.Axis(2).LogBaseId)
            yMinPixel = PlotMath.WorldToPixel(yMinWorld, yMinWorld, plot.Axis(0).Intercept, plot.Axis(0).Slope)
            yMaxPixel = PlotMath.WorldToPixel(yMaxWorld, yMaxWorld, plot.Axis(0).Intercept, plot.Axis(0).Slope)
            xMinPixel = PlotMath.WorldToPixel(xMinWorld, xMinWorld, plot.Axis(2).Intercept, plot.Axis(2).Slope)
            xMaxPixel = PlotMath.WorldToPixel(xMaxWorld, xMaxWorld, plot.Axis(2).Intercept, plot.Axis(2).Slope)
            unusedZero1 = 0

            If worker.CancellationPending Then
                Exit Sub
            End If

            Dim unusedLines1 As ScatterPlots.LineGroupsStructure = Nothing
            Dim unusedLines2 As ScatterPlots.LineGroupsStructure = Nothing
            Dim unusedLines3 As ScatterPlots.LineGroupsStructure = Nothing
            Dim unusedLines4 As ScatterPlots.LineGroupsStructure = Nothing

            unusedZero2 = 0

            Dim roseLeft, roseRight, roseTop, roseBottom As Integer
            roseLeft = xMinPixel - plot.Meta.iExtend(0)
            roseRight = xMaxPixel + plot.Meta.iExtend(1)

            roseTop = yMaxPixel - plot.Meta.iExtend(3)
            roseBottom = yMinPixel + plot.Meta.iExtend(2)

            objectRadius = plot.InteriorObjectsRadius
            zeroAngle = 0.0F
            fullCircle = 360.0F

            maxGroup = 0
            pointCount = 0

            ReDim angles(numPoints)
            ReDim groups(numPoints)

            For rowIndex = 1 To numPoints
                ' As in DrawDataSymbols, the angle is the point's raw Y. It is wrapped into 0..360
                ' with 360 kept, and the angles are packed from index 1.
                angle = CDbl(points(rowIndex).Y)

                If angle <> -1.7E+308 Then
                    pointCount = pointCount + 1

                    If angle > 360.0 Then
                        Do Until angle <= 360.0
                            angle -= 360.0
                        Loop
                    End If
                    If angle < 0.0 Then
                        Do Until angle >= 0.0
                            angle += 360.0
                        Loop
                    End If
                    angles(pointCount) = angle
                    groups(pointCount) = points(rowIndex).Group

                    If points(rowIndex).Group > maxGroup Then maxGroup = points(rowIndex).Group

                End If
            Next

            ReDim Preserve angles(pointCount)
            ReDim Preserve groups(pointCount)

            useBins = True

            '************************************************************************
            'bins are formed around the perimeter
            '**********************************************************************
            binSize = 360.0 / plot.InteriorObjectsBins

            ' binValues(bin, group) holds counts as Singles so the same array can later hold
            ' percentages. Both bins and groups start at index 1.
            ReDim binValues(plot.InteriorObjectsBins, maxGroup)
            binStart = plot.BinOffset
            binEnd = binStart + binSize
            NormalizeAngle(binEnd)

            For bin = 1 To plot.InteriorObjectsBins
                For valueIndex = 1 To pointCount
                    ' The bin edges follow the same rules as in DrawDataSymbols: a closed first
                    ' bin, an open last bin, end-inclusive middle bins, and a test on either side
                    ' for a bin that crosses 0/360. The starting angle here is BinOffset rather
                    ' than BinOffsetData.
                    If binEnd > binStart Then

                        If bin = 1 Then
                            If angles(valueIndex) >= binStart Then
                                If angles(valueIndex) <= binEnd Then binValues(bin, groups(valueIndex)) = binValues(bin, groups(valueIndex)) + 1
                            End If

                        ElseIf bin = plot.InteriorObjectsBins Then
                            If angles(valueIndex) > binStart Then
                                If angles(valueIndex) < binEnd Then binValues(bin, groups(valueIndex)) = binValues(bin, groups(valueIndex)) + 1
                            End If

                        Else
                            If angles(valueIndex) > binStart Then
                                If angles(valueIndex) <= binEnd Then binValues(bin, groups(valueIndex)) = binValues(bin, groups(valueIndex)) + 1
                            End If
                        End If

                    Else
                        If bin = 1 Then
                            If angles(valueIndex) >= binStart Then binValues(bin, groups(valueIndex)) = binValues(bin, groups(valueIndex)) + 1
                            If angles(valueIndex) <= binEnd Then binValues(bin, groups(valueIndex)) = binValues(bin, groups(valueIndex)) + 1

                        ElseIf bin = plot.InteriorObjectsBins Then
                            If angles(valueIndex) > binStart Then binValues(bin, groups(valueIndex)) = binValues(bin, groups(valueIndex)) + 1
                            If angles(valueIndex) < binEnd Then binValues(bin, groups(valueIndex)) = binValues(bin, groups(valueIndex)) + 1
                        Else
                            If angles(valueIndex) > binStart Then binValues(bin, groups(valueIndex)) = binValues(bin, groups(valueIndex)) + 1
                            If angles(valueIndex) <= binEnd Then binValues(bin, groups(valueIndex)) = binValues(bin, groups(valueIndex)) + 1
                        End If
                    End If
                Next

                binStart = binEnd
                binEnd += binSize
                NormalizeAngle(binEnd)
            Next

            'change the counts to percentages of each group if requested
            maxValue = 0.0F
            ' With MagnitudeType 1, each group's bins are rescaled to percentages of that group's
            ' total, so a group with counts 3, 1, 0, 0 becomes 75, 25, 0, 0. A group with no
            ' points stays at 0 instead of being divided by zero.
            If plot.MagnitudeType = 1 Then
                Dim groupTotals() As Single

                ReDim groupTotals(maxGroup)

                For groupIndex = 1 To maxGroup
                    For bin = 1 To plot.InteriorObjectsBins
                        groupTotals(groupIndex) += binValues(bin, groupIndex)
                    Next
                Next

                For bin = 1 To plot.InteriorObjectsBins
                    For groupIndex = 1 To maxGroup
                        If groupTotals(groupIndex) > 0 Then
                            binValues(bin, groupIndex) = 100 * binValues(bin, groupIndex) / groupTotals(groupIndex)
                        Else
                            binValues(bin, groupIndex) = 0.0F
                        End If
                    Next
                Next

            End If

            'for separate groups find the largest bin,
            'for stacked groups find the largest sum of bins
            Select Case plot.GroupDisplay
                ' GroupDisplay 0 (side by side) and 2 (overlaid) scale to the largest single bin
                ' value. Stacked display scales to the largest bin total across groups, because a
                ' stacked petal reaches that sum. For two bins with group values (2, 3) and (4,
                ' 0), side by side gives 4 and stacked gives 5.
                Case 0, 2
                    For bin = 1 To plot.InteriorObjectsBins
                        For groupIndex = 1 To maxGroup
                            If binValues(bin, groupIndex) > maxValue Then
                                maxValue = binValues(bin, groupIndex)
                            End If
                        Next
                    Next
                Case Else
                    Dim binTotal As Single
                    For bin = 1 To plot.InteriorObjectsBins
                        binTotal = 0.0F
                        For groupIndex = 1 To maxGroup
                            binTotal += binValues(bin, groupIndex)
                        Next
                        If binTotal > maxValue Then
                            maxValue = binTotal
                        End If
                    Next
            End Select

            '************************************************************************
            'set up loop parms for bins around perimeter
            If plot.InteriorObjectsMax = 0 Then
                ' Without a fixed InteriorObjectsMax, the top of the scale is maxValue rounded up
                ' by RoundUpToNiceValue, so 37 becomes 40. A bin whose value equals scaleMax
                ' reaches the full petal length.
                scaleMax = RoundUpToNiceValue(maxValue)
            Else
                scaleMax = plot.InteriorObjectsMax
            End If

            ' petalStart advances as the bins are drawn, while petalReference keeps the starting
            ' value so that Direction 0 can mirror each petal about it.
            petalStart = 360 - plot.ReferenceAngle
            petalReference = petalStart

            binStep = 360.0 / plot.InteriorObjectsBins
            ' binStep equals binSize. It is recomputed here and split among groups for
            ' side-by-side display.
            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)

            originX = 50.0F
            originY = 50.0F

            centerX = PlotMath.WorldToPixel(originX, originX, plot.Axis(2).Intercept, plot.Axis(2).Slope)
            centerY = PlotMath.WorldToPixel(originY, originY, plot.Axis(0).Intercept, plot.Axis(0).Slope)

            '*********************************************************************************
            'draw the rose here
            If drawItem = 7 Then
                'fill alternate bins with the background colors
                If plot.ShowAlternateBinFill Then
                    ' Alternate bins are filled with AlternateBinFill1 and AlternateBinFill2 in
                    ' turn. Each fill spans one whole bin out to the length a wedge petal has at
                    ' scaleMax.
                    fillStart = 360 - plot.ReferenceAngle
                    fillReference = fillStart
                    fillIndex = 1
                    For bin = 1 To plot.InteriorObjectsBins
                        binWidth = binStep
                        Select Case plot.Direction
                            Case 0
                                ' With Direction 0, the bin is reflected about the reference:
                                ' fillAngle = 2 × reference − (start + width) − BinOffset. For
                                ' ReferenceAngle 90 (reference 270), 90-degree bins and no offset,
                                ' the first bin starts at 540 − 360 = 180 and the next at 540 −
                                ' 450 = 90, stepping backwards. Other directions give 270, 360,
                                ' 450 and so on, which FillPie takes as they are.
                                fillAngle = 2 * fillReference - (fillStart + binWidth) - plot.BinOffset
                            Case Else
                                fillAngle = fillStart + plot.BinOffset
                        End Select

                        ' This is the wedge length formula with value / scaleMax equal to 1, so
                        ' the background ring matches a full-scale wedge petal.
                        barLength = CSng(scale * (plot.InteriorObjectsRadius / 160.0) * 80.74)

                        DrawAlternateBinFill(fillIndex, plot, centerX, centerY, fillAngle, binWidth, barLength, gr)

                        If fillIndex = 1 Then
                            fillIndex = 2
                        Else
                            fillIndex = 1
                        End If

                        'always advance angle
                        fillStart += binWidth
                    Next
                End If

                Dim binTotal As Single
                Dim stackGroup As Integer

                Select Case plot.GroupDisplay
                    Case 0
                        'groups side by side within each bin
                        petalSpan = binStep / maxGroup

                        ' Side by side, each bin is split into maxGroup equal slices, and
                        ' petalStart advances per slice so the groups sit in order within the bin.
                        ' With 90-degree bins, 3 groups and a RosePetalWidth of 80, each slice is
                        ' 30 degrees and each petal 24 degrees, inset 3 degrees on each side.
                        For bin = 1 To plot.InteriorObjectsBins
                            For groupIndex = 1 To maxGroup
                                group = groupIndex
                                If group = 0 Then group = 1

                                binWidth = petalSpan
                                petalWidth = binWidth * plot.RosePetalWidth / 100
                                Select Case plot.Direction
                                    Case 0
                                        ' The Direction 0 form mirrors the centred petal about
                                        ' petalReference, using the same reflection as the
                                        ' alternate fills. The other form adds the centring inset
                                        ' and BinOffset directly.
                                        petalAngle = 2 * petalReference - (petalStart - (binWidth - petalWidth) / 2 + binWidth) - plot.BinOffset
                                    Case Else
                                        petalAngle = petalStart + (binWidth - petalWidth) / 2 + plot.BinOffset
                                End Select

                                Select Case plot.InteriorObjects
                                    Case 0

                                    Case 1
                                        ' The wedge length grows linearly with value / scaleMax,
                                        ' from 0 up to the full-scale length.
                                        barLength = CSng(scale * (plot.InteriorObjectsRadius / 160.0) * 80.74 * (binValues(bin, groupIndex) / scaleMax))

                                        If binValues(bin, groupIndex) > 0 Then
                                            DrawBinWedge(plot, group, centerX, centerY, petalAngle, petalWidth, barLength, gr)
                                        End If

                                    Case 2
                                        'histogram stacked on a base ring
                                        baseRadius = CSng(scale * (plot.HistogramBasePercent / 100.0) * (plot.InteriorObjectsRadius / 160.0) * 80.74 * 1.985)
                                        ' In histogram mode the base ring takes
                                        ' HistogramBasePercent of the full length, and the petal
                                        ' grows over the rest in proportion to value / scaleMax. A
                                        ' bin at scaleMax reaches the full histogram length. With
                                        ' a 25 percent base, a bin at half of scaleMax reaches 25
                                        ' + 37.5 = 62.5 percent of that length.
                                        barLength = CSng(scale * (1.0 - plot.HistogramBasePercent / 100.0) * (plot.InteriorObjectsRadius / 160.0) * 80.74 * (binValues(bin, groupIndex) / scaleMax) * 1.985)

                                        If binValues(bin, groupIndex) > 0 Then
                                            DrawBinPolygon(plot, group, centerX, centerY, petalAngle, petalWidth, barLength, baseRadius, gr)
                                        End If

                                End Select

                                'always advance angle
                                petalStart += binWidth
                            Next
                        Next

                    Case 1
                        'groups stacked within each bin
                        petalSpan = binStep

                        For bin = 1 To plot.InteriorObjectsBins

                            ' Stacked groups are drawn from the highest number down, each petal
                            ' reaching the running total of groups 1 through that group. Shorter
                            ' petals are painted over longer ones, so every group shows as a band.
                            ' With values 2, 3 and 1 for groups 1..3, petals with totals 6, 5 and
                            ' 2 are drawn in that order.
                            For groupIndex = maxGroup To 1 Step -1
                                group = groupIndex
                                If group = 0 Then group = 1
                                binWidth = petalSpan
                                petalWidth = binWidth * plot.RosePetalWidth / 100
                                Select Case plot.Direction
                                    Case 0
                                        petalAngle = 2 * petalReference - (petalStart - (binWidth - petalWidth) / 2 + binWidth) - plot.BinOffset
                                    Case Else
                                        petalAngle = petalStart + (binWidth - petalWidth) / 2 + plot.BinOffset
                                End Select

                                binTotal = 0.0F
                                For stackGroup = 1 To groupIndex
                                    binTotal += binValues(bin, stackGroup)
                                Next

                                Select Case plot.InteriorObjects
                                    Case 0

                                    Case 1
                                        barLength = CSng(scale * (plot.InteriorObjectsRadius / 160.0) * 80.74 * (binTotal / scaleMax))

                                        If binTotal > 0 Then
                                            DrawBinWedge(plot, group, centerX, centerY, petalAngle, petalWidth, barLength, gr)
                                        End If

                                    Case 2
                                        'histogram stacked on a base ring
                                        baseRadius = CSng(scale * (plot.HistogramBasePercent / 100.0) * (plot.InteriorObjectsRadius / 160.0) * 80.74 * 1.985)
                                        barLength = CSng(scale * (1.0 - plot.HistogramBasePercent / 100.0) * (plot.InteriorObjectsRadius / 160.0) * 80.74 * (binTotal / scaleMax) * 1.985)

                                        If binTotal > 0 Then
                                            DrawBinPolygon(plot, group, centerX, centerY, petalAngle, petalWidth, barLength, baseRadius, gr)
                                        End If
                                End Select

                            Next
                            ' In stacked and overlaid displays, every group in a bin shares the
                            ' full bin span, so petalStart advances once per bin and not once per
                            ' group.
                            petalStart += binWidth
                        Next

                    Case Else
                        'groups overlaid within each bin
                        petalSpan = binStep

                        For bin = 1 To plot.InteriorObjectsBins

                            ' Overlaid groups each get the full bin span with their own value.
                            ' Later group numbers paint over earlier ones where the petals
                            ' overlap.
                            For groupIndex = 1 To maxGroup
                                group = groupIndex
                                If group = 0 Then group = 1
                                binWidth = petalSpan
                                petalWidth = binWidth * plot.RosePetalWidth / 100

                                Select Case plot.Direction
                                    Case 0
                                        petalAngle = 2 * petalReference - (petalStart - (binWidth - petalWidth) / 2 + binWidth) - plot.BinOffset
                                    Case Else
                                        petalAngle = petalStart + (binWidth - petalWidth) / 2 + plot.BinOffset
                                End Select

                                Select Case plot.InteriorObjects
                                    Case 0

                                    Case 1
                                        barLength = CSng(scale * (plot.InteriorObjectsRadius / 160.0) * 80.74 * (binValues(bin, groupIndex) / scaleMax))

                                        If binValues(bin, groupIndex) > 0 Then
                                            DrawBinWedge(plot, group, centerX, centerY, petalAngle, petalWidth, barLength, gr)
                                        End If

                                    Case 2
                                        'histogram stacked on a base ring
                                        baseRadius = CSng(scale * (plot.HistogramBasePercent / 100.0) * (plot.InteriorObjectsRadius / 160.0) * 80.74 * 1.985)
                                        barLength = CSng(scale * (1.0 - plot.HistogramBasePercent / 100.0) * (plot.InteriorObjectsRadius / 160.0) * 80.74 * (binValues(bin, groupIndex) / scaleMax) * 1.985)

                                        If binValues(bin, groupIndex) > 0 Then
                                            DrawBinPolygon(plot, group, centerX, centerY, petalAngle, petalWidth, barLength, baseRadius, gr)
                                        End If
                                End Select

                            Next
                            petalStart += binWidth
                        Next

                End Select

            End If

            '*********************************************************************************
            'draw magnitude labels here
            If drawItem = 10 Then
                ' The labels are drawn against the same scaleMax the petals used, so the label
                ' values match the petal lengths.
                DrawMagnitudeLabels(plot, centerX, centerY, scaleMax, gr)
            End If

        End Sub

        ''' <summary>
        ''' Draws one petal as a pie slice centred on (centerX, centerY). The side of the pie's
        ''' square comes from the radius: halfSize = PieSizeFactor × 1.1 × radius × 0.012, and the
        ''' side is 30 times twice that. A non-positive halfSize is forced to 1, giving a 60-unit
        ''' square. FillPie and DrawPie measure startAngle and sweepAngle clockwise from the x-axis,
        ''' as GDI+ does. The fill and the border are each optional, following
        ''' ShowInteriorObjectsFills and ShowInteriorObjectsBorders.
        ''' </summary>
        Public Sub DrawBinWedge(ByVal plot As ScatterPlots.RosePlotType, ByVal group As Integer, ByVal centerX As Single, ByVal centerY As Single, ByVal startAngle As Single, ByVal sweepAngle As Single, ByVal radius As Single, ByRef gr As System.Drawing.Graphics)

            Dim sizeFactor As Single
            Dim cornerX, cornerY As Integer
            Dim border As ScatterPlots.LineStructure
            Dim lineScale As Single
            Dim fillFormat As ScatterPlots.FillFormatStructure
            Dim brushMode As Integer = 1

            If plot.ShowInteriorObjectsFills Then
                fillFormat = PlotShapeDrawer.GroupFill(group, plot.InteriorObjectsFills)
                fillFormat.Fill.IsColorBar = False
            End If

            Dim halfSize, shadowSize, fullSize As Single
            Dim brush As System.Drawing.Brush
            Dim wedgeRadius As Single
            Dim unusedMode As Integer
            Dim pieSize, innerX, minX, pieLeft, maxX, maxY, innerY, pieTop, minY As Single
            Dim pen As System.Drawing.Pen

            If plot.ShowInteriorObjectsBorders Then
                border = PlotShapeDrawer.GroupLine(group, plot.InteriorObjectsBorders.Line)
                ' When the border takes its format from the group, its colour comes from the
                ' interior fill. That is group 0's fill when fills use a single base format,
                ' otherwise the group's own fill for groups within LegendGroupLimit. Above the
                ' limit, the border keeps the fill of the group line.
                If plot.InteriorObjectsBorders.Line.FormatSource = FENBEFEN.Enums._ObjectFormatSource.Group Then
                    If plot.InteriorObjectsFills.FormatSource = FENBEFEN.Enums._ObjectFormatSource.SingleBase Then
                        border.Fill = DirectCast(plot.InteriorObjectsFills.Group(0).Fill.Clone(), ScatterPlots.FillStructure)
                    ElseIf group <= ReportSettings.LegendGroupLimit Then
                        border.Fill = DirectCast(plot.InteriorObjectsFills.Group(group).Fill.Clone(), ScatterPlots.FillStructure)
                    End If
                End If
                border.Fill.IsColorBar = False
            End If

            sizeFactor = 1.1
            unusedMode = 5
            cornerX = 18
            cornerY = 54
            lineScale = 0.012

            shadowSize = 2.0

            If fillFormat.Fill.BrushType = 2 Then
                If fillFormat.Fill.GradientType = 7 Then
                    brushMode = 0
                End If
            End If

            halfSize = ReportSettings.PieSizeFactor * sizeFactor
            wedgeRadius = radius
            halfSize = halfSize * wedgeRadius * lineScale
            shadowSize = shadowSize * wedgeRadius * lineScale

            If halfSize <= 0 Then halfSize = 1.0
            fullSize = halfSize + halfSize

            innerX = centerX - halfSize
            innerY = centerY - halfSize

            pieSize = fullSize * 30
            pieLeft = centerX - pieSize / 2
            pieTop = centerY - pieSize / 2
            If plot.ShowInteriorObjectsFills Then
                ' The fill brush is laid out over the pie's bounding square, so a gradient
                ' stretches across the whole circle the slice belongs to.
                fillFormat.Fill.Bounds.Height = pieSize
                fillFormat.Fill.Bounds.Width = pieSize
                fillFormat.Fill.Bounds.X = pieLeft
                fillFormat.Fill.Bounds.Y = pieTop
                PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(fillFormat.Transparency), 1, fillFormat.Fill, brush)

                gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

                gr.FillPie(brush, pieLeft, pieTop, pieSize, pieSize, startAngle, sweepAngle)
                brush.Dispose()
            End If

            If plot.ShowInteriorObjectsBorders Then
                ' For gradient borders (BrushType 2) other than gradient type 7, the brush bounds
                ' shrink to the slice's own extents from the PieChartRenderer arc helpers, so the
                ' gradient spans just the visible slice. Gradient type 7 and non-gradient brushes
                ' use the full pie square.
                If border.Fill.BrushType = 2 Then
                    If border.Fill.GradientType = 7 Then
                        'just use the symbol bounds
                        border.Fill.Bounds.Height = pieSize
                        border.Fill.Bounds.Width = pieSize
                        border.Fill.Bounds.X = pieLeft
                        border.Fill.Bounds.Y = pieTop
                    Else
                        'map the gradient to the pie shape
                        minX = PieChartRenderer.ArcMinX(pieLeft, pieTop, pieSize, startAngle, sweepAngle)
                        maxX = PieChartRenderer.ArcMaxX(pieLeft, pieTop, pieSize, startAngle, sweepAngle)
                        maxY = PieChartRenderer.ArcMaxY(pieLeft, pieTop, pieSize, startAngle, sweepAngle)
                        minY = PieChartRenderer.ArcMinY(pieLeft, pieTop, pieSize, startAngle, sweepAngle)

                        border.Fill.Bounds.Height = maxY - minY
                        border.Fill.Bounds.Width = maxX - minX
                        border.Fill.Bounds.X = minX
                        border.Fill.Bounds.Y = minY
                    End If
                Else
                    border.Fill.Bounds.Height = pieSize
                    border.Fill.Bounds.Width = pieSize
                    border.Fill.Bounds.X = pieLeft
                    border.Fill.Bounds.Y = pieTop
                End If

                PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(border.Transparency), 1, border.Fill, brush)
                ' The pen is built from the border brush, with the border's width and dash
                ' pattern. The Using block disposes the pen once the outline is drawn.
                pen = New System.Drawing.Pen(brush, border.Style.Width)
                PlotWriter2.SetDashPattern(border.Style.Pattern.PatternChoice, pen)
                Using pen
                    gr.DrawPie(pen, pieLeft, pieTop, pieSize, pieSize, startAngle, sweepAngle)
                End Using
            End If
            brush.Dispose()
        End Sub

        ''' <summary>
        ''' Draws one histogram petal as a ring segment. ComputeBinOutline traces the outer arc at
        ''' baseRadius + radius and the inner arc at baseRadius, and the resulting polygon is filled
        ''' and/or outlined. The brush bounds use the pie square, sized from radius + baseRadius by
        ''' the same formula as DrawBinWedge. Unlike the wedge, the border here keeps the group
        ''' line's own fill, whatever the format source.
        ''' </summary>
        Public Sub DrawBinPolygon(ByVal plot As ScatterPlots.RosePlotType, ByVal group As Integer, ByVal centerX As Single, ByVal centerY As Single, ByVal startAngle As Single, ByVal sweepAngle As Single, ByVal radius As Single, ByVal baseRadius As Single, ByRef gr As System.Drawing.Graphics)

            Dim sizeFactor As Single
            Dim cornerX, cornerY As Integer
            Dim border As ScatterPlots.LineStructure
            Dim lineScale As Single
            Dim fillFormat As ScatterPlots.FillFormatStructure
            Dim brushMode As Integer = 1

            If plot.ShowInteriorObjectsFills Then
                fillFormat = PlotShapeDrawer.GroupFill(group, plot.InteriorObjectsFills)
                fillFormat.Fill.IsColorBar = False
            End If

            If plot.ShowInteriorObjectsBorders Then
                border = PlotShapeDrawer.GroupLine(group, plot.InteriorObjectsBorders.Line)
                border.Fill.IsColorBar = False
            End If

            sizeFactor = 1.1
            Dim halfSize, shadowSize, fullSize As Single
            Dim brush As System.Drawing.Brush
            Dim totalRadius As Single
            Dim unusedMode As Integer = 5
            cornerX = 18
            cornerY = 54
            lineScale = 0.012

            shadowSize = 2.0

            If fillFormat.Fill.BrushType = 2 Then
                If fillFormat.Fill.GradientType = 7 Then
                    brushMode = 0
                End If
            End If

            halfSize = ReportSettings.PieSizeFactor * sizeFactor
            totalRadius = radius + baseRadius
            halfSize = halfSize * totalRadius * lineScale
            shadowSize = shadowSize * totalRadius * lineScale

            If halfSize <= 0 Then halfSize = 1.0
            fullSize = halfSize + halfSize

            Dim pieSize As Single
            Dim innerX As Single = centerX - halfSize
            Dim minX, pieLeft, maxX, maxY As Single
            Dim innerY As Single = centerY - halfSize

            pieSize = fullSize * 30

            pieLeft = centerX - pieSize / 2
            Dim pieTop As Single = centerY - pieSize / 2
            Dim minY As Single

            Dim fillPoints() As System.Drawing.PointF
            If plot.ShowInteriorObjectsFills Then
                fillFormat.Fill.Bounds.Height = pieSize
                fillFormat.Fill.Bounds.Width = pieSize
                fillFormat.Fill.Bounds.X = pieLeft
                fillFormat.Fill.Bounds.Y = pieTop

                PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(fillFormat.Transparency), 1, fillFormat.Fill, brush)

                gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

                ' The outline points follow the same clockwise-from-x convention as FillPie, so a
                ' polygon and a wedge given the same angles cover the same directions.
                ComputeBinOutline(startAngle, sweepAngle, radius, baseRadius, centerX, centerY, fillPoints)

                gr.FillPolygon(brush, fillPoints)
                brush.Dispose()
            End If

            Dim pen As System.Drawing.Pen
            Dim borderPoints() As System.Drawing.PointF
            If plot.ShowInteriorObjectsBorders Then
                If border.Fill.BrushType = 2 Then
                    If border.Fill.GradientType = 7 Then
                        'just use the symbol bounds
                        border.Fill.Bounds.Height = pieSize
                        border.Fill.Bounds.Width = pieSize
                        border.Fill.Bounds.X = pieLeft
                        border.Fill.Bounds.Y = pieTop
                    Else
                        'map the gradient to the pie shape
                        minX = PieChartRenderer.ArcMinX(pieLeft, pieTop, pieSize, startAngle, sweepAngle)
                        maxX = PieChartRenderer.ArcMaxX(pieLeft, pieTop, pieSize, startAngle, sweepAngle)
                        maxY = PieChartRenderer.ArcMaxY(pieLeft, pieTop, pieSize, startAngle, sweepAngle)
                        minY = PieChartRenderer.ArcMinY(pieLeft, pieTop, pieSize, startAngle, sweepAngle)

                        border.Fill.Bounds.Height = maxY - minY
                        border.Fill.Bounds.Width = maxX - minX
                        border.Fill.Bounds.X = minX
                        border.Fill.Bounds.Y = minY
                    End If
                Else
                    border.Fill.Bounds.Height = pieSize
                    border.Fill.Bounds.Width = pieSize
                    border.Fill.Bounds.X = pieLeft
                    border.Fill.Bounds.Y = pieTop
                End If

                PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(border.Transparency), 1, border.Fill, brush)
                pen = New System.Drawing.Pen(brush, border.Style.Width)
                PlotWriter2.SetDashPattern(border.Style.Pattern.PatternChoice, pen)
                Using pen
                    ComputeBinOutline(startAngle, sweepAngle, radius, baseRadius, centerX, centerY, borderPoints)
                    gr.DrawPolygon(pen, borderPoints)
                End Using
            End If

            brush.Dispose()

        End Sub

        ''' <summary>
        ''' The outline of one stacked bin: the outer arc at baseRadius + radius from startAngle over
        ''' sweepAngle, then the inner arc at baseRadius back (a base of 0 closes on the centre), in
        ''' steps of at most one degree.
        ''' </summary>
        Public Sub ComputeBinOutline(ByVal startAngle As Single, ByVal sweepAngle As Single, ByVal radius As Single, ByVal baseRadius As Single, ByVal centerX As Single, ByVal centerY As Single, ByRef points() As System.Drawing.PointF)
            ' There is one step per started degree of sweep, with a minimum of one, so a
            ' 24.5-degree sweep gives 25 steps. The array holds steps + 1 outer points followed by
            ' steps + 1 inner points, at indices 0..2 × steps + 1.
            Dim steps As Integer = Math.Max(1, CInt(Math.Ceiling(Math.Abs(sweepAngle))))
            Dim angle, x, y As Single
            ReDim points(2 * steps + 1)
            For k As Integer = 0 To steps
                ' Each angle is wrapped into 0..360 with two Mod operations, because VB's Mod
                ' keeps the sign of the dividend: -30 Mod 360 is -30, adding 360 gives 330, and
                ' 330 Mod 360 stays 330.
                angle = ((startAngle + sweepAngle * k / steps) Mod 360 + 360) Mod 360
                ComputeOffsetPoint(centerX, centerY, angle, baseRadius + radius, x, y)
                points(k) = New System.Drawing.PointF(x, y)
                ' The inner arc walks the same angles in reverse, so the polygon runs out along
                ' one arc and back along the other without crossing itself. With a baseRadius of
                ' 0, all the inner points coincide with the centre.
                angle = ((startAngle + sweepAngle * (steps - k) / steps) Mod 360 + 360) Mod 360
                ComputeOffsetPoint(centerX, centerY, angle, baseRadius, x, y)
                points(steps + 1 + k) = New System.Drawing.PointF(x, y)
            Next k
        End Sub

        ''' <summary>
        ''' Returns the point radius away from the centre in the direction of angle. Each quadrant
        ''' branch reduces to x = centerX + radius × cos(angle) and y = centerY + radius ×
        ''' sin(angle). Because Y grows downward on the drawing surface, angles advance clockwise on
        ''' screen. For angle 135 and radius 10, the second branch gives offsets of about -7.07 and
        ''' 7.07. The angle is expected in 0..360 and is not wrapped here.
        ''' </summary>
        Public Sub ComputeOffsetPoint(ByVal centerX As Single, ByVal centerY As Single, ByVal angle As Single, ByVal radius As Single, ByRef pointX As Single, ByRef pointY As Single)

            Const twoPi As Double = 6.28318530717958

            Dim offsetX, offsetY, radians As Single
            Dim cosPart, sinPart As Single

            If angle < 90 Then
                radians = (twoPi * angle) / 360.0
                cosPart = Math.Cos(radians) * radius
                offsetX = cosPart
                sinPart = Math.Sin(radians) * radius
                offsetY = sinPart
            ElseIf angle < 180 Then
                radians = (twoPi * (180 - angle)) / 360.0
                cosPart = Math.Cos(radians) * radius
                offsetX = -cosPart
                sinPart = Math.Sin(radians) * radius
                offsetY = sinPart
            ElseIf angle < 270 Then
                radians = (twoPi * (angle - 180)) / 360.0
                cosPart = Math.Cos(radians) * radius
                offsetX = -cosPart
                sinPart = Math.Sin(radians) * radius
                offsetY = -sinPart
            Else
                radians = (twoPi * (360 - angle)) / 360.0
                cosPart = Math.Cos(radians) * radius
                offsetX = cosPart
                sinPart = Math.Sin(radians) * radius
                offsetY = -sinPart
            End If

            pointX = centerX + offsetX
            pointY = centerY + offsetY

        End Sub

        ''' <summary>
        ''' Fills one background bin as a pie slice, using AlternateBinFill1 when fillIndex is 1 and
        ''' AlternateBinFill2 otherwise, at full alpha (255). The pie square is sized from the
        ''' radius exactly as in DrawBinWedge, so at the same radius the fill lines up with a wedge
        ''' petal at scaleMax.
        ''' </summary>
        Public Sub DrawAlternateBinFill(ByVal fillIndex As Integer, ByVal plot As ScatterPlots.RosePlotType, ByVal centerX As Single, ByVal centerY As Single, ByVal startAngle As Single, ByVal sweepAngle As Single, ByVal radius As Single, ByRef gr As System.Drawing.Graphics)

            Dim sizeFactor As Single
            Dim cornerX, cornerY As Integer
            Dim lineScale As Single
            Dim fill As ScatterPlots.FillStructure
            Dim brushMode As Integer = 1
            Dim halfSize, shadowSize, fullSize As Single
            Dim brush As System.Drawing.Brush
            Dim fillRadius As Single
            Dim unusedMode As Integer
            Dim pieSize, innerX, pieLeft, innerY, pieTop As Single

            If plot.ShowAlternateBinFill Then
                If fillIndex = 1 Then
                    fill = DirectCast(plot.AlternateBinFill1.Clone(), ScatterPlots.FillStructure)
                Else
                    fill = DirectCast(plot.AlternateBinFill2.Clone(), ScatterPlots.FillStructure)
                End If
                fill.IsColorBar = False
            End If

            sizeFactor = 1.1
            unusedMode = 5
            cornerX = 18
            cornerY = 54
            lineScale = 0.012

            shadowSize = 2.0

            If fill.BrushType = 2 Then
                If fill.GradientType = 7 Then
                    brushMode = 0
                End If
            End If

            halfSize = ReportSettings.PieSizeFactor * sizeFactor
            fillRadius = radius
            halfSize = halfSize * fillRadius * lineScale
            shadowSize = shadowSize * fillRadius * lineScale

            If halfSize <= 0 Then halfSize = 1.0
            fullSize = halfSize + halfSize

            innerX = centerX - halfSize
            innerY = centerY - halfSize

            pieSize = fullSize * 30

            pieLeft = centerX - pieSize / 2
            pieTop = centerY - pieSize / 2

            If plot.ShowAlternateBinFill Then

                fill.Bounds.Height = pieSize
                fill.Bounds.Width = pieSize
                fill.Bounds.X = pieLeft
                fill.Bounds.Y = pieTop

                PlotWriter2.SetFillBrush(255, 1, fill, brush)
                gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
                gr.FillPie(brush, pieLeft, pieTop, pieSize, pieSize, startAngle, sweepAngle)
            End If

            brush.Dispose()

        End Sub

        ''' <summary>
        ''' Outlines the reference circle around the given centre with the reference circle's group
        ''' 0 style. The radius is scale × |ReferenceCircleRadius|, falling back to 20 when that is
        ''' not positive. The brush bounds are the circle's square grown by the line width, half on
        ''' each side, so a gradient covers the full stroke; the ellipse itself is drawn on the
        ''' unpadded square.
        ''' </summary>
        Public Sub DrawReferenceCircle(ByVal plot As ScatterPlots.RosePlotType, ByVal centerX As Single, ByVal centerY As Single, ByRef gr As System.Drawing.Graphics)

            'the reference circle is drawn in its bounding rectangle
            Dim fill As ScatterPlots.FillStructure
            Dim radius, diameter As Single
            Dim brush As System.Drawing.Brush
            Dim pen As System.Drawing.Pen
            Dim bounds As System.Drawing.RectangleF
            Dim scale As Single
            Dim lineWidth As Integer
            Dim left, top As Single

            fill = DirectCast(plot.ReferenceCircle.Group(0).Fill.Clone(), ScatterPlots.FillStructure)

            lineWidth = plot.ReferenceCircle.Group(0).Style.Width

            fill.IsColorBar = False

            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)

            radius = scale * Math.Abs(plot.ReferenceCircleRadius)
            If radius <= 0 Then
                radius = 20.0
            End If
            diameter = radius + radius

            left = centerX - radius
            top = centerY - radius

            fill.Bounds.Height = diameter + lineWidth
            fill.Bounds.Width = diameter + lineWidth
            fill.Bounds.X = left - (lineWidth / 2.0)
            fill.Bounds.Y = top - (lineWidth / 2.0)

            PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(plot.ReferenceCircle.Group(0).Transparency), 1, fill, brush)
            gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

            bounds = New System.Drawing.RectangleF(left, top, diameter, diameter)
            pen = New System.Drawing.Pen(brush, lineWidth)
            PlotWriter2.SetDashPattern(plot.ReferenceCircle.Group(0).Style.Pattern.PatternChoice, pen)
            gr.DrawEllipse(pen, bounds)
            brush.Dispose()
            pen.Dispose()
        End Sub

        ''' <summary>
        ''' Draws concentric circles at equal fractions of the interior objects radius, for circles
        ''' 0 through NumMagnitudeCircles. In histogram mode the circles span from the base ring to
        ''' the full radius; otherwise they span from the centre. With 4 circles, a radius of 100,
        ''' scale 1 and a 20 percent base, the radii are 20, 40, 60, 80 and 100. Without the
        ''' histogram they are 0, 25, 50, 75 and 100, and the positive-radius test skips the zero
        ''' circle.
        ''' </summary>
        Public Sub DrawMagnitudeCircles(ByVal plot As ScatterPlots.RosePlotType, ByVal centerX As Single, ByVal centerY As Single, ByRef gr As System.Drawing.Graphics)

            Dim fill As ScatterPlots.FillStructure
            Dim radius, diameter As Single
            Dim circle As Integer
            Dim brush As System.Drawing.Brush
            Dim pen As System.Drawing.Pen
            Dim scale As Single
            Dim lineWidth As Integer
            Dim left, top As Single
            Dim bounds As System.Drawing.RectangleF

            fill = DirectCast(plot.MagnitudeCircles.Group(0).Fill.Clone(), ScatterPlots.FillStructure)

            lineWidth = plot.MagnitudeCircles.Group(0).Style.Width

            fill.IsColorBar = False

            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)

            For circle = 0 To plot.NumMagnitudeCircles
                Select Case plot.InteriorObjects
                    Case 2
                        ' VB's / operator on the Integer circle number yields a Double, so circle
                        ' / NumMagnitudeCircles is a true fraction and not an integer quotient.
                        radius = CSng(scale * Math.Abs(plot.HistogramBasePercent / 100.0 * plot.InteriorObjectsRadius + circle / plot.NumMagnitudeCircles * (1.0 - plot.HistogramBasePercent / 100.0) * plot.InteriorObjectsRadius))
                    Case Else
                        radius = CSng(scale * Math.Abs(circle / plot.NumMagnitudeCircles * plot.InteriorObjectsRadius))
                End Select

                If radius > 0 Then
                    diameter = radius + radius

                    left = centerX - radius
                    top = centerY - radius

                    fill.Bounds.Height = diameter + lineWidth
                    fill.Bounds.Width = diameter + lineWidth
                    fill.Bounds.X = left - (lineWidth / 2.0)
                    fill.Bounds.Y = top - (lineWidth / 2.0)

                    ' A new brush and pen are built for each circle because the brush bounds
                    ' change with the radius. Both are disposed before the next circle.
                    PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(plot.MagnitudeCircles.Group(0).Transparency), 1, fill, brush)
                    gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

                    bounds = New System.Drawing.RectangleF(left, top, diameter, diameter)
                    pen = New System.Drawing.Pen(brush, lineWidth)
                    PlotWriter2.SetDashPattern(plot.MagnitudeCircles.Group(0).Style.Pattern.PatternChoice, pen)
                    gr.DrawEllipse(pen, bounds)
                    brush.Dispose()
                    pen.Dispose()
                End If

            Next

        End Sub

        ''' <summary>
        ''' Draws NumRadialAxes spokes at equal angles, each from the centre, or from the base ring
        ''' in histogram mode, out to scale × |InteriorObjectsRadius|. The angle is i / N × 360 plus
        ''' ReferenceAngle, plus BinOffset for Direction 0 and minus it otherwise. With 4 axes and
        ''' no offsets, the spokes sit at 90, 180, 270 and 360. ComputeRadialLinePoints measures
        ''' these angles counterclockwise on screen. A non-positive radius ends the method before
        ''' any spoke is drawn.
        ''' </summary>
        Public Sub DrawRadialAxes(ByVal plot As ScatterPlots.RosePlotType, ByVal centerX As Single, ByVal centerY As Single, ByRef gr As System.Drawing.Graphics)

            Dim angle As Single
            Dim fill As ScatterPlots.FillStructure
            Dim radius, diameter As Single
            Dim axisIndex As Integer
            Dim brush As System.Drawing.Brush
            Dim pen As System.Drawing.Pen
            Dim scale As Single
            Dim lineWidth As Integer
            Dim startX, endX, left, startY, endY, top As Single
            Dim bounds As System.Drawing.RectangleF

            fill = DirectCast(plot.RadialAxesLine.Group(0).Fill.Clone(), ScatterPlots.FillStructure)

            lineWidth = plot.RadialAxesLine.Group(0).Style.Width

            fill.IsColorBar = False

            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)

            For axisIndex = 1 To plot.NumRadialAxes

                radius = scale * Math.Abs(plot.InteriorObjectsRadius)
                If radius <= 0 Then Return

                diameter = radius + radius

                left = centerX - radius
                top = centerY - radius

                fill.Bounds.Height = diameter + lineWidth
                fill.Bounds.Width = diameter + lineWidth
                fill.Bounds.X = left - (lineWidth / 2.0)
                fill.Bounds.Y = top - (lineWidth / 2.0)

                'the line starts at the center
                startX = centerX
                ' startX and startY are reset to the centre for every spoke, because
                ' ComputeRadialLinePoints moves them out to the base ring in histogram mode.
                startY = centerY

                Select Case plot.Direction
                    Case 0
                        angle = CSng(axisIndex / plot.NumRadialAxes * 360.0 + plot.ReferenceAngle + plot.BinOffset)
                    Case Else
                        angle = CSng(axisIndex / plot.NumRadialAxes * 360.0 + plot.ReferenceAngle - plot.BinOffset)
                End Select

                ComputeRadialLinePoints(plot, angle, radius, startX, startY, endX, endY)

                PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(plot.RadialAxesLine.Group(0).Transparency), 1, fill, brush)
                gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

                bounds = New System.Drawing.RectangleF(left, top, diameter, diameter)
                pen = New System.Drawing.Pen(brush, lineWidth)
                PlotWriter2.SetDashPattern(plot.RadialAxesLine.Group(0).Style.Pattern.PatternChoice, pen)
                PlotWriter2.SetLineCap(0, plot.RadialAxesLine.Group(0).Style.BeginArrow, pen)
                PlotWriter2.SetLineCap(1, plot.RadialAxesLine.Group(0).Style.EndArrow, pen)
                gr.DrawLine(pen, startX, startY, endX, endY)
                brush.Dispose()
                pen.Dispose()
            Next

        End Sub

        ''' <summary>
        ''' Draws ReferenceCircleNumMajorTicks ticks on the reference circle at tick / N × 360 +
        ''' ReferenceAngle degrees, which ComputeTickPoints measures counterclockwise on screen.
        ''' Data types 5 and 6 add a fixed number of degrees to every tick. The tick colour comes
        ''' from the reference circle when FillSource is Axis, and from the tick's own fill
        ''' otherwise. Unlike DrawReferenceCircle, a non-positive radius draws nothing rather than
        ''' falling back to 20.
        ''' </summary>
        Public Sub DrawMajorTickmarks(ByVal plot As ScatterPlots.RosePlotType, ByVal centerX As Single, ByVal centerY As Single, ByRef gr As System.Drawing.Graphics)

            Dim angle As Single
            Dim fill As ScatterPlots.FillStructure
            Dim radius, diameter As Single
            Dim tick As Integer
            Dim brush As System.Drawing.Brush
            Dim pen As System.Drawing.Pen
            Dim innerOffset, outerOffset, scale As Single
            Dim lineWidth As Integer
            Dim innerX, outerX, left, innerY, outerY, top As Single
            Dim bounds As System.Drawing.RectangleF

            If plot.ReferenceCircleMajorTickmarkFormat.FillSource = FENBEFEN.Enums._ObjectFormatSource.Axis Then
                fill = DirectCast(plot.ReferenceCircle.Group(0).Fill.Clone(), ScatterPlots.FillStructure)
            Else
                fill = DirectCast(plot.ReferenceCircleMajorTickmarkFormat.TickFill.Clone(), ScatterPlots.FillStructure)
            End If

            lineWidth = plot.ReferenceCircleMajorTickmarkFormat.Width

            fill.IsColorBar = False

            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)

            For tick = 1 To plot.ReferenceCircleNumMajorTicks

                radius = scale * Math.Abs(plot.ReferenceCircleRadius)
                If radius <= 0 Then Return

                diameter = radius + radius

                left = centerX - radius
                top = centerY - radius

                fill.Bounds.Height = diameter + plot.ReferenceCircleMajorTickmarkFormat.Length
                fill.Bounds.Width = diameter + plot.ReferenceCircleMajorTickmarkFormat.Length
                fill.Bounds.X = left - (lineWidth / 2.0)
                fill.Bounds.Y = top - (lineWidth / 2.0)

                angle = CSng(tick / plot.ReferenceCircleNumMajorTicks * 360.0 + plot.ReferenceAngle)
                'adjust for the data types here
                If plot.DataType = 5 Then
                    angle = CSng(angle + 25.714285714285715)
                End If
                If plot.DataType = 6 Then
                    angle = CSng(angle + 15.0)
                End If

                ' With a Length of 6, position 2 gives offsets of -6 and 6, a 12-unit tick
                ' crossing the circle. Position 1 gives -6 and 0, inside the circle, and any other
                ' value gives 0 and 6, outside it.
                Select Case plot.ReferenceCircleMajorTickmarkFormat.Position
                    Case 2
                        innerOffset = 0 - plot.ReferenceCircleMajorTickmarkFormat.Length
                        outerOffset = plot.ReferenceCircleMajorTickmarkFormat.Length
                    Case 1
                        innerOffset = 0 - plot.ReferenceCircleMajorTickmarkFormat.Length
                        outerOffset = 0
                    Case Else
                        innerOffset = 0
                        outerOffset = plot.ReferenceCircleMajorTickmarkFormat.Length
                End Select

                ComputeTickPoints(plot, angle, radius, centerX, centerY, innerOffset, innerX, innerY)
                ComputeTickPoints(plot, angle, radius, centerX, centerY, outerOffset, outerX, outerY)

                PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(plot.ReferenceCircleMajorTickmarkFormat.Transparency), 1, fill, brush)
                gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

                bounds = New System.Drawing.RectangleF(left, top, diameter, diameter)

                pen = New System.Drawing.Pen(brush, lineWidth)

                gr.DrawLine(pen, innerX, innerY, outerX, outerY)
                brush.Dispose()
                pen.Dispose()

            Next

        End Sub

        ''' <summary>
        ''' Places ReferenceCircleNumMinorTicks ticks evenly inside each major interval by splitting
        ''' the interval of 360 / N degrees into M + 1 parts. With 4 major and 3 minor ticks, the
        ''' minors fall 22.5, 45 and 67.5 degrees past each major position. The data-type shifts
        ''' match the major ticks, while the fill, width, position and length come from the minor
        ''' format.
        ''' </summary>
        Public Sub DrawMinorTickmarks(ByVal plot As ScatterPlots.RosePlotType, ByVal centerX As Single, ByVal centerY As Single, ByRef gr As System.Drawing.Graphics)

            Dim angle As Single
            Dim fill As ScatterPlots.FillStructure
            Dim radius, diameter As Single
            Dim majorTick, minorTick As Integer
            Dim brush As System.Drawing.Brush
            Dim pen As System.Drawing.Pen
            Dim innerOffset, outerOffset, scale As Single
            Dim lineWidth As Integer
            Dim innerX, outerX, left, innerY, outerY, top As Single
            Dim bounds As System.Drawing.RectangleF

            If plot.ReferenceCircleMinorTickmarkFormat.FillSource = FENBEFEN.Enums._ObjectFormatSource.Axis Then
                fill = DirectCast(plot.ReferenceCircle.Group(0).Fill.Clone(), ScatterPlots.FillStructure)
            Else
                fill = DirectCast(plot.ReferenceCircleMinorTickmarkFormat.TickFill.Clone(), ScatterPlots.FillStructure)
            End If

            lineWidth = plot.ReferenceCircleMinorTickmarkFormat.Width

            fill.IsColorBar = False

            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)

            For majorTick = 1 To plot.ReferenceCircleNumMajorTicks
                For minorTick = 1 To plot.ReferenceCircleNumMinorTicks

                    radius = scale * Math.Abs(plot.ReferenceCircleRadius)
                    If radius <= 0 Then Exit Sub

                    diameter = radius + radius

                    left = centerX - radius
                    top = centerY - radius

                    fill.Bounds.Height = diameter + plot.ReferenceCircleMajorTickmarkFormat.Length
                    fill.Bounds.Width = diameter + plot.ReferenceCircleMajorTickmarkFormat.Length
                    fill.Bounds.X = left - (lineWidth / 2.0)
                    fill.Bounds.Y = top - (lineWidth / 2.0)

                    angle = CSng(majorTick / plot.ReferenceCircleNumMajorTicks * 360.0 + minorTick / (plot.ReferenceCircleNumMinorTicks + 1) * (360.0 / plot.ReferenceCircleNumMajorTicks) + plot.ReferenceAngle)

                    'adjust for the data types here
                    If plot.DataType = 5 Then
                        angle = CSng(angle + 25.714285714285715)
                    End If
                    If plot.DataType = 6 Then
                        angle = CSng(angle + 15.0)
                    End If

                    Select Case plot.ReferenceCircleMinorTickmarkFormat.Position
                        Case 2
                            innerOffset = 0 - plot.ReferenceCircleMinorTickmarkFormat.Length
                            outerOffset = plot.ReferenceCircleMinorTickmarkFormat.Length
                        Case 1
                            innerOffset = 0 - plot.ReferenceCircleMinorTickmarkFormat.Length
                            outerOffset = 0
                        Case Else
                            innerOffset = 0
                            outerOffset = plot.ReferenceCircleMinorTickmarkFormat.Length
                    End Select

                    ComputeTickPoints(plot, angle, radius, centerX, centerY, innerOffset, innerX, innerY)
                    ComputeTickPoints(plot, angle, radius, centerX, centerY, outerOffset, outerX, outerY)

                    PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(plot.ReferenceCircleMinorTickmarkFormat.Transparency), 1, fill, brush)
                    gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

                    bounds = New System.Drawing.RectangleF(left, top, diameter, diameter)

                    pen = New System.Drawing.Pen(brush, lineWidth)

                    gr.DrawLine(pen, innerX, innerY, outerX, outerY)
                    brush.Dispose()
                    pen.Dispose()

                Next
            Next

        End Sub

        ''' <summary>
        ''' Returns the point radius + offset from the centre along the angle, measured
        ''' counterclockwise on screen, because y is centerY minus the sine term. The angle is
        ''' wrapped into 0..360 first. For angle 90, radius 100 and offset -5, the point lies 95
        ''' units straight above the centre.
        ''' </summary>
        Public Sub ComputeTickPoints(ByVal plot As ScatterPlots.RosePlotType, ByVal angle As Single, ByVal radius As Single, ByVal centerX As Single, ByVal centerY As Single, ByVal offset As Single, ByRef pointX As Single, ByRef pointY As Single)

            Const twoPi As Double = 6.28318530717958

            If angle > 360 Then
                Do Until angle <= 360
                    angle -= 360
                Loop
            End If
            If angle < 0 Then
                Do Until angle >= 0
                    angle += 360
                Loop
            End If

            If angle < 90 Then
                angle = (twoPi * angle) / 360.0
                pointX = centerX + Math.Cos(angle) * (radius + offset)
                pointY = centerY - Math.Sin(angle) * (radius + offset)
            ElseIf angle < 180 Then
                angle = (twoPi * (180 - angle)) / 360.0
                pointX = centerX - Math.Cos(angle) * (radius + offset)
                pointY = centerY - Math.Sin(angle) * (radius + offset)
            ElseIf angle < 270 Then
                angle = (twoPi * (angle - 180)) / 360.0
                pointX = centerX - Math.Cos(angle) * (radius + offset)
                pointY = centerY + Math.Sin(angle) * (radius + offset)
            Else
                angle = (twoPi * (360 - angle)) / 360.0
                pointX = centerX + Math.Cos(angle) * (radius + offset)
                pointY = centerY + Math.Sin(angle) * (radius + offset)
            End If

        End Sub

        ''' <summary>
        ''' Given a start point, normally the centre, and an angle, sets the end point radius away,
        ''' counterclockwise on screen as in ComputeTickPoints. In histogram mode the start is then
        ''' moved HistogramBasePercent of the radius outward along the same direction. The end is
        ''' computed from the original start before the start moves; reversing those lines would
        ''' push the end out by the base length as well. With radius 100 and a 25 percent base, the
        ''' line runs from 25 to 100 units out.
        ''' </summary>
        Public Sub ComputeRadialLinePoints(ByVal plot As ScatterPlots.RosePlotType, ByVal angle As Single, ByVal radius As Single, ByRef startX As Single, ByRef startY As Single, ByRef endX As Single, ByRef endY As Single)

            Const twoPi As Double = 6.28318530717958

            If angle > 360 Then
                Do Until angle <= 360
                    angle -= 360
                Loop
            End If
            If angle < 0 Then
                Do Until angle >= 0
                    angle += 360
                Loop
            End If

            If angle < 90 Then
                angle = (twoPi * angle) / 360.0
                endX = startX + Math.Cos(angle) * radius
                endY = startY - Math.Sin(angle) * radius
                If plot.InteriorObjects = 2 Then
                    startX = startX + Math.Cos(angle) * radius * plot.HistogramBasePercent / 100
                    startY = startY - Math.Sin(angle) * radius * plot.HistogramBasePercent / 100
                End If

            ElseIf angle < 180 Then
                angle = (twoPi * (180 - angle)) / 360.0
                endX = startX - Math.Cos(angle) * radius
                endY = startY - Math.Sin(angle) * radius
                If plot.InteriorObjects = 2 Then
                    startX = startX - Math.Cos(angle) * radius * plot.HistogramBasePercent / 100
                    startY = startY - Math.Sin(angle) * radius * plot.HistogramBasePercent / 100
                End If

            ElseIf angle < 270 Then
                angle = (twoPi * (angle - 180)) / 360.0
                endX = startX - Math.Cos(angle) * radius
                endY = startY + Math.Sin(angle) * radius
                If plot.InteriorObjects = 2 Then
                    startX = startX - Math.Cos(angle) * radius * plot.HistogramBasePercent / 100
                    startY = startY + Math.Sin(angle) * radius * plot.HistogramBasePercent / 100
                End If

            Else
                angle = (twoPi * (360 - angle)) / 360.0
                endX = startX + Math.Cos(angle) * radius
                endY = startY + Math.Sin(angle) * radius
                If plot.InteriorObjects = 2 Then
                    startX = startX + Math.Cos(angle) * radius * plot.HistogramBasePercent / 100
                    startY = startY + Math.Sin(angle) * radius * plot.HistogramBasePercent / 100
                End If

            End If

        End Sub

        ''' <summary>
        ''' Writes the magnitude value of each magnitude circle along the MagnitudeLabelAngle ray,
        ''' after optionally drawing the magnitude line along that ray. The values are maxValue ×
        ''' circle / NumMagnitudeCircles, divided by 100 in percent mode. Histogram mode starts at
        ''' circle 0, so the base ring is labelled too. A first pass over the values chooses the
        ''' number of decimals, and a second pass formats each label and centres it on its circle's
        ''' radius, plus the horizontal and vertical shifts.
        ''' </summary>
        Public Sub DrawMagnitudeLabels(ByVal plot As ScatterPlots.RosePlotType, ByVal centerX As Single, ByVal centerY As Single, ByVal maxValue As Single, ByRef gr As System.Drawing.Graphics)

            Dim labelText As ScatterPlots.TextLineStructure

            labelText = DirectCast(plot.MagnitudeLabelFont.Clone(), ScatterPlots.TextLineStructure)

            Dim labelAngle, radius, diameter As Single
            Dim circle As Integer
            Dim startX, endX, startY, endY As Single
            Dim largest, smallest As Double
            Dim scale As Single
            Dim firstCircle As Integer
            Dim textHeight, textWidth As Single
            Dim value As Double
            Dim labelX, left, labelY, top As Single
            Dim fill As ScatterPlots.FillStructure
            Dim brush As System.Drawing.Brush, pen As System.Drawing.Pen, bounds As System.Drawing.RectangleF, lineWidth As Integer

            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)

            labelAngle = plot.MagnitudeLabelAngle

            If plot.ShowMagnitudeLine = 1 Then

                fill = DirectCast(plot.MagnitudeLine.Group(0).Fill.Clone(), ScatterPlots.FillStructure)

                lineWidth = plot.MagnitudeLine.Group(0).Style.Width

                radius = scale * Math.Abs(plot.InteriorObjectsRadius)
                If radius <= 0 Then Exit Sub

                diameter = radius + radius

                left = centerX - radius
                top = centerY - radius

                fill.Bounds.Height = diameter + lineWidth
                fill.Bounds.Width = diameter + lineWidth
                fill.Bounds.X = left - (lineWidth / 2.0)
                fill.Bounds.Y = top - (lineWidth / 2.0)

                startX = centerX
                startY = centerY

                ComputeRadialLinePoints(plot, labelAngle, radius, startX, startY, endX, endY)

                PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(plot.MagnitudeLine.Group(0).Transparency), 1, fill, brush)
                gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

                bounds = New System.Drawing.RectangleF(left, top, diameter, diameter)
                pen = New System.Drawing.Pen(brush, lineWidth)
                PlotWriter2.SetDashPattern(plot.MagnitudeLine.Group(0).Style.Pattern.PatternChoice, pen)
                PlotWriter2.SetLineCap(0, plot.MagnitudeLine.Group(0).Style.BeginArrow, pen)
                PlotWriter2.SetLineCap(1, plot.MagnitudeLine.Group(0).Style.EndArrow, pen)
                gr.DrawLine(pen, startX, startY, endX, endY)
                brush.Dispose()
                pen.Dispose()
            End If

            If plot.InteriorObjects = 2 Then
                firstCircle = 0
            Else
                firstCircle = 1
            End If

            smallest = 1.0E+308
            largest = -1.0E+308
            For circle = firstCircle To plot.NumMagnitudeCircles
                If plot.MagnitudeType = 1 Then
                    ' With maxValue 40 and 4 circles, the labels read 10, 20, 30 and 40. In
                    ' percent mode the same circles read 0.1, 0.2, 0.3 and 0.4.
                    value = maxValue * circle / plot.NumMagnitudeCircles / 100
                Else
                    value = maxValue * circle / plot.NumMagnitudeCircles
                End If
                If value > largest Then
                    largest = value
                End If
                If value < smallest Then
                    smallest = value
                End If
            Next

            ' Automatic decimals need a real spread of values. When every value is equal, as with
            ' a single labelled circle, zero decimals are used. Custom mode copies
            ' NumCustomDecimals. UpdateFormatString runs once the decimals are settled, before any
            ' label is formatted with OutNumberFormatString.
            If plot.MagnitudeLabelFormat.DecimalsAuto Then
                If largest > smallest Then
                    PlotShapeDrawer.SetAutoDecimals(smallest, largest, plot.MagnitudeLabelFormat)
                Else
                    plot.MagnitudeLabelFormat.NumDecimals = 0
                End If
            Else
                plot.MagnitudeLabelFormat.NumDecimals = plot.MagnitudeLabelFormat.NumCustomDecimals
            End If

            plot.MagnitudeLabelFormat.UpdateFormatString()
            For circle = firstCircle To plot.NumMagnitudeCircles

                If plot.MagnitudeType = 1 Then
                    labelText.Text = Format(maxValue * circle / plot.NumMagnitudeCircles / 100, plot.MagnitudeLabelFormat.OutNumberFormatString)
                Else
                    labelText.Text = Format(maxValue * circle / plot.NumMagnitudeCircles, plot.MagnitudeLabelFormat.OutNumberFormatString)
                End If

                PlotMath.GetTextSize(labelText, textWidth, textHeight, gr)

                Select Case plot.InteriorObjects
                    Case 2
                        radius = CSng(scale * Math.Abs(plot.HistogramBasePercent / 100.0 * plot.InteriorObjectsRadius + circle / plot.NumMagnitudeCircles * (1.0 - plot.HistogramBasePercent / 100.0) * plot.InteriorObjectsRadius))
                    Case Else
                        radius = CSng(scale * Math.Abs(circle / plot.NumMagnitudeCircles * plot.InteriorObjectsRadius))
                End Select

                ' A non-positive radius ends the method, so the labels for any later circles are
                ' not written either.
                If radius <= 0 Then Exit Sub

                diameter = radius + radius

                left = centerX - radius
                top = centerY - radius

                ComputeLabelPosition(labelAngle, radius, centerX, centerY, textWidth, textHeight, plot.MagnitudeLabelShiftHorizontal, plot.MagnitudeLabelShiftVertical, labelX, labelY)

                AxisUtil.WriteTextLine(labelText, textWidth, textHeight, CInt(labelX), CInt(labelY), 1, gr)
            Next
        End Sub

        ''' <summary>
        ''' Writes one label per major tick just outside the reference circle. Data types 3, 5 and 6
        ''' use text from GetAngularLabel, while the other types show ConvertTickValue of the angle
        ''' with a shared number format. A first pass over the numeric values chooses the decimals,
        ''' and a second pass writes the labels. Direction changes only the text: with a non-zero
        ''' Direction, a tick at 90 degrees is labelled as 270, but it sits at the same screen
        ''' position.
        ''' </summary>
        Public Sub DrawReferenceCircleLabels(ByVal plot As ScatterPlots.RosePlotType, ByVal centerX As Single, ByVal centerY As Single, ByRef gr As System.Drawing.Graphics)

            Dim tickAngle, value, labelAngle, radius, diameter As Single
            Dim tick As Integer
            Dim largest, smallest As Double
            Dim labelOffset, scale As Single
            Dim labelText As ScatterPlots.TextLineStructure

            labelText = DirectCast(plot.ReferenceCircleLabelFont.Clone(), ScatterPlots.TextLineStructure)
            Dim textHeight, textWidth, labelX, left, labelY, top As Single

            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)

            'find the first and last values
            smallest = 1.0E+308
            largest = -1.0E+308

            For tick = 1 To plot.ReferenceCircleNumMajorTicks

                ' Label angles start at 0 and step by 360 / N: with 8 ticks they are 0, 45, ...,
                ' 315. These are the same positions as the major ticks, whose tick / N × 360
                ' reaches 360 where the labels use 0.
                tickAngle = CSng((360 * (tick - 1)) / plot.ReferenceCircleNumMajorTicks)
                'adjust for the data types here
                If plot.DataType = 5 Then
                    tickAngle = CSng(tickAngle + 25.714285714285715)
                End If
                If plot.DataType = 6 Then
                    tickAngle = CSng(tickAngle + 15.0)
                End If

                'adjust for the direction here
                Select Case plot.Direction
                    Case 0
                        labelAngle = tickAngle
                    Case Else
                        If tickAngle = 0 Then
                            labelAngle = tickAngle
                        Else
                            labelAngle = 360 - tickAngle
                        End If
                End Select

                ' Text data types add no numeric value, so they are left out of the smallest and
                ' largest values that decide the decimals.
                Select Case plot.DataType
                    Case 3, 5, 6
                        'these use text labels
                        Continue For
                End Select

                value = ConvertTickValue(plot.DataType, labelAngle)

                If value > largest Then largest = value
                If value < smallest Then smallest = value

            Next

            Select Case plot.DataType
                Case 3, 5, 6
                    'text labels need no number format
                Case Else
                    If plot.ReferenceCircleLabelFormat.DecimalsAuto Then
                        If largest > smallest Then
                            PlotShapeDrawer.SetAutoDecimals(smallest, largest, plot.ReferenceCircleLabelFormat)
                        Else
                            plot.ReferenceCircleLabelFormat.NumDecimals = 0
                        End If
                    Else
                        plot.ReferenceCircleLabelFormat.NumDecimals = plot.ReferenceCircleLabelFormat.NumCustomDecimals
                    End If
                    plot.ReferenceCircleLabelFormat.UpdateFormatString()

            End Select

            For tick = 1 To plot.ReferenceCircleNumMajorTicks

                tickAngle = CSng((360 * (tick - 1)) / plot.ReferenceCircleNumMajorTicks)
                'adjust for the data types here
                If plot.DataType = 5 Then
                    tickAngle = CSng(tickAngle + 25.714285714285715)
                End If
                If plot.DataType = 6 Then
                    tickAngle = CSng(tickAngle + 15.0)
                End If

                Select Case plot.Direction
                    Case 0
                        labelAngle = tickAngle
                    Case Else
                        If tickAngle = 0 Then
                            labelAngle = tickAngle
                        Else
                            labelAngle = 360 - tickAngle
                        End If
                End Select

                Select Case plot.DataType
                    Case 3, 5, 6
                        ' Text labels are chosen by labelAngle, so the reverse direction also
                        ' mirrors which name appears at each position.
                        labelText.Text = GetAngularLabel(plot.DataType, labelAngle)
                    Case Else
                        value = ConvertTickValue(plot.DataType, labelAngle)
                        labelText.Text = Format(value, plot.ReferenceCircleLabelFormat.OutNumberFormatString)
                End Select

                labelText.HortAlign(0) = 0
                labelText.VertAlign(0) = 0

                'measure the string to find how far out along the radius it goes
                PlotMath.GetTextSize(labelText, textWidth, textHeight, gr)

                ' The extra distance depends on the angle the label sits at, and pushes wide text
                ' further out where the ray is near horizontal. Note that the reverse direction
                ' measures this angle as 360 − tickAngle + ReferenceAngle.
                Select Case plot.Direction
                    Case 0
                        labelOffset = ComputeLabelOffset(tickAngle + plot.ReferenceAngle, textWidth, textHeight)
                    Case Else
                        labelOffset = ComputeLabelOffset(360 - tickAngle + plot.ReferenceAngle, textWidth, textHeight)
                End Select

                ' The label circle is the reference radius plus the configured extra distance plus
                ' the text-dependent offset, all multiplied by the common scale factor.
                radius = scale * Math.Abs(plot.ReferenceCircleRadius + plot.ReferenceCircleLabelRadiusAdd + labelOffset)
                If radius <= 0 Then Exit Sub

                diameter = radius + radius

                left = centerX - radius
                top = centerY - radius

                ' The position always uses tickAngle + ReferenceAngle, whatever the direction, and
                ' is centred on the text's measured size.
                ComputeLabelPosition(tickAngle + plot.ReferenceAngle, radius, centerX, centerY, textWidth, textHeight, 0, 0, labelX, labelY)

                AxisUtil.WriteTextLine(labelText, textWidth, textHeight, CInt(labelX), CInt(labelY), 1, gr)
            Next

        End Sub

        ''' <summary>
        ''' Turns a label angle into the number shown for numeric data types. For 90 degrees, type 0
        ''' gives 90, type 1 gives about 1.5708, type 2 gives 45 and type 4 gives 6. Types not
        ''' listed return the angle unchanged.
        ''' </summary>
        Public Function ConvertTickValue(ByVal dataType As Integer, ByVal angle As Single) As Single

            Select Case dataType
                Case 0
                    Return angle
                Case 2
                    'convert to hours
                    Return angle / 2
                Case 1
                    'convert to radians
                    Return CSng(6.28318530717958 * angle / 360.0)
                Case 4
                    Return angle / 15
                Case Else
                    Return angle
            End Select

        End Function

        ''' <summary>
        ''' Picks a table string for a text data type by the sector the angle falls in, each sector
        ''' including its upper edge. Type 3 uses 16 sectors of 22.5 degrees with edges at 11.25 +
        ''' 22.5k, and angles above 348.75 reuse the first sector's string. Type 6 uses 12 sectors
        ''' of 30 degrees, and type 5 uses 7 sectors with edges at multiples of 360 / 7. Any other
        ''' type returns the angle as text. For 100 degrees, type 3 returns its fifth string and
        ''' type 6 its fourth.
        ''' </summary>
        Public Function GetAngularLabel(ByVal dataType As Integer, ByVal angle As Single) As String

            Select Case dataType

                Case 3
                    'compass directions
                    If angle <= 11.25 Then
                        Return StringTable.GetString(473779)
                    ElseIf angle <= 33.75 Then
                        Return StringTable.GetString(571360)
                    ElseIf angle <= 56.25 Then
                        Return StringTable.GetString(571367)
                    ElseIf angle <= 78.75 Then
                        Return StringTable.GetString(571372)
                    ElseIf angle <= 101.25 Then
                        Return StringTable.GetString(191240)
                    ElseIf angle <= 123.75 Then
                        Return StringTable.GetString(571379)
                    ElseIf angle <= 146.25 Then
                        Return StringTable.GetString(571386)
                    ElseIf angle <= 168.75 Then
                        Return StringTable.GetString(571391)
                    ElseIf angle <= 191.25 Then
                        Return StringTable.GetString(554423)
                    ElseIf angle <= 213.75 Then
                        Return StringTable.GetString(571398)
                    ElseIf angle <= 236.25 Then
                        Return StringTable.GetString(571405)
                    ElseIf angle <= 258.75 Then
                        Return StringTable.GetString(571410)
                    ElseIf angle <= 281.25 Then
                        Return StringTable.GetString(180486)
                    ElseIf angle <= 303.75 Then
                        Return StringTable.GetString(571417)
                    ElseIf angle <= 326.25 Then
                        Return StringTable.GetString(463142)
                    ElseIf angle <= 348.75 Then
                        Return StringTable.GetString(571424)
                    Else
                        Return StringTable.GetString(473779)
                    End If

                Case 6
                    'months
                    If angle <= 30.0 Then
                        Return StringTable.GetString(553932)
                    ElseIf angle <= 60.0 Then
                        Return StringTable.GetString(553947)
                    ElseIf angle <= 90.0 Then
                        Return StringTable.GetString(553964)
                    ElseIf angle <= 120.0 Then
                        Return StringTable.GetString(553975)
                    ElseIf angle <= 150.0 Then
                        Return StringTable.GetString(553986)
                    ElseIf angle <= 180.0 Then
                        Return StringTable.GetString(553993)
                    ElseIf angle <= 210.0 Then
                        Return StringTable.GetString(554002)
                    ElseIf angle <= 240.0 Then
                        Return StringTable.GetString(554011)
                    ElseIf angle <= 270.0 Then
                        Return StringTable.GetString(554024)
                    ElseIf angle <= 300.0 Then
                        Return StringTable.GetString(554043)
                    ElseIf angle <= 330.0 Then
                        Return StringTable.GetString(554058)
                    Else
                        Return StringTable.GetString(554075)
                    End If

                Case 5
                    'seven segments
                    If angle <= 51.42857142857143 Then
                        Return StringTable.GetString(571431)
                    ElseIf angle <= 102.85714285714286 Then
                        Return StringTable.GetString(571444)
                    ElseIf angle <= 154.28571428571428 Then
                        Return StringTable.GetString(571459)
                    ElseIf angle <= 205.71428571428572 Then
                        Return StringTable.GetString(571478)
                    ElseIf angle <= 257.14285714285717 Then
                        Return StringTable.GetString(571495)
                    ElseIf angle <= 308.57142857142856 Then
                        Return StringTable.GetString(571508)
                    Else
                        Return StringTable.GetString(571525)
                    End If

                Case Else
                    Return CStr(angle)

            End Select

        End Function

        ''' <summary>
        ''' Returns extra radius so that a label's near edge clears the circle. The angle is wrapped
        ''' to 0..360 and selects a 15-degree sector. Sectors near the horizontal (below 45, 135 to
        ''' 225, and 315 and above) use a fraction of the text width, while sectors near the
        ''' vertical use a fraction of the height. For angle 10 and a width of 50 the offset is 50 /
        ''' 10 = 5; for angle 95 and a height of 20 it is 20 / 10 = 2.
        ''' </summary>
        Public Function ComputeLabelOffset(ByVal angle As Single, ByVal textWidth As Single, ByVal textHeight As Single) As Single

            'converts to 0-360
            Dim normalized As Single
            normalized = angle

            If normalized > 360 Then
                Do Until normalized <= 360
                    normalized -= 360
                Loop
            End If
            If normalized < 0 Then
                Do Until normalized >= 0
                    normalized += 360
                Loop
            End If

            Dim heightDivisor As Single
            Dim padA As Single = 5.0
            Dim padB As Single = 5.0
            heightDivisor = 9.0
            Dim offset, cornerDivisor As Single
            Dim widthDivisor As Single = 9.0
            Dim wideDivisor As Single = 10.0
            cornerDivisor = 12.0

            If normalized < 15 Then
                offset = textWidth / wideDivisor
            ElseIf normalized < 30 Then
                offset = textWidth / widthDivisor
            ElseIf normalized < 45 Then
                offset = textWidth / (cornerDivisor - 1)
            ElseIf normalized < 60 Then
                offset = textHeight / (heightDivisor - 1)
            ElseIf normalized < 75 Then
                offset = textHeight / heightDivisor
            ElseIf normalized < 90 Then
                offset = textHeight / (heightDivisor + 1)
            ElseIf normalized < 105 Then
                offset = textHeight / (heightDivisor + 1)
            ElseIf normalized < 120 Then
                offset = textHeight / heightDivisor
            ElseIf normalized < 135 Then
                offset = textHeight / (heightDivisor - 1)
            ElseIf normalized < 150 Then
                offset = textWidth / (cornerDivisor - 1)
            ElseIf normalized < 165 Then
                offset = textWidth / widthDivisor
            ElseIf normalized < 180 Then
                offset = textWidth / (wideDivisor - 1)
            ElseIf normalized < 195 Then
                offset = textWidth / (wideDivisor - 1)
            ElseIf normalized < 210 Then
                offset = textWidth / widthDivisor
            ElseIf normalized < 225 Then
                offset = textWidth / wideDivisor
            ElseIf normalized < 240 Then
                offset = textHeight / (padB + 1)
            ElseIf normalized < 255 Then
                offset = textHeight / (widthDivisor + 1)
            ElseIf normalized < 270 Then
                offset = textHeight / heightDivisor
            ElseIf normalized < 285 Then
                offset = textHeight / heightDivisor
            ElseIf normalized < 300 Then
                offset = textHeight / (padA + 1)
            ElseIf normalized < 315 Then
                offset = textHeight / (padB + 1)
            ElseIf normalized < 330 Then
                offset = textWidth / (wideDivisor - 1)
            ElseIf normalized < 345 Then
                offset = textWidth / widthDivisor
            Else
                offset = textWidth / wideDivisor
            End If

            Return offset

        End Function

        ''' <summary>
        ''' Draws a straight mean-direction line from start to end with the given line's colour,
        ''' width, dash pattern and end caps. scale × |MeanLineRadius| only sizes the brush bounds,
        ''' a square of that radius around the start point grown by the line width, so a gradient
        ''' runs across the line's reach. When that radius is not positive, nothing is drawn.
        ''' </summary>
        Public Sub DrawMeanLine(ByVal plot As ScatterPlots.RosePlotType, ByVal line As ScatterPlots.LineStructure, ByVal startX As Single, ByVal startY As Single, ByVal endX As Single, ByVal endY As Single, ByRef gr As System.Drawing.Graphics)

            Dim fill As ScatterPlots.FillStructure
            Dim radius, diameter As Single
            Dim brush As System.Drawing.Brush
            Dim pen As System.Drawing.Pen
            Dim bounds As System.Drawing.RectangleF
            Dim scale As Single
            Dim lineWidth As Integer
            Dim left, top As Single

            fill = DirectCast(line.Fill.Clone(), ScatterPlots.FillStructure)

            lineWidth = line.Style.Width

            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)

            radius = scale * Math.Abs(plot.MeanLineRadius)
            If radius <= 0 Then Exit Sub

            diameter = radius + radius

            left = startX - radius
            top = startY - radius

            fill.Bounds.Height = diameter + lineWidth
            fill.Bounds.Width = diameter + lineWidth
            fill.Bounds.X = left - (lineWidth / 2.0)
            fill.Bounds.Y = top - (lineWidth / 2.0)
            PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(line.Transparency), 1, fill, brush)
            gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            bounds = New System.Drawing.RectangleF(left, top, diameter, diameter)

            pen = New System.Drawing.Pen(brush, lineWidth)
            PlotWriter2.SetDashPattern(line.Style.Pattern.PatternChoice, pen)

            PlotWriter2.SetLineCap(0, line.Style.BeginArrow, pen)
            PlotWriter2.SetLineCap(1, line.Style.EndArrow, pen)
            gr.DrawLine(pen, startX, startY, endX, endY)
            brush.Dispose()
            pen.Dispose()

        End Sub

        ''' <summary>
        ''' Returns the top-left corner of a label centred on the point radius away from the centre
        ''' along the angle, counterclockwise on screen as in ComputeTickPoints, and then shifted.
        ''' shiftX moves the label right, and shiftY moves it up because it is subtracted from Y.
        ''' With centre (200, 200), angle 0, radius 100, text 40 by 10 and a vertical shift of 5,
        ''' the point (300, 200) becomes (280, 195) and then (280, 190).
        ''' </summary>
        Public Sub ComputeLabelPosition(ByVal angle As Single, ByVal radius As Single, ByVal centerX As Single, ByVal centerY As Single, ByVal textWidth As Single, ByVal textHeight As Single, ByVal shiftX As Single, ByVal shiftY As Single, ByRef labelX As Single, ByRef labelY As Single)

            Const twoPi As Double = 6.28318530717958

            If angle > 360 Then
                Do Until angle <= 360
                    angle -= 360
                Loop
            End If
            If angle < 0 Then
                Do Until angle >= 0
                    angle += 360
                Loop
            End If

            If angle < 90 Then
                angle = (twoPi * angle) / 360.0
                labelX = CSng(centerX + Math.Cos(angle) * radius)
                labelY = CSng(centerY - Math.Sin(angle) * radius)
            ElseIf angle < 180 Then
                angle = (twoPi * (180 - angle)) / 360.0
                labelX = CSng(centerX - Math.Cos(angle) * radius)
                labelY = CSng(centerY - Math.Sin(angle) * radius)
            ElseIf angle < 270 Then
                angle = (twoPi * (angle - 180)) / 360.0
                labelX = CSng(centerX - Math.Cos(angle) * radius)
                labelY = CSng(centerY + Math.Sin(angle) * radius)
            Else
                angle = (twoPi * (360 - angle)) / 360.0
                labelX = CSng(centerX + Math.Cos(angle) * radius)
                labelY = CSng(centerY + Math.Sin(angle) * radius)
            End If

            'center the label on the point, then shift it
            labelX = labelX - (textWidth / 2)
            labelY = labelY - (textHeight / 2)

            labelX = labelX + shiftX
            labelY = labelY - shiftY
        End Sub

        ''' <summary>
        ''' Rounds a magnitude up to the next step of a fixed ladder: steps of 1 up to 10, then 15
        ''' to 50 by 5, 60 to 100 by 10, 150 to 500 by 50, 600 to 1000 by 100, and the same pattern
        ''' in each decade up to 1,000,000. Any value at or below 1, including 0 and negative
        ''' values, becomes 1. Values above 1,000,000 come back unchanged. For example, 37 gives 40,
        ''' 120 gives 150 and 1,200 gives 1,500.
        ''' </summary>
        Public Function RoundUpToNiceValue(ByVal value As Single) As Single

            Dim nice As Single
            If value <= 1.0F Then
                nice = 1.0F
            ElseIf value <= 2.0F Then
                nice = 2.0F
            ElseIf value <= 3.0F Then
                nice = 3.0F
            ElseIf value <= 4.0F Then
                nice = 4.0F
            ElseIf value <= 5.0F Then
                nice = 5.0F

            ElseIf value <= 6.0F Then
                nice = 6.0F
            ElseIf value <= 7.0F Then
                nice = 7.0F
            ElseIf value <= 8.0F Then
                nice = 8.0F
            ElseIf value <= 9.0F Then
                nice = 9.0F
            ElseIf value <= 10.0F Then
                nice = 10.0F

            ElseIf value <= 15.0F Then
                nice = 15.0F
            ElseIf value <= 20.0F Then
                nice = 20.0F
            ElseIf value <= 25.0F Then
                nice = 25.0F
            ElseIf value <= 30.0F Then
                nice = 30.0F
            ElseIf value <= 35.0F Then
                nice = 35.0F
            ElseIf value <= 40.0F Then
                nice = 40.0F
            ElseIf value <= 45.0F Then
                nice = 45.0F
            ElseIf value <= 50.0F Then
                nice = 50.0F

            ElseIf value <= 60.0F Then
                nice = 60.0F
            ElseIf value <= 70.0F Then
                nice = 70.0F
            ElseIf value <= 80.0F Then
                nice = 80.0F
            ElseIf value <= 90.0F Then
                nice = 90.0F
            ElseIf value <= 100.0F Then
                nice = 100.0F

            ElseIf value <= 150.0F Then
                nice = 150.0F
            ElseIf value <= 200.0F Then
                nice = 200.0F
            ElseIf value <= 250.0F Then
                nice = 250.0F
            ElseIf value <= 300.0F Then
                nice = 300.0F
            ElseIf value <= 350.0F Then
                nice = 350.0F
            ElseIf value <= 400.0F Then
                nice = 400.0F
            ElseIf value <= 450.0F Then
                nice = 450.0F
            ElseIf value <= 500.0F Then
                nice = 500.0F

            ElseIf value <= 600.0F Then
                nice = 600.0F
            ElseIf value <= 700.0F Then
                nice = 700.0F
            ElseIf value <= 800.0F Then
                nice = 800.0F
            ElseIf value <= 900.0F Then
                nice = 900.0F
            ElseIf value <= 1000.0F Then
                nice = 1000.0F

            ElseIf value <= 1500.0F Then
                nice = 1500.0F
            ElseIf value <= 2000.0F Then
                nice = 2000.0F
            ElseIf value <= 2500.0F Then
                nice = 2500.0F
            ElseIf value <= 3000.0F Then
                nice = 3000.0F
            ElseIf value <= 3500.0F Then
                nice = 3500.0F
            ElseIf value <= 4000.0F Then
                nice = 4000.0F
            ElseIf value <= 4500.0F Then
                nice = 4500.0F
            ElseIf value <= 5000.0F Then
                nice = 5000.0F

            ElseIf value <= 6000.0F Then
                nice = 6000.0F
            ElseIf value <= 7000.0F Then
                nice = 7000.0F
            ElseIf value <= 8000.0F Then
                nice = 8000.0F
            ElseIf value <= 9000.0F Then
                nice = 9000.0F
            ElseIf value <= 10000.0F Then
                nice = 10000.0F

            ElseIf value <= 15000.0F Then
                nice = 15000.0F
            ElseIf value <= 20000.0F Then
                nice = 20000.0F
            ElseIf value <= 25000.0F Then
                nice = 25000.0F
            ElseIf value <= 30000.0F Then
                nice = 30000.0F
            ElseIf value <= 35000.0F Then
                nice = 35000.0F
            ElseIf value <= 40000.0F Then
                nice = 40000.0F
            ElseIf value <= 45000.0F Then
                nice = 45000.0F
            ElseIf value <= 50000.0F Then
                nice = 50000.0F

            ElseIf value <= 60000.0F Then
                nice = 60000.0F
            ElseIf value <= 70000.0F Then
                nice = 70000.0F
            ElseIf value <= 80000.0F Then
                nice = 80000.0F
            ElseIf value <= 90000.0F Then
                nice = 90000.0F
            ElseIf value <= 100000.0F Then
                nice = 100000.0F

            ElseIf value <= 150000.0F Then
                nice = 150000.0F
            ElseIf value <= 200000.0F Then
                nice = 200000.0F
            ElseIf value <= 250000.0F Then
                nice = 250000.0F
            ElseIf value <= 300000.0F Then
                nice = 300000.0F
            ElseIf value <= 350000.0F Then
                nice = 350000.0F
            ElseIf value <= 400000.0F Then
                nice = 400000.0F
            ElseIf value <= 450000.0F Then
                nice = 450000.0F
            ElseIf value <= 500000.0F Then
                nice = 500000.0F

            ElseIf value <= 600000.0F Then
                nice = 600000.0F
            ElseIf value <= 700000.0F Then
                nice = 700000.0F
            ElseIf value <= 800000.0F Then
                nice = 800000.0F
            ElseIf value <= 900000.0F Then
                nice = 900000.0F
            ElseIf value <= 1000000.0F Then
                nice = 1000000.0F

            Else
                nice = value

            End If

            Return nice

        End Function

        ''' <summary>
        ''' Gives the scale for all rose radii and lengths: the smaller of width and height divided
        ''' by 270, so 400 by 300 gives about 1.11. The Integer size is divided by a Double, so the
        ''' quotient is not truncated before CSng.
        ''' </summary>
        Public Function ComputeScaleFactor(ByVal width As Integer, ByVal height As Integer) As Single

            Dim factor As Single

            Dim size As Integer

            If width < height Then
                size = width
            Else
                size = height
            End If

            factor = CSng(size / 270.0)

            Return factor

        End Function

        ''' <summary>
        ''' Same as ComputeScaleFactor but divides by 500, so 400 by 300 gives 0.6.
        ''' </summary>
        Public Function ComputeHalfScaleFactor(ByVal width As Integer, ByVal height As Integer) As Single

            Dim factor As Single

            Dim size As Integer

            If width < height Then
                size = width
            Else
                size = height
            End If

            factor = CSng(size / 500.0)

            Return factor

        End Function

        ''' <summary>
        ''' Converts the rose origin, world point (50, 50), to pixels through the intercepts and
        ''' slopes PlotRose set on axes 2 and 0, then draws the reference circle around it.
        ''' </summary>
        Public Sub DrawReferenceCircleAtOrigin(ByVal plot As ScatterPlots.RosePlotType, ByRef gr As System.Drawing.Graphics, ByRef worker As System.ComponentModel.BackgroundWorker)

            Dim centerX, centerY As Single
            Dim originX As Single = 50.0F
            Dim originY As Single = 50.0F

            'the origin is always at 50,50 in world coordinates
            centerX = PlotMath.WorldToPixel(originX, originX, plot.Axis(2).Intercept, plot.Axis(2).Slope)
            centerY = PlotMath.WorldToPixel(originY, originY, plot.Axis(0).Intercept, plot.Axis(0).Slope)

            DrawReferenceCircle(plot, centerX, centerY, gr)

        End Sub

        ''' <summary>
        ''' Centres the magnitude circles on the same origin pixel as the other rose layers.
        ''' </summary>
        Public Sub DrawMagnitudeCirclesAtOrigin(ByVal plot As ScatterPlots.RosePlotType, ByRef gr As System.Drawing.Graphics, ByRef worker As System.ComponentModel.BackgroundWorker)

            Dim centerX, centerY As Single
            Dim originX As Single = 50.0F
            Dim originY As Single = 50.0F

            'the origin is always at 50,50 in world coordinates
            centerX = PlotMath.WorldToPixel(originX, originX, plot.Axis(2).Intercept, plot.Axis(2).Slope)
            centerY = PlotMath.WorldToPixel(originY, originY, plot.Axis(0).Intercept, plot.Axis(0).Slope)

            DrawMagnitudeCircles(plot, centerX, centerY, gr)

        End Sub

        ''' <summary>
        ''' Centres the radial axes on the same origin pixel as the other rose layers.
        ''' </summary>
        Public Sub DrawRadialAxesAtOrigin(ByVal plot As ScatterPlots.RosePlotType, ByRef gr As System.Drawing.Graphics, ByRef worker As System.ComponentModel.BackgroundWorker)

            Dim centerX, centerY As Single
            Dim originX As Single = 50.0F
            Dim originY As Single = 50.0F

            'the origin is always at 50,50 in world coordinates
            centerX = PlotMath.WorldToPixel(originX, originX, plot.Axis(2).Intercept, plot.Axis(2).Slope)
            centerY = PlotMath.WorldToPixel(originY, originY, plot.Axis(0).Intercept, plot.Axis(0).Slope)

            DrawRadialAxes(plot, centerX, centerY, gr)
        End Sub

        ''' <summary>
        ''' Centres the major tickmarks on the same origin pixel as the reference circle they sit
        ''' on.
        ''' </summary>
        Public Sub DrawMajorTickmarksAtOrigin(ByVal plot As ScatterPlots.RosePlotType, ByRef gr As System.Drawing.Graphics, ByRef worker As System.ComponentModel.BackgroundWorker)

            Dim centerX, centerY As Single
            Dim originX As Single = 50.0F
            Dim originY As Single = 50.0F

            'the origin is always at 50,50 in world coordinates
            centerX = PlotMath.WorldToPixel(originX, originX, plot.Axis(2).Intercept, plot.Axis(2).Slope)
            centerY = PlotMath.WorldToPixel(originY, originY, plot.Axis(0).Intercept, plot.Axis(0).Slope)

            DrawMajorTickmarks(plot, centerX, centerY, gr)

        End Sub

        Public Sub DrawMinorTickmarksAtOrigin(ByVal plot As ScatterPlots.RosePlotType, ByRef gr As System.Drawing.Graphics, ByRef worker As System.ComponentModel.BackgroundWorker)

            Dim centerX, centerY As Single
            Dim originX As Single = 50.0F
            Dim originY As Single = 50.0F

            'the origin is always at 50,50 in world coordinates
            centerX = PlotMath.WorldToPixel(originX, originX, plot.Axis(2).Intercept, plot.Axis(2).Slope)
            centerY = PlotMath.WorldToPixel(originY, originY, plot.Axis(0).Intercept, plot.Axis(0).Slope)

            ' Minor tick angles divide by the major tick count, so they are drawn only when there
            ' is at least one major tick.
            If plot.ReferenceCircleNumMajorTicks > 0 Then DrawMinorTickmarks(plot, centerX, centerY, gr)

        End Sub

        ''' <summary>
        ''' Centres the reference labels on the same origin pixel as the reference circle and its
        ''' ticks.
        ''' </summary>
        Public Sub DrawReferenceLabelsAtOrigin(ByVal plot As ScatterPlots.RosePlotType, ByRef gr As System.Drawing.Graphics, ByRef worker As System.ComponentModel.BackgroundWorker)

            Dim centerX, centerY As Single
            Dim originX As Single = 50.0F
            Dim originY As Single = 50.0F

            'the origin is always at 50,50 in world coordinates
            centerX = PlotMath.WorldToPixel(originX, originX, plot.Axis(2).Intercept, plot.Axis(2).Slope)
            centerY = PlotMath.WorldToPixel(originY, originY, plot.Axis(0).Intercept, plot.Axis(0).Slope)

            DrawReferenceCircleLabels(plot, centerX, centerY, gr)

        End Sub

        ''' <summary>
        ''' Turns a value into an x/y offset from the rose centre at distance radius + stackOffset.
        ''' The value is scaled to degrees by 360 / |maxAngle − minAngle|, which leaves it unchanged
        ''' for the 0..360 span the callers use. It is then negated for Direction 0, reduced by
        ''' referenceAngle and wrapped into 0..360. Every quadrant branch reduces to offsetX = r ×
        ''' cos(angle) and offsetY = r × sin(angle). Because Y grows downward, increasing angles
        ''' turn clockwise on screen. For value 90, radius 10 and reference 0, direction 1 gives
        ''' about (0, 10) and direction 0 about (0, −10).
        ''' </summary>
        Public Function ComputeBarPoint(ByRef offsetX As Single, ByRef offsetY As Single, ByVal value As Single, ByVal radius As Single, ByVal stackOffset As Single, ByVal minAngle As Single, ByVal maxAngle As Single, ByVal direction As Integer, ByVal referenceAngle As Integer) As Single

            Const twoPi As Double = 6.28318530717958

            Dim radians As Single
            Dim span As Double
            Dim result, cosPart, sinPart As Single
            Dim angle As Double = value

            span = Math.Abs(maxAngle - minAngle)
            'convert to degrees
            angle = 360 * angle / span
            Select Case direction
                Case 0
                    'reverse the sweep
                    angle = -angle
            End Select

            angle -= referenceAngle

            If angle > 360.0 Then
                Do Until angle <= 360.0
                    angle -= 360.0
                Loop
            End If
            If angle < 0.0 Then
                Do Until angle >= 0.0
                    angle += 360.0
                Loop
            End If

            If angle < 90 Then
                radians = twoPi * angle / 360.0
                cosPart = Math.Cos(radians) * (radius + stackOffset)
                offsetX = cosPart
                sinPart = Math.Sin(radians) * (radius + stackOffset)
                offsetY = sinPart
            ElseIf angle < 180 Then
                radians = (twoPi * (180.0 - angle)) / 360.0
                cosPart = Math.Cos(radians) * (radius + stackOffset)
                offsetX = -cosPart
                sinPart = Math.Sin(radians) * (radius + stackOffset)
                offsetY = sinPart
            ElseIf angle < 270 Then
                radians = (twoPi * (angle - 180.0)) / 360.0
                cosPart = Math.Cos(radians) * (radius + stackOffset)
                offsetX = -cosPart
                sinPart = Math.Sin(radians) * (radius + stackOffset)
                offsetY = -sinPart
            Else
                radians = (twoPi * (360.0 - angle)) / 360.0
                cosPart = Math.Cos(radians) * (radius + stackOffset)
                offsetX = cosPart
                sinPart = Math.Sin(radians) * (radius + stackOffset)
                offsetY = -sinPart
            End If

            Return result

        End Function

        ''' <summary>
        ''' Handles the angle and offset exactly as ComputeBarPoint does, and also returns baseX and
        ''' baseY. These are the point on the histogram base ring, at scale ×
        ''' |InteriorObjectsRadius| × HistogramBasePercent / 100 along the same direction. With
        ''' scale 2, a radius of 160 and a 25 percent base, the base point is 80 units out.
        ''' </summary>
        Public Function ComputeHistogramPoint(ByVal plot As ScatterPlots.RosePlotType, ByRef offsetX As Single, ByRef offsetY As Single, ByRef baseX As Single, ByRef baseY As Single, ByVal value As Single, ByVal radius As Single, ByVal stackOffset As Single, ByVal minAngle As Single, ByVal maxAngle As Single, ByVal direction As Integer, ByVal referenceAngle As Integer) As Single

            Const twoPi As Double = 6.28318530717958

            Dim radians, baseRadius As Single
            Dim span As Double
            Dim result, scale, cosPart, sinPart As Single
            Dim angle As Double = value

            scale = ComputeScaleFactor(plot.PD.DataWidth, plot.PD.DataHeight)
            span = Math.Abs(maxAngle - minAngle)

            'convert to degrees
            angle = 360 * angle / span

            Select Case direction
                Case 0
                    'reverse the sweep
                    angle = -angle
            End Select

            angle -= referenceAngle

            If angle > 360.0 Then
                Do Until angle <= 360.0
                    angle -= 360.0
                Loop
            End If
            If angle < 0.0 Then
                Do Until angle >= 0.0
                    angle += 360.0
                Loop
            End If

            baseRadius = scale * Math.Abs(plot.InteriorObjectsRadius) * plot.HistogramBasePercent / 100

            If angle < 90 Then
                radians = twoPi * angle / 360.0
                cosPart = Math.Cos(radians) * (radius + stackOffset)
                offsetX = cosPart
                baseX = Math.Cos(radians) * baseRadius
                sinPart = Math.Sin(radians) * (radius + stackOffset)
                offsetY = sinPart
                baseY = Math.Sin(radians) * baseRadius
            ElseIf angle < 180 Then
                radians = (twoPi * (180.0 - angle)) / 360.0
                cosPart = Math.Cos(radians) * (radius + stackOffset)
                offsetX = -cosPart
                baseX = -Math.Cos(radians) * baseRadius
                sinPart = Math.Sin(radians) * (radius + stackOffset)
                offsetY = sinPart
                baseY = Math.Sin(radians) * baseRadius
            ElseIf angle < 270 Then
                radians = (twoPi * (angle - 180.0)) / 360.0
                cosPart = Math.Cos(radians) * (radius + stackOffset)
                offsetX = -cosPart
                baseX = -Math.Cos(radians) * baseRadius
                sinPart = Math.Sin(radians) * (radius + stackOffset)
                offsetY = -sinPart
                baseY = -Math.Sin(radians) * baseRadius
            Else
                radians = (twoPi * (360.0 - angle)) / 360.0
                cosPart = Math.Cos(radians) * (radius + stackOffset)
                offsetX = cosPart
                baseX = Math.Cos(radians) * baseRadius
                sinPart = Math.Sin(radians) * (radius + stackOffset)
                offsetY = -sinPart
                baseY = -Math.Sin(radians) * baseRadius
            End If

            Return result

        End Function

        ''' <summary>
        ''' Fills names(0) through names(15), 16 entries, with table strings in a fixed order. ReDim
        ''' discards whatever the array held before.
        ''' </summary>
        Public Sub LoadCompassNames(ByRef names() As String)
            ReDim names(15)
            names(0) = StringTable.GetString(16171)
            names(1) = StringTable.GetString(9046)
            names(2) = StringTable.GetString(26456)
            names(3) = StringTable.GetString(26479)
            names(4) = StringTable.GetString(37796)
            names(5) = StringTable.GetString(24172)
            names(6) = StringTable.GetString(380191)
            names(7) = StringTable.GetString(571538)
            names(8) = StringTable.GetString(380507)
            names(9) = StringTable.GetString(571571)
            names(10) = StringTable.GetString(381054)
            names(11) = StringTable.GetString(381514)
            names(12) = StringTable.GetString(370242)
            names(13) = StringTable.GetString(369590)
            names(14) = StringTable.GetString(571594)
            names(15) = StringTable.GetString(571647)
        End Sub

        ''' <summary>
        ''' Builds the identity lookup 0..15 and reports its last index, 15, through lastIndex.
        ''' PlotRose maps each plot.Order entry through this table, so every entry must lie in
        ''' 0..15.
        ''' </summary>
        Public Sub InitOrderIndices(ByRef lastIndex As Integer, ByRef order() As Integer)
            order = New Integer() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
            lastIndex = order.Length - 1
        End Sub

    End Module

End Namespace
