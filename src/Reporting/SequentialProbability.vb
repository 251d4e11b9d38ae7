Namespace Reporting
''' <summary>Binomial distribution function P(X &lt;= x) for n trials with success probability p.</summary>
Module SequentialProbability

    ''' <summary>
    ''' P(X &lt;= x) for X ~ Binomial(n, p); 0 below x = 0 and 1 from x = n. mode is not used.
    ''' </summary>
    Function CumulativeProbability(ByVal mode As Integer, ByVal x As Double, ByVal n As Double, ByVal p As Double) As Double
        If x < 0 Then Return 0
        If x >= n Then Return 1
        Return MathNet.Numerics.Distributions.Binomial.CDF(p, CInt(n), Math.Floor(x))
    End Function

    Function CumulativeBinomial(ByVal mode As Integer, ByVal x As Double, ByVal n As Double, ByVal p As Double) As Double
        Return CumulativeProbability(mode, x, n, p)
    End Function

    ''' <summary>Nothing to prepare: the distribution function is worked afresh for each n.</summary>
    Sub Initialize(ByVal n As Double)
    End Sub

End Module
End Namespace
