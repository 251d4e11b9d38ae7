''' <summary>File > Import: a comma-separated file read by the import dialog lands in the data sheet.</summary>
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
        Using importer As New Reporting.ImportForm(source)
            importer.Show()
            importer.SecondChoiceBox.Text = "1"
            importer.LoadFile()
        End Using
        Dim sheet = Reporting.AppContext.ActiveDocument.GridForm.DataSheet
        Assert.Equal("Group", CStr(sheet.ColumnHeader.Cells(0, 1).Value))
        Assert.Equal(1.5, CDbl(sheet.GetValue(0, 0)))
        Assert.Equal(4.0, CDbl(sheet.GetValue(1, 1)))
    End Sub

End Class
