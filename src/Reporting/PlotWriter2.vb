Imports System.Drawing.Drawing2D

Namespace Reporting
''' <summary>
''' The scatter plot writer of the procedures and the text, brush and pen helpers the renderers
''' share: reading plot values, label substitutes, axis scales and number formats, titles,
''' fills, line patterns and arrows, and shapes.
''' </summary>
Module PlotWriter2

    Private Const Missing As Double = -1.7E+308

    ''' <summary>Kind of brush of a fill (FillStructure.BrushType).</summary>
    Public Enum BrushTypeEnum
        Solid = 0
        Hatch = 1
        Gradient = 2
    End Enum

    ''' <summary>
    ''' Kind of gradient of a fill (FillStructure.GradientType): Center runs out from a centre
    ''' point, any other along the fill's angle.
    ''' </summary>
    Public Enum GradientTypeEnum
        Directional = 0
        Center = 7
    End Enum

#Region "Scatter plots"

    ''' <summary>
    ''' Writes a scatter plot of data rows 1 to sp.NumRows into a new metafile, whose name is added
    ''' to metaFileNames (numMetaFiles counts them), after the scatter plot window has edited the
    ''' plot settings inString (see EditSettings).
    ''' </summary>
    Sub WritePlot(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numMetaFiles As Integer, ByRef metaFileNames() As String, ByRef inString As String, ByRef panel As FENBEFEN.PanelFrm)
        AddMetaFile(sp, numMetaFiles, metaFileNames, "ScatterPlot")
        Dim window As FENBEFEN.ScatterPlotFrm1 = AppContext.ActiveDocument.ScatterPlotFrm1
        EditSettings(window, window.PlotSetup, sp, data, inString)
        DrawScatterPlot(sp, data, False)
    End Sub

    ''' <summary>
    ''' With interactive editing on (and not in batch mode), shows a plot window on the plot's
    ''' settings and data; OK hands back the edited settings inString, Cancel keeps them.
    ''' </summary>
    Friend Sub EditSettings(ByVal window As FENBEFEN.ChartDialog, ByRef setup As FENBEFEN.ChartDialog.PlotSetupType, ByVal sp As ScatterPlots.SpInParmsType, ByVal data() As ScatterPlots.PlotArrayType, ByRef inString As String)
        If sp.EditInteractive = 0 OrElse ReportSettings.IsBatchMode Then Exit Sub
        setup.SPL = CType(sp.Clone, ScatterPlots.SpInParmsType)
        setup.SPL.GraphicsInitType = 2
        setup.InString = inString
        If data IsNot Nothing Then setup.XYData = CType(data.Clone, ScatterPlots.PlotArrayType())
        window.ShowDialog()
        If Not window.Aborted Then inString = setup.InString
        window.Dispose()
    End Sub

    Sub PlotScatter(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numMetaFiles As Integer, ByRef metaFileNames() As String, ByRef inString As String, ByRef panel As FENBEFEN.PanelFrm)
        WritePlot(sp, data, numMetaFiles, metaFileNames, inString, panel)
    End Sub

    ''' <summary>Adds a new metafile name (prefix, a number, .emf) and makes it the plot's file.</summary>
    Friend Sub AddMetaFile(ByRef sp As ScatterPlots.SpInParmsType, ByRef numMetaFiles As Integer, ByRef metaFileNames() As String, ByVal prefix As String)
        numMetaFiles += 1
        ReDim Preserve metaFileNames(numMetaFiles)
        metaFileNames(numMetaFiles) = FileHelper.BuildFileName(prefix, ".emf")
        sp.MetaFileName = metaFileNames(numMetaFiles)
    End Sub

    ''' <summary>
    ''' Draws rows 1 to sp.NumRows as one symbol per row, a symbol and color per group, into
    ''' sp.MetaFileName: title sp.Labels.T, axis titles Labels.X and Labels.Y, and a legend of the
    ''' group names under Labels.G when there is more than one group. Rows missing X or Y, or of
    ''' frequency 0, are left out; connected joins each group's points in X order.
    ''' </summary>
    Friend Sub DrawScatterPlot(ByVal sp As ScatterPlots.SpInParmsType, ByVal data() As ScatterPlots.PlotArrayType, ByVal connected As Boolean, Optional ByVal curve As Func(Of Integer, Double, Double) = Nothing)
        DrawXYPlot(sp, data, connected, False, curve)
    End Sub

    ''' <summary>
    ''' The scatter plot of DrawScatterPlot with each point's error bars: across from the ends of
    ''' ErrX and up from those of ErrY, as sp.XErrorInputType and YErrorInputType give them (see
    ''' ErrorEnds).
    ''' </summary>
    Friend Sub DrawErrorBarPlot(ByVal sp As ScatterPlots.SpInParmsType, ByVal data() As ScatterPlots.PlotArrayType)
        DrawXYPlot(sp, data, False, False, Nothing, True)
    End Sub

    ''' <summary>
    ''' The ends of a value's error bar: value -/+ UserDelta (kind Delta), UserLowerBound and
    ''' UserUpperBound (Bounds), the value itself (None); a missing end is the value.
    ''' </summary>
    Friend Function ErrorEnds(ByVal value As Double, ByVal bounds As ScatterPlots.ErrorBoundsType, ByVal kind As FENBEFEN.Enums._UserErrorInputType) As Double()
        Select Case kind
            Case FENBEFEN.Enums._UserErrorInputType.Delta
                Return {value - bounds.UserDelta, value + bounds.UserDelta}
            Case FENBEFEN.Enums._UserErrorInputType.Bounds
                Return {If(bounds.UserLowerBound = Missing, value, bounds.UserLowerBound), If(bounds.UserUpperBound = Missing, value, bounds.UserUpperBound)}
            Case Else
                Return {value, value}
        End Select
    End Function

    ''' <summary>
    ''' Draws the grid points 1 to sp.NumRows as cells of the grid spacing around (X, Y), filled
    ''' from blue at the lowest Z to red at the highest, with the axes and titles of a scatter plot.
    ''' </summary>
    Friend Sub DrawContourPlot(ByVal sp As ScatterPlots.SpInParmsType, ByVal data() As ScatterPlots.PlotArrayType)
        DrawXYPlot(sp, data, False, True, Nothing)
    End Sub

    Private Sub DrawXYPlot(ByVal sp As ScatterPlots.SpInParmsType, ByVal data() As ScatterPlots.PlotArrayType, ByVal connected As Boolean, ByVal contour As Boolean, ByVal curve As Func(Of Integer, Double, Double), Optional ByVal errorBars As Boolean = False)
        If data Is Nothing Then Exit Sub
        Dim numRows As Integer = Math.Min(sp.NumRows, data.Length - 1)
        Dim numGroups As Integer = Math.Max(sp.NumGroups, 1)
        Dim symbols As ScatterPlots.SymbolGroupsStructure = LegendDrawer.GroupSymbols(numGroups)

        Dim xMin As Double = Double.MaxValue, xMax As Double = Double.MinValue
        Dim yMin As Double = Double.MaxValue, yMax As Double = Double.MinValue
        For row As Integer = 1 To numRows
            With data(row)
                If .X = Missing OrElse .Y = Missing OrElse .F < 0 Then Continue For
                Dim xEnds() As Double = If(errorBars, ErrorEnds(.X, .ErrX, sp.XErrorInputType), {.X, .X})
                Dim yEnds() As Double = If(errorBars, ErrorEnds(.Y, .ErrY, sp.YErrorInputType), {.Y, .Y})
                xMin = Math.Min(xMin, xEnds.Min()) : xMax = Math.Max(xMax, xEnds.Max())
                yMin = Math.Min(yMin, yEnds.Min()) : yMax = Math.Max(yMax, yEnds.Max())
            End With
        Next
        If xMin > xMax Then xMin = 0 : xMax = 1 : yMin = 0 : yMax = 1
        Dim plot As ScatterPlots.ScatterPlotType = NewPlot(sp, xMin, xMax, yMin, yMax)

        Using metafile As Imaging.Metafile = AxisUtil.CreateMetafile(sp.MetaFileName)
            If metafile Is Nothing Then Exit Sub
            Using g As Graphics = Graphics.FromImage(metafile)
                DrawFrame(plot, numGroups, sp.GroupName, symbols, g)
                If contour Then DrawGridCells(data, numRows, plot.Axis(3), plot.Axis(0), g)
                For group As Integer = 1 To If(contour, 0, numGroups)
                    Dim symbol As ScatterPlots.SymbolStructure = PlotShapeDrawer.GroupSymbol(group, symbols)
                    Dim points As New List(Of PointF)
                    For row As Integer = 1 To numRows
                        With data(row)
                            If Math.Max(Math.Abs(.Group), 1) <> group OrElse .X = Missing OrElse .Y = Missing OrElse .F < 0 Then Continue For
                            points.Add(New PointF(CSng(.X * plot.Axis(3).Slope + plot.Axis(3).Intercept), CSng(.Y * plot.Axis(0).Slope + plot.Axis(0).Intercept)))
                            If errorBars Then
                                Dim xEnds() As Double = ErrorEnds(.X, .ErrX, sp.XErrorInputType), yEnds() As Double = ErrorEnds(.Y, .ErrY, sp.YErrorInputType)
                                Dim point As PointF = points.Last()
                                g.DrawLine(Pens.Black, CSng(xEnds(0) * plot.Axis(3).Slope + plot.Axis(3).Intercept), point.Y, CSng(xEnds(1) * plot.Axis(3).Slope + plot.Axis(3).Intercept), point.Y)
                                g.DrawLine(Pens.Black, point.X, CSng(yEnds(0) * plot.Axis(0).Slope + plot.Axis(0).Intercept), point.X, CSng(yEnds(1) * plot.Axis(0).Slope + plot.Axis(0).Intercept))
                            End If
                        End With
                    Next
                    If connected AndAlso points.Count > 1 Then
                        points.Sort(Function(a, b) a.X.CompareTo(b.X))
                        Using pen As New Pen(Color.FromArgb(symbol.Fill.Color), 1)
                            g.DrawLines(pen, points.ToArray())
                        End Using
                    End If
                    For Each point As PointF In points
                        PlotShapeDrawer.PlotSymbol(symbol, point.X, point.Y, g)
                    Next
                    If curve IsNot Nothing Then DrawCurve(group, curve, plot.Axis(3), plot.Axis(0), Color.FromArgb(symbol.Fill.Color), g)
                Next
                DrawGroupLegend(plot, sp.GroupName, symbols, g)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A plot in the scatter plot writer's look: X on the bottom axis and Y on the left over the
    ''' rounded ranges given, the titles of sp.Labels and a legend of the groups under Labels.G
    ''' when there is more than one.
    ''' </summary>
    Friend Function NewPlot(ByVal sp As ScatterPlots.SpInParmsType, ByVal xMin As Double, ByVal xMax As Double, ByVal yMin As Double, ByVal yMax As Double) As ScatterPlots.ScatterPlotType
        Dim plot As ScatterPlots.ScatterPlotType
        plot.Meta.Initialize(0)
        ReDim plot.Axis(3), plot.DataLine(2)
        For slot As Integer = 0 To 3
            AxisDrawer.InitializeAxis(slot, plot.Axis(slot))
            plot.Axis(slot).Scale = 1
            plot.Axis(slot).Ref.Active = If(slot = 0 OrElse slot = 3, 1, 0)
            plot.Axis(slot).TickMajor.Defaults(plot.Axis(slot).Ref.Active, 1, 6, 0, Color.Black)
            plot.Axis(slot).Line.Defaults(FENBEFEN.Enums._ObjectNumType.One, FENBEFEN.Enums._LineDirection.Horizontal, 1, Color.Black)
            plot.Axis(slot).Ref.Format.Defaults(0)
            plot.Axis(slot).Ref.MinPlot = Missing
            plot.Axis(slot).Ref.MaxPlot = Missing
        Next
        plot.Labs.Reset()
        plot.Labs.Title1(2).Text = sp.Labels.T
        plot.Labs.Title2(2).Text = sp.Labels.T1
        plot.Axis(3).Label.Text = sp.Labels.X
        plot.Axis(0).Label.Text = sp.Labels.Y
        plot.Axis(0).Label.Rotation(plot.Axis(0).Label.LayType) = 3
        plot.PD.Reset()
        plot.PD.DataWidth = 500
        plot.PD.DataHeight = 400
        plot.PD.Margin = {12, 30, 12, 12}
        plot.Legend.Reset()
        plot.Legend.Active = 1
        plot.Legend.ActiveOnlyIfMultiGroups = 1
        plot.Legend.Position = 10
        plot.Legend.Label.Text = sp.Labels.G
        plot.Legend.Margin = {20, 20, 20, 20}
        plot.Legend.ShowFrame = 1
        AxisUtil.SetAxisRange(plot.Axis(2), plot.Axis(3), xMin, xMax)
        AxisUtil.SetAxisRange(plot.Axis(0), plot.Axis(1), yMin, yMax)
        For slot As Integer = 0 To 3
            ComputeAxisFormat(plot.Axis(slot))
        Next
        Return plot
    End Function

    ''' <summary>
    ''' Lays a plot out on g with the legend entries of its groups, and draws its background,
    ''' axes, tick labels and titles; the axes get their maps from values to pixels.
    ''' </summary>
    Friend Sub DrawFrame(ByRef plot As ScatterPlots.ScatterPlotType, ByVal numGroups As Integer, ByVal groupNames() As String, ByVal symbols As ScatterPlots.SymbolGroupsStructure, ByRef g As Graphics)
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.TextRenderingHint = ReportSettings.OutputTextRenderingHint
        Dim message As String = ""
        For slot As Integer = 0 To 3
            AxisDrawer.MeasureAxis(plot.Axis(slot), message, g)
        Next
        LegendDrawer.InitializeLegend(numGroups, plot.Legend)
        plot.Legend.MarginInside = {6, 6, 6, 6}
        LegendDrawer.SetupLegend(1, plot.Legend, g)
        For pass As Integer = 1 To 2
            LegendDrawer.GroupEntries(pass, plot.Legend, groupNames, symbols, Nothing, g)
        Next
        LegendDrawer.AdjustForLegend(plot.PD.DataWidth, plot.PD.DataHeight, plot.Legend)
        PlotMath.LayOutPlot(plot.Meta, plot.Axis, plot.Labs, plot.Legend, {12.0, 30.0, 12.0, 12.0}, plot.PD.DataWidth, plot.PD.DataHeight, g)
        PlotShapeDrawer.FillRegion(0, plot.PD.BackgroundFill, 0, plot.Meta.RightEdge, 0, plot.Meta.Bottom, g)
        Dim intercept, slope As Double
        PlotMath.ComputeSlopeIntercept(plot.Axis(3).Ref.Minimum, plot.Axis(3).Ref.Maximum, plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1), intercept, slope)
        For Each slot As Integer In {2, 3}
            plot.Axis(slot).Intercept = intercept : plot.Axis(slot).Slope = slope
        Next
        PlotMath.ComputeSlopeIntercept(plot.Axis(0).Ref.Minimum, plot.Axis(0).Ref.Maximum, plot.Meta.AxisLoc(3), plot.Meta.AxisLoc(2), intercept, slope)
        For Each slot As Integer In {0, 1}
            plot.Axis(slot).Intercept = intercept : plot.Axis(slot).Slope = slope
        Next
        For slot As Integer = 0 To 3
            PlotShapeDrawer.DrawAxis(-1, plot.Axis(slot), plot.Meta, g)
            If plot.Axis(slot).Ref.Active = 0 Then Continue For
            PlotShapeDrawer.DrawAxis(If(slot < 2, 7, 4), plot.Axis(slot), plot.Meta, g)
            PlotShapeDrawer.DrawAxis(If(slot < 2, 9, 6), plot.Axis(slot), plot.Meta, g)
            PlotMath.DrawTickLabels(plot.Axis(slot), g, False)
        Next
        DrawHorizontalTitle(plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1), plot.Meta.iPlot(0), plot.Meta.iPlot(1), plot.Meta.Title1(2), 2, plot.Labs.Title1(2), g)
        DrawHorizontalTitle(plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1), plot.Meta.iPlot(0), plot.Meta.iPlot(1), plot.Meta.Title2(2), 2, plot.Labs.Title2(2), g)
        DrawHorizontalTitle(plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1), plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1), plot.Meta.AxisLabelLoc(3), 3, plot.Axis(3).Label, g)
        DrawVerticalTitle(plot.Meta.AxisLabelLoc(0), plot.Meta.AxisLoc(2), plot.Meta.AxisLoc(3), 0, plot.Axis(0).Label, g)
    End Sub

    ''' <summary>Draws the legend of a plot laid out by DrawFrame, when it shows one.</summary>
    Friend Sub DrawGroupLegend(ByVal plot As ScatterPlots.ScatterPlotType, ByVal groupNames() As String, ByVal symbols As ScatterPlots.SymbolGroupsStructure, ByRef g As Graphics)
        If plot.Legend.ShowLegend <> 0 Then
            PlotShapeDrawer.DrawRect(0, plot.Legend.Fill, plot.Legend.Left, plot.Legend.Left + plot.Legend.Width, plot.Legend.Top, plot.Legend.Top + plot.Legend.Height, g)
            PlotShapeDrawer.BorderFull(plot.Legend.Frame, plot.Legend.Left, plot.Legend.Left + plot.Legend.Width, plot.Legend.Top, plot.Legend.Top + plot.Legend.Height, g)
            LegendDrawer.PrintLegend(3, plot.Legend, g)
            LegendDrawer.GroupEntries(3, plot.Legend, groupNames, symbols, Nothing, g)
        End If
    End Sub

    ''' <summary>
    ''' Draws the curve of a group across the X axis range, in 200 steps, leaving gaps where it is
    ''' missing or off the Y axis range.
    ''' </summary>
    Private Sub DrawCurve(ByVal group As Integer, ByVal curve As Func(Of Integer, Double, Double), ByVal xAxis As ScatterPlots.AxisParmsType, ByVal yAxis As ScatterPlots.AxisParmsType, ByVal lineColor As Color, ByRef g As Graphics)
        Dim points As New List(Of PointF)
        Using pen As New Pen(lineColor, 1.5F)
            For i As Integer = 0 To 200
                Dim x As Double = xAxis.Ref.Minimum + (xAxis.Ref.Maximum - xAxis.Ref.Minimum) * i / 200
                Dim y As Double = curve(group, x)
                If y = Missing OrElse y < Math.Min(yAxis.Ref.Minimum, yAxis.Ref.Maximum) OrElse y > Math.Max(yAxis.Ref.Minimum, yAxis.Ref.Maximum) Then
                    If points.Count > 1 Then g.DrawLines(pen, points.ToArray())
                    points.Clear()
                    Continue For
                End If
                points.Add(New PointF(CSng(x * xAxis.Slope + xAxis.Intercept), CSng(y * yAxis.Slope + yAxis.Intercept)))
            Next
            If points.Count > 1 Then g.DrawLines(pen, points.ToArray())
        End Using
    End Sub

    ''' <summary>Fills the cell of each grid point in the color of its Z (see DrawContourPlot).</summary>
    Private Sub DrawGridCells(ByVal data() As ScatterPlots.PlotArrayType, ByVal numRows As Integer, ByVal xAxis As ScatterPlots.AxisParmsType, ByVal yAxis As ScatterPlots.AxisParmsType, ByRef g As Graphics)
        Dim rows As IEnumerable(Of ScatterPlots.PlotArrayType) = Enumerable.Range(1, numRows).Select(Function(r) data(r)).Where(Function(p) p.X <> Missing AndAlso p.Y <> Missing AndAlso p.Z <> Missing)
        If Not rows.Any() Then Exit Sub
        Dim xSpacing As Double = GridSpacing(rows.Select(Function(p) p.X))
        Dim ySpacing As Double = GridSpacing(rows.Select(Function(p) p.Y))
        Dim zMin As Double = rows.Min(Function(p) p.Z), zMax As Double = rows.Max(Function(p) p.Z)
        For Each point As ScatterPlots.PlotArrayType In rows
            Dim share As Double = If(zMax > zMin, (point.Z - zMin) / (zMax - zMin), 0.5)
            Dim x1 As Single = CSng((point.X - xSpacing / 2) * xAxis.Slope + xAxis.Intercept), x2 As Single = CSng((point.X + xSpacing / 2) * xAxis.Slope + xAxis.Intercept)
            Dim y1 As Single = CSng((point.Y - ySpacing / 2) * yAxis.Slope + yAxis.Intercept), y2 As Single = CSng((point.Y + ySpacing / 2) * yAxis.Slope + yAxis.Intercept)
            Using brush As New SolidBrush(Color.FromArgb(CInt(255 * share), 0, CInt(255 * (1 - share))))
                g.FillRectangle(brush, Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x2 - x1), Math.Abs(y2 - y1))
            End Using
        Next
    End Sub

    ''' <summary>The smallest gap between distinct values, 1 when there is none.</summary>
    Private Function GridSpacing(ByVal values As IEnumerable(Of Double)) As Double
        Dim distinct() As Double = values.Distinct().OrderBy(Function(v) v).ToArray()
        Dim spacing As Double = Double.MaxValue
        For i As Integer = 1 To distinct.Length - 1
            spacing = Math.Min(spacing, distinct(i) - distinct(i - 1))
        Next
        Return If(spacing = Double.MaxValue, 1, spacing)
    End Function

#End Region

#Region "Plot values"

    ''' <summary>
    ''' Takes a plot value: valid when it is not missing, positive on a log scale (Scale 2) and,
    ''' when minValue is below maxValue, within them; an invalid value comes back missing.
    ''' </summary>
    Sub CheckValue(ByVal value As Double, ByVal scale As Integer, ByVal minValue As Double, ByVal maxValue As Double, ByRef result As Double, ByRef valid As Boolean)
        valid = value <> Missing AndAlso (scale <> 2 OrElse value > 0)
        If valid AndAlso minValue < maxValue Then valid = value >= minValue AndAlso value <= maxValue
        result = If(valid, value, Missing)
    End Sub

    Sub CheckAxisValue(ByVal value As Double, ByVal scale As Integer, ByVal minValue As Double, ByVal maxValue As Double, ByRef result As Double, ByRef valid As Boolean)
        CheckValue(value, scale, minValue, maxValue, result, valid)
    End Sub

    ''' <summary>CheckValue, telling whether the value is out of range instead.</summary>
    Sub CheckValueOutOfRange(ByVal value As Double, ByVal scale As Integer, ByVal minValue As Double, ByVal maxValue As Double, ByRef result As Double, ByRef outOfRange As Boolean)
        Dim valid As Boolean
        CheckValue(value, scale, minValue, maxValue, result, valid)
        outOfRange = Not valid
    End Sub

