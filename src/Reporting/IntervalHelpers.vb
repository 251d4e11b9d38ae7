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

    ''' <summary>
    ''' The paired difference of proportions of the table, (n12 - n21) / n, into Results.Difference
    ''' (-1.7E+308 for an empty table), and the table's level NCI_Alpha into Settings.Alpha for
    ''' ComputeTestLimits.
    ''' </summary>
    Sub ComputeTableStatistics(ByRef table As DataRecords.ExactTable)
        Dim n As Double = table.Counts.Cell11 + table.Counts.Cell12 + table.Counts.Cell21 + table.Counts.Cell22
        table.Results.Difference = If(n > 0, (table.Counts.Cell12 - table.Counts.Cell21) / n, -1.7E+308)
        table.Settings.Alpha = table.NCI_Alpha
    End Sub

    ''' <summary>
    ''' Test-based limits of the paired difference at level 1 - alpha: each test's HypoValue, which
    ''' starts at the estimate, is moved to the hypothesised difference at which the score test of
    ''' the paired difference (Tango's, the plainest test that inverts to an interval for it) has the
    ''' two-sided level alpha, found by bisection. A missing estimate leaves both as they are.
    ''' </summary>
    Sub ComputeTestLimits(ByRef settings As DataRecords.AlphaSetting, ByRef counts As DataRecords.TableCells, ByRef lowerTest As DataRecords.HypothesisValue, ByRef upperTest As DataRecords.HypothesisValue)
        If lowerTest.HypoValue = -1.7E+308 OrElse settings.Alpha <= 0 OrElse settings.Alpha >= 1 Then Exit Sub
        Dim critical As Double = -NormalDistribution.ComputeNormalQuantile(settings.Alpha / 2)
        lowerTest.HypoValue = ScoreLimit(counts, lowerTest.HypoValue, -1, critical)
        upperTest.HypoValue = ScoreLimit(counts, upperTest.HypoValue, 1, -critical)
    End Sub

    ''' <summary>The difference between the estimate and the bound (-1 or 1) where the score equals critical.</summary>
    Private Function ScoreLimit(ByRef counts As DataRecords.TableCells, ByVal estimate As Double, ByVal bound As Double, ByVal critical As Double) As Double
        Dim inner As Double = estimate, outer As Double = bound
        If PairedScore(counts, outer) * Math.Sign(critical) <= Math.Abs(critical) Then Return bound
        For iteration As Integer = 1 To 200
            Dim middle As Double = (inner + outer) / 2
            If PairedScore(counts, middle) * Math.Sign(critical) > Math.Abs(critical) Then outer = middle Else inner = middle
        Next
        Return (inner + outer) / 2
    End Function

    ''' <summary>
    ''' Tango's score statistic of the paired difference delta: (n12 - n21 - n delta) over
    ''' sqrt(n (2 q + delta (1 - delta))), q the restricted estimate of the n21 cell's probability.
    ''' </summary>
    Private Function PairedScore(ByRef counts As DataRecords.TableCells, ByVal delta As Double) As Double
        Dim n As Double = counts.Cell11 + counts.Cell12 + counts.Cell21 + counts.Cell22
        Dim b As Double = counts.Cell12, c As Double = counts.Cell21
        Dim a2 As Double = 2 * n
        Dim b2 As Double = -b - c + (2 * n - b + c) * delta
        Dim c2 As Double = -c * delta * (1 - delta)
        Dim q As Double = (Math.Sqrt(Math.Max(0, b2 * b2 - 4 * a2 * c2)) - b2) / (2 * a2)
        Return (b - c - n * delta) / Math.Sqrt(n * (2 * q + delta * (1 - delta)))
    End Function

    Private Function OddsOf(ByVal p As Double) As Double
        If p = -1.7E+308 OrElse p < 0 OrElse p >= 1 Then Return -1.7E+308
        Return p / (1 - p)
    End Function

End Module
End Namespace
