' Declares RegressionParams, a Friend structure of 27 public fields: scalars plus the Indices,
' Coefficients and Predictions arrays. Count and Degrees are stored apart from these arrays, so
' nothing keeps Count equal to the length of Indices.
Namespace Reporting

    Friend Structure RegressionParams
        ''' <summary>
        ''' Indices is Nothing by default, and copies of the structure share one array.
        ''' </summary>
        Dim Indices() As Integer
        Dim Count As Integer
        Dim Intercept As Double
        Dim Degrees As Integer
        Dim Slope As Double
        Dim Residual As Double
        Dim Variance As Double
        Dim Deviation As Double
        Dim Mean As Double
        Dim Median As Double
        Dim Threshold As Double
        Dim Iterations As Integer
        Dim Bias As Double
        Dim Weight As Double
        Dim Status As Integer
        Dim Lower As Double
        Dim Upper As Double
        Dim Rank As Integer
        Dim Alpha As Double
        Dim Beta As Double
        Dim Gamma As Double
        Dim Delta As Double
        Dim Epsilon As Double
        Dim Coefficients() As Double
        Dim Predictions() As Double
        Dim Tolerance As Double
        Dim Seed As Integer
    End Structure

End Namespace
