''' <summary>
''' The regression relatives run from their menu items: comparable sales (136), the
''' appraisal ratio study (96), all-possible and stepwise regression (54, 61) and the Box-Cox
''' transformations (300-302), against numbers worked by hand.
''' </summary>
Public Class RegressionRelativeTests

    ''' <summary>
    ''' Comparable sales (136): the subject (row 1, marked in column 3, size 1500) against four
    ''' sales (price 100000 120000 95000 130000, size 1450 1600 1300 1750), size weighted 1 and
    ''' adjusted 100 a unit. Distances |size - 1500| / 193.649167 (the sales' standard deviation):
    ''' 0.258 0.516 1.033 for the three nearest (to 3 decimals, the list's default), adjusted prices 105000 110000 115000; the
    ''' panel's value is their mean weighted by (3 - distance) / 3 (cell 85, 3): 109461.53.
    ''' </summary>
    <Fact>
    Public Sub ComparableSalesWeightTheNearestSales()
        Dim rows()() As String = {({"", "1500", "1"}), ({"100000", "1450"}), ({"120000", "1600"}), ({"95000", "1300"}), ({"130000", "1750"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_136_Comparables, 136,
            Sub(p)
                ' The variable fields start with their hidden hint (README) and are cleared.
                For Each k As Integer In {2, 4, 6, 8, 10, 12, 14, 16, 18, 20, 81, 82}.Concat(Enumerable.Range(0, 16).Select(Function(i) 28 + 3 * i))
                    p.Textbox1(k).Text = ""
                Next
                p.Textbox1(1).Text = "3"
                p.Textbox1(23).Text = "1"
                p.Textbox1(25).Text = "2"
                p.Combobox1(26).Text = "1"
                p.Combobox1(27).Text = "100"
                p.Combobox1(83).Text = "5"
                p.Combobox1(84).Text = "3"
                p.Combobox1(85).Text = "3"
                p.Combobox1(86).Text = "3"
            End Sub)
        ReportRun.AssertShows(report, 0.258, 0.0005)
        ReportRun.AssertShows(report, 110000, 0.5)
        ReportRun.AssertShows(report, 109461.53, 1)
    End Sub

    ''' <summary>
    ''' Appraisal ratio study (96): appraised values 80 90 95 210 240 (column 1) over sale prices
    ''' 100 100 100 200 200 (column 2), ratios 0.8 0.9 0.95 1.05 1.2: median 0.95, absolute
    ''' deviations 0.15 0.05 0 0.1 0.25 (COD 100 * 0.11 / 0.95), mean 0.98 and weighted mean
    ''' 715 / 700 (PRD 0.98 * 700 / 715, in percent).
    ''' </summary>
    <Fact>
    Public Sub AppraisalRatiosMedianCodAndPrd()
        Dim rows()() As String = {({"80", "100"}), ({"90", "100"}), ({"95", "100"}), ({"210", "200"}), ({"240", "200"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_096_AppraisalRatio, 96,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                For Each k As Integer In {3, 4, 6}
                    p.Textbox1(k).Text = ""
                Next
            End Sub)
        ReportRun.AssertShows(report, 0.95, 0.0000001)
        ReportRun.AssertShows(report, 100 * 0.11 / 0.95, 0.0000001)
        ReportRun.AssertShows(report, 98.0 * 700 / 715, 0.0000001)
    End Sub

    ''' <summary>
    ''' Box-Cox transformation of a single sample (300), 1 2 4 8 16 5: the profile log likelihood
    ''' -n/2 log(SS / n) + (lambda - 1) sum log y is largest at lambda 0.0736 (-7.8880), its 95%
    ''' limits, where it falls 3.8415 / 2 below, -0.8916 and 1.0422 (worked by a golden-section
    ''' search and bisection outside the program); the transformed values go to column 2.
    ''' </summary>
    <Fact>
    Public Sub BoxCoxOfASingleSample()
        Dim report = MultivariateTests.RunFromNavigator({({"1"}), ({"2"}), ({"4"}), ({"8"}), ({"16"}), ({"5"})}, Function(n) n.P_300_BoxCox_1, 300,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(9).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 0.0736, 0.00005)
        ReportRun.AssertShows(report, -7.888, 0.00005)
        ReportRun.AssertShows(report, -0.8916, 0.00005)
        ReportRun.AssertShows(report, 1.0422, 0.00005)
        Assert.Equal("0", DesignTests.Column(2, 1))
    End Sub

    ''' <summary>
    ''' Box-Cox transformation of one-way data (301): 1 2 3 in group a, 10 20 30 in b; the residuals
    ''' about the group means give lambda 0.0252 (log likelihood -5.7428), worked as for 300.
    ''' </summary>
    <Fact>
    Public Sub BoxCoxOfOneWayData()
        Dim report = MultivariateTests.RunFromNavigator({({"1", "a"}), ({"2", "a"}), ({"3", "a"}), ({"10", "b"}), ({"20", "b"}), ({"30", "b"})}, Function(n) n.P_301_BoxCox1Way, 301,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(12).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 0.0252, 0.00005)
        ReportRun.AssertShows(report, -5.7428, 0.00005)
    End Sub

    ''' <summary>
    ''' Box-Cox transformation of a regression (302): y 1.2 1.9 3.5 4.1 7.0 8.2 on x 1 to 6; the
    ''' least-squares residuals give lambda 0.3770 (log likelihood 7.0894), worked as for 300.
    ''' </summary>
    <Fact>
    Public Sub BoxCoxOfARegression()
        Dim rows()() As String = {({"1.2", "1"}), ({"1.9", "2"}), ({"3.5", "3"}), ({"4.1", "4"}), ({"7.0", "5"}), ({"8.2", "6"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_302_BoxCoxLinReg1, 302,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(12).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 0.377, 0.00005)
        ReportRun.AssertShows(report, 7.0894, 0.00005)
    End Sub

    ''' <summary>
    ''' The data of the regression relatives: y 5.1 7.9 11.2 13.8 17.1 19.9 23.2 25.8 (column 1) on
    ''' x1 1 to 8, x2 2 1 4 3 6 5 8 7 and x3 5 3 6 2 7 1 8 4 (columns 2 to 4).
    ''' </summary>
    Private Shared ReadOnly RegressionRows()() As String = Enumerable.Range(0, 8).Select(Function(i) New String() {
        {"5.1", "7.9", "11.2", "13.8", "17.1", "19.9", "23.2", "25.8"}(i), CStr(i + 1), {"2", "1", "4", "3", "6", "5", "8", "7"}(i), {"5", "3", "6", "2", "7", "1", "8", "4"}(i)}).ToArray()

    ''' <summary>The same rows weighted 1 2 1 2 1 2 1 2 (column 5).</summary>
    Private Shared ReadOnly WeightedRows()() As String = RegressionRows.Select(Function(r, i) r.Concat({CStr(1 + i Mod 2)}).ToArray()).ToArray()

    ''' <summary>
    ''' All possible regressions (54) of y on x1, x2, x3 (least squares worked outside the program):
    ''' the best single term x1, R-squared 0.999489, MSE 0.031905, Cp 34.285714 (against the full
    ''' model's MSE 0.005); the best pair x1 x2, Cp 2.
    ''' </summary>
    <Fact>
    Public Sub AllPossibleRegressionsBestModels()
        Dim report = MultivariateTests.RunFromNavigator(RegressionRows, Function(n) n.P_054_APReg, 54,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = ""
                p.Textbox1(3).Text = "2 3 4"
                p.Combobox1(4).Text = "0"
            End Sub)
        ReportRun.AssertShows(report, 0.999489, 0.0000005)
        ReportRun.AssertShows(report, 0.031905, 0.0000005)
        ReportRun.AssertShows(report, 34.285714, 0.0000005)
        ReportRun.AssertShows(report, 2, 0.0000005)
    End Sub

    ''' <summary>
    ''' All possible regressions (54) of the weighted rows: R-squared is 1 - SSE / SST with SST the
    ''' weighted sum of squares about the weighted mean, 558.27 (by exact fractions): x1 alone SSE
    ''' 0.254043, R-squared 0.999545, adjusted 0.999469; x1 x2 R-squared 0.999947 (about the plain
    ''' mean of the weighted responses they would be 0.999650, 0.999592 and 0.999960).
    ''' </summary>
    <Fact>
    Public Sub AllPossibleRegressionsWeighted()
        Dim report = MultivariateTests.RunWithFields(WeightedRows, Function(n) n.P_054_APReg, 54, 1, "1", 2, "5", 3, "2 3 4")
        ReportRun.AssertShows(report, 0.999545, 0.0000005)
        ReportRun.AssertShows(report, 0.999469, 0.0000005)
        ReportRun.AssertShows(report, 0.999947, 0.0000005)
    End Sub

    ''' <summary>
    ''' Stepwise regression (61) of the same data: x1 enters, then x2 (partial F (SSE(x1) - SSE(x1,
    ''' x2)) / MSE(x1, x2) = 42.8571 on 1 and 5 df); x3 adds nothing (F 0) and the model is x1 x2.
    ''' </summary>
    <Fact>
    Public Sub StepwiseRegressionEntersTwoTerms()
        Dim report = MultivariateTests.RunFromNavigator(RegressionRows, Function(n) n.P_061_SWReg, 61,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2 3 4"
            End Sub)
        ReportRun.AssertShows(report, 42.8571, 0.00005)
        Assert.Contains("Entered", report)
        Assert.DoesNotContain("Removed", report)
    End Sub

    ''' <summary>
    ''' Stepwise regression (61) of the weighted rows: x1 enters (R-squared 0.9995 against the
    ''' weighted mean, 0.9997 against the plain mean of the weighted responses), then x2 (partial F
    ''' 38.3027); the final R-squared is 0.9999 (1.0000 against the plain mean).
    ''' </summary>
    <Fact>
    Public Sub StepwiseRegressionWeighted()
        Dim report = MultivariateTests.RunWithFields(WeightedRows, Function(n) n.P_061_SWReg, 61, 1, "1", 2, "2 3 4", 7, "5")
        ReportRun.AssertShows(report, 38.3027, 0.00005)
        ReportRun.AssertShows(report, 0.9995, 0.00005)
        Assert.Contains("R-squared" & Reporting.StringTable.GetString(327389) & "0.9999", report)
    End Sub

End Class
