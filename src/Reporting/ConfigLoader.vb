Namespace Reporting
''' <summary>
''' The options dialog and the end of the program.
''' </summary>
Module ConfigLoader

    ''' <summary>
    ''' Saves the session's lists and closes the program.
    ''' </summary>
    Public Sub ExitApplication()
        ReportSettings.IsEnding = True
        DocumentMaintenance.SessionEnd()
        Application.Exit()
    End Sub

    Public Sub ExitApp()
        ExitApplication()
    End Sub

    ''' <summary>
    ''' Shows the options dialog over the active window.
    ''' </summary>
    Public Sub OptionsDlg()
        Dim page As Integer = 1
        With AppContext.ActiveDocument
            ProgressReporter.PlaceOptionsDialog(page, Form.ActiveForm, .OptionsForm)
            .OptionsForm.ShowDialog()
            .OptionsForm.Dispose()
        End With
    End Sub

End Module
End Namespace
