Namespace FENBEFEN
''' <summary>
''' Help, System Information: the operating system, the runtime, the processors, the memory the
''' program uses and the screen.
''' </summary>
Public NotInheritable Class SystemInfoWindow
    Inherits HelpTextWindow

    Friend Sub ShowInfo()
        TextBox_Text.Text = "OSVersion: " & Environment.OSVersion.ToString & vbCrLf & _
            "Version: " & Environment.Version.ToString & vbCrLf & _
            "Is64BitProcess: " & Environment.Is64BitProcess & vbCrLf & _
            "ProcessorCount: " & Environment.ProcessorCount & vbCrLf & _
            "WorkingSet: " & Environment.WorkingSet & vbCrLf & _
            "PrimaryScreen: " & Screen.PrimaryScreen.Bounds.Width & " x " & Screen.PrimaryScreen.Bounds.Height
        ShowDialog()
    End Sub

End Class
End Namespace
