Namespace Reporting
''' <summary>
''' Plot geometry of the renderers: the map from axis values to pixels, the size of text lines,
''' the layout of a plot (titles, legend, axis labels, tick labels and ticks stacked around the
''' data area, slot 0 left, 1 right, 2 top and 3 bottom) and the tick labels of an axis.
''' </summary>
Module PlotMath

    Private Const Missing As Double = -1.7E+308

#Region "Values and pixels"

    ''' <summary>The pixel of an axis value: value * slope + intercept.</summary>
    Function ToPixel(ByVal value As Double, ByVal world As Double, ByVal intercept As Double, ByVal slope As Double) As Double
        Return world * slope + intercept
    End Function

    Function PointToPlotCoord(ByVal value As Double, ByVal world As Double, ByVal intercept As Double, ByVal slope As Double) As Double
        Return ToPixel(value, world, intercept, slope)
    End Function

    Function WorldToPixel(ByVal value As Double, ByVal world As Double, ByVal intercept As Double, ByVal slope As Double) As Double
        Return ToPixel(value, world, intercept, slope)
    End Function

    ''' <summary>
    ''' The intercept and slope that map minValue to pixel1 and maxValue to pixel2. A zero range
    ''' maps every value to pixel1.
    ''' </summary>
    Sub ComputeSlopeIntercept(ByVal minValue As Double, ByVal maxValue As Double, ByVal pixel1 As Double, ByVal pixel2 As Double, ByRef intercept As Double, ByRef slope As Double)
        If maxValue = minValue Then
            slope = 0
        Else
            slope = (pixel2 - pixel1) / (maxValue - minValue)
        End If
        intercept = pixel1 - minValue * slope
    End Sub

    Sub MapRangeToPixels(ByVal minValue As Double, ByVal maxValue As Double, ByVal pixel1 As Double, ByVal pixel2 As Double, ByRef intercept As Double, ByRef slope As Double)
        ComputeSlopeIntercept(minValue, maxValue, pixel1, pixel2, intercept, slope)
    End Sub

    ''' <summary>
    ''' The pixel where an axis is drawn: where it crosses the other axis when CrossesAxis holds a
    ''' value of that axis (in its scale), else at its own line location.
    ''' </summary>
    Function AxisExact(ByVal crossesAxis As String, ByVal scaleOpposite As Double, ByVal logBaseIdOpposite As Double, ByVal lineLocation As Integer, ByVal otherLocation As Integer, ByVal intercept As Double, ByVal slope As Double) As Double
        If Len(crossesAxis) > 0 AndAlso IsNumeric(crossesAxis) Then
            Dim value As Double = AxisUtil.AxisScale(CDbl(crossesAxis), CInt(scaleOpposite), CInt(logBaseIdOpposite))
            If value <> Missing Then Return value * slope + intercept
        End If
        Return lineLocation
    End Function

#End Region

