Namespace Reporting
''' <summary>
''' The criteria SmoothingOptimizer.MinimizeBrent minimizes over one smoothing constant: the mean
''' squared one-step-ahead error of simple exponential smoothing of y(1..n), as differences
''' (additive) or relative to the forecast (multiplicative). The season length is not used.
''' Given fitted, the additive criterion puts the one-step forecasts of y(2..n) into it, and the
''' last level past n.
''' </summary>
Module ObjectiveFunctions

    Function AdditiveError(ByVal n As Integer, ByVal alpha As Double, ByVal seasonLength As Integer, ByVal y() As Double, Optional ByRef fitted() As Double = Nothing) As Double
        Return SmoothingError(n, alpha, y, False, fitted)
    End Function

    Function MultiplicativeError(ByVal n As Integer, ByVal alpha As Double, ByVal seasonLength As Integer, ByVal y() As Double) As Double
        Return SmoothingError(n, alpha, y, True, Nothing)
    End Function

    Private Function SmoothingError(ByVal n As Integer, ByVal alpha As Double, ByVal y() As Double, ByVal relative As Boolean, ByRef fitted() As Double) As Double
        If n < 2 Then Return 0
        Dim level As Double = y(1)
        Dim total As Double = 0
        For i As Integer = 2 To n
            Dim e As Double = y(i) - level
            If fitted IsNot Nothing Then fitted(i) = level
            If relative AndAlso level <> 0 Then e /= level
            total += e * e
            level += alpha * (y(i) - level)
        Next
        For i As Integer = n + 1 To If(fitted Is Nothing, 0, UBound(fitted))
            fitted(i) = level
        Next
        Return total / (n - 1)
    End Function

End Module
End Namespace
