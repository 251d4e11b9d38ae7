Namespace Reporting
''' <summary>
''' The lag plot procedure (333): for each variable, its values in row order plotted against the
''' values lag rows before them, for the lags 1 to the number given; the report is the table of
''' each lag's pairs and autocorrelation, sum((x(t) - mean)(x(t - lag) - mean)) / sum((x(t) -
''' mean)^2), and the lag plots (the scatter plot writer, plot kind LagPlot).
''' </summary>
Friend NotInheritable Class ProportionColumnReport

    ' Panel cells: the variables, the number of lags, the plots' settings and their check box.
    Private Const VariablesCell As Integer = 1
    Private Const LagsCell As Integer = 2
    Private Const PlotCell As Integer = 3

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() LagPlots(settings, owner))
    End Sub

    Private Sub LagPlots(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = PlotTableReport.Variables(cells(VariablesCell).Values(0), 997236)
        If variables Is Nothing Then Exit Sub
        Dim lags As Integer = Math.Max(1, CInt(MathHelper.ReadDouble(cells(LagsCell).Values(0))))
        Dim settings As String = CStr(cells(PlotCell).Values(0))
        Dim report As New PlotTableReport()
        For v As Integer = 1 To variables.Length - 1
            Dim name As String = ColumnWriter.FormatFactor(variables(v), 0, 0)
            Dim series As New List(Of Double)
            For row As Integer = 1 To CellWriter.GetCount()
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                Dim value As Double? = PlotGroups.ValueAt(variables(v), row)
                If value IsNot Nothing Then series.Add(value.Value)
            Next
            Dim mean As Double = If(series.Count > 0, series.Average(), 0)
            Dim spread As Double = series.Sum(Function(x) (x - mean) ^ 2)
            Dim table As New List(Of Object())
            Dim plotCount As Integer = 0
            Dim fileNames() As String = Nothing
            For lag As Integer = 1 To Math.Min(lags, series.Count - 1)
                Dim products As Double = 0
                Dim points(series.Count - lag) As ScatterPlots.PlotArrayType
                For t As Integer = lag To series.Count - 1
                    products += (series(t) - mean) * (series(t - lag) - mean)
                    points(t - lag + 1) = New ScatterPlots.PlotArrayType With {.X = series(t - lag), .Y = series(t), .Group = 1, .F = 1, .W = 1}
                Next
                table.Add({lag, series.Count - lag, If(spread > 0, products / spread, Missing)})
                Dim sp As ScatterPlots.SpInParmsType = Nothing
                sp.Labels.T = name
                sp.Labels.X = name & " (t - " & lag & ")"
                sp.Labels.Y = name
                sp.NumGroups = 1
                sp.GroupName = {"", ""}
                sp.NumRows = series.Count - lag
                sp.PlotSubType = FENBEFEN.Enums._PlotSubType.LagPlot
                sp.EditInteractive = CInt(cells(PlotCell + 1).Values(0))
                PlotWriter2.WritePlot(sp, points, plotCount, fileNames, settings, panel)
            Next
            report.WriteTable(name, "", {"Lag", "Pairs", "Autocorrelation"}, table)
            report.WritePictures(name, plotCount, fileNames)
        Next
        cells(PlotCell).Values(0) = settings
        report.Finish(panel)
    End Sub

    Private Const Missing As Double = -1.7E+308

End Class
End Namespace
