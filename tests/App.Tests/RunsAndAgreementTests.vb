Imports Reporting

''' <summary>The runs tests of the runs report and the kappa of the break tables, against values worked by hand.</summary>
Public Class RunsAndAgreementTests

    <Fact>
    Public Sub CountRunsFindsRunsAndTheLongest()
        ' 1 1 2 2 2 1: three runs, the longest of length 3 starting at 3 in category 2.
        Dim runs, longest, start, category, maxLength, total As Integer
        Dim lengths(,) As Integer = Nothing
        CountingHelpers.CountRuns(6, 2, {0, 1, 1, 2, 2, 2, 1}, runs, longest, start, category, maxLength, lengths, total)
        Assert.Equal(3, runs)
        Assert.Equal(3, longest)
        Assert.Equal(3, start)
        Assert.Equal(2, category)
        Assert.Equal(1, lengths(1, 1))
        Assert.Equal(1, lengths(2, 1))
        Assert.Equal(1, lengths(3, 2))
    End Sub

    <Fact>
    Public Sub ExactRunsTestsMatchTheirDistributions()
        ' Two of each category: 2, 3 or 4 runs, each with chance 1/3.
        Dim twoCategories As New ChartModels.ColumnSetting With {.CategoryCounts = {0, 2, 2}, .RunCount = 2}
        CountingHelpers.ExactTwoCategoryTest(twoCategories)
        Assert.Equal(1.0 / 3, twoCategories.Probability2, 10)
        Assert.Equal(1.0, twoCategories.Probability3, 10)
        ' Four values run up and down 1, 2 or 3 times in 2, 12 and 10 of the 24 orders.
        Dim upDown As New ChartModels.ColumnSetting With {.Count = 4, .RunCount = 3}
        CountingHelpers.ExactUpDownTest(upDown)
        Assert.Equal(10.0 / 24, upDown.Probability3, 10)
        Assert.Equal(20.0 / 24, upDown.Probability1, 10)
    End Sub

    <Fact>
    Public Sub KappaOfASquareTable()
        ' Agreement 35 of 50 (0.7), chance 0.5: kappa 0.4; a table that is not square gives none.
        Dim kappa As Options.MarginSet
        Dim table(,) As Double = {{0, 0, 0}, {0, 20, 5}, {0, 10, 15}}
        Assert.True(kappa.Calculate(2, 2, table, Nothing, Nothing, 95, Options.TestType.Primary))
        Assert.Equal(0.4, kappa.Estimate, 10)
        Assert.Equal(0.7, kappa.FootnoteValue, 10)
        Assert.True(kappa.LowerLimit < 0.4 AndAlso kappa.UpperLimit > 0.4)
        Assert.False(kappa.Calculate(2, 3, table, Nothing, Nothing, 95, Options.TestType.Primary))
    End Sub

End Class
