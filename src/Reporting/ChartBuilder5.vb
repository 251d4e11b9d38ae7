Namespace Reporting
''' <summary>
''' The Pareto chart procedure (63): the values of the category variable in descending order of
''' their number of rows (or sum of counts), a bar each, with the line of their cumulative count;
''' the report is the table of counts, percents and cumulative percents and the chart.
''' </summary>
Friend NotInheritable Class ChartBuilder5

    ' Panel cells: the category variable, the count variable, the chart's settings and its check box.
    Private Const CategoryCell As Integer = 1
    Private Const CountCell As Integer = 2
    Private Const PlotCell As Integer = 3

    Friend Sub RenderReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Chart(settings, owner))
    End Sub

    Private Sub Chart(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        If PlotTableReport.Variables(cells(CategoryCell).Values(0), 997236) Is Nothing Then Exit Sub
        Dim categories As New PlotGroups(cells(CategoryCell).Values(0))
        Dim counts() As Double = PlotGroups.CategoryCounts(categories, cells(CountCell).Values(0))
        Dim total As Double = counts.Sum()
        ' Descending counts; equal counts keep the categories' order.
        Dim order() As Integer = Enumerable.Range(1, categories.Count).OrderByDescending(Function(g) counts(g)).ToArray()
        Dim table As New List(Of Object())
        Dim heights As New List(Of Double())
        Dim cumulative As Double
        Dim sp As ScatterPlots.SpInParmsType
        sp.Labels.T = categories.Title
        sp.NumGroups = 2
        sp.GroupName = {"", "Count", "Cumulative"}
        sp.EditInteractive = CInt(cells(PlotCell + 1).Values(0))
        For Each group As Integer In order
            cumulative += counts(group)
            table.Add({categories.Name(group), counts(group), 100 * counts(group) / total, 100 * cumulative / total})
            heights.Add({0, counts(group), cumulative})
        Next
        Dim report As New PlotTableReport()
        report.WriteTable(categories.Title, "", {"", "Count", "Percent", "Cumulative percent"}, table)
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        Dim settings As String = CStr(cells(PlotCell).Values(0))
        PlotWriter2.AddMetaFile(sp, plotCount, fileNames, "ParetoChart")
        PlotWriter2.EditSettings(AppContext.ActiveDocument.ParetoFrm, AppContext.ActiveDocument.ParetoFrm.ChartSetup, sp, Nothing, settings)
        cells(PlotCell).Values(0) = settings
        BoxPlotExporter.DrawChart(sp, categories.Count, heights, 2)
        report.WritePictures(categories.Title, plotCount, fileNames)
        report.Finish(panel)
    End Sub

End Class
End Namespace
