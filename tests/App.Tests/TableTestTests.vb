Imports Reporting

''' <summary>Fisher's exact test of the two-proportion tables, against the hypergeometric probabilities worked by hand.</summary>
Public Class TableTestTests

    <Fact>
    Public Sub FisherExactTestMatchesHandComputation()
        ' Margins 4, 4 and 4 of 8: P(N11 = x) = 1, 16, 36, 16, 1 over 70.
        Dim table As New DataRecords.ColorSetting With {.N11 = 3, .N12 = 1, .N21 = 1, .N22 = 3, .Status = 1}
        TableTests.RunTableTests(table)
        Assert.Equal(34.0 / 70, table.FirstProbability, 10)
        Assert.Equal(69.0 / 70, table.SecondProbability, 10)
        Assert.Equal(17.0 / 70, table.ThirdProbability, 10)
        Assert.Equal(0, table.Status)
    End Sub

    <Fact>
    Public Sub EmptyTableLeavesProbabilitiesMissing()
        Dim table As New DataRecords.ColorSetting With {.Status = 1}
        TableTests.RunTableTests(table)
        Assert.Equal(-1.7E+308, table.FirstProbability)
        Assert.Equal(1, table.Status)
    End Sub

End Class
