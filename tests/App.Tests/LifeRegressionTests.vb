Imports Reporting

''' <summary>The life-data regressions: their fits of typed times against values worked independently.</summary>
Public Class LifeRegressionTests

    ''' <summary>
    ''' Weibull regression (procedure 103) of times on x, two rows right-censored: ln t = b0 + b1 x
    ''' + sigma W, W smallest extreme value. Maximum likelihood by Nelder-Mead on the same
    ''' likelihood: b0 2.880268, b1 -0.626767, sigma 0.379796, log-likelihood -7.181304, and from
    ''' the observed information the standard error of b1 0.17395.
    ''' </summary>
    <Fact>
    Public Sub WeibullRegressionFitsCensoredTimes()
        Dim rows()() As String = {({"5", "1", "F"}), ({"8", "1", "F"}), ({"12", "1", "C"}), ({"3", "2", "F"}), ({"4", "2", "F"}), ({"7", "2", "F"}), ({"2", "3", "F"}), ({"3", "3", "C"}), ({"6", "1", "F"}), ({"1.5", "3", "F"})}
        ' Time C1, covariate C2, status C3 (F failure, C censored), Weibull, alpha 0.05, the
        ' coefficient section on.
        Dim settings = ReportRun.Cells(1, "1", 4, "2", 3, "3", 156, "F", 157, "C", 160, 7, 8, 0.05, 12, 50, 13, 0.00001, 59, 1)
        Dim report = ReportRun.Report(rows, Sub(panel) Call New ScatterPlotBuilder2().LoadReport(103, settings, panel))
        ReportRun.AssertShows(report, 2.880268, 0.000002)
        ReportRun.AssertShows(report, -0.626767, 0.000002)
        ReportRun.AssertShows(report, 0.379796, 0.000002)
        ReportRun.AssertShows(report, -7.181304, 0.000002)
        ReportRun.AssertShows(report, 0.17395, 0.0001)
    End Sub

    ''' <summary>
    ''' The same fit with an eleventh row coded I, the interval code, while no interval column is
    ''' given: the row has no upper bound, so it is left out and the fit is that of the ten rows.
    ''' </summary>
    <Fact>
    Public Sub WeibullRegressionLeavesOutIntervalRowWithoutUpperColumn()
        Dim rows()() As String = {({"5", "1", "F"}), ({"8", "1", "F"}), ({"12", "1", "C"}), ({"3", "2", "F"}), ({"4", "2", "F"}), ({"7", "2", "F"}), ({"2", "3", "F"}), ({"3", "3", "C"}), ({"6", "1", "F"}), ({"1.5", "3", "F"}), ({"4", "2", "I"})}
        Dim settings = ReportRun.Cells(1, "1", 4, "2", 3, "3", 156, "F", 157, "C", 159, "I", 160, 7, 8, 0.05, 12, 50, 13, 0.00001, 59, 1)
        Dim report = ReportRun.Report(rows, Sub(panel) Call New ScatterPlotBuilder2().LoadReport(103, settings, panel))
        ReportRun.AssertShows(report, 2.880268, 0.000002)
        ReportRun.AssertShows(report, -0.626767, 0.000002)
    End Sub

End Class
