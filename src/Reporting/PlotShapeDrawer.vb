Imports System.Drawing.Drawing2D

Namespace Reporting
''' <summary>
''' Draws the parts of a plot on the Graphics the renderers hand over: filled regions and frames,
''' the axes (line, ticks, grid), data symbols, user lines, comments and data labels, and picks the
''' fill, line or symbol style of a group from a group set (one style for all groups when the set
''' is single based).
''' </summary>
Module PlotShapeDrawer

    Private Const Missing As Double = -1.7E+308

    ''' <summary>The layout of the plot whose axes are being drawn, kept by DrawAxis(-1, ...).</summary>
    Friend Frame As ScatterPlots.MetaType

#Region "Group styles"

    ''' <summary>
    ''' The index of group's style in a set of numGroups styles (1 to numGroups, starting over
    ''' past the end); 0 for a set of one or none.
    ''' </summary>
    Function CompGroupIndex(ByVal group As Integer, ByVal numGroups As Double) As Integer
        Dim count As Integer = CInt(numGroups)
        If count < 1 OrElse group < 1 Then Return 0
        Return ((group - 1) Mod count) + 1
    End Function

    Private Function StyleIndex(ByVal group As Integer, ByVal source As FENBEFEN.Enums._ObjectFormatSource, ByVal length As Integer) As Integer
        If source <> FENBEFEN.Enums._ObjectFormatSource.Group OrElse length < 2 Then Return 0
        Return CompGroupIndex(group, length - 1)
    End Function

    ''' <summary>The fill of a group.</summary>
    Function ExtractFillGroup(ByVal group As Integer, ByVal fills As ScatterPlots.FillGroupsStructure) As ScatterPlots.FillFormatStructure
        If fills.Group Is Nothing Then Return Nothing
        Return CType(fills.Group(StyleIndex(group, fills.FormatSource, fills.Group.Length)).Clone, ScatterPlots.FillFormatStructure)
    End Function

    Function GroupFill(ByVal group As Integer, ByVal fills As ScatterPlots.FillGroupsStructure) As ScatterPlots.FillFormatStructure
        Return ExtractFillGroup(group, fills)
    End Function

    ''' <summary>The line style of a group.</summary>
    Function GroupLine(ByVal group As Integer, ByVal lines As ScatterPlots.LineGroupsStructure) As ScatterPlots.LineStructure
        If lines.Group Is Nothing Then Return Nothing
        Return CType(lines.Group(StyleIndex(group, lines.FormatSource, lines.Group.Length)).Clone, ScatterPlots.LineStructure)
    End Function

    ''' <summary>The symbol of a group.</summary>
    Function GroupSymbol(ByVal group As Integer, ByVal symbols As ScatterPlots.SymbolGroupsStructure) As ScatterPlots.SymbolStructure
        If symbols.Group Is Nothing Then Return Nothing
        Return CType(symbols.Group(StyleIndex(group, symbols.FormatSource, symbols.Group.Length)).Clone, ScatterPlots.SymbolStructure)
    End Function

#End Region

