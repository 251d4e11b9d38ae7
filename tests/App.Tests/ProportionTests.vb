Imports Reporting

''' <summary>
''' The one-proportion procedures (ProportionIntervalCalculator: 57, 418, 419, 420) run through the panel's run
''' switch on typed counts: 7 successes in 20 trials.
''' </summary>
Public Class ProportionTests

    <Fact>
    Public Sub ExactIntervalAndTestOfOneProportion()
        ' Clopper-Pearson 95% limits of 7/20 are 0.1539 and 0.5922; the exact two-sided test of
        ' 0.5 is 2 P(X <= 7) = 0.263176.
        Dim report As String = Run(Function(p) p.P_057_Prop1, 57, {3, 0.5}, {18, 0})
        Assert.Contains("0.1539", report)
        Assert.Contains("0.5922", report)
        Assert.Contains("0.263175", report)
    End Sub

    <Theory>
    <InlineData(418, "0.749989")>
    <InlineData(419, "0.993534")>
    Public Sub OneSidedTestsMoveTheReferenceByTheMargin(ByVal procedure As Integer, ByVal probability As String)
        ' Reference 0.5, margin 0.1, higher proportions better (list 18 at 0): non-inferiority
        ' tests P(X >= 7 | 0.4), superiority P(X >= 7 | 0.6).
        Dim report As String = Run(If(procedure = 418, Function(p As FENBEFEN.PassForm) p.P_418_Prop1NI, Function(p As FENBEFEN.PassForm) p.P_419_Prop1Sup), procedure, {45, 0.5}, {3, 0.1}, {18, 0})
        Assert.Contains(probability, report)
    End Sub

    <Fact>
    Public Sub EquivalenceTestsBothLimits()
        ' Limits 0.35 - 0.2 and 0.35 + 0.2: P(X >= 7 | 0.15) = 0.021935, P(X <= 7 | 0.55) =
        ' 0.058034.
        Dim report As String = Run(Function(p) p.P_420_Prop1Eq, 420, {45, 0.35}, {49, 0.2}, {50, 0.2})
        Assert.Contains("0.021935", report)
        Assert.Contains("0.058034", report)
    End Sub

    <Fact>
    Public Sub CorrectedZTestAtTheHypothesizedProportion()
        ' 10 of 20 against 0.5: the continuity correction cannot carry the statistic past zero, so
        ' z is 0 and the two-sided probability 1, not -0.2236 and 0.823063.
        Dim report As String = Run(Function(p) p.P_057_Prop1, 57, {1, 10}, {3, 0.5}, {18, 0}, {21, 1})
        Assert.DoesNotContain("-0.2236", report)
        Assert.DoesNotContain("0.823063", report)
    End Sub

    ''' <summary>Opens the procedure's panel, sets its cells and runs it; returns the report's text.</summary>
    Private Shared Function Run(ByVal item As Func(Of FENBEFEN.PassForm, ToolStripMenuItem), ByVal procedure As Integer, ParamArray settings()() As Double) As String
        AppContext.ActiveDocument.MainForm.Show()
        MenuSetup.ShowPassForm()
        item(AppContext.ActiveDocument.PassWindow).PerformClick()
        Dim panel As FENBEFEN.PanelFrm = ReportSettings.PanelForms(procedure)
        ' Typed counts, 95% limits, tests at 0.05; the data summary, exact interval and exact test.
        For Each setting In {({7, 0}), ({1, 7}), ({2, 20}), ({4, 95}), ({5, 0.05}), ({12, 1}), ({13, 1}), ({19, 1}), ({25, 4}), ({26, 6})}.Concat(settings)
            panel.ControlDefs(CInt(setting(0))).Values(0) = setting(1)
        Next
        panel.RunProcedure()
        Dim path As String = IO.Path.GetTempFileName()
        ReportSettings.EditorHost.textControl1.Save(path, TXTextControl.StreamType.PlainText)
        Run = IO.File.ReadAllText(path)
        IO.File.Delete(path)
    End Function

End Class
