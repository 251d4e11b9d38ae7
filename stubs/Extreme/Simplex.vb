' Stand-in for the outside numerical library Extreme.Mathematics, which cannot be had (see
' README.md): only what the program's optimisation procedures call, written from those callers.
Namespace Extreme.Mathematics.Optimization

    ''' <summary>
    ''' The two-phase simplex method on a dense tableau: minimise c'y subject to rows
    ''' a'y (relation) b and y >= 0. Entering columns follow the most negative reduced cost, and
    ''' Bland's smallest-index rule after a degenerate pivot, so the method cannot cycle.
    ''' </summary>
    Friend Module Simplex

        Friend Const MaxPivots As Integer = 100000
        Friend Const Tolerance As Double = 0.000000001

        ''' <summary>
        ''' Returns Optimal, Infeasible, Unbounded or IterationLimit. On Optimal, y holds the
        ''' columns and duals(i) the change of the minimum per unit increase of row i's right side.
        ''' </summary>
        Friend Function Minimise(form As StandardForm, cost() As Double, ByRef y() As Double, ByRef duals() As Double) As SolutionStatus
            Dim m As Integer = form.Rows.Count
            Dim n As Integer = form.ColumnCount
            ' Columns: n structural, then per row a slack (<=), a surplus and an artificial (>=) or
            ' an artificial (=), after turning each row to a non-negative right side. unit(i) is
            ' the column that starts as row i's basic unit column.
            Dim width As Integer = n
            Dim sign(m - 1) As Double
            Dim relation(m - 1) As ConstraintType
            For i As Integer = 0 To m - 1
                sign(i) = If(form.RightHandSides(i) < 0, -1.0, 1.0)
                relation(i) = form.Relations(i)
                If sign(i) < 0 AndAlso relation(i) <> ConstraintType.Equal Then
                    relation(i) = If(relation(i) = ConstraintType.LessThanOrEqual, ConstraintType.GreaterThanOrEqual, ConstraintType.LessThanOrEqual)
                End If
                width += If(relation(i) = ConstraintType.GreaterThanOrEqual, 2, 1)
            Next
            Dim rhs As Integer = width
            Dim t(m - 1, width) As Double
            Dim basis(m - 1), unit(m - 1) As Integer
            Dim artificial(width - 1) As Boolean
            Dim nextColumn As Integer = n
            For i As Integer = 0 To m - 1
                For k As Integer = 0 To n - 1
                    t(i, k) = sign(i) * form.Rows(i)(k)
                Next
                t(i, rhs) = sign(i) * form.RightHandSides(i)
                If relation(i) = ConstraintType.GreaterThanOrEqual Then
                    t(i, nextColumn) = -1.0
                    nextColumn += 1
                End If
                t(i, nextColumn) = 1.0
                artificial(nextColumn) = relation(i) <> ConstraintType.LessThanOrEqual
                unit(i) = nextColumn
                basis(i) = nextColumn
                nextColumn += 1
            Next

            ' Phase 1: minimise the sum of the artificial columns.
            Dim phase1(width - 1) As Double
            For k As Integer = 0 To width - 1
                If artificial(k) Then phase1(k) = 1.0
            Next
            Dim pivots As Integer = 0
            Dim result As SolutionStatus = Iterate(t, basis, phase1, artificial, False, pivots)
            If result <> SolutionStatus.Optimal Then Return result
            Dim infeasibility As Double = 0.0
            Dim scale As Double = 1.0
            For i As Integer = 0 To m - 1
                If artificial(basis(i)) Then infeasibility += t(i, rhs)
                scale = Math.Max(scale, Math.Abs(form.RightHandSides(i)))
            Next
            If infeasibility > 0.0000001 * scale Then Return SolutionStatus.Infeasible
            ' Artificial columns left in the basis at zero are pivoted out where the row allows;
            ' a row that allows none is redundant and keeps its artificial at zero.
            For i As Integer = 0 To m - 1
                If Not artificial(basis(i)) Then Continue For
                For k As Integer = 0 To width - 1
                    If Not artificial(k) AndAlso Math.Abs(t(i, k)) > Tolerance Then
                        Pivot(t, basis, i, k)
                        Exit For
                    End If
                Next
            Next

            ' Phase 2: the program's own costs; artificial columns may no longer enter.
            Dim phase2(width - 1) As Double
            Array.Copy(cost, phase2, n)
            result = Iterate(t, basis, phase2, artificial, True, pivots)
            If result <> SolutionStatus.Optimal Then Return result

            ReDim y(n - 1)
            For i As Integer = 0 To m - 1
                If basis(i) < n Then y(basis(i)) = t(i, rhs)
            Next
            ' The reduced cost of row i's unit column is minus its dual value.
            ReDim duals(m - 1)
            Dim reduced() As Double = ReducedCosts(t, basis, phase2)
            For i As Integer = 0 To m - 1
                duals(i) = -sign(i) * reduced(unit(i))
            Next
            Return SolutionStatus.Optimal
        End Function

        ''' <summary>c_k - c_B' B^-1 a_k for every column of the tableau.</summary>
        Private Function ReducedCosts(t(,) As Double, basis() As Integer, c() As Double) As Double()
            Dim d() As Double = CType(c.Clone(), Double())
            For i As Integer = 0 To basis.Length - 1
                Dim cb As Double = c(basis(i))
                If cb = 0 Then Continue For
                For k As Integer = 0 To d.Length - 1
                    d(k) -= cb * t(i, k)
                Next
            Next
            Return d
        End Function

        Private Function Iterate(t(,) As Double, basis() As Integer, c() As Double, artificial() As Boolean, barArtificial As Boolean, ByRef pivots As Integer) As SolutionStatus
            Dim m As Integer = basis.Length
            Dim rhs As Integer = c.Length
            Dim bland As Boolean = False
            Do
                Dim d() As Double = ReducedCosts(t, basis, c)
                Dim entering As Integer = -1
                For k As Integer = 0 To c.Length - 1
                    If barArtificial AndAlso artificial(k) Then Continue For
                    If d(k) < -Tolerance AndAlso (entering < 0 OrElse (Not bland AndAlso d(k) < d(entering))) Then
                        entering = k
                        If bland Then Exit For
                    End If
                Next
                If entering < 0 Then Return SolutionStatus.Optimal

                Dim leaving As Integer = -1
                Dim best As Double = Double.PositiveInfinity
                For i As Integer = 0 To m - 1
                    If t(i, entering) <= Tolerance Then Continue For
                    Dim ratio As Double = t(i, rhs) / t(i, entering)
                    If ratio < best OrElse (ratio = best AndAlso basis(i) < basis(leaving)) Then
                        best = ratio
                        leaving = i
                    End If
                Next
                If leaving < 0 Then Return SolutionStatus.Unbounded

                pivots += 1
                If pivots > MaxPivots Then Return SolutionStatus.IterationLimit
                bland = best <= Tolerance
                Pivot(t, basis, leaving, entering)
            Loop
        End Function

        Friend Sub Pivot(t(,) As Double, basis() As Integer, row As Integer, column As Integer)
            Dim width As Integer = t.GetLength(1)
            Dim p As Double = t(row, column)
            For k As Integer = 0 To width - 1
                t(row, k) /= p
            Next
            For i As Integer = 0 To t.GetLength(0) - 1
                If i = row Then Continue For
                Dim f As Double = t(i, column)
                If f = 0 Then Continue For
                For k As Integer = 0 To width - 1
                    t(i, k) -= f * t(row, k)
                Next
            Next
            basis(row) = column
        End Sub

    End Module

End Namespace
