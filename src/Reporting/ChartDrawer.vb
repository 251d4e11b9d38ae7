Imports MathNet.Numerics.LinearAlgebra

Namespace Reporting
''' <summary>
''' The exact probabilities of the Durbin-Watson statistic of a regression's residuals.
''' </summary>
Module ChartDrawer

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' The probabilities of a Durbin-Watson statistic dw.DW as small (PosProb, positive
    ''' autocorrelation) and as large (NegProb) under independent normal errors, for n rows of a
    ''' regression on numX predictors held in x (1 to n; a second predictor follows the first)
    ''' with an intercept unless noIntercept. d is distributed as a ratio of quadratic forms whose
    ''' weights are the eigenvalues of M A M (M the residual projection, A the Durbin-Watson
    ''' difference matrix); the probability comes from Imhof's integral. A missing statistic gives
    ''' -1 for both.
    ''' </summary>
    Sub CalcDurbinWatson(ByVal n As Integer, ByVal numX As Integer, ByVal noIntercept As Integer, ByVal x() As Double, ByVal crossProducts(,) As Double, ByRef dw As Regression.DurbinWatsonType)
        dw.PosProb = -1
        dw.NegProb = -1
        If dw.DW = Missing OrElse n < 3 OrElse x Is Nothing Then Exit Sub
        Dim columns As New List(Of Vector(Of Double))
        If noIntercept = 0 Then columns.Add(Vector(Of Double).Build.Dense(n, 1.0))
        For j As Integer = 0 To numX - 1
            Dim offset As Integer = j * n
            If x.Length - 1 < offset + n Then Exit For
            columns.Add(Vector(Of Double).Build.Dense(n, Function(i) x(offset + i + 1)))
        Next
        ' Orthonormal basis U of the predictors (Gram-Schmidt), so that M = I - U U'.
        Dim basis As New List(Of Vector(Of Double))
        For Each column As Vector(Of Double) In columns
            Dim v As Vector(Of Double) = column.Clone()
            For Each u As Vector(Of Double) In basis
                v -= u.DotProduct(v) * u
            Next
            Dim length As Double = v.L2Norm()
            If length > 0.000000001 Then basis.Add(v / length)
        Next
        Dim a As Matrix(Of Double) = Matrix(Of Double).Build.Dense(n, n)
        For i As Integer = 0 To n - 1
            a(i, i) = If(i = 0 OrElse i = n - 1, 1, 2)
            If i > 0 Then
                a(i, i - 1) = -1
                a(i - 1, i) = -1
            End If
        Next
        Dim m As Matrix(Of Double) = Matrix(Of Double).Build.DenseIdentity(n)
        For Each u As Vector(Of Double) In basis
            m -= u.OuterProduct(u)
        Next
        ' The residual space has n - k of the eigenvalues; the k of the predictors' space are 0.
        Dim eigenvalues As List(Of Double) = (m * a * m).Evd(Symmetricity.Symmetric).EigenValues.Select(Function(c) c.Real).OrderBy(Function(v) Math.Abs(v)).ToList()
        eigenvalues.RemoveRange(0, basis.Count)
        Dim statistic As Double = dw.DW
        Dim belowProbability As Double = ImhofBelowZero(eigenvalues.Select(Function(v) v - statistic).ToArray())
        dw.PosProb = Math.Min(Math.Max(belowProbability, 0), 1)
        dw.NegProb = 1 - dw.PosProb
    End Sub

    Sub ComputeDurbinWatson(ByVal n As Integer, ByVal numX As Integer, ByVal noIntercept As Integer, ByVal x() As Double, ByVal crossProducts(,) As Double, ByRef dw As Regression.DurbinWatsonType)
        CalcDurbinWatson(n, numX, noIntercept, x, crossProducts, dw)
    End Sub

    ''' <summary>
    ''' P(sum of weights(i) * z(i)^2 &lt; 0) for independent standard normal z, by Imhof (1961):
    ''' 1/2 - (1/pi) times the integral of sin(theta(u)) / (u rho(u)).
    ''' </summary>
    Private Function ImhofBelowZero(ByVal weights() As Double) As Double
        Dim scale As Double = If(weights.Length = 0, 0, weights.Max(Function(w) Math.Abs(w)))
        If scale = 0 Then Return 0.5
        Const Steps As Integer = 20000
        Dim upper As Double = 60 / scale
        Dim h As Double = upper / Steps
        Dim total As Double = 0
        For k As Integer = 1 To Steps
            Dim u As Double = (k - 0.5) * h
            Dim theta As Double = 0
            Dim logRho As Double = 0
            For Each w As Double In weights
                theta += Math.Atan(w * u)
                logRho += Math.Log(1 + w * w * u * u)
            Next
            total += Math.Sin(theta / 2) / (u * Math.Exp(logRho / 4))
        Next
        Return 0.5 - total * h / Math.PI
    End Function

End Module
End Namespace
