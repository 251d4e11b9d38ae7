' Stand-in for the outside numerical library Extreme.Mathematics, which cannot be had (see
' README.md): only what the program's optimisation procedures call, written from those callers.
Namespace Extreme.Mathematics.Optimization

    ''' <summary>
    ''' A linear program over named variables, some of them integer. Solve finds the optimum with
    ''' the simplex method, and with depth-first branch and bound when there are integer variables.
    ''' </summary>
    Public Class LinearProgram

        ''' <summary>The integer search gives up after this many subproblems.</summary>
        Private Const MaxNodes As Integer = 100000
        Private Const IntegerTolerance As Double = 0.000001

        Friend ReadOnly Variables As New List(Of LinearProgramVariable)
        Friend ReadOnly VariableIndex As New Dictionary(Of String, Integer)
        Private ReadOnly _constraints As New List(Of LinearConstraint)
        Private _status As SolutionStatus
        Private _solution() As Double
        Private _duals() As Double
        Private _bestValue As Double
        Private _nodes As Integer
        Private _stopped As Boolean
        Private _rootStatus As SolutionStatus

        ''' <summary>Minimum unless set.</summary>
        Public Property ExtremumType As ExtremumType

        Public ReadOnly Property Status As SolutionStatus
            Get
                Return _status
            End Get
        End Property

        ''' <summary>The objective at the solution; NaN when Solve found none.</summary>
        Public ReadOnly Property OptimalValue As Double
            Get
                Return If(_solution Is Nothing, Double.NaN, Objective(_solution))
            End Get
        End Property

        ''' <summary>A variable with bounds 0 and no upper limit.</summary>
        Public Function AddVariable(name As String, cost As Double) As LinearProgramVariable
            Return Add(name, New LinearProgramVariable(cost, 0.0, Double.PositiveInfinity, False))
        End Function

        ''' <summary>A variable between the bounds; Double.MaxValue counts as no bound.</summary>
        Public Function AddVariable(name As String, cost As Double, lowerBound As Double, upperBound As Double) As LinearProgramVariable
            Return Add(name, New LinearProgramVariable(cost, lowerBound, upperBound, False))
        End Function

        Public Function AddIntegerVariable(name As String, cost As Double) As LinearProgramVariable
            Return Add(name, New LinearProgramVariable(cost, 0.0, Double.PositiveInfinity, True))
        End Function

        Public Function AddBinaryVariable(name As String, cost As Double) As LinearProgramVariable
            Return Add(name, New LinearProgramVariable(cost, 0.0, 1.0, True))
        End Function

        Private Function Add(name As String, variable As LinearProgramVariable) As LinearProgramVariable
            VariableIndex.Add(name, Variables.Count)
            Variables.Add(variable)
            Return variable
        End Function

        ''' <summary>A constraint whose coefficients follow the order the variables were added in.</summary>
        Public Function AddLinearConstraint(name As String, coefficients As Vector, type As ConstraintType, rightHandSide As Double) As LinearConstraint
            Dim constraint As New LinearConstraint(coefficients.ToArray(), type, rightHandSide)
            _constraints.Add(constraint)
            Return constraint
        End Function

        ''' <summary>The variables' values at the optimum, in the order added; NaN when none was found.</summary>
        Public Function Solve() As Vector
            Dim n As Integer = Variables.Count
            Dim lower(n - 1), upper(n - 1) As Double
            For j As Integer = 0 To n - 1
                lower(j) = Variables(j).LowerBound
                upper(j) = Variables(j).UpperBound
            Next
            _solution = Nothing
            _duals = Nothing
            _bestValue = Double.PositiveInfinity
            _nodes = 0
            _stopped = False
            _rootStatus = SolutionStatus.NotSolved
            Branch(lower, upper)

            If _solution IsNot Nothing Then
                _status = If(_stopped, SolutionStatus.Feasible, SolutionStatus.Optimal)
                Return Vector.Create(_solution)
            End If
            If _stopped Then
                _status = SolutionStatus.IterationLimit
            ElseIf _rootStatus = SolutionStatus.Unbounded Then
                _status = SolutionStatus.Unbounded
            Else
                _status = SolutionStatus.Infeasible
            End If
            Return Vector.Create(NaNs(n))
        End Function

        ''' <summary>
        ''' The shadow price of each constraint, in the order added: the change of the optimal
        ''' objective per unit increase of its right side. NaN when Solve found no solution.
        ''' </summary>
        Public Function GetDualSolution() As Vector
            Return Vector.Create(If(_duals, NaNs(_constraints.Count)))
        End Function

        Private Shared Function NaNs(count As Integer) As Double()
            Dim values(count - 1) As Double
            For i As Integer = 0 To count - 1
                values(i) = Double.NaN
            Next
            Return values
        End Function

        ''' <summary>+1 when minimising, -1 when maximising: every solver minimises Sense * objective.</summary>
        Friend ReadOnly Property Sense As Double
            Get
                Return If(ExtremumType = Optimization.ExtremumType.Maximum, -1.0, 1.0)
            End Get
        End Property

        Friend Overridable Function Objective(x() As Double) As Double
            Dim value As Double = 0.0
            For j As Integer = 0 To x.Length - 1
                value += Variables(j).Cost * x(j)
            Next
            Return value
        End Function

        ''' <summary>
        ''' Solves the program rewritten over columns, minimising Sense * objective. On Optimal, y
        ''' holds the columns and rowDuals(i) the change of that minimum per unit of row i's right side.
        ''' </summary>
        Friend Overridable Function SolveForm(form As StandardForm, ByRef y() As Double, ByRef rowDuals() As Double) As SolutionStatus
            Dim costs(Variables.Count - 1) As Double
            For j As Integer = 0 To costs.Length - 1
                costs(j) = Sense * Variables(j).Cost
            Next
            Return Simplex.Minimise(form, form.ColumnCosts(costs), y, rowDuals)
        End Function

        ''' <summary>
        ''' One subproblem of the integer search: the program without integrality, within the
        ''' bounds given, then a branch on the most fractional integer variable.
        ''' </summary>
        Private Sub Branch(lower() As Double, upper() As Double)
            _nodes += 1
            If _nodes > MaxNodes Then
                _stopped = True
                Return
            End If
            Dim form As New StandardForm(_constraints, lower, upper)
            Dim y() As Double = Nothing
            Dim rowDuals() As Double = Nothing
            Dim result As SolutionStatus = SolveForm(form, y, rowDuals)
            If _nodes = 1 Then _rootStatus = result
            If result = SolutionStatus.IterationLimit Then _stopped = True
            If result <> SolutionStatus.Optimal Then Return

            Dim x() As Double = form.ToVariables(y)
            Dim value As Double = Sense * Objective(x)
            If value >= _bestValue - 0.000000001 * (1.0 + Math.Abs(_bestValue)) Then Return

            Dim k As Integer = -1
            Dim worst As Double = IntegerTolerance
            For j As Integer = 0 To x.Length - 1
                If Variables(j).IsInteger AndAlso Math.Abs(x(j) - Math.Round(x(j))) > worst Then
                    worst = Math.Abs(x(j) - Math.Round(x(j)))
                    k = j
                End If
            Next
            If k < 0 Then
                For j As Integer = 0 To x.Length - 1
                    If Variables(j).IsInteger Then x(j) = Math.Round(x(j))
                Next
                _bestValue = value
                _solution = x
                ReDim _duals(_constraints.Count - 1)
                For i As Integer = 0 To _duals.Length - 1
                    _duals(i) = Sense * rowDuals(i)
                Next
                Return
            End If

            Dim saved As Double = upper(k)
            upper(k) = Math.Floor(x(k))
            Branch(lower, upper)
            upper(k) = saved
            saved = lower(k)
            lower(k) = Math.Ceiling(x(k))
            Branch(lower, upper)
            lower(k) = saved
        End Sub

    End Class

End Namespace