#Region "Text"

    ''' <summary>The font of a text line, in points; the output font stands in for missing parts.</summary>
    Function TextFont(ByVal font As ScatterPlots.FontType) As Font
        Dim name As String = If(Len(font.FontName) > 0, font.FontName, ReportSettings.OutputFont.Name)
        Dim size As Single = If(font.Size > 0, font.Size, ReportSettings.OutputFont.Size)
        Return New Font(name, size, FontStyle.Regular, GraphicsUnit.Point)
    End Function

    ''' <summary>Width and height in pixels of a text line as written, unrotated; 0 when empty.</summary>
    Sub MeasureText(ByVal text As ScatterPlots.TextLineStructure, ByRef width As Single, ByRef height As Single, ByRef g As Graphics)
        width = 0
        height = 0
        If Len(text.Text) = 0 Then Exit Sub
        Using font As Font = TextFont(text.Font)
            Dim size As SizeF = g.MeasureString(text.Text, font, PointF.Empty, StringFormat.GenericTypographic)
            width = size.Width
            height = font.GetHeight(g)
        End Using
    End Sub

    Sub CalcTextDimensions(ByVal text As ScatterPlots.TextLineStructure, ByRef width As Single, ByRef height As Single, ByRef g As Graphics)
        MeasureText(text, width, height, g)
    End Sub

    Sub MeasureLabel(ByVal text As ScatterPlots.TextLineStructure, ByRef width As Single, ByRef height As Single, ByRef g As Graphics)
        MeasureText(text, width, height, g)
    End Sub

    Sub GetTextSize(ByVal text As ScatterPlots.TextLineStructure, ByRef width As Single, ByRef height As Single, ByRef g As Graphics)
        MeasureText(text, width, height, g)
    End Sub

    ''' <summary>
    ''' The size of a label written upward: height is the room it takes across the axis, width its
    ''' length along it.
    ''' </summary>
    Sub BoxVerticalTextSize(ByVal text As ScatterPlots.TextLineStructure, ByRef height As Integer, ByRef width As Integer, ByRef g As Graphics)
        Dim textWidth, textHeight As Single
        MeasureText(text, textWidth, textHeight, g)
        height = CInt(Math.Ceiling(textHeight))
        width = CInt(Math.Ceiling(textWidth))
    End Sub

    ''' <summary>
    ''' Writes the tick labels of an axis beside its ticks, on the outer side of the slot it was
    ''' laid out in (see PlotShapeDrawer.DrawAxis); reversed puts the first label at the last tick.
    ''' </summary>
    Sub DrawTickLabels(ByVal axis As ScatterPlots.AxisParmsType, ByRef g As Graphics, ByVal reversed As Boolean)
        If axis.Ref.XMajor Is Nothing OrElse axis.Ref.RefLab Is Nothing OrElse axis.Ref.Label.Active = 0 OrElse axis.Ref.Label.Rotation Is Nothing Then Exit Sub
        Dim meta As ScatterPlots.MetaType = PlotShapeDrawer.Frame
        If meta.AxisLineLoc Is Nothing Then Exit Sub
        Dim slot As Integer = axis.Slot
        Dim layout As Integer = axis.Ref.Label.LayType
        Dim offset As Single = PlotShapeDrawer.OuterTickLength(axis) + axis.Ref.Label.MarginAbove(layout)
        Dim linePosition As Single = meta.AxisLineLoc(slot)
        Dim label As ScatterPlots.TextLineStructure = CType(axis.Ref.Label.Clone, ScatterPlots.TextLineStructure)
        label.Rotation(layout) = 0
        For i As Integer = 1 To Math.Min(axis.Ref.NMajor, Math.Min(axis.Ref.XMajor.Length, axis.Ref.RefLab.Length) - 1)
            Dim tick As Integer = If(reversed, axis.Ref.NMajor + 1 - i, i)
            label.Text = axis.Ref.RefLab(i)
            Dim width, height As Single
            MeasureText(label, width, height, g)
            Dim along As Single = CSng(axis.Ref.XMajor(tick) * axis.Slope + axis.Intercept)
            Select Case slot
                Case 0
                    AxisUtil.DrawText(label, width, height, linePosition - offset - width, along - height / 2, 0, g)
                Case 1
                    AxisUtil.DrawText(label, width, height, linePosition + offset, along - height / 2, 0, g)
                Case 2
                    AxisUtil.DrawText(label, width, height, along - width / 2, linePosition - offset - height, 0, g)
                Case Else
                    AxisUtil.DrawText(label, width, height, along - width / 2, linePosition + offset, 0, g)
            End Select
        Next
    End Sub

#End Region

