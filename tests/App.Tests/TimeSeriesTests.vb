Imports Reporting

''' <summary>
''' The time-series procedures (35-43) run from their menu items on typed series, against values
''' worked independently (Python, the formulas stated in each comment); the panels' plots stay on.
''' </summary>
Public Class TimeSeriesTests

    Private Shared ReadOnly Twelve() As String = {"12.1", "14.3", "11.8", "15.2", "13.7", "16.4", "12.9", "14.8", "17.1", "13.2", "15.9", "14.0"}
    Private Shared ReadOnly Seasonal() As String = {"12.0", "15.6", "10.1", "18.9", "13.5", "17.8", "11.2", "21.4", "15.1", "19.7", "12.6", "23.5", "16.2", "21.9", "13.8", "25.8"}

    ''' <summary>
    ''' Twelve values about their mean 14.283333: autocovariances with divisor 12, c0 2.548056,
    ''' r1 -0.378457, r2 0.364039; Ljung-Box Q(2) = 12 * 14 * (r1^2 / 11 + r2^2 / 10) = 4.413919,
    ''' probability exp(-Q / 2) = 0.110035; Bartlett's error at lag 2 sqrt((1 + 2 r1^2) / 12) =
    ''' 0.327422; partial autocorrelations (Durbin-Levinson) 0.257724 at lag 2 and -0.117579 at 4.
    ''' </summary>
    <Fact>
    Public Sub Autocorrelations()
        Dim report = MultivariateTests.RunFromNavigator(ReportRun.Rows(Twelve), Function(n) n.P_035_AutoCorr_2, 35,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Combobox1(12).Text = "3"
                p.Combobox1(13).Text = "4"
                p.Textbox1(43).Text = ""
                p.Textbox1(44).Text = ""
            End Sub)
        ReportRun.AssertShows(report, 2.548056, 0.000001)
        ReportRun.AssertShows(report, -0.378457, 0.000001)
        ReportRun.AssertShows(report, 0.327422, 0.000001)
        ReportRun.AssertShows(report, 4.413919, 0.000005)
        ReportRun.AssertShows(report, 0.110035, 0.000001)
        ReportRun.AssertShows(report, 0.257724, 0.000001)
        ReportRun.AssertShows(report, -0.117579, 0.000001)
    End Sub

    ''' <summary>
    ''' The twenty values of ArimaTests, AR and MA orders up to 1: Burg's AR(1) with back-forecast
    ''' residuals leaves the sum of squares 10.720638 (AIC -10.471232), below MA(1) 10.928596
    ''' (-10.086989) and ARMA(1, 1) 10.431954 (-9.017173), so the ARIMA fit takes AR(1) about the
    ''' mean: phi 0.513509, the forecast of t = 21 12.540266 with limits 11.041062 and 14.039469.
    ''' The storage columns C2 to C5 hold the fitted values and forecasts, their limits and the
    ''' residuals: row 21 those three numbers, row 20's residual 13.0 - (12.055 + phi (12.6 -
    ''' 12.055)) = 0.665138.
    ''' </summary>
    <Fact>
    Public Sub AutomaticArma()
        Dim values() As String = {"10.2", "11.5", "10.8", "12.1", "11.9", "12.7", "11.4", "10.9", "11.8", "12.5", "13.1", "12.2", "11.6", "12.9", "13.4", "12.8", "12.0", "11.7", "12.6", "13.0"}
        Dim report = MultivariateTests.RunFromNavigator(ReportRun.Rows(values), Function(n) n.P_036_AutoARMA_2, 36,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Combobox1(5).Text = "1"
                p.Combobox1(6).Text = "1"
                p.Combobox1(18).Text = "5"
                p.Combobox1(19).Text = "0.05"
                For k As Integer = 74 To 77
                    p.Textbox1(k).Text = CStr(k - 72)
                Next
            End Sub)
        ReportRun.AssertShows(report, 10.720638, 0.00001)
        ReportRun.AssertShows(report, -10.471232, 0.00001)
        ReportRun.AssertShows(report, 10.928596, 0.00001)
        ReportRun.AssertShows(report, 0.513509, 0.0001)
        ReportRun.AssertShows(report, 12.540266, 0.0001)
        ReportRun.AssertShows(report, 11.041062, 0.0001)
        ReportRun.AssertShows(report, 14.039469, 0.0001)
        Dim sheet = AppContext.ActiveDocument.Grid.DataSheet
        For Each cell As Double() In {({20, 1, 12.540266}), ({20, 2, 11.041062}), ({20, 3, 14.039469}), ({19, 4, 0.665138})}
            Assert.Equal(cell(2), CDbl(sheet.GetText(CInt(cell(0)), CInt(cell(1)))), 0.0001)
        Next
    End Sub

    ''' <summary>
    ''' Two series of twelve: at lag k the sum of (x(t) - mean x)(y(t + k) - mean y) / 12 over the
    ''' standard deviations (divisor 12): 0.968829 at 0, -0.414796 at 1, 0.395643 at -2.
    ''' </summary>
    <Fact>
    Public Sub CrossCorrelations()
        Dim second() As String = {"5.2", "6.1", "4.8", "7.3", "5.9", "7.8", "5.5", "6.4", "8.2", "5.1", "7.0", "6.3"}
        Dim report = MultivariateTests.RunFromNavigator(ReportRun.Rows(Twelve, second), Function(n) n.P_037_CrossCorr_2, 37,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Combobox1(12).Text = "2"
                p.Textbox1(43).Text = ""
            End Sub)
        ReportRun.AssertShows(report, 0.968829, 0.000001)
        ReportRun.AssertShows(report, -0.414796, 0.000001)
        ReportRun.AssertShows(report, 0.395643, 0.000001)
    End Sub

    ''' <summary>
    ''' Four years of quarters: centred moving averages of four, seasonal indices (mean ratios
    ''' scaled to average 1) 0.880002, 1.136033, 0.700578, 1.283386; the line of the adjusted data
    ''' 13.053003 + 0.438370 t; the forecasts of the next year (line times index) 18.044712 and
    ''' 28.004007; mean squared error 0.016220.
    ''' </summary>
    <Fact>
    Public Sub Decomposition()
        Dim report = MultivariateTests.RunFromNavigator(ReportRun.Rows(Seasonal), Function(n) n.P_038_TSDecomp_3, 38,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Combobox1(5).Text = "4"
                p.Combobox1(6).Text = "1"
                p.Combobox1(7).Text = "2001"
                p.Combobox1(8).Text = "4"
                For k As Integer = 74 To 79
                    p.Textbox1(k).Text = ""
                Next
            End Sub)
        ReportRun.AssertShows(report, 0.880002, 0.000001)
        ReportRun.AssertShows(report, 1.283386, 0.000001)
        ReportRun.AssertShows(report, 13.053003, 0.00001)
        ReportRun.AssertShows(report, 0.43837, 0.000001)
        ReportRun.AssertShows(report, 18.044712, 0.00001)
        ReportRun.AssertShows(report, 28.004007, 0.00001)
        ReportRun.AssertShows(report, 0.01622, 0.000001)
    End Sub

    ''' <summary>
    ''' Simple smoothing of the twelve values from the level 12.1: the constant minimising the mean
    ''' squared one-step error (golden-section search in Python) 0.310969, that error 3.631969,
    ''' the forecast past the data 14.645968.
    ''' </summary>
    <Fact>
    Public Sub SimpleExponentialSmoothing()
        Dim report = MultivariateTests.RunFromNavigator(ReportRun.Rows(Twelve), Function(n) n.P_039_TSESH_2, 39,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Combobox1(11).Text = "2"
                p.Textbox1(19).Text = ""
                p.Textbox1(20).Text = ""
            End Sub)
        ReportRun.AssertShows(report, 0.310969, 0.000005)
        ReportRun.AssertShows(report, 3.631969, 0.000001)
        ReportRun.AssertShows(report, 14.645968, 0.00001)
    End Sub

    ''' <summary>
    ''' Holt's smoothing of the sixteen quarters, started as SmoothingOptimizer starts it (a pass
    ''' backwards from the end): the constants minimising the mean squared one-step error (a grid
    ''' and a pattern search in Python) alpha 0.244197, beta 0.397586; the 15 errors' mean square
    ''' 22.402802; the forecasts one and three steps past the data 21.407777 and 23.028964.
    ''' </summary>
    <Fact>
    Public Sub HoltSmoothing()
        Dim report = MultivariateTests.RunFromNavigator(ReportRun.Rows(Seasonal), Function(n) n.P_040_TSEST_2, 40,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Combobox1(11).Text = "3"
                p.Textbox1(19).Text = ""
                p.Textbox1(20).Text = ""
            End Sub)
        ReportRun.AssertShows(report, 0.244197, 0.00001)
        ReportRun.AssertShows(report, 0.397586, 0.00001)
        ReportRun.AssertShows(report, 22.402802, 0.00002)
        ReportRun.AssertShows(report, 21.407777, 0.0001)
        ReportRun.AssertShows(report, 23.028964, 0.0001)
    End Sub

    ''' <summary>
    ''' Winters' multiplicative smoothing of the sixteen quarters, the starting level, trend and
    ''' factors from the first and last year (as InitializeSeasonalTerms takes them): the least mean
    ''' squared one-step error (a grid and a pattern search in Python) 0.030184, near alpha 0.2466,
    ''' beta 0.0120, gamma 0; the next year's forecasts 18.083252, 23.697517, 14.996788, 28.023041.
    ''' </summary>
    <Fact>
    Public Sub WintersSmoothing()
        Dim report = MultivariateTests.RunFromNavigator(ReportRun.Rows(Seasonal), Function(n) n.P_041_TSESTS_2, 41,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Combobox1(3).Text = "4"
                p.Combobox1(5).Text = "1"
                p.Combobox1(6).Text = "2001"
                p.Combobox1(11).Text = "4"
                p.Textbox1(19).Text = ""
                p.Textbox1(20).Text = ""
            End Sub)
        ReportRun.AssertShows(report, 0.030184, 0.000001)
        ReportRun.AssertShows(report, 18.083252, 0.0001)
        ReportRun.AssertShows(report, 23.697517, 0.0001)
        ReportRun.AssertShows(report, 14.996788, 0.0001)
        ReportRun.AssertShows(report, 28.023041, 0.0001)
    End Sub

    ''' <summary>
    ''' The twelve values about their mean: periodogram |sum x(t) exp(-2 pi i t j / 12)|^2 / 12 at
    ''' j = 1 and 5: 3.016859 and 7.436475; its mean over three neighbours (two at the ends) at j = 1
    ''' and 6: 1.983846 and 4.524904.
    ''' </summary>
    <Fact>
    Public Sub SpectralAnalysis()
        Dim report = MultivariateTests.RunFromNavigator(ReportRun.Rows(Twelve), Function(n) n.P_042_TSSA_3, 42,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Combobox1(9).Text = "3"
            End Sub)
        ReportRun.AssertShows(report, 3.016859, 0.000001)
        ReportRun.AssertShows(report, 7.436475, 0.000001)
        ReportRun.AssertShows(report, 1.983846, 0.000001)
        ReportRun.AssertShows(report, 4.524904, 0.000001)
    End Sub

    ''' <summary>
    ''' ARMA(1, 1) with phi 0.5 and theta 0.3, unit noise: rho(1) = (1 - phi theta)(phi - theta) /
    ''' (1 + theta^2 - 2 phi theta) = 0.17 / 0.79 = 0.215190, rho(2) = phi rho(1) = 0.107595, the
    ''' partial autocorrelation (rho(2) - rho(1)^2) / (1 - rho(1)^2) = 0.064264, the variance 0.79 /
    ''' 0.75 = 1.053333; the spectrum (1 - theta)^2 / (1 - phi)^2 = 1.96 at 0 and (1 + theta)^2 / (1 +
    ''' phi)^2 = 0.751111 at 1/2.
    ''' </summary>
    <Fact>
    Public Sub TheoreticalArma()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_043_TSARMA_2, 43,
            Sub(p)
                p.Combobox1(1).Text = "0.5"
                p.Combobox1(2).Text = "0.3"
                p.Combobox1(5).Text = "4"
                p.Combobox1(6).Text = "4"
                p.Combobox1(20).Text = "50"
                p.Textbox1(18).Text = ""
            End Sub)
        ReportRun.AssertShows(report, 0.21519, 0.000001)
        ReportRun.AssertShows(report, 0.107595, 0.000001)
        ReportRun.AssertShows(report, 0.064264, 0.000001)
        ReportRun.AssertShows(report, 1.053333, 0.000001)
        ReportRun.AssertShows(report, 1.96, 0.000001)
        ReportRun.AssertShows(report, 0.751111, 0.000001)
    End Sub

End Class
