Imports Reporting

''' <summary>
''' The one-proportion procedures (57, 418 non-inferiority, 419 superiority, 420 equivalence), opened
''' from the navigator's menu items and run from their panels on 7 successes typed in of 20, at 95 %
''' confidence and tests at 0.05. Expected values are worked independently (binomial sums, the
''' inverse beta, the normal distribution).
''' </summary>
Public Class OneProportionTests

    ''' <summary>The report's rows, each split into its cells.</summary>
    Private Shared Function Run(ByVal item As Func(Of FENBEFEN.PassForm, ToolStripMenuItem), ByVal id As Integer, ByVal ParamArray settings() As String) As List(Of String())
        AppContext.ActiveDocument.MainWindow.Show()
        MenuSetup.ShowPassForm()
        item(AppContext.ActiveDocument.PassWindow).PerformClick()
        Dim panel As FENBEFEN.PanelFrm = ReportSettings.PanelForms(id)
        panel.Textbox1(1).Text = "7"
        panel.Textbox1(2).Text = "20"
        panel.Combobox1(4).Text = "95"
        panel.Combobox1(5).Text = "0.05"
        ' "C45=0.5" types into combo box 45, "K19" checks box 19.
        For Each setting As String In settings
            Dim index As Integer = CInt(setting.Substring(1).Split("="c)(0))
            If setting.StartsWith("K") Then
                panel.Checkbox1(index).CheckState = CheckState.Checked
            Else
                panel.Combobox1(index).Text = setting.Split("="c)(1)
            End If
        Next
        panel.GetAboutMenu().PerformClick()
        Dim path As String = IO.Path.GetTempFileName()
        ReportSettings.EditorHost.textControl1.Save(path, TXTextControl.StreamType.PlainText)
        Dim report As String = IO.File.ReadAllText(path)
        IO.File.Delete(path)
        panel.Close()
        Return report.Split(New String() {StringTable.GetString(327846)}, StringSplitOptions.None).
            Select(Function(row) row.Split(New String() {StringTable.GetString(327389)}, StringSplitOptions.None)).ToList()
    End Function

    ''' <summary>The numbers of the rows whose first cell is first, their cells from the second on.</summary>
    Private Shared Function Rows(ByVal report As List(Of String()), ByVal first As String) As List(Of Double())
        Return report.Where(Function(r) r(0) = first).Select(Function(r) r.Skip(1).Where(Function(c) IsNumeric(c)).Select(Function(c) CDbl(c)).ToArray()).ToList()
    End Function

    <Fact>
    Public Sub OneProportionGivesTheIntervalsAndTestsOfTheTypedCounts()
        Dim report = Run(Function(w) w.P_057_Prop1, 57, "C3=0.5", "K13", "K16", "K19", "K20")
        ' Rows of the interval tables: successes, n, proportion, z, lower and upper limits.
        Dim limits = Rows(report, "7")
        Assert.Equal(2, limits.Count)
        ' Exact (Clopper-Pearson) limits, then the score (Wilson) limits.
        Assert.Equal(0.153909204784541, limits(0)(3), 9)
        Assert.Equal(0.592188534532828, limits(0)(4), 9)
        Assert.Equal(0.181191824101082, limits(1)(3), 9)
        Assert.Equal(0.567145723314764, limits(1)(4), 9)
        ' Tests at 0.5: the exact two-sided probability, then z = -0.15 / sqrt(0.25 / 20).
        Dim tests = report.Where(Function(r) r(0) = StringTable.GetString(1192741) & "0.5").ToList()
        Assert.Equal(0.263175964355469, CDbl(tests(0)(2)), 9)
        Assert.Equal(-1.34164078649987, CDbl(tests(1)(2)), 9)
        Assert.Equal(0.179712494879, CDbl(tests(1)(3)), 9)
    End Sub

    <Theory>
    <InlineData(418, 0.4, 0.749989328062178)>
    <InlineData(419, 0.6, 0.993534124647965)>
    Public Sub OneSidedTestsMoveTheReferenceByTheMargin(ByVal id As Integer, ByVal bound As Double, ByVal exactProbability As Double)
        Dim item As Func(Of FENBEFEN.PassForm, ToolStripMenuItem) = If(id = 418, Function(w As FENBEFEN.PassForm) w.P_418_Prop1NI, Function(w As FENBEFEN.PassForm) w.P_419_Prop1Sup)
        ' Reference 0.5, margin 0.1, higher proportions better: the upper tail P(X >= 7) at the bound.
        Dim report = Run(item, id, "C45=0.5", "C3=0.1", "K19")
        Dim test = report.Single(Function(r) r(0) = StringTable.GetString(1192775) & bound.ToString())
        Assert.Equal(exactProbability, CDbl(test(2)), 9)
    End Sub

    <Fact>
    Public Sub EquivalenceTestsBothLimitsAroundTheReference()
        ' Reference 0.5 within 0.2: P(X >= 7) at 0.3 and P(X <= 7) at 0.7.
        Dim report = Run(Function(w) w.P_420_Prop1Eq, 420, "C45=0.5", "C49=0.2", "C50=0.2", "K19")
        Dim lower = report.First(Function(r) r.Length > 1 AndAlso r(1) = StringTable.GetString(1192708) & "0.3")
        Dim upper = report.First(Function(r) r.Length > 1 AndAlso r(1) = StringTable.GetString(1192717) & "0.7")
        Assert.Equal(0.391990187799077, CDbl(lower(3)), 9)
        Assert.Equal(0.00127887960422022, CDbl(upper(3)), 9)
    End Sub

End Class
