' Renders a pie chart into a metafile and provides helpers for slice geometry, label placement,
' slice shapes and test data. GeneratePieChart creates the metafile and keeps only rows whose Y
' value is valid. It then sets the axis ranges, temporarily substitutes labels and builds the
' legends before drawing the background and axes. Finally it walks the draw order, and its pie
' item calls ComputeSliceGroups, which totals the absolute Y values and calls DrawPieSlice once
' per row with a sweep proportional to that row's share. DrawPieSlice and PlaceSliceLabel repeat
' the same radius, offset and bounding-square arithmetic, so the drawn slices and their labels
' stay aligned. Every label that GeneratePieChart substitutes is restored at its end, including
' when the background worker asks it to cancel.
Imports FENBEFEN
Imports Reporting.ScatterPlots

Namespace Reporting
''' <summary>
''' Holds no module-level fields; the procedures exchange all state through the ByRef and ByVal
''' structures they are given, chiefly PieChartInType and PieChartType.
''' </summary>
Module PieChartRenderer


    'Inserts data into array
    Public Sub BuildPieData(ByRef Limits As DataLimitsType, ByRef PieIn As PieChartInType)

        ' Of these flags only k, the Y integer-only flag, is used; it is passed to RandomInteger
        ' so custom sample values can be limited to whole numbers.
        Dim i, GroupNum, j, k As Integer

        Dim XMin, XMax, YMin, YMax As Double

        Dim StartRow As Integer

        Dim Xvals(), Yvals() As Double

        Dim StartIndex As Integer

        Dim PointNum As Integer

        Dim Labels As LabelSubstitutesType

        ' A freshly initialised substitution set is stored in PieIn.SPL through Clone, so later
        ' SubstituteLabel calls work from default substitutes rather than from earlier content.
        Labels.Initialize()

        PieIn.SPL.Labels = CType(Labels.Clone(), LabelSubstitutesType)

        PieIn.SPL.NumGroups = Limits.NumGroups
        ' Each group gets the same number of rows. For example, 4 groups with 3 points each give
        ' 12 rows, numbered 1 to 12.
        PieIn.SPL.NumRows = Limits.NumGroups * Limits.NumPointsPerGroup

        ' ReDim without Preserve discards any earlier rows. Index 0 exists but is never filled,
        ' because the loops below start at 1.
        ReDim PieIn.XYData(PieIn.SPL.NumRows)

        XMin = Limits.XMin
        XMax = Limits.XMax
        YMin = Limits.YMin
        YMax = Limits.YMax

        j = Limits.XIntsOnly
        k = Limits.YIntsOnly

        ' Group names are also used from index 1. GeneratePieChart later copies them into
        ' Chart.SliceText by the same index.
        ReDim PieIn.SPL.GroupName(Limits.NumGroups)

        ' i is the running row number across all groups. It is not reset per group, so group 2
        ' continues where group 1 ended.
        i = 0
        For GroupNum = 1 To Limits.NumGroups

            PieIn.SPL.GroupName(GroupNum) = "Group " + GroupNum.ToString

            For StartRow = 1 To Limits.NumPointsPerGroup

                i += 1
                ' StartIndex remembers the first row of the current group, so the Bar branch below
                ' can address only this group's rows as StartIndex to StartIndex +
                ' NumPointsPerGroup - 1.
                If StartRow = 1 Then StartIndex = i

                With PieIn.XYData(i)

                    .Group = GroupNum

                    ' With Custom limits each row gets a random value between YMin and YMax.
                    ' Otherwise every row gets an equal share of 100, rounded by CInt: 3 groups
                    ' give 33 and 7 groups give 14, so the shares need not add up to exactly 100.
                    If Limits.Custom Then
                        .Y = AxisUtil.RandomInteger(YMin, YMax, k)
                    Else
                        .Y = CInt(100 / Limits.NumGroups)
                    End If

                End With

            Next

            ' The Symbols mode leaves the group's rows as generated. Only the Bar mode reorders
            ' them.
            Select Case ReportSettings.PlotMethod
                Case ReportSettings.DrawOrderMode.Symbols

                Case ReportSettings.DrawOrderMode.Bar

                    ' The scratch arrays are used from index 1 to NumPointsPerGroup, matching the
                    ' 1-based convention that ArraySorter.Sort is called with.
                    ReDim Xvals(Limits.NumPointsPerGroup)
                    ReDim Yvals(Limits.NumPointsPerGroup)

                    For PointNum = 1 To Limits.NumPointsPerGroup
                        With PieIn.XYData(PointNum + StartIndex - 1)
                            Xvals(PointNum) = CDbl(.X)
                            Yvals(PointNum) = CDbl(.Y)
                        End With
                    Next

                    ' X and Y are sorted in separate calls and written back by position. After
                    ' this, each column of the group is in the order that Sort produces, and a
                    ' row's X no longer travels with its original Y.
                    ArraySorter.Sort(Limits.NumPointsPerGroup, Xvals)

                    ArraySorter.Sort(Limits.NumPointsPerGroup, Yvals)

                    For PointNum = 1 To Limits.NumPointsPerGroup
                        With PieIn.XYData(PointNum + StartIndex - 1)
                            .X = Xvals(PointNum)
                            .Y = Yvals(PointNum)
                        End With
                    Next

            End Select
        Next GroupNum

    End Sub


    'Inserts slice into plot
    Public Sub DrawPieSlice(ByVal Chart As PieChartType, _
                            ByVal SliceNum As Integer, _
                            ByVal CenterX As Single, _
                            ByVal CenterY As Single, _
                            ByVal StartAngle As Single, _
                            ByVal WidthAngle As Single, _
                            ByRef Graph As Graphics)

        Dim SliceWidth, SliceShift, SliceDiameter As Single
        Dim Angle As Single

        Dim Border As LineStructure
        Dim Fill As FillFormatStructure

        ' DrawShape records whether the fill is a centre gradient. The SetFillBrush call below
        ' passes a literal 1 in its place.
        Dim DrawShape As Integer = 1

        Dim Br As Brush = Nothing

        '-------------------Set Up Slice Style-------------------
        If Chart.PD.ShowSliceFill Then
            ' The fill style is taken for this slice's group from Chart.SliceFill. IsColorBar is
            ' cleared on the copy so the brush is built as a plain fill.
            Fill = PlotShapeDrawer.ExtractFillGroup(SliceNum, Chart.SliceFill)
            Fill.Fill.IsColorBar = False
        End If

        If Chart.PD.ShowSliceBorder Then
            ' The border line style is chosen by slice number in the same way as the fill.
            Border = PlotShapeDrawer.GroupLine(SliceNum, Chart.SliceBorder.Line)
            Border.Fill.IsColorBar = False
        End If

        Const ScreenFactor As Single = 1.1
        Const DiaFactor As Integer = 5
        Const AngleRadFactor As Integer = 18
        Const AngleDiaFactor As Integer = 54
        ' Used only to scale by the weighted slice size: a weight of 100 gives a factor of 1.2,
        ' and a weight of 50 gives 0.6.
        Const WtdWidthFactor As Single = 0.012
        SliceWidth = 2.0

        If Fill.Fill.BrushType = BrushTypeEnum.Gradient Then
            If Fill.Fill.GradientType = GradientTypeEnum.Center Then
                DrawShape = 0
            End If
        End If

        Dim PlotFactor As Single
        ' The base radius comes from the plot's data width and height through the rose plot
        ' helper. It is then scaled by the global SliceRadiusFactor and by 1.1.
        PlotFactor = RosePlotRenderer.ComputeHalfScaleFactor(Chart.PD.DataWidth, Chart.PD.DataHeight)

        Dim SliceRadiusOrig As Single
        SliceRadiusOrig = PlotFactor * ReportSettings.SliceRadiusFactor * ScreenFactor

        Dim WtdSliceSizes As Single

        ' If the slice's group entry is ConstantByGroup, the value in group 0 applies to every
        ' slice; otherwise the slice's own group entry supplies the weight.
        Select Case Chart.SliceSize.Group(PlotShapeDrawer.CompGroupIndex(SliceNum, Chart.SliceSize.NumGroups)).ValueType
            Case Enums._ValueType.ConstantByGroup
                WtdSliceSizes = Chart.SliceSize.Group(0).Value
            Case Else
                WtdSliceSizes = Chart.SliceSize.Group(PlotShapeDrawer.CompGroupIndex(SliceNum, Chart.SliceSize.NumGroups)).Value
        End Select


        ' A positive weight scales the radius. For example, a radius of 50 with a weight of 100
        ' becomes 50 × 100 × 0.012 = 60. A zero or negative weight replaces the computed radius
        ' with SliceRadiusFactor itself.
        If WtdSliceSizes > 0.0 Then

            SliceRadiusOrig = SliceRadiusOrig * WtdSliceSizes * WtdWidthFactor
            SliceWidth = SliceWidth * WtdSliceSizes * WtdWidthFactor

        Else

            SliceRadiusOrig = ReportSettings.SliceRadiusFactor

        End If

        ' This keeps the diameter, and the square built from it, at least 2 units when the
        ' settings give a non-positive radius.
        If SliceRadiusOrig <= 0.0 Then SliceRadiusOrig = 1

        SliceDiameter = SliceRadiusOrig + SliceRadiusOrig


        Dim LeftX As Single = CenterX - SliceRadiusOrig

        Dim TopY As Single = CenterY - SliceRadiusOrig

        ' GDI+ pie angles run clockwise from the positive x axis, with y pointing down. Mirroring
        ' the slice's middle angle gives a counter-clockwise angle for the sine and cosine below.
        ' For example, a start of 30 and a width of 60 give 360 - 60 = 300.
        Angle = 360 - (StartAngle + (WidthAngle / 2))

        ' These loops bring the angle into 0 to 360. A value of exactly 360 is left as it is,
        ' which gives the same sine and cosine as 0.
        If Angle > 360 Then
            Do
                Angle -= 360
            Loop Until Angle <= 360
        End If

        If Angle < 0 Then
            Do
                Angle += 360
            Loop Until Angle >= 0
        End If

        ' The angle is converted from degrees to radians for Math.Cos and Math.Sin.
        Angle = Angle * 2 * Math.PI / 360

        Dim SliceOffset As Single

        ' The offset pushes the slice outward along its middle angle, with the same group
        ' selection rule as the slice size. For example, an offset of 10 at 300° gives SliceShift
        ' = 10 × cos 300° = 5 and SliceOffset = 10 × sin 300° ≈ -8.66.
        Select Case Chart.SliceOffset.Group(PlotShapeDrawer.CompGroupIndex(SliceNum, Chart.SliceOffset.NumGroups)).ValueType
            Case Enums._ValueType.ConstantByGroup
                SliceShift = Chart.SliceOffset.Group(0).Value * Math.Cos(Angle)
                SliceOffset = Chart.SliceOffset.Group(0).Value * Math.Sin(Angle)
            Case Else
                SliceShift = Chart.SliceOffset.Group(PlotShapeDrawer.CompGroupIndex(SliceNum, Chart.SliceOffset.NumGroups)).Value * Math.Cos(Angle)
                SliceOffset = Chart.SliceOffset.Group(PlotShapeDrawer.CompGroupIndex(SliceNum, Chart.SliceOffset.NumGroups)).Value * Math.Sin(Angle)
        End Select

        ' This is the side of the square that FillPie and DrawPie receive, set to 30 times the
        ' computed diameter. For example, a radius of 60 gives 120 × 30 = 3600.
        Dim SliceThickness As Single = SliceDiameter * 30

        Dim x1, y1 As Single

        ' The square is centred on CenterX and CenterY, then moved by the offset. SliceOffset is
        ' subtracted because screen y grows downward: in the example at 300°, y1 moves down by
        ' 8.66, toward the slice's clockwise middle of 60°.
        x1 = CenterX - (SliceThickness / 2) + SliceShift

        y1 = CenterY - (SliceThickness / 2) - SliceOffset

        If Chart.PD.ShowSliceFill Then

            ' The fill's gradient bounds are set to the same square, so a gradient spans the whole
            ' circle that the slice is cut from.
            Fill.Fill.Bounds.Height = SliceThickness
            Fill.Fill.Bounds.Width = SliceThickness
            Fill.Fill.Bounds.X = x1
            Fill.Fill.Bounds.Y = y1

            ' SetFillBrush builds Br from the fill, with an alpha derived from the transparency
            ' setting.
            PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(Fill.Transparency), 1, Fill.Fill, Br)

            Graph.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

            ' StartAngle and WidthAngle go straight to GDI+ in degrees, measured clockwise.
            Graph.FillPie(Br, x1, y1, SliceThickness, SliceThickness, StartAngle, WidthAngle)

        End If

        If Chart.PD.ShowSliceBorder Then

            ' A centre gradient on the border, or a non-gradient border, uses the full square as
            ' its bounds. Any other gradient uses the tight box around the wedge from the four Arc
            ' functions, so the colour ramp covers only the visible part.
            If Border.Fill.BrushType = BrushTypeEnum.Gradient Then
                If Border.Fill.GradientType = GradientTypeEnum.Center Then
                    Border.Fill.Bounds.Height = SliceThickness
                    Border.Fill.Bounds.Width = SliceThickness
                    Border.Fill.Bounds.X = x1
                    Border.Fill.Bounds.Y = y1
                Else
                    Dim sx1, sy1, sx2, sy2 As Single

                    ' The Arc functions add SliceRadius to the first two arguments, so x1 and y1,
                    ' the square's top-left corner, are the right values here despite their
                    ' parameter names.
                    sx1 = ArcMinX(x1, y1, SliceThickness, StartAngle, WidthAngle)
                    sx2 = ArcMaxX(x1, y1, SliceThickness, StartAngle, WidthAngle)

                    sy2 = ArcMaxY(x1, y1, SliceThickness, StartAngle, WidthAngle)
                    sy1 = ArcMinY(x1, y1, SliceThickness, StartAngle, WidthAngle)

                    ' The four Arc results give a box whose width and height are the differences
                    ' between the extremes. For a wedge inside one quadrant, this box is much
                    ' smaller than the square.
                    Border.Fill.Bounds.Height = sy2 - sy1
                    Border.Fill.Bounds.Width = sx2 - sx1
                    Border.Fill.Bounds.X = sx1
                    Border.Fill.Bounds.Y = sy1
                End If
            Else
                Border.Fill.Bounds.Height = SliceThickness
                Border.Fill.Bounds.Width = SliceThickness
                Border.Fill.Bounds.X = x1
                Border.Fill.Bounds.Y = y1
            End If

            ' Br is reassigned to the border's brush. The pen below is built from it, so the
            ' border colour and transparency come from Border rather than Fill.
            PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(Border.Transparency), 1, Border.Fill, Br)

            Dim Pn As New Pen(Br, CSng(Border.Style.Width))

            ' The dash pattern is applied to the pen before drawing. The Using block then disposes
            ' the pen after DrawPie.
            PlotWriter2.SetLineStyle(Border.Style.Pattern.PatternChoice, Pn)

            Using Pn
                Graph.DrawPie(Pn, x1, y1, SliceThickness, SliceThickness, StartAngle, WidthAngle)
            End Using
        End If

        ' Br may still be Nothing when neither the fill nor the border is shown, hence the check.
        If Br IsNot Nothing Then Br.Dispose()

    End Sub


    'Gets x left boundary of slice
    Public Function ArcMinX(ByVal CenterX As Single, _
                            ByVal CenterY As Single, _
                            ByVal SliceDiameter As Single, _
                            ByVal StartAngle As Single, _
                            ByVal WidthAngle As Single) As Single

        Dim SngAngle, CompAngle, CosDist As Single
        Dim SliceRadius As Single

        ' Like the other Arc functions, this treats its first two arguments as the top-left of a
        ' square with side SliceDiameter, so the circle's centre is CenterX + SliceRadius.
        SliceRadius = SliceDiameter / 2

        'Keep angle in 0 to 360
        If StartAngle > 360 Then
            Do
                StartAngle -= 360
            Loop Until StartAngle <= 360
        End If
        If StartAngle < 0 Then
            Do
                StartAngle += 360
            Loop Until StartAngle >= 0
        End If

        ' CompAngle is the end angle of the wedge after wrapping. When it is smaller than
        ' StartAngle inside the same quadrant, the wedge wraps almost the whole way round.
        CompAngle = StartAngle + WidthAngle

        If CompAngle > 360 Then
            Do
                CompAngle -= 360
            Loop Until CompAngle <= 360
        End If
        If CompAngle < 0 Then
            Do
                CompAngle += 360
            Loop Until CompAngle >= 0
        End If

        ' The result is the smallest x of the wedge, including its centre point. It is one of
        ' three things: the square's left edge (the wedge passes 180°), the centre x (the wedge
        ' stays on the right), or an endpoint projected as centre - r × cos of its distance from
        ' 180°.
        If StartAngle < 90 Then
            If CompAngle < 90 Then
                If CompAngle > StartAngle Then
                    ArcMinX = CenterX + SliceRadius
                Else
                    ArcMinX = CenterX
                End If
            ElseIf CompAngle < 180 Then
                ' For example, with a start of 60, a width of 100 and r = 10, the end is 160. Then
                ' SngAngle is 20° and cos 20° × 10 ≈ 9.40, so the result is CenterX + 0.60, just
                ' right of the square's left edge.
                SngAngle = (2 * Math.PI) * (180 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMinX = CenterX + SliceRadius - CosDist
            ElseIf CompAngle < 270 Then
                ArcMinX = CenterX
            Else
                ArcMinX = CenterX
            End If
        ElseIf StartAngle < 180 Then
            If CompAngle < 90 Then
                ArcMinX = CenterX
            ElseIf CompAngle < 180 Then
                ' For a start of 100 and a width of 50, the end is 150 and SngAngle is 30°, so the
                ' result is CenterX + r - 0.866r ≈ CenterX + 0.134r. This matches the end point at
                ' 150°, which is the leftmost point of that wedge.
                If CompAngle > StartAngle Then
                    SngAngle = (2 * Math.PI) * (180 - CompAngle) / 360
                    CosDist = Math.Cos(SngAngle) * SliceRadius
                    ArcMinX = CenterX + SliceRadius - CosDist
                Else
                    ArcMinX = CenterX
                End If
            ElseIf CompAngle < 270 Then
                ArcMinX = CenterX
            Else
                ArcMinX = CenterX
            End If
        ElseIf StartAngle < 270 Then
            If CompAngle < 90 Then
                SngAngle = (2 * Math.PI) * (StartAngle - 180) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMinX = CenterX + SliceRadius - CosDist
            ElseIf CompAngle < 180 Then
                SngAngle = (2 * Math.PI) * (StartAngle - 180) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                Dim Side1 As Single = CenterX + SliceRadius - CosDist
                SngAngle = (2 * Math.PI) * (180 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                Dim Side2 As Single = CenterX + SliceRadius - CosDist
                ' The wedge runs from the third quadrant into the second without passing 180° in
                ' the wrapped sense tested here. The smaller of the two endpoint projections is
                ' kept.
                If Side1 < Side2 Then
                    ArcMinX = Side1
                Else
                    ArcMinX = Side2
                End If
            ElseIf CompAngle < 270 Then
                If CompAngle > StartAngle Then
                    SngAngle = (2 * Math.PI) * (StartAngle - 180) / 360
                    CosDist = Math.Cos(SngAngle) * SliceRadius
                    ArcMinX = CenterX + SliceRadius - CosDist
                Else
                    ArcMinX = CenterX
                End If
            Else
                SngAngle = (2 * Math.PI) * (StartAngle - 180) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMinX = CenterX + SliceRadius - CosDist
            End If
        Else
            If CompAngle < 90 Then
                ArcMinX = CenterX + SliceRadius
            ElseIf CompAngle < 180 Then
                SngAngle = (2 * Math.PI) * (180 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMinX = CenterX + SliceRadius - CosDist
            ElseIf CompAngle < 270 Then
                ArcMinX = CenterX
            ElseIf CompAngle > StartAngle Then
                ArcMinX = CenterX + SliceRadius
            Else
                ArcMinX = CenterX
            End If
        End If

    End Function


    'Gets x right boundary of slice
    Public Function ArcMaxX(ByVal CenterX As Single, _
                            ByVal CenterY As Single, _
                            ByVal SliceDiameter As Single, _
                            ByVal StartAngle As Single, _
                            ByVal WidthAngle As Single) As Single

        Dim SngAngle, CompAngle, CosDist As Single

        Dim SliceRadius As Single

        ' Same square convention as ArcMinX: the centre is CenterX + SliceRadius, and the square's
        ' right edge is CenterX + SliceDiameter.
        SliceRadius = SliceDiameter / 2

        'Keep angle in 0 to 360
        If StartAngle > 360 Then
            Do
                StartAngle -= 360
            Loop Until StartAngle <= 360
        End If

        If StartAngle < 0 Then
            Do
                StartAngle += 360
            Loop Until StartAngle >= 0
        End If

        CompAngle = StartAngle + WidthAngle
        If CompAngle > 360 Then
            Do
                CompAngle -= 360
            Loop Until CompAngle <= 360
        End If

        If CompAngle < 0 Then
            Do
                CompAngle += 360
            Loop Until CompAngle >= 0
        End If

        ' The result is the largest x of the wedge. It is the square's right edge when the wedge
        ' passes 0°/360°, the centre x when the wedge stays on the left half, or an endpoint
        ' projected as centre + r × cos of its distance from 0°.
        If StartAngle < 90 Then
            If CompAngle < 90 Then
                If CompAngle > StartAngle Then
                    ' For example, a start of 10 and a width of 30 give an end of 40. The start
                    ' point is furthest right, so the result is CenterX + r + cos 10° × r ≈
                    ' CenterX + 1.985r.
                    SngAngle = (2 * Math.PI) * StartAngle / 360
                    CosDist = Math.Cos(SngAngle) * SliceRadius
                    ArcMaxX = CenterX + SliceRadius + CosDist
                Else
                    ArcMaxX = CenterX + SliceDiameter
                End If
            ElseIf CompAngle < 180 Then
                SngAngle = (2 * Math.PI) * StartAngle / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMaxX = CenterX + SliceRadius + CosDist
            ElseIf CompAngle < 270 Then
                SngAngle = (2 * Math.PI) * StartAngle / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMaxX = CenterX + SliceRadius + CosDist
            Else
                SngAngle = (2 * Math.PI) * StartAngle / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ' When the wedge runs from the first quadrant round to the fourth, both endpoints
                ' are candidates and the larger projection wins.
                Dim Side1 As Single = CenterX + SliceRadius + CosDist
                SngAngle = (2 * Math.PI) * (360 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                Dim Side2 As Single = CenterX + SliceRadius + CosDist
                If Side1 > Side2 Then
                    ArcMaxX = Side1
                Else
                    ArcMaxX = Side2
                End If
            End If
        ElseIf StartAngle < 180 Then
            If CompAngle < 90 Then
                ArcMaxX = CenterX + SliceDiameter
            ElseIf CompAngle < 180 Then
                If CompAngle > StartAngle Then
                    ArcMaxX = CenterX + SliceRadius
                Else
                    ArcMaxX = CenterX + SliceDiameter
                End If
            ElseIf CompAngle < 270 Then
                ArcMaxX = CenterX + SliceRadius
            Else
                ' The end angle lies in the fourth quadrant. Its distance from 360° sets how far
                ' right of centre the wedge reaches: an end of 330 gives cos 30° × r ≈ 0.866r.
                SngAngle = (2 * Math.PI) * (360 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMaxX = CenterX + SliceRadius + CosDist
            End If
        ElseIf StartAngle < 270 Then

            If CompAngle < 90 Then
                ArcMaxX = CenterX + SliceDiameter
            ElseIf CompAngle < 180 Then
                ArcMaxX = CenterX + SliceDiameter
            ElseIf CompAngle < 270 Then
                If CompAngle > StartAngle Then
                    ArcMaxX = CenterX + SliceRadius
                Else
                    ArcMaxX = CenterX + SliceDiameter
                End If
            Else
                SngAngle = (2 * Math.PI) * (360 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMaxX = CenterX + SliceRadius + CosDist
            End If
        Else
            If CompAngle < 90 Then
                ArcMaxX = CenterX + SliceDiameter
            ElseIf CompAngle < 180 Then
                ArcMaxX = CenterX + SliceDiameter
            ElseIf CompAngle < 270 Then
                ArcMaxX = CenterX + SliceDiameter
            ElseIf CompAngle > StartAngle Then
                SngAngle = (2 * Math.PI) * (360 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMaxX = CenterX + SliceRadius + CosDist
            Else
                ArcMaxX = CenterX + SliceDiameter
            End If
        End If

    End Function


    'Gets y top boundary of slice
    Public Function ArcMinY(ByVal CenterX As Single, _
                            ByVal CenterY As Single, _
                            ByVal SliceDiameter As Single, _
                            ByVal StartAngle As Single, _
                            ByVal WidthAngle As Single) As Single

        Dim SngAngle, CompAngle, CosDist As Single

        Dim SliceRadius As Single

        ' Same square convention. The top of the circle, the smallest y, is at 270° in these
        ' clockwise, y-down angles.
        SliceRadius = SliceDiameter / 2

        'Keep angle in 0 to 360
        If StartAngle > 360 Then
            Do
                StartAngle -= 360
            Loop Until StartAngle <= 360
        End If

        If StartAngle < 0 Then
            Do
                StartAngle += 360
            Loop Until StartAngle >= 0
        End If

        CompAngle = StartAngle + WidthAngle

        If CompAngle > 360 Then
            Do
                CompAngle -= 360
            Loop Until CompAngle <= 360
        End If
        If CompAngle < 0 Then
            Do
                CompAngle += 360
            Loop Until CompAngle >= 0
        End If

        ' The result is the smallest y of the wedge. It is the square's top edge when the wedge
        ' passes 270°, the centre y when the wedge stays in the lower half, or an endpoint
        ' projected as centre - r × cos of its distance from 270°.
        If StartAngle < 90 Then
            If CompAngle < 90 Then
                If CompAngle > StartAngle Then
                    ArcMinY = CenterY + SliceRadius
                Else
                    ArcMinY = CenterY
                End If
            ElseIf CompAngle < 180 Then
                ArcMinY = CenterY + SliceRadius
            ElseIf CompAngle < 270 Then
                ' For example, a start of 30 and a width of 210 give an end of 240. SngAngle is
                ' 30°, so the result is CenterY + r - 0.866r, the height of the end point at 240°.
                SngAngle = (2 * Math.PI) * (270 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMinY = CenterY + SliceRadius - CosDist
            Else
                ArcMinY = CenterY
            End If
        ElseIf StartAngle < 180 Then
            If CompAngle < 90 Then
                ArcMinY = CenterY
            ElseIf CompAngle < 180 Then
                If CompAngle > StartAngle Then
                    ArcMinY = CenterY + SliceRadius
                Else
                    ArcMinY = CenterY
                End If
            ElseIf CompAngle < 270 Then
                SngAngle = (2 * Math.PI) * (270 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMinY = CenterY + SliceRadius - CosDist
            Else
                ArcMinY = CenterY
            End If
        ElseIf StartAngle < 270 Then
            If CompAngle < 90 Then
                ArcMinY = CenterY
            ElseIf CompAngle < 180 Then
                ArcMinY = CenterY
            ElseIf CompAngle < 270 Then
                If CompAngle > StartAngle Then
                    SngAngle = (2 * Math.PI) * (270 - CompAngle) / 360
                    CosDist = Math.Cos(SngAngle) * SliceRadius
                    ArcMinY = CenterY + SliceRadius - CosDist
                Else
                    ArcMinY = CenterY
                End If
            Else
                ArcMinY = CenterY
            End If
        Else
            If CompAngle < 90 Then
                SngAngle = (2 * Math.PI) * (StartAngle - 270) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMinY = CenterY + SliceRadius - CosDist
            ElseIf CompAngle < 180 Then
                SngAngle = (2 * Math.PI) * (StartAngle - 270) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMinY = CenterY + SliceRadius - CosDist
            ElseIf CompAngle < 270 Then
                SngAngle = (2 * Math.PI) * (270 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ' When the wedge goes from the fourth quadrant round to the third, each endpoint
                ' gives a candidate top, and the smaller y is kept.
                Dim AxisY1 As Single = CenterY + SliceRadius - CosDist
                SngAngle = (2 * Math.PI) * (StartAngle - 270) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                Dim AxisY2 As Single = CenterY + SliceRadius - CosDist
                If AxisY1 < AxisY2 Then
                    ArcMinY = AxisY1
                Else
                    ArcMinY = AxisY2
                End If
            ElseIf CompAngle > StartAngle Then
                SngAngle = (2 * Math.PI) * (StartAngle - 270) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMinY = CenterY + SliceRadius - CosDist
            Else
                ArcMinY = CenterY
            End If
        End If

    End Function


    'Gets y bottom boundary of slice
    Public Function ArcMaxY(ByVal CenterX As Single, _
                            ByVal CenterY As Single, _
                            ByVal SliceDiameter As Single, _
                            ByVal StartAngle As Single, _
                            ByVal WidthAngle As Single) As Single

        Dim SngAngle, CompAngle, CosDist As Single

        Dim SliceRadius As Single

        ' Same square convention. The bottom of the circle, the largest y, is at 90°.
        SliceRadius = SliceDiameter / 2

        'Keep angle in 0 to 360
        If StartAngle > 360 Then
            Do
                StartAngle -= 360
            Loop Until StartAngle <= 360
        End If

        If StartAngle < 0 Then
            Do
                StartAngle += 360
            Loop Until StartAngle >= 0
        End If

        CompAngle = StartAngle + WidthAngle

        If CompAngle > 360 Then
            Do
                CompAngle -= 360
            Loop Until CompAngle <= 360
        End If
        If CompAngle < 0 Then
            Do
                CompAngle += 360
            Loop Until CompAngle >= 0
        End If

        ' The result is the largest y of the wedge. It is the square's bottom edge when the wedge
        ' passes 90°, the centre y when the wedge stays in the upper half, or an endpoint
        ' projected as centre + r × cos of its distance from 90°.
        If StartAngle < 90 Then
            If CompAngle < 90 Then
                If CompAngle > StartAngle Then
                    ' For example, a start of 10 and a width of 30 give an end of 40. SngAngle is
                    ' 50°, so the result is CenterY + r + cos 50° × r ≈ CenterY + 1.643r, the
                    ' height of the end point.
                    SngAngle = (2 * Math.PI) * (90 - CompAngle) / 360
                    CosDist = Math.Cos(SngAngle) * SliceRadius
                    ArcMaxY = CenterY + SliceRadius + CosDist
                Else
                    ArcMaxY = CenterY + SliceDiameter
                End If
            ElseIf CompAngle < 180 Then
                ArcMaxY = CenterY + SliceDiameter
            ElseIf CompAngle < 270 Then
                ArcMaxY = CenterY + SliceDiameter
            Else
                ArcMaxY = CenterY + SliceDiameter
            End If
        ElseIf StartAngle < 180 Then
            If CompAngle < 90 Then
                SngAngle = (2 * Math.PI) * (90 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ' When the wedge wraps from the second quadrant round into the first, both
                ' endpoints give a candidate bottom, and the larger y is kept.
                Dim AxisY1 As Single = CenterY + SliceRadius + CosDist
                SngAngle = (2 * Math.PI) * (StartAngle - 90) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                Dim AxisY2 As Single = CenterY + SliceRadius + CosDist
                If AxisY1 > AxisY2 Then
                    ArcMaxY = AxisY1
                Else
                    ArcMaxY = AxisY2
                End If
            ElseIf CompAngle < 180 Then
                If CompAngle > StartAngle Then
                    ' For a start of 100 and a width of 30, the start point is lowest. SngAngle is
                    ' 10°, so the result is CenterY + r + 0.985r.
                    SngAngle = (2 * Math.PI) * (StartAngle - 90) / 360
                    CosDist = Math.Cos(SngAngle) * SliceRadius
                    ArcMaxY = CenterY + SliceRadius + CosDist
                Else
                    ArcMaxY = CenterY + SliceDiameter
                End If
            ElseIf CompAngle < 270 Then
                SngAngle = (2 * Math.PI) * (StartAngle - 90) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMaxY = CenterY + SliceRadius + CosDist
            Else
                SngAngle = (2 * Math.PI) * (StartAngle - 90) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMaxY = CenterY + SliceRadius + CosDist
            End If
        ElseIf StartAngle < 270 Then
            If CompAngle < 90 Then
                SngAngle = (2 * Math.PI) * (90 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMaxY = CenterY + SliceRadius + CosDist
            ElseIf CompAngle < 180 Then
                ArcMaxY = CenterY + SliceDiameter
            ElseIf CompAngle < 270 Then
                If CompAngle > StartAngle Then
                    ArcMaxY = CenterY + SliceRadius
                Else
                    ArcMaxY = CenterY + SliceDiameter
                End If
            Else
                ArcMaxY = CenterY + SliceRadius
            End If
        Else
            If CompAngle < 90 Then
                SngAngle = (2 * Math.PI) * (90 - CompAngle) / 360
                CosDist = Math.Cos(SngAngle) * SliceRadius
                ArcMaxY = CenterY + SliceRadius + CosDist
            ElseIf CompAngle < 180 Then
                ArcMaxY = CenterY + SliceDiameter
            ElseIf CompAngle < 270 Then
                ArcMaxY = CenterY + SliceDiameter
            ElseIf CompAngle > StartAngle Then
                ArcMaxY = CenterY + SliceRadius
            Else
                ArcMaxY = CenterY + SliceDiameter
            End If
        End If

    End Function


    'Places text of slice
    Public Sub PlaceSliceLabel(ByVal Chart As PieChartType, _
                               ByVal SliceNum As Integer, _
                               ByVal CenterX As Single, _
                               ByVal CenterY As Single, _
                               ByVal StartAngle As Single, _
                               ByVal WidthAngle As Single, _
                               ByRef Graph As Graphics, _
                               ByRef XShift As Integer, _
                               ByRef YShift As Integer, _
                               ByVal EndX As Single, _
                               ByVal EndY As Single, _
                               ByVal xOmit As Integer, _
                               ByVal yOmit As Integer, _
                               ByRef BaseX As Single, _
                               ByRef BaseY As Single, _
                               ByRef ArrowX As Single, _
                               ByRef ArrowY As Single, _
                               ByVal LType As Enums._LineStartType)

        Const ScreenFactor As Single = 1.1
        Const WtdWidthFactor As Single = 0.012

        Dim PlotFactor, SliceRadiusOrig, SliceDiameter, SliceWidth As Single
        Dim SliceShift, SliceOffset As Single
        Dim Angle As Single
        Dim x1, y1 As Single
        Dim SliceThickness, WtdSliceSizes As Single

        ' This repeats DrawPieSlice's radius, weight, offset and square arithmetic step for step.
        ' The label is then placed against the same square the slice was drawn in, so any change
        ' there must be repeated here.
        PlotFactor = RosePlotRenderer.ComputeHalfScaleFactor(Chart.PD.DataWidth, Chart.PD.DataHeight)
        SliceRadiusOrig = PlotFactor * ReportSettings.SliceRadiusFactor * ScreenFactor

        Select Case Chart.SliceSize.Group(PlotShapeDrawer.CompGroupIndex(SliceNum, Chart.SliceSize.NumGroups)).ValueType
            Case Enums._ValueType.ConstantByGroup
                WtdSliceSizes = Chart.SliceSize.Group(0).Value
            Case Else
                WtdSliceSizes = Chart.SliceSize.Group(PlotShapeDrawer.CompGroupIndex(SliceNum, Chart.SliceSize.NumGroups)).Value
        End Select

        If WtdSliceSizes > 0 Then
            SliceRadiusOrig = SliceRadiusOrig * WtdSliceSizes * WtdWidthFactor
            SliceWidth = SliceWidth * WtdSliceSizes * WtdWidthFactor
        Else
            SliceRadiusOrig = ReportSettings.SliceRadiusFactor
        End If

        If SliceRadiusOrig <= 0.0 Then SliceRadiusOrig = 1

        SliceDiameter = SliceRadiusOrig + SliceRadiusOrig
        Dim LeftX As Single = CenterX - SliceRadiusOrig
        Dim TopY As Single = CenterY - SliceRadiusOrig
        ' The same mirrored middle angle as in DrawPieSlice feeds the explode offset, so a moved
        ' slice carries its label with it.
        Angle = 360 - (StartAngle + (WidthAngle / 2))

        If Angle > 360 Then
            Do
                Angle -= 360
            Loop Until Angle <= 360
        End If
        If Angle < 0 Then
            Do
                Angle += 360
            Loop Until Angle >= 0
        End If

        Angle = Angle * 2 * Math.PI / 360

        Select Case Chart.SliceOffset.Group(PlotShapeDrawer.CompGroupIndex(SliceNum, Chart.SliceOffset.NumGroups)).ValueType
            Case Enums._ValueType.ConstantByGroup
                SliceShift = Chart.SliceOffset.Group(0).Value * Math.Cos(Angle)
                SliceOffset = Chart.SliceOffset.Group(0).Value * Math.Sin(Angle)
            Case Else
                SliceShift = Chart.SliceOffset.Group(PlotShapeDrawer.CompGroupIndex(SliceNum, Chart.SliceOffset.NumGroups)).Value * Math.Cos(Angle)
                SliceOffset = Chart.SliceOffset.Group(PlotShapeDrawer.CompGroupIndex(SliceNum, Chart.SliceOffset.NumGroups)).Value * Math.Sin(Angle)
        End Select

        SliceThickness = SliceDiameter * 30

        x1 = CenterX - (SliceThickness / 2) + SliceShift
        y1 = CenterY - (SliceThickness / 2) - SliceOffset

        ' x1 and y1 are the square's top-left corner, as GetSliceLabelPosition expects. XShift and
        ' YShift are Integer here but Single in GetSliceLabelPosition, so the positions come back
        ' converted to whole numbers.
        GetSliceLabelPosition(x1, y1, SliceThickness, StartAngle, WidthAngle, EndX, EndY, _
                              XShift, YShift, xOmit, yOmit, _
                              BaseX, BaseY, ArrowX, ArrowY, LType)

    End Sub


    'Gets position of slice text and of its line
    Public Function GetSliceLabelPosition(ByVal CenterX As Single, _
                                          ByVal CenterY As Single, _
                                          ByVal SliceDiameter As Single, _
                                          ByVal SingleStart As Single, _
                                          ByVal DeltaX As Single, _
                                          ByVal EndX As Single, _
                                          ByVal EndY As Single, _
                                          ByRef XShift As Single, _
                                          ByRef YShift As Single, _
                                          ByVal xOmit As Integer, _
                                          ByVal yOmit As Integer, _
                                          ByRef BaseX As Single, _
                                          ByRef BaseY As Single, _
                                          ByRef ArrowX As Single, _
                                          ByRef ArrowY As Single, _
                                          ByVal LType As Enums._LineStartType) As Single


        ' i holds angles in radians, j holds the slice's middle angle in degrees, and L is the
        ' extra gap between the rim and the label.
        Dim i, j As Single

        Dim L, L1, L2, j1 As Single

        Dim SliceRadius As Single

        '-------------------Set Up Text Objects-----------------
        SliceRadius = SliceDiameter / 2

        ' Only the start angle is wrapped here. Its sum with DeltaX, the sweep, is wrapped again
        ' below.
        If SingleStart > 360 Then
            Do
                SingleStart -= 360
            Loop Until SingleStart <= 360

        End If

        If SingleStart < 0 Then
            Do
                SingleStart += 360
            Loop Until SingleStart >= 0
        End If

        'Find angle to center of slice
        j = SingleStart + (DeltaX / 2)

        ' j is the middle of the wedge in clockwise, y-down degrees, kept in 0 to 360. Every
        ' branch below is chosen from it.
        If j > 360 Then
            Do
                j -= 360
            Loop Until j <= 360
        End If

        If j < 0 Then
            Do
                j += 360
            Loop Until j >= 0
        End If

        ' yOmit values 0 and 2 place the label radially outside the rim. Any other value uses the
        ' rotated placement in Case Else.
        Select Case yOmit
            Case 0, 2

                ' j1 and L2 move the text box so that it grows away from the pie. On the right (j
                ' < 45) j1 = 0, so the text starts at the anchor. On the left (135 to 225) j1 =
                ' EndX, so it ends there. At j = 90 (bottom) j1 = EndX/2 and L2 = 0, so the text
                ' is centred below. At 270 (top) L2 = EndY, so the text sits above.
                If j < 45 Then
                    j1 = 0.0
                    L2 = EndY * (45 - j) / 90
                ElseIf j < 135 Then
                    j1 = EndX * (j - 45) / 90
                    L2 = 0.0
                ElseIf j < 225 Then
                    j1 = EndX
                    L2 = EndY * (j - 135) / 90
                ElseIf j < 315 Then
                    j1 = EndX * (315 - j) / 90
                    L2 = EndY
                Else
                    j1 = 0.0
                    L2 = EndY * (1.0 - ((j - 315) / 90))
                End If

                Const Denom1 As Single = 5.0
                Const Denom2 As Single = 5.0

                Const Denom3 As Single = 9.0
                Const Denom4 As Single = 9.0
                Const Denom5 As Single = 10.0
                Const Denom6 As Single = 12.0

                'Radius
                Dim RadMax As Single

                ' RadMax is the text width capped at 120. For example, EndX = 200 gives RadMax =
                ' 120, and a middle angle of 80 then gives L = 120 / 10 = 12.
                RadMax = EndX

                If RadMax > 120 Then RadMax = 120

                'L = label distance offset
                If j < 15 Then
                    ' The gap is taken from the text height near the horizontal directions and
                    ' from the capped width near the vertical ones. The sectors are 15° wide and
                    ' mirror each other around 90° and 270°.
                    L = EndY / Denom2
                ElseIf j < 30 Then
                    L = EndY / Denom1
                ElseIf j < 45 Then
                    L = EndY / Denom3
                ElseIf j < 60 Then
                    L = RadMax / Denom6
                ElseIf j < 75 Then
                    L = RadMax / Denom4
                ElseIf j < 90 Then
                    L = RadMax / Denom5
                ElseIf j < 105 Then
                    L = RadMax / Denom5
                ElseIf j < 120 Then
                    L = RadMax / Denom4
                ElseIf j < 135 Then
                    L = RadMax / Denom6
                ElseIf j < 150 Then
                    L = EndY / Denom3
                ElseIf j < 165 Then
                    L = EndY / Denom1
                ElseIf j < 180 Then
                    L = EndY / Denom2
                ElseIf j < 195 Then
                    L = EndY / Denom2
                ElseIf j < 210 Then
                    L = EndY / Denom1
                ElseIf j < 225 Then
                    L = EndY / Denom3
                ElseIf j < 240 Then
                    L = RadMax / (Denom6 + 1)
                ElseIf j < 255 Then
                    L = RadMax / Denom4
                ElseIf j < 270 Then
                    L = RadMax / Denom5
                ElseIf j < 285 Then
                    L = RadMax / Denom5
                ElseIf j < 300 Then
                    L = RadMax / Denom4
                ElseIf j < 315 Then
                    L = RadMax / (Denom6 + 1)
                ElseIf j < 330 Then
                    L = EndY / Denom3
                ElseIf j < 345 Then
                    L = EndY / Denom1
                Else
                    L = EndY / Denom2
                End If

                ' The anchor lies on a radius of SliceRadius + L + xOmit from the centre. For
                ' example, with r = 100, L = 12, xOmit = 0 and j = 30, XShift = CenterX + 100 +
                ' 0.866 × 112 ≈ CenterX + 197 and YShift = CenterY + 100 + 0.5 × 112 = CenterY +
                ' 156.
                If j < 90 Then
                    i = 2 * Math.PI * j / 360
                    L1 = Math.Cos(i) * (SliceRadius + L + xOmit)
                    XShift = CenterX + SliceRadius + L1
                    i = 2 * Math.PI * (90 - j) / 360
                    L1 = Math.Cos(i) * (SliceRadius + L + xOmit)
                    YShift = CenterY + SliceRadius + L1
                ElseIf j < 180 Then
                    ' In the second quadrant, x goes left of centre by cos(180 - j) and y goes
                    ' down by cos(j - 90). The later quadrants flip the signs in the same way.
                    i = 2 * Math.PI * (180 - j) / 360
                    L1 = Math.Cos(i) * (SliceRadius + L + xOmit)
                    XShift = CenterX + SliceRadius - L1
                    i = 2 * Math.PI * (j - 90) / 360
                    L1 = Math.Cos(i) * (SliceRadius + L + xOmit)
                    YShift = CenterY + SliceRadius + L1
                ElseIf j < 270 Then
                    i = 2 * Math.PI * (j - 180) / 360
                    L1 = Math.Cos(i) * (SliceRadius + L + xOmit)
                    XShift = CenterX + SliceRadius - L1
                    i = 2 * Math.PI * (270 - j) / 360

                    L1 = Math.Cos(i) * (SliceRadius + L + xOmit)
                    YShift = CenterY + SliceRadius - L1
                Else
                    i = 2 * Math.PI * (360 - j) / 360
                    L1 = Math.Cos(i) * (SliceRadius + L + xOmit)
                    XShift = CenterX + SliceRadius + L1
                    i = 2 * Math.PI * (j - 270) / 360
                    L1 = Math.Cos(i) * (SliceRadius + L + xOmit)
                    YShift = CenterY + SliceRadius - L1
                End If


                ' The arrow end is captured before the text offset is applied, so the connector
                ' line meets the rim-side anchor rather than the corner of the text box.
                ArrowX = XShift
                ArrowY = YShift

                ' The text box corner is shifted by the offsets chosen at the top of this case.
                XShift = XShift - j1
                YShift = YShift - L2

            Case Else

                Dim SliceAngle As Single
                Dim Lt, Lt1 As Single
                Dim L3, L5 As Single


                ' Here the anchor lies on SliceRadius + xOmit, without the L gap. The text is
                ' moved by terms in sin and cos of the middle angle (L3, Lt and, on the left half,
                ' L5 and Lt1), so the box turns around the rim and stays vertically centred
                ' through the EndY/2 term.
                If j < 90 Then
                    SliceAngle = 2 * Math.PI * j / 360
                    i = 2 * Math.PI * j / 360

                    L1 = Math.Cos(i) * (SliceRadius + xOmit)

                    ' For example, at j = 90, L3 = 0.5 × EndY and Lt = 0.5 × EndY. The text box
                    ' therefore starts half a text height right of the anchor, and its top sits
                    ' level with the anchor.
                    L3 = 0.5 * EndY * Math.Sin(SliceAngle)

                    XShift = CenterX + SliceRadius + L1 + L3
                    ArrowX = CenterX + SliceRadius + L1

                    i = 2 * Math.PI * (90 - j) / 360

                    L1 = Math.Cos(i) * (SliceRadius + xOmit)

                    Lt = 0.5 * EndY * (1.0 - Math.Cos(SliceAngle))

                    YShift = CenterY + SliceRadius + L1 - (EndY / 2) + Lt
                    ArrowY = CenterY + SliceRadius + L1

                ElseIf j < 180 Then

                    SliceAngle = 2 * Math.PI * (180 - j) / 360
                    i = 2 * Math.PI * (180 - j) / 360

                    L1 = Math.Cos(i) * (SliceRadius + xOmit)

                    L3 = 0.5 * EndY * Math.Sin(SliceAngle)

                    ' On the left half, L5 = EndX × cos of the angle from 180° moves the box left
                    ' by up to its full width, so it ends near the anchor instead of covering the
                    ' pie.
                    L5 = EndX * Math.Cos(SliceAngle)

                    XShift = CenterX + SliceRadius - L1 - L3 - L5
                    ArrowX = CenterX + SliceRadius - L1

                    i = 2 * Math.PI * (j - 90) / 360
                    L1 = Math.Cos(i) * (SliceRadius + xOmit)

                    Lt = 0.5 * EndY * (1.0 - Math.Cos(SliceAngle))
                    Lt1 = EndX * Math.Sin(SliceAngle)

                    YShift = CenterY + SliceRadius + L1 - (EndY / 2) + Lt + Lt1
                    ArrowY = CenterY + SliceRadius + L1

                ElseIf j < 270 Then

                    SliceAngle = 2 * Math.PI * (j - 180) / 360
                    i = 2 * Math.PI * (j - 180) / 360
                    L1 = Math.Cos(i) * (SliceRadius + xOmit)
                    L3 = 0.5 * EndY * Math.Sin(SliceAngle)

                    L5 = EndX * Math.Cos(SliceAngle)

                    XShift = CenterX + SliceRadius - L1 + L3 - L5
                    ArrowX = CenterX + SliceRadius - L1

                    i = 2 * Math.PI * (270 - j) / 360

                    L1 = Math.Cos(i) * (SliceRadius + xOmit)

                    Lt = 0.5 * EndY * (1.0 - Math.Cos(SliceAngle))
                    Lt1 = EndX * Math.Sin(SliceAngle)

                    YShift = CenterY + SliceRadius - L1 - (EndY / 2) + Lt - Lt1
                    ArrowY = CenterY + SliceRadius - L1

                Else

                    SliceAngle = 2 * Math.PI * (360 - j) / 360
                    i = 2 * Math.PI * (360 - j) / 360
                    L1 = Math.Cos(i) * (SliceRadius + xOmit)
                    L3 = 0.5 * EndY * Math.Sin(SliceAngle)

                    XShift = CenterX + SliceRadius + L1 - L3
                    ArrowX = CenterX + SliceRadius + L1

                    i = 2 * Math.PI * (j - 270) / 360
                    L1 = Math.Cos(i) * (SliceRadius + xOmit)
                    Lt = 0.5 * EndY * (1.0 - Math.Cos(SliceAngle))

                    YShift = CenterY + SliceRadius - L1 - (EndY / 2) + Lt
                    ArrowY = CenterY + SliceRadius - L1
                End If

        End Select


        Dim ChrdL As Single

        ' The connector starts either on the rim (Edge) or at 70% of the radius. For example, with
        ' r = 100 and j = 0, BaseX is CenterX + 200 for Edge and CenterX + 170 otherwise.
        If LType = Enums._LineStartType.Edge Then
            ChrdL = SliceRadius
        Else
            ChrdL = SliceRadius * 0.7
        End If

        ' The base point uses the same quadrant arithmetic as the anchor above, only with ChrdL as
        ' the distance from the centre.
        If j < 90 Then

            i = 2 * Math.PI * j / 360
            L1 = Math.Cos(i) * ChrdL
            BaseX = CenterX + SliceRadius + L1

            i = 2 * Math.PI * (90 - j) / 360
            L1 = Math.Cos(i) * ChrdL

            BaseY = CenterY + SliceRadius + L1

        ElseIf j < 180 Then

            i = 2 * Math.PI * (180 - j) / 360

            L1 = Math.Cos(i) * ChrdL

            BaseX = CenterX + SliceRadius - L1

            i = 2 * Math.PI * (j - 90) / 360
            L1 = Math.Cos(i) * ChrdL
            BaseY = CenterY + SliceRadius + L1

        ElseIf j < 270 Then

            i = 2 * Math.PI * (j - 180) / 360
            L1 = Math.Cos(i) * ChrdL
            BaseX = CenterX + SliceRadius - L1

            i = 2 * Math.PI * (270 - j) / 360
            L1 = Math.Cos(i) * ChrdL
            BaseY = CenterY + SliceRadius - L1

        Else

            i = 2 * Math.PI * (360 - j) / 360
            L1 = Math.Cos(i) * ChrdL
            BaseX = CenterX + SliceRadius + L1

            i = 2 * Math.PI * (j - 270) / 360
            L1 = Math.Cos(i) * ChrdL
            BaseY = CenterY + SliceRadius - L1

        End If

    End Function


    'Inserts central shape into slice
    Public Sub DrawSliceShape(ByVal Slice As SliceStructure, _
                              ByVal CenterX As Single, _
                              ByVal CenterY As Single, _
                              ByVal StartAngle As Single, _
                              ByVal WidthAngle As Single, _
                              ByRef Graph As Graphics)

        ' The shape kind selects how the central mark is drawn. CenterText draws nothing here.
        Select Case Slice.Shape.Value

            Case Enums._GeomType.CenterText

            Case Enums._GeomType.Circle
                ' The fill and border are cloned, so setting IsColorBar and Bounds below does not
                ' change the structures held by Slice.
                Dim Fill As FillStructure = Slice.Fill.Clone()
                Fill.IsColorBar = False
                Dim Border As FillStructure = Slice.BorderColor.Clone()
                Border.IsColorBar = False
                Dim ShapeRadius As Single = Slice.Radius
                ' PcntSize is a percentage: a radius of 20 at 150 becomes 30. A zero or negative
                ' percentage uses SliceRadiusFactor instead, and a non-positive result is raised
                ' to 1.
                If Slice.PcntSize > 0.0 Then
                    ShapeRadius = ShapeRadius * Slice.PcntSize * 0.01
                Else
                    ShapeRadius = ReportSettings.SliceRadiusFactor
                End If
                If ShapeRadius <= 0 Then ShapeRadius = 1
                Dim NewW As Single = ShapeRadius + ShapeRadius
                Dim x1 As Single = CenterX - ShapeRadius
                Dim y1 As Single = CenterY - ShapeRadius
                ' The gradient bounds match the circle's bounding square, so a centre gradient is
                ' centred on the shape.
                Fill.Bounds.Height = NewW
                Fill.Bounds.Width = NewW
                Fill.Bounds.X = x1
                Fill.Bounds.Y = y1
                ' iDraw is 0 only for a centre gradient. It is passed to SetFillBrush for both the
                ' fill and the border brush.
                Dim iDraw As Integer = 1
                If Fill.BrushType = BrushTypeEnum.Gradient Then
                    If Fill.GradientType = GradientTypeEnum.Center Then
                        iDraw = 0
                    End If
                End If
                Dim Br As Brush = Nothing
                PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(Slice.FillTransparency), iDraw, Fill, Br)
                Graph.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Dim f As RectangleF = New RectangleF(x1, y1, NewW, NewW)
                Graph.FillEllipse(Br, f)
                ' The border is drawn only when it has a width. Br is rebuilt for it first, so the
                ' border uses BorderColor and its own transparency.
                If Slice.BorderWidth > 0 Then
                    PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(Slice.BorderColorTransparency), iDraw, Border, Br)
                    Using Pn As New Pen(Br, Slice.BorderWidth)
                        Graph.DrawEllipse(Pn, f)
                    End Using
                End If
                Br.Dispose()

            Case Enums._GeomType.Star

                Dim iDraw As Integer = 1
                Dim Fill As FillStructure = Slice.Fill.Clone()
                ' CenterFlag is set on both cloned fills before the brushes are built.
                Fill.CenterFlag = 1
                Fill.IsColorBar = False
                Dim Border As FillStructure = Slice.BorderColor.Clone()
                Border.CenterFlag = 1
                Border.IsColorBar = False

                'Shape expansion factor 
                Dim SizeFactor As Single = 1.0
                ' PlotWriter2.CreateShapePoints receives the count 4, the rotation 45, the radius
                ' and the centre, and fills Path with the polygon's points.
                Dim I1 As Integer = 4
                Dim StartRotation As Integer = 45
                Const WtdWidthFactor As Single = 0.013
                SizeFactor = 1.3

                ' For the star, iDraw is 0 for a Directional gradient, whereas the circle uses 0
                ' for a Center gradient.
                If Fill.BrushType = BrushTypeEnum.Gradient Then
                    If Fill.GradientType = GradientTypeEnum.Directional Then
                        iDraw = 0
                    End If
                End If

                ' The radius is enlarged by 1.3 before the percentage. For example, a radius of 20
                ' at 100% becomes 26.
                Dim GeomRadius As Single = Slice.Radius * SizeFactor

                If Slice.PcntSize > 0.0 Then
                    GeomRadius = GeomRadius * Slice.PcntSize * 0.01
                Else
                    GeomRadius = ReportSettings.SliceRadiusFactor
                End If

                If GeomRadius <= 0 Then GeomRadius = 1

                Dim NewW As Single = GeomRadius + GeomRadius
                Dim PlusSide1 As Single = CenterX - GeomRadius
                Dim PlusSide2 As Single = CenterY - GeomRadius
                Fill.Bounds.Height = NewW
                Fill.Bounds.Width = NewW
                Fill.Bounds.X = PlusSide1
                Fill.Bounds.Y = PlusSide2

                Dim Br As Brush = Nothing

                PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(Slice.FillTransparency), iDraw, Fill, Br)
                Graph.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Dim Path() As PointF = Nothing

                PlotWriter2.CreateShapePoints(I1, StartRotation, GeomRadius, CenterX, CenterY, Path)

                Graph.FillPolygon(Br, Path)

                If Slice.BorderWidth > 0 Then

                    PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(Slice.BorderColorTransparency), iDraw, Border, Br)
                    Using Pn As New Pen(Br, Slice.BorderWidth)
                        Graph.DrawPolygon(Pn, Path)
                    End Using

                End If

                Br.Dispose()

            Case Enums._GeomType.Pie
                Dim iDraw As Integer = 1
                Dim Fill As FillStructure = Slice.Fill.Clone()
                Fill.IsColorBar = False
                Dim Border As FillStructure = Slice.BorderColor.Clone()
                Border.IsColorBar = False

                Const ScreenFactor As Single = 1.1
                Const DiaFactor As Integer = 5
                Const AngleRadFactor As Integer = 18
                Const AngleDiaFactor As Integer = 54
                Const WtdWidthFactor As Single = 0.012
                Dim SliceWidth As Single = 2.0


                If Fill.BrushType = BrushTypeEnum.Gradient Then
                    If Fill.GradientType = GradientTypeEnum.Center Then
                        iDraw = 0
                    End If
                End If

                ' The radius is multiplied by 1.1, then by PcntSize × 0.012. For example, 20
                ' becomes 22, and at 100% that gives 26.4, so the diameter is 52.8.
                Dim SliceRadiusOrig As Single = Slice.Radius * ScreenFactor

                If Slice.PcntSize > 0.0 Then
                    SliceRadiusOrig = SliceRadiusOrig * Slice.PcntSize * WtdWidthFactor
                    SliceWidth = SliceWidth * Slice.PcntSize * WtdWidthFactor
                Else
                    SliceRadiusOrig = ReportSettings.SliceRadiusFactor
                End If

                If SliceRadiusOrig <= 0 Then SliceRadiusOrig = 1

                Dim SliceDiameter As Single = SliceRadiusOrig + SliceRadiusOrig

                Dim X1 As Single = CenterX - SliceRadiusOrig

                Dim Y1 As Single = CenterY - SliceRadiusOrig

                ' The gradient bounds use the unenlarged diameter square centred on CenterX and
                ' CenterY. The pie itself is drawn in a larger square that is moved left.
                Fill.Bounds.Height = SliceDiameter
                Fill.Bounds.Width = SliceDiameter
                Fill.Bounds.X = X1
                Fill.Bounds.Y = Y1

                Dim Br As Brush = Nothing

                PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(Slice.FillTransparency), 1, Fill, Br)

                Graph.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

                ' The drawn square is 1.3 times the diameter. Its left edge is three quarters of
                ' that left of CenterX, so the pie's centre sits NewDia/4 left of CenterX. For
                ' example, 52.8 becomes 68.64, and the centre lands at CenterX - 17.16.
                Dim NewDia As Single = SliceDiameter * 1.3
                Dim XX As Single = CenterX - ((3 * NewDia) / 4)
                Dim YY As Single = CenterY - (NewDia / 2)

                Graph.FillPie(Br, XX, YY, NewDia, NewDia, StartAngle, WidthAngle)

                If Slice.BorderWidth > 0.0 Then
                    PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(Slice.BorderColorTransparency), 1, Border, Br)
                    Using Pn As New Pen(Br, Slice.BorderWidth)
                        Graph.DrawPie(Pn, XX, YY, NewDia, NewDia, StartAngle, WidthAngle)
                    End Using
                End If

                Br.Dispose()

        End Select
    End Sub


    'Creates pie chart in metafile
    Public Sub GeneratePieChart(ByRef PieIn As PieChartInType, _
                                ByRef Chart As PieChartType, _
                                ByRef Worker As System.ComponentModel.BackgroundWorker)

        Dim PointIndex() As Integer = Nothing
        Dim NumPoints As Integer
        Dim XValid As Boolean
        Dim XVal As Double
        Dim YValid As Boolean
        Dim YVal As Double

        Dim k, Row, NumValid, OrderNum, ItemCode, c As Integer
        Dim XScale, YScale As Integer
        Dim XMin, XMax, YMin, YMax As Double
        Dim XMinPlot, YMinPlot, XMaxPlot, YMaxPlot As Double
        Dim XLeft, XRight, YTop, YBottom As Integer
        Dim Msg As String
        Dim Data() As PieArrayType

        ' The orientation indices iX and iY are set first, because Meta and PD arrays are indexed
        ' by them further down.
        InitializeMetaOrientation(Chart.Meta, Chart.PD)

        ' An existing file of the same name is removed before a new metafile is created under that
        ' name.
        If FileHelper.FileExists(PieIn.SPL.MetaFileName) Then
            FileHelper.DeleteFile(PieIn.SPL.MetaFileName)
        End If

        Chart.MFName = PieIn.SPL.MetaFileName

        Using MFile As Drawing.Imaging.Metafile = AxisUtil.CreateMetafile(Chart.MFName)

            ' Returning here, or at the cancellation check before the labels are substituted,
            ' leaves nothing to restore.
            If IsNothing(MFile) Then Return

            Using Graph As Graphics = Graphics.FromImage(MFile)

                Graph.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Graph.TextRenderingHint = CType(ReportSettings.TextQuality, Drawing.Text.TextRenderingHint)

                ' The axes are handled in pairs, 2 with 0 and 3 with 1, then each is initialised
                ' with its index. Axis 2 supplies the X scale and axis 0 the Y scale below.
                AxisUtil.SyncAxes(Chart.Axis(2), Chart.Axis(0))
                AxisUtil.SyncAxes(Chart.Axis(3), Chart.Axis(1))

                AxisDrawer.InitializeAxis(2, Chart.Axis(2))
                AxisDrawer.InitializeAxis(3, Chart.Axis(3))
                AxisDrawer.InitializeAxis(0, Chart.Axis(0))
                AxisDrawer.InitializeAxis(1, Chart.Axis(1))

                Chart.PD.NumGroups = PieIn.SPL.NumGroups

                ' SliceText always has at least indices 0 to 100, and more when there are more
                ' groups. The group names are copied from index 1.
                If Chart.PD.NumGroups > 100 Then
                    ReDim Chart.SliceText(Chart.PD.NumGroups)
                Else
                    ReDim Chart.SliceText(100)
                End If

                For k = 1 To Chart.PD.NumGroups
                    Chart.SliceText(k) = PieIn.SPL.GroupName(k)
                Next k

                NumValid = 0
                ReDim Data(PieIn.SPL.NumRows)

                XScale = Chart.Axis(2).Scale
                YScale = Chart.Axis(0).Scale

                XMinPlot = Chart.Axis(3).Ref.MinPlot
                YMinPlot = Chart.Axis(0).Ref.MinPlot
                XMaxPlot = Chart.Axis(3).Ref.MaxPlot
                YMaxPlot = Chart.Axis(0).Ref.MaxPlot

                ' The extremes start at ±1e308, so the first valid value replaces both bounds.
                XMin = 1.0E+308
                XMax = -1.0E+308
                YMin = 1.0E+308
                YMax = -1.0E+308

                For Row = 1 To PieIn.SPL.NumRows

                    With PieIn.XYData(Row)
                        ' CheckValue applies each axis scale to the raw value and reports whether
                        ' it is usable. A row is kept when its Y is valid, even if its X is not.
                        PlotWriter2.CheckValue(.X, XScale, -1.0E+308, 1.0E+308, XVal, XValid)
                        PlotWriter2.CheckValue(.Y, YScale, -1.0E+308, 1.0E+308, YVal, YValid)
                    End With

                    If YValid Then

                        ' Valid rows are packed from index 1 of Data, so Data(1 to NumValid) holds
                        ' only the usable rows, in their original order.
                        NumValid += 1

                        With Data(NumValid)
                            .X = XVal
                            .Y = YVal
                            .Group = PieIn.XYData(Row).Group
                        End With

                        If XVal > XMax Then XMax = XVal
                        If XVal < XMin Then XMin = XVal
                        If YVal > YMax Then YMax = YVal
                        If YVal < YMin Then YMin = YVal

                    End If

                Next Row

                ' With no valid rows, the extents fall back to the last values CheckValue
                ' returned, with a span of 1, so each axis range is non-empty. With zero rows,
                ' both become 0 to 1.
                If NumValid = 0 Then
                    XMin = XVal
                    XMax = XVal + 1
                    YMin = YVal
                    YMax = YVal + 1
                End If

                ' Both axes of each pair receive the same data extents.
                Chart.Axis(2).Ref.DataMax = XMax
                Chart.Axis(2).Ref.DataMin = XMin
                Chart.Axis(3).Ref.DataMax = XMax
                Chart.Axis(3).Ref.DataMin = XMin
                Chart.Axis(0).Ref.DataMax = YMax
                Chart.Axis(0).Ref.DataMin = YMin
                Chart.Axis(1).Ref.DataMax = YMax
                Chart.Axis(1).Ref.DataMin = YMin

                If Worker.CancellationPending Then Return

                ' ReDim Preserve trims Data to the valid rows and keeps their values.
                ReDim Preserve Data(NumValid)

                AxisDrawer.InitializePlot(Chart)

                Chart.PD.N = NumValid
                ' The log-scale flags are stored by orientation index, so an EW chart swaps which
                ' slot holds X.
                Chart.PD.LogScale(Chart.PD.iX) = Chart.Axis(2).Scale
                Chart.PD.LogScale(Chart.PD.iY) = Chart.Axis(0).Scale

                AxisUtil.SetAxisRange(Chart.Axis(2), Chart.Axis(3), XMin, XMax)
                AxisUtil.SetAxisRange(Chart.Axis(0), Chart.Axis(1), YMin, YMax)

                ' Each label substituted here must also be restored after
                ' RestoreSubstitutedLabels. Adding one without the other leaves a substituted
                ' label in Chart.
                PlotWriter2.SubstituteLabel(Chart.Axis(2).Label, PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Axis(3).Label, PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Axis(0).Label, PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Axis(1).Label, PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Labs.Title1(2), PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Labs.Title2(2), PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Labs.Title1(3), PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Labs.Title2(3), PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Labs.Title1(0), PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Labs.Title2(0), PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Labs.Title1(1), PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Labs.Title2(1), PieIn.SPL)

                For k = 1 To Chart.Labs.NumComments
                    PlotWriter2.SubstituteLabel(Chart.Labs.Comments(k), PieIn.SPL)
                Next k

                PlotWriter2.SubstituteLabel(Chart.Legend.Label, PieIn.SPL)
                PlotWriter2.SubstituteLabel(Chart.Legend.Label2, PieIn.SPL)

                ' GoTo leaves both Using blocks, so the Graphics object and the metafile are
                ' disposed before the labels are restored.
                If Worker.CancellationPending Then GoTo RestoreSubstitutedLabels

                PlotWriter2.ComputeAxisFormat(Chart.Axis(0))
                PlotWriter2.ComputeAxisFormat(Chart.Axis(1))
                PlotWriter2.ComputeAxisFormat(Chart.Axis(2))
                PlotWriter2.ComputeAxisFormat(Chart.Axis(3))

                ' Meta takes its data range from axis 2 for X and axis 0 for Y, after
                ' ComputeAxisFormat has run.
                Chart.Meta.Max(Chart.Meta.iX) = Chart.Axis(2).Ref.Maximum
                Chart.Meta.Min(Chart.Meta.iX) = Chart.Axis(2).Ref.Minimum
                Chart.Meta.Max(Chart.Meta.iY) = Chart.Axis(0).Ref.Maximum
                Chart.Meta.Min(Chart.Meta.iY) = Chart.Axis(0).Ref.Minimum

                Msg = ""

                AxisDrawer.MeasureAxis(Chart.Axis(0), Msg, Graph)
                AxisDrawer.MeasureAxis(Chart.Axis(1), Msg, Graph)
                AxisDrawer.MeasureAxis(Chart.Axis(3), Msg, Graph)
                AxisDrawer.MeasureAxis(Chart.Axis(2), Msg, Graph)

                AxisUtil.SetupExtraLines(Chart.NumExtraLines, Chart.ExtraLines, Chart.ExtraLineAddEnds, _
                                         Chart.GridLine1(0), Chart.GridLine2(0), Chart.GridLine1(1), Chart.GridLine2(1))

                ' Each Build call runs twice. The first pass runs before the Entry arrays are
                ' sized from NumEntries plus 10 spare slots; the second pass runs after and writes
                ' into those arrays, so the order of calls here matters.
                LegendDrawer.InitializeLegend(Chart.PD.NumGroups, Chart.Legend)
                LegendDrawer.SetupLegend(1, Chart.Legend, Graph)
                LegendDrawer.BuildLegendEntries(1, Chart, Graph)

                ReDim Chart.Legend.Entry(Chart.Legend.NumEntries + 10)

                LegendDrawer.BuildLegendEntries(2, Chart, Graph)

                LegendDrawer.BuildLabelsOut(Data, 1, Chart, Graph)
                LegendDrawer.BuildLabelsValues(Data, 1, Chart, Graph)
                LegendDrawer.BuildLabelsPercents(Data, 1, Chart, Graph)

                ReDim Chart.LegendLabelsOut.Entry(Chart.LegendLabelsOut.NumEntries + 10)
                ReDim Chart.LegendLabelsValues.Entry(Chart.LegendLabelsValues.NumEntries + 10)
                ReDim Chart.LegendLabelsPercents.Entry(Chart.LegendLabelsPercents.NumEntries + 10)

                LegendDrawer.BuildLabelsOut(Data, 2, Chart, Graph)
                LegendDrawer.BuildLabelsValues(Data, 2, Chart, Graph)
                LegendDrawer.BuildLabelsPercents(Data, 2, Chart, Graph)

                ' The data area is reduced for the legend before ComputeLayout positions the axes.
                LegendDrawer.AdjustForLegend(Chart.PD.DataWidth, Chart.PD.DataHeight, Chart.Legend)

                If Worker.CancellationPending Then GoTo RestoreSubstitutedLabels

                ' ComputeLayout sets Meta.AxisLoc, iExtend, RightEdge and Bottom, which the
                ' background, frame and interior drawing below read.
                PlotMath.ComputeLayout(Chart, Graph)

                If Chart.PD.ShowBackgroundFill Then
                    PlotShapeDrawer.FillRegion(Chart.PD.BackgroundTransparency, Chart.PD.BackgroundFill, _
                                               0, Chart.Meta.RightEdge, 0, Chart.Meta.Bottom, Graph)
                End If

                If Chart.PD.ShowBackgroundFrame Then
                    PlotShapeDrawer.DrawFrame(Chart.PD.BackgroundFrame, 0, Chart.Meta.RightEdge, 0, Chart.Meta.Bottom, Graph)
                End If

                ' The interior rectangle is the axis box pushed outward by the extend amounts.
                ' Note the index pairing: extend 3 goes with the top edge and extend 2 with the
                ' bottom.
                XLeft = Chart.Meta.AxisLoc(0) - Chart.Meta.iExtend(0)
                XRight = Chart.Meta.AxisLoc(1) + Chart.Meta.iExtend(1)
                YTop = Chart.Meta.AxisLoc(2) - Chart.Meta.iExtend(3)
                YBottom = Chart.Meta.AxisLoc(3) + Chart.Meta.iExtend(2)

                If Chart.PD.ShowInteriorFill Then
                    PlotShapeDrawer.FillRegion(Chart.PD.InteriorTransparency, Chart.PD.InteriorFill, _
                                               XLeft, XRight, YTop, YBottom, Graph)
                End If

                ' This fits pixel = value × Slope + Intercept. Y Min maps to AxisLoc(3) and Max to
                ' AxisLoc(2). For example, a Y range of 0 to 100 onto pixels 500 to 100 gives a
                ' slope of -4 and an intercept of 500.
                PlotMath.ComputeSlopeIntercept(Chart.Meta.Min(Chart.Meta.iY), Chart.Meta.Max(Chart.Meta.iY), _
                                               Chart.Meta.AxisLoc(3), Chart.Meta.AxisLoc(2), _
                                               Chart.Meta.Intercept(Chart.Meta.iY), Chart.Meta.Slope(Chart.Meta.iY))
                PlotMath.ComputeSlopeIntercept(Chart.Meta.Min(Chart.Meta.iX), Chart.Meta.Max(Chart.Meta.iX), _
                                               Chart.Meta.AxisLoc(0), Chart.Meta.AxisLoc(1), _
                                               Chart.Meta.Intercept(Chart.Meta.iX), Chart.Meta.Slope(Chart.Meta.iX))

                ' The mapping is copied onto each axis, because ComputeSliceGroups and
                ' DrawExtraSymbols read Intercept and Slope from the axes rather than from Meta.
                Chart.Axis(3).Intercept = Chart.Meta.Intercept(Chart.Meta.iX)
                Chart.Axis(3).Slope = Chart.Meta.Slope(Chart.Meta.iX)
                Chart.Axis(2).Intercept = Chart.Meta.Intercept(Chart.Meta.iX)
                Chart.Axis(2).Slope = Chart.Meta.Slope(Chart.Meta.iX)
                Chart.Axis(0).Intercept = Chart.Meta.Intercept(Chart.Meta.iY)
                Chart.Axis(0).Slope = Chart.Meta.Slope(Chart.Meta.iY)
                Chart.Axis(1).Intercept = Chart.Meta.Intercept(Chart.Meta.iY)
                Chart.Axis(1).Slope = Chart.Meta.Slope(Chart.Meta.iY)

                If Worker.CancellationPending Then GoTo RestoreSubstitutedLabels

                PlotShapeDrawer.DrawAxis(-1, Chart.Axis(0), Chart.Meta, Graph)
                PlotShapeDrawer.DrawAxis(-1, Chart.Axis(1), Chart.Meta, Graph)
                PlotShapeDrawer.DrawAxis(-1, Chart.Axis(2), Chart.Meta, Graph)
                PlotShapeDrawer.DrawAxis(-1, Chart.Axis(3), Chart.Meta, Graph)

                ' BuildDrawOrder lists item codes for the current plot method. Chart.Order holds
                ' positions in that list, so Chart.Order(OrderNum) must be a valid index into
                ' PointIndex.
                BuildDrawOrder(NumPoints, PointIndex)

                For OrderNum = 0 To Chart.NumOrder

                    If Worker.CancellationPending Then GoTo RestoreSubstitutedLabels

                    ItemCode = PointIndex(Chart.Order(OrderNum))

                    ' Items are drawn in the order of Chart.Order, so later items paint over
                    ' earlier ones.
                    Select Case ItemCode

                        Case 5
                            If Chart.Legend.ShowLegend Then
                                LegendDrawer.DrawLegend(Chart, Graph)
                            End If

                        Case 6
                            If Chart.LegendLabelsOut.ShowGroups Then
                                LegendDrawer.DrawLabelsOut(Data, Chart, Graph)
                            End If

                        Case 7
                            If Chart.LegendLabelsValues.ShowGroups Then
                                LegendDrawer.DrawLabelsValues(Data, Chart, Graph)
                            End If

                        Case 8
                            If Chart.LegendLabelsPercents.ShowGroups Then
                                LegendDrawer.DrawLabelsPercents(Data, Chart, Graph)
                            End If

                        Case 2
                            If Chart.NumLines > 0 Then
                                PlotShapeDrawer.DrawActiveLines(False, Chart.NumLines, Chart.Line, Chart.Meta, _
                                                                Chart.Axis(0), Chart.Axis(2), Graph)
                            End If

                        Case 3
                            If Chart.ExtraSymbols.NumRefs > 0 Then
                                DrawExtraSymbols(Chart, Graph)
                            End If

                        Case 1
                            ' ItemCode is 1 here and becomes ComputeSliceGroups' GroupNum, which
                            ' is the value its drawing branch checks for.
                            ComputeSliceGroups(ItemCode, Data, Chart, Graph, Worker)

                        Case 0
                            PlotWriter2.DrawHorizontalTitle(Chart.Meta.AxisLoc(0), Chart.Meta.AxisLoc(1), _
                                                            Chart.Meta.iPlot(0), Chart.Meta.iPlot(1), _
                                                            Chart.Meta.Title1(2), 2, Chart.Labs.Title1(2), Graph)
                            PlotWriter2.DrawHorizontalTitle(Chart.Meta.AxisLoc(0), Chart.Meta.AxisLoc(1), _
                                                            Chart.Meta.iPlot(0), Chart.Meta.iPlot(1), _
                                                            Chart.Meta.Title2(2), 2, Chart.Labs.Title2(2), Graph)
                            PlotWriter2.DrawHorizontalTitle(Chart.Meta.AxisLoc(0), Chart.Meta.AxisLoc(1), _
                                                            Chart.Meta.iPlot(0), Chart.Meta.iPlot(1), _
                                                            Chart.Meta.Title1(3), 3, Chart.Labs.Title1(3), Graph)
                            PlotWriter2.DrawHorizontalTitle(Chart.Meta.AxisLoc(0), Chart.Meta.AxisLoc(1), _
                                                            Chart.Meta.iPlot(0), Chart.Meta.iPlot(1), _
                                                            Chart.Meta.Title2(3), 3, Chart.Labs.Title2(3), Graph)

                            PlotWriter2.DrawVerticalTitle(Chart.Meta.Title1(0), Chart.Meta.AxisLoc(2), Chart.Meta.AxisLoc(3), _
                                                          0, Chart.Labs.Title1(0), Graph)
                            PlotWriter2.DrawVerticalTitle(Chart.Meta.Title2(0), Chart.Meta.AxisLoc(2), Chart.Meta.AxisLoc(3), _
                                                          0, Chart.Labs.Title2(0), Graph)
                            PlotWriter2.DrawVerticalTitle(Chart.Meta.Title1(1), Chart.Meta.AxisLoc(2), Chart.Meta.AxisLoc(3), _
                                                          1, Chart.Labs.Title1(1), Graph)
                            PlotWriter2.DrawVerticalTitle(Chart.Meta.Title2(1), Chart.Meta.AxisLoc(2), Chart.Meta.AxisLoc(3), _
                                                          1, Chart.Labs.Title2(1), Graph)

                        Case 4
                            For c = 1 To Chart.Labs.NumComments
                                PlotShapeDrawer.DrawComment(False, Chart.Labs.Comments(c), Chart.Axis(0), Chart.Axis(3), _
                                                            Chart.Meta, Graph)
                            Next c

                    End Select

                Next OrderNum

            End Using
        End Using

' Reached after both Using blocks end normally, or by GoTo on cancellation. The list must match
' the SubstituteLabel calls one for one.
RestoreSubstitutedLabels:
        PlotWriter2.RestoreLabel(Chart.Axis(2).Label)
        PlotWriter2.RestoreLabel(Chart.Axis(3).Label)
        PlotWriter2.RestoreLabel(Chart.Axis(0).Label)
        PlotWriter2.RestoreLabel(Chart.Axis(1).Label)
        PlotWriter2.RestoreLabel(Chart.Labs.Title1(2))
        PlotWriter2.RestoreLabel(Chart.Labs.Title2(2))
        PlotWriter2.RestoreLabel(Chart.Labs.Title1(3))
        PlotWriter2.RestoreLabel(Chart.Labs.Title2(3))
        PlotWriter2.RestoreLabel(Chart.Labs.Title1(0))
        PlotWriter2.RestoreLabel(Chart.Labs.Title2(0))
        PlotWriter2.RestoreLabel(Chart.Labs.Title1(1))
        PlotWriter2.RestoreLabel(Chart.Labs.Title2(1))

        For k = 1 To Chart.Labs.NumComments
            PlotWriter2.RestoreLabel(Chart.Labs.Comments(k))
        Next k

        PlotWriter2.RestoreLabel(Chart.Legend.Label)
        PlotWriter2.RestoreLabel(Chart.Legend.Label2)

    End Sub


    'Computes slice sizes and draws the slices
    Public Sub ComputeSliceGroups(ByVal GroupNum As Integer, _
                                  ByVal Data() As PieArrayType, _
                                  ByVal Chart As PieChartType, _
                                  ByRef Graph As Graphics, _
                                  ByRef Worker As System.ComponentModel.BackgroundWorker)


        Dim m As Integer
        Dim RowX1, RowY1 As Double
        Dim YMinVal, XMinVal, YMaxVal, XMaxVal As Double
        Dim YMinPix, YMaxPix, XMinPix, XMaxPix As Integer
        Dim gLab As LineGroupsStructure
        Dim Have As Boolean
        Dim NumGroups As Integer
        Dim CheckNum As Integer
        Dim SliceNum As Integer
        Dim YSum As Double
        Dim SliceValue As Single
        Dim PixX, PixY As Single
        Dim x1Int, y1Int As Integer

        NumGroups = Chart.PD.NumGroups
        CheckNum = Chart.PD.N

        ' NumGroups is at least 1, so Tot always has index 1. Group 0 rows are counted there.
        If NumGroups < 1 Then NumGroups = 1

        ' Tot is indexed by the absolute group number, so every Data row's Group must lie between
        ' -NumGroups and NumGroups.
        Dim Tot(NumGroups) As GroupStatistics

        Dim gChr As LineGroupsStructure
        Dim gSym As LineGroupsStructure
        Dim ArrowL, BaseL As LineGroupsStructure
        Dim Counter As SliceCounter
        Dim CurAngle, BaseAngle, DrawAngle, SweepAngle As Single
        Dim Yvals() As Double = Nothing
        Dim IsY As Boolean = False
        Dim YGrps() As Integer = Nothing
        Dim PlcX1() As Integer
        Dim SdvVals() As Double = Nothing
        Dim IsSdv As Boolean = False
        Dim SdvGrps() As Integer = Nothing
        Dim SdvIdx() As Integer
        Dim Trunc1, Trunc2, Trunc3, Trunc4 As Integer

        Have = False
        Counter.Num = 0

        If IsY Then
            ReDim Yvals(CheckNum)
            ReDim YGrps(CheckNum)
        End If

        If IsSdv Then
            ReDim SdvVals(CheckNum)
            ReDim SdvGrps(CheckNum)
        End If

        ' Cancellation is checked before each pass and every 1000 rows, so a long data set can
        ' stop midway.
        If Worker.CancellationPending Then Exit Sub

        For m = 1 To CheckNum

            If m Mod 1000 = 0 Then
                If Worker.CancellationPending Then Exit Sub
            End If

            With Data(m)
                ' -1.7E+308 from AxisScale marks a value that cannot be shown on the axis. Rows
                ' with that marker are left out of the totals.
                RowX1 = AxisUtil.AxisScale(.X, Chart.Axis(2).Scale, Chart.Axis(2).LogBaseId)
                RowY1 = AxisUtil.AxisScale(.Y, Chart.Axis(0).Scale, Chart.Axis(0).LogBaseId)
                SliceNum = Math.Abs(.Group)
            End With

            ' Negative groups count as their absolute value, and group 0 counts as group 1.
            If SliceNum = 0 Then SliceNum = 1

            If Not (RowX1 = -1.7E+308) And Not (RowY1 = -1.7E+308) Then

                Counter.Num += 1
                If IsY Then
                    Yvals(Counter.Num) = RowX1
                    YGrps(Counter.Num) = m
                End If

                If IsSdv Then
                    SdvVals(Counter.Num) = RowY1
                    SdvGrps(Counter.Num) = m
                End If

                With Tot(SliceNum)
                    .Count += 1
                    .SumX += RowX1
                    .SumY += RowY1
                    .SumXY += RowX1 * RowY1
                    .SumXX += RowX1 * RowX1
                    .SumYY += RowY1 * RowY1
                End With

                ' YSum is the total of absolute scaled Y values and sets the full 360°. For
                ' example, Y values of 10, -30 and 60 give a YSum of 100.
                YSum += Math.Abs(RowY1)

            End If

        Next m

        If IsY Then

            ReDim PlcX1(Counter.Num)

            ArraySorter.RankIndices(Counter.Num, Yvals, PlcX1)

        End If

        If IsSdv Then

            ReDim SdvIdx(Counter.Num)

            ArraySorter.RankIndices(Counter.Num, SdvVals, SdvIdx)

        End If

        If Worker.CancellationPending Then Exit Sub

        YMinVal = AxisUtil.AxisScale(Chart.Axis(0).Ref.Minimum, Chart.Axis(0).Scale, Chart.Axis(0).LogBaseId)
        XMinVal = AxisUtil.AxisScale(Chart.Axis(2).Ref.Minimum, Chart.Axis(2).Scale, Chart.Axis(2).LogBaseId)
        YMaxVal = AxisUtil.AxisScale(Chart.Axis(0).Ref.Maximum, Chart.Axis(0).Scale, Chart.Axis(0).LogBaseId)
        XMaxVal = AxisUtil.AxisScale(Chart.Axis(2).Ref.Maximum, Chart.Axis(2).Scale, Chart.Axis(2).LogBaseId)

        YMinPix = CInt(PlotMath.ToPixel(YMinVal, YMinVal, Chart.Axis(0).Intercept, Chart.Axis(0).Slope))
        YMaxPix = CInt(PlotMath.ToPixel(YMaxVal, YMaxVal, Chart.Axis(0).Intercept, Chart.Axis(0).Slope))
        XMinPix = CInt(PlotMath.ToPixel(XMinVal, XMinVal, Chart.Axis(2).Intercept, Chart.Axis(2).Slope))
        XMaxPix = CInt(PlotMath.ToPixel(XMaxVal, XMaxVal, Chart.Axis(2).Intercept, Chart.Axis(2).Slope))

        If Worker.CancellationPending Then Exit Sub

        gChr = Nothing
        gSym = Nothing
        ArrowL = Nothing
        gLab = Nothing

        Trunc1 = XMinPix - Chart.Meta.iExtend(0)
        Trunc2 = XMaxPix + Chart.Meta.iExtend(1)
        Trunc3 = YMaxPix - Chart.Meta.iExtend(3)
        Trunc4 = YMinPix + Chart.Meta.iExtend(2)

        ' Slices are laid out from 360 - StartAngle. BaseAngle stays fixed as the mirror line for
        ' the positive direction.
        CurAngle = 360 - Chart.PD.StartAngle
        BaseAngle = CurAngle

        For m = 1 To CheckNum

            If m Mod 1000 = 0 Then
                If Worker.CancellationPending Then Exit Sub
            End If

            With Data(m)
                ' Every slice is centred at the data point (50, 50), mapped through the axes. All
                ' slices therefore share one centre, and the explode offset alone separates them.
                RowX1 = 50
                RowY1 = 50

                ' SliceValue is the result of a public static System.Math method, named by
                ' StringTable entry 180515, called by reflection on the unscaled Y value.
                Dim MathArgs() As Object = {.Y}
                SliceValue = CSng(GetType(Math).InvokeMember(StringTable.GetString(180515), _
                                  Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, _
                                  Nothing, Nothing, MathArgs))

                SliceNum = Math.Abs(.Group)
            End With

            If SliceNum = 0 Then SliceNum = 1

            If Not (RowX1 = -1.7E+308) And Not (RowY1 = -1.7E+308) Then

                PixX = PlotMath.ToPixel(RowX1, RowX1, Chart.Axis(2).Intercept, Chart.Axis(2).Slope)
                PixY = PlotMath.ToPixel(RowY1, RowY1, Chart.Axis(0).Intercept, Chart.Axis(0).Slope)

                x1Int = CInt(PixX)
                y1Int = CInt(PixY)

                If GroupNum = 1 Then

                    ' The sweep is the row's share of the full circle. For example, a SliceValue
                    ' of 25 with a YSum of 100 gives 90°.
                    SweepAngle = 360 * SliceValue / YSum

                    ' Negative draws clockwise from CurAngle. Otherwise each slice is mirrored
                    ' about BaseAngle. For example, with StartAngle 90 both angles are 270: a 90°
                    ' slice is drawn at 180, and the next 45° slice at 540 - 405 = 135.
                    Select Case Chart.PD.SliceDirection
                        Case Enums._NegPosType.Negative
                            DrawAngle = CurAngle
                        Case Else
                            DrawAngle = 2 * BaseAngle - (CurAngle + SweepAngle)
                    End Select

                    DrawPieSlice(Chart, SliceNum, PixX, PixY, DrawAngle, SweepAngle, Graph)

                    ' CurAngle advances the same way in both directions. The mirroring is applied
                    ' only to the angle handed to DrawPieSlice.
                    CurAngle += SweepAngle

                End If

            End If
        Next m

    End Sub


    'Plots extra symbols
    Public Sub DrawExtraSymbols(ByVal Chart As PieChartType, _
                                ByRef Graph As Graphics)

        Dim k As Integer

        'Get x, y plot coordinates of spikes and
        'potentially draw symbols at spikes
        Dim Xp, Yp As Double

        Dim x1Int, y1Int As Integer

        For k = 1 To Chart.ExtraSymbols.NumRefs

            'Ref array data values should be
            'defined independent of LogScale
            With Chart.ExtraSymbols.Ref(k)

                ' Valid is recomputed on every call, so a reference whose location text stops
                ' being numeric is skipped without further bookkeeping.
                .Valid = 0

                'Test for valid numerics
                If IsNumeric(.LocationX) Then

                    If IsNumeric(.LocationY) Then

                        .Valid = 1

                    End If

                End If

                ' The product is non-zero only when Active and Valid are both non-zero. For
                ' example, Active = 1 and Valid = 1 draw the symbol, while Active = 0 does not.
                If .Active * .Valid Then

                    ' The locations are converted with CDbl only after IsNumeric has approved
                    ' both, then scaled and mapped to whole pixels with the axis slope and
                    ' intercept.
                    Xp = AxisUtil.AxisScale(CDbl(Chart.ExtraSymbols.Ref(k).LocationX), Chart.Axis(2).Scale, Chart.Axis(2).LogBaseId)
                    Yp = AxisUtil.AxisScale(CDbl(Chart.ExtraSymbols.Ref(k).LocationY), Chart.Axis(0).Scale, Chart.Axis(0).LogBaseId)

                    'Transform point
                    x1Int = CInt(PlotMath.ToPixel(Xp, Xp, Chart.Axis(2).Intercept, Chart.Axis(2).Slope))
                    y1Int = CInt(PlotMath.ToPixel(Yp, Yp, Chart.Axis(0).Intercept, Chart.Axis(0).Slope))

                    'Plot symbols
                    PlotShapeDrawer.PlotSymbol(Chart.ExtraSymbols.Group(k), CSng(x1Int), CSng(y1Int), Graph)

                End If

            End With

        Next k

    End Sub


    'Plots extra line section(s)
    Public Sub DrawExtraLines(ByVal LineType As Integer, _
                              ByVal Meta As MetaType, _
                              ByVal NumLines As Integer, _
                              ByVal Line() As ExtraLineStructure, _
                              ByVal AddEnds() As LineAddEndsType, _
                              ByVal sAxis As AxisParmsType, _
                              ByVal lAxis As AxisParmsType, _
                              ByRef Graph As Graphics)


        Dim i As Integer

        Dim x, y, yv As Double

        Dim a1, a2, ax As Integer

        Dim ValY, y1, y2 As Double

        Dim y3, x3, x4 As Integer

        For i = 1 To NumLines

            With Line(i)

                ' Only active lines whose direction matches LineType are drawn, so a caller draws
                ' vertical and horizontal lines in separate calls.
                If .Active <> 0 And .LineDirection = LineType Then

                    Select Case .LineDirection

                        Case Enums._LineDirection.Vertical

                            'Transform line endpts into plot-frame pixels
                            x = AxisUtil.AxisScale(sAxis.Ref.Minimum, sAxis.Scale, sAxis.LogBaseId)
                            ' A vertical line spans the whole range of sAxis, mapped with the Y
                            ' slope. Its x position comes from .Value on lAxis, mapped with the X
                            ' slope.
                            y = AxisUtil.AxisScale(sAxis.Ref.Maximum, sAxis.Scale, sAxis.LogBaseId)

                            If ProbPlotBuilder.InvalidDblNum(x, y) Then Continue For

                            a1 = CInt(x * Meta.Slope(Meta.iY) + Meta.Intercept(Meta.iY))
                            a2 = CInt(y * Meta.Slope(Meta.iY) + Meta.Intercept(Meta.iY))

                            ' The ends are pushed outward by the frame extension plus the per-line
                            ' additions. a1 is the lower, larger pixel y, so it grows; a2 is the
                            ' upper, so it shrinks.
                            a1 += Meta.iExtend(2) + AddEnds(i).AddToStart
                            a2 -= Meta.iExtend(3) + AddEnds(i).AddToEnd

                            yv = AxisUtil.AxisScale(.Value, lAxis.Scale, lAxis.LogBaseId)

                            If Not (yv = -1.7E+308) Then

                                ax = CInt(yv * Meta.Slope(Meta.iX) + Meta.Intercept(Meta.iX))

                                ' The line is drawn only when both ends and its x position pass
                                ' CheckBounds against the axis locations. Otherwise it is skipped
                                ' whole rather than clipped.
                                If AxisUtil.CheckBounds(a1, Meta.AxisLoc(3), Meta.AxisLoc(2)) Then
                                    If AxisUtil.CheckBounds(a2, Meta.AxisLoc(3), Meta.AxisLoc(2)) Then
                                        If AxisUtil.CheckBounds(ax, Meta.AxisLoc(0), Meta.AxisLoc(1)) Then
                                            AxisDrawer.PlotLine(Enums._LineDirection.Vertical, ax, a1, ax, a2, .Line, Graph)
                                        End If
                                    End If
                                End If

                            End If

                        Case Enums._LineDirection.Horizontal

                            ' A horizontal line takes its y position from .Value on sAxis with the
                            ' Y slope. Its span is the full range of lAxis with the X slope.
                            ValY = AxisUtil.AxisScale(.Value, sAxis.Scale, sAxis.LogBaseId)

                            y1 = AxisUtil.AxisScale(lAxis.Ref.Minimum, lAxis.Scale, lAxis.LogBaseId)
                            y2 = AxisUtil.AxisScale(lAxis.Ref.Maximum, lAxis.Scale, lAxis.LogBaseId)

                            If Not ProbPlotBuilder.InvalidDblNum(ValY, y1, y2) Then

                                y3 = CInt(ValY * Meta.Slope(Meta.iY) + Meta.Intercept(Meta.iY))

                                x3 = CInt(y1 * Meta.Slope(Meta.iX) + Meta.Intercept(Meta.iX))
                                x4 = CInt(y2 * Meta.Slope(Meta.iX) + Meta.Intercept(Meta.iX))

                                ' The span is widened by the left and right frame extensions and
                                ' the per-line additions before the bounds test.
                                x3 -= Meta.iExtend(0) + AddEnds(i).AddToStart
                                x4 += Meta.iExtend(1) + AddEnds(i).AddToEnd

                                If AxisUtil.CheckBounds(y3, Meta.AxisLoc(3), Meta.AxisLoc(2)) Then
                                    If AxisUtil.CheckBounds(x3, Meta.AxisLoc(0), Meta.AxisLoc(1)) Then
                                        If AxisUtil.CheckBounds(x4, Meta.AxisLoc(0), Meta.AxisLoc(1)) Then
                                            AxisDrawer.PlotLine(Enums._LineDirection.Horizontal, x3, y3, x4, y3, .Line, Graph)
                                        End If
                                    End If
                                End If

                            End If

                    End Select

                End If

            End With

        Next i

    End Sub


    'Gets width of central shape in slice
    Public Function MeasureSliceTitle(ByVal Slice As SliceStructure, ByVal Graph As Drawing.Graphics) As Single

        Dim FontSize As Decimal
        Dim FontHeight, FontWidth, ShapeWidth As Single

        ' Shape value -999 marks a text shape, which is measured by its text. Any other shape
        ' reports twice its radius.
        If Slice.Shape.Value = -999 Then

            If Slice.Shape.Text.Length > 0 Then
                'Magic Factor of 9 converts to points
                FontSize = CDec(9 * Slice.Radius / ReportSettings.SliceRadiusFactor)

                ' For example, a radius equal to SliceRadiusFactor gives 9 points, twice that
                ' radius gives 18, and a computed 0 falls back to 9.
                If FontSize = 0 Then FontSize = 9
                ' A positive PcntSize scales the font as a percentage: 18 points at 150 becomes
                ' 27.
                If Slice.PcntSize > 0.0 Then
                    ShapeWidth = Slice.Radius * Slice.PcntSize * 0.034
                    FontSize = CDec(CSng(FontSize) * Slice.PcntSize * 0.01)
                Else
                    ShapeWidth = Slice.Radius * 2
                End If
                If ShapeWidth <= 0 Then ShapeWidth = 1

                Dim Txt As TextLineStructure
                Txt.Initialize()
                Txt.Font.FontName = Slice.Shape.FontName
                Txt.Font.Size = CInt(FontSize)
                Txt.Text = Slice.Shape.Text
                ' The returned width is the measured text width at the derived font size, so it
                ' changes with the font name as well as the size.
                PlotMath.MeasureText(Txt, FontWidth, FontHeight, Graph)

                MeasureSliceTitle = FontWidth
            Else
                MeasureSliceTitle = 0.0
            End If

        Else
            MeasureSliceTitle = Slice.Radius * 2
        End If

    End Function


    'Dimensions X output and Y output arrays
    Public Sub InitializeMetaOrientation(ByRef Meta As MetaType, _
                                         ByRef PlotData As PiePlotDataType)

        ' These arrays have two slots, indices 0 and 1, addressed through iX and iY.
        ReDim Meta.Intercept(1)

        ReDim Meta.Slope(1)

        ReDim Meta.Max(1)

        ReDim Meta.Min(1)

        ReDim PlotData.LogScale(1)


        ' NS puts X at index 0 and Y at 1, and EW swaps them. Any other orientation leaves iX and
        ' iY as they were.
        Select Case PlotData.Orientation

            Case Enums._OrientationType.NS

                Meta.iX = 0

                Meta.iY = 1

                PlotData.iX = 0

                PlotData.iY = 1

            Case Enums._OrientationType.EW

                Meta.iX = 1

                Meta.iY = 0

                PlotData.iX = 1

                PlotData.iY = 0

        End Select


    End Sub


    'Dimensions margin arrays
    Public Sub InitializePlotMargins(ByRef PlotData As PiePlotDataType)


        ' Margin has indices 0 to 3, and each grid-line array has indices 0 and 1.
        ReDim PlotData.Margin(3)

        ReDim PlotData.iGridLine1(1)

        ReDim PlotData.iGridLine2(1)

    End Sub


    Public Sub FillDefaultNames(ByRef Names() As String)

        ' Nine default names fill indices 0 to 8, replacing any array the caller passed in.
        ReDim Names(8)

        Names(0) = "Angle"

        Names(1) = "Width"

        Names(2) = "Dist X1"

        Names(3) = "Dist Y1"

        Names(4) = "Dist X2"

        Names(5) = "Dist Y2"

        Names(6) = "Dist LabX"

        Names(7) = "Dist LabY"

        Names(8) = "Dist LabXOrig"

    End Sub


    'Gets drawing order of plot items on basis of plot method:
    'reference PointIndex() array from 0 to NumPoints
    Public Sub BuildDrawOrder(ByRef NumPoints As Integer, ByRef PointIndex() As Integer)

        Select Case ReportSettings.PlotMethod

            Case ReportSettings.DrawOrderMode.Symbols

                ' Symbols mode uses the item codes 0 to 8 in order. GeneratePieChart draws codes 0
                ' to 8 and ignores the rest.
                PointIndex = New Integer() {0, 1, 2, 3, 4, 5, 6, 7, 8}

            Case ReportSettings.DrawOrderMode.Bar

                ' Bar mode lists 21 codes, with gaps after 9, 14 and 21 and ending at 30. Only the
                ' codes 0 to 8 among them select an item in GeneratePieChart.
                PointIndex = New Integer() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 11, 12, 13, 14, 19, 20, 21, 26, 27, 28, 30}

        End Select

        ' NumPoints is the last valid index of PointIndex. Other plot methods leave PointIndex as
        ' it was passed in.
        NumPoints = PointIndex.Length - 1

    End Sub

End Module
End Namespace
