Namespace Reporting
''' <summary>
''' Procedure 35: the autocorrelations of a series (cell 1; base-10 logs with cell 2, missing
''' values filled as the list of cell 30 chooses), after the differences of cells 5 and 6 (the
''' second at the season length of cell 7) and with its line on time (cell 4) or its mean (cell 3)
''' removed: the autocorrelations to the lag of cell 12 with Bartlett's standard errors and the
''' Ljung-Box statistic (report cell 15), the partial autocorrelations to the lag of cell 13 with
''' the standard error 1 / sqrt(n) (cell 17), their plots (cells 16 and 18, settings cell 24), the
''' plot of the series (cell 14, settings cell 28), and the two columns stored in the columns of
''' cells 43 and 44. Cells 19 (names or labels) and 20 (precision) are read as in the ARIMA panel.
''' </summary>
Friend NotInheritable Class RulerLayout

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim name As String = Nothing
        Dim x() As Double = Nothing
        Dim r() As Double = Nothing
        Dim partials() As Double = Nothing
        Dim plots() As String = Nothing
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        Dim rows As Integer = SeriesSteps.ReadPanelSeries(cells, 19, name, x)
        If rows < 0 Then Exit Sub
        Dim useLog As Boolean = CInt(cells(2).Values(0)) = 1
        Dim precision As Integer = CInt(cells(20).Values(0))
        Dim data() As Double = CType(x.Clone(), Double())
        Dim n As Integer = SeriesSteps.Adjust(x, rows, CInt(cells(3).Values(0)) = 1, CInt(cells(4).Values(0)) = 1, CInt(cells(5).Values(0)), CInt(cells(6).Values(0)), CInt(MathHelper.ReadDouble(CStr(cells(7).Values(0)))))
        If SeriesSteps.TooShort(n) Then Exit Sub
        Dim lags As Integer = SeriesSteps.LagCount(cells(12).Values(0), n)
        Dim partialLags As Integer = SeriesSteps.LagCount(cells(13).Values(0), n)
        Dim most As Integer = Math.Max(lags, partialLags)
        Dim variance As Double = SeriesSteps.Autocorrelations(n, most, x, r, partials)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), name, "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Rows", "N", "Variance"}, HeData)
        ProcedureSteps.WriteCells(New Object() {rows, n, SeriesSteps.Shown(variance, precision)}, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        If CInt(cells(15).Values(0)) <> 0 Then
            ProcedureSteps.WriteHeading(New Object() {"Lag", "Autocorrelation", "Std Error", "Ljung-Box Q", "DF", "Prob"}, HeData)
            Dim sum As Double = 0, q As Double = 0
            For k As Integer = 1 To lags
                Dim standardError As Double = Math.Sqrt((1 + 2 * sum) / n)
                sum += r(k) ^ 2
                q += n * (n + 2.0) * r(k) ^ 2 / (n - k)
                ProcedureSteps.WriteCells(New Object() {k, SeriesSteps.Shown(r(k), precision), SeriesSteps.Shown(standardError, precision),
                    SeriesSteps.Shown(q, precision), k, SeriesSteps.Shown(1 - NormalDistribution.ChiSquareCdf(q, k), precision)}, HeData)
            Next k
            ReportPrinter.WriteBlankLine(HeData)
        End If
        If CInt(cells(17).Values(0)) <> 0 Then
            ProcedureSteps.WriteHeading(New Object() {"Lag", "Partial autocorrelation", "Std Error"}, HeData)
            For k As Integer = 1 To partialLags
                ProcedureSteps.WriteCells(New Object() {k, SeriesSteps.Shown(partials(k), precision), SeriesSteps.Shown(1 / Math.Sqrt(n), precision)}, HeData)
            Next k
            ReportPrinter.WriteBlankLine(HeData)
        End If

        Dim plotCount As Integer = 0
        Dim lagAxis(most) As Double
        For k As Integer = 1 To most
            lagAxis(k) = k
        Next k
        If CInt(cells(16).Values(0)) <> 0 Then
            SeriesSteps.AddPlot({SeriesSteps.PlotLine(name, lagAxis, r, 1, lags)}, "Autocorrelations of " & name, "Lag", "Autocorrelation", 24, cells, panel, plotCount, plots)
        End If
        If CInt(cells(18).Values(0)) <> 0 Then
            SeriesSteps.AddPlot({SeriesSteps.PlotLine(name, lagAxis, partials, 1, partialLags)}, "Partial autocorrelations of " & name, "Lag", "Partial autocorrelation", 24, cells, panel, plotCount, plots)
        End If
        If CInt(cells(14).Values(0)) <> 0 Then
            For t As Integer = 1 To rows
                If useLog Then data(t) = 10 ^ data(t)
            Next t
            SeriesSteps.AddPlot({SeriesSteps.PlotLine(name, SeriesSteps.TimeIndex(rows, 0, 0, 0), data, 1, rows)}, name, "Time", name, 28, cells, panel, plotCount, plots)
        End If
        SeriesSteps.WritePlots(plotCount, plots, "Plots", HeData, Rulers)
        SeriesSteps.StoreColumn(cells(43).Values(0), name & "_ACF", r, 1, lags)
        SeriesSteps.StoreColumn(cells(44).Values(0), name & "_PACF", partials, 1, partialLags)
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
