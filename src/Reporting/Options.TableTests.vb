Namespace Reporting
Partial Friend NotInheritable Class Options

    Partial Public Structure MarginSet

        ''' <summary>
        ''' Kappa of the square table data(1 to rows, 1 to columns): Cohen's (Primary), weighted
        ''' with linear (Secondary) or quadratic (Tertiary) agreement weights. Sets the estimate,
        ''' its standard error and confidence limits at quality percent, and the test of no
        ''' agreement beyond chance (Statistic the kappa, Statistic2 its standard error under that
        ''' hypothesis, Parameter the z value, Probability one-sided and Probability2 two-sided).
        ''' Cohen's kappa also gets the largest kappa the margins allow (AuxiliaryValue) and the
        ''' observed share of agreement (FootnoteValue). False when the table is not square or
        ''' holds no disagreement chance.
        ''' </summary>
        Function Calculate(ByVal rows As Integer, ByVal columns As Integer, ByVal data(,) As Double, ByVal rowTitles() As String, ByVal columnTitles() As String, ByVal quality As Double, ByVal kind As TestType) As Boolean
            If rows <> columns OrElse rows < 2 Then Return False
            Dim k As Integer = rows
            Dim n As Double
            Dim rowShares(k), columnShares(k) As Double
            For i As Integer = 1 To k
                For j As Integer = 1 To k
                    n += data(i, j)
                    rowShares(i) += data(i, j)
                    columnShares(j) += data(i, j)
                Next
            Next
            If n <= 0 Then Return False
            Dim weights(k, k) As Double
            Dim observed, expected As Double
            For i As Integer = 1 To k
                rowShares(i) /= n
                columnShares(i) /= n
            Next
            For i As Integer = 1 To k
                For j As Integer = 1 To k
                    Select Case kind
                        Case TestType.Primary : weights(i, j) = If(i = j, 1, 0)
                        Case TestType.Secondary : weights(i, j) = 1 - Math.Abs(i - j) / (k - 1)
                        Case Else : weights(i, j) = 1 - ((i - j) / (k - 1)) ^ 2
                    End Select
                    observed += weights(i, j) * data(i, j) / n
                    expected += weights(i, j) * rowShares(i) * columnShares(j)
                Next
            Next
            If expected >= 1 Then Return False
            Dim kappa As Double = (observed - expected) / (1 - expected)
            Dim rowWeights(k), columnWeights(k) As Double
            For i As Integer = 1 To k
                For j As Integer = 1 To k
                    rowWeights(i) += columnShares(j) * weights(i, j)
                    columnWeights(j) += rowShares(i) * weights(i, j)
                Next
            Next
            Dim spread, nullSpread As Double
            For i As Integer = 1 To k
                For j As Integer = 1 To k
                    spread += data(i, j) / n * (weights(i, j) - (rowWeights(i) + columnWeights(j)) * (1 - kappa)) ^ 2
                    nullSpread += rowShares(i) * columnShares(j) * (weights(i, j) - (rowWeights(i) + columnWeights(j))) ^ 2
                Next
            Next
            Dim scale As Double = n * (1 - expected) ^ 2
            StandardError = Math.Sqrt(Math.Max(spread - (kappa - expected * (1 - kappa)) ^ 2, 0) / scale)
            Statistic2 = Math.Sqrt(Math.Max(nullSpread - expected ^ 2, 0) / scale)
            Estimate = kappa
            Statistic = kappa
            Dim z As Double = NormalDistribution.ComputeNormalQuantile(1 - (1 - quality / 100) / 2)
            LowerLimit = kappa - z * StandardError
            UpperLimit = kappa + z * StandardError
            If Statistic2 > 0 Then
                Parameter = kappa / Statistic2
                Probability = 1 - NormalDistribution.NormalCdf(Parameter)
                Probability2 = 2 * (1 - NormalDistribution.NormalCdf(Math.Abs(Parameter)))
            Else
                Parameter = -1.7E+308 : Probability = -1.7E+308 : Probability2 = -1.7E+308
            End If
            If kind = TestType.Primary Then
                Dim most As Double
                For i As Integer = 1 To k
                    most += Math.Min(rowShares(i), columnShares(i))
                Next
                AuxiliaryValue = (most - expected) / (1 - expected)
                FootnoteValue = observed
            End If
            Return True
        End Function

    End Structure

    ''' <summary>Fisher's exact test of the two-by-two table Cell11 to Cell22 (TableTests.RunTableTests).</summary>
    Shared Sub ApplyColorSetting(ByRef table As DataRecords.ColorSetting)
        table.N11 = table.Cell11 : table.N12 = table.Cell12
        table.N21 = table.Cell21 : table.N22 = table.Cell22
        TableTests.RunTableTests(table)
    End Sub

    ''' <summary>
    ''' Compares the two groups (rows 1 and 2) of a table over categories 1 to k (margins in
    ''' index 0) by the scores of the categories: their labels' values (a category whose label is
    ''' no number scores its place), or their mid-ranks when ranked (the rank-sum test).
    ''' </summary>
    Shared Sub AnalyzeTable(ByVal k As Integer, ByVal labels() As String, ByVal table(,) As Double, ByRef result As ReportRow, ByVal ranked As Boolean)
        Dim scores(k) As Double
        Dim below As Double
        For j As Integer = 1 To k
            If ranked Then
                scores(j) = below + (table(0, j) + 1) / 2
                below += table(0, j)
            Else
                scores(j) = If(IsNumeric(labels(j)), CDbl(labels(j)), j)
            End If
        Next
        ScoreTest(k, table, scores, result)
    End Sub

    ''' <summary>The score test of AnalyzeTable with the categories scored 1 to k (the trend test).</summary>
    Shared Sub AnalyzeAgreement(ByVal k As Integer, ByVal table(,) As Double, ByRef result As ReportRow)
        Dim scores(k) As Double
        For j As Integer = 1 To k
            scores(j) = j
        Next
        ScoreTest(k, table, scores, result)
    End Sub

    ''' <summary>
    ''' The linear score test of two groups: SupportData the first group's score sum T, Total
    ''' twice its mean under no difference, Statistic its standard error (permutation variance
    ''' n1 n2 / (n (n - 1)) Σ n(j) (s(j) - mean)²), Estimate the z value, Probability two-sided,
    ''' SecondProbability of a sum as small or smaller, ThirdProbability as large or larger, and
    ''' Measure the difference of the groups' mean scores.
    ''' </summary>
    Private Shared Sub ScoreTest(ByVal k As Integer, ByVal table(,) As Double, ByVal scores() As Double, ByRef result As ReportRow)
        Dim n1 As Double = table(1, 0), n2 As Double = table(2, 0), n As Double = table(0, 0)
        Dim sum1, sum2, mean As Double
        For j As Integer = 1 To k
            sum1 += scores(j) * table(1, j)
            sum2 += scores(j) * table(2, j)
            mean += scores(j) * table(0, j)
        Next
        result.Count = n
        result.DegreesOfFreedom = k - 1
        If n1 <= 0 OrElse n2 <= 0 Then
            result.Probability = -1.7E+308 : result.SecondProbability = -1.7E+308 : result.ThirdProbability = -1.7E+308
            Exit Sub
        End If
        mean /= n
        Dim spread As Double
        For j As Integer = 1 To k
            spread += table(0, j) * (scores(j) - mean) ^ 2
        Next
        result.SupportData = sum1
        result.Total = 2 * n1 * mean
        result.Measure = sum1 / n1 - sum2 / n2
        result.Statistic = Math.Sqrt(n1 * n2 / (n * (n - 1)) * spread)
        If result.Statistic > 0 Then
            result.Estimate = (sum1 - n1 * mean) / result.Statistic
            result.SecondProbability = NormalDistribution.NormalCdf(result.Estimate)
            result.ThirdProbability = 1 - result.SecondProbability
            result.Probability = 2 * Math.Min(result.SecondProbability, result.ThirdProbability)
        Else
            result.Estimate = 0
            result.Probability = 1 : result.SecondProbability = 1 : result.ThirdProbability = 1
        End If
    End Sub

End Class
End Namespace