#End Region

#Region "Labels"

    Private ReadOnly _substituted As New Queue(Of KeyValuePair(Of String, String))

    ''' <summary>Forgets the labels substituted for a plot left unfinished.</summary>
    Friend Sub ClearLabels()
        _substituted.Clear()
    End Sub

    ''' <summary>
    ''' Puts the plot's label substitutes into a label: each name of LabelSubstitutesType in angle
    ''' brackets (&lt;T&gt;, &lt;X&gt;, &lt;YVar&gt;, ...) becomes its text. RestoreLabel, called
    ''' in the same order after drawing, puts the label text back.
    ''' </summary>
    Sub SubstituteLabel(ByRef label As ScatterPlots.TextLineStructure, ByVal sp As ScatterPlots.SpInParmsType)
        Dim original As String = label.Text
        Dim text As String = original
        If InStr(text, "<") > 0 Then
            With sp.Labels
                Dim pairs(,) As String = {{"T1", .T1}, {"T2", .T2}, {"T", .T}, {"XVar", .XVar}, {"YVar", .YVar}, {"ZVar", .ZVar}, {"X", .X}, {"Y", .Y}, {"Z", .Z},
                                          {"GV", .GV}, {"G", .G}, {"Model", .Model}, {"M", .M}, {"S", .S}, {"D", .D}}
                For i As Integer = 0 To pairs.GetUpperBound(0)
                    text = Replace(text, "<" & pairs(i, 0) & ">", pairs(i, 1))
                Next
            End With
        End If
        label.Text = text
        _substituted.Enqueue(New KeyValuePair(Of String, String)(original, text))
    End Sub

    Sub AdjustLabel(ByRef label As ScatterPlots.TextLineStructure, ByVal sp As ScatterPlots.SpInParmsType)
        SubstituteLabel(label, sp)
    End Sub

    Sub SubstituteLabelText(ByRef label As ScatterPlots.TextLineStructure, ByVal sp As ScatterPlots.SpInParmsType)
        SubstituteLabel(label, sp)
    End Sub

    ''' <summary>Puts back the text a label had before the matching SubstituteLabel.</summary>
    Sub RestoreLabel(ByRef label As ScatterPlots.TextLineStructure)
        If _substituted.Count = 0 Then Exit Sub
        Dim pair As KeyValuePair(Of String, String) = _substituted.Dequeue()
        If label.Text = pair.Value Then label.Text = pair.Key
    End Sub

    Sub RestoreLabelText(ByRef label As ScatterPlots.TextLineStructure)
        RestoreLabel(label)
    End Sub

    ''' <summary>
    ''' Writes a horizontal title or axis label with its top at location: centred over the data
    ''' area (left to right) by default, over the whole plot (plotLeft to plotRight) with
    ''' HortAlign 1, at its left with 2 and at its right with 3.
    ''' </summary>
    Sub DrawHorizontalTitle(ByVal left As Integer, ByVal right As Integer, ByVal plotLeft As Integer, ByVal plotRight As Integer, ByVal location As Integer, ByVal slot As Integer, ByVal label As ScatterPlots.TextLineStructure, ByRef g As Graphics)
        If label.Active = 0 OrElse Len(label.Text) = 0 Then Exit Sub
        Dim width, height As Single
        Dim horizontal As ScatterPlots.TextLineStructure = CType(label.Clone, ScatterPlots.TextLineStructure)
        If horizontal.Rotation IsNot Nothing Then horizontal.Rotation(horizontal.LayType) = 0
        PlotMath.MeasureText(horizontal, width, height, g)
        Dim align As Integer = If(label.HortAlign Is Nothing, 0, label.HortAlign(label.LayType))
        Dim x As Single
        Select Case align
            Case 1 : x = (plotLeft + plotRight - width) / 2
            Case 2 : x = left
            Case 3 : x = right - width
            Case Else : x = (left + right - width) / 2
        End Select
        AxisUtil.DrawText(horizontal, width, height, x, location, 0, g)
    End Sub

    Sub DrawHorizontalLabel(ByVal left As Integer, ByVal right As Integer, ByVal plotLeft As Integer, ByVal plotRight As Integer, ByVal location As Integer, ByVal slot As Integer, ByVal label As ScatterPlots.TextLineStructure, ByRef g As Graphics)
        DrawHorizontalTitle(left, right, plotLeft, plotRight, location, slot, label, g)
    End Sub

    Sub WriteHorizontalTitle(ByVal left As Integer, ByVal right As Integer, ByVal plotLeft As Integer, ByVal plotRight As Integer, ByVal location As Integer, ByVal slot As Integer, ByVal label As ScatterPlots.TextLineStructure, ByRef g As Graphics)
        DrawHorizontalTitle(left, right, plotLeft, plotRight, location, slot, label, g)
    End Sub

    ''' <summary>
    ''' Writes a side title or axis label with its left at location, centred between top and
    ''' bottom: upward when its rotation is 3 or 90, else across.
    ''' </summary>
    Sub DrawVerticalTitle(ByVal location As Integer, ByVal top As Integer, ByVal bottom As Integer, ByVal slot As Integer, ByVal label As ScatterPlots.TextLineStructure, ByRef g As Graphics)
        If label.Active = 0 OrElse Len(label.Text) = 0 Then Exit Sub
        Dim width, height As Single
        PlotMath.MeasureText(label, width, height, g)
        Dim rotation As Integer = If(label.Rotation Is Nothing, 0, label.Rotation(label.LayType))
        If rotation = 3 OrElse rotation = 90 Then
            AxisUtil.DrawText(label, width, height, location, (top + bottom - width) / 2, 0, g)
        Else
            AxisUtil.DrawText(label, width, height, location, (top + bottom - height) / 2, 0, g)
        End If
    End Sub

    Sub DrawVerticalLabel(ByVal location As Integer, ByVal top As Integer, ByVal bottom As Integer, ByVal slot As Integer, ByVal label As ScatterPlots.TextLineStructure, ByRef g As Graphics)
        DrawVerticalTitle(location, top, bottom, slot, label, g)
    End Sub

    Sub WriteVerticalTitle(ByVal location As Integer, ByVal top As Integer, ByVal bottom As Integer, ByVal slot As Integer, ByVal label As ScatterPlots.TextLineStructure, ByRef g As Graphics)
        DrawVerticalTitle(location, top, bottom, slot, label, g)
    End Sub

