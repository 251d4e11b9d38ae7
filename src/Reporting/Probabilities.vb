Namespace Reporting
''' <summary>Power of a test for a given sample size and standardized effect.</summary>
Module Probabilities

    ''' <summary>
    ''' Power of the two-sided one-sample t test at alpha 0.05 for n observations and the effect
    ''' size d (mean shift in standard deviations): noncentrality d sqrt(n), n - 1 degrees of freedom.
    ''' </summary>
    Function Evaluate(ByVal n As Double, ByVal effectSize As Double) As Double
        Return NormalDistribution.TTestPower(0, effectSize * Math.Sqrt(n), n - 1, 0.05)
    End Function

End Module
End Namespace
