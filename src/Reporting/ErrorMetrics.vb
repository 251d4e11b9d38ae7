Namespace Reporting
''' <summary>
''' Limits of the difference of two proportions p1 - p2 of a 2 x 2 table, p1 = n11 / (n11 + n12)
''' and p2 = n21 / (n21 + n22), at the normal critical value z the callers pass (1.96 for 95%).
''' The method's last two digits choose the interval: 5 the Wald interval, 6 the Wald interval
''' with continuity correction (1/n1 + 1/n2) / 2, 8 the score interval (the score statistic of the
''' difference at +z and -z), 19 Newcombe's hybrid score interval from the Wilson limits of each
''' proportion; a hundreds digit adds the continuity correction (Wilson limits with correction for
''' 19). Other methods give the Wald interval. A table with an empty row gives -1.7E+308.
''' </summary>
Module ErrorMetrics

    Private Const Missing As Double = -1.7E+308

    Sub ComputeBounds(ByVal method As Integer, ByVal n11 As Double, ByVal n12 As Double, ByVal n21 As Double, ByVal n22 As Double, ByVal z As Double, ByRef limits As ConfidenceLimits.ConLimType)
        Dim n1 As Double = n11 + n12, n2 As Double = n21 + n22
        limits.Value = Missing : limits.Lower = Missing : limits.Upper = Missing : limits.SE = Missing
        If n1 <= 0 OrElse n2 <= 0 Then Return
        z = Math.Abs(z)
        Dim p1 As Double = n11 / n1, p2 As Double = n21 / n2
        Dim corrected As Boolean = method >= 100 OrElse method = 6
        Dim cc As Double = If(corrected, (1 / n1 + 1 / n2) / 2, 0)
        limits.Value = p1 - p2
        limits.SE = Math.Sqrt(p1 * (1 - p1) / n1 + p2 * (1 - p2) / n2)
        Select Case method Mod 100
            Case 8
                Dim score As SectionVariable.P2ScoreType = Nothing
                score.T.Cell11 = n11
                score.T.Cell12 = n12
                score.T.Cell21 = n21
                score.T.Cell22 = n22
                score.Alpha = 2 * NormalDistribution.NormalCdf(-z)
                HypothesisCalculator.ComputeConfidenceLimits(0, score)
                limits.Lower = score.CI.Lower - cc
                limits.Upper = score.CI.Upper + cc
            Case 19
                Dim l1, u1, l2, u2 As Double
                Wilson(n11, n1, z, corrected, l1, u1)
                Wilson(n21, n2, z, corrected, l2, u2)
                limits.Lower = limits.Value - Math.Sqrt((p1 - l1) ^ 2 + (u2 - p2) ^ 2)
                limits.Upper = limits.Value + Math.Sqrt((u1 - p1) ^ 2 + (p2 - l2) ^ 2)
            Case Else
                limits.Lower = limits.Value - z * limits.SE - cc
                limits.Upper = limits.Value + z * limits.SE + cc
        End Select
        limits.Lower = Math.Max(-1, limits.Lower)
        limits.Upper = Math.Min(1, limits.Upper)
    End Sub

    ''' <summary>The method's statistic: the difference over the standard error its limits imply.</summary>
    Sub ComputeBounds(ByVal method As Integer, ByVal n11 As Double, ByVal n12 As Double, ByVal n21 As Double, ByVal n22 As Double, ByVal z As Double, ByRef statistic As Double)
        Dim limits As ConfidenceLimits.ConLimType
        ComputeBounds(method, n11, n12, n21, n22, z, limits)
        Dim width As Double = limits.Upper - limits.Lower
        statistic = If(limits.Value = Missing OrElse width <= 0 OrElse z = 0, Missing, limits.Value / (width / (2 * Math.Abs(z))))
    End Sub

    ''' <summary>Wilson score limits of count / n at z, with Newcombe's continuity correction when corrected.</summary>
    Private Sub Wilson(ByVal count As Double, ByVal n As Double, ByVal z As Double, ByVal corrected As Boolean, ByRef lower As Double, ByRef upper As Double)
        Dim p As Double = count / n, z2 As Double = z * z, denom As Double = 2 * (n + z2)
        If corrected Then
            lower = If(p <= 0, 0, (2 * n * p + z2 - 1 - z * Math.Sqrt(Math.Max(0, z2 - 2 - 1 / n + 4 * p * (n * (1 - p) + 1)))) / denom)
            upper = If(p >= 1, 1, (2 * n * p + z2 + 1 + z * Math.Sqrt(Math.Max(0, z2 + 2 - 1 / n + 4 * p * (n * (1 - p) - 1)))) / denom)
        Else
            Dim spread As Double = z * Math.Sqrt(z2 + 4 * n * p * (1 - p))
            lower = (2 * n * p + z2 - spread) / denom
            upper = (2 * n * p + z2 + spread) / denom
        End If
        lower = Math.Max(0, lower) : upper = Math.Min(1, upper)
    End Sub

End Module
End Namespace
