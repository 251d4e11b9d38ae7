' Stand-in for the outside numerical library Extreme.Mathematics, which cannot be had (see
' README.md): only what the program's optimisation procedures call, written from those callers.
Namespace Extreme.Mathematics

    ''' <summary>A vector of numbers, as the programs take coefficients and return solutions.</summary>
    Public Class Vector

        Private ReadOnly _values() As Double

        Private Sub New(values() As Double)
            _values = values
        End Sub

        ''' <summary>A vector holding a copy of the values.</summary>
        Public Shared Function Create(values() As Double) As Vector
            Return New Vector(CType(values.Clone(), Double()))
        End Function

        ''' <summary>A copy of the values, zero-based.</summary>
        Public Function ToArray() As Double()
            Return CType(_values.Clone(), Double())
        End Function

    End Class

End Namespace
