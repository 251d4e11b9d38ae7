Imports System.Globalization

Namespace Reporting
''' <summary>
''' The program reads its own text by position from a string table that is not shipped. Each entry
''' reads as a placeholder that names its position, such as ['1320766']: two positions never compare
''' equal, and the single quotes keep it literal where it serves as a number or date format.
''' </summary>
Module StringTable

    Function GetString(n As Integer) As String
        Return "['" & n.ToString(CultureInfo.InvariantCulture) & "']"
    End Function

    ''' <summary>True for a placeholder that GetString gives, as a whole.</summary>
    Function IsPlaceholder(text As String) As Boolean
        Return text IsNot Nothing AndAlso text.StartsWith("['") AndAlso text.EndsWith("']")
    End Function

End Module
End Namespace
