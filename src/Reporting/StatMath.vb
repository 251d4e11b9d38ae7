Namespace Reporting
''' <summary>The F and t functions the regression reports call under these names.</summary>
Module StatMath

    ''' <summary>F distribution function.</summary>
    Function ComputeRatio(ByVal f As Double, ByVal df1 As Double, ByVal df2 As Double) As Double
        Return NormalDistribution.FCdf(f, df1, df2)
    End Function

    ''' <summary>t quantile at the lower-tail probability p.</summary>
    Function Difference(ByVal p As Double, ByVal df As Double) As Double
        Return NormalDistribution.TQuantile(p, df)
    End Function

End Module
End Namespace
