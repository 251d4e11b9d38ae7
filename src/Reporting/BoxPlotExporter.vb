Imports FENBEFEN.Enums

Namespace Reporting
''' <summary>
''' The bar charts (form option One) and line plots (Two): of the means of each group's values
''' (form ANOVA_Summarized aside: 87 and 118), one series a variable, or of the values typed in each
''' row (109 and 119), one series a column. The report is the table of the bars' heights and the
''' chart, bars side by side in each category (BoxPlotRendering.ComputeGroupBarPositions) or a line
''' a series.
''' </summary>
Friend NotInheritable Class BoxPlotExporter

    ' Panel cells: the variables, the group (or row label) variable, the chart's settings and its
    ' check box (edit the chart before it is drawn).
    Private Const VariablesCell As Integer = 1
    Private Const GroupCell As Integer = 2
    Private Const PlotCell As Integer = 6
    Private Const Missing As Double = -1.7E+308

    Friend Sub BuildBoxPlot(ByVal formType As _FormType, ByVal formOption As ReportWriter4.FormOption, ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Chart(formType = _FormType.ANOVA_Summarized, formOption = ReportWriter4.FormOption.Two, False, settings, owner))
    End Sub

    ''' <summary>
    ''' The table and the chart of variables 1 to count (see the class); a 3D chart (threeD) draws
    ''' the series one behind another (Plot3D.DrawBars).
    ''' </summary>
    Friend Sub Chart(ByVal summarized As Boolean, ByVal lines As Boolean, ByVal threeD As Boolean, ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = PlotTableReport.Variables(cells(VariablesCell).Values(0), 997236)
        If variables Is Nothing Then Exit Sub
        Dim count As Integer = variables.Length - 1
        Dim groups As New PlotGroups(cells(GroupCell).Values(0))
        Dim variableNames() As String = Enumerable.Range(0, count + 1).Select(Function(v) If(v = 0, "", ColumnWriter.FormatFactor(variables(v), 0, 0))).ToArray()
        Dim categories As New List(Of String) From {""}
        Dim series() As String = variableNames
        Dim values As New List(Of Double())
        Dim table As New List(Of Object())
        Dim heads() As String
        If summarized Then
            ' A category a row, its bars the values of the variables.
            heads = {"", "", "Value"}
            For row As Integer = 1 To CellWriter.GetCount()
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                Dim group As Integer = groups.GroupOf(row)
                categories.Add(If(group > 0, groups.Name(group), CStr(row)))
                Dim heights(count) As Double
                For v As Integer = 1 To count
                    heights(v) = If(PlotGroups.ValueAt(variables(v), row), Missing)
                    If heights(v) <> Missing Then table.Add({categories.Last(), variableNames(v), heights(v)})
                Next
                values.Add(heights)
            Next
        Else
            ' The mean of each group's values (of each variable, without groups), with its count,
            ' standard deviation and standard error.
            heads = {"", "", "N", "Mean", "SD", "SE"}
            categories.AddRange(If(groups.Given, groups.Names().Skip(1), variableNames.Skip(1)))
            If Not groups.Given Then series = {"", ""}
            For c As Integer = 1 To categories.Count - 1
                values.Add(Enumerable.Repeat(Missing, series.Length).ToArray())
            Next
            For v As Integer = 1 To count
                Dim byCategory(categories.Count - 1) As List(Of Double)
                For row As Integer = 1 To CellWriter.GetCount()
                    If Not FilterEngine.IsRowAllowed(row) Then Continue For
                    Dim value As Double? = PlotGroups.ValueAt(variables(v), row)
                    Dim c As Integer = If(groups.Given, groups.GroupOf(row), v)
                    If value Is Nothing OrElse c = 0 Then Continue For
                    If byCategory(c) Is Nothing Then byCategory(c) = New List(Of Double)
                    byCategory(c).Add(value.Value)
                Next
                For c As Integer = 1 To categories.Count - 1
                    If byCategory(c) Is Nothing Then Continue For
                    Dim n As Integer = byCategory(c).Count, mean As Double = byCategory(c).Average()
                    Dim sd As Double = If(n > 1, Math.Sqrt(byCategory(c).Sum(Function(x) (x - mean) ^ 2) / (n - 1)), Missing)
                    values(c - 1)(If(groups.Given, v, 1)) = mean
                    table.Add({categories(c), If(groups.Given, variableNames(v), ""), n, mean, sd, If(n > 1, sd / Math.Sqrt(n), Missing)})
                Next
            Next
        End If

        Dim sp As ScatterPlots.SpInParmsType
        sp.Labels.T = String.Join(", ", variableNames.Skip(1))
        sp.Labels.X = groups.Title
        sp.NumGroups = series.Length - 1
        sp.GroupName = series
        sp.EditInteractive = CInt(cells(PlotCell + 1).Values(0))
        Dim report As New PlotTableReport()
        report.WriteTable(sp.Labels.T, groups.Title, heads, table)
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        Dim settings As String = CStr(cells(PlotCell).Values(0))
        PlotWriter2.AddMetaFile(sp, plotCount, fileNames, "BarChart")
        If threeD Then
            PlotWriter2.EditSettings(AppContext.ActiveDocument.BarChart3DFrm, AppContext.ActiveDocument.BarChart3DFrm.Chart3DSetup, sp, Nothing, settings)
            Plot3D.DrawBars(sp, categories.Count - 1, values, lines)
        Else
            PlotWriter2.EditSettings(AppContext.ActiveDocument.BarChartFrm, AppContext.ActiveDocument.BarChartFrm.ChartSetup, sp, Nothing, settings)
            DrawChart(sp, categories.Count - 1, values, If(lines, 1, sp.NumGroups + 1))
        End If
        cells(PlotCell).Values(0) = settings
        report.WritePictures(sp.Labels.T, plotCount, fileNames)
        report.Finish(panel)
    End Sub

    ''' <summary>
    ''' Draws categories 1 to numCategories along the bottom axis, each with a bar of every series
    ''' (heights(category - 1)(series), missing ones left out) from 0; series from firstLine on are
    ''' lines through their heights instead.
    ''' </summary>
    Friend Shared Sub DrawChart(ByVal sp As ScatterPlots.SpInParmsType, ByVal numCategories As Integer, ByVal heights As List(Of Double()), ByVal firstLine As Integer)
        Dim shown As IEnumerable(Of Double) = heights.SelectMany(Function(h) h.Skip(1)).Where(Function(h) h <> Missing)
        Dim plot As ScatterPlots.ScatterPlotType = PlotWriter2.NewPlot(sp, 0.5, numCategories + 0.5, Math.Min(0, If(shown.Any(), shown.Min(), 0)), Math.Max(0, If(shown.Any(), shown.Max(), 1)))
        Dim symbols As ScatterPlots.SymbolGroupsStructure = LegendDrawer.GroupSymbols(sp.NumGroups)
        Using metafile As Imaging.Metafile = AxisUtil.CreateMetafile(sp.MetaFileName)
            If metafile Is Nothing Then Exit Sub
            Using g As Graphics = Graphics.FromImage(metafile)
                PlotWriter2.DrawFrame(plot, sp.NumGroups, sp.GroupName, symbols, g)
                Dim xAxis As ScatterPlots.AxisParmsType = plot.Axis(3), yAxis As ScatterPlots.AxisParmsType = plot.Axis(0)
                Dim baseline As Integer = CInt(yAxis.Intercept)
                For s As Integer = 1 To sp.NumGroups
                    Dim points As New List(Of PointF)
                    Using fill As New SolidBrush(Color.FromArgb(symbols.Group(s).Fill.Color)), pen As New Pen(Color.FromArgb(symbols.Group(s).Fill.Color), 1.5F)
                        For c As Integer = 1 To numCategories
                            If heights(c - 1)(s) = Missing Then Continue For
                            Dim x1, x2, center As Integer
                            BoxPlotRendering.ComputeGroupBarPositions(CInt((c - 0.5) * xAxis.Slope + xAxis.Intercept), CInt((c + 0.5) * xAxis.Slope + xAxis.Intercept), 0, sp.NumGroups, s, 80, 20, x1, x2, center)
                            Dim top As Integer = CInt(heights(c - 1)(s) * yAxis.Slope + yAxis.Intercept)
                            If s >= firstLine Then
                                points.Add(New PointF(center, top))
                                PlotShapeDrawer.PlotSymbol(symbols.Group(s), center, top, g)
                            Else
                                g.FillRectangle(fill, Math.Min(x1, x2), Math.Min(top, baseline), Math.Abs(x2 - x1), Math.Abs(baseline - top))
                                g.DrawRectangle(Pens.Black, Math.Min(x1, x2), Math.Min(top, baseline), Math.Abs(x2 - x1), Math.Abs(baseline - top))
                            End If
                        Next
                        If points.Count > 1 Then g.DrawLines(pen, points.ToArray())
                    End Using
                Next
                PlotWriter2.DrawGroupLegend(plot, sp.GroupName, symbols, g)
            End Using
        End Using
    End Sub

End Class
End Namespace
