Namespace Reporting
''' <summary>
''' Procedure 36: the automatic ARMA model of a series (cell 1; base-10 logs with cell 2, missing
''' values filled as the list of cell 30 chooses; its line (cell 4) or mean (cell 3) removed, as
''' the ARIMA fit removes them). Every order p up to the largest AR order of cell 5 and q up to the
''' largest MA order of cell 6 (not both 0) is fitted quickly by PredictionMath (FitArmaModel: Burg's
''' autoregression, Durbin's moving average on its residuals; BuildPoleZeroModel alone for p = 0)
''' and its sum of squared residuals taken with back-forecasts (RunLatticeFilter); the order with
''' the least AIC, n ln(SS / n) + 2 (p + q), is handed to the ARIMA procedure (FENBEFEN.ARIMA11,
''' no differencing, the seasonal AR and MA orders of cells 7 and 8 at the season of cells 9 to
''' 11, 100 steps, tolerance 1E-6, damping 0.01), which fits it by maximum likelihood and writes
''' its report, forecasts and plots from the cells the two panels share (17 to 19, 44 to 50, 74 to
''' 78). Report cell 20 adds the table of the orders searched, after the ARIMA report.
''' </summary>
Friend NotInheritable Class ForecastReport

    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim name As String = Nothing
        Dim x() As Double = Nothing
        On Error GoTo Failed

        Dim rows As Integer = SeriesSteps.ReadPanelSeries(cells, 49, name, x)
        If rows < 0 Then Exit Sub
        Dim n As Integer = SeriesSteps.Adjust(x, rows, CInt(cells(3).Values(0)) = 1, CInt(cells(4).Values(0)) = 1, 0, 0, 0)
        If SeriesSteps.TooShort(n) Then Exit Sub
        Dim largestP As Integer = Math.Max(0, CInt(MathHelper.ReadDouble(CStr(cells(5).Values(0)))))
        Dim largestQ As Integer = Math.Max(0, CInt(MathHelper.ReadDouble(CStr(cells(6).Values(0)))))
        Dim sums(largestP, largestQ), best As Double
        Dim bestP As Integer = -1, bestQ As Integer = 0
        For p As Integer = 0 To largestP
            For q As Integer = If(p = 0, 1, 0) To largestQ
                sums(p, q) = SumOfSquares(x, n, p, q)
                If sums(p, q) <= 0 Then Continue For
                Dim aic As Double = n * Math.Log(sums(p, q) / n) + 2 * (p + q)
                If bestP < 0 OrElse aic < best Then
                    best = aic
                    bestP = p
                    bestQ = q
                End If
            Next q
        Next p
        ' The ARIMA fit takes at least one AR or MA term.
        If bestP < 0 Then
            MsgBox("Enter the largest AR order or the largest MA order.")
            Exit Sub
        End If

        ' The ARIMA panel's cells: orders p, d, q (5 to 7) and seasonal P, D, Q (8 to 10), season
        ' length, first period and year (11 to 13), steps, tolerance and damping (14 to 16).
        Dim arima() As ReportTypes.CellRecord = CType(cells.Clone(), ReportTypes.CellRecord())
        Dim settings() As Object = {bestP, 0, bestQ, cells(7).Values(0), 0, cells(8).Values(0), cells(9).Values(0), cells(10).Values(0), cells(11).Values(0), 100, 0.000001, 0.01}
        For k As Integer = 0 To settings.Length - 1
            arima(5 + k).Values = New Object() {CStr(settings(k))}
        Next k
        arima(20).Values = New Object() {0}
        Call New FENBEFEN.ARIMA11().Execute(34, arima, panel)

        If CInt(cells(20).Values(0)) = 0 Then Exit Sub
        ReportPrinter.InitializeRuler(HeData.TitleRuler)
        ReportPrinter.SetStandardRulers(Rulers, 12)
        ProcedureSteps.NextPage(2, HeData)
        ProcedureSteps.WriteTitle("Orders searched", name, "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"AR order", "MA order", "Sum of squares", "AIC", "BIC", "Chosen"}, HeData)
        For p As Integer = 0 To largestP
            For q As Integer = 0 To largestQ
                If sums(p, q) <= 0 Then Continue For
                ProcedureSteps.WriteCells(New Object() {p, q, CSng(sums(p, q)), CSng(n * Math.Log(sums(p, q) / n) + 2 * (p + q)),
                    CSng(n * Math.Log(sums(p, q) / n) + (p + q) * Math.Log(n)), If(p = bestP And q = bestQ, "*", "")}, HeData)
            Next q
        Next p
        ReportPrinter.WriteSectionBreaks(HeData)
        ReportPrinter.RefreshPageDisplay(True)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>
    ''' The sum of squared residuals of x(1..n) under the ARMA(p, q) model PredictionMath fits,
    ''' with 20 back-forecasts; 0 when the fit fails.
    ''' </summary>
    Private Shared Function SumOfSquares(ByVal x() As Double, ByVal n As Integer, ByVal p As Integer, ByVal q As Integer) As Double
        Dim a(p), b(q), variance As Double
        Dim errorCode As Integer
        If p > 0 Then
            PredictionMath.FitArmaModel(n, p, q, n, x, variance, a, b, errorCode)
        ElseIf q > 0 Then
            PredictionMath.BuildPoleZeroModel(n, q, 4 * q, x, variance, b, errorCode)
        End If
        If errorCode <> 0 Then Return 0
        ' The fits' coefficients are those of x(t) + sum a(k) x(t - k) and of the inverse of the
        ' moving average; the filter takes x(t) - sum phi(k) x(t - k) and e(t) - sum theta(k) e(t - k).
        Dim phi(p), theta(q) As Double
        For k As Integer = 1 To p
            phi(k) = -a(k)
        Next k
        For k As Integer = 1 To q
            theta(k) = -b(k)
        Next k
        Const backcasts As Integer = 20
        Dim size As Integer = backcasts + n + p + q + 1
        Dim series(size), residuals(size), backward(size), sum As Double
        For t As Integer = 1 To n
            series(backcasts + t) = x(t)
        Next t
        PredictionMath.RunLatticeFilter(residuals, series, backward, phi, theta, backcasts, n, 0, backcasts, p, q, sum)
        Return Math.Max(sum, 0)
    End Function

End Class
End Namespace
