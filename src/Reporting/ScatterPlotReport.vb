Namespace Reporting

''' <summary>
''' Probit analysis (procedure 83): the proportion responding at each dose (cell 1; responders
''' cell 2, subjects cell 3, or one subject a row with a 0/1 response when cell 3 is empty) is
''' fitted as P = Phi(a + b x), x the dose or, with cell 4, its base-10 logarithm, by maximum
''' likelihood (Fisher scoring). The report holds the estimates with their standard errors (cell
''' 10), the deviance and Pearson goodness-of-fit tests (11), the effective doses at the percents
''' of cell 5 with Fieller's fiducial limits at the confidence 1 - alpha (cell 6) (12) and the
''' observed against expected responses (13); the fitted curve is plotted with the observed
''' proportions (cells 14, 15). Decimals are cell 7.
''' </summary>
Friend NotInheritable Class ScatterPlotReport

    ''' <summary>
    ''' Reads the dose, responder and optional subject variables, pools the allowed complete rows by
    ''' dose, fits the probit line, then writes each table whose cell flag is nonzero, the optional
    ''' plot and the settings report. A missing required variable, or fewer than two usable doses,
    ''' shows a message and returns before any output is started.
    ''' </summary>
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim he As ReportTypes.HeType
        Dim rulers(5) As ReportTypes.RulerType
        Dim titles() As String = Nothing
        Dim factors() As Factors.FactorType = Nothing
        Dim vars(3) As Factors.FactorType
        Dim count, numVars, missing As Integer
        ValueTools.LoadLabels(procedureId, titles)
        ' Cells 1 and 2 are required and cell 3 is optional. vars is filled from index 1, so
        ' numVars ends at 2 without a subject variable and at 3 with one, and later code tests
        ' numVars = 3 to choose between counted subjects and one subject per row.
        For Each cell As Integer In {1, 2, 3}
            CellWriter.ReadVariables(CStr(cells(cell).Values(0)), 0, 0, count, factors)
            If count = 0 Then
                If cell = 3 Then Exit For
                MsgBox(titles(22), MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            numVars += 1
            vars(numVars) = factors(1)
        Next
        Dim useLog As Boolean = CInt(cells(4).Values(0)) <> 0
        Dim alpha As Double = MathHelper.ReadDouble(cells(6).Values(0))
        ' An alpha outside the open interval (0, 1) falls back to 0.05. An alpha of 0.1 gives z of
        ' about 1.645 below.
        If alpha <= 0 Or alpha >= 1 Then alpha = 0.05
        Dim format As String = ValueFormatter.GetFormat(cells(7).Values(0), 0)
        Dim fmt As Func(Of Double, String) = Function(v) ValueFormatter.FormatValue(v, format)
        ' Doses with their responders and subjects, rows of one dose pooled.
        Dim doses As New SortedDictionary(Of Double, Double())
        ' values is indexed by variable number, so it is sized to the largest number among the
        ' variables read.
        Dim values(vars.Max(Function(f) f.Var.VarNo)) As Object
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            CellWriter.ReadRow(row, numVars, vars, values, missing)
            If missing > 0 Then Continue For
            Dim dose As Double = CDbl(values(vars(1).Var.VarNo))
            Dim subjects As Double = If(numVars = 3, CDbl(values(vars(3).Var.VarNo)), 1)
            ' With the log scale a dose of zero or less has no logarithm and its row is dropped,
            ' as is any row with no subjects. Rows of one dose add into a single entry: (dose 5, 2
            ' of 10) and (dose 5, 3 of 10) give doses(5) = {5, 20}.
            If (useLog And dose <= 0) Or subjects <= 0 Then Continue For
            If Not doses.ContainsKey(dose) Then doses(dose) = New Double(1) {}
            doses(dose)(0) += CDbl(values(vars(2).Var.VarNo))
            doses(dose)(1) += subjects
        Next
        Dim k As Integer = doses.Count
        ' Two distinct doses are the fewest that fix a slope. With exactly two, the
        ' goodness-of-fit tests have zero degrees of freedom.
        If k < 2 Then
            MsgBox(titles(23), MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        ' SortedDictionary keeps the doses ascending and log10 keeps that order, so x, r and n
        ' share one order, and x(0) and x(k - 1) are the smallest and largest.
        Dim x() As Double = doses.Keys.Select(Function(d) If(useLog, Math.Log10(d), d)).ToArray()
        Dim r() As Double = doses.Values.Select(Function(v) v(0)).ToArray()
        Dim n() As Double = doses.Values.Select(Function(v) v(1)).ToArray()
        ' Fisher scoring from the least-squares line of the probits of the observed proportions.
        Dim a, b, v11, v12, v22 As Double
        Dim p(k - 1) As Double
        ' Starts from a flat line at the probit of the pooled proportion, held within 0.01 to 0.99
        ' so that the quantile stays finite. For example, 30 responders of 100 give a ≈ -0.524 and
        ' b = 0.
        b = 0 : a = NormalDistribution.ComputeNormalQuantile(Math.Min(0.99, Math.Max(0.01, r.Sum() / n.Sum())))
        ' Each pass is one reweighted least-squares step. The working response and weights come
        ' from the current a and b, and a weighted straight-line fit of the working response on x
        ' gives the next a and b. At most 100 passes are made.
        For iteration As Integer = 1 To 100
            Dim sw As Double = 0, swx As Double = 0, swz As Double = 0, swxx As Double = 0, swxz As Double = 0
            For i As Integer = 0 To k - 1
                Dim eta As Double = a + b * x(i)
                ' Keeping mu off 0 and 1 stops the weight's denominator mu(1 - mu) from reaching
                ' zero when eta lies far in a tail.
                Dim mu As Double = Math.Min(1 - 1.0E-12, Math.Max(1.0E-12, NormalDistribution.NormalCdf(eta)))
                Dim phi As Double = Math.Exp(-eta * eta / 2) / Math.Sqrt(2 * Math.PI)
                ' w = n phi² / (mu(1 - mu)) is the binomial information under the probit link, and
                ' the working response is eta plus the residual of the observed proportion divided
                ' by phi.
                Dim w As Double = n(i) * phi * phi / (mu * (1 - mu))
                Dim working As Double = eta + (r(i) / n(i) - mu) / phi
                sw += w : swx += w * x(i) : swz += w * working : swxx += w * x(i) * x(i) : swxz += w * x(i) * working
            Next
            ' Solves the 2x2 weighted normal equations. The inverse of [[sw, swx], [swx, swxx]]
            ' gives v11 and v22, the variances of a and b, and v12, their covariance, all taken
            ' from this pass's weights.
            Dim det As Double = sw * swxx - swx * swx
            Dim newB As Double = (sw * swxz - swx * swz) / det
            Dim newA As Double = (swz - newB * swx) / sw
            v11 = swxx / det : v12 = -swx / det : v22 = sw / det
            Dim change As Double = Math.Abs(newA - a) + Math.Abs(newB - b)
            a = newA : b = newB
            ' Stops once a and b together move less than 1e-10. The covariance then belongs to
            ' estimates that differ from the final ones by less than that amount.
            If change < 0.0000000001 Then Exit For
        Next
        Dim deviance, pearson, logLikelihood As Double
        For i As Integer = 0 To k - 1
            p(i) = NormalDistribution.NormalCdf(a + b * x(i))
            Dim expected As Double = n(i) * p(i)
            ' Deviance terms where r = 0 or r = n are skipped because they are 0 times ln 0, which
            ' counts as zero. Pearson's term equals (r - np)² / (np(1 - p)). The log likelihood
            ' leaves out the binomial coefficients, which do not depend on a or b.
            If r(i) > 0 Then deviance += 2 * r(i) * Math.Log(r(i) / expected)
            If r(i) < n(i) Then deviance += 2 * (n(i) - r(i)) * Math.Log((n(i) - r(i)) / (n(i) - expected))
            pearson += (r(i) - expected) ^ 2 / (expected * (1 - p(i)))
            logLikelihood += r(i) * Math.Log(p(i)) + (n(i) - r(i)) * Math.Log(1 - p(i))
        Next
        ReportPrinter.InitializeRuler(he.TitleRuler)
        ReportPrinter.ResetDocument(he)
        ReportPrinter.SetStandardRulers(rulers, 5)
        ' Two-sided normal quantile: alpha 0.05 gives z ≈ 1.96.
        Dim z As Double = NormalDistribution.ComputeNormalQuantile(1 - alpha / 2)
        Dim level As String = CStr(100 * (1 - alpha)) & "%"
        If CInt(cells(10).Values(0)) <> 0 Then
            CrossProducts.StartTable("Probit analysis", {"Parameter", "Estimate", "SE", "z", "Probability"}, he, rulers)
            For Each term In {Tuple.Create("Intercept", a, v11), Tuple.Create(If(useLog, "Log10 dose", "Dose"), b, v22)}
                ' The Wald ratio of an estimate to its standard error, with a two-sided normal
                ' probability.
                Dim ratio As Double = term.Item2 / Math.Sqrt(term.Item3)
                CrossProducts.WriteCells(he, term.Item1, fmt(term.Item2), fmt(Math.Sqrt(term.Item3)), fmt(ratio), fmt(2 * (1 - NormalDistribution.NormalCdf(Math.Abs(ratio)))))
            Next
            CrossProducts.WriteCells(he, "Log likelihood", fmt(logLikelihood))
            ReportPrinter.WriteBlankLine(he)
        End If
        If CInt(cells(11).Values(0)) <> 0 Then
            CrossProducts.StartTable("Goodness of fit", {"Test", "Chi-square", "DF", "Probability"}, he, rulers)
            For Each test In {Tuple.Create("Deviance", deviance), Tuple.Create("Pearson", pearson)}
                ' Degrees of freedom are the dose groups less the two fitted parameters. When none
                ' are left, the probability is written blank.
                CrossProducts.WriteCells(he, test.Item1, fmt(test.Item2), CStr(k - 2), If(k > 2, fmt(1 - MathNet.Numerics.Distributions.ChiSquared.CDF(k - 2, test.Item2)), ""))
            Next
            ReportPrinter.WriteBlankLine(he)
        End If
        Dim percents() As Double = Nothing
        ' Percents come back numbered from 1. Bounds just inside 0 and 100 are passed because the
        ' normal quantile of 0 or 1 would be infinite.
        count = StringSplitter.ParseNumberList(0, CStr(cells(5).Values(0)), percents, 0.000001, 99.999999)
        If CInt(cells(12).Values(0)) <> 0 And count > 0 Then
            CrossProducts.StartTable("Effective doses", {"Percent", "Dose", level & " lower", level & " upper"}, he, rulers)
            ' g = z² var(b) / b² measures how uncertain the slope is. With z 1.96, var(b) 0.09 and
            ' b 1.5, g ≈ 0.154.
            Dim g As Double = z * z * v22 / (b * b)
            For j As Integer = 1 To count
                ' Inverts the fitted line at the probit of the percent. With a = -2, b = 1.5 and
                ' 50%, xp = 1.333, shown on the log scale as a dose of 10^1.333 ≈ 21.5.
                Dim xp As Double = (NormalDistribution.ComputeNormalQuantile(percents(j) / 100) - a) / b
                Dim lower, upper As Double
                Dim spread As Double = v11 + 2 * xp * v12 + xp * xp * v22 - g * (v11 - v12 * v12 / v22)
                ' Fieller's limits exist when the slope differs from zero at the level (g &lt; 1).
                If g < 1 And spread >= 0 Then
                    Dim centre As Double = xp + g / (1 - g) * (xp + v12 / v22)
                    Dim half As Double = z / (Math.Abs(b) * (1 - g)) * Math.Sqrt(spread)
                    lower = centre - half : upper = centre + half
                    ' The limits are found on the x scale and mapped back with 10^ like the
                    ' estimate. Because the centre is shifted by g, they are not symmetric about
                    ' it.
                    If useLog Then lower = 10 ^ lower : upper = 10 ^ upper
                    CrossProducts.WriteCells(he, CStr(percents(j)), fmt(If(useLog, 10 ^ xp, xp)), fmt(lower), fmt(upper))
                Else
                    ' When g ≥ 1 or the spread is negative, the fiducial interval is not a finite
                    ' range, so only the estimate is printed.
                    CrossProducts.WriteCells(he, CStr(percents(j)), fmt(If(useLog, 10 ^ xp, xp)), "", "")
                End If
            Next
            ReportPrinter.WriteBlankLine(he)
        End If
        If CInt(cells(13).Values(0)) <> 0 Then
            CrossProducts.StartTable("Observed and expected", {"Dose", "Subjects", "Responders", "Expected", "Observed proportion", "Expected proportion"}, he, rulers)
            For i As Integer = 0 To k - 1
                ' The dose is shown as entered, not as its logarithm; the expected count and
                ' proportion come from the fitted p.
                CrossProducts.WriteCells(he, CStr(doses.Keys(i)), CStr(n(i)), CStr(r(i)), fmt(n(i) * p(i)), fmt(r(i) / n(i)), fmt(p(i)))
            Next
            ReportPrinter.WriteBlankLine(he)
        End If
        If CInt(cells(14).Values(0)) <> 0 Then
            Dim lines(1) As ScatterPlots.LinePlotLineDataType
            Dim plotCount, sectionCount As Integer
            Dim plotNames() As String = Nothing
            Dim sections(1) As ReportTypes.SectionListType
            lines(1).NumGroups = 2
            ReDim lines(1).Groups(2)
            lines(1).Groups(1).Label = "Fitted"
            lines(1).Groups(2).Label = "Observed"
            For m As Integer = 0 To 100
                ' 101 evenly spaced points from the smallest to the largest x draw the fitted
                ' curve as group 1. The observed proportion at each dose is added as group 2.
                Dim xm As Double = x(0) + (x(k - 1) - x(0)) * m / 100
                PlotWriter.AddPoint(xm, NormalDistribution.NormalCdf(a + b * xm), lines(1).Groups(1))
            Next
            For i As Integer = 0 To k - 1
                PlotWriter.AddPoint(x(i), r(i) / n(i), 0, 0, 1, lines(1).Groups(2))
            Next
            Dim subst As ScatterPlots.LabelSubstitutesType
            subst.T = "Probit analysis"
            subst.X = If(useLog, "Log10 " & vars(1).VarName, vars(1).VarName)
            subst.Y = "Proportion responding"
            PlotWriter.DrawLinePlot(PlotWriter.ChartState.Standard, k, lines, subst, 15, 16, plotCount, plotNames, cells, panel)
            ReportPrinter.WritePictureSection(plotCount, "Probit analysis", 1, 1, 3, plotNames, sectionCount, plotNames, rulers, sections, he)
        End If
        panel.WriteProcSettingsReport(1, he)
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class

End Namespace