#Region "Regions and frames"

    ''' <summary>Fills the rectangle x1..x2, y1..y2 with the first fill of a set.</summary>
    Sub FillRegion(ByVal transparency As Double, ByVal fills As ScatterPlots.FillGroupsStructure, ByVal x1 As Integer, ByVal x2 As Integer, ByVal y1 As Integer, ByVal y2 As Integer, ByRef g As Graphics)
        If fills.Group Is Nothing Then Exit Sub
        Dim bounds As New RectangleF(Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x2 - x1), Math.Abs(y2 - y1))
        Dim fill As ScatterPlots.FillStructure = fills.Group(0).Fill
        fill.Bounds = bounds
        Dim brush As Brush = Nothing
        PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(transparency), 1, fill, brush)
        Using brush
            g.FillRectangle(brush, bounds)
        End Using
    End Sub

    Sub DrawRect(ByVal transparency As Double, ByVal fills As ScatterPlots.FillGroupsStructure, ByVal x1 As Integer, ByVal x2 As Integer, ByVal y1 As Integer, ByVal y2 As Integer, ByRef g As Graphics)
        FillRegion(transparency, fills, x1, x2, y1, y2, g)
    End Sub

    Sub FillArea(ByVal transparency As Double, ByVal fills As ScatterPlots.FillGroupsStructure, ByVal x1 As Integer, ByVal x2 As Integer, ByVal y1 As Integer, ByVal y2 As Integer, ByRef g As Graphics)
        FillRegion(transparency, fills, x1, x2, y1, y2, g)
    End Sub

    ''' <summary>Frames the rectangle x1..x2, y1..y2 in the first line style of a set.</summary>
    Sub DrawFrame(ByVal frame As ScatterPlots.LineGroupsStructure, ByVal x1 As Integer, ByVal x2 As Integer, ByVal y1 As Integer, ByVal y2 As Integer, ByRef g As Graphics)
        If frame.Group Is Nothing Then Exit Sub
        Dim bounds As New RectangleF(Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x2 - x1), Math.Abs(y2 - y1))
        Using pen As Pen = LinePen(frame.Group(0), bounds)
            g.DrawRectangle(pen, bounds.X, bounds.Y, bounds.Width, bounds.Height)
        End Using
    End Sub

    Sub BorderFull(ByVal frame As ScatterPlots.LineGroupsStructure, ByVal x1 As Integer, ByVal x2 As Integer, ByVal y1 As Integer, ByVal y2 As Integer, ByRef g As Graphics)
        DrawFrame(frame, x1, x2, y1, y2, g)
    End Sub

    ''' <summary>DrawFrame with the frame's transparency given apart.</summary>
    Sub DrawFrameAtTransparency(ByVal transparency As Double, ByVal frame As ScatterPlots.LineGroupsStructure, ByVal x1 As Integer, ByVal x2 As Integer, ByVal y1 As Integer, ByVal y2 As Integer, ByRef g As Graphics)
        If frame.Group Is Nothing Then Exit Sub
        Dim framed As ScatterPlots.LineGroupsStructure = CType(frame.Clone, ScatterPlots.LineGroupsStructure)
        framed.Group(0).Transparency = transparency
        DrawFrame(framed, x1, x2, y1, y2, g)
    End Sub

    ''' <summary>
    ''' A pen of a line style: its width, fill (within bounds for gradients), transparency,
    ''' pattern and arrows.
    ''' </summary>
    Friend Function LinePen(ByVal line As ScatterPlots.LineStructure, ByVal bounds As RectangleF) As Pen
        Dim fill As ScatterPlots.FillStructure = line.Fill
        If bounds.Width <= 0 Then bounds.Width = 1
        If bounds.Height <= 0 Then bounds.Height = 1
        fill.Bounds = bounds
        Dim brush As Brush = Nothing
        PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(line.Transparency), 1, fill, brush)
        Dim pen As New Pen(brush, Math.Max(line.Style.Width, 1))
        brush.Dispose()
        PlotWriter2.SetLineStyle(line.Style.Pattern.PatternChoice, pen)
        PlotWriter2.SetLineCap(0, line.Style.BeginArrow, pen)
        PlotWriter2.SetLineCap(1, line.Style.EndArrow, pen)
        Return pen
    End Function

    ''' <summary>Draws a line from (x1, y1) to (x2, y2) in the current group's style of a set.</summary>
    Sub DrawLegendLine(ByVal kind As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal line As ScatterPlots.LineGroupsStructure, ByRef g As Graphics)
        If line.Group Is Nothing Then Exit Sub
        Dim bounds As New RectangleF(Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x2 - x1), Math.Abs(y2 - y1))
        Using pen As Pen = LinePen(GroupLine(line.Grp, line), bounds)
            g.DrawLine(pen, x1, y1, x2, y2)
        End Using
    End Sub

#End Region

