Namespace Reporting
''' <summary>
''' The moment tests of normality of one sample (D'Agostino's skewness, kurtosis and omnibus
''' tests), worked from the central moments that HypothesisTests.ComputeRankMoments leaves.
''' </summary>
Module NonparametricTests

    Private Const Missing As Double = -1.7E+308

    ''' <summary>Clears a result to missing values and asks for moments up to the fourth.</summary>
    Sub Initialize(ByRef result As Grid.NormTestType)
        result = New Grid.NormTestType
        result.MaxMoments = 4
        result.Skewness = Missing : result.Kurtosis = Missing
        result.Sb1z = Missing : result.Sb1Prob = Missing
        result.B2z = Missing : result.B2prob = Missing
        result.OmniK = Missing : result.OmniProb = Missing
    End Sub

    ''' <summary>
    ''' Fills the tests from n and the central moments (moments(2) to moments(4); sums holds the
    ''' matching sums and is not needed). The skewness test needs n &gt;= 8, the kurtosis test
    ''' n &gt;= 20 and the omnibus test both; a test that cannot be formed stays missing.
    ''' </summary>
    Sub Release(ByVal n As Double, ByRef sums() As Double, ByRef moments() As Double, ByRef result As Grid.NormTestType)
        If moments Is Nothing OrElse moments.Length < 5 OrElse n < 3 OrElse moments(2) <= 0 Then Return
        Dim m2 As Double = moments(2)
        result.Skewness = moments(3) / Math.Pow(m2, 1.5)
        result.Kurtosis = moments(4) / (m2 * m2)

        If n >= 8 Then
            Dim y As Double = result.Skewness * Math.Sqrt((n + 1) * (n + 3) / (6 * (n - 2)))
            Dim beta2 As Double = 3 * (n * n + 27 * n - 70) * (n + 1) * (n + 3) / ((n - 2) * (n + 5) * (n + 7) * (n + 9))
            Dim w2 As Double = -1 + Math.Sqrt(2 * (beta2 - 1))
            Dim delta As Double = 1 / Math.Sqrt(Math.Log(Math.Sqrt(w2)))
            Dim a As Double = Math.Sqrt(2 / (w2 - 1))
            Dim ya As Double = y / a
            result.Sb1z = delta * Math.Log(ya + Math.Sqrt(ya * ya + 1))
            result.Sb1Prob = 2 * (1 - NormalDistribution.NormalCdf(Math.Abs(result.Sb1z)))
        End If

        If n >= 20 Then
            Dim mean As Double = 3 * (n - 1) / (n + 1)
            Dim var As Double = 24 * n * (n - 2) * (n - 3) / ((n + 1) * (n + 1) * (n + 3) * (n + 5))
            Dim x As Double = (result.Kurtosis - mean) / Math.Sqrt(var)
            Dim rb1 As Double = 6 * (n * n - 5 * n + 2) / ((n + 7) * (n + 9)) * Math.Sqrt(6 * (n + 3) * (n + 5) / (n * (n - 2) * (n - 3)))
            Dim a As Double = 6 + 8 / rb1 * (2 / rb1 + Math.Sqrt(1 + 4 / (rb1 * rb1)))
            Dim t As Double = (1 - 2 / a) / (1 + x * Math.Sqrt(2 / (a - 4)))
            Dim cube As Double = Math.Sign(t) * Math.Pow(Math.Abs(t), 1.0# / 3)
            result.B2z = ((1 - 2 / (9 * a)) - cube) / Math.Sqrt(2 / (9 * a))
            result.B2prob = 2 * (1 - NormalDistribution.NormalCdf(Math.Abs(result.B2z)))
            If result.Sb1z <> Missing Then
                result.OmniK = result.Sb1z * result.Sb1z + result.B2z * result.B2z
                result.OmniProb = Math.Exp(-result.OmniK / 2)
            End If
        End If
    End Sub

End Module
End Namespace
