Imports Reporting

''' <summary>
''' Circular statistics, networks and optimisation, matching and the data tools run from their menu
''' items on typed data, against values worked by hand (each test's comment gives the calculation).
''' </summary>
Public Class CircularNetworkDataToolTests

    ''' <summary>
    ''' Circular statistics of the angles 20 40 45 60 80 100 330 10 (degrees): C = sum cos, S = sum
    ''' sin, mean direction atan2(S, C) = 41.4099, mean resultant length R/n = 0.793949, circular
    ''' standard deviation sqrt(-2 ln 0.793949) = 38.9220 degrees, Rayleigh 2 n Rbar^2 = 10.0857 with
    ''' probability exp(-n Rbar^2) = 0.0065.
    ''' </summary>
    <Fact>
    Public Sub CircularStatisticsOfOneVariable()
        Dim rows()() As String = {({"20"}), ({"40"}), ({"45"}), ({"60"}), ({"80"}), ({"100"}), ({"330"}), ({"10"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_261_Circular_1, 261, Sub(p) p.Textbox1(1).Text = "1")
        ReportRun.AssertShows(report, 41.4099, 0.00005)
        ReportRun.AssertShows(report, 0.7939, 0.00005)
        ReportRun.AssertShows(report, 38.922, 0.00005)
        ReportRun.AssertShows(report, 10.0857, 0.00005)
        ReportRun.AssertShows(report, 0.0065, 0.00005)
    End Sub

    ''' <summary>
    ''' Circular correlation of (20 40 45 60 80 100 330 10) with (30 50 40 75 90 95 340 30): with a and
    ''' b the angles less their mean directions, r = mean(sin a sin b) / sqrt(mean(sin^2 a)
    ''' mean(sin^2 b)) = 0.9762, z = r sqrt(n mean(sin^2 a) mean(sin^2 b) / mean(sin^2 a sin^2 b)) =
    ''' 1.9737, two-sided normal probability 0.0484.
    ''' </summary>
    <Fact>
    Public Sub CircularCorrelationOfTwoVariables()
        Dim rows()() As String = {({"20", "30"}), ({"40", "50"}), ({"45", "40"}), ({"60", "75"}), ({"80", "90"}), ({"100", "95"}), ({"330", "340"}), ({"10", "30"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_398_CircCorr1a, 398, Sub(p) p.Textbox1(1).Text = "1 2")
        ReportRun.AssertShows(report, 0.9762, 0.00005)
        ReportRun.AssertShows(report, 1.9737, 0.00005)
        ReportRun.AssertShows(report, 0.0484, 0.00005)
    End Sub

End Class
