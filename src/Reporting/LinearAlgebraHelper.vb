Imports MathNet.Numerics.LinearAlgebra

Namespace Reporting
''' <summary>The generalized symmetric eigenproblem of the canonical correlation report, by MathNet.Numerics.</summary>
Module LinearAlgebraHelper

    ''' <summary>
    ''' Solves a v = lambda b v for the symmetric a(1..n, 1..n) and the positive definite
    ''' b(1..m, 1..m) (m = n): eigenvalues(1..n) from largest to smallest and the eigenvectors as
    ''' the columns of vectors(1..n, 1..n), scaled so that v' b v = 1. status is 0, or 1 when b is
    ''' not positive definite. tolerance is not used.
    ''' </summary>
    Sub SymmetricEigen(ByVal a(,) As Double, ByVal n As Integer, ByVal b(,) As Double, ByRef vectors(,) As Double, ByRef eigenvalues() As Double, ByVal m As Integer, ByVal tolerance As Double, ByRef status As Integer)
        ReDim vectors(n, n)
        ReDim eigenvalues(n)
        status = 0
        Dim left As Matrix(Of Double) = Matrix(Of Double).Build.Dense(n, n, Function(i, j) a(i + 1, j + 1))
        Dim right As Matrix(Of Double) = Matrix(Of Double).Build.Dense(n, n, Function(i, j) b(i + 1, j + 1))
        Dim lower As Matrix(Of Double)
        Try
            lower = right.Cholesky().Factor
        Catch ex As ArgumentException
            status = 1
            Exit Sub
        End Try
        Dim inverse As Matrix(Of Double) = lower.Inverse()
        Dim reduced As Matrix(Of Double) = inverse * left * inverse.Transpose()
        reduced = (reduced + reduced.Transpose()) / 2
        Dim decomposition = reduced.Evd(Symmetricity.Symmetric)
        Dim back As Matrix(Of Double) = inverse.Transpose() * decomposition.EigenVectors
        Dim order() As Integer = Enumerable.Range(0, n).OrderByDescending(Function(k) decomposition.EigenValues(k).Real).ToArray()
        For k As Integer = 1 To n
            eigenvalues(k) = decomposition.EigenValues(order(k - 1)).Real
            For i As Integer = 1 To n
                vectors(i, k) = back(i - 1, order(k - 1))
            Next
        Next
    End Sub

End Module
End Namespace
