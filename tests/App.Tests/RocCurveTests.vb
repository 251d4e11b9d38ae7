Imports Reporting

''' <summary>The ROC curves' areas (CrossProducts.ComputeTests), against values worked by hand.</summary>
Public Class RocCurveTests

    ''' <summary>
    ''' One stratum, two criteria; negatives 1 and 2, positives 1.5 and 3 on both. The data pass
    ''' leaves the areas (0.75 each) and their DeLong covariance; the partial area over false
    ''' positive rates 0 to 0.5 takes only the negative 2 (placed at 0.25), a half of whose
    ''' positives lie above it: 0.5 / 2.
    ''' </summary>
    <Fact>
    Public Sub AreasPartialAreasAndPairedDifference()
        Dim format As SectionVariable.CellFormat
        format.BlockCount = 1 : format.ResponseCount = 2
        format.LowerLimit = 0 : format.UpperLimit = 0.5 : format.LimitWidth = 0.5
        format.LowerZ = -7 : format.UpperZ = 0
        Dim axes(1) As SectionVariable.AxisItem
        With axes(1)
            .UStat = {0, 0.75, 0.75}
            .Covariance = New Double(2, 2) {{0, 0, 0}, {0, 0.01, 0.005}, {0, 0.005, 0.02}}
            .N0 = New Double(2, 2) {{0, 0, 0}, {0, 2, 2}, {0, 2, 2}}
            .N1 = .N0
            ReDim .Responses(2)
            For r As Integer = 1 To 2
                .Responses(r).TotalN0 = 2 : .Responses(r).Sorted0 = {0, 1, 2} : .Responses(r).SortedFreqs0 = {0, 1, 1}
                .Responses(r).TotalN1 = 2 : .Responses(r).Sorted1 = {0, 1.5, 3} : .Responses(r).SortedFreqs1 = {0, 1, 1}
                .Responses(r).Stats0.Mean = 1.5 : .Responses(r).Stats0.StdDev = Math.Sqrt(0.5)
                .Responses(r).Stats1.Mean = 2.25 : .Responses(r).Stats1.StdDev = Math.Sqrt(1.125)
            Next
        End With
        Dim grid(,,,) As SectionVariable.GridCell = Nothing
        CrossProducts.ComputeTests(format, axes, grid)
        Dim curve As SectionVariable.GridCell = grid(1, 1, 1, 1)
        Assert.Equal(0.75, curve.Estimate(0), 10)
        Assert.Equal(0.1, curve.StdError(0), 10)
        Assert.Equal(0.25, curve.Estimate(1), 10)
        ' McClish: (1 + (0.25 - 0.125) / (0.5 - 0.125)) / 2.
        Assert.Equal(2.0 / 3, curve.Standardized, 10)
        ' Binormal: a = 0.75 / sd1, b = sd0 / sd1, area Phi(a / sqrt(1 + b^2)) = Phi(0.75 / sqrt(1.625)).
        Assert.Equal(NormalDistribution.NormalCdf(0.75 / Math.Sqrt(1.625)), curve.Binormal(0), 10)
        ' Paired: var 0.01 + 0.02 - 2 * 0.005.
        Assert.Equal(0.0, grid(1, 1, 1, 2).Estimate(0), 10)
        Assert.Equal(Math.Sqrt(0.02), grid(1, 1, 1, 2).StdError(0), 10)
    End Sub

End Class
