Namespace Reporting
''' <summary>
''' The terms of the curve-fit models: term j of a model is its inner function Inn(j) (a
''' CurveFitRoutines transform number) of Mult(j) * x + Add(j), as the model labels write it,
''' "f (m* + a)".
''' </summary>
Partial Module GroupUpdater

    ''' <summary>
    ''' The value of one model term at x; -1.7E+308 when x is missing or outside the function's
    ''' domain.
    ''' </summary>
    Public Function TransformValue(ByVal inn As Integer, ByVal x As Double, ByVal add As Double, ByVal mult As Double) As Double
        If x = Missing Then Return Missing
        Return CurveFitRoutines.TransformValue(inn, mult * x + add)
    End Function

    Public Function EvaluateTerm(ByVal inn As Integer, ByVal x As Double, ByVal add As Double, ByVal mult As Double) As Double
        Return TransformValue(inn, x, add, mult)
    End Function

    Public Function InnF(ByVal inn As Integer, ByVal x As Double, ByVal add As Double, ByVal mult As Double) As Double
        Return TransformValue(inn, x, add, mult)
    End Function

    Public Function TransformTerm(ByVal inn As Integer, ByVal x As Double, ByVal add As Double, ByVal mult As Double) As Double
        Return TransformValue(inn, x, add, mult)
    End Function

End Module
End Namespace
