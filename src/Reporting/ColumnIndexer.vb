Namespace Reporting
''' <summary>Storage switches and the line plots of a Weibull report.</summary>
Module ColumnIndexer

    ''' <summary>1 when any of the stored results first To last has a column, else 0.</summary>
    Function CountRange(ByVal first As Integer, ByVal last As Integer, ByRef counts() As Integer, ByRef columns(,) As Integer) As Integer
        For item As Integer = first To Math.Min(last, UBound(counts))
            For j As Integer = 1 To Math.Min(counts(item), UBound(columns, 2))
                If columns(item, j) > 0 Then Return 1
            Next
        Next
        Return 0
    End Function

    ''' <summary>The step line of a group's empirical curve (WeibullCalculator.BuildCurvePlotData).</summary>
    Sub FillCdfLine(ByVal kind As PlotWriter.ChartState, ByVal group As Integer, ByRef data As PoissonModels.AnalysisData, ByRef rows() As PoissonModels.WeibullRowType, ByRef line As ScatterPlots.LinePlotDataType)
        WeibullCalculator.BuildCurvePlotData(kind, group, data, rows, line)
    End Sub

    ''' <summary>The fitted line of a group from its table of points (WeibullCalculator.BuildFittedLinePlot).</summary>
    Sub FillSurvivalLine(ByVal kind As PlotWriter.ChartState, ByVal group As Integer, ByVal points As Integer, ByRef data As PoissonModels.AnalysisData, ByRef table(,,) As Double, ByRef line As ScatterPlots.LinePlotDataType)
        WeibullCalculator.BuildFittedLinePlot(group, points, data, table, line)
    End Sub

    ''' <summary>A group's percentile line: the times table(group, m) against the fractions m / points.</summary>
    Sub FillPercentLine(ByVal group As Integer, ByVal points As Integer, ByRef data As PoissonModels.AnalysisData, ByRef table(,) As Double, ByRef covariance(,) As Double, ByRef confidence(,) As Double, ByRef line As ScatterPlots.LinePlotDataType)
        If points < 1 Then Exit Sub
        line.XMinMax.Min = data.XMin
        line.XMinMax.Max = data.XMax
        ReDim Preserve line.XYData(0)
        For m As Integer = 1 To points
            PlotWriter.AddPoint(table(group, m), m / points, line)
        Next
        ReDim Preserve line.XYData(line.NumDataPoints)
    End Sub

End Module
End Namespace
