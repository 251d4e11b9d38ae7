Imports Reporting

''' <summary>
''' The plot procedures run from their menu items on typed data: the table of what each plot draws,
''' against values worked by hand. Box plot quartiles are the order statistics at (n + 1) p.
''' </summary>
Public Class PlotJobTests

    ''' <summary>Opens procedure id from its navigator item, types the fields (cell, text, ...) and runs it.</summary>
    Friend Shared Function Run(ByVal id As Integer, ByVal item As String, ByVal rows()() As String, ParamArray fields() As Object) As String
        Return MultivariateTests.RunWithFields(rows, Function(n) CType(n.GetType().GetProperty(item, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(n), ToolStripMenuItem), id, fields)
    End Function

    ''' <summary>A line of the report's table: its cells as the report separates them.</summary>
    Friend Shared Function Line(ParamArray cells() As Object) As String
        Return String.Join(StringTable.GetString(327389), cells)
    End Function

    ''' <summary>The name the program gives the variable of column k (other tests name some columns).</summary>
    Friend Shared Function Name(ByVal k As Integer) As String
        Return CellWriter.GetVariableName(0, 0, 0, k)
    End Function

    ' Group a: 1 to 9 and 30 (quartiles 2.75 and 8.25, inner fence 16.5, so the upper whisker ends
    ' at 9); group b: 2, 4, 6, 8 (quartiles 2.5 and 7.5).
    Private Shared ReadOnly OneFactor()() As String = {({"1", "a"}), ({"2", "a"}), ({"3", "a"}), ({"4", "a"}), ({"5", "a"}), ({"6", "a"}), ({"7", "a"}), ({"8", "a"}), ({"9", "a"}), ({"30", "a"}), ({"2", "b"}), ({"4", "b"}), ({"6", "b"}), ({"8", "b"})}

    ' Cells a x: 1, 2, 3 (mean 2, SD 1); a y: 4, 5, 6; b x: 7, 8, 9; b y: 10, 20, 60 (quartiles 10
    ' and 60 at positions 1 and 3).
    Private Shared ReadOnly TwoFactors()() As String = {({"1", "a", "x"}), ({"2", "a", "x"}), ({"3", "a", "x"}), ({"4", "a", "y"}), ({"5", "a", "y"}), ({"6", "a", "y"}), ({"7", "b", "x"}), ({"8", "b", "x"}), ({"9", "b", "x"}), ({"10", "b", "y"}), ({"20", "b", "y"}), ({"60", "b", "y"})}

    <Theory>
    <InlineData(74, "P_074_BoxPlot")>
    <InlineData(76, "P_076_DotPlot")>
    <InlineData(79, "P_079_PctPlot")>
    <InlineData(82, "P_082_DensityPlot")>
    <InlineData(116, "P_116_CombPlot_1")>
    <InlineData(176, "P_176_HistogramComp")>
    Public Sub OneFactorPlotsDrawEachGroupsQuartilesAndWhiskers(ByVal id As Integer, ByVal item As String)
        Dim report = Run(id, item, OneFactor, 1, "1", 2, "2")
        Assert.Contains(Line("a", 10, 7.5, 1, 2.75, 5.5, 8.25, 9), report)
        Assert.Contains(Line("b", 4, 5, 2, 2.5, 5, 7.5, 8), report)
    End Sub

    <Theory>
    <InlineData(110, "P_110_BoxPlot2")>
    <InlineData(112, "P_112_DotPlot2")>
    <InlineData(113, "P_113_PctPlot2")>
    <InlineData(114, "P_114_DensityPlot2")>
    <InlineData(115, "P_115_HistogramComp2")>
    <InlineData(117, "P_117_CombPlot2_1")>
    Public Sub TwoFactorPlotsDrawEachCell(ByVal id As Integer, ByVal item As String)
        Dim report = Run(id, item, TwoFactors, 1, "1", 2, "2", 3, "3")
        Assert.Contains(Line("a x", 3, 2, 1, 1, 2, 3, 3), report)
        Assert.Contains(Line("b y", 3, 30, 10, 10, 20, 60, 60), report)
    End Sub

    ''' <summary>
    ''' Error bars of 1.96 standard deviations: group b (1, 3, 5, 7) has SD sqrt(20 / 3), so its bar
    ''' runs 4 -/+ 5.0607; cell a x (SD 1) from 0.04 to 3.96.
    ''' </summary>
    <Fact>
    Public Sub ErrorBarChartsRunNearlyTwoStandardDeviationsAboutTheMean()
        Dim groups()() As String = {({"2", "a"}), ({"4", "a"}), ({"6", "a"}), ({"1", "b"}), ({"3", "b"}), ({"5", "b"}), ({"7", "b"})}
        Dim report = Run(88, "P_088_ErrorBarCharts", groups, 1, "1", 2, "2")
        ReportRun.AssertShows(report, 4 - 1.96 * 2, 0.000001)
        ReportRun.AssertShows(report, 4 + 1.96 * Math.Sqrt(20 / 3), 0.000001)
        report = Run(111, "P_111_ErrorBarCharts2", TwoFactors, 1, "1", 2, "2", 3, "3")
        ReportRun.AssertShows(report, 0.04, 0.000001)
        ReportRun.AssertShows(report, 3.96, 0.000001)
    End Sub

    ''' <summary>
    ''' Error bars of summaries: a row's limits typed (error input 2), or its plus-or-minus (input 1,
    ''' by two label columns).
    ''' </summary>
    <Fact>
    Public Sub ErrorBarChartsOfSummariesRunToTheLimitsTyped()
        Dim summaries()() As String = {({"10", "a", "x", "1.5", "7", "13"}), ({"20", "b", "y", "2", "15", "26"})}
        Dim report = Run(391, "P_391_ErrorBarChartsSum", summaries, 1, "1", 2, "2", 25, "2", 27, "5", 28, "6")
        Assert.Contains(Line("a", 1, 10, 7, 13), report)
        Assert.Contains(Line("b", 1, 20, 15, 26), report)
        report = Run(392, "P_392_ErrorBarCharts2Sum", summaries, 1, "1", 2, "2", 3, "3", 25, "1", 26, "4")
        Assert.Contains(Line("a x", 1, 10, 8.5, 11.5), report)
        Assert.Contains(Line("b y", 1, 20, 18, 22), report)
    End Sub

    ''' <summary>
    ''' Bars (87) and lines (118) of group means: a (2, 4, 6) mean 4, SD 2, SE 2 / sqrt(3); b (1, 3,
    ''' 5, 7) mean 4, SD sqrt(20 / 3).
    ''' </summary>
    <Theory>
    <InlineData(87, "P_087_BarChart")>
    <InlineData(118, "P_118_LinePlot")>
    Public Sub ChartsOfGroupMeans(ByVal id As Integer, ByVal item As String)
        Dim groups()() As String = {({"2", "a"}), ({"4", "a"}), ({"6", "a"}), ({"1", "b"}), ({"3", "b"}), ({"5", "b"}), ({"7", "b"})}
        Dim report = Run(id, item, groups, 1, "1", 2, "2")
        Assert.Contains(Line("a", Name(1), 3, 4, 2, 2 / Math.Sqrt(3)), report)
        Assert.Contains(Line("b", Name(1), 4, 4, Math.Sqrt(20 / 3), Math.Sqrt(20 / 3) / 2), report)
    End Sub

    ''' <summary>Bars (109) and lines (119) of the values typed, a category a row named by its label.</summary>
    <Theory>
    <InlineData(109, "P_109_BarChart2")>
    <InlineData(119, "P_119_LinePlot2")>
    Public Sub ChartsOfTypedValues(ByVal id As Integer, ByVal item As String)
        Dim rows()() As String = {({"north", "12", "3.5"}), ({"south", "7", "9"})}
        Dim report = Run(id, item, rows, 1, "2 3", 2, "1")
        Assert.Contains(Line("north", Name(2), 12), report)
        Assert.Contains(Line("south", Name(3), 9), report)
    End Sub

    ''' <summary>
    ''' Histogram (78) of 11 to 19 and 25: about 1 + log2(10) bins of the width 14 / 5 rounds up to,
    ''' 5, from 10: 10 to 15 holds four values, 15 to 20 five, 25 to 30 one.
    ''' </summary>
    <Fact>
    Public Sub HistogramCountsTheValuesOfEachBin()
        Dim rows()() As String = {({"11"}), ({"12"}), ({"13"}), ({"14"}), ({"15"}), ({"16"}), ({"17"}), ({"18"}), ({"19"}), ({"25"})}
        Dim report = Run(78, "P_078_Histogram", rows, 1, "1")
        Assert.Contains(Line(10, 15, 4, 40), report)
        Assert.Contains(Line(15, 20, 5, 50), report)
        Assert.Contains(Line(25, 30, 1, 10), report)
    End Sub

    ''' <summary>
    ''' Histogram (78) of C1 and C2 by the groups of C3: each variable's table of each group is
    ''' titled with the variable and the group, not only the first, which the page's title block
    ''' heads.
    ''' </summary>
    <Fact>
    Public Sub HistogramTablesCarryTheirTitles()
        Dim rows()() As String = {({"11", "1", "1"}), ({"12", "2", "1"}), ({"13", "3", "2"}), ({"14", "4", "2"})}
        Dim report = Run(78, "P_078_Histogram", rows, 1, "1 2", 2, "3")
        For Each title In {Name(1) & " " & Name(3) & " = 2", Name(2) & " " & Name(3) & " = 1"}
            Assert.Contains(title & StringTable.GetString(327846) & Line("From", "To", "Count", "Percent"), report)
        Next
    End Sub

    ''' <summary>Pie chart (89): slices of the counts of a (3 + 2), b (1) and c (4) of 10.</summary>
    <Fact>
    Public Sub PieChartSlicesAreTheCategoriesCounts()
        Dim rows()() As String = {({"a", "3"}), ({"b", "1"}), ({"a", "2"}), ({"c", "4"})}
        Dim report = Run(89, "P_089_PieChart_1", rows, 1, "1", 2, "2")
        Assert.Contains(Line("a", 5, 50), report)
        Assert.Contains(Line("b", 1, 10), report)
        Assert.Contains(Line("c", 4, 40), report)
    End Sub

    ''' <summary>Pareto chart (63): a (5), c (4) and b (1) of 10 in descending order, their cumulative percents.</summary>
    <Fact>
    Public Sub ParetoChartOrdersTheCategoriesByTheirCounts()
        Dim rows()() As String = {({"a", "3"}), ({"b", "1"}), ({"a", "2"}), ({"c", "4"})}
        Dim report = Run(63, "P_063_ParetoCharts2", rows, 1, "1", 2, "2")
        Assert.Contains(Line("a", 5, 50, 50), report)
        Assert.Contains(Line("c", 4, 40, 90), report)
        Assert.Contains(Line("b", 1, 10, 100), report)
        Assert.True(report.IndexOf(Line("c", 4, 40, 90)) < report.IndexOf(Line("b", 1, 10, 100)))
    End Sub

    ''' <summary>Contour plot (75) of Z over a 2 by 2 grid: the colors run from Z 3 to 9.</summary>
    <Fact>
    Public Sub ContourPlotSpansTheRangesOfItsVariables()
        Dim rows()() As String = {({"1", "1", "3"}), ({"2", "1", "5"}), ({"1", "2", "4"}), ({"2", "2", "9"})}
        Dim report = Run(75, "P_075_ContourPlot", rows, 1, "1", 2, "2", 3, "3")
        Assert.Contains(Line(Name(1), 4, 1, 2), report)
        Assert.Contains(Line(Name(3), 4, 3, 9), report)
    End Sub

    ''' <summary>Scatter plot (81): the points of each group and their ranges.</summary>
    <Fact>
    Public Sub ScatterPlotPlotsEachGroupsPoints()
        Dim rows()() As String = {({"1", "10", "a"}), ({"2", "12", "a"}), ({"3", "8", "a"}), ({"4", "20", "b"}), ({"6", "25", "b"})}
        Dim report = Run(81, "P_081_ScatPlot", rows, 1, "2", 2, "1", 3, "3")
        Assert.Contains(Line("a", 3, 1, 3, 8, 12), report)
        Assert.Contains(Line("b", 2, 4, 6, 20, 25), report)
    End Sub

    ''' <summary>
    ''' Mosaic plot (120): columns f (60) and m (40) of 100; m's tile yes is 30 of all and 75 % of m.
    ''' </summary>
    <Fact>
    Public Sub MosaicPlotTilesAreTheSharesOfTheTable()
        Dim rows()() As String = {({"m", "yes", "30"}), ({"m", "no", "10"}), ({"f", "yes", "20"}), ({"f", "no", "40"})}
        Dim report = Run(120, "P_120_MosaicPlots", rows, 1, "1", 2, "2", 3, "3")
        Assert.Contains(Line("m, yes", 30, 30, 75), report)
        Assert.Contains(Line("f, yes", 20, 20, 20 / 60 * 100), report)
    End Sub

    ''' <summary>
    ''' Lag plots (333) of 1 to 5 (mean 3, sum of squares 10): lag 1 sums the products 2 + 0 + 0 +
    ''' 2, autocorrelation 0.4; lag 2 sums -1, -0.1.
    ''' </summary>
    <Fact>
    Public Sub LagPlotsAutocorrelations()
        Dim rows()() As String = {({"1"}), ({"2"}), ({"3"}), ({"4"}), ({"5"})}
        Dim report = Run(333, "P_333_LagPlot_1", rows, 1, "1", 2, "2")
        Assert.Contains(Line(1, 4, 0.4), report)
        Assert.Contains(Line(2, 3, -0.1), report)
    End Sub

    ''' <summary>
    ''' Scatter plots with error bars: of group means (387), a's X (1, 3) and Y (10, 14) with bars
    ''' of their standard deviations sqrt(2) and 2 sqrt(2); of rows (388), Y's plus or minus typed.
    ''' </summary>
    <Fact>
    Public Sub ScatterPlotsWithErrorBars()
        Dim groups()() As String = {({"10", "1", "a"}), ({"14", "3", "a"}), ({"30", "5", "b"}), ({"30", "7", "b"})}
        Dim report = Run(387, "P_387_ScatPlotError_1", groups, 1, "1", 2, "2", 3, "3")
        ReportRun.AssertShows(report, 2 - Math.Sqrt(2), 0.000001)
        ReportRun.AssertShows(report, 12 + 2 * Math.Sqrt(2), 0.000001)
        Dim rows()() As String = {({"10", "1", "p", "2"}), ({"20", "2", "q", "3"})}
        report = Run(388, "P_388_ScatPlotErrorSummary_1", rows, 1, "1", 2, "2", 3, "3", 24, "4")
        Assert.Contains(Line("p", 1, 1, 1, 10, 8, 12), report)
        Assert.Contains(Line("q", 2, 2, 2, 20, 17, 23), report)
    End Sub

End Class
