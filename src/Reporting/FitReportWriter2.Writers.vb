Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter2

    ''' <summary>Starts a section of the report: title block, bold title, a blank line, and the ruler of the given column widths.</summary>
    Private Sub StartSection(ByVal title As String, ByVal weights() As Double)
        Dim ruler As ReportTypes.RulerType
        ReportPrinter.ApplyFormatting(_report, 1, 1)
        _report.FirstSectionTitle = 1
        ReportPrinter.WriteTitleBlock(_report)
        ReportPrinter.WriteSectionTitle(title, 0, _report)
        ReportPrinter.WriteBlankLine(_report)
        ReportPrinter.ApplyRulerPreset(0, weights, ruler)
        ReportPrinter.ApplyTabStops(ruler, _report)
    End Sub

    ''' <summary>The residual standard deviation of a fit (missing without residual degrees of freedom).</summary>
    Private Shared Function ResidualSD(ByRef fit As FitModels.CFitType) As Double
        If fit.FPT.NumNmObs - fit.FPT.NumParms <= 0 Then Return -1.7E+308
        Return Math.Sqrt(fit.FPT.SSError / (fit.FPT.NumNmObs - fit.FPT.NumParms))
    End Function

    ''' <summary>
    ''' The head of the report: the best model of the search (lastModel models, 0 for a single
    ''' model) and the initial model, each with its observations, parameters, SSE and R².
    ''' </summary>
    Private Sub WriteFitReport(ByVal lastModel As Integer, ByRef fit As FitModels.CFitType, ByRef initFit As FitModels.CFitType)
        ReportSettings.PageLayout.OutputWidth = 13
        StartSection(fit.Mdl, New Double() {0.0#, 0.5, 2.0#, 4.0#, 1.6, 0.9, 1.6, 1.6})
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        If lastModel > 0 Then ReportPrinter.WriteCells("Models", 0, lastModel, 0, _report)
        ReportPrinter.ApplyFormatting(_report, 1, 1)
        ReportPrinter.WriteRow("", 0, "Model", 0, "n", 0, "p", 0, "SSE", 0, "R²", 0, _report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        ReportPrinter.WriteRow("Best", 0, fit.Mdl, 0, fit.FPT.NumNmObs, 0, fit.FPT.NumParms, 0, ValueFormatter.FormatValue(fit.FPT.SSError, fit.FmtSS), 0, ValueFormatter.FormatValue(fit.R2, fit.FmtR2), 0, _report)
        ReportPrinter.WriteRow("Initial", 0, initFit.Mdl, 0, initFit.FPT.NumNmObs, 0, initFit.FPT.NumParms, 0, ValueFormatter.FormatValue(initFit.FPT.SSError, initFit.FmtSS), 0, ValueFormatter.FormatValue(initFit.R2, initFit.FmtR2), 0, _report)
        ReportPrinter.WriteBlankLine(_report)
    End Sub

    ''' <summary>
    ''' The estimates of a fit: estimate, standard error, t, two-sided probability, the limits at
    ''' its confidence level, and the difference from the same parameter of the other fit.
    ''' </summary>
    Private Sub WriteFitReport(ByRef fit As FitModels.CFitType, ByRef other As FitModels.CFitType)
        If fit.ShowEstimation = 0 Then Exit Sub
        Dim df As Double = fit.FPT.NumNmObs - fit.FPT.NumParms
        Dim multiplier As Double = If(df > 0, Math.Abs(NormalDistribution.TQuantile(fit.FPT.Alpha / 2, df)), 0)
        Dim se, t, p, difference As Double
        ReportSettings.PageLayout.OutputWidth = 13
        StartSection(fit.Mdl, New Double() {0.0#, 0.5, 1.6, 1.4, 1.4, 1.0#, 1.0#, 1.4, 1.4, 1.4})
        ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(951361), 0, StringTable.GetString(128886), 0, StringTable.GetString(899368), 0, StringTable.GetString(553478), 0, StringTable.GetString(416322), 0, StringTable.GetString(416393), 0, "Δ", 0, _report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        For k As Integer = 1 To fit.FPT.NumParms
            se = -1.7E+308 : t = -1.7E+308 : p = -1.7E+308 : difference = -1.7E+308
            If fit.StdErr IsNot Nothing AndAlso k <= fit.StdErr.GetUpperBound(0) Then se = fit.StdErr(k)
            If df > 0 AndAlso se > 0 AndAlso se <> -1.7E+308 Then
                t = fit.FPT.Beta(k) / se
                p = 2 * (1 - NormalDistribution.TCdf(Math.Abs(t), df))
            End If
            If other.FPT.Beta IsNot Nothing AndAlso k <= other.FPT.NumParms Then difference = fit.FPT.Beta(k) - other.FPT.Beta(k)
            ReportPrinter.WriteRow(fit.BetaName(k), 0, ValueFormatter.FormatValue(fit.FPT.Beta(k), fit.FmtB), 0, ValueFormatter.FormatValue(se, fit.FmtSb), 0,
                ValueFormatter.FormatValue(t, fit.FmtTS), 0, ValueFormatter.FormatValue(p, fit.FmtPr), 0,
                ValueFormatter.FormatValue(If(se = -1.7E+308, se, fit.FPT.Beta(k) - multiplier * se), fit.FmtCI), 0,
                ValueFormatter.FormatValue(If(se = -1.7E+308, se, fit.FPT.Beta(k) + multiplier * se), fit.FmtCI), 0,
                ValueFormatter.FormatValue(difference, fit.FmtB), 0, _report)
        Next k
        ReportPrinter.WriteBlankLine(_report)
    End Sub

    ''' <summary>The models of the search, each with its SSE and R² and the R² of its initial fit; the best is marked.</summary>
    Private Sub WriteFitTable(ByVal lastModel As Integer, ByVal best As Integer, ByRef fits() As FitModels.CFitType, ByRef initFits() As FitModels.CFitType)
        If lastModel = 0 OrElse fits(best).ShowSearch = 0 Then Exit Sub
        ReportSettings.PageLayout.OutputWidth = 13
        StartSection("Models", New Double() {0.0#, 0.5, 0.6, 4.0#, 1.6, 1.2, 1.2, 0.4})
        ReportPrinter.WriteRow("No", 0, "Model", 0, "SSE", 0, "R²", 0, "R² (Initial)", 0, "", 0, _report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        For m As Integer = 1 To lastModel
            ReportPrinter.WriteRow(m, 0, fits(m).Mdl, 0, ValueFormatter.FormatValue(fits(m).FPT.SSError, fits(m).FmtSS), 0,
                ValueFormatter.FormatValue(fits(m).R2, fits(m).FmtR2), 0, ValueFormatter.FormatValue(initFits(m).R2, fits(m).FmtR2), 0, If(m = best, "*", ""), 0, _report)
        Next m
        ReportPrinter.WriteBlankLine(_report)
    End Sub

    ''' <summary>The fit statistics of the best and the initial fit side by side: SSE, residual SD, R², iterations.</summary>
    Private Sub WriteSummary(ByRef fit As FitModels.CFitType, ByRef initFit As FitModels.CFitType)
        If fit.ShowRS = 0 Then Exit Sub
        StartSection("SSE, s, R²", New Double() {0.0#, 0.5, 2.5, 2.0#, 2.0#})
        ReportPrinter.WriteCells("", 0, "Best", 0, "Initial", 0, _report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        ReportPrinter.WriteCells("n", 0, fit.FPT.NumNmObs, 0, initFit.FPT.NumNmObs, 0, _report)
        ReportPrinter.WriteCells("SSE", 0, ValueFormatter.FormatValue(fit.FPT.SSError, fit.FmtSS), 0, ValueFormatter.FormatValue(initFit.FPT.SSError, initFit.FmtSS), 0, _report)
        ReportPrinter.WriteCells("s", 0, ValueFormatter.FormatValue(ResidualSD(fit), fit.FmtSS), 0, ValueFormatter.FormatValue(ResidualSD(initFit), initFit.FmtSS), 0, _report)
        ReportPrinter.WriteCells("R²", 0, ValueFormatter.FormatValue(fit.R2, fit.FmtR2), 0, ValueFormatter.FormatValue(initFit.R2, initFit.FmtR2), 0, _report)
        ReportPrinter.WriteCells("Iterations", 0, fit.Iteration, 0, initFit.Iteration, 0, _report)
        ReportPrinter.WriteBlankLine(_report)
    End Sub

    ''' <summary>The iteration lines the fit logged (AddIterLine): iteration, SSE, lambda and the parameters, or the line's note.</summary>
    Private Sub WriteIterationTable(ByRef fit As FitModels.CFitType)
        If fit.ShowIters <> 1 OrElse fit.NumIterLines = 0 Then Exit Sub
        ReportSettings.PageLayout.OutputWidth = 4 + fit.FPT.NumParms
        StartSection(fit.Mdl, New Double() {0.0#, 0.5, 0.6, 1.6, 1.2, 1.4, 1.4, 1.4, 1.4, 1.4})
        Dim row(fit.FPT.NumParms + 3) As Object
        row(1) = "Iter" : row(2) = "SSE" : row(3) = "λ"
        For k As Integer = 1 To fit.FPT.NumParms
            row(k + 3) = fit.BetaName(k)
        Next k
        WriteObjectRow(row)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        For line As Integer = 1 To fit.NumIterLines
            With fit.Iter(line)
                If Len(.Annotation) > 0 Then
                    ReportPrinter.WriteCells("", 0, .Annotation, 0, _report)
                Else
                    ReDim row(fit.FPT.NumParms + 3)
                    row(1) = .Iter
                    row(2) = ValueFormatter.FormatValue(.SSError_Renamed, fit.FmtSS)
                    row(3) = CSng(.Lambda)
                    If .ParmValues IsNot Nothing Then
                        For k As Integer = 1 To Math.Min(fit.FPT.NumParms, .ParmValues.GetUpperBound(0))
                            row(k + 3) = ValueFormatter.FormatValue(.ParmValues(k), fit.FmtB)
                        Next k
                    End If
                    WriteObjectRow(row)
                End If
            End With
        Next line
        ReportPrinter.WriteBlankLine(_report)
    End Sub

    ''' <summary>Writes the cells of a row, eight to a line.</summary>
    Private Sub WriteObjectRow(ByVal row() As Object)
        Dim cells(8) As Object
        For start As Integer = 1 To row.GetUpperBound(0) Step 8
            ReDim cells(8)
            For k As Integer = 0 To 7
                If start + k <= row.GetUpperBound(0) Then cells(k + 1) = row(start + k) Else cells(k + 1) = ""
            Next k
            ReportPrinter.WriteRow(cells(1), 0, cells(2), 0, cells(3), 0, cells(4), 0, cells(5), 0, cells(6), 0, cells(7), 0, cells(8), 0, _report)
        Next start
    End Sub

    ''' <summary>The fitted equation of a fit (and at full precision when asked), under the name of the other fit's response.</summary>
    Private Sub WriteFitSummary(ByRef fit As FitModels.CFitType, ByRef other As FitModels.CFitType)
        If fit.ShowEstimation = 0 Then Exit Sub
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        ReportPrinter.WriteCells(fit.FPT.LabTranY & " = " & fit.Mdl, 0, _report)
        If fit.ShowHighPrecision <> 0 AndAlso Len(fit.MdlHP) > 0 Then ReportPrinter.WriteCells(fit.FPT.LabTranY & " = " & fit.MdlHP, 0, _report)
        If Len(other.FPT.LabTranY) > 0 AndAlso other.FPT.LabTranY <> fit.FPT.LabTranY Then ReportPrinter.WriteCells(other.FPT.LabTranY & " : " & other.Mdl, 0, _report)
        ReportPrinter.WriteBlankLine(_report)
    End Sub

    ''' <summary>The residuals of the row-by-row prediction of a fit (ComputePredictionLimits), observed less predicted, for the rows with both values.</summary>
    Private Function RowResiduals(ByRef fit As FitModels.CFitType) As Double()
        Dim values(fit.FPT.NumObs) As Double
        Dim count As Integer = 0
        For fit.Row1 = 1 To fit.FPT.NumObs
            ComputePredictionLimits(fit)
            If fit.ResidSng <> -1.7E+308 Then
                count += 1
                values(count) = fit.ResidSng
            End If
        Next fit.Row1
        ReDim Preserve values(count)
        Return values
    End Function

    ''' <summary>The Shapiro-Wilk test of the residuals of both fits (Sampler.ComputeWilkProb), with the decision at the fit's level.</summary>
    Private Sub RunNormalityTest(ByRef fit As FitModels.CFitType, ByRef initFit As FitModels.CFitType)
        If fit.ShowNormalityTest = 0 Then Exit Sub
        StartSection(StringTable.GetString(954717), New Double() {0.0#, 0.5, 2.5, 1.4, 1.4, 1.4})
        ReportPrinter.WriteCells("", 0, "W", 0, "p", 0, "", 0, _report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        WriteNormalityRow("Best", fit)
        WriteNormalityRow("Initial", initFit)
        ReportPrinter.WriteBlankLine(_report)
    End Sub

    Private Sub WriteNormalityRow(ByVal label As String, ByRef fit As FitModels.CFitType)
        Dim residuals() As Double = RowResiduals(fit)
        Dim n As Integer = residuals.GetUpperBound(0)
        Dim w As Double = -1.7E+308, status As Integer
        fit.SWilkProb = -1.7E+308
        If n < 3 Then Exit Sub
        ArraySorter.SortAscend(n, residuals)
        Sampler.ComputeWilkProb(n, residuals, w, fit.SWilkProb, status)
        ReportPrinter.WriteCells(label, 0, ValueFormatter.FormatValue(w, fit.FmtPr), 0, ValueFormatter.FormatValue(fit.SWilkProb, fit.FmtPr), 0,
            If(fit.SWilkProb <> -1.7E+308 AndAlso fit.SWilkProb < fit.FPT.Alpha, StringTable.GetString(199621), StringTable.GetString(199614)), 0, _report)
    End Sub

    ''' <summary>
    ''' The percentiles of the response at the x values of the range (Time): the fitted value plus
    ''' the normal quantile of each percentile (FPT.Z) times the SD that the spread model (initFit,
    ''' whose FPT the run keeps in fit.FPTs) predicts there, on the transformed scale, back-transformed.
    ''' </summary>
    Private Sub WritePercentileTable(ByRef fit As FitModels.CFitType, ByRef initFit As FitModels.CFitType)
        If fit.ShowPercentiles = 0 OrElse fit.NumPercentiles = 0 OrElse fit.NumTimes = 0 Then Exit Sub
        Dim predRaw, predTran, stdErr, sdRaw, sdTran As Double
        Dim row(fit.NumPercentiles + 2) As Object
        ReportSettings.PageLayout.OutputWidth = 3 + fit.NumPercentiles
        StartSection(fit.Mdl, New Double() {0.0#, 0.5, 1.4, 1.4, 1.4, 1.4, 1.4, 1.4, 1.4, 1.4})
        row(1) = fit.FPT.LabX : row(2) = fit.FPT.LabY
        For k As Integer = 1 To fit.NumPercentiles
            row(k + 2) = ValueFormatter.FormatValue(fit.Percentile(k), fit.FmtPct) & StringTable.GetString(912713)
        Next k
        WriteObjectRow(row)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        For i As Integer = 1 To fit.NumTimes
            ComputeFitValues(fit.Time(i), 50, fit, predRaw, predTran, stdErr)
            ComputeFitValues(fit.Time(i), 50, initFit, sdRaw, sdTran, stdErr)
            ReDim row(fit.NumPercentiles + 2)
            row(1) = ValueFormatter.FormatValue(fit.Time(i), fit.FmtX)
            row(2) = ValueFormatter.FormatValue(predRaw, fit.FmtY)
            For k As Integer = 1 To fit.NumPercentiles
                If predTran = -1.7E+308 OrElse sdTran = -1.7E+308 Then
                    row(k + 2) = ValueFormatter.FormatValue(-1.7E+308, fit.FmtY)
                Else
                    row(k + 2) = ValueFormatter.FormatValue(CurveFitRoutines.InverseTransform(fit.FPT.YTransNo, predTran + fit.FPT.Z(k) * sdTran), fit.FmtY)
                End If
            Next k
            WriteObjectRow(row)
        Next i
        ReportPrinter.WriteBlankLine(_report)
    End Sub

    ''' <summary>Row by row: x, y, and the predicted value and residual of the best and of the initial fit.</summary>
    Private Sub WriteResiduals(ByRef fit As FitModels.CFitType, ByRef initFit As FitModels.CFitType)
        If fit.ShowResid = 0 Then Exit Sub
        ReportSettings.PageLayout.OutputWidth = 13
        StartSection(fit.Mdl, New Double() {0.0#, 0.5, 0.7, 1.4, 1.4, 1.4, 1.4, 1.4, 1.4})
        ReportPrinter.WriteRow("Row", 0, fit.FPT.LabX, 0, fit.FPT.LabY, 0, "Ŷ", 0, "e", 0, "Ŷ (Initial)", 0, "e (Initial)", 0, _report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        For row As Integer = 1 To fit.FPT.NumObs
            fit.Row1 = row
            ComputePredictionLimits(fit)
            Dim initPred As Double = -1.7E+308, initResid As Double = -1.7E+308
            If row <= initFit.FPT.NumObs Then
                initFit.Row1 = row
                ComputePredictionLimits(initFit)
                initPred = initFit.YYHat : initResid = initFit.ResidSng
            End If
            ReportPrinter.WriteRow(row, 0, ValueFormatter.FormatValue(fit.XRaw(row), fit.FmtX), 0, ValueFormatter.FormatValue(fit.YRaw(row), fit.FmtY), 0,
                ValueFormatter.FormatValue(fit.YYHat, fit.FmtY), 0, ValueFormatter.FormatValue(fit.ResidSng, fit.FmtY), 0,
                ValueFormatter.FormatValue(initPred, fit.FmtY), 0, ValueFormatter.FormatValue(initResid, fit.FmtY), 0, _report)
        Next row
        ReportPrinter.WriteBlankLine(_report)
    End Sub

End Class
End Namespace
