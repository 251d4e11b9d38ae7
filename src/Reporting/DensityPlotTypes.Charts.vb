Imports System.Drawing.Drawing2D

Namespace Reporting
Partial Module DensityPlotTypes

    Private Const Missing As Double = -1.7E+308

#Region "Points"

    ''' <summary>
    ''' Appends a point of a control chart line: its value y and the two values y2 and y3 drawn
    ''' as lines of their own (limits, specifications), each left out where it is -1.7E+308. A
    ''' flagged point gets a symbol, a point breaking run rule runs gets the rule's number, label
    ''' names its place on the X axis and pointLabel is written beside it. The group's X and Y
    ''' ranges take in every value given.
    ''' </summary>
    Public Sub AddXbarPoints(ByVal x As Double, ByVal y As Double, ByVal y2 As Double, ByVal y3 As Double, ByVal flag As Boolean, ByRef group As ScatterPlots.LinePlotDataType, ByVal runs As Integer, ByVal label As String, ByVal pointLabel As String)
        If group.NumDataPoints = 0 Then
            group.XMinMax.Min = Double.MaxValue : group.XMinMax.Max = -Double.MaxValue
            group.YMinMax.Min = Double.MaxValue : group.YMinMax.Max = -Double.MaxValue
        End If
        PlotWriter.AddPoint(x, y, y2, y3, 0, group)
        For Each value As Double In {y2, y3}
            If value <> Missing Then group.YMinMax.Min = Math.Min(group.YMinMax.Min, value) : group.YMinMax.Max = Math.Max(group.YMinMax.Max, value)
        Next
        group.XMinMax.Min = Math.Min(group.XMinMax.Min, x) : group.XMinMax.Max = Math.Max(group.XMinMax.Max, x)
        With group.XYData(group.NumDataPoints)
            .Flag = flag
            .Runs = runs
            .Label = label
            .PointLabel = pointLabel
        End With
    End Sub

    ''' <summary>A point of value y; subLabel, when given, is a second line of its X axis label.</summary>
    Public Sub AddXbarPoints(ByVal x As Double, ByVal y As Double, ByVal flag As Boolean, ByRef group As ScatterPlots.LinePlotDataType, ByVal runs As Integer, ByVal label As String, ByVal subLabel As String, ByVal pointLabel As String)
        AddXbarPoints(x, y, Missing, Missing, flag, group, runs, If(Len(subLabel) = 0, label, label & vbCrLf & subLabel), pointLabel)
    End Sub

    Public Sub AddPlotPoint(ByVal x As Double, ByVal y As Double, ByVal y2 As Double, ByVal y3 As Double, ByVal flag As Boolean, ByRef group As ScatterPlots.LinePlotDataType, Optional ByVal runs As Integer = 0, Optional ByVal label As String = "")
        AddXbarPoints(x, y, y2, y3, flag, group, runs, label, "")
    End Sub

    ''' <summary>A point of a line without symbols or labels (data, centre, trend).</summary>
    Public Sub AddPlotPoint(ByVal x As Double, ByVal y As Double, ByRef group As ScatterPlots.LinePlotDataType)
        AddXbarPoints(x, y, Missing, Missing, False, group, 0, "", "")
    End Sub

    ''' <summary>A point of a pair of lines, lower and upper (limits, zones).</summary>
    Public Sub AddPlotPoint(ByVal x As Double, ByVal lower As Double, ByVal upper As Double, ByRef group As ScatterPlots.LinePlotDataType)
        AddXbarPoints(x, Missing, lower, upper, False, group, 0, "", "")
    End Sub

    ''' <summary>
    ''' A point of the two arms of a cusum chart, lower and upper, each flagged on its own when
    ''' it lies outside the decision interval.
    ''' </summary>
    Public Sub AddCusumPoints(ByVal x As Double, ByVal lower As Double, ByVal upper As Double, ByVal lowerFlag As Boolean, ByVal upperFlag As Boolean, ByRef group As ScatterPlots.LinePlotDataType, ByVal label As String, ByVal pointLabel As String)
        AddXbarPoints(x, Missing, lower, upper, False, group, 0, label, pointLabel)
        group.XYData(group.NumDataPoints).LowerFlag = lowerFlag
        group.XYData(group.NumDataPoints).UpperFlag = upperFlag
    End Sub

    Public Sub AddCusumPoint(ByVal x As Double, ByVal lower As Double, ByVal upper As Double, ByVal lowerFlag As Boolean, ByVal upperFlag As Boolean, ByRef group As ScatterPlots.LinePlotDataType, ByVal label As String)
        AddCusumPoints(x, lower, upper, lowerFlag, upperFlag, group, label, "")
    End Sub

#End Region