#Region "Axes"

    ''' <summary>
    ''' Draws one part of an axis in its slot (0 left, 1 right, 2 top, 3 bottom, set by
    ''' AxisDrawer.InitializeAxis): -1 only keeps the layout for the parts drawn after it; 2 and 3
    ''' the grid lines across the data area at the major and minor ticks; 4 and 7 the axis line;
    ''' 6 and 9 the tick marks.
    ''' </summary>
    Sub DrawAxis(ByVal part As Integer, ByRef axis As ScatterPlots.AxisParmsType, ByVal meta As ScatterPlots.MetaType, ByRef g As Graphics)
        If part = -1 Then
            Frame = CType(meta.Clone, ScatterPlots.MetaType)
            Exit Sub
        End If
        If meta.AxisLineLoc Is Nothing Then Exit Sub
        Dim slot As Integer = axis.Slot
        Dim vertical As Boolean = slot < 2
        Dim linePosition As Single = meta.AxisLineLoc(slot)
        Select Case part
            Case 2, 3
                For Each grid As Integer In {0, 1}
                    Dim gridStyle As ScatterPlots.GridParmsType = If(grid = 0, axis.GridMajor, axis.GridMinor)
                    Dim ticks() As Double = If(grid = 0, axis.Ref.XMajor, axis.Ref.XMinor)
                    Dim count As Integer = If(grid = 0, axis.Ref.NMajor, axis.Ref.NMinor)
                    If gridStyle.Active = 0 OrElse ticks Is Nothing Then Continue For
                    Using pen As New Pen(Color.FromArgb(gridStyle.Color), Math.Max(gridStyle.Width, 1))
                        For i As Integer = 1 To Math.Min(count, ticks.Length - 1)
                            Dim along As Single = CSng(ticks(i) * axis.Slope + axis.Intercept)
                            If vertical Then
                                g.DrawLine(pen, meta.AxisLoc(0), along, meta.AxisLoc(1), along)
                            Else
                                g.DrawLine(pen, along, meta.AxisLoc(2), along, meta.AxisLoc(3))
                            End If
                        Next
                    End Using
                Next
            Case 4, 7
                If axis.Line.Group Is Nothing Then Exit Sub
                Dim low As Single = If(vertical, meta.AxisLineLoc(2), meta.AxisLineLoc(0)) - CSng(axis.LineAddEnds.AddToStart)
                Dim high As Single = If(vertical, meta.AxisLineLoc(3), meta.AxisLineLoc(1)) + CSng(axis.LineAddEnds.AddToEnd)
                Dim bounds As RectangleF = If(vertical, New RectangleF(linePosition, low, 1, high - low), New RectangleF(low, linePosition, high - low, 1))
                Using pen As Pen = LinePen(axis.Line.Group(0), bounds)
                    If vertical Then
                        g.DrawLine(pen, linePosition, low, linePosition, high)
                    Else
                        g.DrawLine(pen, low, linePosition, high, linePosition)
                    End If
                End Using
            Case 6, 9
                Dim outward As Single = If(slot = 0 OrElse slot = 2, -1, 1)
                For Each tickKind As Integer In {0, 1}
                    Dim tickStyle As ScatterPlots.GridParmsType = If(tickKind = 0, axis.TickMajor, axis.TickMinor)
                    Dim ticks() As Double = If(tickKind = 0, axis.Ref.XMajor, axis.Ref.XMinor)
                    Dim count As Integer = If(tickKind = 0, axis.Ref.NMajor, axis.Ref.NMinor)
                    If tickStyle.Active = 0 OrElse ticks Is Nothing Then Continue For
                    ' Position 0 points the ticks out of the data area, 1 into it, 2 across the line.
                    Dim fromOffset As Single = If(tickStyle.Position = 2, -tickStyle.Length / 2.0F, 0)
                    Dim toOffset As Single = If(tickStyle.Position = 2, tickStyle.Length / 2.0F, tickStyle.Length)
                    Dim direction As Single = If(tickStyle.Position = 1, -outward, outward)
                    Using pen As New Pen(Color.FromArgb(tickStyle.Color), Math.Max(tickStyle.Width, 1))
                        For i As Integer = 1 To Math.Min(count, ticks.Length - 1)
                            Dim along As Single = CSng(ticks(i) * axis.Slope + axis.Intercept)
                            If vertical Then
                                g.DrawLine(pen, linePosition + direction * fromOffset, along, linePosition + direction * toOffset, along)
                            Else
                                g.DrawLine(pen, along, linePosition + direction * fromOffset, along, linePosition + direction * toOffset)
                            End If
                        Next
                    End Using
                Next
        End Select
    End Sub

    Sub DrawAxisPart(ByVal part As Integer, ByRef axis As ScatterPlots.AxisParmsType, ByVal meta As ScatterPlots.MetaType, ByRef g As Graphics)
        DrawAxis(part, axis, meta, g)
    End Sub

    ''' <summary>How far the ticks of an axis reach out of the data area.</summary>
    Friend Function OuterTickLength(ByVal axis As ScatterPlots.AxisParmsType) As Single
        Dim length As Single = 0
        For Each tickStyle As ScatterPlots.GridParmsType In {axis.TickMajor, axis.TickMinor}
            If tickStyle.Active = 0 Then Continue For
            Select Case tickStyle.Position
                Case 0 : length = Math.Max(length, tickStyle.Length)
                Case 2 : length = Math.Max(length, tickStyle.Length / 2.0F)
            End Select
        Next
        Return length
    End Function

#End Region

#Region "Symbols, lines and text in the data area"

    ''' <summary>
    ''' Draws a symbol centred at (x, y): its shape (-999 text, -4 square swatch, -1 none, 0 circle,
    ''' 1 square, 2 diamond, 3 and 4 triangles up and down, 5 plus, 6 cross, 7 star) at Radius times
    ''' PcntSize percent, filled and bordered.
    ''' </summary>
    Sub PlotSymbol(ByVal symbol As ScatterPlots.SymbolStructure, ByVal x As Single, ByVal y As Single, ByRef g As Graphics)
        Dim radius As Single = SymbolRadius(symbol)
        If symbol.Shape.Value = -1 Then Exit Sub
        If symbol.Shape.Value = -999 Then
            Dim text As ScatterPlots.TextLineStructure
            text.Initialize()
            text.Text = symbol.Shape.Text
            text.Font.FontName = symbol.Shape.FontName
            text.Color = AxisDrawer.FillStructureToArgb(symbol.Fill)
            text.Transparency = symbol.FillTransparency
            Dim width, height As Single
            PlotMath.MeasureText(text, width, height, g)
            AxisUtil.DrawText(text, width, height, x - width / 2, y - height / 2, 0, g)
            Exit Sub
        End If
        If radius <= 0 Then Exit Sub
        Dim fill As ScatterPlots.FillStructure = symbol.Fill
        fill.Bounds = New RectangleF(x - radius, y - radius, 2 * radius, 2 * radius)
        Using path As GraphicsPath = SymbolPath(symbol.Shape.Value, x, y, radius)
            Dim brush As Brush = Nothing
            PlotWriter2.SetFillBrush(AxisUtil.TransparencyToAlpha(symbol.FillTransparency), 0, fill, brush)
            Using brush
                g.FillPath(brush, path)
            End Using
            If symbol.BorderWidth > 0 Then
                Using pen As New Pen(Color.FromArgb(AxisUtil.TransparencyToAlpha(symbol.BorderColorTransparency), symbol.BorderColor), CSng(symbol.BorderWidth))
                    g.DrawPath(pen, path)
                End Using
            End If
        End Using
    End Sub

    Friend Function SymbolRadius(ByVal symbol As ScatterPlots.SymbolStructure) As Single
        If symbol.PcntSize > 0 Then Return CSng(symbol.Radius * symbol.PcntSize / 100)
        Return CSng(symbol.Radius)
    End Function

    Private Function SymbolPath(ByVal shape As Integer, ByVal x As Single, ByVal y As Single, ByVal r As Single) As GraphicsPath
        Dim path As New GraphicsPath()
        Select Case shape
            Case 1, -4
                path.AddRectangle(New RectangleF(x - r, y - r, 2 * r, 2 * r))
            Case 2
                path.AddPolygon({New PointF(x, y - r), New PointF(x + r, y), New PointF(x, y + r), New PointF(x - r, y)})
            Case 3
                path.AddPolygon({New PointF(x, y - r), New PointF(x + r, y + r), New PointF(x - r, y + r)})
            Case 4
                path.AddPolygon({New PointF(x - r, y - r), New PointF(x + r, y - r), New PointF(x, y + r)})
            Case 5
                Dim w As Single = r / 3
                path.AddPolygon({New PointF(x - w, y - r), New PointF(x + w, y - r), New PointF(x + w, y - w), New PointF(x + r, y - w), New PointF(x + r, y + w), New PointF(x + w, y + w),
                                 New PointF(x + w, y + r), New PointF(x - w, y + r), New PointF(x - w, y + w), New PointF(x - r, y + w), New PointF(x - r, y - w), New PointF(x - w, y - w)})
            Case 6
                Using plus As GraphicsPath = SymbolPath(5, 0, 0, r)
                    Dim turn As New Matrix()
                    turn.Rotate(45)
                    turn.Translate(x, y, MatrixOrder.Append)
                    plus.Transform(turn)
                    path.AddPath(plus, False)
                End Using
            Case 7
                Dim points() As PointF = Nothing
                PlotWriter2.CreateShapePoints(5, -90, r, x, y, points)
                path.AddPolygon(points)
            Case Else
                path.AddEllipse(x - r, y - r, 2 * r, 2 * r)
        End Select
        Return path
    End Function

    Sub PlotFill_DataSymbol(ByVal symbol As ScatterPlots.SymbolStructure, ByVal x As Single, ByVal y As Single, ByRef g As Graphics)
        PlotSymbol(symbol, x, y, g)
    End Sub

    Sub DrawSymbolAt(ByVal symbol As ScatterPlots.SymbolStructure, ByVal x As Single, ByVal y As Single, ByRef g As Graphics)
        PlotSymbol(symbol, x, y, g)
    End Sub

    ''' <summary>The pixel of an axis value, or Nothing when the value is missing or not a number.</summary>
    Private Function AxisPixel(ByVal value As Double, ByVal axis As ScatterPlots.AxisParmsType) As Single?
        Dim scaled As Double = AxisUtil.AxisScale(value, axis.Scale, axis.LogBaseId)
        If scaled = Missing Then Return Nothing
        Return CSng(scaled * axis.Slope + axis.Intercept)
    End Function

    ''' <summary>
    ''' Draws the active user lines 1 to numLines from (X1, Y1) to (X2, Y2) in axis values; on a
    ''' rotated plot Y runs along the horizontal axis.
    ''' </summary>
    Sub DrawActiveLines(ByVal rotated As Boolean, ByVal numLines As Integer, ByVal lines() As ScatterPlots.ActiveLineStructure, ByVal meta As ScatterPlots.MetaType, ByVal yAxis As ScatterPlots.AxisParmsType, ByVal xAxis As ScatterPlots.AxisParmsType, ByRef g As Graphics)
        If lines Is Nothing Then Exit Sub
        For i As Integer = 1 To Math.Min(numLines, lines.Length - 1)
            With lines(i)
                If .Active = 0 OrElse .Line.Group Is Nothing Then Continue For
                Dim px1, py1, px2, py2 As Single?
                If rotated Then
                    px1 = AxisPixel(.Y1, xAxis) : py1 = AxisPixel(.X1, yAxis)
                    px2 = AxisPixel(.Y2, xAxis) : py2 = AxisPixel(.X2, yAxis)
                Else
                    px1 = AxisPixel(.X1, xAxis) : py1 = AxisPixel(.Y1, yAxis)
                    px2 = AxisPixel(.X2, xAxis) : py2 = AxisPixel(.Y2, yAxis)
                End If
                If Not (px1.HasValue AndAlso py1.HasValue AndAlso px2.HasValue AndAlso py2.HasValue) Then Continue For
                Dim bounds As New RectangleF(Math.Min(px1.Value, px2.Value), Math.Min(py1.Value, py2.Value), Math.Abs(px2.Value - px1.Value), Math.Abs(py2.Value - py1.Value))
                Using pen As Pen = LinePen(.Line.Group(0), bounds)
                    g.DrawLine(pen, px1.Value, py1.Value, px2.Value, py2.Value)
                End Using
            End With
        Next
    End Sub

    Sub DrawUserLines(ByVal rotated As Boolean, ByVal numLines As Integer, ByVal lines() As ScatterPlots.ActiveLineStructure, ByVal meta As ScatterPlots.MetaType, ByVal yAxis As ScatterPlots.AxisParmsType, ByVal xAxis As ScatterPlots.AxisParmsType, ByRef g As Graphics)
        DrawActiveLines(rotated, numLines, lines, meta, yAxis, xAxis, g)
    End Sub

    ''' <summary>
    ''' Writes a comment in the data area: VertPosition(0) and (1) place its top left corner that
    ''' many pixels right of and below the top left corner of the data area (swapped when rotated).
    ''' </summary>
    Sub DrawComment(ByVal rotated As Boolean, ByVal comment As ScatterPlots.TextLineStructure, ByVal yAxis As ScatterPlots.AxisParmsType, ByVal xAxis As ScatterPlots.AxisParmsType, ByVal meta As ScatterPlots.MetaType, ByRef g As Graphics)
        If comment.VertPosition Is Nothing OrElse meta.AxisLoc Is Nothing Then Exit Sub
        Dim across As Integer = If(rotated, comment.VertPosition(1), comment.VertPosition(0))
        Dim down As Integer = If(rotated, comment.VertPosition(0), comment.VertPosition(1))
        Dim width, height As Single
        PlotMath.MeasureText(comment, width, height, g)
        AxisUtil.DrawText(comment, width, height, meta.AxisLoc(0) + across, meta.AxisLoc(2) + down, 0, g)
    End Sub

    Sub WriteComment(ByVal rotated As Boolean, ByVal comment As ScatterPlots.TextLineStructure, ByVal yAxis As ScatterPlots.AxisParmsType, ByVal xAxis As ScatterPlots.AxisParmsType, ByVal meta As ScatterPlots.MetaType, ByRef g As Graphics)
        DrawComment(rotated, comment, yAxis, xAxis, meta, g)
    End Sub

    ''' <summary>
    ''' Writes a data label beside the point (x, y): position 0 centred on it, 1 above, 2 below,
    ''' 3 left and 4 (the default) right of it.
    ''' </summary>
    Sub PlotLabel(ByVal x As Single, ByVal y As Single, ByVal label As ScatterPlots.TextLineStructure, ByVal position As FENBEFEN.Enums._LabelPositionScatter, ByRef g As Graphics)
        Dim width, height As Single
        PlotMath.MeasureText(label, width, height, g)
        Const Gap As Single = 3
        Select Case CInt(position)
            Case 0 : AxisUtil.DrawText(label, width, height, x - width / 2, y - height / 2, 0, g)
            Case 1 : AxisUtil.DrawText(label, width, height, x - width / 2, y - height - Gap, 0, g)
            Case 2 : AxisUtil.DrawText(label, width, height, x - width / 2, y + Gap, 0, g)
            Case 3 : AxisUtil.DrawText(label, width, height, x - width - Gap, y - height / 2, 0, g)
            Case Else : AxisUtil.DrawText(label, width, height, x + Gap, y - height / 2, 0, g)
        End Select
    End Sub

    ''' <summary>
    ''' Automatic decimals for labels running from smallest to largest: enough to tell apart
    ''' values a tenth of the range apart.
    ''' </summary>
    Sub SetAutoDecimals(ByVal smallest As Double, ByVal largest As Double, ByRef format As ScatterPlots.NumberFormatType)
        Dim spacing As Double = (largest - smallest) / 10
        format.NumDecimals = If(spacing > 0, Math.Max(0, CInt(Math.Ceiling(-Math.Log10(spacing)))), 0)
    End Sub

#End Region

End Module
End Namespace
