Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace Reporting
''' <summary>
''' Axis setup of the plot renderers (slot, visibility, label names, tick label sizes), text
''' layouts and fill colors, and the drawing devices of the older plots (dendrogram, rose
''' statistics and study plots). Those plots draw on a device by handle in page units of twips
''' (1/1440 inch), with pens, brushes and fonts also held by handle; a finished device is saved as
''' a picture file.
''' </summary>
Module AxisDrawer

    Private Const Missing As Double = -1.7E+308
    Private Const TwipsPerPixel As Single = 15

#Region "Axes"

    ''' <summary>
    ''' Readies an axis for drawing in a slot (0 left, 1 right, 2 top, 3 bottom): its slot, and
    ''' text layouts for its title and tick labels where none are set.
    ''' </summary>
    Sub InitializeAxis(ByVal slot As Integer, ByRef axis As ScatterPlots.AxisParmsType)
        axis.Slot = slot
        If axis.Label.HortAlign Is Nothing Then axis.Label.Initialize()
        If axis.Ref.Label.HortAlign Is Nothing Then axis.Ref.Label.Initialize()
        If axis.Line.Group Is Nothing Then axis.Line.Defaults(FENBEFEN.Enums._ObjectNumType.One, FENBEFEN.Enums._LineDirection.Horizontal, 1, Color.Black)
    End Sub

    Sub PrepareAxis(ByVal slot As Integer, ByRef axis As ScatterPlots.AxisParmsType)
        InitializeAxis(slot, axis)
    End Sub

    ''' <summary>
    ''' The size of the largest tick label of an axis (Ref.LabWidth, Ref.LabHeight); widest gets
    ''' the widest label.
    ''' </summary>
    Sub MeasureAxis(ByRef axis As ScatterPlots.AxisParmsType, ByRef widest As String, ByRef g As Graphics)
        axis.Ref.LabWidth = 0
        axis.Ref.LabHeight = 0
        If axis.Ref.RefLab Is Nothing Then Exit Sub
        Dim label As ScatterPlots.TextLineStructure = CType(axis.Ref.Label.Clone, ScatterPlots.TextLineStructure)
        For i As Integer = 1 To Math.Min(axis.Ref.NMajor, axis.Ref.RefLab.Length - 1)
            label.Text = axis.Ref.RefLab(i)
            Dim width, height As Single
            PlotMath.MeasureText(label, width, height, g)
            If width > axis.Ref.LabWidth Then
                axis.Ref.LabWidth = width
                widest = label.Text
            End If
            axis.Ref.LabHeight = Math.Max(axis.Ref.LabHeight, height)
        Next
    End Sub

    Sub MeasureAxisLabels(ByRef axis As ScatterPlots.AxisParmsType, ByRef widest As String, ByRef g As Graphics)
        MeasureAxis(axis, widest, g)
    End Sub

    ''' <summary>The page layout of a pie chart before its layout: data area size and margins.</summary>
    Sub InitializePlot(ByRef chart As ScatterPlots.PieChartType)
        PlotMath.EnsureLayout(chart.Meta)
        If chart.PD.Margin Is Nothing OrElse chart.PD.Margin.Length < 4 Then chart.PD.Margin = {12, 30, 12, 12}
        If chart.PD.LogScale Is Nothing Then ReDim chart.PD.LogScale(1)
        If chart.PD.DataWidth <= 0 Then chart.PD.DataWidth = 500
        If chart.PD.DataHeight <= 0 Then chart.PD.DataHeight = 500
    End Sub

    ''' <summary>The page layout of a rose plot before its layout: data area size and margins.</summary>
    Sub InitializeRosePlot(ByRef plot As ScatterPlots.RosePlotType)
        PlotMath.EnsureLayout(plot.Meta)
        If plot.PD.Margin Is Nothing OrElse plot.PD.Margin.Length < 4 OrElse plot.PD.DataWidth <= 0 Then plot.PD.Margin = {12, 30, 12, 12}
        If plot.PD.DataWidth <= 0 Then plot.PD.DataWidth = 500
        If plot.PD.DataHeight <= 0 Then plot.PD.DataHeight = 500
    End Sub

    ''' <summary>
    ''' Which parts of an axis show: the first flag its line, the second its tick labels.
    ''' </summary>
    Sub SetAxisVisibility(ByVal lineActive As Integer, ByVal referenceActive As Integer, ByRef showLine As Double, ByRef showReference As Double)
        showLine = If(lineActive <> 0, 1, 0)
        showReference = If(referenceActive <> 0, 1, 0)
    End Sub

    ''' <summary>The name of a pair of axes: the first axis title given, else the second.</summary>
    Sub SetAxisLabel(ByRef positionLabel As String, ByVal firstTitle As String, ByVal secondTitle As String)
        positionLabel = If(Len(firstTitle) > 0, firstTitle, secondTitle)
    End Sub

    ''' <summary>Pixels of a font size in points, on a 96 dpi page.</summary>
    Function Points(ByVal size As Double) As Integer
        Return CInt(size * 96 / 72)
    End Function

    ''' <summary>Draws a line of a line set's first style (lineType tells its direction apart).</summary>
    Sub PlotLine(ByVal lineType As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal line As ScatterPlots.LineGroupsStructure, ByRef g As Graphics)
        If line.Group Is Nothing Then Exit Sub
        Dim bounds As New RectangleF(Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x2 - x1), Math.Abs(y2 - y1))
        Using pen As Pen = PlotShapeDrawer.LinePen(line.Group(0), bounds)
            g.DrawLine(pen, x1, y1, x2, y2)
        End Using
    End Sub

#End Region

#Region "Text layouts and colors"

    ''' <summary>Copies the layout of a text line (not its text, font or color) to another.</summary>
    Sub CopyTextLayout(ByVal source As ScatterPlots.TextLineStructure, ByRef target As ScatterPlots.TextLineStructure)
        If source.HortAlign Is Nothing Then Exit Sub
        Dim layout As ScatterPlots.TextLineStructure = CType(source.Clone, ScatterPlots.TextLineStructure)
        target.LayType = layout.LayType
        target.HortAlign = layout.HortAlign
        target.VertAlign = layout.VertAlign
        target.VertPosition = layout.VertPosition
        target.Rotation = layout.Rotation
        target.MarginAbove = layout.MarginAbove
        target.MarginBelow = layout.MarginBelow
    End Sub

    Sub TxtLayout(ByVal source As ScatterPlots.TextLineStructure, ByRef target As ScatterPlots.TextLineStructure)
        CopyTextLayout(source, target)
    End Sub

    ''' <summary>The color (ARGB) of a fill: its first color.</summary>
    Function FillStructureToArgb(ByVal fill As ScatterPlots.FillStructure) As Integer
        Return fill.Color
    End Function

    Function GetFillColor(ByVal fill As ScatterPlots.FillStructure) As Integer
        Return FillStructureToArgb(fill)
    End Function

#End Region

#Region "Devices"

    ''' <summary>A drawing surface of a device plot: its picture and graphics.</summary>
    Private NotInheritable Class Device
        Friend Picture As Bitmap
        Friend Canvas As Graphics
    End Class

    ''' <summary>Devices, pens, brushes, fonts and finished pictures by handle (index + 1).</summary>
    Private ReadOnly _handles As New List(Of Object)
    Private _current As Integer

    Private Function AddHandle(ByVal item As Object) As Integer
        _handles.Add(item)
        Return _handles.Count
    End Function

    Private Function HandleOf(Of T As Class)(ByVal handle As Double) As T
        Dim index As Integer = CInt(handle) - 1
        If index < 0 OrElse index >= _handles.Count Then Return Nothing
        Return TryCast(_handles(index), T)
    End Function

    Private Function Canvas(ByVal handle As Integer) As Graphics
        Dim target As Device = HandleOf(Of Device)(handle)
        If target Is Nothing Then target = HandleOf(Of Device)(_current)
        Return If(target Is Nothing, Nothing, target.Canvas)
    End Function

    Private Function Px(ByVal twips As Double) As Single
        Return CSng(twips / TwipsPerPixel)
    End Function

    ''' <summary>Starts a page of right by bottom twips (the report page when 0) as the current device.</summary>
    Sub BeginPage(ByVal flag As Integer, ByRef target As Integer, ByRef pageHandle As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal title As String)
        If right <= 0 Then right = If(ReportSettings.PageMargins.RightEdge > 0, ReportSettings.PageMargins.RightEdge, 12000)
        If bottom <= 0 Then bottom = If(ReportSettings.PageMargins.Bottom > 0, ReportSettings.PageMargins.Bottom, 10000)
        Dim page As New Device With {.Picture = New Bitmap(Math.Max(CInt(Px(right)), 1), Math.Max(CInt(Px(bottom)), 1))}
        page.Canvas = Graphics.FromImage(page.Picture)
        page.Canvas.SmoothingMode = SmoothingMode.AntiAlias
        page.Canvas.Clear(Color.White)
        target = AddHandle(page)
        pageHandle = target
        _current = target
    End Sub

    ''' <summary>
    ''' Opens a device plot on a new page of the report page size, laid out for its titles, and
    ''' makes pens and brushes for its group symbols.
    ''' </summary>
    Sub OpenPlot(ByRef target As Integer, ByRef plot As ScatterPlots.ScatterPlotType, ByRef symbols() As ScatterPlots.SymType, ByVal scaleFont As ScatterPlots.FontType, ByRef symbolCount As Integer, ByRef fontName As String)
        Dim pageHandle As Integer
        BeginPage(0, target, pageHandle, 0, 0, "")
        SetMargins(plot, Nothing)
        LoadSymbols(plot, symbols)
        symbolCount = If(symbols Is Nothing, 0, symbols.Length - 1)
        fontName = If(Len(scaleFont.FontName) > 0, scaleFont.FontName, ReportSettings.TextDefaults.FontName)
    End Sub

    ''' <summary>Opens a device plot and sizes its symbol text by the data point font.</summary>
    Sub CreateCanvas(ByRef target As Integer, ByRef plot As ScatterPlots.ScatterPlotType, ByRef symbols() As ScatterPlots.SymType, ByRef font As ScatterPlots.FontType, ByRef scaleValue As Integer, ByRef fontName As String)
        Dim count As Integer
        OpenPlot(target, plot, symbols, font, count, fontName)
        font.FontName = fontName
        font.Size = ReportSettings.TextDefaults.Size
        scaleValue = Points(font.Size) * CInt(TwipsPerPixel)
    End Sub

    ''' <summary>
    ''' Lays out the data area of a device plot on its page (in twips): room for the title above,
    ''' the axis labels left and below, and the legend at the right.
    ''' </summary>
    Sub SetMargins(ByRef plot As ScatterPlots.ScatterPlotType, ByVal subsets As ScatterPlots.SPSubsType)
        PlotMath.EnsureLayout(plot.Meta)
        Dim lineHeight As Integer = Points(ReportSettings.TextDefaults.Size) * CInt(TwipsPerPixel) * 3 \ 2
        plot.Meta.RightEdge = If(ReportSettings.PageMargins.RightEdge > 0, ReportSettings.PageMargins.RightEdge, 12000)
        plot.Meta.Bottom = If(ReportSettings.PageMargins.Bottom > 0, ReportSettings.PageMargins.Bottom, 10000)
        plot.Meta.AxisLoc(0) = lineHeight * 5
        plot.Meta.AxisLoc(1) = plot.Meta.RightEdge - lineHeight - If(plot.Meta.ShowLegend <> 0, Math.Max(plot.Meta.LegendLength, lineHeight * 6), 0)
        plot.Meta.AxisLoc(2) = lineHeight * 3
        plot.Meta.AxisLoc(3) = plot.Meta.Bottom - lineHeight * 3
        For slot As Integer = 0 To 3
            plot.Meta.AxisLineLoc(slot) = plot.Meta.AxisLoc(slot)
        Next
    End Sub

    ''' <summary>Counts one more group as having its symbol assigned for the legend.</summary>
    Sub AssignGroupSymbol(ByRef plot As ScatterPlots.ScatterPlotType)
        plot.Legend.NumGroups = Math.Min(plot.Legend.NumGroups + 1, Math.Max(plot.PD.NumGroups, 1))
    End Sub

    ''' <summary>
    ''' The symbols of the groups of a device plot: a color each, with pens and brushes made for
    ''' them on the device.
    ''' </summary>
    Sub LoadSymbols(ByRef plot As ScatterPlots.ScatterPlotType, ByRef symbols() As ScatterPlots.SymType)
        If symbols Is Nothing Then Exit Sub
        Dim colors() As Color = {Color.Blue, Color.Red, Color.Green, Color.DarkOrange, Color.Purple, Color.Teal, Color.Brown, Color.Black}
        For group As Integer = 1 To symbols.Length - 1
            With symbols(group)
                .PN.Color = colors((group - 1) Mod colors.Length).ToArgb
                .Brsh.Brush = .PN.Color
                If .Radius <= 0 Then .Radius = 60
                CreatePen(.PN)
                PlotMath.CreateBrush(.Brsh)
            End With
        Next
    End Sub

    Sub SetSymbols(ByRef plot As ScatterPlots.ScatterPlotType, ByRef symbols() As ScatterPlots.SymType)
        LoadSymbols(plot, symbols)
    End Sub

    ''' <summary>A font of a font setting, by handle.</summary>
    Sub CreateFont(ByVal font As ScatterPlots.FontType, ByRef handle As Integer)
        handle = AddHandle(PlotMath.TextFont(font))
    End Sub

    Sub SetFont(ByVal font As ScatterPlots.FontType, ByRef handle As Integer)
        CreateFont(font, handle)
    End Sub

    ''' <summary>A solid pen of a color (ARGB) and width in pixels, by handle; style 1 dashes it.</summary>
    Function CreatePenHandle(ByVal color As Integer, ByVal style As Integer, ByVal width As Integer) As Integer
        Dim pen As New Pen(Drawing.Color.FromArgb(color), Math.Max(width, 1))
        PlotWriter2.SetLineStyle(style, pen)
        Return AddHandle(pen)
    End Function

    ''' <summary>Makes the pen of a pen setting: its handle goes into Pen.</summary>
    Sub CreatePen(ByRef pen As ScatterPlots.PenType)
        pen.Pen = CreatePenHandle(pen.Color, 0, 1)
    End Sub

    ''' <summary>A brush of a color, by handle.</summary>
    Friend Function CreateBrushHandle(ByVal color As Integer) As Integer
        Return AddHandle(New SolidBrush(Drawing.Color.FromArgb(color)))
    End Function

    Sub DrawLine(ByVal target As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal pen As Double, ByVal color As Integer)
        Dim g As Graphics = Canvas(target)
        If g Is Nothing Then Exit Sub
        Dim drawingPen As Pen = HandleOf(Of Pen)(pen)
        If drawingPen Is Nothing Then
            Using fallback As New Pen(Drawing.Color.FromArgb(color))
                g.DrawLine(fallback, Px(x1), Px(y1), Px(x2), Px(y2))
            End Using
        Else
            g.DrawLine(drawingPen, Px(x1), Px(y1), Px(x2), Px(y2))
        End If
    End Sub

    ''' <summary>Draws the polygon through points 1 to count, filled with the brush when filled is not 0.</summary>
    Sub DrawPolygon(ByVal target As Integer, ByVal points() As ScatterPlots.PointApiType, ByVal count As Integer, ByVal filled As Integer, ByVal pen As Double, ByVal brush As Double)
        Dim g As Graphics = Canvas(target)
        If g Is Nothing OrElse points Is Nothing OrElse count < 2 Then Exit Sub
        Dim corners(Math.Min(count, points.Length - 1) - 1) As PointF
        For i As Integer = 0 To corners.Length - 1
            corners(i) = New PointF(Px(points(i + 1).X), Px(points(i + 1).Y))
        Next
        Dim fill As Brush = HandleOf(Of Brush)(brush)
        If filled <> 0 AndAlso fill IsNot Nothing Then g.FillPolygon(fill, corners)
        Dim outline As Pen = HandleOf(Of Pen)(pen)
        If outline IsNot Nothing Then g.DrawPolygon(outline, corners)
    End Sub

    ''' <summary>
    ''' Writes text at (x, y) turned angle degrees: hAlign 0 starts, 1 ends, 2 centres it at x;
    ''' vAlign 0 puts its top, 2 its bottom, 1 its middle at y.
    ''' </summary>
    Sub DrawText(ByVal target As Integer, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal color As Integer, ByVal angle As Integer, ByVal font As Integer, ByVal hAlign As Integer, ByVal vAlign As Integer)
        Dim g As Graphics = Canvas(target)
        If g Is Nothing OrElse Len(text) = 0 Then Exit Sub
        Dim textFont As Font = HandleOf(Of Font)(font)
        If textFont Is Nothing Then textFont = ReportSettings.OutputFont
        Dim size As SizeF = g.MeasureString(text, textFont)
        Dim left As Single = Px(x) - If(hAlign = 1, size.Width, If(hAlign = 2, size.Width / 2, 0))
        Dim top As Single = Px(y) - If(vAlign = 2, size.Height, If(vAlign = 1, size.Height / 2, 0))
        Using brush As New SolidBrush(Drawing.Color.FromArgb(color Or &HFF000000))
            Dim state As GraphicsState = g.Save()
            g.TranslateTransform(Px(x), Px(y))
            g.RotateTransform(-angle)
            g.DrawString(text, textFont, brush, left - Px(x), top - Px(y))
            g.Restore(state)
        End Using
    End Sub

    ''' <summary>Limits drawing on the device to the data area of a plot.</summary>
    Sub SetClip(ByVal target As Integer, ByVal plot As ScatterPlots.ScatterPlotType)
        Dim g As Graphics = Canvas(target)
        If g Is Nothing OrElse plot.Meta.AxisLoc Is Nothing Then Exit Sub
        g.SetClip(RectangleF.FromLTRB(Px(Math.Min(plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1))), Px(Math.Min(plot.Meta.AxisLoc(2), plot.Meta.AxisLoc(3))),
                                      Px(Math.Max(plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(1))), Px(Math.Max(plot.Meta.AxisLoc(2), plot.Meta.AxisLoc(3)))))
    End Sub

    ''' <summary>Lets drawing on the device reach the whole page again.</summary>
    Sub RestorePlotRegion(ByVal target As Integer, ByVal plot As ScatterPlots.ScatterPlotType)
        Dim g As Graphics = Canvas(target)
        If g IsNot Nothing Then g.ResetClip()
    End Sub

    Sub FinishPlot(ByVal target As Integer, ByVal plot As ScatterPlots.ScatterPlotType)
        RestorePlotRegion(target, plot)
        Dim g As Graphics = Canvas(target)
        If g IsNot Nothing Then g.Flush()
    End Sub

    ''' <summary>Frames the data area of a device plot.</summary>
    Sub DrawFrame(ByVal target As Integer, ByVal plot As ScatterPlots.ScatterPlotType)
        PlotMath.DrawFrame(target, plot)
    End Sub

    ''' <summary>
    ''' Draws the axes of a device plot along the bottom and left of its data area, with ticks and
    ''' labels at round steps of its X and Y ranges (PD.XMin to XMax, YMin to YMax).
    ''' </summary>
    Sub DrawAxes(ByVal target As Integer, ByRef plot As ScatterPlots.ScatterPlotType)
        Dim g As Graphics = Canvas(target)
        If g Is Nothing OrElse plot.Meta.AxisLoc Is Nothing Then Exit Sub
        Dim font As Integer
        CreateFont(plot.Axis(0).Ref.Label.Font, font)
        Dim tick As Integer = CInt(TwipsPerPixel) * 5
        Using pen As New Pen(Color.Black)
            g.DrawLine(pen, Px(plot.Meta.AxisLoc(0)), Px(plot.Meta.AxisLoc(3)), Px(plot.Meta.AxisLoc(1)), Px(plot.Meta.AxisLoc(3)))
            g.DrawLine(pen, Px(plot.Meta.AxisLoc(0)), Px(plot.Meta.AxisLoc(2)), Px(plot.Meta.AxisLoc(0)), Px(plot.Meta.AxisLoc(3)))
            For Each horizontal As Boolean In {True, False}
                Dim low As Double = If(horizontal, plot.PD.XMin, plot.PD.YMin)
                Dim high As Double = If(horizontal, plot.PD.XMax, plot.PD.YMax)
                If Not high > low Then Continue For
                Dim stepSize As Double = AxisUtil.NiceStep((high - low) / 5)
                Dim value As Double = Math.Ceiling(low / stepSize - 0.000000001) * stepSize
                Do While value <= high + stepSize * 0.000000001
                    If horizontal Then
                        Dim x As Integer = CInt((value - low) / (high - low) * (plot.Meta.AxisLoc(1) - plot.Meta.AxisLoc(0)) + plot.Meta.AxisLoc(0))
                        g.DrawLine(pen, Px(x), Px(plot.Meta.AxisLoc(3)), Px(x), Px(plot.Meta.AxisLoc(3) + tick))
                        DrawText(target, Format(value, "G6"), x, plot.Meta.AxisLoc(3) + tick, Color.Black.ToArgb, 0, font, 2, 0)
                    Else
                        Dim y As Integer = CInt((value - low) / (high - low) * (plot.Meta.AxisLoc(2) - plot.Meta.AxisLoc(3)) + plot.Meta.AxisLoc(3))
                        g.DrawLine(pen, Px(plot.Meta.AxisLoc(0) - tick), Px(y), Px(plot.Meta.AxisLoc(0)), Px(y))
                        DrawText(target, Format(value, "G6"), plot.Meta.AxisLoc(0) - tick, y, Color.Black.ToArgb, 0, font, 1, 1)
                    End If
                    value += stepSize
                Loop
            Next
        End Using
    End Sub

    ''' <summary>Writes the title above and the axis titles below and left of a device plot.</summary>
    Sub DrawAxisLabels(ByVal target As Integer, ByRef plot As ScatterPlots.ScatterPlotType)
        If plot.Meta.AxisLoc Is Nothing Then Exit Sub
        Dim font As Integer
        CreateFont(ReportSettings.TextDefaults, font)
        Dim lineHeight As Integer = Points(ReportSettings.TextDefaults.Size) * CInt(TwipsPerPixel) * 3 \ 2
        Dim middleX As Integer = (plot.Meta.AxisLoc(0) + plot.Meta.AxisLoc(1)) \ 2
        If plot.Labs.Title1 IsNot Nothing Then DrawText(target, plot.Labs.Title1(2).Text, middleX, plot.Meta.AxisLoc(2) - lineHeight, plot.Labs.Title1(2).Color, 0, font, 2, 2)
        If plot.Axis IsNot Nothing Then
            DrawText(target, plot.Axis(3).Label.Text, middleX, plot.Meta.AxisLoc(3) + lineHeight * 2, plot.Axis(3).Label.Color, 0, font, 2, 0)
            DrawText(target, plot.Axis(0).Label.Text, plot.Meta.AxisLoc(0) - lineHeight * 4, (plot.Meta.AxisLoc(2) + plot.Meta.AxisLoc(3)) \ 2, plot.Axis(0).Label.Color, 90, font, 2, 0)
        End If
    End Sub

    Sub DrawTitles(ByRef plot As ScatterPlots.ScatterPlotType, ByRef symbols() As ScatterPlots.SymType, ByVal scaleValue As Integer)
        DrawAxisLabels(_current, plot)
    End Sub

    ''' <summary>Writes the legend of the plot on the current device.</summary>
    Sub DrawLegend(ByRef plot As ScatterPlots.ScatterPlotType, ByRef symbols() As ScatterPlots.SymType, ByRef symbolCount As Integer)
        LegendDrawer.DrawLegend(_current, plot, symbols)
    End Sub

    ''' <summary>Ends a device plot: the picture of its page cut to right by bottom twips, by handle.</summary>
    Sub FinishImage(ByVal stage As Integer, ByVal target As Integer, ByRef imageHandle As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal fontName As String)
        Dim page As Device = HandleOf(Of Device)(target)
        If page Is Nothing Then Exit Sub
        page.Canvas.Flush()
        Dim width As Integer = Math.Min(Math.Max(CInt(Px(right)), 1), page.Picture.Width)
        Dim height As Integer = Math.Min(Math.Max(CInt(Px(bottom)), 1), page.Picture.Height)
        imageHandle = AddHandle(page.Picture.Clone(New Rectangle(0, 0, width, height), page.Picture.PixelFormat))
        page.Canvas.Dispose()
        page.Picture.Dispose()
        _handles(target - 1) = Nothing
    End Sub

    Sub ClosePlot(ByVal stage As Integer, ByVal target As Integer, ByRef imageHandle As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal fontName As String)
        FinishImage(stage, target, imageHandle, right, bottom, fontName)
    End Sub

    ''' <summary>Saves a finished picture as the report reads it (SaveMetaFile); sizeFlag 1 halves it.</summary>
    Sub SaveImage(ByVal imageHandle As Integer, ByVal fileName As String, ByVal sizeFlag As Integer)
        SaveMetaFile(imageHandle, fileName, sizeFlag)
    End Sub

    ''' <summary>
    ''' Saves a finished picture as the enhanced metafile the report reads (AxisUtil.CreateMetafile,
    ''' a blank picture where the platform records none); sizeFlag 1 halves it.
    ''' </summary>
    Sub SaveMetaFile(ByVal imageHandle As Integer, ByVal fileName As String, ByVal sizeFlag As Integer)
        Dim picture As Bitmap = HandleOf(Of Bitmap)(imageHandle)
        If picture Is Nothing Then Exit Sub
        Dim divisor As Integer = If(sizeFlag = 1, 2, 1)
        Using recorded As Metafile = AxisUtil.CreateMetafile(fileName)
            If recorded Is Nothing Then Exit Sub
            Using g As Graphics = Graphics.FromImage(recorded)
                g.DrawImage(picture, 0, 0, picture.Width \ divisor, picture.Height \ divisor)
            End Using
        End Using
    End Sub

    ''' <summary>Frees a finished picture.</summary>
    Sub ReleaseImage(ByVal imageHandle As Integer)
        Dim picture As Bitmap = HandleOf(Of Bitmap)(imageHandle)
        If picture Is Nothing Then Exit Sub
        picture.Dispose()
        _handles(imageHandle - 1) = Nothing
    End Sub

    Sub ReleaseMetaFile(ByVal imageHandle As Integer)
        ReleaseImage(imageHandle)
    End Sub

    ''' <summary>The graphics of a device, or of the current one.</summary>
    Friend Function DeviceCanvas(ByVal target As Integer) As Graphics
        Return Canvas(target)
    End Function

    Friend Function PenOf(ByVal handle As Double) As Pen
        Return HandleOf(Of Pen)(handle)
    End Function

    Friend Function BrushOf(ByVal handle As Double) As Brush
        Return HandleOf(Of Brush)(handle)
    End Function

    Friend Function Pixels(ByVal twips As Double) As Single
        Return Px(twips)
    End Function

#End Region

End Module
End Namespace
