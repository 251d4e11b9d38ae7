Namespace Reporting
Partial Module PlotWriter

    ''' <summary>
    ''' Kind of line plot. Plot buttons store it as a number (PlotSubType) and the plot forms
    ''' read it back, and forest plots pass FENBEFEN.Enums._ForestSubType through it by number.
    ''' Pairs that share a value are the names the Weibull report uses for the same plot.
    ''' </summary>
    Public Enum ChartState
        Survival = 0
        Hazard = 1
        CumulativeHazard = 2
        CumulativeIncidence = 3
        HazardRatio = 4
        Reliability = 5
        Complement = 6
        Direct = 7
        Alternate = 8
        Standard = 9
        Grouped = 10
        Detailed = 11
        Compact = 12
        Simple = 13
        Stacked = 14
        [Single] = 15
        FirstSeries = 16
        SecondSeries = 17
        ThirdSeries = 18
        FourthSeries = 19
        FifthSeries = 20
        SeriesForecast = 21
        ResidualSeries = 22
        ProbabilityPlot = 23
        Difference = 23
        HazardPlot = 24
        Breslow = 24
        SurvivalPlot = 25
        Percent = 25
    End Enum

End Module
End Namespace
