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

    ''' <summary>3D bar (309) and line (314) charts of group means: a (2, 4, 6) mean 4, SD 2; b (1, 3, 5, 7) mean 4, SD sqrt(20 / 3).</summary>
    <Theory>
    <InlineData(309, "P_309_3DBarChart")>
    <InlineData(314, "P_314_3DLineChart")>
    Public Sub ThreeDChartsOfGroupMeans(ByVal id As Integer, ByVal item As String)
        Dim groups()() As String = {({"2", "a"}), ({"4", "a"}), ({"6", "a"}), ({"1", "b"}), ({"3", "b"}), ({"5", "b"}), ({"7", "b"})}
        Dim report = PlotJobTests.Run(id, item, groups, 1, "1", 2, "2")
        Assert.Contains(PlotJobTests.Line("a", PlotJobTests.Name(1), 3, 4, 2, 2 / Math.Sqrt(3)), report)
        Assert.Contains(PlotJobTests.Line("b", PlotJobTests.Name(1), 4, 4, Math.Sqrt(20 / 3), Math.Sqrt(20 / 3) / 2), report)
    End Sub

    ''' <summary>3D bar (310) and line (315) charts of the values typed, a category a row named by its label.</summary>
    <Theory>
    <InlineData(310, "P_310_3DBarChart2")>
    <InlineData(315, "P_315_3DLineChart2")>
    Public Sub ThreeDChartsOfTypedValues(ByVal id As Integer, ByVal item As String)
        Dim rows()() As String = {({"north", "12", "3.5"}), ({"south", "7", "9"})}
        Dim report = PlotJobTests.Run(id, item, rows, 1, "2 3", 2, "1")
        Assert.Contains(PlotJobTests.Line("north", PlotJobTests.Name(2), 12), report)
        Assert.Contains(PlotJobTests.Line("south", PlotJobTests.Name(3), 9), report)
    End Sub

    ''' <summary>3D scatter plot (91): the points of each group and their X, Y and Z ranges.</summary>
    <Fact>
    Public Sub ThreeDScatterPlotPlotsEachGroupsPoints()
        Dim rows()() As String = {({"1", "10", "5", "a"}), ({"3", "12", "7", "a"}), ({"4", "20", "1", "b"})}
        Dim report = PlotJobTests.Run(91, "P_091_3DScatPlot_1", rows, 1, "1", 2, "2", 3, "3", 4, "4")
        Assert.Contains(PlotJobTests.Line("a", 2, 1, 3, 10, 12, 5, 7), report)
        Assert.Contains(PlotJobTests.Line("b", 1, 4, 4, 20, 20, 1, 1), report)
    End Sub

    ''' <summary>3D surface plot (92) of Z over a 2 by 2 grid: Z runs from 3 to 9.</summary>
    <Fact>
    Public Sub ThreeDSurfacePlotSpansTheRangesOfItsVariables()
        Dim rows()() As String = {({"1", "1", "3"}), ({"2", "1", "5"}), ({"1", "2", "4"}), ({"2", "2", "9"})}
        Dim report = PlotJobTests.Run(92, "P_092_3DSurfacePlot_1", rows, 1, "1", 2, "2", 3, "3")
        Assert.Contains(PlotJobTests.Line(PlotJobTests.Name(1), 4, 1, 2), report)
        Assert.Contains(PlotJobTests.Line(PlotJobTests.Name(3), 4, 3, 9), report)
    End Sub

    ''' <summary>Function plot (11) of X^2 and SQRT(X) at 0, 1, ..., 4: at 4 they are 16 and 2, at 2 4 and 1.414214.</summary>
    <Fact>
    Public Sub FunctionPlotEvaluatesEachFunctionAtEvenlySpacedPoints()
        Dim report = PlotJobTests.Run(11, "P_011_FunctionPlot_1", {({"1"})}, 1, "X^2", 2, "SQRT(X)", 4, "0", 5, "4", 6, "5")
        Assert.Contains(PlotJobTests.Line(4, 16, 2), report)
        Assert.Contains(PlotJobTests.Line(0, 0, 0), report)
        ReportRun.AssertShows(report, Math.Sqrt(2), 0.000001)
    End Sub

    ''' <summary>
    ''' Scatter plot matrix (107): the panel of the first column down and the second across, by
    ''' group; with the same variables across (none named), each pair both ways.
    ''' </summary>
    <Fact>
    Public Sub ScatterPlotMatrixPlotsEachPairsPoints()
        Dim rows()() As String = {({"1", "10", "a"}), ({"2", "12", "a"}), ({"3", "8", "a"}), ({"4", "20", "b"}), ({"6", "25", "b"})}
        Dim pair As String = PlotJobTests.Name(1) & ", " & PlotJobTests.Name(2)
        Dim report = PlotJobTests.Run(107, "P_107_ScatPlotMat", rows, 1, "1", 2, "2", 3, "3")
        Assert.Contains(PlotJobTests.Line(pair & ", a", 3, 8, 12, 1, 3), report)
        Assert.Contains(PlotJobTests.Line(pair & ", b", 2, 20, 25, 4, 6), report)
        report = PlotJobTests.Run(107, "P_107_ScatPlotMat", rows, 1, "1 2", 2, "", 3, "")
        Assert.Contains(PlotJobTests.Line(pair, 5, 8, 25, 1, 6), report)
        Assert.Contains(PlotJobTests.Line(PlotJobTests.Name(2) & ", " & PlotJobTests.Name(1), 5, 1, 6, 8, 25), report)
    End Sub

    ''' <summary>
    ''' Scatter plot matrix with curve fits (19): the line of Y 2, 4, 5, 8 on X 1 to 4 has slope 9.5
    ''' / 5 = 1.9 and R squared 9.5^2 / (5 * 18.75) = 0.962667.
    ''' </summary>
    <Fact>
    Public Sub ScatterPlotMatrixFitsEachPanelsCurve()
        Dim rows()() As String = {({"2", "1"}), ({"4", "2"}), ({"5", "3"}), ({"8", "4"})}
        Dim report = PlotJobTests.Run(19, "P_019_ScatPlotMatCF_1", rows, 1, "1", 2, "2", 3, "1")
        ReportRun.AssertShows(report, 1.9, 0.000001)
        ReportRun.AssertShows(report, 0.962667, 0.000001)
    End Sub

End Class
