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
        ' The heading's trial notice shows the day the trial ends (today: no days left).
        Assert.Contains(Date.Today.ToShortDateString(), report)
    End Sub

    ''' <summary>
    ''' Names head the variables a run reads: those of a file read by File > Open's routine, of a
    ''' second file opened after it, and a name typed into the variable sheet.
    ''' </summary>
    <Fact>
    Public Sub CorrelationMatrixFindsTheNamesOfTheOpenedFileAndTypedNames()
        Dim main = AppContext.ActiveDocument.MainForm
        main.Show()
        Dim path As String = IO.Path.GetTempFileName()
        Dim run = Function(fields As String) MultivariateTests.RunWithFields(Nothing, Function(n) n.P_056_CorrMat_1, 56, 1, fields, 2, "", 9, "", 10, "")
        ' r of (1, 2, 3, 4) and (2, 1, 4, 3) is 0.6; of (1, 2, 3, 4) and (1, 3, 2, 5) 0.8315218.
        IO.File.WriteAllLines(path, {"Xa" & vbTab & "Yb", "1" & vbTab & "2", "2" & vbTab & "1", "3" & vbTab & "4", "4" & vbTab & "3"})
        main.OpenDataFile(path)
        Dim report = run("Xa Yb")
        ReportRun.AssertShows(report, 0.6, 0.0000001)
        Assert.Contains("Yb", report)
        IO.File.WriteAllLines(path, {"Pa" & vbTab & "Qb", "1" & vbTab & "1", "2" & vbTab & "3", "3" & vbTab & "2", "4" & vbTab & "5"})
        main.OpenDataFile(path)
        IO.File.Delete(path)
        report = run("1 2")
        Assert.Contains("Qb", report)
        Assert.DoesNotContain("Yb", report)
        main.VariableSheet.SetValue(0, 1, "Zc")
        ReportRun.AssertShows(run("Pa Zc"), 0.8315218, 0.0000001)
    End Sub

    ''' <summary>
    ''' The Weibull fit's panel (102) lays its first tab out again when it is shown: each field
    ''' where its type puts it, in the layout's order (the distribution below the variable).
    ''' </summary>
    <Fact>
    Public Sub PanelLaidOutAgainWhenShownKeepsTheLayoutOrder()
        MenuSetup.ShowPassForm()
        AppContext.ActiveDocument.PassWindow.P_102_WeibullFit1b.PerformClick()
        Dim panel As FENBEFEN.PanelFrm = ReportSettings.PanelForms(102)
        Assert.True(panel.Textbox1(1).Top < panel.Combobox1(2).Top)
        panel.Close()
    End Sub

    ''' <summary>
    ''' An error that a procedure's class lets out (the mixed model, 288, is not in this build) is
    ''' shown in a message box, and the run ends: the panel's menus come back for the next run.
    ''' </summary>
    <Fact>
    Public Sub ErrorOutOfAProcedureClassIsShownAndTheRunEnds()
        Dim shown As Integer = 0
        AppContext.ActiveDocument.MainForm.Show()
        MenuSetup.ShowPassForm()
        AppContext.ActiveDocument.PassWindow.P_288_MixModGen.PerformClick()
        Dim panel As FENBEFEN.PanelFrm = ReportSettings.PanelForms(288)
        Using closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick, Sub()
                                        Dim modal = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList()
                                        shown += modal.Count
                                        modal.ForEach(Sub(f) f.Close())
                                    End Sub
            closer.Start()
            panel.GetAboutMenu().PerformClick()
        End Using
        Assert.Equal(1, shown)
        Assert.Equal(0, ReportSettings.ProcedureRunState)
        Assert.True(panel.GetAboutMenu().Enabled)
        panel.Close()
    End Sub

    ''' <summary>
    ''' Clicks on Run that wait in the queue while the run starts (a double or triple click) are
    ''' turned away, the run goes on, and the next run runs too: r of (1, 2, 3, 4) and (1, 2, 4, 3)
    ''' is 0.8, of (1, 2, 3, 4) and (2, 1, 4, 3) 0.6.
    ''' </summary>
    <Fact>
    Public Sub RunClickedAgainWhileItStartsRunsOnceAndRunsAgainNextTime()
        Dim run = Function(rows()() As String, extraClicks As Integer) MultivariateTests.RunFromNavigator(rows, Function(n) n.P_056_CorrMat_1, 56,
            Sub(p)
                p.Textbox1(1).Text = "1 2"
                p.Textbox1(2).Text = ""
                p.Textbox1(9).Text = ""
                p.Textbox1(10).Text = ""
                For k As Integer = 1 To extraClicks
                    p.BeginInvoke(Sub() p.GetAboutMenu().PerformClick())
                Next
            End Sub)
        ReportRun.AssertShows(run({({"1", "1"}), ({"2", "2"}), ({"3", "4"}), ({"4", "3"})}, 2), 0.8, 0.0000001)
        Assert.Equal(0, ReportSettings.ProcedureRunState)
        ReportRun.AssertShows(run({({"1", "2"}), ({"2", "1"}), ({"3", "4"}), ({"4", "3"})}, 0), 0.6, 0.0000001)
    End Sub

    <Fact>
    Public Sub PanelCaptionsAreTheStringTablePlaceholdersOfTheirIds()
        Dim panel As FENBEFEN.PanelFrm = OpenCorrelationPanel()
        Assert.Equal(StringTable.GetString(614416), panel.Label1(1).Text)
        Assert.Equal(StringTable.GetString(607666), panel.Label1(2).Text)
        Assert.NotEqual(panel.Label1(1).Text, panel.Label1(2).Text)
    End Sub

End Class
