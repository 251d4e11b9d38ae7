Namespace Reporting
Partial Module IndexHelper

#Region "Loess"

    ''' <summary>
    ''' The four fields cache the robustness weights between calls: _robustX and _robustY are the
    ''' arrays last smoothed, _robustKey is that call's n, Q, P and NumIters, and _robustWeights
    ''' holds one weight per point (indexes 1 to n). The arrays are compared by reference, so
    ''' contents changed in place keep the old weights.
    ''' </summary>
    Private _robustX() As Double
    Private _robustY() As Double
    Private _robustKey As String
    Private _robustWeights() As Double

    ''' <summary>
    ''' The loess smooth at loess.X of the points (x(i), y(i)), i = 1 to loess.N: a polynomial of
    ''' degree loess.P fitted by weighted least squares to the loess.Q nearest points with tricube
    ''' weights, after loess.NumIters robustness passes (bisquare weights of the residuals).
    ''' </summary>
    Function EvaluateLoess(ByVal loess As PatternCatalog.LoessType, ByVal x() As Double, ByVal y() As Double) As Double
        Dim n As Integer = loess.N
        ' For example, n = 50, Q = 15, P = 1 and NumIters = 2 give "50|15|1|2"; a change in any of
        ' them reruns the passes.
        Dim key As String = n & "|" & loess.Q & "|" & loess.P & "|" & loess.NumIters
        If x IsNot _robustX OrElse y IsNot _robustY OrElse key <> _robustKey Then
            _robustX = x : _robustY = y : _robustKey = key
            ' Every weight starts at 1, so the first pass is a plain tricube fit, and with
            ' NumIters 0 the final fit uses no robustness weighting.
            ReDim _robustWeights(n)
            For i As Integer = 1 To n
                _robustWeights(i) = 1
            Next
            For pass As Integer = 1 To loess.NumIters
                Dim residuals(n) As Double
                For i As Integer = 1 To n
                    residuals(i) = Math.Abs(y(i) - LocalFit(x(i), x, y, n, loess.Q, loess.P, _robustWeights))
                Next
                Dim sorted(n - 1) As Double
                Array.Copy(residuals, 1, sorted, 0, n)
                Array.Sort(sorted)
                ' Median of the residuals at indexes 1 to n: for n = 5 it is sorted(2); for n = 4
                ' it is (sorted(1) + sorted(2)) / 2.
                Dim median As Double = If(n Mod 2 = 1, sorted(n \ 2), (sorted(n \ 2 - 1) + sorted(n \ 2)) / 2)
                ' A zero median ends the passes and keeps the weights of the previous pass; it
                ' also keeps 6 * median from being zero below.
                If median <= 0 Then Exit For
                For i As Integer = 1 To n
                    ' Bisquare with a cutoff of six medians: with median 0.5, a residual of 1.5
                    ' gives u = 0.5 and weight 0.5625, and a residual of 3 or more gives 0.
                    Dim u As Double = residuals(i) / (6 * median)
                    _robustWeights(i) = If(u < 1, (1 - u * u) * (1 - u * u), 0)
                Next
            Next
        End If
        Return LocalFit(loess.X, x, y, n, loess.Q, loess.P, _robustWeights)
    End Function

    Private Function LocalFit(ByVal x0 As Double, ByVal x() As Double, ByVal y() As Double, ByVal n As Integer, ByVal q As Integer, ByVal degree As Integer, ByVal robust() As Double) As Double
        ' q is held between 1 and n, and the degree between 0 and 2.
        q = Math.Max(1, Math.Min(q, n))
        degree = Math.Max(0, Math.Min(degree, 2))
        Dim distances(n - 1) As Double
        For i As Integer = 1 To n
            distances(i - 1) = Math.Abs(x(i) - x0)
        Next
        Array.Sort(distances)
        ' reach is the distance of the q-th nearest point; a point exactly at reach gets u = 1 and
        ' is skipped.
        Dim reach As Double = distances(q - 1)
        ' When the q nearest points all lie at x0, the tiny reach leaves only points at x0 with
        ' nonzero weight.
        If reach <= 0 Then reach = 1.0E-300
        ' Weighted normal equations for 1, (x - x0), (x - x0)^2.
        Dim size As Integer = degree + 1
        Dim a(size - 1, size - 1) As Double, b(size - 1) As Double
        For i As Integer = 1 To n
            Dim u As Double = Math.Abs(x(i) - x0) / reach
            If u >= 1 Then Continue For
            Dim w As Double = (1 - u * u * u) ^ 3 * robust(i)
            If w <= 0 Then Continue For
            Dim d As Double = x(i) - x0
            For r As Integer = 0 To degree
                For c As Integer = 0 To degree
                    a(r, c) += w * d ^ (r + c)
                Next
                b(r) += w * d ^ r * y(i)
            Next
        Next
        Dim matrix = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.DenseOfArray(a)
        Dim solution = matrix.Svd().Solve(MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.DenseOfArray(b))
        ' The basis is centred on x0, so the intercept solution(0) is the fitted value at x0.
        Return solution(0)
    End Function

#End Region

End Module
End Namespace
