Imports Reporting

''' <summary>
''' ARIMA (procedure 34) on a series typed into C1. Its panel cannot be built (the layout takes
''' the differencing list's default selection as CInt of a hidden string), so the builder is run
''' as the panel's Run runs it, on the cells it reads.
''' </summary>
Public Class ArimaTests

    ''' <summary>
    ''' AR(1) about the mean 12.055 of twenty values, fitted by the Box-Jenkins sum of squares with
    ''' four backforecast values (scipy minimize_scalar): phi 0.513509, sum of squares 11.116772,
    ''' sigma^2 11.116772 / 19 = 0.585093; the forecast of t = 21, 12.055 + phi (13.0 - 12.055) =
    ''' 12.540266, with 95% limits +-1.959964 sqrt(sigma^2): 11.041062 and 14.039469.
    ''' </summary>
    <Fact>
    Public Sub FirstOrderAutoregressionAndItsForecast()
        Dim values() As String = {"10.2", "11.5", "10.8", "12.1", "11.9", "12.7", "11.4", "10.9", "11.8", "12.5", "13.1", "12.2", "11.6", "12.9", "13.4", "12.8", "12.0", "11.7", "12.6", "13.0"}
        Dim rows()() As String = values.Select(Function(v) New String() {v}).ToArray()
        ' C1, mean on, orders (1, 0, 0) x (0, 0, 0), 100 steps, tolerance 1E-6, damping 0.01, the
        ' forecast listing of 5 leads at alpha 0.05, plots off.
        Dim settings = ReportRun.Cells(1, "1", 2, 0, 3, 1, 4, 0, 5, "1", 6, 0, 7, "0", 8, "0", 9, 0, 10, "0", 13, "1", 14, "100", 15, "0.000001", 16, "0.01",
                                       17, 1, 18, "5", 19, "0.05", 44, 0, 46, 0, 50, 1, 74, "", 75, "", 76, "", 77, "")
        Dim report = ReportRun.Report(rows, Sub(panel) Call New FENBEFEN.ARIMA11().Execute(34, settings, panel))
        ReportRun.AssertShows(report, 0.513509, 0.0001)
        ReportRun.AssertShows(report, 11.116772, 0.00001)
        ReportRun.AssertShows(report, 0.585093, 0.000001)
        ReportRun.AssertShows(report, 12.540266, 0.0001)
        ReportRun.AssertShows(report, 11.041062, 0.0001)
        ReportRun.AssertShows(report, 14.039469, 0.0001)
    End Sub

    ''' <summary>
    ''' The mean model (orders 0) of ten values with the fourth missing, under each choice of cell
    ''' 30: averaged from its neighbours ((11 + 14) / 2 = 12.5, mean 132.5 / 10 = 13.25), carried
    ''' forward (11, mean 13.1) or dropped (mean 120 / 9 = 13.333333).
    ''' </summary>
    <Theory>
    <InlineData(0, 13.25)>
    <InlineData(1, 13.1)>
    <InlineData(2, 13.333333)>
    Public Sub MissingValueIsAveragedCarriedForwardOrDropped(ByVal choice As Integer, ByVal mean As Double)
        Dim values() As String = {"10", "12", "11", "", "14", "13", "15", "14", "16", "15"}
        Dim rows()() As String = values.Select(Function(v) New String() {v}).ToArray()
        Dim settings = ReportRun.Cells(1, "1", 2, 0, 3, 1, 4, 0, 5, "0", 6, 0, 7, "0", 8, "0", 9, 0, 10, "0", 13, "1", 14, "100", 15, "0.000001", 16, "0.01",
                                       17, 0, 18, "0", 19, "0.05", 30, choice, 44, 0, 46, 0, 50, 1, 74, "", 75, "", 76, "", 77, "")
        Dim report = ReportRun.Report(rows, Sub(panel) Call New FENBEFEN.ARIMA11().Execute(34, settings, panel))
        ReportRun.AssertShows(report, mean, 0.000001)
    End Sub

End Class
