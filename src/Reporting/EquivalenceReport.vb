Namespace Reporting
''' <summary>
''' The pie chart procedure (89): a slice for each value of the category variable, sized by the
''' number of its rows or the sum of their counts; the report is the table of the slices' counts
''' and percents and the chart PieChartRenderer.GeneratePieChart draws.
''' </summary>
Friend NotInheritable Class EquivalenceReport

    ' Panel cells: the category variable, the count variable, the chart's settings and its check box.
    Private Const CategoryCell As Integer = 1
    Private Const CountCell As Integer = 2
    Private Const PlotCell As Integer = 3

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Chart(settings, owner))
    End Sub

    Private Sub Chart(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        If PlotTableReport.Variables(cells(CategoryCell).Values(0), 997236) Is Nothing Then Exit Sub
        Dim categories As New PlotGroups(cells(CategoryCell).Values(0))
        Dim counts() As Double = PlotGroups.CategoryCounts(categories, cells(CountCell).Values(0))
        Dim total As Double = counts.Sum()
        Dim pie As ScatterPlots.PieChartInType
        pie.SPL.Labels.T = categories.Title
        pie.SPL.NumGroups = categories.Count
        pie.SPL.NumRows = categories.Count
        pie.SPL.GroupName = categories.Names()
        pie.SPL.EditInteractive = CInt(cells(PlotCell + 1).Values(0))
        ReDim pie.XYData(categories.Count)
        Dim table As New List(Of Object())
        For group As Integer = 1 To categories.Count
            pie.XYData(group).Group = group
            pie.XYData(group).X = group
            pie.XYData(group).Y = counts(group)
            table.Add({pie.SPL.GroupName(group), counts(group), 100 * counts(group) / total})
        Next
        Dim report As New PlotTableReport()
        report.WriteTable(categories.Title, "", {"", "Count", "Percent"}, table)
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        Dim settings As String = CStr(cells(PlotCell).Values(0))
        PlotWriter2.AddMetaFile(pie.SPL, plotCount, fileNames, "PieChart")
        PlotWriter2.EditSettings(AppContext.ActiveDocument.ProfilePlotFrm, AppContext.ActiveDocument.ProfilePlotFrm.PlotSetup, pie.SPL, pie.XYData, settings)
        cells(PlotCell).Values(0) = settings
        Dim chart As ScatterPlots.PieChartType
        ReDim chart.Axis(3), chart.GridLine1(1), chart.GridLine2(1)
        PieChartRenderer.InitializePlotMargins(chart.PD)
        chart.Labs.Reset()
        chart.Legend.Reset()
        chart.NumOrder = 8
        chart.Order = Enumerable.Range(0, 9).ToArray()
        PieChartRenderer.GeneratePieChart(pie, chart, New System.ComponentModel.BackgroundWorker)
        report.WritePictures(categories.Title, plotCount, fileNames)
        report.Finish(panel)
    End Sub

End Class
End Namespace
