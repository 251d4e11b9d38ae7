''' <summary>File > Import: a comma-separated file read through the import wizard lands in the data sheet.</summary>
Public Class ImportTests

    <Fact>
    Public Sub CsvFileLandsInDataSheet()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "import-test.csv")
        IO.File.WriteAllLines(path, {"Height,Group", "1.5,2", "3,4"})
        Dim source As New Reporting.Variables.FileInfoType
        ReDim source.Name(6)
        source.Name(0) = path
        source.Name(3) = IO.Path.GetFileName(path)
        source.Name(6) = source.Name(3)
        source.Type = Reporting.DataTypes._FileList.ASCII_CSV
        Using importer As New Reporting.ImportForm(source), closer As New Timer With {.Interval = 500}
            importer.Show()
            Assert.True(importer.ContentPanel.Bottom <= importer.ClientSize.Height, "the wizard's buttons lie outside its window")
            ' The names row is the entry after "none"; Finish imports and shows its message, which is closed.
            importer.SecondChoiceBox.SelectedIndex = 1
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.Close())
            closer.Start()
            importer.CancelButton.PerformClick()
        End Using
        Dim sheet = Reporting.AppContext.ActiveDocument.GridForm.DataSheet
        Assert.Equal("Group", CStr(sheet.ColumnHeader.Cells(0, 1).Value))
        Assert.Equal(1.5, CDbl(sheet.GetValue(0, 0)))
        Assert.Equal(4.0, CDbl(sheet.GetValue(1, 1)))
    End Sub

End Class
