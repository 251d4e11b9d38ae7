Namespace Reporting
''' <summary>
''' The statistics of the report of paired proportions (ReportPageBuilder) and the decision line
''' of its one-sided tests.
''' </summary>
Module TextLayout

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' From the counts of a two-by-two table of paired results (rows the first measure, columns
    ''' the second): the margins and cell shares, the proportions p1 = Row1Total / N and p2 =
    ''' Col1Total / N, their difference and ratio with limits at level 1 - DeltaMu (IC 0 Wald, 1
    ''' Wilson score for the proportions and Wald with continuity correction for the difference;
    ''' ratios on the log scale), the ratios p1 / p2 and (1 - p1) / (1 - p2), the test of the
    ''' discordant pairs (StatType 0 McNemar z, 1 with continuity correction, 2 exact binomial,
    ''' 3 Wald z of the difference) two-sided in FourthStat and as its lower-tail probability in
    ''' SeventhStat, and the two one-sided equivalence tests of the difference and the ratio
    ''' against the margins (PValue by the Wald z, PValue1 with continuity correction, limits at
    ''' level 1 - 2 ProbThreshold).
    ''' </summary>
    Sub ComputeStatistics(ByRef o As PrintRecords.ReportOptions)
        With o.Table
            .Row1Total = .Count11 + .Count12
            .Row2Total = .Count21 + .Count22
            .Col1Total = .Count11 + .Count21
            .Col2Total = .Count12 + .Count22
            .GrandTotal = .Row1Total + .Row2Total
            .Row1Value1 = .Count11 / .GrandTotal
            .Row1Value2 = .Count12 / .GrandTotal
            .Row2Value1 = .Count21 / .GrandTotal
            .Row2Value2 = .Count22 / .GrandTotal
        End With
        Dim n As Double = o.Table.GrandTotal
        Dim b As Double = o.Table.Count12, c As Double = o.Table.Count21
        Dim p1 As Double = o.Table.Row1Total / n, p2 As Double = o.Table.Col1Total / n
        Dim z As Double = o.DeltaMuPoint5
        SetProportion(p1, n, z, o.IC, o.FirstStat)
        SetProportion(p2, n, z, o.IC, o.SecondStat)

        Dim d As Double = (b - c) / n
        Dim seD As Double = Math.Sqrt(Math.Max(b + c - (b - c) ^ 2 / n, 0)) / n
        Dim correction As Double = If(o.IC = 1, 1 / n, 0)
        o.ThirdStat.Value = d
        o.ThirdStat.Lower = Math.Max(-1, d - z * seD - correction)
        o.ThirdStat.Upper = Math.Min(1, d + z * seD + correction)
        SetRatio(o.Table.Row1Total, o.Table.Col1Total, b + c, z, o.FourthMeasure)
        o.FirstRatio = o.FourthMeasure
        SetRatio(o.Table.Row2Total, o.Table.Col2Total, b + c, z, o.SecondRatio)

        Dim statistic As Double = Missing, twoSided As Double = Missing, lowerTail As Double = Missing
        If o.StatType = 2 Then
            statistic = b
            If b + c > 0 Then
                lowerTail = MathNet.Numerics.Distributions.Binomial.CDF(0.5, CInt(b + c), b)
                twoSided = Math.Min(1, 2 * Math.Min(lowerTail, 1 - MathNet.Numerics.Distributions.Binomial.CDF(0.5, CInt(b + c), b - 1)))
            End If
        Else
            Select Case o.StatType
                Case 0 : If b + c > 0 Then statistic = (b - c) / Math.Sqrt(b + c)
                Case 1 : If b + c > 0 Then statistic = Math.Sign(b - c) * Math.Max(Math.Abs(b - c) - 1, 0) / Math.Sqrt(b + c)
                Case Else : If seD > 0 Then statistic = d / seD
            End Select
            If statistic <> Missing Then
                lowerTail = NormalDistribution.NormalCdf(statistic)
                twoSided = 2 * (1 - NormalDistribution.NormalCdf(Math.Abs(statistic)))
            End If
        End If
        o.FourthStat.Statistic = statistic
        o.FourthStat.UnParam = twoSided
        o.SeventhStat.Statistic = statistic
        o.SeventhStat.UnParam = lowerTail

        Dim zEquivalence As Double = o.BetaPuiss
        With o.ConfidenceData
            .CI.Lower = d - zEquivalence * seD
            .CI.Upper = d + zEquivalence * seD
            .PValue = TwoOneSided(d, seD, .LowBound, .UpBound, 0)
            .PValue1 = TwoOneSided(d, seD, .LowBound, .UpBound, 1 / n)
            .Decision = Decision(.PValue, o.ProbThreshold)
            .Decision1 = Decision(.PValue1, o.ProbThreshold)
        End With
        With o.ConfidenceData2
            .CI.Lower = Missing : .CI.Upper = Missing : .PValue = Missing : .PValue1 = Missing
            If o.Table.Row1Total > 0 AndAlso o.Table.Col1Total > 0 Then
                Dim logRatio As Double = Math.Log(o.Table.Row1Total / o.Table.Col1Total)
                Dim seLog As Double = Math.Sqrt((b + c) / (o.Table.Row1Total * o.Table.Col1Total))
                .CI.Lower = Math.Exp(logRatio - zEquivalence * seLog)
                .CI.Upper = Math.Exp(logRatio + zEquivalence * seLog)
                .PValue = TwoOneSided(logRatio, seLog, Math.Log(.LowBound), Math.Log(.UpBound), 0)
                .PValue1 = TwoOneSided(logRatio, seLog, Math.Log(.LowBound), Math.Log(.UpBound), 1 / n)
            End If
            .Decision = Decision(.PValue, o.ProbThreshold)
            .Decision1 = Decision(.PValue1, o.ProbThreshold)
        End With
    End Sub

    ''' <summary>A proportion of n with its limits: Wald (ic 0) or Wilson score (ic 1).</summary>
    Private Sub SetProportion(ByVal p As Double, ByVal n As Double, ByVal z As Double, ByVal ic As Integer, ByRef result As PrintRecords.StatResult)
        result.Value = p
        If ic = 1 Then
            Dim centre As Double = (p + z * z / (2 * n)) / (1 + z * z / n)
            Dim half As Double = z * Math.Sqrt(p * (1 - p) / n + z * z / (4 * n * n)) / (1 + z * z / n)
            result.Lower = centre - half
            result.Upper = centre + half
        Else
            Dim half As Double = z * Math.Sqrt(p * (1 - p) / n)
            result.Lower = Math.Max(0, p - half)
            result.Upper = Math.Min(1, p + half)
        End If
    End Sub

    ''' <summary>The ratio of two paired margins with limits on the log scale (discordant pairs in the variance).</summary>
    Private Sub SetRatio(ByVal first As Double, ByVal second As Double, ByVal discordant As Double, ByVal z As Double, ByRef result As PrintRecords.EstimateLimits)
        result.Value = Missing : result.Lower = Missing : result.Upper = Missing
        If first <= 0 OrElse second <= 0 Then Exit Sub
        result.Value = first / second
        Dim seLog As Double = Math.Sqrt(discordant / (first * second))
        result.Lower = result.Value * Math.Exp(-z * seLog)
        result.Upper = result.Value * Math.Exp(z * seLog)
    End Sub

    ''' <summary>The larger p-value of the two one-sided z tests of estimate inside (low, high), each margin narrowed by correction.</summary>
    Private Function TwoOneSided(ByVal estimate As Double, ByVal se As Double, ByVal low As Double, ByVal high As Double, ByVal correction As Double) As Double
        If se <= 0 Then Return Missing
        Dim pLow As Double = 1 - NormalDistribution.NormalCdf((estimate - low - correction) / se)
        Dim pHigh As Double = 1 - NormalDistribution.NormalCdf((high - estimate - correction) / se)
        Return Math.Max(pLow, pHigh)
    End Function

    Private Function Decision(ByVal probability As Double, ByVal alpha As Double) As String
        If probability = Missing Then Return ""
        Return StringTable.GetString(If(probability < alpha, 796544, 1067885))
    End Function

    ''' <summary>
    ''' The p-value of the test on the side tail asks (0 as given, 1 the other tail, 1 - p) goes
    ''' to pValue; when it is at or below alpha, result is the rejection text followed by the
    ''' alternative, else "".
    ''' </summary>
    Sub EvaluateTest(ByVal tail As Integer, ByVal probability As Double, ByVal alpha As Double, ByVal rejectText As String, ByVal alternative As String, ByRef result As String, ByRef pValue As Double)
        pValue = If(probability = Missing, probability, If(tail = 1, 1 - probability, probability))
        result = If(pValue <> Missing AndAlso pValue <= alpha, rejectText & alternative, "")
    End Sub

End Module
End Namespace
