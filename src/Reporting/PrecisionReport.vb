Namespace Reporting
''' <summary>
''' The probability plots (340 normal, 341 Weibull, 342 uniform, 343 exponential, 344 gamma, 345
''' chi-square, 346 half-normal, 347 lognormal) and their comparison (348): for each variable the
''' ordered values against the quantiles of the distribution at their plotting positions, with
''' the least-squares line (ProbPlotBuilder.FitValues), drawn by the procedures' probability plot
''' (PlotRenderer.CreateProbPlot). The report is the table of the line and the correlation of the
''' plot (for the comparison, of each distribution, the straightest first), the table of the
''' points, and the plot.
''' </summary>
Friend NotInheritable Class PrecisionReport

    ' Panel cells: the variables, the plot's settings and its check box (edit the plot before it
    ' is drawn).
    Private Const VariablesCell As Integer = 1
    Private Const PlotCell As Integer = 2

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        Dim distributions() As Integer = If(procedureId = 348, Enumerable.Range(1, 8).ToArray(), {procedureId - 339})
        PlotTableReport.Run(Sub() Plots(distributions, settings, owner))
    End Sub

    Private Sub Plots(ByVal distributions() As Integer, ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = PlotTableReport.Variables(cells(VariablesCell).Values(0), 997236)
        If variables Is Nothing Then Exit Sub
        Dim report As New PlotTableReport()
        For v As Integer = 1 To variables.Length - 1
            Dim name As String = ColumnWriter.FormatFactor(variables(v), 0, 0)
            Dim values() As Double = Nothing
            Dim n As Integer = ProcedureSteps.ReadSample(variables(v).Var.VarNo, values)
            Dim fits As New List(Of KeyValuePair(Of Integer, ProbPlotBuilder.ProbPlotFit))
            For Each distribution As Integer In distributions
                fits.Add(New KeyValuePair(Of Integer, ProbPlotBuilder.ProbPlotFit)(distribution, ProbPlotBuilder.FitValues(values.Skip(1), distribution)))
            Next
            Dim lines As List(Of Object()) = fits.OrderByDescending(Function(f) f.Value.Correlation).Select(Function(f) New Object() {ProbPlotBuilder.DistributionNames(f.Key), f.Value.Count, If(f.Value.Shape > 0, CObj(f.Value.Shape), Nothing), f.Value.Intercept, f.Value.Slope, f.Value.Correlation}).ToList()
            report.WriteTable(name, "Probability plot", {"", "N", "Shape", "Intercept", "Slope", "Correlation"}, lines)
            If fits.Count = 1 Then
                Dim fit As ProbPlotBuilder.ProbPlotFit = fits(0).Value
                Dim logs As Boolean = fits(0).Key = 2 OrElse fits(0).Key = 8
                report.WriteTable(name, ProbPlotBuilder.DistributionNames(fits(0).Key), {"Rank", If(logs, "Log value", "Value"), "Position", "Quantile"}, Enumerable.Range(1, fit.Count).Select(Function(k) New Object() {k, fit.Values(k), fit.Positions(k), fit.Quantiles(k)}).ToList())
            End If
            If n = 0 Then Continue For
            Dim plotCount As Integer = 0
            Dim fileNames() As String = Nothing
            For Each fit As KeyValuePair(Of Integer, ProbPlotBuilder.ProbPlotFit) In fits
                cells(PlotCell).ProbPlotType = fit.Key
                PlotRenderer.CreateProbPlot(cells(PlotCell), cells(PlotCell + 1), 0, plotCount, fileNames, n, values, name, panel, fit.Key, If(fit.Key = 6, fit.Value.Shape / 2, fit.Value.Shape))
            Next
            report.WritePictures(name, plotCount, fileNames)
        Next
        report.Finish(panel)
    End Sub

End Class
End Namespace
