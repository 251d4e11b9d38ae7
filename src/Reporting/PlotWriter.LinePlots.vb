Namespace Reporting
Partial Module PlotWriter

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