#End Region

#Region "Axis scales"

    ''' <summary>
    ''' Sets the range, ticks and tick labels of a value axis. The range is the user's (MinPlot and
    ''' MaxPlot, unless missing) or the rounded data range; on log axes (Scale 2) it is held as
    ''' whole exponents of the base. Major ticks come every MajorUnitIn units (MajorUnitType 0),
    ''' from MajorList (MajorType 1 or 3) or at MajorCountIn steps; MinorCountIn minor ticks fall
    ''' between majors (MinorType 0) or come from MinorList (MinorType 1). Automatic decimals fit
    ''' the major step.
    ''' </summary>
    Sub ComputeAxisFormat(ByRef axis As ScatterPlots.AxisParmsType)
        With axis.Ref
            Dim low As Double = If(.MinPlot <> Missing AndAlso .MinPlot < .MaxPlot, .MinPlot, .DataMinNice)
            Dim high As Double = If(.MaxPlot <> Missing AndAlso .MinPlot < .MaxPlot, .MaxPlot, .DataMaxNice)
            If high <= low Then high = low + 1
            Dim logBase As Double = axis.LogBaseId + 2
            If axis.Scale = 2 Then
                If high <= 0 Then high = 1
                If low <= 0 Then low = high / logBase ^ 3
                low = Math.Floor(MathHelper.LogToBase(low, logBase) + 0.000000001)
                high = Math.Ceiling(MathHelper.LogToBase(high, logBase) - 0.000000001)
                If high <= low Then high = low + 1
            End If
            .Minimum = low
            .Maximum = high

            Dim majors As New List(Of Double)
            If .MajorType = 1 OrElse .MajorType = 3 Then
                majors.AddRange(ParseValues(.MajorList))
            Else
                Dim stepSize As Double
                If axis.Scale = 2 Then
                    stepSize = 1
                ElseIf .MajorType = 0 AndAlso .MajorUnitType = 0 AndAlso .MajorUnitIn > 0 Then
                    stepSize = .MajorUnitIn
                Else
                    stepSize = AxisUtil.NiceStep((high - low) / If(.MajorCountIn > 0, .MajorCountIn, 5))
                End If
                Dim tick As Double = Math.Ceiling(low / stepSize - 0.000000001) * stepSize
                Do While tick <= high + stepSize * 0.000000001 AndAlso majors.Count < 1000
                    majors.Add(If(Math.Abs(tick) < stepSize * 0.000000001, 0, tick))
                    tick += stepSize
                Loop
            End If
            Dim minors As New List(Of Double)
            If .MinorType = 1 Then
                minors.AddRange(ParseValues(.MinorList))
            ElseIf .MinorType = 0 AndAlso .MinorCountIn > 0 Then
                For i As Integer = 0 To majors.Count - 2
                    For j As Integer = 1 To .MinorCountIn
                        minors.Add(majors(i) + (majors(i + 1) - majors(i)) * j / (.MinorCountIn + 1))
                    Next
                Next
            End If
            .NMajor = majors.Count
            .NMinor = minors.Count
            majors.Insert(0, 0)
            minors.Insert(0, 0)
            .XMajor = majors.ToArray()
            .XMinor = minors.ToArray()

            If .Format.DecimalsAuto Then
                Dim spacing As Double = If(.NMajor > 1, .XMajor(2) - .XMajor(1), high - low)
                .Format.NumDecimals = If(axis.Scale = 2 OrElse spacing >= 1 OrElse spacing <= 0, 0, CInt(Math.Ceiling(-Math.Log10(spacing) - 0.000000001)))
            End If
            .Format.UpdateFormatString()
            ReDim .RefLab(.NMajor)
            For i As Integer = 1 To .NMajor
                .RefLab(i) = Format(If(axis.Scale = 2, logBase ^ .XMajor(i), .XMajor(i)), .Format.OutNumberFormatString)
            Next
        End With
    End Sub

    ''' <summary>The numbers in a list separated by spaces, commas or semicolons, ascending.</summary>
    Friend Function ParseValues(ByVal list As String) As List(Of Double)
        Dim values As New List(Of Double)
        If Len(list) = 0 Then Return values
        For Each item As String In list.Split({" "c, ","c, ";"c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If IsNumeric(item) Then values.Add(CDbl(item))
        Next
        values.Sort()
        Return values
    End Function

    Sub FormatAxis(ByRef axis As ScatterPlots.AxisParmsType)
        ComputeAxisFormat(axis)
    End Sub

#End Region

#Region "Brushes, pens and shapes"

    ''' <summary>
    ''' A brush of a fill at the given alpha: solid (BrushType 0), hatched (1, the style in
    ''' GradientType) or a gradient (2) from Color to Color2 over Bounds, along Angle or, for
    ''' GradientType Center, from the centre (CenterX, CenterY percent of Bounds when CenterFlag is
    ''' set) out to an ellipse (drawMode 0) or the rectangle (1).
    ''' </summary>
    Sub SetFillBrush(ByVal alpha As Integer, ByVal drawMode As Integer, ByVal fill As ScatterPlots.FillStructure, ByRef brush As Brush)
        Dim color1 As Color = Color.FromArgb(alpha, Color.FromArgb(fill.Color))
        Dim color2 As Color = Color.FromArgb(alpha, Color.FromArgb(fill.Color2))
        Dim bounds As RectangleF = fill.Bounds
        If bounds.Width <= 0 Then bounds.Width = 1
        If bounds.Height <= 0 Then bounds.Height = 1
        Select Case fill.BrushType
            Case BrushTypeEnum.Gradient
                If fill.GradientType = GradientTypeEnum.Center Then
                    Using path As New GraphicsPath()
                        If drawMode = 0 Then path.AddEllipse(bounds) Else path.AddRectangle(bounds)
                        Dim gradient As New PathGradientBrush(path)
                        gradient.CenterColor = color1
                        gradient.SurroundColors = {color2}
                        If fill.CenterFlag <> 0 Then gradient.CenterPoint = New PointF(bounds.X + bounds.Width * fill.CenterX / 100, bounds.Y + bounds.Height * fill.CenterY / 100)
                        brush = gradient
                    End Using
                Else
                    brush = New LinearGradientBrush(bounds, color1, color2, fill.Angle)
                End If
            Case BrushTypeEnum.Hatch
                brush = New HatchBrush(CType(Math.Abs(fill.GradientType) Mod 53, HatchStyle), color1, color2)
            Case Else
                brush = New SolidBrush(color1)
        End Select
    End Sub

    ''' <summary>The dash pattern of a line: 0 solid, 1 dash, 2 dot, 3 dash dot, 4 dash dot dot.</summary>
    Sub SetLineStyle(ByVal pattern As Integer, ByRef pen As Pen)
        pen.DashStyle = If(pattern >= 0 AndAlso pattern <= 4, CType(pattern, DashStyle), DashStyle.Solid)
    End Sub

    Sub SetDashPattern(ByVal pattern As Integer, ByRef pen As Pen)
        SetLineStyle(pattern, pen)
    End Sub

    ''' <summary>The cap (a LineCap value, e.g. 20 an arrow) of the start (lineEnd 0) or end of a line.</summary>
    Sub SetLineCap(ByVal lineEnd As Integer, ByVal cap As Integer, ByRef pen As Pen)
        If Not [Enum].IsDefined(GetType(LineCap), cap) Then cap = LineCap.Flat
        If lineEnd = 0 Then pen.StartCap = CType(cap, LineCap) Else pen.EndCap = CType(cap, LineCap)
    End Sub

    ''' <summary>
    ''' The corners of a star of numPoints points of the given radius around (centerX, centerY),
    ''' the first point rotation degrees clockwise from the right; inner corners at 40 %.
    ''' </summary>
    Sub CreateShapePoints(ByVal numPoints As Integer, ByVal rotation As Double, ByVal radius As Single, ByVal centerX As Single, ByVal centerY As Single, ByRef points() As PointF)
        ReDim points(2 * numPoints - 1)
        For i As Integer = 0 To points.Length - 1
            Dim angle As Double = (rotation + i * 180.0 / numPoints) * Math.PI / 180
            Dim r As Single = If(i Mod 2 = 0, radius, radius * 0.4F)
            points(i) = New PointF(centerX + r * CSng(Math.Cos(angle)), centerY + r * CSng(Math.Sin(angle)))
        Next
    End Sub

    ''' <summary>The width a symbol takes when drawn: its diameter and border, or its text.</summary>
    Function CalcSymbolWidth(ByVal symbol As ScatterPlots.SymbolStructure, ByRef g As Graphics) As Single
        If symbol.Shape.Value = -999 Then
            Dim text As ScatterPlots.TextLineStructure
            text.Initialize()
            text.Text = symbol.Shape.Text
            text.Font.FontName = symbol.Shape.FontName
            Dim width, height As Single
            PlotMath.MeasureText(text, width, height, g)
            Return width
        End If
        If symbol.Shape.Value = -1 Then Return 0
        Return 2 * PlotShapeDrawer.SymbolRadius(symbol) + CSng(Math.Max(symbol.BorderWidth, 0))
    End Function

#End Region

End Module
End Namespace
