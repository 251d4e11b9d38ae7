Namespace Reporting
''' <summary>
''' Long texts of a saved panel template are written as one item of the file: Encode escapes the
''' backslash and the line breaks, and Decode puts them back.
''' </summary>
Module TextFormatter

    Public Function Encode(ByVal text As Object) As String
        Return CStr(text).Replace("\", "\\").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    Public Function Decode(ByVal text As String) As String
        Dim result As New System.Text.StringBuilder
        Dim i As Integer = 0
        Do While i < Len(text)
            Dim ch As Char = text(i)
            If ch = "\"c AndAlso i + 1 < text.Length Then
                i += 1
                Select Case text(i)
                    Case "r"c : result.Append(vbCr)
                    Case "n"c : result.Append(vbLf)
                    Case Else : result.Append(text(i))
                End Select
            Else
                result.Append(ch)
            End If
            i += 1
        Loop
        Return result.ToString
    End Function

End Module
End Namespace
