Namespace Reporting
''' <summary>
''' Tests and limits of the two-proportion and variance component reports: the exact
''' unconditional sums at a nuisance value, score limits of a difference or ratio, the modified
''' large-sample limits of a linear combination of mean squares, and the report rows of the tests.
''' </summary>
Module HypothesisCalculator

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' Writes one test row (label, hypothesis, probability and decision at alpha) when show is on.
    ''' A missing or negative probability leaves the cells blank.
    ''' </summary>
    Sub AppendHypothesisNotes(ByVal show As Integer, ByVal label As String, ByVal hypothesis As String, ByVal probability As Double, ByVal alpha As Double, ByVal statFormat As String, ByVal probFormat As String, ByVal rejectText As String, ByVal acceptText As String, ByRef report As ReportTypes.HeType)
        If show = 0 Then Return
        Dim probText As String = "", decision As String = ""
        If probability <> Missing AndAlso probability >= 0 Then
            probText = ValueFormatter.FormatValue(probability, probFormat)
            decision = If(probability <= alpha, rejectText, acceptText)
        End If
        ReportPrinter.WriteRow(label, 0, hypothesis, 0, "", 0, probText, 0, decision, 0, report)
    End Sub

    ''' <summary>
    ''' The exact unconditional tail at nuisance proportion p: sum is the probability of the tables
    ''' at least as extreme as the observed one (difference for TType 1, else ratio), density the
    ''' probability of the observed table itself.
    ''' </summary>
    Sub ComputeScoreSum(ByVal p As Double, ByRef score As SectionVariable.P2ScoreType, ByRef sum As Double, ByRef density As Double)
        Dim kind As Integer = If(score.TType = 1, 0, score.TType)
        ProportionStatistics.SumExactScores(kind, p, score)
        sum = score.RSum
        Dim observed As SectionVariable.P2ScoreType = score
        ProportionStatistics.ComputeJointLikelihood(observed)
        density = observed.FY
    End Sub

    ''' <summary>
    ''' Score limits at level 1 - Alpha (0.05 when unset) of the difference (kind 0) or ratio
    ''' (kind 1) of the two proportions in score.T: the hypothesised values where the score
    ''' statistic equals +z and -z, found by bisection. Value is the estimate.
    ''' </summary>
    Sub ComputeConfidenceLimits(ByVal kind As Integer, ByRef score As SectionVariable.P2ScoreType)
        Dim t As SectionVariable.P2TableType = score.T
        BrentSolver.FillMargins(t)
        score.T = t
        Dim n1 As Double = t.N1, n2 As Double = t.N2
        If n1 <= 0 OrElse n2 <= 0 Then
            score.CI.Lower = Missing : score.CI.Upper = Missing : score.CI.Value = Missing
            Return
        End If
        Dim p1 As Double = t.Cell11 / n1, p2 As Double = t.Cell21 / n2
        Dim alpha As Double = If(score.Alpha > 0 AndAlso score.Alpha <= 1, score.Alpha, 0.05)
        Dim z As Double = NormalDistribution.ComputeNormalQuantile(1 - alpha / 2)
        If kind = 0 Then
            score.CI.Value = p1 - p2
            score.CI.Lower = ScoreRoot(kind, score, z, -0.9999999999, score.CI.Value)
            score.CI.Upper = ScoreRoot(kind, score, -z, score.CI.Value, 0.9999999999)
        Else
            score.CI.Value = If(p2 > 0, p1 / p2, Missing)
            Dim est As Double = If(p2 > 0 AndAlso p1 > 0, p1 / p2, 1)
            score.CI.Lower = If(p1 = 0, 0.0#, Math.Exp(ScoreRoot(kind, score, z, -30, Math.Log(est))))
            score.CI.Upper = If(p2 = 0, Missing, Math.Exp(ScoreRoot(kind, score, -z, Math.Log(est), 30)))
        End If
    End Sub

    ''' <summary>The hypothesised value (log ratio for kind 1) in [lo, hi] where the statistic, decreasing in it, equals target.</summary>
    Private Function ScoreRoot(ByVal kind As Integer, ByVal score As SectionVariable.P2ScoreType, ByVal target As Double, ByVal lo As Double, ByVal hi As Double) As Double
        For i As Integer = 1 To 100
            Dim mid As Double = (lo + hi) / 2
            Dim trial As SectionVariable.P2ScoreType = score
            If kind = 0 Then
                trial.Delta = mid
                ProportionStatistics.ComputeDifferenceScore(trial)
            Else
                trial.Ratio = Math.Exp(mid)
                ProportionStatistics.ComputeRiskRatioScore(trial)
            End If
            If trial.DY > target Then lo = mid Else hi = mid
        Next
        Return (lo + hi) / 2
    End Function

    ''' <summary>
    ''' Limits of g = sum of coef(i) ms(i), i = 1 to |count|, at level 1 - alpha by the modified
    ''' large-sample method (Graybill and Wang for positive coefficients, with the cross terms of
    ''' Ting et al. where some are negative); df(i) are the mean squares' degrees of freedom.
    ''' </summary>
    Sub ComputeConfidenceBounds(ByVal count As Integer, ByRef coef() As Double, ByRef ms() As Double, ByRef df() As Double, ByVal alpha As Double, ByRef estimate As Double, ByRef lower As Double, ByRef upper As Double)
        Dim m As Integer = Math.Abs(count)
        Dim a As Double = alpha / 2
        estimate = 0
        Dim vL As Double = 0, vU As Double = 0
        For i As Integer = 1 To m
            estimate += coef(i) * ms(i)
            If df(i) <= 0 Then Continue For
            Dim g As Double = 1 - df(i) / NormalDistribution.ChiSquareQuantile(1 - a, df(i))
            Dim h As Double = df(i) / NormalDistribution.ChiSquareQuantile(a, df(i)) - 1
            Dim term As Double = coef(i) * ms(i)
            If coef(i) >= 0 Then
                vL += g * g * term * term : vU += h * h * term * term
            Else
                vL += h * h * term * term : vU += g * g * term * term
            End If
        Next
        For i As Integer = 1 To m
            If coef(i) < 0 OrElse df(i) <= 0 Then Continue For
            For j As Integer = 1 To m
                If coef(j) >= 0 OrElse df(j) <= 0 Then Continue For
                Dim gi As Double = 1 - df(i) / NormalDistribution.ChiSquareQuantile(1 - a, df(i))
                Dim hi As Double = df(i) / NormalDistribution.ChiSquareQuantile(a, df(i)) - 1
                Dim gj As Double = 1 - df(j) / NormalDistribution.ChiSquareQuantile(1 - a, df(j))
                Dim hj As Double = df(j) / NormalDistribution.ChiSquareQuantile(a, df(j)) - 1
                Dim fHigh As Double = NormalDistribution.FQuantile(1 - a, df(i), df(j))
                Dim fLow As Double = NormalDistribution.FQuantile(a, df(i), df(j))
                Dim gij As Double = ((fHigh - 1) ^ 2 - gi * gi * fHigh * fHigh - hj * hj) / fHigh
                Dim hij As Double = ((1 - fLow) ^ 2 - hi * hi * fLow * fLow - gj * gj) / fLow
                Dim cross As Double = coef(i) * ms(i) * -coef(j) * ms(j)
                vL += gij * cross : vU += hij * cross
            Next
        Next
        lower = estimate - Math.Sqrt(Math.Max(0, vL))
        upper = estimate + Math.Sqrt(Math.Max(0, vU))
    End Sub

    ''' <summary>
    ''' The unconditional tail of the pooled z test of the table at a common proportion p: fitness
    ''' is the probability of the tables with |z| at least the observed one, tailValue the
    ''' observed z.
    ''' </summary>
    Sub EvaluateTableTail(ByVal p As Double, ByRef spec As ReportTypes.ModelSpec, ByRef fitness As Double, ByRef tailValue As Double)
        Dim n1 As Integer = CInt(Int(spec.CellA + spec.CellB)), n2 As Integer = CInt(Int(spec.CellC + spec.CellD))
        tailValue = PooledZ(CInt(Int(spec.CellA)), n1, CInt(Int(spec.CellC)), n2)
        fitness = 0
        If n1 <= 0 OrElse n2 <= 0 Then Return
        Dim d1 As New MathNet.Numerics.Distributions.Binomial(Math.Min(1, Math.Max(0, p)), n1)
        Dim d2 As New MathNet.Numerics.Distributions.Binomial(Math.Min(1, Math.Max(0, p)), n2)
        For x1 As Integer = 0 To n1
            For x2 As Integer = 0 To n2
                If Math.Abs(PooledZ(x1, n1, x2, n2)) >= Math.Abs(tailValue) - 0.0000000001 Then fitness += d1.Probability(x1) * d2.Probability(x2)
            Next
        Next
    End Sub

    Private Function PooledZ(ByVal x1 As Integer, ByVal n1 As Integer, ByVal x2 As Integer, ByVal n2 As Integer) As Double
        If n1 <= 0 OrElse n2 <= 0 Then Return 0
        Dim pooled As Double = (x1 + x2) / CDbl(n1 + n2)
        Dim se As Double = Math.Sqrt(pooled * (1 - pooled) * (1.0# / n1 + 1.0# / n2))
        If se = 0 Then Return 0
        Return (x1 / CDbl(n1) - x2 / CDbl(n2)) / se
    End Function


    '---------------------------------------------------------------- the hypothesis rows

    ''' <summary>
    ''' The test numbers of FillPanelResults' sections: per section, for the difference, the ratio
    ''' and the odds ratio, the asymptotic tests then the exact ones, one per score statistic
    ''' (Farrington-Manning, Miettinen-Nurminen and, but for the odds ratio, Gart-Nam with
    ''' skewness). Sections: tests of equality to the hypothesised values, two one-sided sections
    ''' of tests against them (less than 100 the upper tail, 100 more the lower tail) and the two
    ''' one-sided tests of equivalence within them.
    ''' </summary>
    Private ReadOnly SectionTests()() As Integer = {
        New Integer() {41, 49, 55, 43, 69, 70, 42, 52, 58, 71, 44, 72, 81, 82, 0, 91, 92, 0},
        New Integer() {37, 50, 56, 39, 65, 66, 38, 53, 59, 67, 40, 68, 83, 84, 0, 93, 94, 0},
        New Integer() {33, 51, 57, 35, 61, 62, 34, 54, 60, 63, 36, 64, 85, 86, 0, 95, 96, 0},
        New Integer() {45, 73, 74, 47, 75, 76, 77, 46, 78, 79, 48, 80, 87, 88, 0, 89, 90, 0}}

    ''' <summary>ProportionStatistics.ComputeTestStatistic's score tests of the difference, ratio and odds ratio.</summary>
    Private ReadOnly ScoreTypes()() As Integer = {New Integer() {3, 103, 203}, New Integer() {19, 119, 219}, New Integer() {20, 120}}

    ''' <summary>The probability of the normal z under the alternative: tail -1 lower, 1 upper, 0 either way.</summary>
    Private Function NormalTail(ByVal z As Double, ByVal tail As Integer) As Double
        If z = Missing Then Return Missing
        Select Case tail
            Case -1 : Return NormalDistribution.NormalCdf(z)
            Case 1 : Return 1 - NormalDistribution.NormalCdf(z)
            Case Else : Return 2 * NormalDistribution.NormalCdf(-Math.Abs(z))
        End Select
    End Function

    ''' <summary>Group 1's proportion when group 2's is p2 and the effect (0 difference, 1 ratio, 2 odds ratio) equals value.</summary>
    Private Function NullProportion(ByVal effect As Integer, ByVal value As Double, ByVal p2 As Double) As Double
        Select Case effect
            Case 0 : Return p2 + value
            Case 1 : Return value * p2
            Case Else : Return value * p2 / (1 - p2 + value * p2)
        End Select
    End Function

    ''' <summary>The score statistic of a table (successes and failures of each group) for the effect's hypothesised value.</summary>
    Private Function ScoreStatistic(ByVal testType As Integer, ByVal s1 As Double, ByVal f1 As Double, ByVal s2 As Double, ByVal f2 As Double, ByVal value As Double) As Double
        Dim statistic As Double = Missing, skew As Double
        ProportionStatistics.ComputeTestStatistic(testType, s1, f1, s2, f2, value, statistic, skew)
        Return statistic
    End Function

    ''' <summary>
    ''' The exact unconditional probability, for the observed group sizes, of a score statistic as
    ''' far toward the alternative as the observed one (tail -1 lower, 1 upper, 0 either way):
    ''' the largest over group 2's proportion (101 points of [0, 1]) with group 1's set by the
    ''' hypothesis.
    ''' </summary>
    Private Function ExactTail(ByVal testType As Integer, ByVal effect As Integer, ByVal value As Double, ByVal n1 As Integer, ByVal n2 As Integer, ByVal observed As Double, ByVal tail As Integer) As Double
        If observed = Missing Then Return Missing
        Dim extreme(n1, n2) As Boolean
        For x1 As Integer = 0 To n1
            For x2 As Integer = 0 To n2
                Dim s As Double = ScoreStatistic(testType, x1, n1 - x1, x2, n2 - x2, value)
                If s = Missing Then Continue For
                extreme(x1, x2) = If(tail < 0, s <= observed + 0.0000000001, If(tail > 0, s >= observed - 0.0000000001, Math.Abs(s) >= Math.Abs(observed) - 0.0000000001))
            Next
        Next
        Dim largest As Double = 0
        For k As Integer = 0 To 100
            Dim p2 As Double = k / 100, p1 As Double = NullProportion(effect, value, p2)
            If p1 < 0 OrElse p1 > 1 Then Continue For
            Dim sum As Double = 0
            For x1 As Integer = 0 To n1
                For x2 As Integer = 0 To n2
                    If extreme(x1, x2) Then sum += MathNet.Numerics.Distributions.Binomial.PMF(p1, n1, x1) * MathNet.Numerics.Distributions.Binomial.PMF(p2, n2, x2)
                Next
            Next
            largest = Math.Max(largest, sum)
        Next
        Return Math.Min(1, largest)
    End Function

    ''' <summary>One test into a row: the score statistic of the effect at value and its asymptotic or exact probability.</summary>
    Private Sub ScoreTest(ByVal testType As Integer, ByVal effect As Integer, ByVal value As Double, ByVal exact As Boolean, ByVal tail As Integer, ByVal cells() As Integer, ByRef ts As Double, ByRef prob As Double)
        ts = ScoreStatistic(testType, cells(1), cells(2), cells(3), cells(4), value)
        prob = If(exact, ExactTail(testType, effect, value, cells(1) + cells(2), cells(3) + cells(4), ts, tail), NormalTail(ts, tail))
    End Sub

    ''' <summary>Statistic and two-sided, lower and upper probabilities of a normal z into rows first, first + 1 and first + 2.</summary>
    Private Sub StoreNormal(ByVal z As Double, ByVal first As Integer, ByRef rows() As CategoryModels.TestStatisticType)
        For k As Integer = 0 To 2
            rows(first + k).Ts = z
            rows(first + k).Prob = NormalTail(z, If(k = 0, 0, If(k = 1, -1, 1)))
        Next
    End Sub

    ''' <summary>
    ''' Fills the test rows(testNumber) of the two proportions in row: successes and failures of
    ''' group 1 (Successes1, Failures1) and of group 2 (Successes2, Failures2), and the hypothesised
    ''' difference (NullDifference), ratio (NullRatio) and odds ratio (NullOddsRatio). Tests 1 to 24 are
    ''' those of equal proportions: z tests of the difference (1-3 two-sided, lower, upper), the
    ''' Pearson (4), Yates (5) and likelihood-ratio (9) chi-squares, the continuity-corrected z
    ''' (6-8), the Miettinen-Nurminen score z (13-15), Fisher's exact test (16 doubled, 17 mid-p,
    ''' 18 two-sided, 19 upper, 20 lower), the exact unconditional score test (21-23) and for the
    ''' odds ratio the log odds z (24-26), its score test (27-29) and Fisher's test (30-32, two-sided,
    ''' lower, upper). The others are the score tests of SectionTests; an equivalence row holds
    ''' the test against each bound (TS1, Prob1 and TS2, Prob2) and their larger probability.
    ''' </summary>
    Sub FillHypothesisRow(ByVal testNumber As Integer, ByVal ratioSection As Integer, ByVal oddsSection As Integer, ByVal equalitySection As Integer, ByVal reserved As Integer, ByRef row As CategoryModels.HypothesisRowType, ByRef rows() As CategoryModels.TestStatisticType, ByVal panel As FENBEFEN.PanelFrm)
        Dim cells() As Integer = {0, row.Successes1, row.Failures1, row.Successes2, row.Failures2}
        Dim n1 As Double = cells(1) + cells(2), n2 As Double = cells(3) + cells(4)
        If n1 <= 0 OrElse n2 <= 0 OrElse rows Is Nothing OrElse testNumber > rows.GetUpperBound(0) Then Return
        ProgressReporter.DoEvents()
        Dim p1 As Double = cells(1) / n1, p2 As Double = cells(3) / n2
        Dim pooled As Double = (cells(1) + cells(3)) / (n1 + n2)
        Select Case testNumber
            Case 1
                StoreNormal(ScoreStatistic(0, cells(1), cells(2), cells(3), cells(4), 0), 1, rows)
                Dim z As Double = (p1 - p2) / Math.Sqrt(pooled * (1 - pooled) * (1 / n1 + 1 / n2))
                rows(4).Ts = z * z
                rows(4).Prob = 1 - NormalDistribution.ChiSquareCdf(rows(4).Ts, 1)
            Case 5
                Dim yates As Double = (Math.Abs(cells(1) * cells(4) - cells(2) * cells(3)) - (n1 + n2) / 2) ^ 2 * (n1 + n2) / (n1 * n2 * (cells(1) + cells(3)) * (cells(2) + cells(4)))
                rows(5).Ts = yates
                rows(5).Prob = 1 - NormalDistribution.ChiSquareCdf(yates, 1)
                Dim z As Double = ScoreStatistic(1, cells(1), cells(2), cells(3), cells(4), 0)
                rows(8).Ts = z : rows(8).Prob = NormalTail(z, 0)
                rows(6).Ts = z : rows(6).Prob = NormalTail(z, -1)
                rows(7).Ts = z : rows(7).Prob = NormalTail(z, 1)
            Case 9
                Dim g As Double = 0
                For k As Integer = 1 To 4
                    Dim expected As Double = If(k <= 2, n1, n2) * If(k Mod 2 = 1, pooled, 1 - pooled)
                    If cells(k) > 0 Then g += 2 * cells(k) * Math.Log(cells(k) / expected)
                Next
                rows(9).Ts = g
                rows(9).Prob = 1 - NormalDistribution.ChiSquareCdf(g, 1)
            Case 13
                StoreNormal(ScoreStatistic(103, cells(1), cells(2), cells(3), cells(4), 0), 13, rows)
            Case 16, 24
                Dim table As New DataRecords.ColorSetting With {.N11 = cells(1), .N12 = cells(2), .N21 = cells(3), .N22 = cells(4), .Status = 1}
                TableTests.RunTableTests(table)
                If testNumber = 16 Then
                    Dim observed As Double = MathNet.Numerics.Distributions.Hypergeometric.PMF(CInt(n1 + n2), cells(1) + cells(3), CInt(n1), cells(1))
                    rows(18).Prob = table.FirstProbability
                    rows(16).Prob = Math.Min(1, 2 * Math.Min(table.SecondProbability, table.ThirdProbability))
                    rows(17).Prob = Math.Max(0, table.FirstProbability - observed / 2)
                    rows(20).Prob = table.SecondProbability
                    rows(19).Prob = table.ThirdProbability
                    For k As Integer = 16 To 20
                        rows(k).Ts = cells(1)
                    Next
                Else
                    If cells(1) > 0 AndAlso cells(2) > 0 AndAlso cells(3) > 0 AndAlso cells(4) > 0 Then
                        Dim logOdds As Double = Math.Log(cells(1) * cells(4) / (cells(2) * cells(3)))
                        StoreNormal(logOdds / Math.Sqrt(1.0 / cells(1) + 1.0 / cells(2) + 1.0 / cells(3) + 1.0 / cells(4)), 24, rows)
                    End If
                    StoreNormal(ScoreStatistic(20, cells(1), cells(2), cells(3), cells(4), 1), 27, rows)
                    rows(32).Prob = table.FirstProbability
                    rows(31).Prob = table.SecondProbability
                    rows(30).Prob = table.ThirdProbability
                    For k As Integer = 30 To 32
                        rows(k).Ts = cells(1)
                    Next
                End If
            Case 21
                Dim z As Double = ScoreStatistic(3, cells(1), cells(2), cells(3), cells(4), 0)
                For k As Integer = 0 To 2
                    rows(21 + k).Ts = z
                    rows(21 + k).Prob = ExactTail(3, 0, 0, CInt(n1), CInt(n2), z, If(k = 0, 0, If(k = 1, -1, 1)))
                Next
            Case Else
                Dim code As Integer = If(testNumber > 100, testNumber - 100, testNumber)
                For section As Integer = 0 To 3
                    Dim position As Integer = Array.IndexOf(SectionTests(section), code)
                    If position < 0 Then Continue For
                    Dim effect As Integer = position \ 6
                    Dim testType As Integer = ScoreTypes(effect)(position Mod 3)
                    Dim exact As Boolean = position Mod 6 >= 3
                    Dim value As Double = If(effect = 0, row.NullDifference, If(effect = 1, row.NullRatio, row.NullOddsRatio))
                    With rows(testNumber)
                        If section < 3 Then
                            ScoreTest(testType, effect, value, exact, If(section = 0, 0, If(testNumber > 100, -1, 1)), cells, .Ts, .Prob)
                        Else
                            Dim lower As Double = If(effect = 0, -Math.Abs(value), Math.Min(value, 1 / value))
                            Dim upper As Double = If(effect = 0, Math.Abs(value), Math.Max(value, 1 / value))
                            ScoreTest(testType, effect, lower, exact, 1, cells, .TS1, .Prob1)
                            ScoreTest(testType, effect, upper, exact, -1, cells, .TS2, .Prob2)
                            .Prob = Math.Max(.Prob1, .Prob2)
                            .Ts = If(.Prob1 >= .Prob2, .TS1, .TS2)
                        End If
                    End With
                    Exit For
                Next
        End Select
    End Sub

End Module
End Namespace
