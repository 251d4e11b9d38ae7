''' <summary>File > Import: a comma-separated file read through the import wizard lands in the data sheet; a Lotus 1-2-3 file gets the import engine's answer.</summary>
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

    ''' <summary>
    ''' File > Import of a Lotus 1-2-3 file, chosen in the menu's file dialog: the import engine's answer
    ''' that it cannot read it, once, and the data sheet as it was.
    ''' </summary>
    <Fact>
    Public Sub LotusFileGetsTheEnginesCannotReadAnswer()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "import-test.wk1")
        IO.File.WriteAllLines(path, {"Height", "1.5"})
        Dim main = Reporting.AppContext.ActiveDocument.MainForm
        main.Show()
        main.DataSheet.SetText(0, 0, "7")
        Dim messages As New List(Of String)
        ' The file dialog takes the folder, then the path, in its name box (it opens in the desktop folder, which a
        ' fresh machine lacks); a message box's text is read from Mono's form.
        Using closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(w) w.Modal).ToList()
                                            If f.GetType().DeclaringType Is GetType(CommonDialog) Then
                                                For Each typed In {IO.Path.GetDirectoryName(path), path}
                                                    f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = typed
                                                    f.AcceptButton.PerformClick()
                                                Next
                                            Else
                                                Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                                If text IsNot Nothing Then messages.Add(CStr(text.GetValue(f)))
                                                f.Close()
                                            End If
                                        Next
                                    End Sub
            closer.Start()
            main.Menu_File_Import.PerformClick()
        End Using
        Assert.Equal({"The import engine reads Excel workbooks only; it cannot read import-test.wk1."}, messages)
        Assert.Equal("7", main.DataSheet.GetText(0, 0))
    End Sub

End Class
