Namespace Reporting
''' <summary>
''' Procedure 37: the cross-correlations of two series (cells 1 and 2, missing values filled as
''' the list of cell 30 chooses), over their common length n: at lag k the correlation of X(t)
''' with Y(t + k), c(k) / (sx sy) with c(k) the sum over t of (X(t) - mean X)(Y(t + k) - mean Y)
''' divided by n, for k from minus to plus the lag of cell 12 (0: min(n - 3, 48)), with the
''' approximate standard error 1 / sqrt(n) (report cell 15); the plot of the cross-correlations
''' (cell 16, settings cell 24) and of the two series (cell 14, settings cell 28); the
''' cross-correlations stored in the column of cell 43. Cells 19 and 20 as in the ARIMA panel.
''' </summary>
Friend NotInheritable Class ReportBuilder15

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub LoadChartInputs(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim countX, countY As Integer
        Dim first() As Factors.FactorType = Nothing
        Dim second() As Factors.FactorType = Nothing
        Dim x() As Double = Nothing
        Dim y() As Double = Nothing
        Dim plots() As String = Nothing
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, countX, first)
        CellWriter.ReadVariables(CStr(cells(2).Values(0)), 0, 0, countY, second)
        If countX < 1 Or countY < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim precision As Integer = CInt(cells(20).Values(0))
        Dim names As Integer = CInt(cells(19).Values(0))
        Dim nameX As String = ColumnWriter.FormatFactor(first(1), names, 0)
        Dim nameY As String = ColumnWriter.FormatFactor(second(1), names, 0)
        Dim fill As Integer = CInt(cells(30).Values(0))
        Dim n As Integer = Math.Min(SeriesSteps.ReadSeries(first(1).Var.VarNo, False, fill, x), SeriesSteps.ReadSeries(second(1).Var.VarNo, False, fill, y))
        If SeriesSteps.TooShort(n) Then Exit Sub
        Dim lags As Integer = SeriesSteps.LagCount(cells(12).Values(0), n)
        Dim meanX As Double = 0, meanY As Double = 0, sxx As Double = 0, syy As Double = 0
        For t As Integer = 1 To n
            meanX += x(t) / n
            meanY += y(t) / n
        Next t
        For t As Integer = 1 To n
            sxx += (x(t) - meanX) ^ 2 / n
            syy += (y(t) - meanY) ^ 2 / n
        Next t
        Dim lagAxis(2 * lags + 1) As Double
        Dim r(2 * lags + 1) As Double
        For k As Integer = -lags To lags
            Dim sum As Double = 0
            For t As Integer = Math.Max(1, 1 - k) To Math.Min(n, n - k)
                sum += (x(t) - meanX) * (y(t + k) - meanY)
            Next t
            lagAxis(k + lags + 1) = k
            r(k + lags + 1) = sum / n / Math.Sqrt(sxx * syy)
        Next k

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), nameX, nameY, HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Series", "N", "Mean", "Std Dev"}, HeData)
        ProcedureSteps.WriteCells(New Object() {nameX, n, SeriesSteps.Shown(meanX, precision), SeriesSteps.Shown(Math.Sqrt(sxx), precision)}, HeData)
        ProcedureSteps.WriteCells(New Object() {nameY, n, SeriesSteps.Shown(meanY, precision), SeriesSteps.Shown(Math.Sqrt(syy), precision)}, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        If CInt(cells(15).Values(0)) <> 0 Then
            ProcedureSteps.WriteHeading(New Object() {"Lag k", "Correlation of " & nameX & "(t) and " & nameY & "(t+k)", "Std Error"}, HeData)
            For k As Integer = 1 To 2 * lags + 1
                ProcedureSteps.WriteCells(New Object() {lagAxis(k), SeriesSteps.Shown(r(k), precision), SeriesSteps.Shown(1 / Math.Sqrt(n), precision)}, HeData)
            Next k
            ReportPrinter.WriteBlankLine(HeData)
        End If

        Dim plotCount As Integer = 0
        If CInt(cells(16).Values(0)) <> 0 Then
            SeriesSteps.AddPlot({SeriesSteps.PlotLine(nameY, lagAxis, r, 1, 2 * lags + 1)}, "Cross-correlations of " & nameX & " and " & nameY, "Lag", "Cross-correlation", 24, cells, panel, plotCount, plots)
        End If
        If CInt(cells(14).Values(0)) <> 0 Then
            Dim times() As Double = SeriesSteps.TimeIndex(n, 0, 0, 0)
            SeriesSteps.AddPlot({SeriesSteps.PlotLine(nameX, times, x, 1, n), SeriesSteps.PlotLine(nameY, times, y, 1, n)}, nameX & ", " & nameY, "Time", "", 28, cells, panel, plotCount, plots)
        End If
        SeriesSteps.WritePlots(plotCount, plots, "Plots", HeData, Rulers)
        SeriesSteps.StoreColumn(cells(43).Values(0), nameX & "_" & nameY & "_CCF", r, 1, 2 * lags + 1)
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
