Namespace Reporting
''' <summary>
''' The text file that the import dialog reads line by line. Its callers use several names for
''' the same open, read, end-of-file and close steps.
''' </summary>
Friend NotInheritable Class DataSession

    Private _reader As System.IO.StreamReader

    ''' <summary>
    ''' Opens path for reading (mode is Input at every caller); exclusive keeps other programs
    ''' from the file until it is closed. A file that cannot be opened throws.
    ''' </summary>
    Public Sub OpenFile(ByVal mode As FileHelper.FileMode, ByVal path As String, ByVal exclusive As Boolean)
        CloseFile()
        Dim share As System.IO.FileShare = If(exclusive, System.IO.FileShare.None, System.IO.FileShare.ReadWrite)
        _reader = New System.IO.StreamReader(New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, share))
    End Sub

    ''' <summary>OpenFile, returning True once the file is open.</summary>
    Public Function Open(ByVal mode As FileHelper.FileMode, ByVal path As String, ByVal exclusive As Boolean) As Boolean
        OpenFile(mode, path, exclusive)
        Return True
    End Function

    ''' <summary>Reads the next line into line; past the end, line is "".</summary>
    Public Sub ReadLine(ByRef line As String)
        line = If(_reader.ReadLine(), "")
    End Sub

    Public Sub LineInput(ByRef line As String)
        ReadLine(line)
    End Sub

    Public Sub GetLine(ByRef line As String)
        ReadLine(line)
    End Sub

    Public Function EndOfFile() As Boolean
        Return _reader.Peek() = -1
    End Function

    Public Function EOF() As Boolean
        Return EndOfFile()
    End Function

    Public Function AtEndOfFile() As Boolean
        Return EndOfFile()
    End Function

    ''' <summary>Closes the file; False when none was open.</summary>
    Public Function Close() As Boolean
        If _reader Is Nothing Then Return False
        _reader.Dispose()
        _reader = Nothing
        Return True
    End Function

    Public Sub CloseFile()
        Close()
    End Sub

End Class
End Namespace
