Namespace Reporting
''' <summary>Numbers read from the fields of the program's settings.</summary>
Module IntegerParser

    ''' <summary>The whole number at the start of a field (0 when there is none).</summary>
    Function ParseInteger(ByVal text As String) As Integer
        Return CInt(Fix(Val(If(text, ""))))
    End Function

    ''' <summary>A field as a number; an empty or non-numeric field gives -1, which callers take as unset.</summary>
    Sub ParseValue(ByVal text As Object, ByRef value As Double)
        value = If(IsNumeric(text), CDbl(text), -1)
    End Sub

End Module
End Namespace
