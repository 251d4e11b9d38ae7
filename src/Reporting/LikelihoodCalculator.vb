Namespace Reporting
''' <summary>
''' The censored regression of life data: the stress transform of a regressor and the weighted
''' log-likelihood of a location-scale model on the (log) time scale, with exact, right-, left- and
''' interval-censored rows.
''' </summary>
Module LikelihoodCalculator

    ''' <summary>
    ''' A stress value on the regression scale: stressA / (x + stressB) when stressA is not 0
    ''' (such as the Arrhenius 11605 / (C + 273.16)); else ln x for log flag 1, log10 x for 2, x
    ''' itself for 0.
    ''' </summary>
    Function ComputeTransformedValue(ByVal x As Double, ByVal stressA As Double, ByVal stressB As Double, ByVal logFlag As Integer) As Double
        If stressA <> 0 Then Return stressA / (x + stressB)
        Select Case logFlag
            Case 1 : Return Math.Log(x)
            Case 2 : Return Math.Log10(x)
            Case Else : Return x
        End Select
    End Function

    ''' <summary>
    ''' Weighted log-likelihood of the rows with positive weight. Row i has location
    ''' sum over j of x(j, i) b(j), scale b(Nx1 + 1) (1 for distribution 4), response y(i), and for
    ''' interval rows the upper end upper(i). Distributions 1 to 3 are normal, 4, 5 and 8 smallest
    ''' extreme value, 6 and 7 logistic. Censor type 1 is a failure, 0 right-, 2 left- and 3
    ''' interval-censored. A scale that is not positive gives -1.7E+308.
    ''' </summary>
    Function ComputeLogLikelihood(ByVal reg As PoissonModels.CensorRegType, ByVal x(,) As Double, ByVal y() As Double, ByVal upper() As Double, ByVal weights() As Double, ByVal observations() As PoissonModels.ObservationRow) As Double
        Dim sigma As Double = If(reg.distribution = 4, 1, reg.B(reg.Nx1 + 1))
        If sigma <= 0 Then Return -1.7E+308
        Dim total As Double = 0
        For row As Integer = 1 To reg.N
            If weights(row) <= 0 Then Continue For
            Dim location As Double = 0
            For col As Integer = 1 To reg.Nx1
                location += x(col, row) * reg.B(col)
            Next
            Dim z As Double = (y(row) - location) / sigma
            Dim term As Double
            Select Case observations(row).CensorType
                Case 0 : term = Math.Log(Math.Max(1 - Cdf(reg.distribution, z), 1.0E-300))
                Case 2 : term = Math.Log(Math.Max(Cdf(reg.distribution, z), 1.0E-300))
                Case 3
                    Dim zUpper As Double = (upper(row) - location) / sigma
                    term = Math.Log(Math.Max(Cdf(reg.distribution, zUpper) - Cdf(reg.distribution, z), 1.0E-300))
                Case Else : term = LogDensity(reg.distribution, z) - Math.Log(sigma)
            End Select
            total += weights(row) * term
        Next
        Return total
    End Function

    Private Function Cdf(ByVal distribution As Integer, ByVal z As Double) As Double
        Select Case distribution
            Case 4, 5, 8 : Return NormalDistribution.ExtremeValueCdf(z)
            Case 6, 7 : Return NormalDistribution.LogisticCdf(z)
            Case Else : Return NormalDistribution.NormalCdf(z)
        End Select
    End Function

    Private Function LogDensity(ByVal distribution As Integer, ByVal z As Double) As Double
        Select Case distribution
            Case 4, 5, 8 : Return z - Math.Exp(z)
            Case 6, 7 : Return -z - 2 * Math.Log(1 + Math.Exp(-z))
            Case Else : Return -0.5 * Math.Log(2 * Math.PI) - z * z / 2
        End Select
    End Function

End Module
End Namespace
