Imports Reporting

''' <summary>
''' The control chart procedures whose panel layout is not in this build, run as their panel's Run
''' does on data typed into the sheet, their reports against values worked independently (python:
''' the subgroup means, ranges and standard deviations, c4(3) = 0.886227, and the p, np, c and u
''' limits from their usual formulas). Plots are off (metafiles cannot be read back under Mono).
''' </summary>
Public Class ControlChartJobTests

    ''' <summary>Six subgroups of three in rows (C1 to C3); the sixth lies far above the rest.</summary>
    Shared ReadOnly Subgroups()() As String = {({"10.2", "9.8", "10.1"}), ({"10.5", "10.0", "9.7"}), ({"9.9", "10.3", "10.4"}), ({"10.1", "9.6", "10.0"}), ({"10.6", "10.2", "9.9"}), ({"11.5", "11.7", "11.4"})}

    ''' <summary>Nonconforming counts (C1) in samples of 50 (C2); the eighth is far above the rest.</summary>
    Shared ReadOnly Counts()() As String = {({"2", "50"}), ({"3", "50"}), ({"2", "50"}), ({"4", "50"}), ({"3", "50"}), ({"2", "50"}), ({"3", "50"}), ({"16", "50"})}

    ''' <summary>
    ''' The variables charts' cells: subgroups in rows (input type 207 = 1, their columns in cell 1),
    ''' 3 and 2 sigma lines (12, 13), the summary (46), capability (47) and out-of-limit (48)
    ''' sections on, and any further cells given.
    ''' </summary>
    Private Shared Function SubgroupCells(ParamArray more() As Object) As ReportTypes.CellRecord()
        Return ReportRun.Cells(New Object() {207, 1, 1, "1 2 3", 12, 3, 13, 2, 46, 1, 47, 1, 48, 1}.Concat(more).ToArray())
    End Function

    ''' <summary>The attribute charts' cells: the sample sizes (cell 1), the counts (cell 2), 3 sigma limits (13), the out-of-limit section (61).</summary>
    Private Shared Function CountCells() As ReportTypes.CellRecord()
        Return ReportRun.Cells(1, "2", 2, "1", 13, 3, 61, 1)
    End Function

    ' Grand mean 10.327778, mean range 0.533333, mean s 0.274234, sigma from s-bar/c4 0.309440,
    ' pooled s 0.286744; the sixth subgroup: mean 11.533333, range 0.3, s 0.152753. Sigma from
    ' R-bar/d2 reads d2 from hidden text (shown as missing), so no test reads it.

    <Fact>
    Public Sub XbarChart321ShowsSubgroupSpread()
        Dim report = ReportRun.Report(Subgroups, Sub(p) Call New XbarChartBuilder3().LoadXbarParameters(321, SubgroupCells(), p))
        ReportRun.AssertShows(report, 10.327778, 0.00001)
        ReportRun.AssertShows(report, 0.533333, 0.00001)
        ReportRun.AssertShows(report, 0.309440, 0.00001)
        ReportRun.AssertShows(report, 0.286744, 0.00001)
    End Sub

    <Fact>
    Public Sub XbarSChart322ListsTheHighSubgroup()
        Dim report = ReportRun.Report(Subgroups, Sub(p) Call New ChartBuilder2().BuildChart(322, SubgroupCells(), p))
        ReportRun.AssertShows(report, 0.274234, 0.00001)
        ReportRun.AssertShows(report, 11.533333, 0.00001)
        ReportRun.AssertShows(report, 0.152753, 0.00001)
    End Sub

    <Fact>
    Public Sub XbarChart323OnPooledSigmaListsTheHighSubgroup()
        ' Cell 15 = 1: sigma from the pooled standard deviation.
        Dim report = ReportRun.Report(Subgroups, Sub(p) Call New XbarChartBuilder().LoadChartParameters(323, SubgroupCells(15, 1), p))
        ReportRun.AssertShows(report, 0.286744, 0.00001)
        ReportRun.AssertShows(report, 11.533333, 0.00001)
        ReportRun.AssertShows(report, 0.3, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart324ShowsSubgroupSpread()
        Dim report = ReportRun.Report(Subgroups, Sub(p) Call New ChartCalculator().BuildControlChart(324, SubgroupCells(), p))
        ReportRun.AssertShows(report, 0.533333, 0.00001)
        ReportRun.AssertShows(report, 0.274234, 0.00001)
        ReportRun.AssertShows(report, 0.286744, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart325ShowsSubgroupSpread()
        Dim report = ReportRun.Report(Subgroups, Sub(p) Call New ControlChartBuilder().ConfigureChartFromParameters(325, SubgroupCells(), p))
        ReportRun.AssertShows(report, 0.274234, 0.00001)
        ReportRun.AssertShows(report, 0.309440, 0.00001)
        ReportRun.AssertShows(report, 0.286744, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart326ShowsPooledLimits()
        ' Cell 15 = 1: the range chart. Grand mean -+3 and -+4 pooled s: 9.467545, 11.188010,
        ' 9.180801, 11.474754.
        Dim report = ReportRun.Report(Subgroups, Sub(p) Call New ControlChartCalculator2().ConfigureXbarChart(326, SubgroupCells(15, 1), p))
        ReportRun.AssertShows(report, 10.327778, 0.00001)
        ReportRun.AssertShows(report, 9.467545, 0.00001)
        ReportRun.AssertShows(report, 11.18801, 0.00001)
        ReportRun.AssertShows(report, 11.474754, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart327ListsTheHighSubgroup()
        Dim report = ReportRun.Report(Subgroups, Sub(p) Call New ChartLimitCalculator().LoadChartParameters(327, SubgroupCells(15, 1), p))
        ReportRun.AssertShows(report, 10.327778, 0.00001)
        ReportRun.AssertShows(report, 0.286744, 0.00001)
        ReportRun.AssertShows(report, 11.533333, 0.00001)
    End Sub

    <Fact>
    Public Sub ControlChart328ListsTheHighSubgroup()
        Dim report = ReportRun.Report(Subgroups, Sub(p) Call New XbarChartBuilder2().ApplyChartSettings(328, SubgroupCells(15, 1), p))
        ReportRun.AssertShows(report, 10.327778, 0.00001)
        ReportRun.AssertShows(report, 0.286744, 0.00001)
        ReportRun.AssertShows(report, 11.533333, 0.00001)
    End Sub

    <Fact>
    Public Sub IndividualsChart329ShowsMovingRanges()
        ' C1 alone as the response (cell 208): mean 10.466667, moving ranges 0.3 0.6 0.2 0.5 0.9,
        ' their mean 0.5.
        Dim report = ReportRun.Report(Subgroups, Sub(p) Call New ControlChartBuilder2().BuildXbarChart(329, SubgroupCells(208, "1"), p))
        ReportRun.AssertShows(report, 10.466667, 0.00001)
        ReportRun.AssertShows(report, 0.5, 0.00001)
    End Sub

    <Fact>
    Public Sub Capability330FromPooledSigma()
        ' Limits 9 and 11, target 10, sigma the pooled s (cell 15 = 1), alpha 0.05 (cell 19):
        ' Cp 2 / (6 s) 1.162476, its interval Cp sqrt(chi2(0.025 / 0.975, 17) / 17) 0.775427 to
        ' 1.549168; Cpk (11 - mean) / (3 s) 0.781442 -+ 1.959964 sqrt(17 / (9 18 15) + Cpk^2 / 30
        ' (1 + 6 / 17)) 0.417210 to 1.145675; Cpm 2 / (6 sqrt(s^2 + (mean - 10)^2)) 0.765403; 3 of
        ' the 18 values above 11 (16.6667 %), 0.953072 % expected above from the normal.
        Dim report = ReportRun.Report(Subgroups, Sub(p) Call New CapabilityAnalyzer().BuildXbarChart(330, SubgroupCells(33, "9", 34, "11", 35, "10", 15, 1, 19, 0.05), p))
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
        Dim report = ReportRun.Report(Counts, Sub(p) Call New XbarChartBuilder5().BuildXbarChart(352, CountCells(), p))
        ReportRun.AssertShows(report, 0.32, 0.00001)
        ReportRun.AssertShows(report, -0.032383, 0.000001)
        ReportRun.AssertShows(report, 0.207383, 0.000001)
    End Sub

    <Fact>
    Public Sub NpChart353ListsTheHighSample()
        ' 50 p-bar -+ 3 sqrt(50 p-bar (1 - p-bar)).
        Dim report = ReportRun.Report(Counts, Sub(p) Call New XbarChartBuilder4().BuildXbarChart(353, CountCells(), p))
        ReportRun.AssertShows(report, 16, 0.00001)
        ReportRun.AssertShows(report, -1.619138, 0.00001)
        ReportRun.AssertShows(report, 10.369138, 0.00001)
    End Sub

    <Fact>
    Public Sub CChart354ListsTheHighSample()
        ' c-bar 4.375 -+ 3 sqrt(c-bar).
        Dim report = ReportRun.Report(Counts, Sub(p) Call New ChartCalculator2().BuildXbarChart(354, CountCells(), p))
        ReportRun.AssertShows(report, -1.89995, 0.00001)
        ReportRun.AssertShows(report, 10.64995, 0.00001)
    End Sub

    <Fact>
    Public Sub UChart355ListsTheHighSample()
        ' u-bar 0.0875 -+ 3 sqrt(u-bar / 50).
        Dim report = ReportRun.Report(Counts, Sub(p) Call New ChartBuilder4().BuildControlChart(355, CountCells(), p))
        ReportRun.AssertShows(report, 0.32, 0.00001)
        ReportRun.AssertShows(report, -0.037999, 0.000001)
        ReportRun.AssertShows(report, 0.212999, 0.000001)
    End Sub

End Class
