' Stand-in for the outside numerical library Extreme.Mathematics, which cannot be had (see
' README.md): only what the program's optimisation procedures call, written from those callers.
Namespace Extreme.Mathematics.Optimization

    ''' <summary>
    ''' A program rewritten over columns y >= 0: each variable is x = Offset + Map * y (its lower
    ''' bound plus a column, its upper bound minus a column, or the difference of two columns when
    ''' it has neither). Rows are the program's constraints in the order added, then one row
    ''' y &lt;= upper - lower for each variable bounded on both sides.
    ''' </summary>
    Friend Class StandardForm

        ''' <summary>A bound at or beyond this size counts as none (callers pass Double.MaxValue).</summary>
        Friend Const Unbounded As Double = 1.0E+300

        Friend ReadOnly Offset() As Double
        Friend ReadOnly Map(,) As Double
        Friend ReadOnly ColumnCount As Integer
        Friend ReadOnly Rows As New List(Of Double())
        Friend ReadOnly RightHandSides As New List(Of Double)
        Friend ReadOnly Relations As New List(Of ConstraintType)

        Friend Sub New(constraints As List(Of LinearConstraint), lower() As Double, upper() As Double)
            Dim n As Integer = lower.Length
            Dim column(n - 1), negative(n - 1) As Integer
            ReDim Offset(n - 1)
            For j As Integer = 0 To n - 1
                negative(j) = -1
                column(j) = ColumnCount
                ColumnCount += 1
                If lower(j) > -Unbounded Then
                    Offset(j) = lower(j)
                ElseIf upper(j) < Unbounded Then
                    Offset(j) = upper(j)
                Else
                    negative(j) = ColumnCount
                    ColumnCount += 1
                End If
            Next
            ReDim Map(n - 1, ColumnCount - 1)
            For j As Integer = 0 To n - 1
                Map(j, column(j)) = If(lower(j) <= -Unbounded AndAlso upper(j) < Unbounded, -1.0, 1.0)
                If negative(j) >= 0 Then Map(j, negative(j)) = -1.0
            Next

            For Each constraint As LinearConstraint In constraints
                Dim row(ColumnCount - 1) As Double
                Dim rhs As Double = constraint.RightHandSide
                For j As Integer = 0 To constraint.Coefficients.Length - 1
                    Dim a As Double = constraint.Coefficients(j)
                    If a = 0 Then Continue For
                    rhs -= a * Offset(j)
                    For k As Integer = 0 To ColumnCount - 1
                        row(k) += a * Map(j, k)
                    Next
                Next
                Add(row, constraint.Relation, rhs)
            Next
            For j As Integer = 0 To n - 1
                If lower(j) > -Unbounded AndAlso upper(j) < Unbounded Then
                    Dim row(ColumnCount - 1) As Double
                    row(column(j)) = 1.0
                    Add(row, ConstraintType.LessThanOrEqual, upper(j) - lower(j))
                End If
            Next
        End Sub

        Private Sub Add(row() As Double, relation As ConstraintType, rhs As Double)
            Rows.Add(row)
            Relations.Add(relation)
            RightHandSides.Add(rhs)
        End Sub

        ''' <summary>The variables at the columns y.</summary>
        Friend Function ToVariables(y() As Double) As Double()
            Dim x(Offset.Length - 1) As Double
            For j As Integer = 0 To x.Length - 1
                x(j) = Offset(j)
                For k As Integer = 0 To ColumnCount - 1
                    x(j) += Map(j, k) * y(k)
                Next
            Next
            Return x
        End Function

        ''' <summary>Map' * g: a linear objective over the variables as one over the columns.</summary>
        Friend Function ColumnCosts(g() As Double) As Double()
            Dim c(ColumnCount - 1) As Double
            For j As Integer = 0 To g.Length - 1
                For k As Integer = 0 To ColumnCount - 1
                    c(k) += Map(j, k) * g(j)
                Next
            Next
            Return c
        End Function

    End Class

End Namespace
