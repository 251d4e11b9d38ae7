Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Help, About: the program's name, edition and version.
''' </summary>
Public NotInheritable Class AboutWindow
    Inherits HelpTextWindow

    Friend Sub ShowAbout()
        Text = ReportSettings.MenuName
        TextBox_Text.Text = ReportSettings.MenuName & vbCrLf & ReportSettings.Licensing.EditionName & vbCrLf & Application.ProductVersion
        ShowDialog()
    End Sub

End Class
End Namespace
