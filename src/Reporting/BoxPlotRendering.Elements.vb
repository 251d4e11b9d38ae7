Imports System.Drawing.Drawing2D
Imports FENBEFEN.Enums

Namespace Reporting
Partial Module BoxPlotRendering

    Partial Public Structure BoxPlotStructure

        ''' <summary>
        ''' Forgets what the last drawing found: the groups of the data, the histograms' bins and
        ''' counts, and the drawing order of the objects.
        ''' </summary>
        Friend Sub ClearStructures()
            BD = New ScatterPlots.BoxDataType
            HistogramDefinitions.InitializeHP(HP)
            NumObjects = 0
            ObjOrder = Nothing
        End Sub

        ''' <summary>
        ''' The settings a plot of this form and input is drawn with: the starting values
        ''' (Initialize), then the settings string the plot window edits, when there is one, read
        ''' back as Serialize writes it.
        ''' </summary>
        Friend Sub PreparePlot(ByVal formType As Integer, ByVal inputType As _ProcDataInputType, ByVal inString As String)
            Initialize(formType, inputType)
            If Len(inString) = 0 Then Exit Sub
            Try
                Deserialize(New SettingsReader(inString))
            Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is InvalidCastException
                ' A shorter or damaged string sets the fields read before it ends.
            End Try
            Defaults_BoxOrder()
        End Sub

        Friend Sub initInStructure(ByVal formType As Integer, ByVal inputType As _ProcDataInputType, ByVal inString As String)
            PreparePlot(formType, inputType, inString)
        End Sub

    End Structure

    ''' <summary>
    ''' Lays the box plot out on the page (PlotMath.LayOutPlot): titles, legend, axis labels and
    ''' ticks around a data area of PD.DataWidth by PD.DataHeight inside the margins PD.Margin.
    ''' </summary>
    Public Sub LoadBoxPlotBackGround(ByRef bp As BoxPlotStructure, ByRef g As Graphics)
        Dim margins() As Double = If(bp.PD.Margin Is Nothing, Nothing, bp.PD.Margin.Select(Function(m) CDbl(m)).ToArray())
        PlotMath.LayOutPlot(bp.Meta, bp.Axis, bp.Labs, bp.Legend, margins, bp.PD.DataWidth, bp.PD.DataHeight, g)
    End Sub

#Region "Objects of the plot"

    ''' <summary>
    ''' Draws one kind of object for every group: 10 the percentile segments, 11 the boxes (each
    ''' half with its fill, border, whisker, crossbar and outliers, the median line and symbol),
    ''' 12 the density traces, 13 the dot plots, 14 the error bars, 15 the histograms, 16 the lines
    ''' joining the quartiles, medians and means between groups (and between subgroups within a
    ''' group), 17 the quartile and median lines extended across the group. The ranked values are
    ''' values(order(i)) of group groups(i).
    ''' </summary>
    Public Sub DrawBoxElements(ByVal kind As Integer, ByRef bp As BoxPlotStructure, ByRef values() As Double, ByRef order() As Integer, ByRef groups() As Integer, ByRef labels() As String, ByRef trace As ScatterPlots.DensityTraceType, ByRef densities(,) As CategoryModels.DensityPoint, ByRef summaries() As ScatterPlots.FiveNumberSummaryType, ByRef g As Graphics)
        Dim numGroups As Integer = Math.Max(bp.PD.NumGroups, 0)
        Dim byGroup(numGroups) As List(Of Double)
        For group As Integer = 0 To numGroups
            byGroup(group) = New List(Of Double)
        Next
        For i As Integer = 1 To Math.Min(bp.PD.N, If(order Is Nothing, 0, order.Length - 1))
            If groups(i) >= 1 AndAlso groups(i) <= numGroups Then byGroup(groups(i)).Add(values(order(i)))
        Next
        Select Case kind
            Case 16
                DrawConnectLines(bp, summaries, g)
                Exit Sub
            Case 15
                If bp.HP.Counts Is Nothing Then Exit Sub
        End Select
        Dim mostInBin As Integer = 1
        If kind = 15 Then
            For Each count As Integer In bp.HP.Counts
                mostInBin = Math.Max(mostInBin, count)
            Next
        End If
        For group As Integer = 1 To numGroups
            Dim summary As ScatterPlots.FiveNumberSummaryType = If(summaries IsNot Nothing AndAlso group < summaries.Length, summaries(group), Nothing)
            Dim x1, x2, center As Integer
            Select Case kind
                Case 10
                    GroupSlot(bp, group, bp.PTile.PercentWidth, x1, x2, center)
                    For s As Integer = 1 To bp.PTile.NumSegments
                        With bp.PTile.Seg(s)
                            If .Active <> 1 OrElse .UpperQ Is Nothing OrElse group >= .UpperQ.Length Then Continue For
                            Dim shape() As PointF = SegmentShape(bp, .Shape, center, (x2 - x1) * If(.PercentWidth > 0, .PercentWidth, 100) / 200.0F, .LowerQ(group), .UpperQ(group))
                            Using brush As Brush = FillBrush(.FillGroups, group, RectangleF.Empty), pen As Pen = LinePenOf(bp.PTile.OutLine.Line, group)
                                g.FillPolygon(brush, shape)
                                g.DrawPolygon(pen, shape)
                            End Using
                        End With
                    Next
                Case 11
                    If byGroup(group).Count = 0 Then Continue For
                    GroupSlot(bp, group, bp.Box.PercentWidth, x1, x2, center)
                    DrawBox(bp, group, summary, byGroup(group), x1, x2, center, g)
                Case 12
                    If densities Is Nothing OrElse group > densities.GetUpperBound(0) Then Continue For
                    GroupSlot(bp, group, bp.Density.PercentWidth, x1, x2, center)
                    Dim outline As New List(Of PointF), back As New List(Of PointF)
                    For j As Integer = 1 To Math.Min(trace.NumDensities, densities.GetUpperBound(1))
                        Dim half As Single = CSng(densities(group, j).Density * (x2 - x1) / 2)
                        outline.Add(BoxPoint(bp, center - half, densities(group, j).XValue))
                        back.Insert(0, BoxPoint(bp, center + half, densities(group, j).XValue))
                    Next
                    outline.AddRange(back)
                    If outline.Count < 3 Then Continue For
                    If bp.Density.ShowFill <> 0 Then
                        Using brush As Brush = FillBrush(bp.Density.Fill, group, RectangleF.Empty)
                            g.FillPolygon(brush, outline.ToArray())
                        End Using
                    End If
                    If bp.Density.ShowBorder <> 0 Then
                        Using pen As Pen = LinePenOf(bp.Density.Border.Line, group)
                            g.DrawPolygon(pen, outline.ToArray())
                        End Using
                    End If
                Case 13
                    GroupSlot(bp, group, bp.Box.PercentWidth, x1, x2, center)
                    DrawPoints(bp, byGroup(group), center, If(bp.Box.Jitter <> 0, (x2 - x1) * bp.Box.PercentJitterWidth / 200.0F, 0), SymbolOf(bp.DotPlot, group), g)
                Case 14
                    With bp.ErrBar
                        If .Mean Is Nothing OrElse group >= .Mean.Length Then Continue For
                        GroupSlot(bp, group, .PercentWidth, x1, x2, center)
                        If .ShowFill <> 0 Then FillBetween(bp, x1, x2, bp.Axis(bp.Meta.LoNum).Ref.Minimum, .Mean(group), .Fill, group, g)
                        If .ShowBorder <> 0 Then FrameBetween(bp, x1, x2, bp.Axis(bp.Meta.LoNum).Ref.Minimum, .Mean(group), .Border.Line, group, g)
                        Dim halfBar As Single = (x2 - x1) * .CrossbarPercentWidth / 200.0F
                        Dim limits() As Double = {.ErrLow(group), .ErrHigh(group)}
                        Dim missingEnds() As Boolean = {.ErrLowMissing IsNot Nothing AndAlso .ErrLowMissing(group), .ErrHighMissing IsNot Nothing AndAlso .ErrHighMissing(group)}
                        For k As Integer = 0 To 1
                            If missingEnds(k) Then Continue For
                            Dim limit As Double = limits(k)
                            If .ShowLine <> 0 Then DrawValueLine(bp, center, center, .Mean(group), limit, .Line.Line, group, g)
                            If .ShowCrossBar <> 0 Then DrawValueLine(bp, center - halfBar, center + halfBar, limit, limit, .Line.Line, group, g)
                        Next
                        If .ShowRawSymbol <> 0 Then DrawPoints(bp, byGroup(group), center, If(.JitterRawData <> 0, (x2 - x1) * .RawDataPercentJitter / 200.0F, 0), SymbolOf(.RawSym, group), g)
                        If .ShowSymbol <> 0 Then DrawPoints(bp, New List(Of Double) From {.Mean(group)}, center, 0, SymbolOf(.Sym, group), g)
                    End With
                Case 15
                    GroupSlot(bp, group, bp.HP.Histo.PercentWidth, x1, x2, center)
                    For b As Integer = 1 To bp.HP.Edges.Length - 1
                        If group > bp.HP.Counts.GetUpperBound(1) OrElse bp.HP.Counts(b, group) = 0 Then Continue For
                        Dim reach As Integer = center + CInt((x2 - center) * bp.HP.Counts(b, group) / mostInBin)
                        If bp.HP.Histo.ShowFill <> 0 Then FillBetween(bp, center, reach, bp.HP.Edges(b - 1), bp.HP.Edges(b), bp.HP.Histo.Fill, group, g)
                        If bp.HP.Histo.ShowBorder <> 0 Then FrameBetween(bp, center, reach, bp.HP.Edges(b - 1), bp.HP.Edges(b), bp.HP.Histo.Border.Line, group, g)
                    Next
                Case 17
                    If byGroup(group).Count = 0 Then Continue For
                    GroupSlot(bp, group, 100, x1, x2, center)
                    If bp.Box.Side(0).ShowBoxExtensions <> 0 Then DrawValueLine(bp, x1, x2, summary.Q25, summary.Q25, bp.Box.Side(0).BorderLine.Line, group, g)
                    If bp.Box.Side(1).ShowBoxExtensions <> 0 Then DrawValueLine(bp, x1, x2, summary.Q75, summary.Q75, bp.Box.Side(1).BorderLine.Line, group, g)
                    If bp.Box.ShowMedianExtension <> 0 Then DrawValueLine(bp, x1, x2, summary.Q50, summary.Q50, bp.MedianLine.Line, group, g)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' A box in two halves (Side(0) from the lower quartile to the median, Side(1) on to the
    ''' upper quartile), each with its fill and border, its whisker to the adjacent value with a
    ''' crossbar, and its outliers past the adjacent value (severe past the outer fence); the median
    ''' line across the box and the median symbol.
    ''' </summary>
    Private Sub DrawBox(ByRef bp As BoxPlotStructure, ByVal group As Integer, ByVal summary As ScatterPlots.FiveNumberSummaryType, ByVal values As List(Of Double), ByVal x1 As Integer, ByVal x2 As Integer, ByVal center As Integer, ByRef g As Graphics)
        Dim low() As Double = {summary.Q25, summary.Q50}, high() As Double = {summary.Q50, summary.Q75}
        Dim adjacent() As Double = {summary.LowerAdjacent, summary.UpperAdjacent}, fence() As Double = {summary.Q25, summary.Q75}
        For s As Integer = 0 To 1
            With bp.Box.Side(s)
                If .ShowBoxFill <> 0 Then FillBetween(bp, x1, x2, low(s), high(s), .BoxFill, group, g)
                If .ShowBoxBorder <> 0 Then FrameBetween(bp, x1, x2, low(s), high(s), .BorderLine.Line, group, g)
                If .ShowWhisker <> 0 Then DrawValueLine(bp, center, center, fence(s), adjacent(s), .Whisker.Line, group, g)
                If .ShowCrossbar <> 0 Then
                    Dim half As Single = (x2 - x1) * .CrossbarPct / 200.0F
                    DrawValueLine(bp, center - half, center + half, adjacent(s), adjacent(s), .Crossbar.Line, group, g)
                End If
                Dim mild As New List(Of Double), severe As New List(Of Double)
                For Each value As Double In values
                    If (s = 0 AndAlso value < summary.LowerAdjacent) OrElse (s = 1 AndAlso value > summary.UpperAdjacent) Then
                        If (s = 0 AndAlso value < summary.LowerSevere) OrElse (s = 1 AndAlso value > summary.UpperSevere) Then severe.Add(value) Else mild.Add(value)
                    End If
                Next
                If .ShowMildOutliers <> 0 Then DrawPoints(bp, mild, center, 0, SymbolOf(.OutlierMildSymbols, group), g)
                If .ShowSevereOutliers <> 0 Then DrawPoints(bp, severe, center, 0, SymbolOf(.OutlierSevereSymbols, group), g)
            End With
        Next
        If bp.Box.ShowMedianLine <> 0 Then DrawValueLine(bp, x1, x2, summary.Q50, summary.Q50, bp.MedianLine.Line, group, g)
        If bp.Box.ShowMedianSymbol <> 0 Then DrawPoints(bp, New List(Of Double) From {summary.Q50}, center, 0, SymbolOf(bp.MedianSymbols, group), g)
    End Sub

    ''' <summary>
    ''' Joins the lower quartiles (Side(0)), medians (50), upper quartiles (Side(1)) and means of
    ''' the groups: between groups one line per subgroup, within a group one line over its
    ''' subgroups.
    ''' </summary>
    Private Sub DrawConnectLines(ByRef bp As BoxPlotStructure, ByVal summaries() As ScatterPlots.FiveNumberSummaryType, ByRef g As Graphics)
        If summaries Is Nothing Then Exit Sub
        Dim pick() As Func(Of ScatterPlots.FiveNumberSummaryType, Double) = {Function(s) s.Q25, Function(s) s.Q50, Function(s) s.Q75, Function(s) s.Mean}
        Dim between() As Boolean = {bp.Box.Side(0).ShowConnectBetween <> 0, bp.Box.ShowConnectBetween50 <> 0, bp.Box.Side(1).ShowConnectBetween <> 0, bp.Box.ShowConnectBetweenMeans <> 0}
        Dim within() As Boolean = {bp.Box.Side(0).ShowConnectWithin <> 0, bp.Box.ShowConnectWithin50 <> 0, bp.Box.Side(1).ShowConnectWithin <> 0, bp.Box.ShowConnectWithinMeans <> 0}
        Dim betweenLines() As ScatterPlots.LineType = {bp.Box.Side(0).ConnectBetween, bp.Box.ConnectBetween50, bp.Box.Side(1).ConnectBetween, bp.Box.ConnectBetweenMeans}
        Dim withinLines() As ScatterPlots.LineType = {bp.Box.Side(0).ConnectWithin, bp.Box.ConnectWithin50, bp.Box.Side(1).ConnectWithin, bp.Box.ConnectWithinMeans}
        Dim numGroups As Integer = Math.Min(bp.PD.NumGroups, summaries.Length - 1)
        For k As Integer = 0 To 3
            For pass As Integer = 0 To 1
                If Not If(pass = 0, between(k), within(k)) Then Continue For
                Dim line As ScatterPlots.LineType = If(pass = 0, betweenLines(k), withinLines(k))
                Dim paths As New Dictionary(Of Integer, List(Of PointF))
                For group As Integer = 1 To numGroups
                    If summaries(group).N = 0 Then Continue For
                    Dim key As Integer = If(pass = 0, SubgroupOf(bp, group), GroupOf(bp, group))
                    Dim x1, x2, center As Integer
                    GroupSlot(bp, group, bp.Box.PercentWidth, x1, x2, center)
                    If Not paths.ContainsKey(key) Then paths(key) = New List(Of PointF)
                    paths(key).Add(BoxPoint(bp, center, pick(k)(summaries(group))))
                Next
                For Each path As KeyValuePair(Of Integer, List(Of PointF)) In paths
                    If path.Value.Count < 2 Then Continue For
                    Using pen As Pen = LinePenOf(line.Line, path.Key)
                        g.DrawLines(pen, path.Value.ToArray())
                    End Using
                Next
            Next
        Next
    End Sub

