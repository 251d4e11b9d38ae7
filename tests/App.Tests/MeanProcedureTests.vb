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

End Class
