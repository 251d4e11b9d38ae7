Namespace Reporting
''' <summary>
''' The sums and t tests of the two-period crossover report (ScatterPlotBuilder): each subject's
''' period difference and total, compared between the two sequences.
''' </summary>
Module StatisticsHelpers

    Private Const Missing As Double = -1.7E+308

    Sub AccumulateSumOfSquares(ByVal value As Double, ByVal mean As Double, ByRef sumSquares As Double)
        sumSquares += (value - mean) * (value - mean)
    End Sub

    ''' <summary>Adds the cross product of the deviations and the two squared deviations.</summary>
    Sub AccumulateCrossProducts(ByVal x As Double, ByVal y As Double, ByVal meanX As Double, ByVal meanY As Double, ByRef crossSum As Double, ByRef sumSquaresX As Double, ByRef sumSquaresY As Double)
        crossSum += (x - meanX) * (y - meanY)
        sumSquaresX += (x - meanX) * (x - meanX)
        sumSquaresY += (y - meanY) * (y - meanY)
    End Sub

    ''' <summary>
    ''' Standard deviation, standard error and the confidence limits (at the given confidence
    ''' level) of a sample's mean from its Count, Mean and SumSquares.
    ''' </summary>
    Sub ComputeOneSampleTTest(ByVal level As Double, ByRef sample As FitModels.Metrics)
        Dim n As Double = sample.Count
        sample.N = CInt(n)
        sample.Average = sample.Mean
        If n < 2 Then
            sample.StdDev = Missing : sample.StdError = Missing
            sample.LowerLimit = Missing : sample.UpperLimit = Missing
            Return
        End If
        sample.StdDev = Math.Sqrt(sample.SumSquares / (n - 1))
        sample.StdError = sample.StdDev / Math.Sqrt(n)
        sample.Statistic = NormalDistribution.TQuantile(1 - (1 - level) / 2, n - 1)
        sample.LowerLimit = sample.Mean - sample.Statistic * sample.StdError
        sample.UpperLimit = sample.Mean + sample.Statistic * sample.StdError
    End Sub

    ''' <summary>
    ''' Pooled two-sample t test between the sequences. kind 2 (the period effect) tests the sum
    ''' of the two means, kinds 1 (treatment) and 3 (carryover) their difference less mu. The
    ''' result holds: Average, Mean and BaseValue the estimate, StdDev the pooled deviation,
    ''' StdError and ScaleStep its standard error, Threshold the degrees of freedom, Statistic the
    ''' critical t of the limits at the confidence level, RangeValue the t statistic, Slope and
    ''' PValue its probability under the alternative.
    ''' </summary>
    Sub ComputeTwoSampleTTest(ByVal kind As Integer, ByVal level As Double, ByRef result As FitModels.Metrics, ByVal first As FitModels.Metrics, ByVal second As FitModels.Metrics, ByVal mu As Double, ByVal alternative As FENBEFEN.Enums._AlternativeHypo)
        Dim n1 As Double = first.Count, n2 As Double = second.Count
        result.Count = n1 + n2
        result.N = CInt(n1 + n2)
        Dim df As Double = n1 + n2 - 2
        If n1 < 1 OrElse n2 < 1 OrElse df < 1 Then
            result.StdError = Missing : result.PValue = Missing : result.Slope = Missing
            Return
        End If
        Dim estimate As Double = If(kind = 2, first.Mean + second.Mean, first.Mean - second.Mean)
        Dim pooledVariance As Double = (first.SumSquares + second.SumSquares) / df
        Dim se As Double = Math.Sqrt(pooledVariance * (1 / n1 + 1 / n2))
        result.Average = estimate : result.Mean = estimate : result.BaseValue = estimate
        result.StdDev = Math.Sqrt(pooledVariance)
        result.StdError = se : result.ScaleStep = se
        result.Threshold = df
        result.Statistic = NormalDistribution.TQuantile(1 - (1 - level) / 2, df)
        result.LowerLimit = estimate - result.Statistic * se
        result.UpperLimit = estimate + result.Statistic * se
        If se <= 0 Then
            result.RangeValue = Missing : result.PValue = Missing : result.Slope = Missing
            Return
        End If
        Dim t As Double = (estimate - mu) / se
        result.RangeValue = t
        Select Case alternative
            Case FENBEFEN.Enums._AlternativeHypo.LessThan : result.PValue = NormalDistribution.TCdf(t, df)
            Case FENBEFEN.Enums._AlternativeHypo.GreaterThan : result.PValue = 1 - NormalDistribution.TCdf(t, df)
            Case Else : result.PValue = 2 * (1 - NormalDistribution.TCdf(Math.Abs(t), df))
        End Select
        result.Slope = result.PValue
    End Sub

    ''' <summary>
    ''' Pooled deviation of two cells and the standard error of the average of their two means.
    ''' </summary>
    Sub ComputePooledStandardError(ByVal n1 As Double, ByVal sd1 As Double, ByVal n2 As Double, ByVal sd2 As Double, ByRef pooledSd As Double, ByRef standardError As Double)
        If n1 + n2 <= 2 OrElse n1 < 1 OrElse n2 < 1 OrElse sd1 = Missing OrElse sd2 = Missing Then
            pooledSd = Missing : standardError = Missing
            Return
        End If
        pooledSd = Math.Sqrt(((n1 - 1) * sd1 * sd1 + (n2 - 1) * sd2 * sd2) / (n1 + n2 - 2))
        standardError = 0.5 * pooledSd * Math.Sqrt(1 / n1 + 1 / n2)
    End Sub

    ''' <summary>
    ''' Westlake's symmetric interval: k1 and k2 with k1 + k2 = 2 (mean1 - mean2) / se and
    ''' P(k1 &lt; t &lt; k2) = 1 - 2 alpha on df degrees of freedom; the interval -limit to limit,
    ''' limit = k2 se - (mean1 - mean2), then covers the treatment difference.
    ''' </summary>
    Sub FindBracketBound(ByRef k1 As Double, ByRef k2 As Double, ByRef limit As Double, ByVal alpha As Double, ByVal se As Double, ByVal df As Double, ByVal mean1 As Double, ByVal mean2 As Double)
        If se <= 0 OrElse se = Missing OrElse df < 1 Then
            k1 = Missing : k2 = Missing : limit = Missing
            Return
        End If
        Dim total As Double = 2 * (mean1 - mean2) / se
        Dim target As Double = 1 - 2 * alpha
        ' Coverage of (k1, total - k1) falls as k1 rises toward total / 2, so bisect on k1.
        Dim lo As Double = total / 2 - 1000, hi As Double = total / 2
        For i As Integer = 1 To 200
            Dim mid As Double = (lo + hi) / 2
            Dim cover As Double = NormalDistribution.TCdf(total - mid, df) - NormalDistribution.TCdf(mid, df)
            If cover > target Then lo = mid Else hi = mid
        Next
        k1 = (lo + hi) / 2
        k2 = total - k1
        limit = k2 * se - (mean1 - mean2)
    End Sub

End Module
End Namespace
