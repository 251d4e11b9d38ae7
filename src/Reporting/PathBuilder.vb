Namespace Reporting
''' <summary>Files the program opens.</summary>
Module PathBuilder

    ''' <summary>1 when the file exists, else 0.</summary>
    Function GetFileExist(ByVal path As String) As Integer
        Return If(path <> "" AndAlso IO.File.Exists(path), 1, 0)
    End Function

End Module
End Namespace
