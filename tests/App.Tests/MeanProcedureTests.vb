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

End Class
