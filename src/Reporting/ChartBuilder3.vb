Namespace Reporting
''' <summary>
''' Procedure 38: the classical multiplicative decomposition of a series (cell 1; base-10 logs
''' with cell 2, missing values filled as the list of cell 30 chooses) with the season length of
''' cell 5, from the period of cell 6 in the year of cell 7: the centred moving average of one
''' season (its two ends at half weight for an even length), the seasonal indices (the mean
''' ratio of the data to that average in each period, scaled to average 1), the trend (the
''' least-squares line of the seasonally adjusted data on the row number), the cycle (the moving
''' average over the trend) and the irregular part; the forecasts trend times season, to the lead
''' of cell 8 past the data. Report cell 13: the trend, the indices and the errors of the
''' forecasts; the list of cell 12: the forecasts past the data (1) or every row (2); plots of the
''' data and forecasts (cell 14, settings cell 24) and of the residuals (cell 15, settings cell
''' 28); forecasts, residuals, seasonal indices, trend, cycle and irregular part stored in the
''' columns of cells 74 to 79. Cells 16 (names) and 17 (precision) as in the ARIMA panel.
''' </summary>
Friend NotInheritable Class ChartBuilder3

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildChart(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim name As String = Nothing
        Dim y() As Double = Nothing
        Dim plots() As String = Nothing
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        Dim n As Integer = SeriesSteps.ReadPanelSeries(cells, 16, name, y)
        If n < 0 Then Exit Sub
        Dim useLog As Boolean = CInt(cells(2).Values(0)) = 1
        Dim horizon As Integer = Math.Max(0, CInt(MathHelper.ReadDouble(CStr(cells(8).Values(0)))))
        Dim season As Integer = CInt(MathHelper.ReadDouble(CStr(cells(5).Values(0))))
        Dim firstPeriod As Integer = Math.Max(1, CInt(MathHelper.ReadDouble(CStr(cells(6).Values(0)))))
        Dim firstYear As Integer = CInt(MathHelper.ReadDouble(CStr(cells(7).Values(0))))
        If season < 2 Then
            MsgBox("Enter a season length of 2 or more.")
            Exit Sub
        End If
        If SeriesSteps.TooShort(n, 2 * season) Then Exit Sub
        Dim precision As Integer = CInt(cells(17).Values(0))

        Dim total As Integer = n + horizon
        Dim half As Integer = season \ 2
        Dim average(n), cycle(n), irregular(n), indices(season), trend(total), seasonal(total), fitted(total) As Double
        Dim counts(season) As Integer
        For t As Integer = 1 To n
            average(t) = SeriesSteps.Missing
            If t <= half Or t > n - half Then Continue For
            Dim moving As Double = 0
            For j As Integer = t - half To t + half
                moving += y(j) * If(season Mod 2 = 0 And Math.Abs(j - t) = half, 0.5, 1) / season
            Next j
            average(t) = moving
            Dim position As Integer = (firstPeriod + t - 2) Mod season + 1
            indices(position) += y(t) / average(t)
            counts(position) += 1
        Next t
        Dim sum As Double = 0
        For j As Integer = 1 To season
            indices(j) /= counts(j)
            sum += indices(j)
        Next j
        Dim meanT As Double = (n + 1) / 2.0, meanD As Double = 0, sxy As Double = 0, sxx As Double = 0
        For t As Integer = 1 To total
            seasonal(t) = indices((firstPeriod + t - 2) Mod season + 1) * season / sum
            If t <= n Then meanD += y(t) / seasonal(t) / n
        Next t
        For t As Integer = 1 To n
            sxy += (t - meanT) * (y(t) / seasonal(t) - meanD)
            sxx += (t - meanT) ^ 2
        Next t
        Dim slope As Double = sxy / sxx
        Dim intercept As Double = meanD - slope * meanT
        For t As Integer = 1 To total
            trend(t) = intercept + slope * t
            fitted(t) = trend(t) * seasonal(t)
            If t > n Then Continue For
            cycle(t) = If(average(t) = SeriesSteps.Missing, SeriesSteps.Missing, average(t) / trend(t))
            irregular(t) = If(average(t) = SeriesSteps.Missing, SeriesSteps.Missing, y(t) / (fitted(t) * cycle(t)))
        Next t
        For t As Integer = 1 To total
            If useLog Then fitted(t) = 10 ^ fitted(t)
            If useLog And t <= n Then y(t) = 10 ^ y(t)
        Next t
        Dim times() As Double = SeriesSteps.TimeIndex(total, season, firstPeriod, firstYear)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), name, "", HeData, Rulers)
        Dim report As Boolean = CInt(cells(13).Values(0)) <> 0
        If report Then
            ProcedureSteps.WriteHeading(New Object() {"Parameter", "Value"}, HeData)
            ProcedureSteps.WriteCells(New Object() {"Rows", n}, HeData)
            ProcedureSteps.WriteCells(New Object() {"Season length", season}, HeData)
            ProcedureSteps.WriteCells(New Object() {"Trend intercept", SeriesSteps.Shown(intercept, precision)}, HeData)
            ProcedureSteps.WriteCells(New Object() {"Trend slope", SeriesSteps.Shown(slope, precision)}, HeData)
        End If
        Dim residuals() As Double = SeriesSteps.Residuals(y, fitted, n, report, precision, HeData)
        If report Then
            ReportPrinter.WriteBlankLine(HeData)
            ProcedureSteps.WriteHeading(New Object() {"Period", "Seasonal index"}, HeData)
            For j As Integer = 1 To season
                ProcedureSteps.WriteCells(New Object() {j, SeriesSteps.Shown(indices(j) * season / sum, precision)}, HeData)
            Next j
            ReportPrinter.WriteBlankLine(HeData)
        End If
        Dim listing As Integer = CInt(cells(12).Values(0))
        If listing > 0 Then
            ProcedureSteps.WriteHeading(New Object() {"Row", "Time", "Data", "Forecast", "Residual", "Trend", "Seasonal", "Cycle"}, HeData)
            For t As Integer = If(listing = 1, n + 1, 1) To total
                ProcedureSteps.WriteCells(New Object() {t, times(t), If(t <= n, SeriesSteps.Shown(y(t), precision), ""), SeriesSteps.Shown(fitted(t), precision),
                    If(t <= n, SeriesSteps.Shown(residuals(t), precision), ""), SeriesSteps.Shown(trend(t), precision), SeriesSteps.Shown(seasonal(t), precision),
                    If(t <= n, SeriesSteps.Shown(cycle(t), precision), "")}, HeData)
            Next t
            ReportPrinter.WriteBlankLine(HeData)
        End If

        Dim plotCount As Integer = 0
        If CInt(cells(14).Values(0)) <> 0 Then
            SeriesSteps.AddPlot({SeriesSteps.PlotLine(name, times, y, 1, n), SeriesSteps.PlotLine("Forecast", times, fitted, 1, total)}, name & " and forecasts", "Time", name, 24, cells, panel, plotCount, plots)
        End If
        If CInt(cells(15).Values(0)) <> 0 Then
            SeriesSteps.AddPlot({SeriesSteps.PlotLine(name, times, residuals, 1, n)}, "Residuals of " & name, "Time", "Residual", 28, cells, panel, plotCount, plots)
        End If
        SeriesSteps.WritePlots(plotCount, plots, "Plots", HeData, Rulers)
        SeriesSteps.StoreColumn(cells(74).Values(0), name & "_Forecast", fitted, 1, total)
        SeriesSteps.StoreColumn(cells(75).Values(0), name & "_Residual", residuals, 1, n)
        SeriesSteps.StoreColumn(cells(76).Values(0), name & "_Seasonal", seasonal, 1, total)
        SeriesSteps.StoreColumn(cells(77).Values(0), name & "_Trend", trend, 1, total)
        SeriesSteps.StoreColumn(cells(78).Values(0), name & "_Cycle", cycle, 1, n)
        SeriesSteps.StoreColumn(cells(79).Values(0), name & "_Irregular", irregular, 1, n)
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
