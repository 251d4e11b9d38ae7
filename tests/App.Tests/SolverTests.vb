Imports Reporting

''' <summary>The packed Cholesky factor and solve of the fits: a solution, a held parameter and a singular matrix.</summary>
Public Class SolverTests

    <Fact>
    Public Sub PackedCholeskySolves()
        ' [4 2; 2 3] x = [2 1] has x = [0.5 0].
        Dim a() As Double = {0, 4, 2, 3}
        ' Index 0 of every array is unused. a packs the lower triangle row by row (a11 = 4, a21 =
        ' 2, a22 = 3), and b ends up holding the solution.
        Dim b() As Double = {0, 2, 1}
        ' Status 1 marks a parameter free; the held-parameter test below sets 0 for parameter 2.
        Dim status() As Integer = {0, 1, 1}
        Dim singular As Integer = 0
        ' The factor is built in a before CholeskySolve reads it, so the two calls must keep this
        ' order.
        CurveFitRoutines.CholeskyDecompose(2, singular, 0.0000001, status, a)
        CurveFitRoutines.CholeskySolve(2, 3, 0.0000001, status, a, b)
        Assert.Equal(0, singular)
        ' Check: 4(0.5) + 2(0) = 2 and 2(0.5) + 3(0) = 1.
        Assert.Equal(0.5, b(1), 12)
        Assert.Equal(0.0, b(2), 12)
    End Sub

    <Fact>
    Public Sub HeldParameterTakesNoStep()
        ' With parameter 2 held, 4 x1 = 2.
        Dim a() As Double = {0, 4, 2, 3}
        Dim b() As Double = {0, 2, 1}
        ' Parameter 2 is held, so only 4 x1 = 2 is solved and b(2) is expected to be exactly 0.
        Dim status() As Integer = {0, 1, 0}
        Dim singular As Integer = 0
        CurveFitRoutines.CholeskyDecompose(2, singular, 0.0000001, status, a)
        CurveFitRoutines.CholeskySolve(2, 3, 0.0000001, status, a, b)
        Assert.Equal(0.5, b(1), 12)
        Assert.Equal(0.0, b(2))
    End Sub

    <Fact>
    Public Sub SingularMatrixIsFlagged()
        ' For [1 1; 1 1], the second pivot after the first column is 1 - 1 * 1 = 0, below the
        ' tolerance 1e-7.
        Dim a() As Double = {0, 1, 1, 1}
        Dim status() As Integer = {0, 1, 1}
        Dim singular As Integer = 0
        CurveFitRoutines.CholeskyDecompose(2, singular, 0.0000001, status, a)
        Assert.Equal(1, singular)
        ' The same matrix is also given in full 1-based form to the other routine, which reports
        ' through an error code rather than a flag.
        Dim full(,) As Double = {{0, 0, 0}, {0, 1, 1}, {0, 1, 1}}
        Dim errorCode As Integer
        MatrixUtils.CholeskyDecompose(full, 2, errorCode)
        Assert.Equal(2, errorCode)
    End Sub

End Class
