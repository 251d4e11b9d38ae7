' Stand-in for the outside numerical library Extreme.Mathematics, which cannot be had (see
' README.md): only what the program's optimisation procedures call, written from those callers.
Namespace Extreme.Mathematics.Optimization

    ''' <summary>Whether a program's objective is minimised or maximised.</summary>
    Public Enum ExtremumType
        Minimum = 0
        Maximum = 1
    End Enum

    ''' <summary>The relation of a constraint's left side to its right side. The callers use both
    ''' spellings of each relation.</summary>
    Public Enum ConstraintType
        LessThanOrEqual = 0
        GreaterThanOrEqual = 1
        Equal = 2
        LessThanOrEqualTo = LessThanOrEqual
        GreaterThanOrEqualTo = GreaterThanOrEqual
        EqualTo = Equal
    End Enum

    ''' <summary>
    ''' The outcome of Solve. The callers pick one message for each of 1 to 5 and share one for
    ''' every other value.
    ''' </summary>
    Public Enum SolutionStatus
        NotSolved = 0
        Optimal = 1
        Infeasible = 2
        ''' <summary>The integer search stopped at its node limit with a solution in hand.</summary>
        Feasible = 3
        Unbounded = 4
        IterationLimit = 5
    End Enum

    ''' <summary>A decision variable: its objective coefficient, bounds and whether it is integer.</summary>
    Public Class LinearProgramVariable

        Friend ReadOnly Cost As Double
        Friend ReadOnly LowerBound As Double
        Friend ReadOnly UpperBound As Double
        Friend ReadOnly IsInteger As Boolean

        Friend Sub New(cost As Double, lowerBound As Double, upperBound As Double, isInteger As Boolean)
            Me.Cost = cost
            Me.LowerBound = lowerBound
            Me.UpperBound = upperBound
            Me.IsInteger = isInteger
        End Sub

    End Class

    ''' <summary>A linear constraint: coefficients by variable position, relation and right side.</summary>
    Public Class LinearConstraint

        Friend ReadOnly Coefficients() As Double
        Friend ReadOnly Relation As ConstraintType
        Friend ReadOnly RightHandSide As Double

        Friend Sub New(coefficients() As Double, relation As ConstraintType, rightHandSide As Double)
            Me.Coefficients = coefficients
            Me.Relation = relation
            Me.RightHandSide = rightHandSide
        End Sub

    End Class

End Namespace
