Imports Reporting

''' <summary>
''' The program's spine: data typed into the main window's sheet, the procedure navigator, a
''' procedure's panel built from its layout, Run, and the report window that shows what it wrote.
''' </summary>
Public Class SpineTests

    ''' <summary>Opens the correlation matrix procedure (56) from the navigator's menu item.</summary>
    Private Shared Function OpenCorrelationPanel() As FENBEFEN.PanelFrm
        MenuSetup.ShowPassForm()
        AppContext.ActiveDocument.PassWindow.P_056_CorrMat_1.PerformClick()
        Return ReportSettings.PanelForms(56)
    End Function

    <Fact>
    Public Sub CorrelationMatrixOfTypedDataIsWrittenToTheReportWindow()
        Dim main As FENBEFEN.GridForm = AppContext.ActiveDocument.MainWindow
        main.Show()
        ' Pearson's r of (1, 2, 3, 4) and (2, 1, 4, 3): 3 / sqrt(5 * 5) = 0.6.
        Dim data(,) As String = {{"1", "2"}, {"2", "1"}, {"3", "4"}, {"4", "3"}}
        main.DataSheet.ClearRange(-1, -1, -1, -1, False)
        For row As Integer = 0 To 3
            main.DataSheet.SetText(row, 0, data(row, 0))
            main.DataSheet.SetText(row, 1, data(row, 1))
        Next
        Dim panel As FENBEFEN.PanelFrm = OpenCorrelationPanel()
        panel.Textbox1(1).Text = "1 2"
        panel.GetGreenButton().PerformClick()

        Dim path As String = IO.Path.GetTempFileName()
        ReportSettings.EditorHost.textControl1.Save(path, TXTextControl.StreamType.PlainText)
        Dim report As String = IO.File.ReadAllText(path)
        IO.File.Delete(path)
        Assert.Contains("C1" & vbTab & "1" & vbTab & "0.6", report)
        Assert.Contains("C2" & vbTab & "0.6" & vbTab & "1", report)
    End Sub

    <Fact>
    Public Sub PanelCaptionsAreTheStringTablePlaceholdersOfTheirIds()
        Dim panel As FENBEFEN.PanelFrm = OpenCorrelationPanel()
        Assert.Equal(StringTable.GetString(614416), panel.Label1(1).Text)
        Assert.Equal(StringTable.GetString(607666), panel.Label1(2).Text)
        Assert.NotEqual(panel.Label1(1).Text, panel.Label1(2).Text)
    End Sub

End Class