#Region "Chart"

    ''' <summary>
    ''' Writes a control chart of the lines(0 to 9), group 1 each, into a new metafile counted in
    ''' plotCount and named in names: 0 the data as dots, 1 the chart's statistic joined (flagged
    ''' points get a symbol, run rule numbers and point labels are written beside them), 2 the
    ''' centre, 3 the trend, 4 and 5 the primary and secondary limits, Start and the two slots
    ''' after it the zones, and 9 the target (Y) and specifications (Lower, Upper). Values per
    ''' point are drawn as steps, lines of two points straight. The X axis names its places by the
    ''' statistic's labels, starting after the first skipped points; with showBreaks set, the X
    ''' values in breaks get vertical lines (segment changes). The panel rows style and edit hold
    ''' the plot's settings string and whether the line plot window edits it first.
    ''' </summary>
    Public Sub RenderPlot(ByVal kind As PlotLineStyles, ByVal numPoints As Integer, ByRef lines() As QCPlotLineDataType, ByRef subst As ScatterPlots.LabelSubstitutesType, ByVal style As Integer, ByVal edit As Integer, ByRef plotCount As Integer, ByRef names() As String, ByVal showBreaks As Integer, ByVal breaks As String, ByRef rows() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm, ByVal skipped As Integer)
        Dim xMin As Double = Double.MaxValue, xMax As Double = -Double.MaxValue
        Dim yMin As Double = Double.MaxValue, yMax As Double = -Double.MaxValue
        For slot As Integer = 0 To lines.GetUpperBound(0)
            If lines(slot).Groups Is Nothing OrElse lines(slot).Groups.GetUpperBound(0) < 1 Then Continue For
            With lines(slot).Groups(1)
                If .NumDataPoints = 0 Then Continue For
                xMin = Math.Min(xMin, .XMinMax.Min) : xMax = Math.Max(xMax, .XMinMax.Max)
                If .YMinMax.Min <= .YMinMax.Max Then yMin = Math.Min(yMin, .YMinMax.Min) : yMax = Math.Max(yMax, .YMinMax.Max)
            End With
        Next
        If xMin > xMax OrElse yMin > yMax Then Exit Sub
        xMin = Math.Max(xMin, skipped + 1)
        xMax = Math.Max(xMax, xMin)

        Dim sp As New ScatterPlots.SpInParmsType
        sp.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        sp.PlotSubType = kind
        sp.EditInteractive = CInt(rows(edit).Values(0))
        sp.Labels = CType(subst.Clone, ScatterPlots.LabelSubstitutesType)
        sp.NumGroups = 1
        sp.NumRows = numPoints
        ReDim sp.GroupName(1)
        sp.XGridValues = If(showBreaks <> 0, breaks, "")
        PlotWriter2.AddMetaFile(sp, plotCount, names, "ControlChart")
        PlotWriter2.EditSettings(AppContext.ActiveDocument.LinePlotFrm, AppContext.ActiveDocument.LinePlotFrm.PlotSetup, sp, Nothing, rows(style).Values(0))

        Dim plot As ScatterPlots.ScatterPlotType = PlotWriter2.NewPlot(sp, xMin, xMax, yMin, yMax)
        NameXAxisPlaces(plot.Axis(3), lines(1).Groups(1))
        Dim symbols As ScatterPlots.SymbolGroupsStructure = LegendDrawer.GroupSymbols(2)
        Using metafile As Imaging.Metafile = AxisUtil.CreateMetafile(sp.MetaFileName)
            If metafile Is Nothing Then Exit Sub
            Using g As Graphics = Graphics.FromImage(metafile)
                PlotWriter2.DrawFrame(plot, 1, sp.GroupName, symbols, g)
                g.SetClip(Rectangle.FromLTRB(plot.Meta.AxisLoc(0), plot.Meta.AxisLoc(2), plot.Meta.AxisLoc(1) + 1, plot.Meta.AxisLoc(3) + 1))
                Dim toPoint As Func(Of Double, Double, PointF) = Function(x, y) New PointF(CSng(x * plot.Axis(3).Slope + plot.Axis(3).Intercept), CSng(y * plot.Axis(0).Slope + plot.Axis(0).Intercept))
                DrawBreaks(sp.XGridValues, toPoint, plot.Meta.AxisLoc(2), plot.Meta.AxisLoc(3), g)
                For slot As Integer = lines.GetUpperBound(0) To 0 Step -1
                    If lines(slot).Groups Is Nothing OrElse lines(slot).Groups.GetUpperBound(0) < 1 Then Continue For
                    DrawChartLine(slot, lines(slot).Groups(1), symbols, toPoint, g)
                Next
            End Using
        End Using
    End Sub

    ''' <summary>The tick labels of the X axis at the places the points carry labels for.</summary>
    Private Sub NameXAxisPlaces(ByRef axis As ScatterPlots.AxisParmsType, ByVal group As ScatterPlots.LinePlotDataType)
        For i As Integer = 1 To group.NumDataPoints
            For tick As Integer = 1 To axis.Ref.NMajor
                If axis.Ref.XMajor(tick) = group.XYData(i).X AndAlso Len(group.XYData(i).Label) > 0 Then axis.Ref.RefLab(tick) = group.XYData(i).Label
            Next
        Next
    End Sub

    ''' <summary>A dashed vertical line at each X value of the list.</summary>
    Private Sub DrawBreaks(ByVal list As String, ByVal toPoint As Func(Of Double, Double, PointF), ByVal top As Integer, ByVal bottom As Integer, ByRef g As Graphics)
        If Len(list) = 0 Then Exit Sub
        Using pen As New Pen(Color.Gray, 1) With {.DashStyle = DashStyle.Dash}
            For Each item As String In list.Split({" "c, ","c, ";"c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If Not IsNumeric(item) Then Continue For
                Dim x As Single = toPoint(CDbl(item), 0).X
                g.DrawLine(pen, x, top, x, bottom)
            Next
        End Using
    End Sub

    ''' <summary>Draws one line of a control chart in the look of its slot (see RenderPlot).</summary>
    Private Sub DrawChartLine(ByVal slot As Integer, ByVal group As ScatterPlots.LinePlotDataType, ByVal symbols As ScatterPlots.SymbolGroupsStructure, ByVal toPoint As Func(Of Double, Double, PointF), ByRef g As Graphics)
        Dim n As Integer = group.NumDataPoints
        If n = 0 Then Exit Sub
        Dim points() As ScatterPlots.LinePlotPointType = group.XYData
        If slot = 0 Then
            Using brush As New SolidBrush(Color.Gray)
                For i As Integer = 1 To n
                    If points(i).Y = Missing Then Continue For
                    Dim p As PointF = toPoint(points(i).X, points(i).Y)
                    g.FillEllipse(brush, p.X - 1.5F, p.Y - 1.5F, 3, 3)
                Next
            End Using
            Exit Sub
        End If
        Dim colors() As Color = {Color.Gray, Color.Blue, Color.Green, Color.DimGray, Color.Red, Color.Red, Color.LightGray, Color.LightGray, Color.LightGray, Color.Purple}
        Dim patterns() As DashStyle = {DashStyle.Solid, DashStyle.Solid, DashStyle.Solid, DashStyle.Dash, DashStyle.Solid, DashStyle.Dash, DashStyle.Dot, DashStyle.Dot, DashStyle.Dot, DashStyle.DashDot}
        Dim stepped As Boolean = slot <> 1 AndAlso n > 2
        Using pen As New Pen(colors(Math.Min(slot, 9)), If(slot = 1, 1.5F, 1)) With {.DashStyle = patterns(Math.Min(slot, 9))}
            For Each value As Func(Of ScatterPlots.LinePlotPointType, Double) In {Function(p As ScatterPlots.LinePlotPointType) p.Y, Function(p As ScatterPlots.LinePlotPointType) p.Lower, Function(p As ScatterPlots.LinePlotPointType) p.Upper}
                Dim path As New List(Of PointF)
                For i As Integer = 1 To n + 1
                    If i > n OrElse value(points(i)) = Missing Then
                        If path.Count > 1 Then g.DrawLines(pen, path.ToArray())
                        path.Clear()
                        Continue For
                    End If
                    If stepped Then
                        path.Add(toPoint(points(i).X - 0.5, value(points(i))))
                        path.Add(toPoint(points(i).X + 0.5, value(points(i))))
                    Else
                        path.Add(toPoint(points(i).X, value(points(i))))
                    End If
                Next
            Next
        End Using
        If slot <> 1 Then Exit Sub
        Dim flagged As ScatterPlots.SymbolStructure = PlotShapeDrawer.GroupSymbol(2, symbols)
        Dim text As ScatterPlots.TextLineStructure
        text.Initialize()
        For i As Integer = 1 To n
            With points(i)
                Dim values() As Double = {.Y, .Lower, .Upper}
                Dim flags() As Boolean = {.Flag, .LowerFlag, .UpperFlag}
                For k As Integer = 0 To 2
                    If Not flags(k) OrElse values(k) = Missing Then Continue For
                    Dim p As PointF = toPoint(.X, values(k))
                    PlotShapeDrawer.PlotSymbol(flagged, p.X, p.Y, g)
                Next
                If .Y = Missing Then Continue For
                Dim at As PointF = toPoint(.X, .Y)
                Dim width, height As Single
                If .Runs <> 0 Then
                    text.Text = Math.Abs(.Runs).ToString
                    PlotMath.MeasureText(text, width, height, g)
                    AxisUtil.DrawText(text, width, height, at.X - width / 2, at.Y - height - 4, 0, g)
                End If
                If Len(.PointLabel) > 0 Then
                    text.Text = .PointLabel
                    PlotMath.MeasureText(text, width, height, g)
                    AxisUtil.DrawText(text, width, height, at.X + 5, at.Y - height / 2, 0, g)
                End If
            End With
        Next
    End Sub

#End Region

End Module
End Namespace
