Namespace Reporting
''' <summary>Density traces of a box plot, one per group, by the program's own DensityTraceMath.</summary>
Module DensityCalculator

    ''' <summary>
    ''' Fills row g of traces with the density trace of group g: values(order(i)) is the i-th
    ''' smallest of the n values and groups(i) its group, as the box plot ranks them.
    ''' </summary>
    Sub Density_Trace(ByVal n As Integer, ByVal groupCount As Integer, ByVal values() As Double, ByVal order() As Integer, ByVal groups() As Integer, ByRef traces(,) As CategoryModels.DensityPoint, ByRef trace As ScatterPlots.DensityTraceType)
        ReDim traces(groupCount, trace.NumDensities)
        For g As Integer = 1 To groupCount
            Dim groupValues(n) As Double
            Dim count As Integer = 0
            For i As Integer = 1 To n
                If groups(i) = g Then
                    count += 1
                    groupValues(count) = values(order(i))
                End If
            Next
            Dim sortIndex(count) As Integer
            For i As Integer = 1 To count
                sortIndex(i) = i
            Next
            Dim points() As CategoryModels.DensityPoint = Nothing
            Dim modeX As Double
            DensityTraceMath.ComputeDensityTrace(count, groupValues, sortIndex, points, trace, modeX)
            For j As Integer = 1 To Math.Min(trace.NumDensities, UBound(points))
                traces(g, j) = points(j)
            Next
        Next
    End Sub

End Module
End Namespace
