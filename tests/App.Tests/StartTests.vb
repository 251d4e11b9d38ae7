''' <summary>The program's start and its main data window's own data file.</summary>
Public Class StartTests

    <Fact>
    Public Sub MainWindowOpens()
        ' The form is disposed when the Using block ends, so it does not outlive the check.
        Using f As New Reporting.MainForm()
            f.Show()
            Assert.True(f.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub DataFileSavedAndOpenedAgainKeepsNamesAndValues()
        Using f As New Reporting.MainForm()
            f.Show()
            ' Row 0 of the variable sheet holds the column names: Weight for column 0, Group for
            ' column 1.
            f.VariableSheet.SetValue(0, 0, "Weight")
            f.VariableSheet.SetValue(0, 1, "Group")
            f.DataSheet.SetText(0, 0, "1.5")
            f.DataSheet.SetText(0, 1, "A")
            f.DataSheet.SetText(1, 0, "2.25")
            f.DataSheet.SetText(1, 1, "B")
            Dim path As String = IO.Path.GetTempFileName()
            f.SaveDataFile(path)
            ' The data sheet is emptied first, so the values read back must come from the file.
            f.DataSheet.ClearRange(-1, -1, -1, -1, False)
            f.OpenDataFile(path)
            IO.File.Delete(path)
            Assert.Equal("Weight", f.VariableSheet.GetText(0, 0))
            Assert.Equal("Group", f.VariableSheet.GetText(0, 1))
            ' One numeric cell and one text cell are checked, so both kinds of cell must survive
            ' the round trip.
            Assert.Equal("2.25", f.DataSheet.GetText(1, 0))
            Assert.Equal("B", f.DataSheet.GetText(1, 1))
        End Using
    End Sub

End Class
