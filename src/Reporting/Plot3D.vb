Imports System.Drawing.Drawing2D

Namespace Reporting
''' <summary>
''' Stand-in for the 3D chart renderer, which this program lacks: the 3D scatter, surface, bar
''' and line charts drawn plainly in an oblique view of a box into the plot's metafile, X across,
''' Y into the depth and Z up, with the box's back walls, each axis's range at its ends, the axis
''' titles (sp.Labels.X, Y, Z), the title (Labels.T) and the names of the groups (sp.GroupName)
''' in the colors of the scatter plot writer's group symbols.
''' </summary>
Module Plot3D

    Private Const Missing As Double = -1.7E+308

    ''' <summary>The box spanning the ranges of X, Y and Z (axes 0, 1, 2) and its oblique view.</summary>
    Private Class View
        Friend ReadOnly Low() As Double = {Double.MaxValue, Double.MaxValue, Double.MaxValue}
        Friend ReadOnly High() As Double = {Double.MinValue, Double.MinValue, Double.MinValue}

        ''' <summary>Widens the ranges to take in a point.</summary>
        Sub Include(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Dim point() As Double = {x, y, z}
            For axis As Integer = 0 To 2
                Low(axis) = Math.Min(Low(axis), point(axis))
                High(axis) = Math.Max(High(axis), point(axis))
            Next
        End Sub

        ''' <summary>Where a point of the box shows.</summary>
        Function Point(ByVal x As Double, ByVal y As Double, ByVal z As Double) As PointF
            Return New PointF(CSng(80 + 320 * Scale(0, x) + 130 * Scale(1, y)), CSng(420 - 250 * Scale(2, z) - 110 * Scale(1, y)))
        End Function

        Private Function Scale(ByVal axis As Integer, ByVal value As Double) As Double
            Return If(High(axis) > Low(axis), (value - Low(axis)) / (High(axis) - Low(axis)), 0.5)
        End Function
    End Class

    ''' <summary>Points (X, Y, Z, group), a symbol in the color of its group.</summary>
    Friend Sub DrawScatter(ByVal sp As ScatterPlots.SpInParmsType, ByVal points As List(Of Double()))
        Dim view As New View
        points.ForEach(Sub(p) view.Include(p(0), p(1), p(2)))
        Dim symbols As ScatterPlots.SymbolGroupsStructure = LegendDrawer.GroupSymbols(Math.Max(sp.NumGroups, 1))
        Draw(sp, view, Sub(g)
                           For Each p As Double() In points
                               Dim floor As PointF = view.Point(p(0), p(1), view.Low(2)), top As PointF = view.Point(p(0), p(1), p(2))
                               g.DrawLine(Pens.LightGray, floor, top)
                               PlotShapeDrawer.PlotSymbol(symbols.Group(CInt(p(3))), top.X, top.Y, g)
                           Next
                       End Sub)
    End Sub

    ''' <summary>
    ''' A surface through points (X, Y, Z) on a grid: each point joined to the next point of its X
    ''' along Y and of its Y along X.
    ''' </summary>
    Friend Sub DrawSurface(ByVal sp As ScatterPlots.SpInParmsType, ByVal points As List(Of Double()))
        Dim view As New View
        points.ForEach(Sub(p) view.Include(p(0), p(1), p(2)))
        Draw(sp, view, Sub(g)
                           Using pen As New Pen(Color.Blue, 1)
                               For Each along As Integer In {0, 1}
                                   For Each line In points.GroupBy(Function(p) p(1 - along))
                                       Dim shown() As PointF = line.OrderBy(Function(p) p(along)).Select(Function(p) view.Point(p(0), p(1), p(2))).ToArray()
                                       If shown.Length > 1 Then g.DrawLines(pen, shown)
                                   Next
                               Next
                           End Using
                       End Sub)
    End Sub

    ''' <summary>
    ''' Categories 1 to numCategories across and the series 1 to sp.NumGroups into the depth, each
    ''' series with a bar from 0 to its height in every category (heights(category - 1)(series),
    ''' missing ones left out), or a line through its heights.
    ''' </summary>
    Friend Sub DrawBars(ByVal sp As ScatterPlots.SpInParmsType, ByVal numCategories As Integer, ByVal heights As List(Of Double()), ByVal lines As Boolean)
        Dim view As New View
        view.Include(0.5, 0.5, 0)
        view.Include(numCategories + 0.5, Math.Max(sp.NumGroups, 1) + 0.5, 0)
        For Each h As Double In heights.SelectMany(Function(row) row.Skip(1)).Where(Function(v) v <> Missing)
            view.Include(1, 1, h)
        Next
        Dim symbols As ScatterPlots.SymbolGroupsStructure = LegendDrawer.GroupSymbols(Math.Max(sp.NumGroups, 1))
        Draw(sp, view, Sub(g)
                           For s As Integer = sp.NumGroups To 1 Step -1
                               Dim color As Color = Color.FromArgb(symbols.Group(s).Fill.Color)
                               Dim points As New List(Of PointF)
                               For c As Integer = 1 To numCategories
                                   Dim h As Double = heights(c - 1)(s)
                                   If h = Missing Then Continue For
                                   If lines Then
                                       points.Add(view.Point(c, s, h))
                                   Else
                                       DrawBar(g, view, c - 0.3, c + 0.3, s - 0.3, s + 0.3, 0, h, color)
                                   End If
                               Next
                               If points.Count > 1 Then
                                   Using pen As New Pen(color, 2)
                                       g.DrawLines(pen, points.ToArray())
                                   End Using
                               End If
                           Next
                       End Sub)
    End Sub

    ''' <summary>A box from x1 to x2, y1 to y2 and z1 to z2: its front, top and right faces.</summary>
    Private Sub DrawBar(ByVal g As Graphics, ByVal view As View, ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double, ByVal z1 As Double, ByVal z2 As Double, ByVal color As Color)
        Dim faces()() As PointF = {
            New PointF() {view.Point(x1, y1, z1), view.Point(x2, y1, z1), view.Point(x2, y1, z2), view.Point(x1, y1, z2)},
            New PointF() {view.Point(x1, y1, z2), view.Point(x2, y1, z2), view.Point(x2, y2, z2), view.Point(x1, y2, z2)},
            New PointF() {view.Point(x2, y1, z1), view.Point(x2, y2, z1), view.Point(x2, y2, z2), view.Point(x2, y1, z2)}}
        For face As Integer = 0 To 2
            Using fill As New SolidBrush(ControlPaint.Dark(color, face * 0.2F))
                g.FillPolygon(fill, faces(face))
            End Using
            g.DrawPolygon(Pens.Black, faces(face))
        Next
    End Sub

    ''' <summary>
    ''' Draws the box's back walls and titles, then what content draws, then the names of the
    ''' groups, into sp.MetaFileName.
    ''' </summary>
    Private Sub Draw(ByVal sp As ScatterPlots.SpInParmsType, ByVal view As View, ByVal content As Action(Of Graphics))
        If view.Low(0) > view.High(0) Then view.Include(0, 0, 0)
        Using metafile As Imaging.Metafile = AxisUtil.CreateMetafile(sp.MetaFileName)
            If metafile Is Nothing Then Exit Sub
            Using g As Graphics = Graphics.FromImage(metafile), font As New Font("Arial", 9)
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.TextRenderingHint = ReportSettings.OutputTextRenderingHint
                g.FillRectangle(Brushes.White, 0, 0, 640, 480)
                Dim low() As Double = view.Low, high() As Double = view.High
                g.DrawPolygon(Pens.Gray, {view.Point(low(0), low(1), low(2)), view.Point(high(0), low(1), low(2)), view.Point(high(0), high(1), low(2)), view.Point(low(0), high(1), low(2))})
                g.DrawPolygon(Pens.Gray, {view.Point(low(0), high(1), low(2)), view.Point(high(0), high(1), low(2)), view.Point(high(0), high(1), high(2)), view.Point(low(0), high(1), high(2))})
                g.DrawLine(Pens.Gray, view.Point(low(0), low(1), low(2)), view.Point(low(0), low(1), high(2)))
                g.DrawLine(Pens.Gray, view.Point(low(0), low(1), high(2)), view.Point(low(0), high(1), high(2)))
                Dim titles() As String = {sp.Labels.X, sp.Labels.Y, sp.Labels.Z}
                Dim ends()() As PointF = {
                    New PointF() {view.Point(low(0), low(1), low(2)), view.Point(high(0), low(1), low(2))},
                    New PointF() {view.Point(high(0), low(1), low(2)), view.Point(high(0), high(1), low(2))},
                    New PointF() {view.Point(low(0), low(1), low(2)), view.Point(low(0), low(1), high(2))}}
                For axis As Integer = 0 To 2
                    Dim offset As New SizeF(If(axis = 2, -60, 4), If(axis = 2, -6, 6))
                    g.DrawString(Format(low(axis)), font, Brushes.Black, ends(axis)(0) + offset)
                    g.DrawString(Format(high(axis)), font, Brushes.Black, ends(axis)(1) + offset)
                    Dim middle As New PointF((ends(axis)(0).X + ends(axis)(1).X) / 2, (ends(axis)(0).Y + ends(axis)(1).Y) / 2)
                    g.DrawString(titles(axis), font, Brushes.Black, middle + New SizeF(If(axis = 2, -70, 10), If(axis = 2, 0, 18)))
                Next
                g.DrawString(sp.Labels.T, font, Brushes.Black, 80, 20)
                content(g)
                Dim symbols As ScatterPlots.SymbolGroupsStructure = LegendDrawer.GroupSymbols(Math.Max(sp.NumGroups, 1))
                For group As Integer = 1 To If(sp.NumGroups > 1, sp.NumGroups, 0)
                    Using fill As New SolidBrush(Color.FromArgb(symbols.Group(group).Fill.Color))
                        g.FillRectangle(fill, 560, 20 + 16 * group, 10, 10)
                    End Using
                    g.DrawString(sp.GroupName(group), font, Brushes.Black, 574, 17 + 16 * group)
                Next
            End Using
        End Using
    End Sub

End Module
End Namespace
