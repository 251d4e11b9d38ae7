' Draws a rose diagram and prepares the plot that contains it. SetAxisParameters copies colours,
' widths and on/off flags from report cells into an axis record. RunPlotStage performs numbered
' setup steps whose order matters: stage 4 creates the font handle that stage 5 assigns to every
' group symbol, and stage 7 finishes the plot. DrawRosePlot maps data coordinates, with the rose
' centered on the origin, to device coordinates using one shared formula. It then draws the
' circle, degree lines, points, petals or histogram bars and group means as selected by
' rose.PlotObjects, passing every angle through ComputeSinCosPair so offset and direction apply
' the same way to all of them.
Namespace Reporting
Partial Module RoseStatistics
    ''' <summary>
    ''' A cell index of 0 or less leaves that part of the axis unchanged. Style cells hold the
    ''' colour in Values(0) and the width in Values(1); active cells hold the flag in Values(0).
    ''' </summary>
    Public Sub SetAxisParameters(ByRef axis As ScatterPlots.AxisParmsType, ByRef cells() As ReportTypes.CellRecord, ByRef styleCell As Integer, ByRef activeCell As Integer, ByRef majorStyleCell As Integer, ByRef majorActiveCell As Integer, ByRef minorActiveCell As Integer, ByRef minorStyleCell As Integer)
        ' This subroutine loads the axis settings from the given cells.

        If styleCell > 0 Then
            axis.Width = CInt(cells(styleCell).Values(1))
            axis.Color = CInt(cells(styleCell).Values(0))
        End If
        If activeCell > 0 Then
            axis.Active = CInt(cells(activeCell).Values(0))
            ' Line.Active keeps the raw cell value, whereas axis.Active is reduced to 0 or 1
            ' below. DrawRosePlot reads Axis(0).Line.Active as the number of degree lines.
            axis.Line.Active = CInt(cells(activeCell).Values(0))
        End If
        ' This normalisation runs even when activeCell is 0, so any nonzero flag already in the
        ' record becomes 1.
        If axis.Active <> 0 Then
            axis.Active = 1
        End If
        If majorStyleCell > 0 Then
            axis.GridMajor.Color = CInt(cells(majorStyleCell).Values(0))
            axis.GridMajor.Width = CInt(cells(majorStyleCell).Values(1))
        End If
        If majorActiveCell > 0 Then
            axis.GridMajor.Active = CInt(cells(majorActiveCell).Values(0))
        End If
        If minorStyleCell > 0 Then
            axis.GridMinor.Color = CInt(cells(minorStyleCell).Values(0))
            axis.GridMinor.Width = CInt(cells(minorStyleCell).Values(1))
        End If
        If minorActiveCell > 0 Then
            axis.GridMinor.Active = CInt(cells(minorActiveCell).Values(0))
        End If
    End Sub
    ''' <summary>
    ''' Each call performs one stage only, so callers must order the calls. Stage 5 uses the
    ''' fontHandle created by stage 4. Stage 6 and any number not listed do nothing.
    ''' </summary>
    Public Sub RunPlotStage(ByRef stage As Integer, ByRef plot As ScatterPlots.ScatterPlotType, ByRef target As Integer, ByRef symbols() As ScatterPlots.SymType, ByRef labelFont As ScatterPlots.FontType, ByRef fontHandle As Integer, ByRef pageTitle As String, ByRef subsets As ScatterPlots.SPSubsType)
        ' This subroutine performs one stage of the plot setup.
        '
        ' If stage=1, the titles and legend fonts are initialized.
        ' If stage=2, the axis names are updated.
        ' If stage=3, the legend length is computed.
        ' If stage=4, a new page is started and the frame is drawn.
        ' If stage=5, the group pens and brushes are created.
        ' If stage=7, the plot is finished.

        Dim grp, pageFlag, pageHandle As Integer
        Select Case stage
            Case 1
                ' Title1(2) is set first and then copied into the other title slots, so all of
                ' them share its colour and font.
                plot.Legend.NumGroups = plot.PD.NumGroups
                plot.Labs.Title1(2).Color = ReportSettings.TextColors(0)
                plot.Labs.Title1(2).Font = ReportSettings.TextDefaults
                plot.Labs.Title2(2) = plot.Labs.Title1(2)
                plot.Labs.Title2(3) = plot.Labs.Title1(2)
                plot.Labs.Title1(3) = plot.Labs.Title1(2)
                plot.Legend.Label.Font.FontName = ReportSettings.TextDefaults.FontName

                ' Update the axis names.

            Case 2
                ' Axis 3 serves as the horizontal axis and axis 0 as the vertical axis. Each gets
                ' its position label and visibility from its partner axis and the ShowAxis flags.
                AxisDrawer.SetAxisLabel(plot.Axis(3).PositionLabel, plot.Axis(2).Label.Text, plot.Axis(3).Label.Text)
                AxisDrawer.SetAxisLabel(plot.Axis(0).PositionLabel, plot.Axis(1).Label.Text, plot.Axis(0).Label.Text)
                AxisDrawer.SetAxisVisibility(plot.Axis(3).Line.Active, plot.Axis(3).Ref.Active, plot.Meta.ShowAxis(3), plot.Meta.ShowAxis(2))
                AxisDrawer.SetAxisVisibility(plot.Axis(0).Line.Active, plot.Axis(0).Ref.Active, plot.Meta.ShowAxis(0), plot.Meta.ShowAxis(1))
            Case 3
                If (ReportSettings.LegendMode = 0) Then
                    If (plot.Legend.NumGroups > 0) Then

                        ' Set the maximum length of the Legend.

                        plot.Meta.LegendLength = Len(plot.Legend.Label.Text)
                        For grp = 1 To plot.Legend.NumGroups
                            If (plot.Meta.LegendLength < Len(symbols(grp).Text)) Then plot.Meta.LegendLength = Len(symbols(grp).Text)
                        Next grp
                        If (plot.Meta.LegendLength > 6) Then plot.Meta.LegendLength = 6
                        plot.Meta.LegendLength = (plot.Meta.LegendLength + 2) * plot.Legend.Label.Font.Size * 39
                    End If
                End If
            Case 4

                ' Start a new page.

                pageFlag = 0
                ' pageHandle is local, so the page handle returned here is not kept after this
                ' stage.
                AxisDrawer.BeginPage(pageFlag, target, pageHandle, plot.Meta.RightEdge, plot.Meta.Bottom, pageTitle)

                ' Draw the border around the plot and an outline
                ' of the effective plotting region.

                PlotMath.DrawFrame(target, plot)
                labelFont.FontName = ReportSettings.TextDefaults.FontName
                ' The label font size scales with the first symbol's radius: a radius of 420 gives
                ' size 30.
                labelFont.Size = CInt(symbols(1).Radius / 42 * 3)
                AxisDrawer.CreateFont(labelFont, fontHandle)

                ' Blank out the output labels.

                ReportSettings.OutputLabel1 = ""
                ReportSettings.OutputLabel2 = ""
                ReportSettings.OutputLabel3 = ""
            Case 5

                ' Initialize the group symbols.

                For grp = 1 To plot.PD.NumGroups
                    With symbols(grp)
                        .Fontnum = fontHandle
                        AxisDrawer.CreatePen(.PN)
                        PlotMath.CreateBrush(.Brsh)
                    End With
                Next grp
            Case 6
            Case 7
                AxisDrawer.FinishPlot(target, plot)
        End Select
    End Sub
    Public Sub ApplyDefaultStyle(ByRef callType As Integer, ByRef axisIndex As Integer, ByRef cellIndex As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef plot As ScatterPlots.ScatterPlotType, ByRef axisSettings As ReportTypes.AxisSettingsType)
    End Sub

    ''' <summary>
    ''' PlotObjects selects what is drawn: 0 for points, 1 for petals, 2 for histogram bars, 3 for
    ''' points and petals, 4 for points and bars. In the bar modes, degree lines and mean lines
    ''' start on the inner circle of radius HistoRadius. points and petals are indexed by group and
    ''' then bin.
    ''' </summary>
    Public Sub DrawRosePlot _
          (ByRef target As Integer, ByRef points(,) As PoissonModels.RoseDataType, ByRef petals(,) As PoissonModels.RoseDataType, ByRef rose As PoissonModels.RoseType, ByRef plot As ScatterPlots.ScatterPlotType, ByRef symbols() As ScatterPlots.SymType, ByRef panel As FENBEFEN.PanelFrm)
        ' This subroutine draws the rose diagram: the circular grid,
        ' the degree lines and their labels, the individual points,
        ' the petals or histogram bars of each group, and the mean
        ' direction of each group.
        '
        ' Input Variables:
        '   target  = Drawing target
        '   points  = Binned individual observations by group
        '   petals  = Binned counts by group used for the petals
        '   rose    = Rose plot settings
        '   plot    = Scatter plot settings
        '   symbols = Group symbols, pens and brushes

        Dim polygon() As ScatterPlots.PointApiType
        Dim numPoints As Integer
        Dim angleStep, angle As Double
        Dim sinV, cosV, sinOff, cosOff As Double
        Dim xRange, yRange As Double
        Dim pen, labelAngle, fontX, fontY As Integer
        Dim formatX, formatY, labelText As String
        Dim radius, radiusStep, histRadius As Double
        Dim startAngle, endAngle, halfWidth, sliceWidth As Double
        Dim centerX, centerY, edgeX, edgeY, midX, midY As Integer
        Dim dx1, dx2, dy1, dy2 As Integer
        Dim k, grp, obs, cum, vAlign, hAlign As Integer

        ' Set the data limits from the axes.

        plot.PD.XMin = plot.Axis(3).Ref.Minimum
        plot.PD.XMax = plot.Axis(3).Ref.Maximum
        plot.PD.YMin = plot.Axis(0).Ref.Minimum
        plot.PD.YMax = plot.Axis(0).Ref.Maximum

        ' Compute the ranges of the x-axis and y-axis values.

        xRange = plot.PD.XMax - plot.PD.XMin
        ' A range below Epsilon is replaced by 1 so the scale factors below never divide by zero.
        If Math.Abs(xRange) < ReportSettings.Epsilon Then xRange = 1
        yRange = plot.PD.YMax - plot.PD.YMin
        If Math.Abs(yRange) < ReportSettings.Epsilon Then yRange = 1

        ' Determine the scaling factors of both axes.

        plot.Xfactor = (1 / xRange) * (plot.Meta.AxisLoc(1) - plot.Meta.AxisLoc(0))
        plot.Yfactor = (1 / yRange) * (plot.Meta.AxisLoc(2) - plot.Meta.AxisLoc(3))

        ReportSettings.PlotIndex = 0
        ProgressReporter.DoEvents()

        ' Draw the outer circle.

        If (plot.Axis(0).GridMajor.Active <> 0) Then
            ' The circle is approximated by 600 vertices from 2pi/600 up to 2pi, which closes the
            ' loop. Each vertex uses the offset-adjusted sine and cosine, so the circle matches
            ' how the data are placed.
            numPoints = 600
            ReDim polygon(numPoints)
            angleStep = 1 / numPoints * 2 * 3.14159265358979
            For k = 1 To numPoints
                angle = k * angleStep
                ComputeSinCosPair(angle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                polygon(k).X = CInt(((cosOff * rose.RoseRadius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                polygon(k).Y = CInt(((sinOff * rose.RoseRadius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
            Next k
            pen = AxisDrawer.CreatePenHandle(plot.Axis(0).GridMajor.Color, 0, plot.Axis(0).GridMajor.Width)
            AxisDrawer.DrawPolygon(target, polygon, numPoints, 0, pen, 0)
        End If

        ' Prepare the minor gridlines.

        If (plot.Axis(0).GridMinor.Active <> 0) Then
            numPoints = 600
            ReDim polygon(numPoints)
            Select Case rose.PlotObjects
                Case 2, 4
                    ' In the bar modes the rings begin at the inner circle and are spaced by
                    ' HistoRadius.
                    radius = rose.RoseRadius - rose.HistoRadius
                    radiusStep = rose.HistoRadius
                Case Else
                    radius = rose.RoseRadius
                    radiusStep = 0
            End Select
            angleStep = 1 / numPoints * 2 * 3.14159265358979
            pen = AxisDrawer.CreatePenHandle(plot.Axis(0).GridMinor.Color, 0, plot.Axis(0).GridMinor.Width)
        End If

        ' Draw the degree lines and their labels.

        If (plot.Axis(0).Line.Active > 0) Then
            ' The raw count from Line.Active sets the number of lines: 8 gives one line every 45
            ' degrees.
            numPoints = plot.Axis(0).Line.Active
            ReDim polygon(numPoints)
            angleStep = 1 / numPoints * 2 * 3.14159265358979
            pen = AxisDrawer.CreatePenHandle(plot.Axis(0).Color, 0, plot.Axis(0).Width)
            AxisDrawer.CreateFont(plot.Axis(0).Ref.Label.Font, fontX)
            AxisDrawer.CreateFont(plot.Axis(1).Ref.Label.Font, fontY)
            formatX = IndexHelper.MakeFormatString(plot.Axis(0).Ref.DecimalsIn, plot.Axis(0).Ref.Characters, True)
            formatY = IndexHelper.MakeFormatString(plot.Axis(1).Ref.DecimalsIn, plot.Axis(1).Ref.Characters, True)

            Select Case rose.PlotObjects
                Case 2, 4
                    radius = rose.RoseRadius - rose.HistoRadius
                    radiusStep = rose.HistoRadius
                Case Else
                    radius = rose.RoseRadius
                    radiusStep = 0
            End Select
            For k = 1 To numPoints
                angle = k * angleStep
                ComputeSinCosPair(angle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)

                ' Start the degree line at the center or at the inner circle.

                Select Case rose.PlotObjects
                    ' Device coordinates of the data origin are computed here, or of the inner
                    ' circle in bar modes.
                    Case 2, 4
                        centerX = CInt(((cosOff * rose.HistoRadius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                        centerY = CInt(((sinOff * rose.HistoRadius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
                    Case Else
                        centerX = CInt((-plot.PD.XMin * plot.Xfactor) + plot.Meta.AxisLoc(0))
                        centerY = CInt((-plot.PD.YMin * plot.Yfactor) + plot.Meta.AxisLoc(3))
                End Select
                edgeX = CInt(((cosOff * rose.RoseRadius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                edgeY = CInt(((sinOff * rose.RoseRadius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
                AxisDrawer.DrawLine(target, centerX, centerY, edgeX, edgeY, pen, plot.Axis(0).Color)

                ' Label the current degree line.

                angle = k * angleStep
                ComputeSinCosPair(angle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                ' Labels sit at the fraction CircleRefPosition of the rose radius along each line.
                edgeX = CInt(((cosOff * rose.RoseRadius * rose.CircleRefPosition - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                edgeY = CInt(((sinOff * rose.RoseRadius * rose.CircleRefPosition - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
                If k < numPoints Then
                    labelText = ValueFormatter.FormatValue(rose.Deg0 + (rose.Deg360 - rose.Deg0) * k / numPoints, formatX)
                Else
                    labelText = ValueFormatter.FormatValue(rose.Deg0, formatX)
                End If

                ' Place the label above or below the line depending
                ' on the angle.

                If angle > 3.1730085801256878 And angle < 6.2203534541077845 Then
                    vAlign = 0
                Else
                    vAlign = 2
                End If

                ' Place the label to the left or right of the point.

                If angle > 1.4959965017094237 And angle <= 4.712388980384685 Then
                    hAlign = 1
                Else
                    hAlign = 0
                End If
                AxisDrawer.DrawText(target, labelText, edgeX, edgeY, plot.Axis(0).Ref.Label.Color, labelAngle, fontX, hAlign, vAlign)
            Next k
        End If

        ' Draw the individual points.

        If (rose.PlotObjects = 0 Or rose.PlotObjects = 3 Or rose.PlotObjects = 4) Then
            ' Points stack outward from the rose circle towards radius 1. Example: RoseRadius 0.6
            ' and MaxCount 8 give a step of 0.05, so the third point sits at 0.75.
            radiusStep = (1 - rose.RoseRadius) / rose.MaxCount
            For k = 1 To rose.NumPositions

                ' Display the points sequentially for each of the groups.

                cum = 0
                For grp = 1 To rose.NumGroups
                    ' cum carries over from one group to the next within a bin, so each group's
                    ' points start beyond the previous group's points.
                    For obs = 1 To points(grp, k).Count
                        cum = cum + 1
                        radius = cum * radiusStep + rose.RoseRadius
                        centerX = CInt(((points(grp, k).CosOff * radius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                        centerY = CInt(((points(grp, k).SinOff * radius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
                        PlotMath.DrawSymbol(target, centerX, centerY, symbols(grp), 60)
                    Next obs
                Next grp
            Next k
        End If

        ' Draw the petals.

        If (rose.PlotObjects = 1 Or rose.PlotObjects = 3) Then
            numPoints = 4
            ReDim polygon(numPoints)
            centerX = CInt((-plot.PD.XMin * plot.Xfactor) + plot.Meta.AxisLoc(0))
            centerY = CInt((-plot.PD.YMin * plot.Yfactor) + plot.Meta.AxisLoc(3))
            ' When GroupType is 1, each petal is split into side-by-side slices, one per group,
            ' and each slice's length is scaled against MaxPGCount.
            If (rose.GroupType = 1) Then

                ' Place the groups side by side within each petal.

                radiusStep = rose.RoseRadius / rose.MaxPGCount
                ' Example: 12 petals make each petal 30 degrees wide, and 3 groups give 10-degree
                ' slices.
                halfWidth = 3.14159265358979 / rose.NumPetals
                sliceWidth = halfWidth / rose.NumGroups * 2
                For k = 1 To rose.NumPetals
                    startAngle = petals(1, k).Radian - halfWidth
                    For grp = 1 To rose.NumGroups
                        radius = petals(grp, k).Count * radiusStep
                        endAngle = startAngle + sliceWidth

                        ' Start and end the sector at the center.

                        polygon(1).X = centerX
                        polygon(1).Y = centerY
                        polygon(4).X = centerX
                        polygon(4).Y = centerY

                        ' Set the first outer corner of the sector.

                        ComputeSinCosPair(startAngle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                        polygon(2).X = CInt(((cosOff * radius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                        polygon(2).Y = CInt(((sinOff * radius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))

                        ' Set the second outer corner of the sector.

                        ComputeSinCosPair(endAngle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                        polygon(3).X = CInt(((cosOff * radius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                        polygon(3).Y = CInt(((sinOff * radius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))

                        ' Move on to the next slice.

                        startAngle = endAngle
                        AxisDrawer.DrawPolygon(target, polygon, numPoints, 1, symbols(grp).PN.Pen, symbols(grp).Brsh.Brush)
                    Next grp
                Next k
            Else

                ' Stack the groups within each petal.

                radiusStep = rose.RoseRadius / rose.MaxPCount
                halfWidth = 3.14159265358979 / rose.NumPetals * rose.PetalSpace
                For k = 1 To rose.NumPetals
                    cum = 0
                    For grp = 1 To rose.NumGroups
                        cum = cum + petals(grp, k).Count
                        radius = cum * radiusStep
                        startAngle = petals(grp, k).Radian + halfWidth
                        endAngle = petals(grp, k).Radian - halfWidth

                        ' A later group starts from the previous group's outer corners, so its
                        ' polygon covers only its own segment of the stack.
                        If grp > 1 Then

                            ' Start from the outer corners of the previous group.

                            polygon(1).X = polygon(2).X
                            polygon(1).Y = polygon(2).Y
                            polygon(4).X = polygon(3).X
                            polygon(4).Y = polygon(3).Y
                        Else

                            ' The first group starts at the center.

                            polygon(1).X = centerX
                            polygon(1).Y = centerY
                            polygon(4).X = centerX
                            polygon(4).Y = centerY
                        End If

                        ComputeSinCosPair(startAngle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                        polygon(2).X = CInt(((cosOff * radius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                        polygon(2).Y = CInt(((sinOff * radius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
                        ComputeSinCosPair(endAngle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                        polygon(3).X = CInt(((cosOff * radius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                        polygon(3).Y = CInt(((sinOff * radius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
                        AxisDrawer.DrawPolygon(target, polygon, numPoints, 1, symbols(grp).PN.Pen, symbols(grp).Brsh.Brush)
                    Next grp
                Next k
            End If
        End If

        ' Draw the histogram bars outside the inner circle.

        If (rose.PlotObjects = 2 Or rose.PlotObjects = 4) Then
            numPoints = 5
            ReDim polygon(numPoints)
            centerX = CInt((-plot.PD.XMin * plot.Xfactor) + plot.Meta.AxisLoc(0))
            centerY = CInt((-plot.PD.YMin * plot.Yfactor) + plot.Meta.AxisLoc(3))
            ' Bars run from HistoRadius outwards. Each unit of count adds the space between the
            ' inner circle and RoseRadius divided by MaxPCount.
            radiusStep = (rose.RoseRadius - rose.HistoRadius) / rose.MaxPCount
            histRadius = rose.HistoRadius
            halfWidth = 3.14159265358979 / rose.NumPetals
            For k = 1 To rose.NumPetals
                cum = 0
                For grp = 1 To rose.NumGroups
                    cum = cum + petals(grp, k).Count
                    radius = histRadius
                    startAngle = petals(grp, k).Radian + halfWidth
                    endAngle = petals(grp, k).Radian - halfWidth

                    ' Find the corners of the bar on the inner circle.

                    ComputeSinCosPair(startAngle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                    polygon(1).X = CInt(((cosOff * radius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                    polygon(1).Y = CInt(((sinOff * radius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
                    ComputeSinCosPair(endAngle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                    polygon(2).X = CInt(((cosOff * radius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                    polygon(2).Y = CInt(((sinOff * radius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))

                    ' Find the offsets of the corners from the bar center.

                    ComputeSinCosPair(petals(grp, k).Radian, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                    midX = CInt(((cosOff * radius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                    midY = CInt(((sinOff * radius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
                    dx1 = polygon(1).X - midX
                    dx2 = polygon(2).X - midX
                    dy1 = polygon(1).Y - midY
                    dy2 = polygon(2).Y - midY

                    ' Stack the bar on the previous group.

                    If grp > 1 Then
                        ' Stacked groups reuse the previous bar's outer corners as their inner
                        ' corners.
                        polygon(1) = polygon(4)
                        polygon(2) = polygon(3)
                    End If

                    ' Keep the bar at a constant width.

                    radius = radiusStep * cum + histRadius
                    ComputeSinCosPair(petals(grp, k).Radian, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                    midX = CInt(((cosOff * radius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                    midY = CInt(((sinOff * radius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
                    polygon(3).X = midX - dx1
                    polygon(3).Y = midY - dy1
                    polygon(4).X = midX - dx2
                    polygon(4).Y = midY - dy2
                    ' The fifth vertex repeats the first to close the outline.
                    polygon(5).X = polygon(1).X
                    polygon(5).Y = polygon(1).Y
                    AxisDrawer.DrawPolygon(target, polygon, numPoints, 1, symbols(grp).PN.Pen, symbols(grp).Brsh.Brush)
                Next grp
            Next k
        End If

        ' Draw the mean direction of each group.

        If (rose.ShowMeans > 0) Then
            edgeX = 0
            edgeY = 0
            For grp = 1 To rose.NumGroups
                ComputeSinCosPair(points(grp, 0).Radian, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                Select Case rose.PlotObjects
                    Case 2, 4
                        centerX = CInt(((cosOff * rose.HistoRadius - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                        centerY = CInt(((sinOff * rose.HistoRadius - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
                    Case Else
                        centerX = CInt((-plot.PD.XMin * plot.Xfactor) + plot.Meta.AxisLoc(0))
                        centerY = CInt((-plot.PD.YMin * plot.Yfactor) + plot.Meta.AxisLoc(3))
                End Select
                edgeX = CInt(((cosOff * rose.RoseRadius * 0.95 - plot.PD.XMin) * plot.Xfactor) + plot.Meta.AxisLoc(0))
                edgeY = CInt(((sinOff * rose.RoseRadius * 0.95 - plot.PD.YMin) * plot.Yfactor) + plot.Meta.AxisLoc(3))
                PlotMath.DrawSymbol(target, edgeX, edgeY, symbols(grp), rose.ShowMeans)
                AxisDrawer.DrawLine(target, centerX, centerY, edgeX, edgeY, symbols(grp).PN.Pen, plot.Axis(0).Color)
            Next grp
        End If

        ' Return the plot region back to the original values.

        AxisDrawer.RestorePlotRegion(target, plot)
    End Sub
End Module
End Namespace
