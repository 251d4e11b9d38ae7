Namespace Reporting
''' <summary>The mixed models' tests of the fixed effects.</summary>
Module ContrastCalculator

    ''' <summary>
    ''' The Wald test of a term's columns (test.Columns) in section g's fit: F = b' C^-1 b / k, b the
    ''' columns' estimates, C their covariance (the inverse of X'V^-1 X) and k its rank, on k and
    ''' the test's denominator degrees of freedom.
    ''' </summary>
    Sub TestParameter(ByVal g As Integer, ByRef test As CategoryModels.LinTestType, ByRef section As Analysis3.MxM_PermType, ByRef name As String, ByRef xs() As Double, ByRef ys() As Double)
        Dim k As Integer = test.Columns.Length - 1
        Dim c(k, k) As Double, b(k) As Double
        For i As Integer = 1 To k
            b(i) = section.B(test.Columns(i))
            For j As Integer = 1 To k
                c(i, j) = section.XvX1(test.Columns(i), test.Columns(j))
            Next
        Next
        Dim inverse(,) As Double = Nothing, determinant As Double, deficient As Integer
        MatrixPrinter.InvertAndGetRank(0, c, inverse, k, determinant, deficient, 0.0)
        Dim quadratic As Double
        MatrixPrinter.ComputeQuadraticForm(k, b, inverse, quadratic)
        test.NumDF = k - deficient
        test.F = If(test.NumDF > 0, quadratic / test.NumDF, 0)
        test.Prob = If(test.NumDF > 0 AndAlso test.DenDF > 0, 1 - MathNet.Numerics.Distributions.FisherSnedecor.CDF(test.NumDF, test.DenDF, test.F), 1)
    End Sub

End Module
End Namespace
