Imports Reporting

''' <summary>
''' The control chart procedures run from their menu items on data typed into the sheet, their
''' panels' fields set as a user sets them, the reports against values worked independently
''' (python: the subgroup means, ranges and standard deviations, c4(3) = 0.886227, and the p, np, c
''' and u limits from their usual formulas). Plots are off, as the panels start (metafiles cannot be
''' read back under Mono).
''' </summary>
Public Class ControlChartJobTests

    ''' <summary>Six subgroups of three in rows (C1 to C3); the sixth lies far above the rest.</summary>
    Shared ReadOnly Subgroups()() As String = {({"10.2", "9.8", "10.1"}), ({"10.5", "10.0", "9.7"}), ({"9.9", "10.3", "10.4"}), ({"10.1", "9.6", "10.0"}), ({"10.6", "10.2", "9.9"}), ({"11.5", "11.7", "11.4"})}

    ''' <summary>Nonconforming counts (C1) in samples of 50 (C2); the eighth is far above the rest.</summary>
    Shared ReadOnly Counts()() As String = {({"2", "50"}), ({"3", "50"}), ({"2", "50"}), ({"4", "50"}), ({"3", "50"}), ({"2", "50"}), ({"3", "50"}), ({"16", "50"})}

    ''' <summary>
    ''' The subgroups' columns C1 to C3 (cell 1), and any further fields given. The variables charts
    ''' start with subgroups across columns, 3 and 2 sigma lines and the summary, capability and
    ''' out-of-limit sections; the attribute charts with 3 sigma limits and the out-of-limit section.
    ''' </summary>
    Private Shared Function RunSubgroups(ByVal item As Func(Of FENBEFEN.PassForm, ToolStripMenuItem), ByVal id As Integer, ParamArray more() As String) As String
        Return MultivariateTests.RunWithFields(Subgroups, item, id, New String() {"1", "1 2 3"}.Concat(more).ToArray())
    End Function

    ''' <summary>The attribute charts: the sample sizes in C2 (cell 1), the counts in C1 (cell 2).</summary>
    Private Shared Function RunCounts(ByVal item As Func(Of FENBEFEN.PassForm, ToolStripMenuItem), ByVal id As Integer) As String
        Return MultivariateTests.RunWithFields(Counts, item, id, "1", "2", "2", "1")
    End Function

    ' Grand mean 10.327778, mean range 0.533333, mean s 0.274234, sigma from s-bar/c4 0.309440,
    ' pooled s 0.286744; the sixth subgroup: mean 11.533333, range 0.3, s 0.152753. Sigma from
    ' R-bar/d2 reads d2 from hidden text (shown as missing), so no test reads it.

    <Fact>
    Public Sub XbarChart321ShowsSubgroupSpread()
        Dim report = RunSubgroups(Function(n) n.P_321_XbarRChart1, 321)
        ReportRun.AssertShows(report, 10.327778, 0.00001)
        ReportRun.AssertShows(report, 0.533333, 0.00001)
        ReportRun.AssertShows(report, 0.309440, 0.00001)
        ReportRun.AssertShows(report, 0.286744, 0.00001)
    End Sub

    <Fact>
    Public Sub XbarSChart322ListsTheHighSubgroup()
        Dim report = RunSubgroups(Function(n) n.P_322_XbarSChart1, 322)
        ReportRun.AssertShows(report, 0.274234, 0.00001)
        ReportRun.AssertShows(report, 11.533333, 0.00001)
        ReportRun.AssertShows(report, 0.152753, 0.00001)
    End Sub

    <Fact>
    Public Sub XbarChart323OnPooledSigmaListsTheHighSubgroup()
        ' Sigma 1: the pooled standard deviation.
        Dim report = RunSubgroups(Function(n) n.P_323_XbarChart1, 323, "15", "1")
        ReportRun.AssertShows(report, 0.286744, 0.00001)
        ReportRun.AssertShows(report, 11.533333, 0.00001)
        ReportRun.AssertShows(report, 0.3, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart324ShowsSubgroupSpread()
        Dim report = RunSubgroups(Function(n) n.P_324_RChart1, 324)
        ReportRun.AssertShows(report, 0.533333, 0.00001)
        ReportRun.AssertShows(report, 0.274234, 0.00001)
        ReportRun.AssertShows(report, 0.286744, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart325ShowsSubgroupSpread()
        Dim report = RunSubgroups(Function(n) n.P_325_sChart1, 325)
        ReportRun.AssertShows(report, 0.274234, 0.00001)
        ReportRun.AssertShows(report, 0.309440, 0.00001)
        ReportRun.AssertShows(report, 0.286744, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart325PoolsAConstantSubgroup()
        ' The second subgroup 10 10 10 (s 0) keeps its 2 degrees of freedom in the pooled s:
        ' sqrt(0.66 / 12) 0.234521, not sqrt(0.66 / 10) 0.256905.
        Dim rows = Subgroups.Select(Function(r, i) If(i = 1, {"10.0", "10.0", "10.0"}, r)).ToArray()
        Dim report = MultivariateTests.RunWithFields(rows, Function(n) n.P_325_sChart1, 325, "1", "1 2 3")
        ReportRun.AssertShows(report, 0.234521, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart326OnIndividualsDividesSigmaByC4()
        ' C1 alone, sigma 1: s 0.568038 over c4(6) 0.951533 is 0.596971, so the limits are
        ' 10.466667 -+ 3 sigma, 8.675754 and 12.257580.
        Dim report = MultivariateTests.RunWithFields(Subgroups, Function(n) n.P_326_CUSUMChart1, 326, "1", "1", "15", "1")
        ReportRun.AssertShows(report, 0.596971, 0.00001)
        ReportRun.AssertShows(report, 8.675754, 0.00001)
        ReportRun.AssertShows(report, 12.25758, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart326ShowsPooledLimits()
        ' Sigma 1: the range chart. Grand mean -+3 and -+4 pooled s: 9.467545, 11.188010,
        ' 9.180801, 11.474754.
        Dim report = RunSubgroups(Function(n) n.P_326_CUSUMChart1, 326, "15", "1")
        ReportRun.AssertShows(report, 10.327778, 0.00001)
        ReportRun.AssertShows(report, 9.467545, 0.00001)
        ReportRun.AssertShows(report, 11.18801, 0.00001)
        ReportRun.AssertShows(report, 11.474754, 0.00001)
    End Sub

    <Fact>
    Public Sub XbarChartCalculatorPoolsAConstantSubgroup()
        ' The calculator that no menu item runs, on 326's panel, sigma 1: the second subgroup
        ' 10 10 10 (s 0) keeps its 2 degrees of freedom in the pooled s, sqrt(0.66 / 12) 0.234521
        ' as 326 shows, not sqrt(0.66 / 10) 0.256905.
        ReportRun.TypeRows(Subgroups.Select(Function(r, i) If(i = 1, {"10.0", "10.0", "10.0"}, r)).ToArray())
        MenuSetup.ShowPassForm()
        AppContext.ActiveDocument.PassWindow.P_326_CUSUMChart1.PerformClick()
        Dim panel As FENBEFEN.PanelFrm = ReportSettings.PanelForms(326)
        panel.Textbox1(1).Text = "1 2 3"
        panel.Textbox1(15).Text = "1"
        ReportPrinter.ConfigureOutputForm(ReportSettings.EditorHost)
        Using closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.Close())
            closer.Start()
            Call New XbarChartCalculator().BuildXbarChart(326, panel.ControlDefs, panel)
        End Using
        panel.Close()
        ReportRun.AssertShows(ReportRun.ReportText(), 0.234521, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart327ListsTheHighSubgroup()
        Dim report = RunSubgroups(Function(n) n.P_327_MoveAveChart1, 327, "15", "1")
        ReportRun.AssertShows(report, 10.327778, 0.00001)
        ReportRun.AssertShows(report, 0.286744, 0.00001)
        ReportRun.AssertShows(report, 11.533333, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart327ListsASubgroupOutOnItsRangeAlone()
        ' The fourth subgroup (8.7, 10, 11.3) keeps the mean of the rest but has range 2.6: pooled
        ' s 0.538516, range upper limit (d2 + 3 d3) s 2.346, so it is listed by its range alone.
        Dim rows()() As String = {({"10.0", "10.1", "9.9"}), ({"10.1", "10.0", "10.2"}), ({"9.9", "10.0", "10.1"}), ({"8.7", "10.0", "11.3"}), ({"10.2", "10.0", "10.1"}), ({"9.9", "10.1", "10.0"})}
        Dim report = MultivariateTests.RunWithFields(rows, Function(n) n.P_327_MoveAveChart1, 327, "1", "1 2 3", "15", "1")
        ReportRun.AssertShows(report, 2.6, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart328ListsTheHighSubgroup()
        Dim report = RunSubgroups(Function(n) n.P_328_EWMAChart1, 328, "15", "1")
        ReportRun.AssertShows(report, 10.327778, 0.00001)
        ReportRun.AssertShows(report, 0.286744, 0.00001)
        ReportRun.AssertShows(report, 11.533333, 0.00001)
    End Sub

    <Fact>
    Public Sub IndividualsChart329ShowsMovingRanges()
        ' C1 alone as the variable: mean 10.466667, moving ranges 0.3 0.6 0.2 0.5 0.9,
        ' their mean 0.5.
        Dim report = MultivariateTests.RunWithFields(Subgroups, Function(n) n.P_329_IndMoveRangeChart1, 329, "208", "1")
        ReportRun.AssertShows(report, 10.466667, 0.00001)
        ReportRun.AssertShows(report, 0.5, 0.00001)
    End Sub

    <Fact>
    Public Sub Capability330FromPooledSigma()
        ' Limits 9 and 11, target 10, sigma the pooled s (1), the panel's alpha 0.05:
        ' Cp 2 / (6 s) 1.162476, its interval Cp sqrt(chi2(0.025 / 0.975, 17) / 17) 0.775427 to
        ' 1.549168; Cpk (11 - mean) / (3 s) 0.781442 -+ 1.959964 sqrt(17 / (9 18 15) + Cpk^2 / 30
        ' (1 + 6 / 17)) 0.417210 to 1.145675; Cpm 2 / (6 sqrt(s^2 + (mean - 10)^2)) 0.765403; 3 of
        ' the 18 values above 11 (16.6667 %), 0.953072 % expected above from the normal.
        Dim report = RunSubgroups(Function(n) n.P_330_Capability1, 330, "33", "9", "34", "11", "35", "10", "15", "1")
        ReportRun.AssertShows(report, 1.162476, 0.000001)
        ReportRun.AssertShows(report, 0.775427, 0.000001)
        ReportRun.AssertShows(report, 1.549168, 0.000001)
        ReportRun.AssertShows(report, 0.781442, 0.000001)
        ReportRun.AssertShows(report, 0.41721, 0.000001)
        ReportRun.AssertShows(report, 1.145675, 0.000001)
        ReportRun.AssertShows(report, 0.765403, 0.000001)
        ReportRun.AssertShows(report, 16.666667, 0.00001)
        ReportRun.AssertShows(report, 0.953072, 0.000001)
    End Sub

    ' The attribute charts: 35 nonconforming of 400, p-bar 0.0875; the eighth sample (16, p 0.32)
    ' is listed outside its 3 sigma limits.

    <Fact>
    Public Sub PChart352ListsTheHighSample()
        ' p-bar -+ 3 sqrt(p-bar (1 - p-bar) / 50).
        Dim report = RunCounts(Function(n) n.P_352_PChart1, 352)
        ReportRun.AssertShows(report, 0.32, 0.00001)
        ReportRun.AssertShows(report, -0.032383, 0.000001)
        ReportRun.AssertShows(report, 0.207383, 0.000001)
    End Sub

    <Fact>
    Public Sub NpChart353ListsTheHighSample()
        ' 50 p-bar -+ 3 sqrt(50 p-bar (1 - p-bar)).
        Dim report = RunCounts(Function(n) n.P_353_NPChart1, 353)
        ReportRun.AssertShows(report, 16, 0.00001)
        ReportRun.AssertShows(report, -1.619138, 0.00001)
        ReportRun.AssertShows(report, 10.369138, 0.00001)
    End Sub

    <Fact>
    Public Sub CChart354ListsTheHighSample()
        ' c-bar 4.375 -+ 3 sqrt(c-bar).
        Dim report = RunCounts(Function(n) n.P_354_CChart1, 354)
        ReportRun.AssertShows(report, -1.89995, 0.00001)
        ReportRun.AssertShows(report, 10.64995, 0.00001)
    End Sub

    <Fact>
    Public Sub UChart355ListsTheHighSample()
        ' u-bar 0.0875 -+ 3 sqrt(u-bar / 50).
        Dim report = RunCounts(Function(n) n.P_355_UChart1, 355)
        ReportRun.AssertShows(report, 0.32, 0.00001)
        ReportRun.AssertShows(report, -0.037999, 0.000001)
        ReportRun.AssertShows(report, 0.212999, 0.000001)
    End Sub

    <Fact>
    Public Sub UChart355LeavesOutASampleOfNoUnits()
        ' A ninth sample of 2 in 0 units is left out: u-bar stays 0.0875 (not 37 / 400), and so
        ' do the limits.
        Dim rows = Counts.Concat({({"2", "0"})}).ToArray()
        Dim report = MultivariateTests.RunWithFields(rows, Function(n) n.P_355_UChart1, 355, "1", "2", "2", "1")
        ReportRun.AssertShows(report, -0.037999, 0.000001)
        ReportRun.AssertShows(report, 0.212999, 0.000001)
    End Sub

End Class
