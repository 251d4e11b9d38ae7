Imports System.Numerics

Namespace Reporting
''' <summary>Cube roots, polynomial roots and the upper Cholesky factor the proportion and matrix routines use.</summary>
Module RationalFitFunctions

    ''' <summary>The real cube root, negative for a negative value.</summary>
    Function CubeRoot(ByVal value As Double) As Double
        Return Math.Sign(value) * Math.Pow(Math.Abs(value), 1.0# / 3)
    End Function

    ''' <summary>
    ''' The roots of coefficients(1) + coefficients(2) x + ... + coefficients(degree + 1) x^degree
    ''' into realParts(1..degree) and imaginaryParts(1..degree); status 0, or 1 when the leading
    ''' coefficient is 0. mode and tolerance are not used.
    ''' </summary>
    Sub PolynomialRoots(ByVal mode As Integer, ByVal degree As Integer, ByVal tolerance As Double, ByVal coefficients() As Double, ByRef realParts() As Double, ByRef imaginaryParts() As Double, ByRef status As Integer)
        ReDim realParts(degree)
        ReDim imaginaryParts(degree)
        status = 0
        If coefficients(degree + 1) = 0 Then status = 1 : Exit Sub
        Dim ascending(degree) As Double
        Array.Copy(coefficients, 1, ascending, 0, degree + 1)
        Dim roots() As Complex = MathNet.Numerics.FindRoots.Polynomial(ascending)
        For k As Integer = 1 To Math.Min(degree, roots.Length)
            realParts(k) = roots(k - 1).Real
            imaginaryParts(k) = roots(k - 1).Imaginary
        Next
    End Sub

    ''' <summary>
    ''' The upper triangular factor U of the symmetric a(1..n, 1..n), a = U' U, into factor. status
    ''' is 0, or the row whose pivot falls to tolerance or below (that row is left 0).
    ''' </summary>
    Sub CholeskyDecompose(ByVal n As Integer, ByVal a(,) As Double, ByRef factor(,) As Double, ByVal tolerance As Double, ByVal shift As Double, ByVal secondTolerance As Double, ByRef status As Integer)
        ReDim factor(n, n)
        status = 0
        For i As Integer = 1 To n
            Dim sum As Double = a(i, i) + shift
            For k As Integer = 1 To i - 1
                sum -= factor(k, i) * factor(k, i)
            Next
            If sum <= tolerance Then
                If status = 0 Then status = i
                Continue For
            End If
            factor(i, i) = Math.Sqrt(sum)
            For j As Integer = i + 1 To n
                Dim value As Double = a(i, j)
                For k As Integer = 1 To i - 1
                    value -= factor(k, i) * factor(k, j)
                Next
                factor(i, j) = value / factor(i, i)
            Next
        Next
    End Sub

End Module
End Namespace
