Imports Reporting

''' <summary>
''' Method comparison jobs run from their menu items on ten paired readings x (C1) and y (C2), the
''' panels' fields set as a user sets them (plots off, as the panels start).
''' </summary>
Public Class MethodComparisonJobTests

    Private Shared ReadOnly Pairs()() As String = {({"10.2", "10.0"}), ({"12.1", "12.8"}), ({"9.8", "9.1"}), ({"15.3", "15.9"}), ({"11.0", "11.5"}), ({"13.4", "12.6"}), ({"8.9", "9.3"}), ({"14.2", "13.5"}), ({"16.8", "17.9"}), ({"7.5", "7.9"})}

    ''' <summary>The Passing-Bablok panels: y C2, x C1.</summary>
    Private Shared Sub SetYAndX(ByVal p As FENBEFEN.PanelFrm)
        p.Textbox1(3).Text = "2"
        p.Textbox1(13).Text = "1"
    End Sub

    ''' <summary>
    ''' Two-sample t test (316) of C1 against C2, the margin (0) above zero, so tested on the lower
    ''' side: means 11.92 and 12.05, pooled t -0.0946945 on 18 df, lower probability 0.4628018
    ''' (two-sided 0.9256037), one-sided 95% limits of the difference -0.13 -/+ 1.734064 *
    ''' 1.372836 = -2.510584 and 2.250584, Welch df 17.932728. With sigmas 1.5 and 2 the Z test:
    ''' standard error sqrt(1.5² / 10 + 2² / 10) = 0.790569, Z -0.164438, lower probability
    ''' 0.434693, limits -0.13 -/+ 1.644854 * 0.790569 = -1.430371 and 1.170371. With no sigmas
    ''' there is no Z test, and no Z row.
    ''' </summary>
    <Fact>
    Public Sub TwoSampleTTestOfTwoColumns()
        ' Two columns, C1 and C2; the panel's 95% limits and test alpha 0.05.
        Dim run = Function(sigmaOne As String, sigmaTwo As String) MultivariateTests.RunFromNavigator(Pairs, Function(n) n.P_316_TTest2NI, 316,
            Sub(p)
                p.Checkbox1(122).CheckState = CheckState.Checked
                p.Checkbox1(2).CheckState = CheckState.Checked
                p.Textbox1(123).Text = "1"
                p.Textbox1(124).Text = "2"
                p.Textbox1(140).Text = sigmaOne
                p.Textbox1(141).Text = sigmaTwo
            End Sub)
        Dim report = run("1.5", "2")
        ReportRun.AssertShows(report, -0.0946945, 0.0000001)
        ReportRun.AssertShows(report, 0.4628018, 0.0000001)
        ReportRun.AssertShows(report, -2.510584, 0.000001)
        ReportRun.AssertShows(report, 17.932728, 0.000001)
        For Each value As Double In {-0.164438, 0.434693, -1.430371, 1.170371}
            ReportRun.AssertShows(report, value, 0.000001)
        Next
        Assert.DoesNotContain(StringTable.GetString(327846) & "Z" & StringTable.GetString(327389), run("", ""))
    End Sub

    ''' <summary>
    ''' Passing-Bablok regression (395) of y on x: the 45 pairwise slopes (none below -1, so no
    ''' shift), median 1.047619; intercept, the median of y - b x, -0.076190. The 95% ranks are
    ''' floor((45 - 1.96 sqrt(10*9*25/18)) / 2) = 11 and 35: slopes 0.796610 and 1.257143,
    ''' intercepts -3.021429 and 2.199153. Worked in python.
    ''' </summary>
    <Fact>
    Public Sub PassingBablokSlopeAndIntercept()
        ' Y C2, X C1; the panel's sections and 95% limits.
        Dim report = MultivariateTests.RunFromNavigator(Pairs, Function(n) n.P_395_PasBabReg11, 395, Sub(p) SetYAndX(p))
        ReportRun.AssertShows(report, 1.047619, 0.000001)
        ReportRun.AssertShows(report, -0.07619, 0.000001)
        ReportRun.AssertShows(report, 0.79661, 0.000001)
        ReportRun.AssertShows(report, 1.257143, 0.000001)
        ReportRun.AssertShows(report, -3.021429, 0.000001)
        ReportRun.AssertShows(report, 2.199153, 0.000001)
    End Sub

    ''' <summary>
    ''' The cusum linearity test of Passing-Bablok (395) on the pairs, the first typed last: the
    ''' points ranked along the fitted line, 5 above it (+1 each) and 5 below (-1 each), largest
    ''' running sum 2, 2 / sqrt(5 + 1) = 0.816497. Worked in python.
    ''' </summary>
    <Fact>
    Public Sub PassingBablokCusumOfThePairs()
        Dim rows = Pairs.Skip(1).Concat(Pairs.Take(1)).ToArray()
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_395_PasBabReg11, 395, Sub(p) SetYAndX(p))
        ReportRun.AssertShows(report, 0.816497, 0.000001)
    End Sub

    ''' <summary>
    ''' The scale-invariant variant (396): the ranks shift by half the negative slopes (2 of 45,
    ''' shift 1), so the slope is the 24th, 1.065217, its 95% limits the 12th and 36th, 0.8125 and
    ''' 1.333333, and the intercept -0.307609. Worked in python.
    ''' </summary>
    <Fact>
    Public Sub ShiftedMedianSlopeAndIntercept()
        Dim report = MultivariateTests.RunFromNavigator(Pairs, Function(n) n.P_396_PasBabReg21, 396, Sub(p) SetYAndX(p))
        ReportRun.AssertShows(report, 1.065217, 0.000001)
        ReportRun.AssertShows(report, 0.8125, 0.000001)
        ReportRun.AssertShows(report, 1.333333, 0.000001)
        ReportRun.AssertShows(report, -0.307609, 0.000001)
    End Sub

    ''' <summary>
    ''' The data rows (check box 50) of Passing-Bablok (395) and its scale-invariant variant (396)
    ''' list each residual as observed y minus the fitted line, as their residual plots draw it:
    ''' rows 1 and 6 (x 10.2, 13.4) give 10 - 10.609524 and 12.6 - 13.961905 on the line above, 10
    ''' - 10.557609 and 12.6 - 13.966304 on the shifted one.
    ''' </summary>
    <Theory>
    <InlineData(395, -0.609524, -1.361905)>
    <InlineData(396, -0.557609, -1.366304)>
    Public Sub DataRowsListObservedMinusPredicted(ByVal id As Integer, ByVal first As Double, ByVal sixth As Double)
        Dim report = MultivariateTests.RunFromNavigator(Pairs, Function(n) If(id = 395, n.P_395_PasBabReg11, n.P_396_PasBabReg21), id,
            Sub(p)
                SetYAndX(p)
                p.Checkbox1(50).CheckState = CheckState.Checked
            End Sub)
        ReportRun.AssertShows(report, first, 0.000001)
        ReportRun.AssertShows(report, sixth, 0.000001)
    End Sub

    ''' <summary>
    ''' Reference interval (399) of twelve values covering 95%: mean 5.05, SD 0.5418822, normal
    ''' limits 3.987930 and 6.112070; their 90% confidence limits from the noncentral t (12
    ''' values, noncentrality -/+1.96 sqrt 12) 3.315588 to 4.333967 and 5.766033 to 6.784412.
    ''' Worked with scipy.
    ''' </summary>
    <Fact>
    Public Sub NormalReferenceLimitsWithConfidenceLimits()
        Dim rows()() As String = {({"4.1"}), ({"5.3"}), ({"4.8"}), ({"6.0"}), ({"5.1"}), ({"4.6"}), ({"5.7"}), ({"5.0"}), ({"4.4"}), ({"5.5"}), ({"4.9"}), ({"5.2"})}
        ' Variable C1; the panel's two-sided 95% coverage and 90% confidence.
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_399_RefInt1a, 399, Sub(p) p.Textbox1(1).Text = "1")
        ReportRun.AssertShows(report, 3.98793, 0.000001)
        ReportRun.AssertShows(report, 6.11207, 0.000001)
        ReportRun.AssertShows(report, 3.315588, 0.000001)
        ReportRun.AssertShows(report, 6.784412, 0.000001)
    End Sub

End Class
