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

    ''' <summary>
    ''' Appends a point to a line plot. XYData grows ten slots at a time and holds the points from
    ''' index 1; the Y range is tracked. Callers trim XYData to NumDataPoints when done.
    ''' </summary>
    Public Sub AddPoint(ByVal x As Double, ByVal y As Double, ByVal lower As Double, ByVal upper As Double, ByVal censor As Integer, ByRef plot As ScatterPlots.LinePlotDataType)
        Dim size As Double = If(plot.XYData Is Nothing, -1, plot.XYData.GetUpperBound(0))
        plot.NumDataPoints += 1
        PlotHelpers.ExpandArrayAndTrackRange(plot.NumDataPoints, size, plot.XYData, plot.YMinMax.Min, plot.YMinMax.Max, y)
        With plot.XYData(plot.NumDataPoints)
            .X = x
            .Y = y
            .Lower = lower
            .Upper = upper
            .Censor = censor
        End With
    End Sub

    ''' <summary>A point without limits.</summary>
    Public Sub AddPoint(ByVal x As Double, ByVal y As Double, ByRef plot As ScatterPlots.LinePlotDataType)
        AddPoint(x, y, 0, 0, 0, plot)
    End Sub

End Module
End Namespace
