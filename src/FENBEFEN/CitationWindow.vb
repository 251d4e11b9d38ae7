Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Help, Citation: the program's name, version and year, to copy into a reference.
''' </summary>
Public NotInheritable Class CitationWindow
    Inherits HelpTextWindow

    Private Sub CitationWindow_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        TextBox_Text.Text = ReportSettings.MenuName & " " & Application.ProductVersion & " (" & _
            System.IO.File.GetLastWriteTime(Application.ExecutablePath).Year & ")"
    End Sub

    Friend Sub ShowCitation()
        ShowDialog()
    End Sub

End Class
End Namespace
