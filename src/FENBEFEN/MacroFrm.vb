Namespace FENBEFEN
''' <summary>
''' Procedure 200: the macro window. It shows the macro file, lets the user pick another one and
''' plays it through the program's command dispatcher.
''' </summary>
Public Class MacroFrm

    ''' <summary>Closing the window frees its place among the procedures held in memory.</summary>
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Reporting.ReportSettings.Procs(Reporting.FormKind.MacroCalc).InMemory = 0
    End Sub

    Private Sub MacroFrm_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        TextBox_MacroFile.Text = Reporting.ReportSettings.DocumentInfo.MacroFileName
    End Sub

    Private Sub Button_Browse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Browse.Click
        Using d As New OpenFileDialog
            d.InitialDirectory = Reporting.ReportSettings.DocumentInfo.TemplateFolder
            d.FileName = TextBox_MacroFile.Text
            If d.ShowDialog(Me) = DialogResult.OK Then
                Reporting.ReportSettings.DocumentInfo.MacroFileName = d.FileName
                TextBox_MacroFile.Text = d.FileName
            End If
        End Using
    End Sub

    Private Sub Button_Play_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Play.Click
        If IO.File.Exists(TextBox_MacroFile.Text) Then Reporting.CommandDispatcher.PlayMacro(TextBox_MacroFile.Text)
    End Sub

End Class
End Namespace
