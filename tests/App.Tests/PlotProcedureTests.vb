Imports Reporting

''' <summary>
''' The probability plots, 3D charts, function plots and scatter plot matrices run from their menu
''' items on typed data: the table of what each plot draws, against values worked by hand. The
''' plotting positions of 1, 2, 3, 4 are (k - 3/8) / 4.25: 0.147059, 0.382353, 0.617647, 0.852941.
''' </summary>
Public Class PlotProcedureTests

    Private Shared ReadOnly OneToFour()() As String = {({"1"}), ({"2"}), ({"3"}), ({"4"})}

    ''' <summary>
    ''' Each distribution's plot of 1 to 4: the normal line's slope sum(q x) / sum(q^2) = 3.446701 /
    ''' 2.380523 on the scores -/+1.049131, -/+0.299307; the Weibull's first quantile ln(-ln(1 -
    ''' 0.147059)); the uniform's slope 1 / 0.235294 (the positions' step); the exponential's first
    ''' quantile -ln(1 - 0.147059); the gamma's shape 2.5^2 / (5 / 3); the chi-square's degrees of
    ''' freedom twice that, 7.5, rounded to 8; the half-normal's first quantile, the normal score of
    ''' 0.573529; the lognormal's largest log value ln 4.
    ''' </summary>
    <Theory>
    <InlineData(340, "P_340_NormProbPlot", 1.447876)>
    <InlineData(341, "P_341_WeibullProbPlot", -1.838444)>
    <InlineData(342, "P_342_UniformProbPlot", 4.25)>
    <InlineData(343, "P_343_ExponentialProbPlot", 0.159065)>
    <InlineData(344, "P_344_GammaProbPlot", 3.75)>
    <InlineData(345, "P_345_ChiSquareProbPlot", 8)>
    <InlineData(346, "P_346_HalfNormalProbPlot", 0.185367)>
    <InlineData(347, "P_347_LognormalProbPlot", 1.386294)>
    Public Sub ProbabilityPlotsPlotTheValuesAgainstTheDistributionsQuantiles(ByVal id As Integer, ByVal item As String, ByVal expected As Double)
        Dim report = PlotJobTests.Run(id, item, OneToFour, 1, "1")
        ReportRun.AssertShows(report, 0.147059, 0.000001)
        ReportRun.AssertShows(report, expected, 0.000001)
    End Sub

    ''' <summary>The comparison (348) puts the uniform first: its plot of 1 to 4 is a straight line (intercept 0.375, slope 4.25).</summary>
    <Fact>
    Public Sub ProbabilityPlotComparisonPutsTheStraightestFirst()
        Dim report = PlotJobTests.Run(348, "P_348_ProbPlotCompare", OneToFour, 1, "1")
        ReportRun.AssertShows(report, 0.375, 0.000001)
        Assert.True(report.IndexOf("Uniform") < report.IndexOf("Normal") AndAlso report.IndexOf("Normal") < report.IndexOf("Half-normal"))
    End Sub

End Class