#End Region

#Region "Places, lines, fills and symbols"

    Private Function GroupOf(ByVal bp As BoxPlotStructure, ByVal group As Integer) As Integer
        Return If(bp.BD.iGrp1 IsNot Nothing AndAlso group < bp.BD.iGrp1.Length, bp.BD.iGrp1(group), group)
    End Function

    Private Function SubgroupOf(ByVal bp As BoxPlotStructure, ByVal group As Integer) As Integer
        Return If(bp.BD.iGrp2 IsNot Nothing AndAlso group < bp.BD.iGrp2.Length, Math.Max(bp.BD.iGrp2(group), 1), 1)
    End Function

    ''' <summary>
    ''' The pixels across the group axis of a group's object of the given percent width: its place
    ''' (the group's slot, one unit wide around its first-factor level, split among the subgroups
    ''' when there are two factors and they are not overlaid) from x1 to x2 around center.
    ''' </summary>
    Private Sub GroupSlot(ByVal bp As BoxPlotStructure, ByVal group As Integer, ByVal percent As Integer, ByRef x1 As Integer, ByRef x2 As Integer, ByRef center As Integer)
        Dim axis As ScatterPlots.AxisParmsType = bp.Axis(bp.Meta.LoGrp)
        Dim position As Double = GroupOf(bp, group)
        Dim start As Integer = CInt((position - 0.5) * axis.Slope + axis.Intercept), finish As Integer = CInt((position + 0.5) * axis.Slope + axis.Intercept)
        ComputeGroupBarPositions(start, finish, bp.OverlaySubgroups, If(bp.NumFactors = 2, bp.BD.NumGrp2s, 1), SubgroupOf(bp, group), If(percent > 0, percent, 100), bp.GapSubgroup, x1, x2, center)
    End Sub

    ''' <summary>
    ''' The outline of a percentile plot segment from value low to high, half as wide as given
    ''' either side of center: a rectangle, a triangle pointing up or down, a trapezoid narrowing
    ''' up or down to half its width, or a diamond widest halfway.
    ''' </summary>
    Private Function SegmentShape(ByVal bp As BoxPlotStructure, ByVal shape As _PtileSegType, ByVal center As Single, ByVal half As Single, ByVal low As Double, ByVal high As Double) As PointF()
        Dim top As Single = half, bottom As Single = half
        Select Case shape
            Case _PtileSegType.TriangleUp : top = 0
            Case _PtileSegType.TriangleDown : bottom = 0
            Case _PtileSegType.TrapezoidUp : top = half / 2
            Case _PtileSegType.TrapezoidDown : bottom = half / 2
            Case _PtileSegType.Diamond
                Dim middle As Double = (low + high) / 2
                Return {BoxPoint(bp, center, low), BoxPoint(bp, center + half, middle), BoxPoint(bp, center, high), BoxPoint(bp, center - half, middle)}
        End Select
        Return {BoxPoint(bp, center - bottom, low), BoxPoint(bp, center + bottom, low), BoxPoint(bp, center + top, high), BoxPoint(bp, center - top, high)}
    End Function

    ''' <summary>The point at a place across the group axis and a value on the value axis.</summary>
    Private Function BoxPoint(ByVal bp As BoxPlotStructure, ByVal across As Single, ByVal value As Double) As PointF
        Dim along As Single = CSng(value * bp.Axis(bp.Meta.LoNum).Slope + bp.Axis(bp.Meta.LoNum).Intercept)
        Return If(bp.Meta.Rotated, New PointF(along, across), New PointF(across, along))
    End Function

    Private Function Between(ByVal bp As BoxPlotStructure, ByVal x1 As Single, ByVal x2 As Single, ByVal low As Double, ByVal high As Double) As RectangleF
        Dim a As PointF = BoxPoint(bp, x1, low), b As PointF = BoxPoint(bp, x2, high)
        Return RectangleF.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y))
    End Function

    Private Sub FillBetween(ByVal bp As BoxPlotStructure, ByVal x1 As Single, ByVal x2 As Single, ByVal low As Double, ByVal high As Double, ByVal fills As ScatterPlots.FillGroupsStructure, ByVal group As Integer, ByRef g As Graphics)
        Dim bounds As RectangleF = Between(bp, x1, x2, low, high)
        Using brush As Brush = FillBrush(fills, group, bounds)
            g.FillRectangle(brush, bounds)
        End Using
    End Sub

    Private Sub FrameBetween(ByVal bp As BoxPlotStructure, ByVal x1 As Single, ByVal x2 As Single, ByVal low As Double, ByVal high As Double, ByVal lines As ScatterPlots.LineGroupsStructure, ByVal group As Integer, ByRef g As Graphics)
        Dim bounds As RectangleF = Between(bp, x1, x2, low, high)
        Using pen As Pen = LinePenOf(lines, group)
            g.DrawRectangle(pen, bounds.X, bounds.Y, bounds.Width, bounds.Height)
        End Using
    End Sub

    ''' <summary>A line from (x1, value1) to (x2, value2), across the group axis and along the value axis.</summary>
    Private Sub DrawValueLine(ByVal bp As BoxPlotStructure, ByVal x1 As Single, ByVal x2 As Single, ByVal value1 As Double, ByVal value2 As Double, ByVal lines As ScatterPlots.LineGroupsStructure, ByVal group As Integer, ByRef g As Graphics)
        Using pen As Pen = LinePenOf(lines, group)
            g.DrawLine(pen, BoxPoint(bp, x1, value1), BoxPoint(bp, x2, value2))
        End Using
    End Sub

    ''' <summary>A symbol at each value, spread at random up to jitter pixels either side of center.</summary>
    Private Sub DrawPoints(ByVal bp As BoxPlotStructure, ByVal values As List(Of Double), ByVal center As Single, ByVal jitter As Single, ByVal symbol As ScatterPlots.SymbolStructure, ByRef g As Graphics)
        For Each value As Double In values
            Dim at As PointF = BoxPoint(bp, center + If(jitter > 0, CSng(AxisUtil.RandomValue(-jitter, jitter, False)), 0), value)
            PlotShapeDrawer.PlotSymbol(symbol, at.X, at.Y, g)
        Next
    End Sub

    ''' <summary>The pen of a group's line style; black when the set has none.</summary>
    Private Function LinePenOf(ByVal lines As ScatterPlots.LineGroupsStructure, ByVal group As Integer) As Pen
        If lines.Group Is Nothing Then Return New Pen(Color.Black, 1)
        Return PlotShapeDrawer.LinePen(PlotShapeDrawer.GroupLine(group, lines), RectangleF.Empty)
    End Function

    ''' <summary>The brush of a group's fill over bounds; light gray when the set has none.</summary>
    Private Function FillBrush(ByVal fills As ScatterPlots.FillGroupsStructure, ByVal group As Integer, ByVal bounds As RectangleF) As Brush
        If fills.Group Is Nothing Then Return New SolidBrush(Color.LightGray)
        Dim fill As ScatterPlots.FillFormatStructure = PlotShapeDrawer.ExtractFillGroup(group, fills)
        fill.Fill.Bounds = bounds
        Dim brush As Brush = Nothing
        PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(fill.Transparency), 1, fill.Fill, brush)
        Return brush
    End Function

    ''' <summary>A group's symbol; a small black circle when the set has none.</summary>
    Private Function SymbolOf(ByVal symbols As ScatterPlots.SymbolGroupsStructure, ByVal group As Integer) As ScatterPlots.SymbolStructure
        If symbols.Group IsNot Nothing Then Return PlotShapeDrawer.GroupSymbol(group, symbols)
        Dim symbol As ScatterPlots.SymbolStructure
        symbol.Initialize(0, Color.Black)
        Return symbol
    End Function

#End Region

End Module
End Namespace
