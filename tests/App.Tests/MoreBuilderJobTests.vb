Imports Reporting

''' <summary>
''' Procedures whose panel layouts are absent from this build, run from their builders as their
''' panels' Run does, against values worked independently.
''' </summary>
Public Class MoreBuilderJobTests

    ''' <summary>
    ''' One diagnostic test against the truth (172), cells 40, 10 / 8, 42: row totals 50 and 50,
    ''' column totals 48 and 52, a share 40 / 100 of all in the first cell, and the odds ratio with
    ''' a half added to every cell, 40.5 * 42.5 / (10.5 * 8.5) = 19.2857, its 95% limits exp(ln OR
    ''' -/+ 1.95996 sqrt(sum 1 / cell)) 7.0841 and 52.5034.
    ''' </summary>
    <Fact>
    Public Sub DiagnosticTestTableAndOddsRatio()
        ' The four counts typed; 95 percent limits, four decimals and the count, proportion and
        ' statistics sections as the panel has them.
        Dim report = MultivariateTests.RunFromNavigator({({"x"})}, Function(n) n.P_172_BinDiagSingle1a, 172,
            Sub(p)
                p.Textbox1(1).Text = "40"
                p.Textbox1(3).Text = "10"
                p.Textbox1(2).Text = "8"
                p.Textbox1(4).Text = "42"
            End Sub)
        ReportRun.AssertShows(report, 48, 0)
        ReportRun.AssertShows(report, 52, 0)
        ReportRun.AssertShows(report, 0.4, 0.00005)
        ReportRun.AssertShows(report, 19.2857, 0.00005)
        ReportRun.AssertShows(report, 7.0841, 0.00005)
        ReportRun.AssertShows(report, 52.5034, 0.00005)
    End Sub

    ''' <summary>
    ''' The same table's statistics (172) by the Wilson score limits (method 1 typed in cell 43) at
    ''' z 1.959964, with the row and column proportion tables on: sensitivity 40 / 50 = 0.8 (0.6696,
    ''' 0.8876), specificity 42 / 50 = 0.84 (0.7149, 0.9166), predictive values 40 / 48 = 0.8333
    ''' (0.7042, 0.9130) and 42 / 52 = 0.8077 (0.6810, 0.8920), accuracy 82 / 100 = 0.82 (0.7333,
    ''' 0.8830), Youden's index 0.8 + 0.84 - 1 = 0.64, the likelihood ratios 0.8 / 0.16 = 5 and
    ''' 0.2 / 0.84 = 0.2381 without limits; the second row's proportions 8 / 50 and 42 / 50, the
    ''' first row's column proportions 40 / 48, 10 / 52 and its share 50 / 100.
    ''' </summary>
    <Fact>
    Public Sub DiagnosticTestStatisticsByScoreLimits()
        Dim report = MultivariateTests.RunFromNavigator({({"x"})}, Function(n) n.P_172_BinDiagSingle1a, 172,
            Sub(p)
                p.Textbox1(1).Text = "40"
                p.Textbox1(3).Text = "10"
                p.Textbox1(2).Text = "8"
                p.Textbox1(4).Text = "42"
                p.Textbox1(43).Text = "1"
                p.Checkbox1(36).CheckState = CheckState.Checked
                p.Checkbox1(37).CheckState = CheckState.Checked
            End Sub)
        Assert.Contains(PlotJobTests.Line(StringTable.GetString(1006379), "0.8000", "0.6696", "0.8876"), report)
        Assert.Contains(PlotJobTests.Line(StringTable.GetString(1006437), "0.8400", "0.7149", "0.9166"), report)
        Assert.Contains(PlotJobTests.Line(StringTable.GetString(1006689), "0.8333", "0.7042", "0.9130"), report)
        Assert.Contains(PlotJobTests.Line(StringTable.GetString(1006843), "0.8077", "0.6810", "0.8920"), report)
        Assert.Contains(PlotJobTests.Line(StringTable.GetString(1007142), "0.8200", "0.7333", "0.8830"), report)
        Assert.Contains(PlotJobTests.Line(StringTable.GetString(1006495), "0.6400"), report)
        Assert.Contains(PlotJobTests.Line(StringTable.GetString(1007298), "5.0000", "", ""), report)
        Assert.Contains(PlotJobTests.Line(StringTable.GetString(1007324), "0.2381", "", ""), report)
        Assert.Contains(PlotJobTests.Line(StringTable.GetString(1006200), "0.1600", "0.8400", "1.0000"), report)
        Assert.Contains(PlotJobTests.Line(StringTable.GetString(1006183), "0.8333", "0.1923", "0.5000"), report)
    End Sub

    ''' <summary>
    ''' Two diagnostic tests on the same subjects (174), pairs 30 both positive, 10 and 5
    ''' discordant, 55 both negative: positive shares 0.40 and 0.35, their difference 0.05 with
    ''' Wald limits 0.05 -/+ 1.95996 sqrt(15 - 5^2 / 100) / 100 = -0.0253 and 0.1253, the ratio
    ''' 1.1429 with limits exp(ln 1.1429 -/+ 1.95996 sqrt(15 / (40 * 35))) = 0.9330 and 1.3999,
    ''' and McNemar's z 5 / sqrt(15) = 1.2910 with two-sided p 0.1967.
    ''' </summary>
    <Fact>
    Public Sub PairedDiagnosticTestsCompareShares()
        ' The four pair counts typed; alpha 0.05, margins 0.1 and 1.25 and four decimals as the
        ' panel has them.
        Dim report = MultivariateTests.RunFromNavigator({({"x"})}, Function(n) n.P_174_BinDiagPair1a, 174,
            Sub(p)
                p.Textbox1(1).Text = "30"
                p.Textbox1(3).Text = "10"
                p.Textbox1(2).Text = "5"
                p.Textbox1(4).Text = "55"
            End Sub)
        For Each expected In {0.35, -0.0253, 0.1253, 1.1429, 0.933, 1.3999, 1.291, 0.1967}
            ReportRun.AssertShows(report, expected, 0.00005)
        Next
    End Sub

    ''' <summary>
    ''' Meta-analysis of three two-arm studies (178; events and non-events per arm), fixed-effect
    ''' inverse-variance pooling: log odds ratio pooled to 0.506073
    ''' (limits 0.307943, 0.831679, weights 33.2881%), risk ratio 0.593470, risk difference
    ''' -0.104477, heterogeneity Q of the odds ratios 0.038095 on 2 df (p 0.981133); the study
    ''' table shows the arms' counts 12 of 50 and 20 of 50 and their proportions 0.24 and 0.4; the
    ''' report holds the studies-and-total forest plot of each of the three measures and, last, the
    ''' study plot of its rows: the run finishes.
    ''' </summary>
    <Fact>
    Public Sub MetaAnalysisOfProportionsPoolsStudies()
        Dim rows()() As String = {({"12", "38", "20", "30"}), ({"5", "45", "9", "41"}), ({"15", "85", "25", "75"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_178_MetaProp_2, 178, AddressOf TypeStudyColumns)
        For Each expected In {0.506073, 0.307943, 0.831679, 33.288143, 0.59347, -0.104477, 0.038095, 0.981133, 0.24}
            ReportRun.AssertShows(report, expected, 0.000001)
        Next
        Assert.Contains("12" & StringTable.GetString(233980) & "50" & StringTable.GetString(119935) & "20" & StringTable.GetString(233980) & "50", report)
        Assert.Equal(4, ReportSettings.EditorHost.textControl1.Images.Count())
    End Sub

    ''' <summary>
    ''' Meta-analysis of three matched-pair studies (179; cells a, b, c, d): per study the odds
    ''' ratio b / c, the ratio (a + b) / (a + c) and difference (b - c) / n; pooled by inverse
    ''' variance, odds ratio 2.385284 (limits 1.138057, 4.999384), ratio 1.269477, difference
    ''' 0.091155, the test of the pooled odds ratio chi-square 5.301451 (p 0.021308); the study
    ''' table shows study 1's proportions 0.4 and 0.3 with their counts 20 of 50 and 15 of 50; the
    ''' report holds the studies-and-total forest plot of each of the three measures.
    ''' </summary>
    <Fact>
    Public Sub MetaAnalysisOfPairedProportionsPoolsStudies()
        Dim rows()() As String = {({"12", "8", "3", "27"}), ({"20", "10", "5", "15"}), ({"9", "6", "2", "33"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_179_MetaCProp_2, 179, AddressOf TypeStudyColumns)
        For Each expected In {2.385284, 1.138057, 4.999384, 1.269477, 0.091155, 5.301451, 0.021308, 0.3}
            ReportRun.AssertShows(report, expected, 0.000001)
        Next
        Assert.Contains("20" & StringTable.GetString(233980) & "50" & StringTable.GetString(119935) & "15" & StringTable.GetString(233980) & "50", report)
        Assert.Equal(3, ReportSettings.EditorHost.textControl1.Images.Count())
    End Sub

    ''' <summary>
    ''' The matched-pair meta-analysis (179) with a study whose cells c and d are both 0 (a 7, b 3):
    ''' its second proportion is (a + c) / n = 0.7, as for the other studies.
    ''' </summary>
    <Fact>
    Public Sub MetaAnalysisOfPairedProportionsWithEmptySecondRow()
        Dim rows()() As String = {({"12", "8", "3", "27"}), ({"20", "10", "5", "15"}), ({"7", "3", "0", "0"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_179_MetaCProp_2, 179, AddressOf TypeStudyColumns)
        ReportRun.AssertShows(report, 0.7, 0.000001)
    End Sub

    ''' <summary>The study columns C1 to C4 and the studies-and-total forest plot (cell 10); alpha 0.05, the three measures and the summary, study and limits tables as the panel has them.</summary>
    Private Shared Sub TypeStudyColumns(ByVal p As FENBEFEN.PanelFrm)
        For k As Integer = 1 To 4
            p.Textbox1(k).Text = CStr(k)
        Next
        p.Checkbox1(10).CheckState = CheckState.Checked
    End Sub

    ''' <summary>
    ''' The hybrid valuation model (171 and its twin 372) of y = 3 sqrt(x1) on eight rows, with group 0
    ''' the factor x1 ^ b1 (bounds 0 to 2) and the additive term b2 x2 on a column of ones (bounds 0
    ''' to 10): the model x1 ^ b1 * b2 fits exactly at b1 = 0.5, b2 = 3, the
    ''' predicted values' mean that of 3 sqrt(1 .. 8), 6.114750, their largest 3 sqrt 8 = 8.485281.
    ''' </summary>
    <Fact>
    Public Sub HybridModelFitsPowerAndScale()
        Dim rows(7)() As String
        For k As Integer = 0 To 7
            rows(k) = {CStr(k + 1), "1", (3 * Math.Sqrt(k + 1)).ToString("R", Globalization.CultureInfo.InvariantCulture)}
        Next
        ' Value C3; group 0 terms C1 (type 2) and C2 (type 0) with lower, start and upper bounds;
        ' as the panels have them: the compass search's width 0.1, narrowing by 0.5 to 1E-8; one
        ' annealing stage after it, stopping at a mean absolute error of 0.0001 percent.
        ' 171 from its menu item, six decimals.
        Dim report171 = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_171_Hybrid_1, 171,
            Sub(p)
                p.Textbox1(1).Text = "3"
                p.Textbox1(3).Text = "1"
                p.Combobox1(4).Text = "2"
                p.Textbox1(5).Text = "0 1 2"
                p.Textbox1(7).Text = "2"
                p.Textbox1(9).Text = "0 1 10"
                p.Combobox1(352).Text = "6"
                p.Combobox1(354).Text = "6"
            End Sub)
        ' 372 from its menu item: the value and the two terms typed, the rest as its panel starts.
        Dim report372 = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_372_HybridMdl1b, 372,
            Sub(p)
                p.Textbox1(1).Text = "3"
                p.Textbox1(3).Text = "1"
                p.Textbox1(4).Text = "2"
                p.Textbox1(5).Text = "0 1 2"
                p.Textbox1(7).Text = "2"
            End Sub)
        For Each report As String In {report171, report372}
            ReportRun.AssertShows(report, 0.5, 0.000001)
            ReportRun.AssertShows(report, 8.485281, 0.000001)
            ReportRun.AssertShows(report, 6.11475, 0.000001)
        Next
    End Sub

    ''' <summary>
    ''' The multiple regression twin (156, ReportBuilder6) of y on x = 1 .. 6, y 2.1 3.9 6.2 7.8
    ''' 10.1 11.8 (scipy's linregress): intercept 0.113333, slope 1.962857 with standard error
    ''' 0.042121, R squared 0.998161, residual sum of squares 0.124190, F 2171.6365.
    ''' </summary>
    <Fact>
    Public Sub RegressionTwinFitsLine()
        Dim rows()() As String = {({"1", "2.1"}), ({"2", "3.9"}), ({"3", "6.2"}), ({"4", "7.8"}), ({"5", "10.1"}), ({"6", "11.8"})}
        ' Dependent C2, independent C1, alpha 0.05, the report sections on (as the twin's test).
        Dim cells = ReportRun.Cells(204, "2", 205, "1", 207, 0.05, 100, 0.05, 198, 1, 199, 1, 212, 1, 213, 1, 214, 1, 215, 1, 216, 1, 217, 1, 218, 1, 219, 1, 220, 1, 221, 1, 222, 1, 223, 1, 224, 1, 225, 1, 226, 1, 227, 1, 228, 1, 229, 1, 230, 1, 242, 1, 255, 1, 256, 1, 257, 1, 258, 1, 288, 1, 361, 1)
        Dim report = ReportRun.Report(rows, Sub(panel) Call New ReportBuilder6().BuildModel(156, cells, panel))
        For Each expected In {0.113333, 1.962857, 0.042121, 0.998161, 0.12419, 2171.6365}
            ReportRun.AssertShows(report, expected, 0.000001 + expected * 0.000001)
        Next
    End Sub

End Class
