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
        ' Pearson's r of (1, 2, 3, 4) and (2, 1, 4, 3): 3 / sqrt(5 * 5) = 0.6.
        Dim rows()() As String = {({"1", "2"}), ({"2", "1"}), ({"3", "4"}), ({"4", "3"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_056_CorrMat_1, 56, 
            Sub(p)
                p.Textbox1(1).Text = "1 2"
                ' The control variables' and output columns' default text is hidden in the string table.
                p.Textbox1(2).Text = ""
                p.Textbox1(9).Text = ""
                p.Textbox1(10).Text = ""
            End Sub)
        ReportRun.AssertShows(report, 0.6, 0.0000001)
    End Sub

    <Fact>
    Public Sub PanelCaptionsAreTheStringTablePlaceholdersOfTheirIds()
        Dim panel As FENBEFEN.PanelFrm = OpenCorrelationPanel()
        Assert.Equal(StringTable.GetString(614416), panel.Label1(1).Text)
        Assert.Equal(StringTable.GetString(607666), panel.Label1(2).Text)
        Assert.NotEqual(panel.Label1(1).Text, panel.Label1(2).Text)
    End Sub

End Class
