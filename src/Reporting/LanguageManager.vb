Namespace Reporting
''' <summary>
''' Text of the program's own windows, read from the string table.
''' </summary>
Module LanguageManager

    Public Function GetStringByID(ByVal id As Integer) As String
        Return StringTable.GetString(id)
    End Function

End Module
End Namespace
