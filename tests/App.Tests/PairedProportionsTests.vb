Imports Reporting

''' <summary>The statistics of the paired proportions report (procedure 174), against values worked by hand.</summary>
Public Class PairedProportionsTests

    <Fact>
    Public Sub DiscordantPairsGiveTheTestsAndLimits()
        ' 40 and 43 concordant, 12 and 5 discordant pairs of 100: p1 0.52, p2 0.45.
        Dim o As PrintRecords.ReportOptions
        o.Table.Count11 = 40 : o.Table.Count12 = 12 : o.Table.Count21 = 5 : o.Table.Count22 = 43
        o.DeltaMuPoint5 = 1.959964 : o.BetaPuiss = 1.644854 : o.ProbThreshold = 0.05
        o.ConfidenceData.LowBound = -0.1 : o.ConfidenceData.UpBound = 0.1
        o.ConfidenceData2.LowBound = 0.8 : o.ConfidenceData2.UpBound = 1.25
        TextLayout.ComputeStatistics(o)
        Assert.Equal(0.07, o.ThirdStat.Value, 10)
        Assert.Equal(-0.0096, o.ThirdStat.Lower, 4)
        Assert.Equal(7 / Math.Sqrt(17), o.FourthStat.Statistic, 10)
        Assert.Equal(0.0896, o.FourthStat.UnParam, 4)
        ' Exact binomial test of 12 of the 17 discordant pairs.
        o.StatType = 2
        TextLayout.ComputeStatistics(o)
        Assert.Equal(0.1435, o.FourthStat.UnParam, 4)
        Assert.Equal(0.2302, o.ConfidenceData.PValue, 4)
    End Sub

End Class
