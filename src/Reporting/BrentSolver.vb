Imports SF = MathNet.Numerics.SpecialFunctions

Namespace Reporting
''' <summary>
''' Exact pieces of the two-by-two table analyses: the margins of a score table, binomial
''' coefficients, tails of the (noncentral) hypergeometric distribution of the first cell given
''' the margins, and the exact conditional limits of the odds ratio found from those tails.
''' </summary>
Module BrentSolver

    ''' <summary>
    ''' Fills the two group sizes of a score table from its cells (successes and failures of each
    ''' group) and marks the margins as filled.
    ''' </summary>
    Sub FillMargins(ByRef table As SectionVariable.P2TableType)
        table.N1 = table.Cell11 + table.Cell12
        table.N2 = table.Cell21 + table.Cell22
        table.MarginsSet = 1
    End Sub

    ''' <summary>Clears a hypothesis row before its settings are copied in.</summary>
    Sub InitTable(ByRef row As CategoryModels.HypothesisRowType)
        row = New CategoryModels.HypothesisRowType
    End Sub

    ''' <summary>Log of the binomial coefficient (total over count).</summary>
    Function LogBinomial(ByVal total As Double, ByVal count As Double) As Double
        Return SF.BinomialLn(CInt(Int(total)), CInt(Int(count)))
    End Function

    ''' <summary>
    ''' P(X &lt;= k) (lower = True) or P(X &gt;= k) of the first cell X given row totals r1, r2 and
    ''' first column total c, when the odds ratio is psi (psi 1 is Fisher's central case).
    ''' </summary>
    Private Function Tail(ByVal k As Integer, ByVal r1 As Integer, ByVal r2 As Integer, ByVal c As Integer, ByVal psi As Double, ByVal lower As Boolean) As Double
        Dim low As Integer = Math.Max(0, c - r2), high As Integer = Math.Min(r1, c)
        If k < low Then Return If(lower, 0.0#, 1.0#)
        If k > high Then Return If(lower, 1.0#, 0.0#)
        Dim logPsi As Double = Math.Log(psi)
        Dim logs(high - low) As Double
        Dim top As Double = Double.NegativeInfinity
        For x As Integer = low To high
            logs(x - low) = SF.BinomialLn(r1, x) + SF.BinomialLn(r2, c - x) + x * logPsi
            top = Math.Max(top, logs(x - low))
        Next
        Dim total As Double = 0, part As Double = 0
        For x As Integer = low To high
            Dim w As Double = Math.Exp(logs(x - low) - top)
            total += w
            If (lower AndAlso x <= k) OrElse (Not lower AndAlso x >= k) Then part += w
        Next
        Return part / total
    End Function

    ''' <summary>Probability = the lower (Tail 0) or upper (Tail 1) tail at Count, odds ratio Scale.</summary>
    Sub Evaluate(ByRef params As Boundaries.BoundParams)
        Dim r1 As Integer = CInt(Int(params.RowTotal1)), r2 As Integer = CInt(Int(params.RowTotal2))
        Dim c As Integer = CInt(Int(params.ColumnTotal)), k As Integer = CInt(Int(params.Count))
        Dim psi As Double = If(params.Scale > 0, params.Scale, 1.0#)
        params.Probability = Tail(k, r1, r2, c, psi, params.Tail = 0)
    End Sub

    ''' <summary>
    ''' Exact conditional limits of the odds ratio at level 1 - alpha: lower solves
    ''' P(X &gt;= n11; psi) = alpha / 2 and upper P(X &lt;= n11; psi) = alpha / 2, by bisection on
    ''' log psi. A limit at the edge of the support is 0 or 1.7E+308 (infinite).
    ''' </summary>
    Sub ExactOddsRatioLimits(ByVal alpha As Double, ByVal n11 As Double, ByVal n12 As Double, ByVal n21 As Double, ByVal n22 As Double, ByRef lower As Double, ByRef upper As Double)
        Dim a As Integer = CInt(Int(n11)), r1 As Integer = CInt(Int(n11 + n12)), r2 As Integer = CInt(Int(n21 + n22))
        Dim c As Integer = CInt(Int(n11 + n21))
        Dim low As Integer = Math.Max(0, c - r2), high As Integer = Math.Min(r1, c)
        Dim half As Double = alpha / 2
        lower = If(a <= low, 0.0#, SolveOdds(a, r1, r2, c, half, False))
        upper = If(a >= high, 1.7E+308, SolveOdds(a, r1, r2, c, half, True))
    End Sub

    Private Function SolveOdds(ByVal a As Integer, ByVal r1 As Integer, ByVal r2 As Integer, ByVal c As Integer, ByVal target As Double, ByVal lowerTail As Boolean) As Double
        ' The upper tail P(X >= a) rises with psi, the lower tail P(X <= a) falls.
        Dim lo As Double = -50, hi As Double = 50
        For i As Integer = 1 To 200
            Dim mid As Double = (lo + hi) / 2
            Dim p As Double = Tail(a, r1, r2, c, Math.Exp(mid), lowerTail)
            If (p > target) = lowerTail Then lo = mid Else hi = mid
            If hi - lo < 0.000000000001 Then Exit For
        Next
        Return Math.Exp((lo + hi) / 2)
    End Function

    ''' <summary>Rounds each cell of a table to the whole count it stands for.</summary>
    Sub Normalize(ByRef table As ReportTypes.ModelSpec)
        table.CellA = Math.Round(table.CellA)
        table.CellB = Math.Round(table.CellB)
        table.CellC = Math.Round(table.CellC)
        table.CellD = Math.Round(table.CellD)
    End Sub

    ''' <summary>
    ''' The function a root is sought for, by its code. 12: a limit of a difference of two
    ''' proportions at critical value |x| less a bound, the lower limit below x = 0 and the upper
    ''' above it (parameters(6) 1), or the reverse (0), so that it passes through the estimate at
    ''' 0 and crosses a bound on either side of it; parameters(1 to 4) are the cells,
    ''' parameters(5) the bound, parameters(7) the method of ErrorMetrics.ComputeBounds. Another
    ''' code has no function (NaN).
    ''' </summary>
    Private Function RootFunction(ByVal code As Integer, ByVal x As Double, ByVal parameters() As Double) As Double
        Select Case code
            Case 12
                Dim limits As ConfidenceLimits.ConLimType
                ErrorMetrics.ComputeBounds(CInt(parameters(7)), parameters(1), parameters(2), parameters(3), parameters(4), x, limits)
                If limits.Value = -1.7E+308 Then Return Double.NaN
                Return If((parameters(6) = 1) = (x < 0), limits.Lower, limits.Upper) - parameters(5)
        End Select
        Return Double.NaN
    End Function

    ''' <summary>
    ''' Steps from lo towards hi by stepSize (at most maxIterations steps) until the function of
    ''' code changes sign: low and high are the ends of that step; both are hi when it never does.
    ''' </summary>
    Sub BracketRoot(ByVal code As Integer, ByVal lo As Double, ByVal hi As Double, ByVal stepSize As Double, ByRef low As Double, ByRef high As Double, ByRef parameters() As Double, ByVal maxIterations As Integer)
        low = hi : high = hi
        If stepSize <= 0 Then Return
        Dim x As Double = lo, fx As Double = RootFunction(code, lo, parameters)
        For i As Integer = 1 To maxIterations
            Dim nextX As Double = Math.Min(x + stepSize, hi)
            Dim fNext As Double = RootFunction(code, nextX, parameters)
            If fx = 0 OrElse (Not Double.IsNaN(fx) AndAlso Not Double.IsNaN(fNext) AndAlso Math.Sign(fx) <> Math.Sign(fNext)) Then
                low = x : high = nextX
                Return
            End If
            If nextX >= hi Then Return
            x = nextX : fx = fNext
        Next
    End Sub

    ''' <summary>
    ''' The x in [low, high] where the function of code equals target, by Brent's method to
    ''' tolerance within maxIterations steps; -1.7E+308 when the ends do not bracket it or it is
    ''' not found.
    ''' </summary>
    Function FindRoot(ByVal code As Integer, ByVal target As Double, ByVal low As Double, ByVal high As Double, ByVal tolerance As Double, ByRef parameters() As Double, ByVal maxIterations As Integer) As Double
        Dim values() As Double = parameters
        Dim root As Double
        If low >= high Then Return -1.7E+308
        Try
            If MathNet.Numerics.RootFinding.Brent.TryFindRoot(Function(x) RootFunction(code, x, values) - target, low, high, tolerance, maxIterations, root) Then Return root
        Catch ex As ArithmeticException
        End Try
        Return -1.7E+308
    End Function

End Module
End Namespace
