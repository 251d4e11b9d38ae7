Imports Reporting

''' <summary>
''' The randomization test the one-sample and paired procedures run (Outputs.ComputeT2), against
''' the t statistic worked by hand.
''' </summary>
Public Class MeanTestTests

    <Fact>
    Public Sub TSquaredIsTheSquaredTStatistic()
        ' 1, 2, 3, 4, 5 against 2: mean 3, variance 2.5, t = 1 / sqrt(2.5 / 5), t^2 = 2.
        Dim values() As Double = {0, 1, 2, 3, 4, 5}
        Dim control As SectionVariable.T2Type
        Outputs.ComputeT2(control, 5, 2.0, values, Nothing)
        Assert.Equal(2.0, control.T2O, 10)
        Assert.Equal(3.0, control.G(1).Mean(1), 10)
        Assert.Equal(-1.7E+308, control.MCProb)
    End Sub

    <Fact>
    Public Sub RandomizationProbabilityCountsSignChanges()
        ' Every difference from 0 is positive: only sign patterns as extreme as the data reach T2O.
        Dim values() As Double = {0, 1, 2, 3, 4, 5, 6}
        Dim control As SectionVariable.T2Type
        control.MCSamples = 2000
        Outputs.ComputeT2(control, 6, 0.0, values, Nothing)
        Assert.InRange(control.MCProb, 0.0, 0.1)
    End Sub

    <Fact>
    Public Sub TooFewValuesLeaveTheTestMissing()
        Dim values() As Double = {0, 4}
        Dim control As SectionVariable.T2Type
        Outputs.ComputeT2(control, 1, 0.0, values, Nothing)
        Assert.Equal(1, control.ErrFlag)
        Assert.Equal(-1.7E+308, control.T2O)
    End Sub

End Class
