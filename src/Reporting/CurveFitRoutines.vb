Namespace Reporting
''' <summary>
''' Shared pieces of the curve and nonlinear fits: the transforms a variable or response may take,
''' packed storage of a symmetric matrix (row-wise lower triangle, element (i, j) at
''' i(i - 1) / 2 + j, 1-based) and its Cholesky factor and solve. A parameter whose status is not 1
''' (held, or at a bound) takes no part in a solve.
''' </summary>
Module CurveFitRoutines

    Private Const Missing As Double = -1.7E+308

#Region "Transforms"

    ''' <summary>
    ''' The transform with the given number: 1 1/v^2, 2 1/v, 3 1/sqrt(v), 4 ln v, 5 sqrt v, 6 v,
    ''' 7 v^2, 8 v^3 (the option lists' order). 19 to 26 are the same eight for the denominator
    ''' terms of a rational model. A value outside a transform's domain, a missing value and a
    ''' number without a transform give -1.7E+308.
    ''' </summary>
    Function TransformValue(ByVal code As Integer, ByVal value As Double) As Double
        If value = Missing Then Return Missing
        If code > 18 Then code -= 18
        Select Case code
            Case 1 : If value = 0 Then Return Missing Else Return 1 / (value * value)
            Case 2 : If value = 0 Then Return Missing Else Return 1 / value
            Case 3 : If value <= 0 Then Return Missing Else Return 1 / Math.Sqrt(value)
            Case 4 : If value <= 0 Then Return Missing Else Return Math.Log(value)
            Case 5 : If value < 0 Then Return Missing Else Return Math.Sqrt(value)
            Case 6 : Return value
            Case 7 : Return value * value
            Case 8 : Return value * value * value
            Case Else : Return Missing
        End Select
    End Function

    ''' <summary>The inverse of TransformValue: a value on the transformed scale back on the original one.</summary>
    Function Untransform(ByVal code As Integer, ByVal value As Double) As Double
        If value = Missing Then Return Missing
        If code > 18 Then code -= 18
        Select Case code
            Case 1 : If value <= 0 Then Return Missing Else Return 1 / Math.Sqrt(value)
            Case 2 : If value = 0 Then Return Missing Else Return 1 / value
            Case 3 : If value <= 0 Then Return Missing Else Return 1 / (value * value)
            Case 4 : If value > 700 Then Return Missing Else Return Math.Exp(value)
            Case 5 : If value < 0 Then Return Missing Else Return value * value
            Case 6 : Return value
            Case 7 : If value < 0 Then Return Missing Else Return Math.Sqrt(value)
            Case 8 : Return Math.Sign(value) * Math.Pow(Math.Abs(value), 1.0# / 3)
            Case Else : Return Missing
        End Select
    End Function

    ''' <summary>
    ''' A back-transformed log-scale prediction estimates the median; times exp(sigma^2 / 2) it
    ''' estimates the mean. Other transforms are left as they are.
    ''' </summary>
    Function BiasCorrect(ByVal code As Integer, ByVal value As Double, ByVal sigma2 As Double, ByVal logSigma2 As Double) As Double
        If value = Missing Then Return Missing
        If code = 4 OrElse code = 22 Then Return value * Math.Exp(sigma2 / 2)
        Return value
    End Function

    Function InverseTransform(ByVal code As Integer, ByVal value As Double) As Double
        Return Untransform(code, value)
    End Function

    Function CorrectBias(ByVal code As Integer, ByVal value As Double, ByVal sigma2 As Double, ByVal logSigma2 As Double) As Double
        Return BiasCorrect(code, value, sigma2, logSigma2)
    End Function

#End Region

#Region "Packed symmetric matrices"

    ''' <summary>Position of element (i, j) of a symmetric matrix in its packed lower triangle.</summary>
    Function PackedIndex(ByVal i As Integer, ByVal j As Integer) As Integer
        If i < j Then Return j * (j - 1) \ 2 + i
        Return i * (i - 1) \ 2 + j
    End Function

    Function arr2subLM(ByVal i As Integer, ByVal j As Integer) As Integer
        Return PackedIndex(i, j)
    End Function

    ''' <summary>
    ''' Overwrites the packed matrix a with its Cholesky factor L (a = L L'), over the parameters
    ''' whose status is 1 (the fit report's forms pass a work vector in place of the tolerance); the others get a unit row. singular is set to 1 when a pivot falls to
    ''' tolerance times its diagonal or below, else left as it was.
    ''' </summary>
    Private Sub Factor(ByVal n As Integer, ByRef singular As Integer, ByVal tolerance As Double, ByVal active As Func(Of Integer, Boolean), ByRef a() As Double)
        For i As Integer = 1 To n
            Dim ii As Integer = PackedIndex(i, i)
            If Not active(i) Then
                For j As Integer = 1 To i - 1
                    a(PackedIndex(i, j)) = 0
                Next
                a(ii) = 1
                Continue For
            End If
            For j As Integer = 1 To i
                If Not active(j) Then
                    If j < i Then a(PackedIndex(i, j)) = 0
                    Continue For
                End If
                Dim sum As Double = a(PackedIndex(i, j))
                For k As Integer = 1 To j - 1
                    If active(k) Then sum -= a(PackedIndex(i, k)) * a(PackedIndex(j, k))
                Next
                If j < i Then
                    a(PackedIndex(i, j)) = sum / a(PackedIndex(j, j))
                Else
                    If sum <= tolerance * Math.Abs(a(ii)) OrElse sum <= 0 Then
                        singular = 1
                        a(ii) = 1
                    Else
                        a(ii) = Math.Sqrt(sum)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>Solves L L' x = b in place in b with the factor from Factor; inactive parameters get 0.</summary>
    Private Sub SolveFactor(ByVal n As Integer, ByVal active As Func(Of Integer, Boolean), ByVal a() As Double, ByRef b() As Double)
        For i As Integer = 1 To n
            If Not active(i) Then b(i) = 0 : Continue For
            Dim sum As Double = b(i)
            For k As Integer = 1 To i - 1
                If active(k) Then sum -= a(PackedIndex(i, k)) * b(k)
            Next
            b(i) = sum / a(PackedIndex(i, i))
        Next
        For i As Integer = n To 1 Step -1
            If Not active(i) Then Continue For
            Dim sum As Double = b(i)
            For k As Integer = i + 1 To n
                If active(k) Then sum -= a(PackedIndex(k, i)) * b(k)
            Next
            b(i) = sum / a(PackedIndex(i, i))
        Next
    End Sub

    Sub CholeskyDecompose(ByVal n As Integer, ByRef singular As Integer, ByVal tolerance As Double, ByVal status() As Integer, ByRef a() As Double)
        Factor(n, singular, tolerance, Function(i) status(i) = 1, a)
    End Sub

    Sub CholeskyDecompose(ByVal n As Integer, ByRef singular As Integer, ByVal tolerance As Double, ByVal status() As Double, ByRef a() As Double)
        Factor(n, singular, tolerance, Function(i) status(i) = 1, a)
    End Sub

    Sub CholeskySolve(ByVal n As Integer, ByVal packedSize As Integer, ByVal tolerance As Double, ByVal status() As Integer, ByVal a() As Double, ByRef b() As Double)
        SolveFactor(n, Function(i) status(i) = 1, a, b)
    End Sub

    Sub CholeskySolve(ByVal n As Integer, ByVal packedSize As Integer, ByVal tolerance As Double, ByVal status() As Double, ByVal a() As Double, ByRef b() As Double)
        SolveFactor(n, Function(i) status(i) = 1, a, b)
    End Sub

    Sub FactorHessian(ByVal n As Integer, ByRef singular As Integer, ByVal tolerance As Double, ByVal status() As Integer, ByRef a() As Double)
        CholeskyDecompose(n, singular, tolerance, status, a)
    End Sub

    Sub SolveHessian(ByVal n As Integer, ByVal packedSize As Integer, ByVal tolerance As Double, ByVal status() As Integer, ByVal a() As Double, ByRef b() As Double)
        CholeskySolve(n, packedSize, tolerance, status, a, b)
    End Sub

    Sub CholeskyDecomposeWithWork(ByVal n As Integer, ByRef singular As Integer, ByVal work() As Double, ByVal status() As Integer, ByRef a() As Double)
        CholeskyDecompose(n, singular, 0, status, a)
    End Sub

    Sub CholeskySolveWithWork(ByVal n As Integer, ByVal packedSize As Integer, ByVal work() As Double, ByVal status() As Integer, ByVal a() As Double, ByRef b() As Double)
        CholeskySolve(n, packedSize, 0, status, a, b)
    End Sub

    Sub FactorMatrix(ByVal n As Integer, ByRef singular As Integer, ByVal tolerance As Double, ByVal status() As Double, ByRef a() As Double)
        CholeskyDecompose(n, singular, tolerance, status, a)
    End Sub

    Sub SolveFactored(ByVal n As Integer, ByVal packedSize As Integer, ByVal tolerance As Double, ByVal status() As Double, ByVal a() As Double, ByRef b() As Double)
        CholeskySolve(n, packedSize, tolerance, status, a, b)
    End Sub

    Sub Decompose(ByVal n As Integer, ByRef singular As Integer, ByVal tolerance As Double, ByVal status() As Double, ByRef a() As Double)
        CholeskyDecompose(n, singular, tolerance, status, a)
    End Sub

    Sub Solve(ByVal n As Integer, ByVal packedSize As Integer, ByVal tolerance As Double, ByVal status() As Double, ByVal a() As Double, ByRef b() As Double)
        CholeskySolve(n, packedSize, tolerance, status, a, b)
    End Sub

#End Region

End Module
End Namespace
