''' <summary>The program's start: the application framework names the main data window.</summary>
Public Class StartTests

    <Fact>
    Public Sub MainWindowOpens()
        Using f As New Reporting.MainForm()
            f.Show()
            Assert.True(f.Visible)
        End Using
    End Sub

End Class
