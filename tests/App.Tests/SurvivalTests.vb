Imports Reporting

''' <summary>
''' The survival, distribution-fit, curve-fit, meta-analysis, ROC and quality procedures run as a
''' user runs them: rows typed into the sheet, the panel opened from the navigator's menu item, its
''' fields set, Run, and the report read back against values worked by hand.
''' </summary>
Public Class SurvivalTests

    ''' <summary>
    ''' Kaplan-Meier (150) of two groups of five, time C1, status C2 (1 failed, 0 censored), group
    ''' C3. Group 1 (failures at 1, 2, 4; censored at 3, 5): S = 0.8, 0.6, 0.3, Greenwood SE at 4
    ''' 0.3 sqrt(1/20 + 1/12 + 1/2) = 0.238747. Log-rank: O1 = 3, E1 = 2.617460, V = 1.286997,
    ''' chi-square 0.113704 on 1 df, p 0.735966.
    ''' </summary>
    <Fact>
    Public Sub KaplanMeierOfTwoGroups()
        Dim rows()() As String = {({"1", "1", "1"}), ({"2", "1", "1"}), ({"3", "0", "1"}), ({"4", "1", "1"}), ({"5", "0", "1"}),
                                  ({"2", "1", "2"}), ({"3", "1", "2"}), ({"4", "1", "2"}), ({"6", "1", "2"}), ({"7", "0", "2"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_150_KapMeier_1, 150,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = ""
                p.Textbox1(3).Text = "2"
                p.Combobox1(4).Text = "1"
                p.Combobox1(5).Text = "0"
                p.Textbox1(7).Text = "3"
                p.Textbox1(8).Text = ""
                p.Textbox1(78).Text = ""
                For Each box In {18, 35, 85, 79}
                    p.Combobox1(box).Text = "6"
                Next
            End Sub)
        ReportRun.AssertShows(report, 0.3, 0.0000001)
        ReportRun.AssertShows(report, 0.238747, 0.000001)
        ReportRun.AssertShows(report, 2.61746, 0.000001)
        ReportRun.AssertShows(report, 0.113704, 0.000001)
        ReportRun.AssertShows(report, 0.735966, 0.000001)
    End Sub

    ''' <summary>
    ''' Non-detects (262), value C1, detected C2 (1 detected, 0 below the limit), group C3. The
    ''' values flipped (18 - x) make the non-detects right-censored: group 1 (detected 1, 3, 4, 6;
    ''' non-detects 2, 5) steps 0.833333, 0.625, 0.416667 with Greenwood SE 0.221788 at 3. Log-rank
    ''' on the flipped times: O1 = 4, E1 = 5.303788, chi-square 1.066801, p 0.301669.
    ''' </summary>
    <Fact>
    Public Sub NonDetectsOfTwoGroups()
        Dim rows()() As String = {({"1", "1", "1"}), ({"2", "0", "1"}), ({"3", "1", "1"}), ({"4", "1", "1"}), ({"5", "0", "1"}), ({"6", "1", "1"}),
                                  ({"2", "1", "2"}), ({"3", "0", "2"}), ({"5", "1", "2"}), ({"6", "1", "2"}), ({"7", "1", "2"}), ({"8", "0", "2"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_262_NonDetects_1, 262,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2"
                p.Textbox1(7).Text = "3"
                p.Combobox1(18).Text = "6"
                p.Combobox1(35).Text = "6"
                p.Combobox1(85).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 0.416667, 0.000001)
        ReportRun.AssertShows(report, 0.221788, 0.000001)
        ReportRun.AssertShows(report, 1.066801, 0.000001)
        ReportRun.AssertShows(report, 0.301669, 0.000001)
    End Sub

    ''' <summary>
    ''' Meta-analysis of means (180) of three studies (n, mean, SD of treatment and control): the
    ''' differences 1, 1 and 1.5 with pooled-variance SEs 1.112430, 0.790569 and 0.930949; the
    ''' fixed-effect (inverse-variance) pool 1.161969, SE 0.529856, limits 0.123472 and 2.200467.
    ''' </summary>
    <Fact>
    Public Sub MetaAnalysisOfMeans()
        Dim rows()() As String = {({"10", "5", "2", "12", "4", "3"}), ({"20", "6", "2.5", "20", "5", "2.5"}), ({"15", "7", "3", "15", "5.5", "2"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_180_MetaMeans_1, 180,
            Sub(p)
                For column As Integer = 1 To 6
                    p.Textbox1(column).Text = CStr(column)
                Next
                p.Combobox1(30).Text = "6"
                p.Combobox1(31).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 1.11243, 0.000001)
        ReportRun.AssertShows(report, 0.930949, 0.000001)
        ReportRun.AssertShows(report, 1.161969, 0.000001)
        ReportRun.AssertShows(report, 0.529856, 0.000001)
        ReportRun.AssertShows(report, 0.123472, 0.000001)
        ReportRun.AssertShows(report, 2.200467, 0.000001)
    End Sub

    ''' <summary>
    ''' Meta-analysis of hazard ratios (181): log hazard ratios 0.2 (SE 0.1) and 0.5 (SE 0.2)
    ''' pool with weights 100 and 25 to 0.26, SE 0.089443, limits 0.084695 and 0.435305; the
    ''' heterogeneity Q = 4 + 6.25 - 8.45 = 1.8; the report holds the forest plot's picture (on as
    ''' the panel starts).
    ''' </summary>
    <Fact>
    Public Sub MetaAnalysisOfHazardRatios()
        Dim rows()() As String = {({"0.2", "0.1"}), ({"0.5", "0.2"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_181_MetaHazRat_1, 181,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Combobox1(30).Text = "6"
                p.Combobox1(31).Text = "6"
                p.Combobox1(32).Text = "4"
            End Sub)
        ReportRun.AssertShows(report, 0.26, 0.000001)
        ReportRun.AssertShows(report, 0.089443, 0.000001)
        ReportRun.AssertShows(report, 0.084695, 0.000001)
        ReportRun.AssertShows(report, 0.435305, 0.000001)
        ReportRun.AssertShows(report, 1.8, 0.0001)
        Assert.Contains(ReportSettings.EditorHost.textControl1.Images, Function(picture) picture.FileName.Contains(StringTable.GetString(1127304)))
    End Sub

    ''' <summary>
    ''' Life table (151) of ten times, time C1, status C2 (1 failed), over intervals starting at
    ''' 0, 2, 4 and 6: 10, 8, 5 and 2 entering, 2, 2, 1 dying, 0, 1, 2 withdrawn; effective at risk
    ''' 10, 7.5, 4; survival at the starts 1, 0.8, 0.586667, 0.44 with Greenwood SE 0.159034 and
    ''' 0.174241 at the last two; the hazard rate of the second interval 2q / (h (1 + p)) =
    ''' 0.153846.
    ''' </summary>
    <Fact>
    Public Sub LifeTableOverIntervals()
        Dim rows()() As String = {({"1", "1"}), ({"1", "1"}), ({"3", "0"}), ({"3", "1"}), ({"5", "1"}), ({"5", "0"}), ({"7", "1"}), ({"8", "0"}), ({"2", "1"}), ({"4", "0"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_151_LifeTable, 151,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2"
                p.Combobox1(11).Text = "0 2 4 6"
                p.Combobox1(35).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 0.586667, 0.000001)
        ReportRun.AssertShows(report, 0.159034, 0.000001)
        ReportRun.AssertShows(report, 0.44, 0.000001)
        ReportRun.AssertShows(report, 0.174241, 0.000001)
        ReportRun.AssertShows(report, 0.153846, 0.000001)
    End Sub

    ''' <summary>
    ''' Acceptance sampling plan (375) for AQL 0.01, RQL 0.05, risks 0.05 and 0.10, binomial: no
    ''' c below 3 holds both risks; with c = 3 the smallest n with P(X &lt;= 3 | 0.05) &lt;= 0.10
    ''' is 132 (0.099228), and P(X &lt;= 3 | 0.01) = 0.955747.
    ''' </summary>
    <Fact>
    Public Sub AcceptanceSamplingPlan()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_375_AccSamp1a, 375, Sub(p) Exit Sub)
        ReportRun.AssertShows(report, 132, 0)
        ReportRun.AssertShows(report, 3, 0)
        ReportRun.AssertShows(report, 0.955747, 0.000001)
        ReportRun.AssertShows(report, 0.099228, 0.000001)
    End Sub

    ''' <summary>
    ''' Operating characteristic (376) of n = 50, c = 1 from lots of 1000: at p = 0.02 (20
    ''' defectives in the lot) the hypergeometric acceptance is [C(980, 50) + 20 C(980, 49)] /
    ''' C(1000, 50) = 0.736043, the outgoing quality 0.02 Pa 950 / 1000 = 0.013985 and the total
    ''' inspection 50 + (1 - Pa) 950 = 300.76.
    ''' </summary>
    <Fact>
    Public Sub OperatingCharacteristicCurve()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_376_AccptSamOCC1a, 376,
            Sub(p)
                p.Combobox1(3).Text = "1000"
                p.Combobox1(4).Text = "0.01 0.02 0.05"
            End Sub)
        ReportRun.AssertShows(report, 0.736043, 0.000001)
        ReportRun.AssertShows(report, 0.013985, 0.000001)
        ReportRun.AssertShows(report, 300.76, 0.000001)
    End Sub

    ''' <summary>
    ''' Levey-Jennings chart (187) of nine runs against target mean 10 and SD 1: run 5 (13.5, z
    ''' 3.5) lies beyond 3 SD (rule 1); runs 7, 8 and 9 each close a window of three runs with two
    ''' beyond 2 SD (rule 2: 13.5 and 12.1, then 12.1 and 12.2 twice).
    ''' </summary>
    <Fact>
    Public Sub LeveyJenningsChart()
        Dim rows()() As String = {({"10"}), ({"11"}), ({"9"}), ({"10"}), ({"13.5"}), ({"10"}), ({"12.1"}), ({"12.2"}), ({"10"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_187_LevJenChart_2, 187,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Combobox1(3).Text = "10"
                p.Combobox1(4).Text = "1"
            End Sub)
        ReportRun.AssertShows(report, 3.5, 0.000001)
        ReportRun.AssertShows(report, 2.2, 0.000001)
        Assert.Matches("rule 1\['\d+'\]1\b", report)
        Assert.Matches("rule 2\['\d+'\]3\b", report)
    End Sub

    ''' <summary>
    ''' Area under the curve (106), response C1 against time C2 for subjects C3, rows out of time
    ''' order: subject A (0, 0), (1, 4), (3, 6), (4, 2) gives 2 + 10 + 4 = 16 by trapezoids,
    ''' subject B (0, 1), (2, 3), (4, 1) gives 4 + 4 = 8.
    ''' </summary>
    <Fact>
    Public Sub AreaUnderTheCurve()
        Dim rows()() As String = {({"6", "3", "A"}), ({"0", "0", "A"}), ({"1", "0", "B"}), ({"4", "1", "A"}), ({"3", "2", "B"}), ({"2", "4", "A"}), ({"1", "4", "B"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.AucMenuItem, 106,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Textbox1(3).Text = "3"
            End Sub)
        Assert.Matches("A\['\d+'\]4\['\d+'\]0\['\d+'\]4\['\d+'\]6\['\d+'\]16\b", report)
        Assert.Matches("B\['\d+'\]3\['\d+'\]0\['\d+'\]4\['\d+'\]3\['\d+'\]8\b", report)
    End Sub

    ''' <summary>
    ''' Tolerance intervals (186) for 90% of the population with 95% confidence from ten values
    ''' (mean 14.15, SD 1.754518): Howe's two-sided k = 1.644854 sqrt(9 (1.1) / 3.325113) =
    ''' 2.838191, interval 9.170342 to 19.129658; distribution-free, the extremes 11.8 and 17.1
    ''' cover 90% with confidence P(Binomial(10, 0.9) &lt;= 8) = 0.263901.
    ''' </summary>
    <Fact>
    Public Sub ToleranceIntervals()
        Dim rows()() As String = {({"12.1"}), ({"14.3"}), ({"11.8"}), ({"15.2"}), ({"13.7"}), ({"16.4"}), ({"12.9"}), ({"14.8"}), ({"17.1"}), ({"13.2"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_186_TolInt1d, 186,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Combobox1(8).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 2.838191, 0.000001)
        ReportRun.AssertShows(report, 9.170342, 0.000001)
        ReportRun.AssertShows(report, 19.129658, 0.000001)
        ReportRun.AssertShows(report, 0.263901, 0.000001)
    End Sub

    ''' <summary>
    ''' Cumulative incidence (147) of eight times with event codes 1 (interest), 2 (competing),
    ''' 0 (censored): the incidence rises by S(t-) d1 / n to 1/8, 0.125 + 0.75/6 = 0.25, 0.25 +
    ''' 0.625/4 = 0.40625 and 0.40625 + 0.3125 = 0.71875; the competing incidence reaches 0.125 +
    ''' 0.46875/3 = 0.28125; the delta-method SE is sqrt(1 (7) / 8^3) = 0.116927 at time 1 and
    ''' 0.183884 at time 4.
    ''' </summary>
    <Fact>
    Public Sub CumulativeIncidenceWithCompetingRisks()
        Dim rows()() As String = {({"1", "1"}), ({"2", "2"}), ({"3", "1"}), ({"3", "0"}), ({"4", "1"}), ({"5", "2"}), ({"6", "0"}), ({"7", "1"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_147_CumInc, 147,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Combobox1(4).Text = "1"
                p.Combobox1(6).Text = "0"
                p.Textbox1(3).Text = ""
                p.Textbox1(7).Text = ""
                p.Combobox1(14).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 0.116927, 0.000001)
        ReportRun.AssertShows(report, 0.40625, 0.000001)
        ReportRun.AssertShows(report, 0.183884, 0.000001)
        ReportRun.AssertShows(report, 0.28125, 0.000001)
        ReportRun.AssertShows(report, 0.71875, 0.000001)
    End Sub

    ''' <summary>
    ''' Beta fit (101) of ten values on (0, 1): mean 0.446, variance 0.019538 give the moment
    ''' estimates P = 4.679124, Q = 6.304735; the likelihood, maximized independently
    ''' (Nelder-Mead on the log-gamma form), peaks at P = 5.39983, Q = 7.29800 with log
    ''' likelihood 6.014707.
    ''' </summary>
    <Fact>
    Public Sub BetaDistributionFit()
        Dim rows()() As String = {({"0.2"}), ({"0.35"}), ({"0.5"}), ({"0.41"}), ({"0.62"}), ({"0.28"}), ({"0.55"}), ({"0.45"}), ({"0.3"}), ({"0.6"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_101_BetaFit, 101,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(4).Text = ""
                p.Textbox1(5).Text = ""
                p.Combobox1(7).Text = "0"
                p.Combobox1(9).Text = "1"
                p.Combobox1(13).Text = "0.0000001"
                p.Combobox1(18).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 4.679124, 0.000001)
        ReportRun.AssertShows(report, 6.304735, 0.000001)
        ReportRun.AssertShows(report, 5.39983, 0.0001)
        ReportRun.AssertShows(report, 7.298, 0.0001)
        ReportRun.AssertShows(report, 6.014707, 0.000001)
    End Sub

    ''' <summary>
    ''' Gamma fit (100) of ten uncensored times above threshold 0: with M = ln(3.31 / geometric
    ''' mean) = 0.108423, Greenwood and Durand's approximation of the likelihood's maximum gives
    ''' shape (0.5000876 + 0.1648852 M - 0.0544274 M^2) / M = 4.771365 (the exact maximum, found
    ''' by golden section, is 4.771945) and scale 3.31 / shape = 0.693722; the log likelihood
    ''' there is -17.609128.
    ''' </summary>
    <Fact>
    Public Sub GammaDistributionFit()
        Dim rows()() As String = {({"2.1"}), ({"3.5"}), ({"1.2"}), ({"4.8"}), ({"2.9"}), ({"6.1"}), ({"3.3"}), ({"2.4"}), ({"5"}), ({"1.8"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_100_GammaFit, 100,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = ""
                p.Textbox1(4).Text = ""
                p.Textbox1(5).Text = ""
                p.Combobox1(7).Text = "0"
                p.Combobox1(13).Text = "0.0000000001"
                p.Combobox1(18).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 4.771365, 0.000001)
        ReportRun.AssertShows(report, 0.693722, 0.000001)
        ReportRun.AssertShows(report, -17.609128, 0.000001)
    End Sub

    ''' <summary>
    ''' Probit analysis (83) of 2, 5, 10, 15 and 19 responders of 20 at doses 1 to 16 on the
    ''' log10 scale; the likelihood, maximized independently (Nelder-Mead), peaks at a =
    ''' -1.369207, b = 2.347556, log likelihood -46.982128, deviance 0.307629 on 3 DF; the
    ''' expected-information SE of b 0.400675; ED50 = 10^(-a / b) = 3.830431 with Fieller's 95%
    ''' limits 2.827016 and 5.166452.
    ''' </summary>
    <Fact>
    Public Sub ProbitAnalysis()
        Dim rows()() As String = {({"1", "2", "20"}), ({"2", "5", "20"}), ({"4", "10", "20"}), ({"8", "15", "20"}), ({"16", "19", "20"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_083_Probit_1, 83,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Textbox1(3).Text = "3"
                p.Combobox1(7).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, -1.369207, 0.000001)
        ReportRun.AssertShows(report, 2.347556, 0.000001)
        ReportRun.AssertShows(report, 0.400675, 0.000001)
        ReportRun.AssertShows(report, 0.307629, 0.000001)
        ReportRun.AssertShows(report, 3.830431, 0.000001)
        ReportRun.AssertShows(report, 2.827016, 0.000001)
        ReportRun.AssertShows(report, 5.166452, 0.000001)
    End Sub

    ''' <summary>
    ''' Regression of non-detects (263): log response on x with the first two values below the
    ''' detection limit 2 (code 0), lognormal; the likelihood (normal density of the detected
    ''' logs, normal probability below log 2 for the non-detects), maximized independently
    ''' (Nelder-Mead), peaks at intercept 0.184917, slope 0.263176, scale 0.073980, log
    ''' likelihood 6.316272.
    ''' </summary>
    <Fact>
    Public Sub RegressionOfNonDetects()
        Dim rows()() As String = {({"2", "1", "0"}), ({"2", "2", "0"}), ({"2.9", "3", "1"}), ({"3.6", "4", "1"}), ({"4.1", "5", "1"}), ({"6.3", "6", "1"}), ({"7.0", "7", "1"}), ({"10.2", "8", "1"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_263_NonDetReg1, 263,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(4).Text = "2"
                p.Textbox1(3).Text = "3"
                p.Textbox1(5).Text = ""
                p.Combobox1(18).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 0.184917, 0.00001)
        ReportRun.AssertShows(report, 0.263176, 0.00001)
        ReportRun.AssertShows(report, 0.07398, 0.00001)
        ReportRun.AssertShows(report, 6.316272, 0.00001)
    End Sub

    ''' <summary>
    ''' Ratio-of-polynomials search (18) of C1 on C2 over the powers x and x^2 of X, the degree-1
    ''' numerator alone (Y = A + B x): with x, Sxx 10, Sxy 6, Syy 6 give R-squared 36 / 60 = 0.6;
    ''' with x^2 (1, 4, 9, 16, 25), Sxx 374, Sxy 32 give 1024 / 2244 = 0.456328, 76.0547 percent of
    ''' the best.
    ''' </summary>
    <Fact>
    Public Sub RatioOfPolynomialsSearch()
        Dim rows()() As String = {({"2", "1"}), ({"4", "2"}), ({"5", "3"}), ({"4", "4"}), ({"5", "5"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_018_CurveFitRPS, 18,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2"
                p.Checkbox1(19).CheckState = CheckState.Checked
                p.Textbox1(42).Text = "1"
                p.Textbox1(43).Text = "0"
            End Sub)
        ReportRun.AssertShows(report, 0.6, 0.000001)
        ReportRun.AssertShows(report, 0.456328, 0.000001)
        ReportRun.AssertShows(report, 76.0547, 0.0001)
    End Sub

    ''' <summary>
    ''' General curve fit (177) of C1 on C2 by the formula A + B * X, from the start values 0: the
    ''' least squares line, Sxx 10, Sxy 6, Syy 6: B 0.6, A 4 - 0.6 * 3 = 2.2, error sum of squares
    ''' 6 - 3.6 = 2.4, mean square 0.8, standard errors sqrt(0.8 / 10) = 0.282843 and
    ''' sqrt(0.8 (1 / 5 + 9 / 10)) = 0.938083, R-squared 0.6.
    ''' </summary>
    <Fact>
    Public Sub GeneralCurveFit()
        Dim rows()() As String = {({"2", "1"}), ({"4", "2"}), ({"5", "3"}), ({"4", "4"}), ({"5", "5"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_177_CurveFitGen_1, 177,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2"
            End Sub)
        For Each value As Double In {0.6, 2.2, 2.4, 0.282843, 0.938083}
            ReportRun.AssertShows(report, value, 0.00001)
        Next
    End Sub

End Class
