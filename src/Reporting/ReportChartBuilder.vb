Namespace Reporting
''' <summary>
''' Procedure 39, simple exponential smoothing, and the report the smoothing procedures 40 (Holt's
''' trend, PlotReport2) and 41 (Winters' trend and season, PlotReport3) share. For each series of
''' cell 1 (base-10 logs with cell 2, missing values filled as the list of cell 30 chooses): the
''' smoothing constants of cells 8, 9 and 10 (alpha, beta, gamma), or, as the list of cell 7
''' chooses (0 the constants as typed), those SmoothingOptimizer finds: MinimizeBrent on the mean
''' squared one-step error for one constant, OptimizeSmoothingParameters on the mean squared (1),
''' absolute (2) or absolute percent (3) error for two or three; the one-step forecasts and those
''' the lead of cell 11 asks past the data. Winters' season takes the length of cell 3 from the
''' period of cell 5 in the year of cell 6, multiplicative with the list of cell 4 at 1, additive
''' at 0. Report cell 13: the constants and the mean squared, root mean squared, mean absolute and
''' mean absolute percent errors of the one-step forecasts; the list of cell 12: the forecasts
''' past the data (1) or every row (2); plots of the data and forecasts (cell 14, settings cell
''' 24) and of the residuals (cell 15, settings cell 28); the forecasts and residuals stored in the
''' columns of cells 19 and 20, one a series. Cells 16 (names) and 17 (precision) as in the ARIMA
''' panel.
''' </summary>
Friend NotInheritable Class ReportChartBuilder

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Smooth(procedureId, cells, panel, 1)
    End Sub

    ''' <summary>The report of the smoothing with constants (1 to 3) constants.</summary>
    Friend Sub Smooth(ByVal procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm, ByVal constants As Integer)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim y() As Double = Nothing
        Dim plots() As String = Nothing
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
        If count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim useLog As Boolean = CInt(cells(2).Values(0)) = 1
        Dim horizon As Integer = Math.Max(0, CInt(MathHelper.ReadDouble(CStr(cells(11).Values(0)))))
        Dim search As Integer = CInt(cells(7).Values(0))
        Dim theta(3) As Double
        For k As Integer = 1 To constants
            theta(k) = MathHelper.ReadDouble(CStr(cells(7 + k).Values(0)))
            If search = 0 And (theta(k) < 0 Or theta(k) > 1) Then
                MsgBox("The smoothing constants must lie between 0 and 1.")
                Exit Sub
            End If
        Next k
        Dim season, firstPeriod, firstYear, seasonCode As Integer
        If constants = 3 Then
            season = CInt(MathHelper.ReadDouble(CStr(cells(3).Values(0))))
            firstPeriod = CInt(MathHelper.ReadDouble(CStr(cells(5).Values(0))))
            firstYear = CInt(MathHelper.ReadDouble(CStr(cells(6).Values(0))))
            ' ComputeSmoothingError takes a multiplicative season as a negative length.
            seasonCode = If(CInt(cells(4).Values(0)) = 1, -season, season)
            If season < 2 Then
                MsgBox("Enter a season length of 2 or more.")
                Exit Sub
            End If
        End If
        Dim precision As Integer = CInt(cells(17).Values(0))
        Dim listing As Integer = CInt(cells(12).Values(0))

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        For v As Integer = 1 To count
            Dim name As String = ColumnWriter.FormatFactor(variables(v), CInt(cells(16).Values(0)), 0)
            Dim n As Integer = SeriesSteps.ReadSeries(variables(v).Var.VarNo, useLog, CInt(cells(30).Values(0)), y)
            If SeriesSteps.TooShort(n, Math.Max(5, 2 * season)) Then Exit For
            If search <> 0 Then
                Dim value As Double
                Dim iterations As Integer
                If constants = 1 Then
                    SmoothingOptimizer.MinimizeBrent(0, n, 1, y, 0.0, 0.5, 1.0, theta(1), value)
                Else
                    SmoothingOptimizer.OptimizeSmoothingParameters(constants, seasonCode, iterations, search, n, y, theta(1), theta(2), theta(3))
                End If
            End If
            Dim fitted(n + horizon) As Double
            For t As Integer = 1 To n + horizon
                fitted(t) = SeriesSteps.Missing
            Next t
            If constants = 1 Then
                ObjectiveFunctions.AdditiveError(n, theta(1), 0, y, fitted)
            Else
                SmoothingOptimizer.ComputeSmoothingError(constants, seasonCode, 1, theta, n, y, fitted)
            End If
            For t As Integer = 1 To n + horizon
                If useLog And fitted(t) <> SeriesSteps.Missing Then fitted(t) = 10 ^ fitted(t)
                If useLog And t <= n Then y(t) = 10 ^ y(t)
            Next t
            Dim times() As Double = SeriesSteps.TimeIndex(n + horizon, season, firstPeriod, firstYear)

            ProcedureSteps.NextPage(v, HeData)
            ProcedureSteps.WriteTitle(Labels(1), name, "", HeData, Rulers)
            Dim report As Boolean = CInt(cells(13).Values(0)) <> 0
            If report Then
                Dim names() As String = {"Alpha", "Beta", "Gamma"}
                ProcedureSteps.WriteHeading(New Object() {"Parameter", "Value"}, HeData)
                For k As Integer = 1 To constants
                    ProcedureSteps.WriteCells(New Object() {names(k - 1), SeriesSteps.Shown(theta(k), precision)}, HeData)
                Next k
                ProcedureSteps.WriteCells(New Object() {"Rows", n}, HeData)
            End If
            Dim residuals() As Double = SeriesSteps.Residuals(y, fitted, n, report, precision, HeData)
            If report Then ReportPrinter.WriteBlankLine(HeData)
            If listing > 0 Then
                ProcedureSteps.WriteHeading(New Object() {"Row", "Time", "Data", "Forecast", "Residual"}, HeData)
                For t As Integer = If(listing = 1, n + 1, 1) To n + horizon
                    ProcedureSteps.WriteCells(New Object() {t, times(t), If(t <= n, SeriesSteps.Shown(y(t), precision), ""),
                        SeriesSteps.Shown(fitted(t), precision), If(t <= n, SeriesSteps.Shown(residuals(t), precision), "")}, HeData)
                Next t
                ReportPrinter.WriteBlankLine(HeData)
            End If

            Dim plotCount As Integer = 0
            If CInt(cells(14).Values(0)) <> 0 Then
                SeriesSteps.AddPlot({SeriesSteps.PlotLine(name, times, y, 1, n), SeriesSteps.PlotLine("Forecast", times, fitted, 1, n + horizon)}, name & " and forecasts", "Time", name, 24, cells, panel, plotCount, plots)
            End If
            If CInt(cells(15).Values(0)) <> 0 Then
                SeriesSteps.AddPlot({SeriesSteps.PlotLine(name, times, residuals, 1, n)}, "Residuals of " & name, "Time", "Residual", 28, cells, panel, plotCount, plots)
            End If
            SeriesSteps.WritePlots(plotCount, plots, "Plots", HeData, Rulers)
            SeriesSteps.StoreColumn(cells(19).Values(0), name & "_Forecast", fitted, 1, n + horizon, v)
            SeriesSteps.StoreColumn(cells(20).Values(0), name & "_Residual", residuals, 1, n, v)
        Next v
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
