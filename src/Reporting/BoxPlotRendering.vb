' Computes the geometry and statistics for box-and-whisker style plots: bar and box extents on the
' category axis, axis limits and ticks, per-group summary statistics, and the drawing order of
' plot objects. The extent routines take raw end points plus percentages or spacing and return
' integer coordinates through ByRef arguments, so each Double intermediate is rounded half to even
' when it lands in an Int32. ComputeBoxPlotStatistics and ComputeSingleValueStats fill the same
' error-bar structure and per-group summary array. The first works from sorted raw values and the
' second from supplied mean, high and low columns; both loop over group numbers from GroupStart to
' NumGroupsActive. SetupAxisScale rewrites the axis reference record in place, while AddPlotObject
' and AssignObjectOrder build 1-based object lists and sequence numbers.
Namespace Reporting
Partial Module BoxPlotRendering

#Region " S U B R O U T I N E   S O U R C E   C O D E "

    ''' <summary>
    ''' Resizes a rectangle about its own center to percent of its width and height and writes the
    ''' result back into the four corner arguments. Afterwards x1 holds the smaller x and x2 the
    ''' larger, while y1 gets the larger y and y2 the smaller, whatever order they arrived in.
    ''' Because every intermediate is an Int32, each division rounds half to even: a width of 15 at
    ''' 50 percent gives 7.5, stored as 8, and then a half-width of 4.
    ''' </summary>
    Public Sub ScaleRangeAroundCenter(ByRef x1 As Int32, _
                                      ByRef x2 As Int32, _
                                      ByRef y1 As Int32, _
                                      ByRef y2 As Int32, _
                                      ByVal percent As Int32)
        ' Purpose    : Sets rectangle from end points and % height
        ' Parameters : X1    - X1 returned
        '              X2    - X2 returned
        '              Y1    - Y1 returned
        '              Y2    - Y2 returned

        Dim width As Int32
        Dim height As Int32
        Dim centerX As Int32
        Dim centerY As Int32
        Dim scaledWidth As Int32
        Dim scaledHeight As Int32
        Dim halfWidth As Int32
        Dim halfHeight As Int32

        ' Absolute differences make the result independent of which corner was passed first.
        width = Math.Abs(x1 - x2)
        height = Math.Abs(y1 - y2)
        ' Example: x1=10, x2=30, y1=0, y2=40 at percent 50 gives width 20, height 40, center (20,
        ' 20) and half sizes 5 and 10.
        centerX = ((x1 + x2) / 2.0#)
        centerY = ((y1 + y2) / 2.0#)
        scaledWidth = ((width * percent) / 100.0#)
        scaledHeight = ((height * percent) / 100.0#)
        halfWidth = (scaledWidth / 2.0#)
        halfHeight = (scaledHeight / 2.0#)
        ' Continuing the example, the corners become x1=15, x2=25, y1=30, y2=10; a percent above
        ' 100 enlarges the rectangle instead.
        x1 = (centerX - halfWidth)
        x2 = (centerX + halfWidth)
        y1 = (centerY + halfHeight)
        y2 = (centerY - halfHeight)


    End Sub

    ''' <summary>
    ''' When a group holds more than one item, narrows the span xStart..xEnd by spaceWidth at each
    ''' end, keeps it centered, and returns the ends in x1 and x2; with one item or fewer the span
    ''' is returned unchanged. The orientation of the input is preserved: x1 stays on the xStart
    ''' side and x2 on the xEnd side. Example: xStart 0, xEnd 100, spaceWidth 10 gives a half-length
    ''' of 50 trimmed to 40 about center 50, so x1=10 and x2=90; the reversed input 100..0 gives
    ''' x1=90 and x2=10.
    ''' </summary>
    Public Sub ComputeBarExtents(ByVal maxPlot As Int32, _
                                 ByVal xStart As Int32, _
                                 ByVal xEnd As Int32, _
                                 ByVal numInGroup As Int32, _
                                 ByVal spaceWidth As Decimal, _
                                 ByRef x1 As Int32, _
                                 ByRef x2 As Int32)
        ' Purpose    : Sets rectangle from end points and % height. Scaled for number in cat axis
        ' Parameters : MaxPlot    - Maxplot of category axis
        '              XStart     - Xstart (top)
        '              XEnd       - Xend   (bottom)
        '              NumInGroup - Number in group
        '              Returns X1 and X2

        Dim length As Double
        Dim halfLength As Double
        Dim space As Double
        Dim center As Double

        ' Don't want space too large so correct space if necessary.

        If (numInGroup > 1) Then
            length = Math.Abs(xStart - xEnd)
            halfLength = (length / 2.0#)
            space = spaceWidth
            ' Shrinking is only needed when the space would consume half the span or more;
            ' otherwise spaceWidth is used as given.
            If ((halfLength - space) <= 0.0#) Then
                ' Reduce space
                Do
                    ' Each pass takes one unit off the space until it is shorter than half the
                    ' length or no longer positive. A space of 12 on a length of 10 stops at 4.
                    If (((halfLength - space) > 0.0#) Or (space <= 0.0#)) Then
                        Exit Do
                    End If
                    ' Steps are whole units even when spaceWidth has a fractional part, so a space
                    ' of 5.5 against a half-length of 5 ends at 4.5.
                    space = (space - 1.0#)
                Loop
                ' Whole-unit steps can overshoot zero: on a zero-length span a space of 0.5 drops
                ' to -0.5 before the loop exits, and it is clamped back to 0 here.
                If (space < 0.0#) Then
                    space = 0.0#
                End If
            End If
            center = ((xStart + xEnd) / 2.0#)
            ' From here halfLength is the half-width of the narrowed bar, measured from the
            ' center.
            halfLength = (halfLength - space)
            If (xStart < xEnd) Then
                x1 = (center - halfLength)
                x2 = (center + halfLength)
                ' Both ends are kept within the original span xStart..xEnd.
                If (x1 < xStart) Then
                    x1 = xStart
                End If
                If (x2 > xEnd) Then
                    x2 = xEnd
                End If
            Else
                ' For a descending span the lower coordinate goes to x2, so x1 still lies on the
                ' xStart side.
                x2 = (center - halfLength)
                x1 = (center + halfLength)
                If (x2 < xEnd) Then
                    x2 = xEnd
                End If
                If (x1 > xStart) Then
                    x1 = xStart
                End If
            End If
        Else
            ' With zero or one item per group, no spacing is applied.
            x1 = xStart
            x2 = xEnd
        End If


    End Sub

    ''' <summary>
    ''' Places a box within a category group. When layoutMode is 0 and there are at least two
    ''' subgroups, the group span is split into numSubgroups equal slots separated by equal gaps
    ''' that take gapPercent of the span in total. The box for subgroupIndex, counted from 1, then
    ''' occupies boxPercent of its slot. Otherwise one box of boxPercent width is centered on the
    ''' whole group. center receives the box center, and x1 is returned as the lower coordinate and
    ''' x2 as the higher, whatever the direction of groupStart..groupEnd.
    ''' </summary>
    Public Sub ComputeGroupBarPositions(ByVal groupStart As Int32, _
                                        ByVal groupEnd As Int32, _
                                        ByVal layoutMode As Int32, _
                                        ByVal numSubgroups As Int32, _
                                        ByVal subgroupIndex As Int32, _
                                        ByVal boxPercent As Int32, _
                                        ByVal gapPercent As Int32, _
                                        ByRef x1 As Int32, _
                                        ByRef x2 As Int32, _
                                        ByRef center As Int32)
        ' Purpose    : Sets rectangle from end points and % height. Scaled for number in cat axis and subgroup
        ' Parameters : GroupStart    - start of group on category axis
        '              GroupEnd      - end of group on category axis
        '              LayoutMode    - 0 to lay out subgroups side by side
        '              NumSubgroups  - Number of subgroups
        '              SubgroupIndex - Number of this subgroup
        '              BoxPercent    - % of subgroup width used by the box
        '              GapPercent    - % of group width used by the gaps between subgroups
        '              Returns X1 and X2
        '              Center - center of box/rectangle

        Dim groupLength As Double
        Dim boxMiddle As Double
        Dim gap As Double
        Dim groupMiddle As Double
        Dim halfWidth As Double
        Dim totalGap As Double
        Dim boxWidth As Double
        Dim offset As Double
        Dim boxSpace As Double
        Dim boxTop As Int32
        Dim boxBottom As Int32
        Dim halfWidthWhole As Double


        If (layoutMode = 0) And (numSubgroups > 1) Then
            ' Subgroups. Find rectangle for the subgroup.
            ' Find rectangle in whole group for all subgroups.
            groupLength = Math.Abs(groupStart - groupEnd)
            totalGap = ((groupLength * gapPercent) / 100.0#)
            ' The total gap is shared among the numSubgroups - 1 spaces between neighbours; the
            ' branch condition keeps this divisor at 1 or more.
            gap = (totalGap / (numSubgroups - 1))
            ' Coordinates of top of group box
            boxSpace = (groupLength - totalGap)
            boxWidth = (boxSpace / numSubgroups)
            ' Each earlier subgroup adds one slot width and one gap to the offset. Example: span
            ' 0..100, 4 subgroups and gapPercent 20 give a total gap of 20, a gap of about 6.667
            ' and a slot width of 20, so subgroup 3 starts at 40 + 13.333 = 53.333.
            offset = ((subgroupIndex - 1) * boxWidth)
            If (subgroupIndex > 1) Then
                offset = (offset + ((subgroupIndex - 1) * gap))
            End If
            ' Offsets are measured from the smaller end in both orientations, so subgroup 1 always
            ' sits nearest the lower coordinate.
            If (groupStart < groupEnd) Then
                ' Smaller value at bottom
                ' Coordinate of top of box
                boxTop = (groupStart + offset)
                ' Coordinate of bottom of box
                boxBottom = ((groupStart + offset) + boxWidth)
            Else
                ' Smaller value at top
                ' Coordinate of top of box
                boxBottom = (groupEnd + offset)
                ' Coordinate of bottom of box
                boxTop = ((groupEnd + offset) + boxWidth)
            End If
            ' Coordinate of center of box
            boxMiddle = ((boxTop + boxBottom) / 2.0#)
            ' The slot ends were rounded when stored in the Int32 boxTop and boxBottom; in the
            ' example they are 53 and 73, so the center is 63.
            center = ((boxTop + boxBottom) / 2.0#)
            ' Half-width of box
            halfWidth = ((Math.Abs(boxTop - boxBottom) * boxPercent) / 200.0#)
            ' Half of boxPercent of the rounded slot width lies on each side of the middle: with
            ' boxPercent 50 the example gives a half-width of 5, so x1=58 and x2=68, and both
            ' orientations give x1 below x2.
            If (groupStart < groupEnd) Then
                ' Smaller value at bottom
                x1 = (boxMiddle - halfWidth)
                x2 = (boxMiddle + halfWidth)
            Else
                ' Smaller value at top
                x2 = (boxMiddle + halfWidth)
                x1 = (boxMiddle - halfWidth)
            End If
        Else
            ' No subgroups. Put rectangle in whole group.
            groupMiddle = ((groupStart + groupEnd) / 2.0#)
            ' Without subgroups the box is centered on the whole group: span 0..100 at boxPercent
            ' 60 gives center 50, a half-width of 30, x1=20 and x2=80.
            center = ((groupStart + groupEnd) / 2.0#)
            halfWidthWhole = ((Math.Abs(groupStart - groupEnd) * boxPercent) / 200.0#)
            If (groupStart < groupEnd) Then
                ' Smaller value at bottom
                x1 = (groupMiddle - halfWidthWhole)
                x2 = (groupMiddle + halfWidthWhole)
            Else
                ' Smaller value at top
                x2 = (groupMiddle + halfWidthWhole)
                x1 = (groupMiddle - halfWidthWhole)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Sets the limits, tick positions and labels of one axis in its reference record according to
    ''' axis.Scale: 0 for a discrete category axis, 1 for linear and 2 for logarithmic. For the
    ''' linear and log scales, the data range is first widened to cover reference lines, reference
    ''' points and, for a user tick list, the listed ticks; user-supplied MinPlot and MaxPlot then
    ''' override the computed limits. For scale 0, secondGrouping chooses which grouping supplies
    ''' the tick count and names, and each label is measured with graphicsObject to record the
    ''' largest label width and height.
    ''' </summary>
    Public Sub SetupAxisScale(ByVal axisType As Int32, _
                              ByRef axis As ScatterPlots.AxisParmsType, _
                              ByVal inParms As ScatterPlots.SpInParmsType, _
                              ByRef graphicsObject As System.Drawing.Graphics, _
                              Optional ByVal secondGrouping As Boolean = False)
        ' Purpose    : Sets Ms,Mn,XMajor,XMinor,Max,Min,NMajor,NMinor
        '                         for category and scale axes. Scale = 0,1 or 2
        ' Parameters : AxisType - type of data axis. AXIS1,2,3 or 4.

        Dim roundedLog As Int32
        Dim userLimits As Int32
        Dim logMax As Double
        Dim logMin As Double
        Dim maxValue As Double
        Dim minValue As Double
        Dim index As Int32

        ' Local variables.

        Dim labelWidth As Single
        Dim labelHeight As Single

        ' Reset major and minor ticks counts so they won't be left inadvertently non-zero
        userLimits = 0
        ' The range starts at the nice data limits, and the blocks below widen it with
        ' MathHelper.Max and MathHelper.Min.
        maxValue = axis.Ref.DataMaxNice
        minValue = axis.Ref.DataMinNice
        axis.Ref.NMajor = 0
        axis.Ref.NMinor = 0

        ' Set maximum and minimum for each axis
        ' Get maximum and minimum for this axis from user-specified max and min values

        If (axis.Ref.MaxLine <> Missing And axis.Ref.MaxLine <> ReportSettings.NOT_A_NUMBER_LNGINT) Then
            maxValue = MathHelper.Max(axis.Ref.DataMaxNice, axis.Ref.MaxLine)
        End If

        If (axis.Ref.MaxRefPt <> Missing) Then
            maxValue = MathHelper.Max(maxValue, axis.Ref.MaxRefPt)
        End If

        If (axis.Ref.MinLine <> Missing And axis.Ref.MinLine <> ReportSettings.NOT_A_NUMBER_LNGINT) Then
            minValue = MathHelper.Min(axis.Ref.DataMinNice, axis.Ref.MinLine)
        End If

        If (axis.Ref.MinRefPt <> Missing) Then
            minValue = MathHelper.Min(minValue, axis.Ref.MinRefPt)
        End If

        ' Fill in reference array values for major ticks.
        If (axis.Ref.MajorType = 3) Then

            ' Fill in Reference array Major and Minor ticks.
            PlotBuilder.ParseTickList(axis.Ref.MajorList, axis.Ref.NMajor, axis.Ref.XMajor)

            PlotBuilder.ParseTickList(axis.Ref.MinorList, axis.Ref.NMinor, axis.Ref.XMinor)


            ' The first and last parsed ticks are taken as the extremes, which assumes the list is
            ' in ascending order.
            If (axis.Ref.NMajor > 0) Then
                maxValue = MathHelper.Max(maxValue, axis.Ref.XMajor(axis.Ref.NMajor))
                minValue = MathHelper.Min(minValue, axis.Ref.XMajor(1))
            End If

            If (axis.Ref.NMinor > 0) Then
                maxValue = MathHelper.Max(maxValue, axis.Ref.XMinor(axis.Ref.NMinor))
                minValue = MathHelper.Min(minValue, axis.Ref.XMinor(1))
            End If

        End If

        ' The widened range feeds only scales 1 and 2; scale 0 sets its limits from the group
        ' count.
        Select Case axis.Scale

            Case 0

                ' By group only

                ' Set values for discrete axis

                If (secondGrouping) Then         ' If second grouping, max is Ngp2s
                    ' One major tick per group of the chosen grouping, with one minor step between
                    ' ticks.
                    axis.Ref.NMajor = inParms.NumGrp2s
                Else                             ' Just one grouping
                    axis.Ref.NMajor = inParms.NumGrp1s
                End If
                axis.Ref.MajorCount = axis.Ref.NMajor
                axis.Ref.MinorCount = 1


                ' Allocate space for RefValue, RefLab XMajor and XMinor
                ReDim axis.Ref.XMajor(axis.Ref.NMajor)
                ' As with XMajor, reallocation without Preserve discards earlier contents, so
                ' ticks parsed from a user list do not survive on a discrete axis.
                ReDim axis.Ref.RefValue(axis.Ref.NMajor)
                ReDim axis.Ref.RefLab(axis.Ref.NMajor)

                ' The largest label size is accumulated from zero over all group labels.
                axis.Ref.LabHeight = 0.0!
                axis.Ref.LabWidth = 0.0!

                For index = 1 To axis.Ref.NMajor
                    axis.Ref.XMajor(index) = index
                    axis.Ref.RefValue(index) = index
                    If (secondGrouping) Then
                        axis.Ref.RefLab(index) = inParms.Grp2Name(index)
                    Else
                        axis.Ref.RefLab(index) = inParms.Grp1Name(index)
                    End If
                    axis.Ref.Label.Text = axis.Ref.RefLab(index)
                    ' Each label is measured by placing its text in the axis label object, so
                    ' Label.Text ends up holding the last group's name.
                    PlotMath.MeasureLabel(axis.Ref.Label, labelWidth, labelHeight, graphicsObject)

                    ' Get height and width of label and store in reference array

                    If (axis.Ref.LabWidth < labelWidth) Then
                        axis.Ref.LabWidth = labelWidth
                    End If

                    If (axis.Ref.LabHeight < labelHeight) Then
                        axis.Ref.LabHeight = labelHeight
                    End If

                Next

                ' userLimits records which limits the user fixed: 1 for the minimum only, 2 for
                ' the maximum only, 3 for both.
                If (axis.Ref.MinPlot = Missing) Then

                    ' Half-unit margins center each category in a unit slot: three groups give an
                    ' axis from 0.5 to 3.5.
                    axis.Ref.Minimum = 0.5

                Else

                    axis.Ref.Minimum = axis.Ref.MinPlot
                    userLimits = 1

                End If

                If (axis.Ref.MaxPlot = Missing) Then
                    axis.Ref.Maximum = (axis.Ref.NMajor + 0.5)
                Else
                    axis.Ref.Maximum = axis.Ref.MaxPlot
                    userLimits = (userLimits + 2)
                End If

            Case 1

                ' Linear

                If (axis.Ref.MinPlot = Missing) Then
                    axis.Ref.Minimum = minValue
                Else
                    axis.Ref.Minimum = axis.Ref.MinPlot
                    userLimits = 1
                End If

                If (axis.Ref.MaxPlot = Missing) Then
                    axis.Ref.Maximum = maxValue
                Else
                    axis.Ref.Maximum = axis.Ref.MaxPlot
                    userLimits = (userLimits + 2)
                End If

            Case 2

                ' Scale 2 picks its limits as the linear case does, then converts them to whole
                ' exponents of logBase below.
                If (axis.Ref.MinPlot = Missing) Then
                    axis.Ref.Minimum = minValue
                Else
                    axis.Ref.Minimum = axis.Ref.MinPlot
                    userLimits = 1
                End If

                If (axis.Ref.MaxPlot = Missing) Then
                    axis.Ref.Maximum = maxValue
                Else
                    axis.Ref.Maximum = axis.Ref.MaxPlot
                    userLimits = (userLimits + 2)
                End If

                ' LogBaseId is offset by 2, so an id of 0 means base 2 and an id of 8 means base
                ' 10.
                Dim logBase As Double = (axis.LogBaseId + 2)
                ' Set log scale for any axis type
                If (userLimits > 0) Then
                    Select Case userLimits
                        ' When only one limit is user-supplied, the other, computed limit is
                        ' raised to logBase before logs are taken; when both are user-supplied,
                        ' neither is raised.
                        Case 1
                            axis.Ref.Maximum = logBase ^ axis.Ref.Maximum
                        Case 2
                            axis.Ref.Minimum = logBase ^ axis.Ref.Minimum
                    End Select
                    ' A non-positive maximum has no logarithm, so the axis falls back to exponents
                    ' -3 to 0, three powers of the base.
                    If (axis.Ref.Maximum <= 0.0#) Then
                        axis.Ref.Maximum = 0.0#
                        axis.Ref.Minimum = (-3.0#)
                    Else
                        If (axis.Ref.Minimum <= 0.0#) Then
                            ' Avoid trying to calculate log of 0 (or less)
                            axis.Ref.Minimum = (axis.Ref.Maximum / (logBase ^ 3.0#))
                        End If
                        logMax = MathHelper.LogToBase(axis.Ref.Maximum, logBase)
                        logMin = MathHelper.LogToBase(axis.Ref.Minimum, logBase)

                        ' Round down Min
                        If (logMin < 0.0#) Then
                            ' Int rounds toward negative infinity, so the minimum exponent is
                            ' rounded down: -1.699 becomes -2 and 2.3 becomes 2.
                            roundedLog = Int(logMin)
                        Else
                            If (logMin = 0.0#) Then
                                roundedLog = 0
                            Else
                                roundedLog = Int(logMin)
                            End If
                        End If
                        axis.Ref.Minimum = roundedLog

                        ' Round up Max if +ve, toward zero if -ve
                        If (logMax < 0.0#) Then
                            ' Fix truncates toward zero, which rounds a negative exponent up: -1.5
                            ' becomes -1.
                            roundedLog = Fix(logMax)
                        Else
                            If (logMax = 0.0#) Then
                                roundedLog = 0
                            Else
                                ' Int(-x) floors the negation, so its magnitude is the ceiling of
                                ' x: 3.699 gives Int(-3.699) = -4 and an exponent of 4. With base
                                ' 10, limits of 0.02 and 5000 therefore become exponents -2 and 4.
                                roundedLog = Math.Abs(Int(-logMax))
                            End If
                        End If
                        axis.Ref.Maximum = roundedLog
                    End If
                End If


        End Select

        '----------------------------------------------------------

        IndexHelper.OrderMinMax(axis.Ref.Minimum, axis.Ref.Maximum)


    End Sub

    ''' <summary>
    ''' Computes per-group statistics from sorted values: quartiles, whisker ends and fences in
    ''' summary, the error-bar center and ends in errBar, and per-segment percentile ranges in
    ''' ptile. Rows are visited in sortIndex order and assigned to groups by groupIndex at the same
    ''' position, so each group's rows are collected in that order. firstValue and lastValue then
    ''' serve as the group minimum and maximum, which holds when sortIndex orders the rows by
    ''' ascending value. Percentiles are read with Medians.PercentileByIndex on the group's row
    ''' list, using the setting in summary(group).Percentile.
    ''' </summary>
    Public Sub ComputeBoxPlotStatistics(ByVal parms As BoxPlotRendering.BoxPlotParmsStructure, _
                                        ByVal values() As Double, _
                                        ByVal sortIndex() As Int32, _
                                        ByVal groupIndex() As Int32, _
                                        ByRef summary() As ScatterPlots.FiveNumberSummaryType, _
                                        ByRef ptile As BoxPlotRendering.PTileStructure, _
                                        ByRef errBar As BoxPlotRendering.ErrorBarStructure)

        ' Purpose    : Fills statistics for n-parameter box-and-whisker plot

        Dim ciLevel As Double
        Dim multiplier As Double
        Dim pctHigh As Double
        Dim pctLow As Double
        Dim numRows As Int32
        Dim groupRows() As Int32
        Dim groupSum() As Double
        Dim segment As Int32
        Dim lowerBoundary As Double
        Dim nextSegment As Int32
        Dim groupCount As Int32
        Dim group As Int32
        Dim row As Int32
        Dim lastValue As Double
        Dim firstValue As Double
        Dim sumSquares As Double
        Dim obs As Int32
        Dim alpha As Double
        Dim deviation As Double
        Dim countD As Double
        Dim mean As Double
        Dim item As Int32
        Dim seg As Int32
        Dim upperInner As Double
        Dim iqr As Double
        Dim lowerInner As Double
        Dim startIndex As Int32
        Dim halfCount As Int32
        Dim quarterCount As Int32
        Dim upIndex As Int32
        Dim downIndex As Int32
        Dim lowerInnerPct As Double
        Dim lowerOuterPct As Double
        Dim upperInnerPct As Double
        Dim upperOuterPct As Double

        ' Calculate top and bottom of useful value ranges for segmented percentile plot
        ' Note this is not for very wide ones.

        If (ptile.ShowPercentilePlot <> 0) Then

            ' Segments are expected from the highest percentile down: each active segment's lower
            ' boundary becomes the upper boundary of the next active segment, or 0 when none
            ' follows. Upper boundaries 90, 75 and 50 give lower boundaries 75, 50 and 0.
            For segment = 1 To ptile.NumSegments
                lowerBoundary = 0.0#
                If (ptile.Seg(segment).Active = 1) Then
                    ReDim ptile.Seg(segment).UpperQ(parms.NumGroupsActive)
                    ReDim ptile.Seg(segment).LowerQ(parms.NumGroupsActive)
                    For nextSegment = (segment + 1) To ptile.NumSegments
                        If (ptile.Seg(nextSegment).Active = 1) Then
                            lowerBoundary = ptile.Seg(nextSegment).UpperBoundary
                            Exit For
                        End If
                    Next
                    ptile.Seg(segment).LowerBoundary = lowerBoundary
                End If
            Next

        End If

        numRows = parms.N

        ' With no observations nothing is reallocated, and the statistics outputs are left as they
        ' were.
        If (numRows < 1) Then ' No observations, so no lines to draw
            Return
        End If


        ' groupRows is shared by all groups and overwritten for each one; only its first
        ' groupCount entries belong to the current group.
        ReDim groupRows(numRows)
        ReDim groupSum(parms.NumGroupsActive)
        ReDim errBar.Mean(parms.NumGroupsActive)
        ReDim errBar.SD(parms.NumGroupsActive)
        ReDim errBar.SE(parms.NumGroupsActive)
        ReDim errBar.ErrLow(parms.NumGroupsActive)
        ReDim errBar.ErrHigh(parms.NumGroupsActive)
        ReDim errBar.ErrLowMissing(parms.NumGroupsActive)
        ReDim errBar.ErrHighMissing(parms.NumGroupsActive)

        For group = parms.GroupStart To parms.NumGroupsActive
            groupCount = 0
            groupSum(group) = 0.0#
            errBar.Mean(group) = 0.0#
            errBar.SD(group) = 0.0#
            errBar.SE(group) = 0.0#
            errBar.ErrLow(group) = 0.0#
            errBar.ErrHigh(group) = 0.0#
            errBar.ErrLowMissing(group) = False
            errBar.ErrHighMissing(group) = False
            sumSquares = 0.0#
            lastValue = 0.0#
            firstValue = 0.0#

            ' Arrays are 1-based: obs runs from 1 to N, and groupRows receives the value indexes
            ' of the group's rows.
            For obs = 1 To numRows
                If (groupIndex(obs) = group) Then
                    groupCount = (groupCount + 1)
                    row = sortIndex(obs)
                    groupRows(groupCount) = row
                    groupSum(group) = (groupSum(group) + values(row))
                    If (groupCount = 1) Then
                        firstValue = values(row)
                    End If
                    lastValue = values(row)
                End If
            Next

            ' Error bars are skipped for an empty group, which keeps the zeros and False flags set
            ' above.
            If ((errBar.ShowErrorBar > 0) AndAlso (groupCount >= 1)) Then

                ' Error bars needed
                IntegerParser.ParseValue(errBar.Multiplier, multiplier)

                IntegerParser.ParseValue(errBar.CILevel, ciLevel)
                ' A confidence level outside the open range 0 to 100 is treated as 0, which makes
                ' alpha 0.5; a level of 95 gives alpha 0.025 and a quantile at probability 0.975.
                If ((ciLevel <= 0.0#) Or (ciLevel >= 100.0#)) Then
                    ciLevel = 0.0#
                End If
                alpha = ((1.0# - (ciLevel / 100.0#)) / 2.0#)

                ' Test this in case empty and not default saved values
                IntegerParser.ParseValue(errBar.PercentileLow, pctLow)
                ' Out-of-range percentiles fall back to the quartiles, 25 and 75.
                If ((pctLow < 0.0#) Or (pctLow > 100.0#)) Then
                    pctLow = 25.0#
                End If
                ' Test this in case empty and not default saved values
                IntegerParser.ParseValue(errBar.PercentileHigh, pctHigh)
                If ((pctHigh < 0.0#) Or (pctHigh > 100.0#)) Then
                    pctHigh = 75.0#
                End If

                ' We swap the numbers, not drop one of them


                If (pctLow > pctHigh) Then
                    ' A reversed pair, such as 90 and 10, is swapped rather than rejected.
                    MathHelper.SwapElements(pctLow, pctHigh)
                End If

                Select Case errBar.CenterType

                    Case 0

                        ' Error bar center is mean

                        countD = groupCount
                        mean = (groupSum(group) / countD)
                        errBar.Mean(group) = mean
                        For item = 1 To groupCount
                            deviation = (values(groupRows(item)) - mean)
                            sumSquares = (sumSquares + (deviation * deviation))
                        Next
                        If (groupCount >= 2) Then
                            ' Sample variance divides by n - 1; with a single value, SD and SE
                            ' stay 0 and the bars collapse onto the mean. Example: values 2, 4 and
                            ' 6 give a mean of 4, squared deviations summing to 8, a variance of
                            ' 4, SD 2 and SE about 1.155.
                            sumSquares = (sumSquares / (countD - 1.0#))
                            errBar.SE(group) = Math.Sqrt(Math.Abs((sumSquares / countD)))
                            errBar.SD(group) = Math.Sqrt(Math.Abs(sumSquares))
                        End If
                        Select Case errBar.ErrorBarType

                            Case 0

                                ' 1.96 X s
                                errBar.ErrLow(group) = (errBar.Mean(group) - (errBar.SD(group) * multiplier))
                                ' With a multiplier of 1.96, the example's SD bars run from 0.08
                                ' to 7.92.
                                errBar.ErrHigh(group) = (errBar.Mean(group) + (errBar.SD(group) * multiplier))

                            Case 1

                                ' 1.96 X SE
                                errBar.ErrLow(group) = (errBar.Mean(group) - (errBar.SE(group) * multiplier))
                                errBar.ErrHigh(group) = (errBar.Mean(group) + (errBar.SE(group) * multiplier))

                            Case 2

                                ' CI using t stat
                                errBar.ErrLow(group) = (errBar.Mean(group) - (errBar.SE(group) * NormalDistribution.TQuantile((1.0# - alpha), (countD - 1.0#))))
                                errBar.ErrHigh(group) = (errBar.Mean(group) + (errBar.SE(group) * NormalDistribution.TQuantile((1.0# - alpha), (countD - 1.0#))))

                            Case 3

                                ' MinMax
                                errBar.ErrLow(group) = firstValue
                                ' MinMax uses the group's first and last values in sorted order.
                                errBar.ErrHigh(group) = lastValue

                            Case 4

                                ' Percentile range. Replaced by user.
                                errBar.ErrLow(group) = Medians.PercentileByIndex(summary(group).Percentile, (pctLow / 100.0#), groupCount, values, groupRows)
                                errBar.ErrHigh(group) = Medians.PercentileByIndex(summary(group).Percentile, (pctHigh / 100.0#), groupCount, values, groupRows)

                        End Select

                    Case 1

                        ' Error bar center is median
                        errBar.Mean(group) = Medians.PercentileByIndex(summary(group).Percentile, 0.5, groupCount, values, groupRows)
                        Select Case errBar.ErrorBarTypeMedian

                            Case 0

                                ' Minmax
                                errBar.ErrLow(group) = firstValue
                                errBar.ErrHigh(group) = lastValue

                            Case 1

                                ' Percentile range
                                errBar.ErrLow(group) = Medians.PercentileByIndex(summary(group).Percentile, (pctLow / 100.0#), groupCount, values, groupRows)
                                errBar.ErrHigh(group) = Medians.PercentileByIndex(summary(group).Percentile, (pctHigh / 100.0#), groupCount, values, groupRows)
                        End Select
                End Select
            End If
            ' Find minimum and maximum values for percentile plot segments if required

            If (ptile.ShowPercentilePlot <> 0) Then
                ' For each group, an active segment spans the percentiles at its lower and upper
                ' boundaries.
                For seg = 1 To ptile.NumSegments
                    With ptile.Seg(seg)
                        If (.Active = 1) Then
                            .UpperQ(group) = Medians.PercentileByIndex(summary(group).Percentile, (.UpperBoundary / 100.0#), groupCount, values, groupRows)
                            .LowerQ(group) = Medians.PercentileByIndex(summary(group).Percentile, (.LowerBoundary / 100.0#), groupCount, values, groupRows)
                        End If
                    End With
                Next
            End If


            With summary(group)

                .N = groupCount

                ' Mean
                If (groupCount > 0) Then
                    ' An empty group gets a Missing mean, while its count is recorded as 0.
                    .Mean = (groupSum(group) / groupCount)
                Else
                    .Mean = Missing
                End If

                ' Upper quartile
                .Q75 = Medians.PercentileByIndex(.Percentile, 0.75, groupCount, values, groupRows)

                ' Median
                .Q50 = Medians.PercentileByIndex(.Percentile, 0.5, groupCount, values, groupRows)

                ' Lower quartile
                .Q25 = Medians.PercentileByIndex(.Percentile, 0.25, groupCount, values, groupRows)

                Select Case .FenceType
                    Case 0

                        ' IQR method, search up from the upper quartile for the upper adjacent value
                        iqr = (.Q75 - .Q25)
                        ' Example: Q25 10, Q75 20, InnerFence 1.5 and OuterFence 3 give an IQR of
                        ' 10, inner fences of -5 and 35, and severe limits of -20 and 50.
                        upperInner = (.Q75 + (.InnerFence * iqr))
                        .UpperSevere = (.Q75 + (.OuterFence * iqr))
                        lowerInner = (.Q25 - (.InnerFence * iqr))
                        .LowerSevere = (.Q25 - (.OuterFence * iqr))

                        ' Now approximate quartile positions
                        halfCount = MathHelper.Max((groupCount / 2.0#), 1.0#)
                        quarterCount = MathHelper.Max((halfCount / 2.0#), 1.0#)
                        startIndex = MathHelper.Max(((halfCount + quarterCount) - 2), 1)
                        ' The upper adjacent value defaults to the group maximum, which stands
                        ' when no value lies above the inner fence.
                        .UpperAdjacent = values(groupRows(groupCount))
                        For upIndex = startIndex To (groupCount - 1)
                            If ((upIndex Mod 5000) = 0) Then
                                ProgressReporter.DoEvents()
                            End If
                            ' The adjacent value is the last sorted value not above the fence,
                            ' found where the next value crosses it.
                            If (values(groupRows(upIndex)) <= upperInner) Then
                                If (upperInner < values(groupRows(upIndex + 1))) Then
                                    .UpperAdjacent = values(groupRows(upIndex))
                                    Exit For
                                End If
                            End If
                        Next
                        ' This check keeps the upper whisker from ending inside the box.
                        If (.UpperAdjacent < .Q75) Then
                            ' No values above inner fence, so upper adjacent and upper quartile are the same.
                            .UpperAdjacent = .Q75
                        End If

                        ' The downward scan starts near the quarter position, capped at
                        ' groupCount: 100 values give a start at 27, and the scan stops at 2
                        ' because each value is compared with the one before it.
                        startIndex = MathHelper.Min(MathHelper.Max(((halfCount - quarterCount) + 2), 1), groupCount)
                        ' The lower adjacent value defaults to the group minimum, which stands
                        ' when no value lies below the inner fence.
                        .LowerAdjacent = values(groupRows(1))
                        For downIndex = startIndex To 2 Step -1
                            If (values(groupRows(downIndex)) >= lowerInner) Then
                                If (lowerInner > values(groupRows(downIndex - 1))) Then
                                    .LowerAdjacent = values(groupRows(downIndex))
                                    Exit For
                                End If
                            End If
                        Next downIndex
                        ' No values below inner fence, so lower adjacent and lower quartile are the same.

                        If (.LowerAdjacent > .Q25) Then
                            .LowerAdjacent = .Q25
                        End If

                        ' User percent Method
                    Case 1
                        ' Percent fences are cumulative: InnerFencePcnt 15 and OuterFencePcnt 5
                        ' put the inner limits at the 10th and 90th percentiles and the outer
                        ' limits at the 5th and 95th, capped to 0..1.
                        upperInnerPct = MathHelper.Min((0.75 + (.InnerFencePcnt / 100.0#)), 1.0#)
                        upperOuterPct = MathHelper.Min((upperInnerPct + (.OuterFencePcnt / 100.0#)), 1.0#)
                        ' (can't have below 0%)
                        lowerInnerPct = MathHelper.Max((0.25 - (.InnerFencePcnt / 100.0#)), 0.0#)
                        lowerOuterPct = MathHelper.Max((lowerInnerPct - (.OuterFencePcnt / 100.0#)), 0.0#)

                        ' An outer fence at 100 percent uses the group maximum directly, and one
                        ' at 0 percent uses the minimum.
                        If (upperOuterPct >= 1.0#) Then
                            .Q95 = lastValue
                        Else
                            .Q95 = Medians.PercentileByIndex(.Percentile, upperOuterPct, groupCount, values, groupRows)
                        End If
                        .Q90 = Medians.PercentileByIndex(.Percentile, upperInnerPct, groupCount, values, groupRows)
                        .Q10 = Medians.PercentileByIndex(.Percentile, lowerInnerPct, groupCount, values, groupRows)
                        If (lowerOuterPct <= 0.0#) Then
                            .Q5 = firstValue
                        Else
                            .Q5 = Medians.PercentileByIndex(.Percentile, lowerOuterPct, groupCount, values, groupRows)
                        End If

                        ' Set upper and lower whisker
                        .UpperSevere = .Q95
                        ' The inner percentiles become the whisker ends, and the outer ones become
                        ' the severe limits.
                        .UpperAdjacent = .Q90
                        .LowerAdjacent = .Q10
                        .LowerSevere = .Q5


                End Select

            End With


        Next


    End Sub

    ''' <summary>
    ''' Fills error bars and summaries from precomputed columns. For each group, the first
    ''' observation in sortIndex order supplies the mean, high and low, and later observations of
    ''' that group are ignored. A Missing high or low is replaced by the mean and flagged, so the
    ''' bar collapses to the center on that side. In the summary the median takes the mean, and the
    ''' quartiles take the low and high. Groups without observations keep the zero values from the
    ''' ReDim, and their summary entries are not touched.
    ''' </summary>
    Public Sub ComputeSingleValueStats(ByVal parms As BoxPlotRendering.BoxPlotParmsStructure, _
                                       ByVal means() As Double, _
                                       ByVal highs() As Double, _
                                       ByVal lows() As Double, _
                                       ByVal sortIndex() As Int32, _
                                       ByVal groupIndex() As Int32, _
                                       ByRef errBar As BoxPlotRendering.ErrorBarStructure, _
                                       ByRef summary() As ScatterPlots.FiveNumberSummaryType)

        ' Purpose    : Fills statistics for low, high and mean only box-and-whisker plot


        Dim numRows As Int32
        Dim group As Int32
        Dim obs As Int32

        numRows = parms.N

        ' Returns before reallocation when there are no rows, which leaves errBar as it was.
        If (numRows < 1) Then      ' No observations, so no lines to draw
            Return
        End If


        ReDim errBar.Mean(parms.NumGroupsActive)
        ReDim errBar.ErrLow(parms.NumGroupsActive)
        ReDim errBar.ErrHigh(parms.NumGroupsActive)
        ReDim errBar.ErrLowMissing(parms.NumGroupsActive)
        ReDim errBar.ErrHighMissing(parms.NumGroupsActive)

        ' We replace the box boundaries by separate low, high, mean params
        For group = parms.GroupStart To parms.NumGroupsActive    ' Whole group

            For obs = 1 To numRows
                If (groupIndex(obs) = group) Then
                    ' sortIndex maps a position to a row, so means, highs and lows are indexed by
                    ' row while groupIndex is indexed by position.
                    errBar.Mean(group) = means(sortIndex(obs))
                    errBar.ErrHigh(group) = highs(sortIndex(obs))     ' You can also make error bars asymmetric
                    errBar.ErrLow(group) = lows(sortIndex(obs))

                    ' The flag lets a missing side be told apart from a bar whose end truly equals
                    ' the mean.
                    If (errBar.ErrHigh(group) = Missing) Then

                        errBar.ErrHigh(group) = errBar.Mean(group)
                        errBar.ErrHighMissing(group) = True
                    End If

                    If (errBar.ErrLow(group) = Missing) Then
                        errBar.ErrLow(group) = errBar.Mean(group)
                        errBar.ErrLowMissing(group) = True
                    End If

                    With summary(group)

                        .N = 1.0#

                        ' Mean
                        .Mean = errBar.Mean(group)

                        ' Upper quartile
                        .Q75 = errBar.ErrHigh(group)

                        ' Median
                        .Q50 = errBar.Mean(group)

                        ' Lower quartile
                        .Q25 = errBar.ErrLow(group)

                    End With

                    ' Only the first matching observation in each group is used.
                    Exit For
                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Appends one plot object at the next 1-based slot and increments numObjects, so plotArray
    ''' must already hold at least numObjects + 1 entries. Y is offset from yBase by 20 per
    ''' first-level group and 5 per second-level group: grp1 2 and grp2 3 give yBase + 30. The
    ''' offsets stay distinct only while grp2 is 1 to 4, because grp2 5 lands on the same offset as
    ''' the next grp1 with grp2 1.
    ''' </summary>
    Public Sub AddPlotObject(ByRef numObjects As Int32, _
                            ByVal groupNo As Int32, _
                            ByVal grp1 As Int32, _
                            ByVal grp2 As Int32, _
                            ByVal xPos As Int32, _
                            ByVal yBase As Int32, _
                            ByRef plotArray() As ScatterPlots.PlotArrayType)


        ' Purpose    : Set coordinates for plotting object to be added to array

        ' Parameters : NumObjects - number of objects already in array
        '                         - incremented on return
        '              GroupNo    - current number of group being calculated

        numObjects = (numObjects + 1)
        With plotArray(numObjects)
            .Group = groupNo
            .Grp1 = grp1
            .Grp2 = grp2
            .X = xPos
            .Y = (yBase + (((grp1 - 1) * 20) + ((grp2 - 1) * 5)))
        End With

    End Sub

    ''' <summary>
    ''' Numbers the shown plot object kinds in the order their codes appear in plot.Order. Each
    ''' number is stored in ObjOrder at the index given by the object code, and NumObjects ends up
    ''' holding the count. Kinds with a zero show flag get no number and keep 0 from the ReDim.
    ''' </summary>
    Public Sub AssignObjectOrder(ByRef plot As BoxPlotRendering.BoxPlotStructure)
        ' Purpose    : Establishes the vertical order of plotting
        '                         in coordinate space

        Dim objectCodes() As Int32
        Dim shown() As Int32
        Dim pass As Int32
        Dim orderIndex As Int32
        Dim kind As Int32
        plot.NumObjects = 0
        ' ObjOrder is indexed by object code, not by position, so NumOrder must be at least the
        ' largest shown code present in Order, up to 15.
        ReDim plot.ObjOrder(plot.NumOrder)
        ' Objects not being TICKS
        shown = New Int32(6) {0, plot.Box.ShowBoxPlot, plot.Box.ShowDotPlot, plot.ErrBar.ShowErrorBar, plot.PTile.ShowPercentilePlot, plot.Density.ShowDensity, plot.HP.Active}
        ' Codes: 11 box, 13 dot, 14 error bar, 10 percentile, 12 density, 15 HP.
        objectCodes = New Int32(6) {0, 11, 13, 14, 10, 12, 15}
        For pass = 1 To 6
            For orderIndex = 0 To plot.NumOrder
                For kind = 1 To 6
                    If (shown(kind) <> 0) Then
                        If (plot.Order(orderIndex) = objectCodes(kind)) Then
                            plot.NumObjects = (plot.NumObjects + 1)
                            plot.ObjOrder(plot.Order(orderIndex)) = plot.NumObjects
                            ' Clearing the flag numbers each kind once, even if its code recurs in
                            ' Order or comes up in a later pass. Example: Order 14, 11, 13 with
                            ' box and error bar shown and dots hidden gives ObjOrder(14)=1,
                            ' ObjOrder(11)=2 and NumObjects 2.
                            shown(kind) = 0
                            Exit For
                        End If
                    End If
                Next
            Next
        Next
    End Sub

#End Region

End Module
End Namespace
