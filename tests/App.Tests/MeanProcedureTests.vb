Imports Reporting

''' <summary>
''' Tests of means (t tests with a margin, the two-sample t test from summaries), outlier and
''' normality tests run from their menu items on typed data, against values worked by hand (t
''' probabilities from the regularized incomplete beta function).
''' </summary>
Public Class MeanProcedureTests

    ''' <summary>
    ''' Grubbs' test of 2 3 3 4 4 5 20: mean 5.857143, SD 6.309476, G = 14.142857 / 6.309476 =
    ''' 2.241525, t = 14.565 on 5 df, two-sided probability 2 * 7 * P(T > t) = 0.000193; the second
    ''' step, 20 taken off, ties at 1.430194 and flags the smallest value, in row 1.
    ''' </summary>
    <Fact>
    Public Sub GrubbsTestFlagsTheLargestValueThenTheSmallest()
        Dim rows()() As String = {({"2"}), ({"3"}), ({"3"}), ({"4"}), ({"4"}), ({"5"}), ({"20"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_311_GrubbsTest1c, 311, Sub(p) p.Textbox1(1).Text = "1")
        ReportRun.AssertShows(report, 2.2415, 0.00005)
        ReportRun.AssertShows(report, 0.0002, 0.00005)
        ReportRun.AssertShows(report, 1.4302, 0.00005)
    End Sub

    ''' <summary>
    ''' Means 10 and 8, SDs 2 and 3, counts 10 and 12: pooled variance (36 + 99) / 20 = 6.75, SE
    ''' 1.112430, t 1.797866 on 20 df, two-sided probability 0.087313, upper one-sided 0.043656 with
    ''' lower limit 2 - t(0.95, 20) SE = 0.081372; Welch: SE 1.072381, t 1.865010 on 19.1905 df,
    ''' probability 0.077546.
    ''' </summary>
    <Fact>
    Public Sub TwoSampleTTestFromSummaries()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_016_TTest2MSD, 16,
            Sub(p)
                Dim entries() As String = {"10", "2", "10", "8", "3", "12"}
                For k As Integer = 1 To 6
                    p.Textbox1(k).Text = entries(k - 1)
                Next
                p.Textbox1(9).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 1.797866, 0.0000005)
        ReportRun.AssertShows(report, 0.087313, 0.0000005)
        ReportRun.AssertShows(report, 0.043656, 0.0000005)
        ReportRun.AssertShows(report, 0.081372, 0.0000005)
        ReportRun.AssertShows(report, 1.86501, 0.0000005)
        ReportRun.AssertShows(report, 19.190546, 0.0000005)
        ReportRun.AssertShows(report, 0.077546, 0.0000005)
    End Sub

    Private Shared ReadOnly First() As String = {"5.1", "4.8", "5.6", "5.3", "4.9", "5.4"}
    Private Shared ReadOnly Second() As String = {"4.9", "4.7", "5.2", "5.4", "4.6", "5.0"}

    ''' <summary>Runs a t test with a margin on the two columns above, its cells set as given, six decimals shown.</summary>
    Private Shared Function RunMarginTest(ByVal item As Func(Of FENBEFEN.PassForm, ToolStripMenuItem), ByVal id As Integer, ParamArray settings() As String) As String
        Dim rows()() As String = ReportRun.Rows(First, Second)
        Return MultivariateTests.RunWithFields(rows, item, id, settings.Concat({"151", "6", "152", "6"}).ToArray())
    End Function

    ''' <summary>
    ''' One sample, mean 5.183333, SE 0.124944 on 5 df, against 5 less the margin 0.3 (higher is
    ''' better): t = 0.483333 / SE = 3.868386, upper probability 0.005890; lower limit at 95%
    ''' 0.183333 - 2.015048 SE = -0.068436.
    ''' </summary>
    <Fact>
    Public Sub OneSampleNonInferiority()
        Dim report = RunMarginTest(Function(n) n.P_411_TTest1NI_2, 411, "63", "1", "149", "5", "69", "0.3")
        ReportRun.AssertShows(report, 3.868386, 0.0000005)
        ReportRun.AssertShows(report, 0.00589, 0.0000005)
        ReportRun.AssertShows(report, -0.068436, 0.0000005)
    End Sub

    ''' <summary>
    ''' Lower is better, against 5.5 less the margin 0.1: H0 diff at or above -0.1, t = -1.734104,
    ''' lower probability 0.071715: not superior at 0.05.
    ''' </summary>
    <Fact>
    Public Sub OneSampleSuperiorityWhereLowerIsBetter()
        Dim report = RunMarginTest(Function(n) n.P_412_TTest1Sup_2, 412, "63", "1", "149", "5.5", "2", "1", "69", "0.1")
        ReportRun.AssertShows(report, -1.734104, 0.0000005)
        ReportRun.AssertShows(report, 0.071715, 0.0000005)
        Assert.Contains(StringTable.GetString(1067885), report)
    End Sub

    ''' <summary>Against 5 within -0.5 and 0.5: t 5.469098 (p 0.001392) and -2.534460 (p 0.026123).</summary>
    <Fact>
    Public Sub OneSampleEquivalence()
        Dim report = RunMarginTest(Function(n) n.P_413_TTest1Eq_2, 413, "63", "1", "149", "5", "69", "-0.5", "71", "0.5")
        ReportRun.AssertShows(report, 5.469098, 0.0000005)
        ReportRun.AssertShows(report, 0.001392, 0.0000005)
        ReportRun.AssertShows(report, -2.53446, 0.0000005)
        ReportRun.AssertShows(report, 0.026123, 0.0000005)
    End Sub

    ''' <summary>Paired differences: mean 0.216667, SE 0.079232; margin 0.2: t 5.258790, p 0.001651.</summary>
    <Fact>
    Public Sub PairedNonInferiority()
        Dim report = RunMarginTest(Function(n) n.P_313_TTestPairedNI_2, 313, "123", "1", "124", "2", "69", "0.2")
        ReportRun.AssertShows(report, 5.25879, 0.0000005)
        ReportRun.AssertShows(report, 0.001651, 0.0000005)
    End Sub

    ''' <summary>Margin 0.05: t 2.103516, p 0.044677, superior at 0.05.</summary>
    <Fact>
    Public Sub PairedSuperiority()
        Dim report = RunMarginTest(Function(n) n.P_410_TTestPairedSup_2, 410, "123", "1", "124", "2", "69", "0.05")
        ReportRun.AssertShows(report, 2.103516, 0.0000005)
        ReportRun.AssertShows(report, 0.044677, 0.0000005)
        Assert.Contains(StringTable.GetString(796544), report)
    End Sub

    ''' <summary>Within -0.3 and 0.3: t 6.520899 (p 0.000634) and -1.051758 (p 0.170531).</summary>
    <Fact>
    Public Sub PairedEquivalence()
        Dim report = RunMarginTest(Function(n) n.P_312_TTestPairedEq_2, 312, "123", "1", "124", "2", "69", "-0.3", "71", "0.3")
        ReportRun.AssertShows(report, 6.520899, 0.0000005)
        ReportRun.AssertShows(report, -1.051758, 0.0000005)
        ReportRun.AssertShows(report, 0.170531, 0.0000005)
    End Sub

    ''' <summary>
    ''' Two samples within -0.5 and 0.5: difference 0.216667, pooled SE 0.175278 on 10 df, t 4.088753
    ''' (p 0.001092) and -1.616484 (p 0.068531); Welch df 9.997352 (p 0.068535).
    ''' </summary>
    <Fact>
    Public Sub TwoSampleEquivalence()
        Dim report = RunMarginTest(Function(n) n.P_317_TTestEQ2, 317, "123", "1", "124", "2", "69", "-0.5", "71", "0.5")
        ReportRun.AssertShows(report, 4.088753, 0.0000005)
        ReportRun.AssertShows(report, 0.001092, 0.0000005)
        ReportRun.AssertShows(report, 0.068531, 0.0000005)
        ReportRun.AssertShows(report, 9.997352, 0.0000005)
        ReportRun.AssertShows(report, 0.068535, 0.0000005)
    End Sub

    ''' <summary>
    ''' Normality tests of 20 skewed values: sample skewness 1.453663 gives D'Agostino's Z 2.805707,
    ''' probability 0.005021; Anderson-Darling A^2 1.072812 (1.119077 adjusted for n), probability
    ''' exp(1.2937 - 5.709 A + 0.0186 A^2) = 0.006271.
    ''' </summary>
    <Fact>
    Public Sub NormalityTestsOfASkewedSample()
        Dim values() As String = {"2.1", "3.4", "1.9", "5.6", "4.4", "3.3", "2.8", "7.9", "3.1", "4.0", "2.5", "3.7", "6.2", "2.9", "3.6", "4.8", "3.0", "2.2", "9.5", "3.9"}
        Dim rows()() As String = values.Select(Function(v) New String() {v}).ToArray()
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_331_NormalityTests, 331,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 2.805707, 0.0000005)
        ReportRun.AssertShows(report, 0.005021, 0.0000005)
        ReportRun.AssertShows(report, 0.006271, 0.0000005)
    End Sub

End Class
