' Stand-in for the outside numerical library Extreme.Mathematics, which cannot be had (see
' README.md): only what the program's optimisation procedures call, written from those callers.
Namespace Extreme.Mathematics.Optimization

    ''' <summary>
    ''' A linear program whose objective also has quadratic terms. Solve finds the optimum of a
    ''' convex program by Lemke's complementary pivoting on its optimality conditions.
    ''' </summary>
    Public Class QuadraticProgram
        Inherits LinearProgram

        Private Const MaxPivots As Integer = 100000

        ''' <summary>Quadratic coefficients by variable pair, the smaller position first.</summary>
        Private ReadOnly _quadratic As New Dictionary(Of Tuple(Of Integer, Integer), Double)

        ''' <summary>
        ''' Sets the coefficient of a pair. The objective's quadratic part is x'Hx / 2, and value is
        ''' the coefficient of x1 * x2 in x'Hx: H's entry on the diagonal, twice it off the
        ''' diagonal. This is how QPcode passes its matrix.
        ''' </summary>
        Public Sub SetQuadraticCoefficient(name1 As String, name2 As String, value As Double)
            Dim i As Integer = VariableIndex(name1)
            Dim j As Integer = VariableIndex(name2)
            _quadratic(Tuple.Create(Math.Min(i, j), Math.Max(i, j))) = value
        End Sub

        Friend Overrides Function Objective(x() As Double) As Double
            Dim value As Double = MyBase.Objective(x)
            For Each term As KeyValuePair(Of Tuple(Of Integer, Integer), Double) In _quadratic
                value += 0.5 * term.Value * x(term.Key.Item1) * x(term.Key.Item2)
            Next
            Return value
        End Function

        ''' <summary>
        ''' With rows turned to A y >= b, the optimality conditions of min c'y + y'Gy/2 are the
        ''' complementarity problem w = M z + q, w, z >= 0, w'z = 0 with z = (y, row multipliers),
        ''' M = [G, -A'; A, 0] and q = (c, -b). When Lemke's method ends on a ray there is no
        ''' solution: the linear program on the same rows tells infeasible from unbounded.
        ''' </summary>
        Friend Overrides Function SolveForm(form As StandardForm, ByRef y() As Double, ByRef rowDuals() As Double) As SolutionStatus
            Dim n As Integer = Variables.Count
            Dim columns As Integer = form.ColumnCount
            ' The Hessian over the variables, then g = c + H * Offset and G = Map' H Map over columns.
            Dim h(n - 1, n - 1) As Double
            For Each term As KeyValuePair(Of Tuple(Of Integer, Integer), Double) In _quadratic
                Dim i As Integer = term.Key.Item1
                Dim j As Integer = term.Key.Item2
                If i = j Then
                    h(i, i) += Sense * term.Value
                Else
                    h(i, j) += 0.5 * Sense * term.Value
                    h(j, i) += 0.5 * Sense * term.Value
                End If
            Next
            Dim g(n - 1) As Double
            For i As Integer = 0 To n - 1
                g(i) = Sense * Variables(i).Cost
                For j As Integer = 0 To n - 1
                    g(i) += h(i, j) * form.Offset(j)
                Next
            Next

            ' Each row as one or two rows a'y >= b; owner and sign lead each multiplier back.
            Dim rows As New List(Of Double())
            Dim bounds As New List(Of Double)
            Dim owner As New List(Of Integer)
            Dim signs As New List(Of Double)
            For r As Integer = 0 To form.Rows.Count - 1
                For Each s As Double In {1.0, -1.0}
                    Dim relation As ConstraintType = form.Relations(r)
                    If relation = ConstraintType.LessThanOrEqual AndAlso s > 0 Then Continue For
                    If relation = ConstraintType.GreaterThanOrEqual AndAlso s < 0 Then Continue For
                    Dim row(columns - 1) As Double
                    For k As Integer = 0 To columns - 1
                        row(k) = s * form.Rows(r)(k)
                    Next
                    rows.Add(row)
                    bounds.Add(s * form.RightHandSides(r))
                    owner.Add(r)
                    signs.Add(s)
                Next
            Next

            Dim p As Integer = columns + rows.Count
            Dim m(p - 1, p - 1) As Double
            Dim q(p - 1) As Double
            Dim c() As Double = form.ColumnCosts(g)
            For a As Integer = 0 To columns - 1
                q(a) = c(a)
                For b As Integer = 0 To columns - 1
                    For i As Integer = 0 To n - 1
                        If form.Map(i, a) = 0 Then Continue For
                        For j As Integer = 0 To n - 1
                            m(a, b) += form.Map(i, a) * h(i, j) * form.Map(j, b)
                        Next
                    Next
                Next
            Next
            For r As Integer = 0 To rows.Count - 1
                q(columns + r) = -bounds(r)
                For k As Integer = 0 To columns - 1
                    m(columns + r, k) = rows(r)(k)
                    m(k, columns + r) = -rows(r)(k)
                Next
            Next

            Dim z() As Double = Nothing
            Dim result As SolutionStatus = Lemke(m, q, z)
            If result = SolutionStatus.Unbounded Then
                If MyBase.SolveForm(form, y, rowDuals) = SolutionStatus.Infeasible Then Return SolutionStatus.Infeasible
                Return SolutionStatus.Unbounded
            End If
            If result <> SolutionStatus.Optimal Then Return result

            ReDim y(columns - 1)
            Array.Copy(z, y, columns)
            ReDim rowDuals(form.Rows.Count - 1)
            For r As Integer = 0 To rows.Count - 1
                rowDuals(owner(r)) += signs(r) * z(columns + r)
            Next
            Return SolutionStatus.Optimal
        End Function

        ''' <summary>
        ''' Lemke's method for w = M z + q, w, z >= 0, w'z = 0, with the lexicographic ratio test so
        ''' that it cannot cycle. Returns Optimal with z, Unbounded when it ends on a ray, or
        ''' IterationLimit.
        ''' </summary>
        Private Shared Function Lemke(m(,) As Double, q() As Double, ByRef z() As Double) As SolutionStatus
            Dim p As Integer = q.Length
            ReDim z(p - 1)
            Dim start As Integer = -1
            For i As Integer = 0 To p - 1
                If q(i) < 0 AndAlso (start < 0 OrElse q(i) < q(start)) Then start = i
            Next
            If start < 0 Then Return SolutionStatus.Optimal

            ' Columns: w 0 to p-1, z p to 2p-1, the artificial z0 at 2p, the right side at 2p+1.
            ' The tableau holds w - M z - z0 = q, with w as the first basis.
            Dim z0 As Integer = 2 * p
            Dim rhs As Integer = 2 * p + 1
            Dim t(p - 1, rhs) As Double
            Dim basis(p - 1) As Integer
            For i As Integer = 0 To p - 1
                t(i, i) = 1.0
                For k As Integer = 0 To p - 1
                    t(i, p + k) = -m(i, k)
                Next
                t(i, z0) = -1.0
                t(i, rhs) = q(i)
                basis(i) = i
            Next
            Dim leaving As Integer = basis(start)
            Simplex.Pivot(t, basis, start, z0)

            For pivots As Integer = 1 To MaxPivots
                Dim entering As Integer = If(leaving < p, leaving + p, leaving - p)
                Dim row As Integer = -1
                Dim best As Double = Double.PositiveInfinity
                For i As Integer = 0 To p - 1
                    If t(i, entering) > Simplex.Tolerance Then best = Math.Min(best, t(i, rhs) / t(i, entering))
                Next
                If Double.IsPositiveInfinity(best) Then Return SolutionStatus.Unbounded
                Dim tie As Double = best + Simplex.Tolerance * (1.0 + Math.Abs(best))
                For i As Integer = 0 To p - 1
                    If t(i, entering) <= Simplex.Tolerance OrElse t(i, rhs) / t(i, entering) > tie Then Continue For
                    If basis(i) = z0 Then
                        row = i
                        Exit For
                    End If
                    If row < 0 OrElse LexicographicallyLess(t, i, row, entering, p) Then row = i
                Next
                leaving = basis(row)
                Simplex.Pivot(t, basis, row, entering)
                If leaving = z0 Then
                    For i As Integer = 0 To p - 1
                        If basis(i) >= p AndAlso basis(i) < z0 Then z(basis(i) - p) = t(i, rhs)
                    Next
                    Return SolutionStatus.Optimal
                End If
            Next
            Return SolutionStatus.IterationLimit
        End Function

        ''' <summary>Compares rows a and b of B^-1 (the w columns), each divided by its entry in the entering column.</summary>
        Private Shared Function LexicographicallyLess(t(,) As Double, a As Integer, b As Integer, entering As Integer, p As Integer) As Boolean
            For k As Integer = 0 To p - 1
                Dim difference As Double = t(a, k) / t(a, entering) - t(b, k) / t(b, entering)
                If Math.Abs(difference) > Simplex.Tolerance Then Return difference < 0
            Next
            Return False
        End Function

    End Class

End Namespace
