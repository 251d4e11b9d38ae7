Namespace Reporting
''' <summary>
''' Procedure 43: the theoretical properties of the seasonal ARMA model x(t) = sum phi(k) x(t - k)
''' + e(t) - sum theta(k) e(t - k) whose coefficients are typed in cells 1 to 4 (AR, MA, seasonal
''' AR and seasonal MA, each a list of numbers; the seasonal ones at the season length of cell 7),
''' with white noise of the variance of cell 19 (1 when left 0): the full polynomials
''' (ArimaLikelihood.BuildArimaPolynomials), the psi weights (PredictionMath.ComputeImpulseResponse),
''' the autocovariances sum psi(j) psi(j + k) times the variance, the autocorrelations and the
''' partial autocorrelations (Durbin's recursion) to the lag of cell 5 (report cell 11), the
''' spectrum variance |theta(exp(-2 pi i f))|^2 / |phi(exp(-2 pi i f))|^2 at the count of cell 6
''' of frequencies from 0 to 1/2 (report cell 12), each count 48 when left 0; plots of the
''' correlations (cell 9, settings cell 54) and the spectrum (cell 10, settings cell 58); a series
''' of the length of cell 20 drawn from the model (normal noise, after 200 values dropped), plotted
''' (cell 8, settings cell 24) and stored in the column of cell 18. Cell 13 is the precision.
''' </summary>
Friend NotInheritable Class SectionReportGenerator

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim plots() As String = Nothing
        Dim r() As Double = Nothing
        Dim partials() As Double = Nothing
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        Dim ar() As Double = Coefficients(cells(1).Values(0))
        Dim ma() As Double = Coefficients(cells(2).Values(0))
        Dim seasonalAr() As Double = Coefficients(cells(3).Values(0))
        Dim seasonalMa() As Double = Coefficients(cells(4).Values(0))
        Dim season As Integer = CInt(MathHelper.ReadDouble(CStr(cells(7).Values(0))))
        Dim p As Integer = UBound(ar), q As Integer = UBound(ma), seasonalP As Integer = UBound(seasonalAr), seasonalQ As Integer = UBound(seasonalMa)
        If season < 1 And seasonalP + seasonalQ > 0 Then
            MsgBox("Enter a season length of 1 or more.")
            Exit Sub
        End If
        Dim variance As Double = MathHelper.ReadDouble(CStr(cells(19).Values(0)))
        If variance <= 0 Then variance = 1
        Dim lags As Integer = SeriesSteps.LagCount(cells(5).Values(0), Integer.MaxValue)
        Dim frequencies As Integer = SeriesSteps.LagCount(cells(6).Values(0), Integer.MaxValue)
        Dim precision As Integer = CInt(cells(13).Values(0))

        Dim zero As Integer = 0, fullP, fullQ As Integer
        Dim fullAr(p + seasonalP * season), fullMa(q + seasonalQ * season), unused(0) As Double
        ArimaLikelihood.BuildArimaPolynomials(zero, p, seasonalP, zero, zero, season, q, seasonalQ, fullP, fullQ, ar, seasonalAr, ma, seasonalMa, unused, fullAr, fullMa)
        Const weights As Integer = 5000
        Dim psi(weights) As Double
        PredictionMath.ComputeImpulseResponse(weights, fullP, fullQ, fullAr, fullMa, psi)
        If Math.Abs(psi(weights)) > 0.00000001 Or Double.IsNaN(psi(weights)) Then
            MsgBox("The AR part of the model is not stationary: its psi weights do not die out.")
            Exit Sub
        End If
        Dim covariances(lags) As Double
        For k As Integer = 0 To lags
            For j As Integer = 0 To weights - k
                covariances(k) += variance * psi(j) * psi(j + k)
            Next j
        Next k
        SeriesSteps.FromCovariances(lags, covariances(0), covariances, r, partials)
        Dim frequency(frequencies), spectrum(frequencies), lagAxis(lags) As Double
        For j As Integer = 0 To frequencies
            frequency(j) = j / (2.0 * frequencies)
            spectrum(j) = variance * Gain(fullMa, fullQ, frequency(j)) / Gain(fullAr, fullP, frequency(j))
        Next j
        For k As Integer = 1 To lags
            lagAxis(k) = k
        Next k

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "", "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Lag", "AR phi", "MA theta"}, HeData)
        For k As Integer = 1 To Math.Max(fullP, fullQ)
            ProcedureSteps.WriteCells(New Object() {k, If(k <= fullP, SeriesSteps.Shown(fullAr(k), precision), ""), If(k <= fullQ, SeriesSteps.Shown(fullMa(k), precision), "")}, HeData)
        Next k
        ProcedureSteps.WriteCells(New Object() {"Variance", SeriesSteps.Shown(covariances(0), precision)}, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        If CInt(cells(11).Values(0)) <> 0 Then
            ProcedureSteps.WriteHeading(New Object() {"Lag", "Autocorrelation", "Partial autocorrelation", "Psi weight"}, HeData)
            For k As Integer = 1 To lags
                ProcedureSteps.WriteCells(New Object() {k, SeriesSteps.Shown(r(k), precision), SeriesSteps.Shown(partials(k), precision), SeriesSteps.Shown(psi(k), precision)}, HeData)
            Next k
            ReportPrinter.WriteBlankLine(HeData)
        End If
        If CInt(cells(12).Values(0)) <> 0 Then
            ProcedureSteps.WriteHeading(New Object() {"Frequency", "Period", "Spectrum"}, HeData)
            For j As Integer = 0 To frequencies
                ProcedureSteps.WriteCells(New Object() {SeriesSteps.Shown(frequency(j), precision), If(j > 0, SeriesSteps.Shown(1 / frequency(j), precision), ""), SeriesSteps.Shown(spectrum(j), precision)}, HeData)
            Next j
            ReportPrinter.WriteBlankLine(HeData)
        End If

        Dim plotCount As Integer = 0
        If CInt(cells(9).Values(0)) <> 0 Then
            SeriesSteps.AddPlot({SeriesSteps.PlotLine("Autocorrelation", lagAxis, r, 1, lags), SeriesSteps.PlotLine("Partial autocorrelation", lagAxis, partials, 1, lags)}, "Autocorrelations", "Lag", "Correlation", 54, cells, panel, plotCount, plots)
        End If
        If CInt(cells(10).Values(0)) <> 0 Then
            SeriesSteps.AddPlot({SeriesSteps.PlotLine("Spectrum", frequency, spectrum, 0, frequencies)}, "Spectrum", "Frequency", "Spectrum", 58, cells, panel, plotCount, plots)
        End If
        Dim length As Integer = CInt(MathHelper.ReadDouble(CStr(cells(20).Values(0))))
        If length > 0 Then
            Dim seed As Integer
            RandomSource.SeedFrom("", seed)
            Dim x(length + 200), e(length + 200) As Double
            For t As Integer = 1 To length + 200
                e(t) = Math.Sqrt(variance) * NormalDistribution.ComputeNormalQuantile(RandomSource.NextRandom())
                x(t) = e(t)
                For k As Integer = 1 To Math.Min(fullP, t - 1)
                    x(t) += fullAr(k) * x(t - k)
                Next k
                For k As Integer = 1 To Math.Min(fullQ, t - 1)
                    x(t) -= fullMa(k) * e(t - k)
                Next k
            Next t
            If CInt(cells(8).Values(0)) <> 0 Then
                SeriesSteps.AddPlot({SeriesSteps.PlotLine("Series", SeriesSteps.TimeIndex(length + 200, 0, 0, -199), x, 201, length + 200)}, "Series drawn from the model", "Time", "Series", 24, cells, panel, plotCount, plots)
            End If
            SeriesSteps.StoreColumn(cells(18).Values(0), "ARMA_Series", x, 201, length + 200)
        End If
        SeriesSteps.WritePlots(plotCount, plots, "Plots", HeData, Rulers)
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>The numbers typed in a coefficient field, from index 1 (its count the upper bound).</summary>
    Private Shared Function Coefficients(ByVal field As Object) As Double()
        Dim parts() As String = CStr(If(field, "")).Split(New Char() {" "c, ";"c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim result(parts.Length) As Double
        For k As Integer = 1 To parts.Length
            result(k) = MathHelper.ReadDouble(parts(k - 1))
        Next k
        Return result
    End Function

    ''' <summary>|1 - sum c(k) exp(-2 pi i f k)|^2 for k = 1..order.</summary>
    Private Shared Function Gain(ByVal c() As Double, ByVal order As Integer, ByVal f As Double) As Double
        Dim re As Double = 1, im As Double = 0
        For k As Integer = 1 To order
            re -= c(k) * Math.Cos(2 * Math.PI * f * k)
            im += c(k) * Math.Sin(2 * Math.PI * f * k)
        Next k
        Return re * re + im * im
    End Function

End Class
End Namespace
