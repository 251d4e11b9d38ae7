Namespace Reporting
''' <summary>Limits of the paired (discordant-pair) odds ratio of a two-by-two table.</summary>
Module IntervalHelpers

    ''' <summary>
    ''' The odds ratio n12 / n21 (kind 0) or n21 / n12 (kind 1) of the discordant pairs, with exact
    ''' limits at level 1 - alpha from the exact binomial limits of n12 / (n12 + n21), each taken
    ''' to p / (1 - p). Limits that cannot be formed are -1.7E+308.
    ''' </summary>
    Sub ComputeGroupLimits(ByVal kind As Integer, ByVal n12 As Double, ByVal n21 As Double, ByVal alpha As Double, ByRef limits As ConfidenceLimits.ConLimType)
        Dim count As Double = If(kind = 0, n12, n21)
        Dim total As Double = n12 + n21
        Dim proportion As ConfidenceLimits.ConLimType
        ProportionStatistics.ComputeProportionLimits(0, count, total, alpha, 0, proportion)
        limits.Value = OddsOf(proportion.Value)
        limits.Lower = OddsOf(proportion.Lower)
        limits.Upper = OddsOf(proportion.Upper)
    End Sub

    Private Function OddsOf(ByVal p As Double) As Double
        If p = -1.7E+308 OrElse p < 0 OrElse p >= 1 Then Return -1.7E+308
        Return p / (1 - p)
    End Function

End Module
End Namespace
