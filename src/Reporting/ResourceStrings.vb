Namespace Reporting
''' <summary>
''' Resource text, read from the same unshipped table as StringTable, so it shows as the same
''' placeholders.
''' </summary>
Module ResourceStrings

    Function GetText(n As Integer) As String
        Return StringTable.GetString(n)
    End Function

End Module
End Namespace
