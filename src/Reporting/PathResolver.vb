' Resolves report file paths and reads small text files. ExpandPathPrefix replaces a recognised
' leading marker with a configured folder. ReadFileContent resolves bare names against the folder
' of FileDefaults.Name(0) and returns the text with two filtered characters removed.
Namespace Reporting
Module PathResolver
    ''' <summary>
    ''' Only mode 0 with a path longer than eight characters is rewritten; otherwise e comes back
    ''' unchanged.
    ''' </summary>
    Function ExpandPathPrefix(ByRef d As Integer, ByRef e As String) As String
        Dim j As Integer
        Dim m As String
        j = Len(e)
        ExpandPathPrefix = e
        Select Case d
            Case 0
                If j > 8 Then
                    If UCase(Left(e, 3)) = StringTable.GetString(1351261) Then
                        m = Right(e, j - 3)
                        ExpandPathPrefix = ReportSettings.ProgramDirectory & m
                    ElseIf UCase(Left(e, 13)) = StringTable.GetString(1351268) Then
                        m = Right(e, j - 13)
                        ExpandPathPrefix = ReportSettings.DocumentsDirectory & StringTable.GetString(162435) & ReportSettings.ProgramFolderName & m
                    End If
                End If
        End Select
    End Function

    Public Function ReadFileContent(ByRef d As String, ByRef e As String) As String
        Dim g, j As String
        ' Names containing either string-table entry are used as given; others are appended to the
        ' folder of FileDefaults.Name(0).
        If InStr(d, StringTable.GetString(162435)) Or InStr(d, StringTable.GetString(233980)) Then
            g = d
        Else
            j = FileHelper.GetDirectory(ReportSettings.FileDefaults.Name(0))
            g = j & d
        End If
        ' A missing file returns empty text with a message in e; on success e is not assigned.
        If Not FileHelper.FileExists(g) Then
            ReadFileContent = ""
            e = StringTable.GetString(459194)
            Exit Function
        End If
        Dim k As Integer, l As String
        k = FreeFile()
        FileOpen(k, g, OpenMode.Input, , , 1024)
        g = ""
        j = ""
        Do Until EOF(k)
            l = InputString(k, 1)
            If l = StringTable.GetString(339021) Or l = StringTable.GetString(327846) Then
                ' do nothing
            Else
                j = j & l
            End If
        Loop
        FileClose(k)
        ReadFileContent = j
        j = ""
    End Function

End Module
End Namespace