#Region "Layout"

    ''' <summary>The layout of a pie chart (see LayOutPlot).</summary>
    Sub ComputeLayout(ByRef chart As ScatterPlots.PieChartType, ByRef g As Graphics)
        LayOutPlot(chart.Meta, chart.Axis, chart.Labs, chart.Legend, chart.PD.Margin, chart.PD.DataWidth, chart.PD.DataHeight, g)
    End Sub

    ''' <summary>The layout of a rose plot (see LayOutPlot).</summary>
    Sub ComputeRoseLayout(ByRef plot As ScatterPlots.RosePlotType, ByRef g As Graphics)
        Dim margins() As Double = Array.ConvertAll(plot.PD.Margin, Function(m) CDbl(m))
        LayOutPlot(plot.Meta, plot.Axis, plot.Labs, plot.Legend, margins, plot.PD.DataWidth, plot.PD.DataHeight, g)
    End Sub

    ''' <summary>
    ''' Lays out a plot of dataWidth by dataHeight pixels. Each side is stacked from the outer
    ''' margin toward the data: titles, an outside legend placed on that side, the axis label, the
    ''' tick labels, the ticks and half the axis line width give the axis line location
    ''' (AxisLineLoc), and the extension (iExtend) the data edge (AxisLoc). iPlot holds the outer
    ''' ends of the stacks, RightEdge and Bottom the picture size. Legend positions 0 to 2 are
    ''' above, 3 to 5 below, 6 to 8 left, 9 to 11 right and 12 centred; an inside legend lies a
    ''' margin inside the data area.
    ''' </summary>
    Sub LayOutPlot(ByRef meta As ScatterPlots.MetaType, ByRef axis() As ScatterPlots.AxisParmsType, ByRef labs As ScatterPlots.TitlesStructure, ByRef legend As ScatterPlots.LegendType, ByVal margins() As Double, ByVal dataWidth As Integer, ByVal dataHeight As Integer, ByRef g As Graphics)
        EnsureLayout(meta)
        If labs.Title1 Is Nothing Then labs.Reset()
        If margins Is Nothing OrElse margins.Length < 4 Then ReDim margins(3)
        If legend.Margin Is Nothing Then ReDim legend.Margin(3)
        Dim outside As Boolean = legend.ShowLegend <> 0 AndAlso legend.Inside = 0
        Dim position As Integer

        ' Top (slot 2), outward in: titles, legend, label, stack of axis 2.
        position = CInt(margins(2))
        meta.iPlot(2) = position
        AxisUtil.BoxTitleLoc(position, meta.Title1(2), g, labs.Title1(2))
        AxisUtil.BoxTitleLoc(position, meta.Title2(2), g, labs.Title2(2))
        If outside AndAlso legend.Position >= 0 AndAlso legend.Position <= 2 Then
            position += legend.Margin(2)
            legend.Top = position
            position += legend.Height + legend.Margin(3)
        End If
        AxisUtil.BoxTitleLoc(position, meta.AxisLabelLoc(2), g, axis(2).Label)
        position += AxisDepth(axis(2))
        meta.AxisLineLoc(2) = position
        position += meta.iExtend(3)
        meta.AxisLoc(2) = position

        ' Bottom (slot 3), data edge out.
        meta.AxisLoc(3) = meta.AxisLoc(2) + dataHeight
        position = meta.AxisLoc(3) + meta.iExtend(2)
        meta.AxisLineLoc(3) = position
        position += AxisDepth(axis(3))
        AxisUtil.BoxTitleLoc(position, meta.AxisLabelLoc(3), g, axis(3).Label)
        If outside AndAlso legend.Position >= 3 AndAlso legend.Position <= 5 Then
            position += legend.Margin(2)
            legend.Top = position
            position += legend.Height + legend.Margin(3)
        End If
        AxisUtil.BoxTitleLoc(position, meta.Title1(3), g, labs.Title1(3))
        AxisUtil.BoxTitleLoc(position, meta.Title2(3), g, labs.Title2(3))
        meta.iPlot(3) = position
        meta.Bottom = position + CInt(margins(3))

        ' Left (slot 0), outward in.
        position = CInt(margins(0))
        meta.iPlot(0) = position
        AxisUtil.BoxTitleLoc(position, meta.Title1(0), g, labs.Title1(0))
        AxisUtil.BoxTitleLoc(position, meta.Title2(0), g, labs.Title2(0))
        If outside AndAlso legend.Position >= 6 AndAlso legend.Position <= 8 Then
            position += legend.Margin(0)
            legend.Left = position
            position += legend.Width + legend.Margin(1)
        End If
        SideLabelLoc(position, meta.AxisLabelLoc(0), g, axis(0).Label)
        position += AxisDepth(axis(0))
        meta.AxisLineLoc(0) = position
        position += meta.iExtend(0)
        meta.AxisLoc(0) = position

        ' Right (slot 1), data edge out.
        meta.AxisLoc(1) = meta.AxisLoc(0) + dataWidth
        position = meta.AxisLoc(1) + meta.iExtend(1)
        meta.AxisLineLoc(1) = position
        position += AxisDepth(axis(1))
        SideLabelLoc(position, meta.AxisLabelLoc(1), g, axis(1).Label)
        If outside AndAlso legend.Position >= 9 AndAlso legend.Position <= 11 Then
            position += legend.Margin(0)
            legend.Left = position
            position += legend.Width + legend.Margin(1)
        End If
        AxisUtil.BoxTitleLoc(position, meta.Title1(1), g, labs.Title1(1))
        AxisUtil.BoxTitleLoc(position, meta.Title2(1), g, labs.Title2(1))
        meta.iPlot(1) = position
        meta.RightEdge = position + CInt(margins(1))

        ' Along-edge placement of the legend: the first of each three at the low end, the second
        ' centred, the third at the high end; inside legends across the edge a margin in.
        If legend.ShowLegend <> 0 Then
            Dim across As Integer = legend.Position Mod 3
            Select Case legend.Position
                Case 0 To 5
                    legend.Left = AlongEdge(across, meta.AxisLoc(0), meta.AxisLoc(1), legend.Width)
                    If legend.Inside <> 0 Then legend.Top = If(legend.Position <= 2, meta.AxisLoc(2) + legend.Margin(2), meta.AxisLoc(3) - legend.Height - legend.Margin(3))
                Case 6 To 11
                    legend.Top = AlongEdge(across, meta.AxisLoc(2), meta.AxisLoc(3), legend.Height)
                    If legend.Inside <> 0 Then legend.Left = If(legend.Position <= 8, meta.AxisLoc(0) + legend.Margin(0), meta.AxisLoc(1) - legend.Width - legend.Margin(1))
                Case Else
                    legend.Left = AlongEdge(1, meta.AxisLoc(0), meta.AxisLoc(1), legend.Width)
                    legend.Top = AlongEdge(1, meta.AxisLoc(2), meta.AxisLoc(3), legend.Height)
            End Select
            legend.Top -= legend.ShiftV
            legend.Left += legend.ShiftH
        End If

        For slot As Integer = 0 To 3
            meta.AxisExactLoc(slot) = meta.AxisLineLoc(slot)
        Next
    End Sub

    ''' <summary>
    ''' Allocates the four layout slots of a plot that has none yet, keeping its axis maps.
    ''' </summary>
    Friend Sub EnsureLayout(ByRef meta As ScatterPlots.MetaType)
        If meta.AxisLoc IsNot Nothing AndAlso meta.AxisLoc.Length >= 4 Then Exit Sub
        Dim intercept() As Double = meta.Intercept, slope() As Double = meta.Slope, max() As Double = meta.Max, min() As Double = meta.Min
        meta.Reset()
        If intercept IsNot Nothing Then
            meta.Intercept = intercept
            meta.Slope = slope
            meta.Max = max
            meta.Min = min
        End If
    End Sub

    ''' <summary>The low edge, the centre or the high edge of a span for something of a length.</summary>
    Private Function AlongEdge(ByVal placement As Integer, ByVal low As Integer, ByVal high As Integer, ByVal length As Integer) As Integer
        Select Case placement
            Case 0 : Return low
            Case 1 : Return CInt(low + (high - low - length) / 2)
            Case Else : Return high - length
        End Select
    End Function

    ''' <summary>The room an axis takes across its side: tick labels, ticks and half its line.</summary>
    Function AxisDepth(ByVal axis As ScatterPlots.AxisParmsType) As Integer
        Dim depth As Double = 0
        If axis.Ref.Active <> 0 AndAlso axis.Ref.Label.MarginAbove IsNot Nothing Then
            Dim layout As Integer = axis.Ref.Label.LayType
            depth += If(axis.Slot < 2, axis.Ref.LabWidth, axis.Ref.LabHeight)
            depth += axis.Ref.Label.MarginAbove(layout) + axis.Ref.Label.MarginBelow(layout)
        End If
        depth += MathHelper.Max(RangeChecker.LengthRule(axis.TickMajor), RangeChecker.LengthRule(axis.TickMinor), axis.DataTickLength)
        If axis.Line.Active <> 0 AndAlso axis.Line.Group IsNot Nothing Then depth += axis.Line.Group(0).Style.Width / 2
        Return CInt(depth)
    End Function

    ''' <summary>Like AxisUtil.BoxTitleLoc, for a side label that may be written upward (Rotation 3).</summary>
    Private Sub SideLabelLoc(ByRef position As Integer, ByRef location As Integer, ByRef g As Graphics, ByVal label As ScatterPlots.TextLineStructure)
        If label.Active = 0 OrElse Len(label.Text) = 0 OrElse label.Rotation Is Nothing Then Exit Sub
        Dim layout As Integer = label.LayType
        If label.Rotation(layout) <> 3 Then
            AxisUtil.BoxTitleLoc(position, location, g, label)
            Exit Sub
        End If
        Dim height, width As Integer
        BoxVerticalTextSize(label, height, width, g)
        position += label.MarginAbove(layout)
        location = position
        position += height + label.MarginBelow(layout)
    End Sub

#End Region

#Region "Device plots (see AxisDrawer)"

    ''' <summary>Makes the brush of a brush setting: Brush holds its color (ARGB), then its handle.</summary>
    Sub CreateBrush(ByRef brush As ScatterPlots.BrushType)
        brush.Brush = AxisDrawer.CreateBrushHandle(CInt(brush.Brush))
    End Sub

    ''' <summary>
    ''' Draws a group symbol at (x, y) twips on a device: a circle of its pen and brush, of radius
    ''' size twips (the symbol's own Radius when size is 0 or less).
    ''' </summary>
    Sub DrawSymbol(ByVal target As Integer, ByVal x As Integer, ByVal y As Integer, ByVal symbol As ScatterPlots.SymType, ByVal size As Integer)
        Dim g As Graphics = AxisDrawer.DeviceCanvas(target)
        If g Is Nothing Then Exit Sub
        Dim radius As Single = AxisDrawer.Pixels(If(size > 0, size, symbol.Radius))
        Dim bounds As New RectangleF(AxisDrawer.Pixels(x) - radius, AxisDrawer.Pixels(y) - radius, 2 * radius, 2 * radius)
        Dim fill As Brush = AxisDrawer.BrushOf(symbol.Brsh.Brush)
        If fill IsNot Nothing Then g.FillEllipse(fill, bounds)
        Dim outline As Pen = AxisDrawer.PenOf(symbol.PN.Pen)
        If outline IsNot Nothing Then g.DrawEllipse(outline, bounds)
    End Sub

    ''' <summary>Frames the data area of a device plot in black.</summary>
    Sub DrawFrame(ByVal target As Integer, ByVal plot As ScatterPlots.ScatterPlotType)
        Dim g As Graphics = AxisDrawer.DeviceCanvas(target)
        If g Is Nothing OrElse plot.Meta.AxisLoc Is Nothing Then Exit Sub
        Dim left As Single = AxisDrawer.Pixels(Math.Min(plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1)))
        Dim top As Single = AxisDrawer.Pixels(Math.Min(plot.Meta.AxisLoc(2), plot.Meta.AxisLoc(3)))
        g.DrawRectangle(Pens.Black, left, top, AxisDrawer.Pixels(Math.Abs(plot.Meta.AxisLoc(1) - plot.Meta.AxisLoc(0))), AxisDrawer.Pixels(Math.Abs(plot.Meta.AxisLoc(3) - plot.Meta.AxisLoc(2))))
    End Sub

    ''' <summary>
    ''' One line segment per group 1 to count in a connecting line's style, none started yet
    ''' (ends at -1).
    ''' </summary>
    Sub InitSegments(ByVal line As ScatterPlots.ActiveLineStructure, ByRef segments() As ScatterPlots.LineType, ByVal count As Integer, ByRef plot As ScatterPlots.ScatterPlotType, ByRef symbols() As ScatterPlots.SymType)
        ReDim segments(Math.Max(count, 1))
        For group As Integer = 1 To segments.Length - 1
            segments(group).Active = line.Active
            segments(group).Line = CType(line.Line.Clone, ScatterPlots.LineGroupsStructure)
            segments(group).X0 = -1 : segments(group).Y0 = -1
            segments(group).X1 = -1 : segments(group).Y1 = -1
        Next
    End Sub

    ''' <summary>
    ''' Draws the started segments of groups 1 to numGroups on the current device in their
    ''' group's symbol pen.
    ''' </summary>
    Sub DrawConnectLines(ByVal line As ScatterPlots.ActiveLineStructure, ByRef segments() As ScatterPlots.LineType, ByVal numGroups As Integer, ByRef plot As ScatterPlots.ScatterPlotType, ByRef symbols() As ScatterPlots.SymType)
        If segments Is Nothing OrElse line.Active = 0 Then Exit Sub
        For group As Integer = 1 To Math.Min(numGroups, segments.Length - 1)
            With segments(group)
                If .X0 < 0 OrElse .X1 < 0 Then Continue For
                Dim pen As Double = If(symbols IsNot Nothing AndAlso group < symbols.Length, symbols(group).PN.Pen, 0)
                AxisDrawer.DrawLine(0, .X0, .Y0, .X1, .Y1, pen, Color.Black.ToArgb)
            End With
        Next
    End Sub

#End Region

End Module
End Namespace
