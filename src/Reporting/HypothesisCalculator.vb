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
        ReportPrinter.Invoke(label, 0, hypothesis, 0, "", 0, probText, 0, decision, 0, report)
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
        BrentSolver.c88bbd8f5f5ea674b8a5a3f1deb0a93fd(t)
        score.T = t
        Dim n1 As Double = t.c46ccc2adfc37dcd2357be0bb28bbed86, n2 As Double = t.c0050e7f8ef4a3a4556266d31d0cb6ad7
        If n1 <= 0 OrElse n2 <= 0 Then
            score.CI.Lower = Missing : score.CI.Upper = Missing : score.CI.Value = Missing
            Return
        End If
        Dim p1 As Double = t.c445958fa8db26e97e3dbcd02c5944c3d / n1, p2 As Double = t.c2ef998ad1736323ec44d6a51083bf7d2 / n2
        Dim alpha As Double = If(score.Alpha > 0 AndAlso score.Alpha < 1, score.Alpha, 0.05)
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

End Module
End Namespace
