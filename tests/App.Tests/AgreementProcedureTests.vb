Imports Reporting

''' <summary>
''' Correlation, agreement and stratified tests of proportions run from their menu items on typed
''' data, against values worked by hand.
''' </summary>
Public Class AgreementProcedureTests

    ''' <summary>
    ''' 5.1 6.2 4.8 7.0 6.5 5.9 7.3 5.0 against groups 0 1 0 1 1 0 1 0: means 5.2 and 6.75, Pearson
    ''' r 0.877866, t = r sqrt(6 / (1 - r^2)) = 4.490082, two-sided probability 0.004148.
    ''' </summary>
    <Fact>
    Public Sub PointBiserialCorrelation()
        Dim data = ReportRun.Rows({({"5.1", "6.2", "4.8", "7.0", "6.5", "5.9", "7.3", "5.0"}), ({"0", "1", "0", "1", "1", "0", "1", "0"})})
        Dim report = MultivariateTests.RunFromNavigator(data, Function(n) n.P_303_PtBiserialCorr9, 303,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Textbox1(3).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 6.75, 0.0000005)
        ReportRun.AssertShows(report, 0.877866, 0.0000005)
        ReportRun.AssertShows(report, 4.490082, 0.0000005)
        ReportRun.AssertShows(report, 0.004148, 0.0000005)
    End Sub

    ''' <summary>
    ''' Lin's concordance of eight pairs: rc 0.942296 = r 0.963651 times Cb 0.977840; 95% limits
    ''' tanh(atanh(rc) -/+ 1.96 SE) = 0.761947 and 0.987019.
    ''' </summary>
    <Fact>
    Public Sub ConcordanceCorrelation()
        Dim data = ReportRun.Rows({({"10.1", "11.3", "9.8", "12.5", "10.9", "11.7", "13.2", "9.5"}), ({"10.4", "11.0", "10.2", "12.9", "11.5", "11.4", "13.8", "9.9"})})
        Dim report = MultivariateTests.RunFromNavigator(data, Function(n) n.P_121_LinsCCC, 121,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Textbox1(4).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 0.942296, 0.0000005)
        ReportRun.AssertShows(report, 0.97784, 0.0000005)
        ReportRun.AssertShows(report, 0.761947, 0.0000005)
        ReportRun.AssertShows(report, 0.987019, 0.0000005)
    End Sub

    ''' <summary>
    ''' Three items of eight subjects: column totals 6 5 2, row totals 2 1 3 1 2 1 3 0, N 13:
    ''' Q = 2 (3 * 65 - 169) / (39 - 29) = 5.2 on 2 df, probability exp(-2.6) = 0.074274.
    ''' </summary>
    <Fact>
    Public Sub CochransQ()
        Dim data = ReportRun.Rows({({"1", "1", "1", "0", "1", "1", "1", "0"}), ({"1", "0", "1", "1", "1", "0", "1", "0"}), ({"0", "0", "1", "0", "0", "0", "1", "0"})})
        Dim report = MultivariateTests.RunFromNavigator(data, Function(n) n.P_305_CochransQ_2, 305,
            Sub(p)
                p.Textbox1(1).Text = "1 2 3"
                p.Textbox1(2).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 5.2, 0.0000005)
        ReportRun.AssertShows(report, 0.074274, 0.0000005)
    End Sub

    ''' <summary>
    ''' Strata (10 5 4 8), (6 7 3 9), (12 4 6 6): common odds ratio 3.156177, 95% limits 1.229160
    ''' and 8.104278; chi-square (|28 - 22.7435| - 0.5)^2 / V = 4.656515, probability 0.030936.
    ''' </summary>
    <Fact>
    Public Sub MantelHaenszelTest()
        Dim data = ReportRun.Rows({({"10", "6", "12"}), ({"5", "7", "4"}), ({"4", "3", "6"}), ({"8", "9", "6"})})
        Dim report = MultivariateTests.RunFromNavigator(data, Function(n) n.P_070_MHTest_1, 70,
            Sub(p)
                For k As Integer = 1 To 4
                    p.Textbox1(k).Text = CStr(k)
                Next
                p.Textbox1(6).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 3.156177, 0.0000005)
        ReportRun.AssertShows(report, 1.22916, 0.0000005)
        ReportRun.AssertShows(report, 8.104278, 0.0000005)
        ReportRun.AssertShows(report, 4.656515, 0.0000005)
        ReportRun.AssertShows(report, 0.030936, 0.0000005)
    End Sub

    ''' <summary>The binary diagnostic test of two samples (173) on the counts typed, then the difference method (Wald when none), six decimals.</summary>
    Private Shared Function RunTwoSampleDiagnostic(ParamArray counts() As String) As String
        Return MultivariateTests.RunFromNavigator({}, Function(n) n.P_173_BinDiag2Sam1a, 173,
            Sub(p)
                For k As Integer = 1 To 8
                    p.Textbox1(k).Text = counts(k - 1)
                Next
                p.Textbox1(11).Text = If(counts.Length > 8, counts(8), "0")
                p.Textbox1(12).Text = "6"
            End Sub)
    End Function

    ''' <summary>
    ''' Two samples (45 5 8 42) and (40 10 6 44): sensitivity 0.9 with score limits 0.786398 and
    ''' 0.956524; Wald difference of sensitivities 0.1, SE 0.070711: its lower limit reaches -0.1 at z
    ''' 2.828427, probability 0.002339; specificities 0.84 and 0.88 differ by -0.04, SE 0.069282,
    ''' probabilities 0.193238 (lower) and 0.021654 (upper).
    ''' </summary>
    <Fact>
    Public Sub BinaryDiagnosticTestOfTwoSamples()
        Dim report = RunTwoSampleDiagnostic("45", "5", "8", "42", "40", "10", "6", "44")
        ReportRun.AssertShows(report, 0.786398, 0.0000005)
        ReportRun.AssertShows(report, 0.956524, 0.0000005)
        ReportRun.AssertShows(report, 0.002339, 0.000001)
        ReportRun.AssertShows(report, 0.193238, 0.000001)
        ReportRun.AssertShows(report, 0.021654, 0.000001)
    End Sub

    ''' <summary>
    ''' The margin 0.1 tested on either side of the Wald estimate (counts 4 6 2 8 and 3 7 4 6): the
    ''' sensitivities' difference 0.4 - 0.3 equals the upper bound, so its upper probability is
    ''' Phi(0) = 0.5; the specificities' 0.8 - 0.6 = 0.2, SE sqrt(0.016 + 0.024) = 0.2, lies above
    ''' it: Phi((0.2 - 0.1) / 0.2) = 0.691462.
    ''' </summary>
    <Fact>
    Public Sub BinaryDiagnosticUpperProbabilityWithTheMarginAtOrBelowTheEstimate()
        Dim report = RunTwoSampleDiagnostic("4", "6", "2", "8", "3", "7", "4", "6")
        ReportRun.AssertShows(report, 0.5, 0.000001)
        ReportRun.AssertShows(report, 0.691462, 0.000001)
    End Sub

    ''' <summary>
    ''' Score differences (method 8) of the sensitivities 80/20 and 70/30 at the default level 95
    ''' (alpha 0.05, one-sided z 1.644854): 0.1 has limits -0.000733 and 0.199724, where the score
    ''' statistic is +z and -z, and the lower probability 1 - Phi(3.235396) = 0.000607 (margin 0.1);
    ''' the specificities' 0.85 - 0.7 = 0.15 lies above the margin: upper probability Phi(0.858516) =
    ''' 0.804696.
    ''' </summary>
    <Fact>
    Public Sub BinaryDiagnosticScoreDifferences()
        Dim report = RunTwoSampleDiagnostic("80", "20", "15", "85", "70", "30", "30", "70", "8")
        ReportRun.AssertShows(report, -0.000733, 0.000001)
        ReportRun.AssertShows(report, 0.199724, 0.000001)
        ReportRun.AssertShows(report, 0.000607, 0.000001)
        ReportRun.AssertShows(report, 0.804696, 0.000001)
    End Sub

    ''' <summary>
    ''' Six clusters: 10 of 12 units with the condition positive, sensitivity 0.833333, cluster-adjusted
    ''' SE sqrt(5 / 4 * 0.9444) / 12 = 0.090544, design effect 0.708333; 9 of 12 without it negative,
    ''' specificity 0.75, SE 0.135817, lower limit 0.483804.
    ''' </summary>
    <Fact>
    Public Sub BinaryDiagnosticTestOfClusters()
        Dim data = ReportRun.Rows({({"3", "2", "0", "4", "1", "2"}), ({"3", "1", "0", "3", "1", "2"}), ({"1", "2", "4", "0", "3", "2"}), ({"1", "2", "2", "0", "3", "1"})})
        Dim report = MultivariateTests.RunFromNavigator(data, Function(n) n.P_175_BinDiagClus1a, 175,
            Sub(p)
                For k As Integer = 1 To 4
                    p.Textbox1(k).Text = CStr(k)
                Next
                p.Textbox1(6).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 0.090544, 0.0000005)
        ReportRun.AssertShows(report, 0.708333, 0.0000005)
        ReportRun.AssertShows(report, 0.135817, 0.0000005)
        ReportRun.AssertShows(report, 0.483804, 0.0000005)
    End Sub

End Class
