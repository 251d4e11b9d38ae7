Imports Reporting

''' <summary>
''' Procedures whose panel layout is not in this build, run as their panel's Run item runs them:
''' the builder called on the cells it reads, with the data typed into the sheet, and the report
''' read back against values worked independently (python3 with scipy).
''' </summary>
Public Class BuilderJobTests

    ''' <summary>
    ''' Data screening (23) of C1 and C2, one value of C2 missing: C2 has 9 values, mean 12.888889,
    ''' sd 3.257470; D'Agostino's skewness z 1.807261 (p 0.070722), kurtosis z 1.516746, omnibus
    ''' K2 5.566711 (p 0.061831), as scipy's skewtest, kurtosistest and normaltest give.
    ''' </summary>
    <Fact>
    Public Sub DataScreeningCountsAndNormality()
        Dim rows()() As String = {({"3", "10"}), ({"5", "12"}), ({"4", ""}), ({"8", "15"}), ({"6", "11"}), ({"7", "13"}), ({"2", "9"}), ({"9", "20"}), ({"5", "14"}), ({"6", "12"})}
        ' Variables C1 C2; the panel's defaults: 20 distinct values tracked, no estimates of the
        ' missing values, alpha 0.05, the summary and normality sections on.
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_023_DataScreening_1, 23, Sub(p) p.Textbox1(1).Text = "1 2")
        ReportRun.AssertShows(report, 12.888889, 0.000001)
        ReportRun.AssertShows(report, 3.25747, 0.000001)
        ReportRun.AssertShows(report, 1.807261, 0.000001)
        ReportRun.AssertShows(report, 0.070722, 0.000001)
        ReportRun.AssertShows(report, 1.516746, 0.000001)
        ReportRun.AssertShows(report, 5.566711, 0.000001)
        ReportRun.AssertShows(report, 0.061831, 0.000001)
    End Sub

    ''' <summary>
    ''' One-way analysis of variance (5) of C1 by the groups in C2 (5 7 6 / 8 9 10 / 4 3 5 6): error
    ''' mean square 1.285714, F 13.65 on 2 and 7 df (p 0.003840), Levene's test 0.4 (p 0.684718),
    ''' Bartlett's 0.189187 (p 0.909743), Kruskal-Wallis H 6.828221 (p 0.032906), as scipy's
    ''' f_oneway, levene, bartlett and kruskal give.
    ''' </summary>
    <Fact>
    Public Sub OneWayAnovaOfThreeGroups()
        Dim rows()() As String = {({"5", "1"}), ({"7", "1"}), ({"6", "1"}), ({"8", "2"}), ({"9", "2"}), ({"10", "2"}), ({"4", "3"}), ({"3", "3"}), ({"5", "3"}), ({"6", "3"})}
        ' Response C1, factor C2, six decimals; alpha 0.05, the report sections on and plots off as
        ' the panel has them.
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_005_ANOVA1W_1, 5,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                For Each decimals In {122, 123, 124, 125, 126, 128, 129}
                    p.Combobox1(decimals).Text = "6"
                Next
            End Sub)
        ReportRun.AssertShows(report, 1.285714, 0.000001)
        ReportRun.AssertShows(report, 13.65, 0.000001)
        ReportRun.AssertShows(report, 0.00384, 0.000001)
        ReportRun.AssertShows(report, 0.684718, 0.000001)
        ReportRun.AssertShows(report, 0.909743, 0.000001)
        ReportRun.AssertShows(report, 6.828221, 0.000001)
        ReportRun.AssertShows(report, 0.032906, 0.000001)
    End Sub

    ''' <summary>
    ''' One-way analysis of variance (5) of the groups above, with two comparison methods (cells 21
    ''' and 22) at alpha 0.01 and both stored columns from C3: the mean square error 9 / 7 on 7 df
    ''' gives t = 3 / sqrt(9 / 7 * 2 / 3) = 3.240370 for groups 1 and 2, 1.5 / sqrt(9 / 7 * 7 / 12) =
    ''' 1.732051 for 1 and 3 and 4.5 / sqrt(9 / 7 * 7 / 12) = 5.196152 for 2 and 3; only the last
    ''' passes t(0.995, 7) = 3.499483 (at 0.05, 2.364624, groups 1 and 2 differ too). Method 1 takes
    ''' the studentized range of the means' span over sqrt(9 / 7 * (1/3 + 1/3 + 1/4) / 3) on 7 df:
    ''' 3 and 1 q 2.393172 (p 0.134439), 1 and 2 q 4.786344 (p 0.011687), 3 and 2 q 7.179516 over
    ''' three means (p 0.003556). So both tables of the groups by mean list 3 (4.5) against 2, 1 (6)
    ''' against none, 2 (9) against 3. The first row's residual is 5 - 6 = -1, the last row's 6 -
    ''' 4.5 = 1.5.
    ''' </summary>
    <Fact>
    Public Sub OneWayAnovaComparisonsAndStoredColumns()
        Dim rows()() As String = {({"5", "1"}), ({"7", "1"}), ({"6", "1"}), ({"8", "2"}), ({"9", "2"}), ({"10", "2"}), ({"4", "3"}), ({"3", "3"}), ({"5", "3"}), ({"6", "3"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_005_ANOVA1W_1, 5,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Textbox1(131).Text = "3"
                p.Combobox1(27).Text = "0.01"
                ' The other pages off, two comparison methods and the two stored columns on.
                For Each box In {12, 13, 14, 15, 16, 127, 21, 22, 132, 133}
                    p.Checkbox1(box).CheckState = If({21, 22, 132, 133}.Contains(box), CheckState.Checked, CheckState.Unchecked)
                Next
            End Sub)
        Dim flat = Text.RegularExpressions.Regex.Replace(report, "\['\d+'\]|\s+", " ")
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(flat, " 3 +4 +4\.5000 +2 +1 +3 +6\.0000 +2 +3 +9\.0000 +3 ").Count)
        Dim sheet = AppContext.ActiveDocument.Grid.DataSheet
        Assert.Equal({"-1", "6", "1.5", "4.5"}, {sheet.GetText(0, 2), sheet.GetText(0, 3), sheet.GetText(9, 2), sheet.GetText(9, 3)})
    End Sub

    ''' <summary>
    ''' Two-level design analysis (27) of C1 on the factors C2 and C3 coded -1/1, responses 31 47 39
    ''' 75: mean 48, effects A 26, B 18, AB 10 (half the difference of the means at +1 and -1 is
    ''' the coefficient), sums of squares 4 (effect / 2)^2: 676, 324, 100, total 1100 (by hand).
    ''' No decimals: the decimal point of the number formats is hidden text, so whole numbers are
    ''' read back.
    ''' </summary>
    <Fact>
    Public Sub TwoLevelDesignEffects()
        Dim rows()() As String = {({"31", "-1", "-1"}), ({"47", "1", "-1"}), ({"39", "-1", "1"}), ({"75", "1", "1"})}
        ' Response C1, factors C2 C3, no decimals; as the panel has them: no blocks, every
        ' interaction, alpha 0.05, the effect plot off.
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.Doe2Ld, 27,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2 3"
                p.Combobox1(12).Text = "0"
                p.Combobox1(13).Text = "0"
            End Sub)
        For Each value As Double In {48, 26, 18, 10, 676, 324, 100, 1100}
            ReportRun.AssertShows(report, value, 0)
        Next
    End Sub

    ''' <summary>
    ''' Gage R and R study (85) of C1, parts in C2 (3), operators in C3 (2), two trials each:
    ''' sums of squares parts 20.58, operators 0.48, interaction 0.02, repeatability 0.3; variance
    ''' components parts (10.29 - 0.01) / 4 = 2.57, operators (0.48 - 0.01) / 6 = 0.078333, gage
    ''' R and R 0.108333 of a total 2.678333 (4.044804 percent, 20.111698 percent of the study
    ''' spread), worked with numpy.
    ''' </summary>
    <Fact>
    Public Sub GageStudyVarianceComponents()
        Dim rows()() As String = {({"10.1", "1", "1"}), ({"10.3", "1", "1"}), ({"10.6", "1", "2"}), ({"10.4", "1", "2"}), ({"12.0", "2", "1"}), ({"12.4", "2", "1"}), ({"12.5", "2", "2"}), ({"12.9", "2", "2"}), ({"8.9", "3", "1"}), ({"9.3", "3", "1"}), ({"9.6", "3", "2"}), ({"9.4", "3", "2"})}
        ' Response C1, parts C2, operators C3; 95 percent limits, the tables on and plots off as
        ' the panel has them.
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_085_RRStudy, 85,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Textbox1(6).Text = "3"
            End Sub)
        ReportRun.AssertShows(report, 20.58, 0.000001)
        ReportRun.AssertShows(report, 2.57, 0.000001)
        ReportRun.AssertShows(report, 0.078333, 0.000001)
        ReportRun.AssertShows(report, 0.108333, 0.000001)
        ReportRun.AssertShows(report, 2.678333, 0.000001)
        ReportRun.AssertShows(report, 4.044804, 0.000001)
        ReportRun.AssertShows(report, 20.111698, 0.000001)
    End Sub

    ''' <summary>
    ''' Ratio of polynomials fit (17) of C1 on C2, y = (A + B x) / (1 + C x), untransformed:
    ''' least squares by scipy's curve_fit (tolerances 1e-15) gives A 1.038974, B 1.951374, C
    ''' 0.487538, residual sum of squares 0.00346269. The fit stops when a step no longer shows in
    ''' single precision, so the estimates are checked to 0.0002.
    ''' </summary>
    <Fact>
    Public Sub RatioOfPolynomialsFit()
        Dim rows()() As String = {({"2.02", "1"}), ({"2.47", "2"}), ({"2.81", "3"}), ({"3.02", "4"}), ({"3.123", "5"}), ({"3.28", "6"}), ({"3.323", "7"}), ({"3.38", "8"})}
        ' Y C1 and X C2; as the panel has them: untransformed, x to the first power above and below,
        ' the damping settings, 500 iterations at most, alpha 0.05, plots off.
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_017_CurveFitRPF, 17,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 1.038974, 0.0002)
        ReportRun.AssertShows(report, 1.951374, 0.0002)
        ReportRun.AssertShows(report, 0.487538, 0.0002)
        ReportRun.AssertShows(report, 0.00346269, 0.00000001)
    End Sub

    ''' <summary>
    ''' Sum of functions fit (20) of C1 on x and ln x of C2: y = b0 + b1 x + b2 ln x by least
    ''' squares (numpy) b0 1.008349, b1 1.997626, b2 3.001684, standard errors 0.021019,
    ''' 0.014302, 0.049807.
    ''' </summary>
    <Fact>
    Public Sub SumOfFunctionsFit()
        Dim rows()() As String = {({"3.02", "1"}), ({"7.049", "2"}), ({"10.306", "3"}), ({"13.179", "4"}), ({"15.808", "5"}), ({"18.405", "6"}), ({"20.828", "7"}), ({"23.218", "8"})}
        ' Y C1, X C2; term 2 ln x (function 4); as the panel has them: Y untransformed, term 1 x
        ' (function 6), each term of 1 * x + 0, the damping settings, 500 iterations at most,
        ' alpha 0.05, plots off.
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_020_CurveFitSF, 20,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2"
                p.Combobox1(10).Text = "4"
            End Sub)
        For Each value As Double In {1.008349, 1.997626, 3.001684, 0.021019, 0.014302, 0.049807}
            ReportRun.AssertShows(report, value, 0.000001)
        Next
    End Sub

    ''' <summary>The rows of the fits below: y 12 9 10 7 9 6 8 5 (C1) on x 1 to 8 (C2).</summary>
    Private Shared ReadOnly FallingRows()() As String = ReportRun.Rows({"12", "9", "10", "7", "9", "6", "8", "5"}, {"1", "2", "3", "4", "5", "6", "7", "8"})

    ''' <summary>
    ''' Ratio of polynomials fit (17) of the falling rows with x above only (x below unchecked), the
    ''' straight line: least squares A 11.678571, B -0.761905, t of B -3.627164 on 6 df, whose
    ''' two-sided probability is 0.011002 (the upper tail would be 0.994499; the regularized
    ''' incomplete beta in plain python).
    ''' </summary>
    <Fact>
    Public Sub RatioOfPolynomialsProbabilityIsTwoSided()
        Dim report = MultivariateTests.RunFromNavigator(FallingRows, Function(n) n.P_017_CurveFitRPF, 17,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2"
                p.Checkbox1(13).CheckState = CheckState.Unchecked
            End Sub)
        ReportRun.AssertShows(report, -3.627164, 0.000001)
        ReportRun.AssertShows(report, 0.011002, 0.000001)
    End Sub

    ''' <summary>
    ''' Sum of functions fit (20) of ln y (Y transform 3) on x for the falling rows: ln y = 2.504545
    ''' - 0.095219 x by least squares, t of the slope -3.537798 on 6 df, two-sided probability
    ''' 0.012251; the equation starts from that intercept. Row 1 back on the data's scale:
    ''' prediction exp(2.409326) = 11.126462, 95% limits exp(2.409326 -+ 2.446912 * 0.207609)
    ''' 6.694755 and 18.491813, residual 0.873538.
    ''' </summary>
    <Fact>
    Public Sub SumOfFunctionsFitOfLogY()
        Dim report = MultivariateTests.RunWithFields(FallingRows, Function(n) n.P_020_CurveFitSF, 20, 1, "1", 2, "3", 3, "2")
        For Each value As Double In {-3.537798, 0.012251, 11.126462, 6.694755, 18.491813, 0.873538}
            ReportRun.AssertShows(report, value, 0.000001)
        Next
        Assert.Contains(StringTable.GetString(37189) & "2.504544752", report)
    End Sub

End Class
