Imports Reporting

''' <summary>
''' Stem-and-leaf plots, descriptive statistics and frequency tables run from their menu items on
''' typed data, against values worked by hand.
''' </summary>
Public Class DescriptiveProcedureTests

    ''' <summary>
    ''' 11 12 15 21 23 27 28 31 36: hinges 15 and 28 leave no outliers; 10 log10(9) gives 9 lines at
    ''' most, so the step is 5 (25 / 9 is 2.8): stems 1 2 3 twice, leaves 12 | 5 | 13 | 78 | 1 | 6.
    ''' </summary>
    <Fact>
    Public Sub StemAndLeafPlotSplitsEachStemInTwo()
        Dim rows()() As String = {({"11"}), ({"12"}), ({"15"}), ({"21"}), ({"23"}), ({"27"}), ({"28"}), ({"31"}), ({"36"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_319_StemLeaf0, 319, Sub(p) p.Textbox1(1).Text = "1")
        ReportRun.AssertShows(report, 78, 0)
        ReportRun.AssertShows(report, 13, 0)
    End Sub

    ''' <summary>
    ''' 1 2 3 4 5 6 11: hinge depth 2.5, so the hinges are (2 + 3) / 2 = 2.5 and (5 + 6) / 2 = 5.5;
    ''' the upper fence 5.5 + 1.5 * 3 = 10 leaves 11 on the High line.
    ''' </summary>
    <Fact>
    Public Sub StemAndLeafPlotAveragesBothHalfDepthHinges()
        Dim rows()() As String = {"1", "2", "3", "4", "5", "6", "11"}.Select(Function(v) New String() {v}).ToArray()
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_319_StemLeaf0, 319, Sub(p) p.Textbox1(1).Text = "1")
        Assert.Contains("High" & StringTable.GetString(327389) & "11", report)
    End Sub

    ''' <summary>
    ''' Left 11 12 23 and right 15 27 28 31: merged, the same scale as above (n 7, step 5 after
    ''' 10 log10(7) = 8 lines); the 2 stem's lower half holds the left 3 and its upper half the right 78.
    ''' </summary>
    <Fact>
    Public Sub BackToBackPlotPutsEachVariableOnItsSide()
        Dim rows()() As String = {({"11", "15"}), ({"12", "27"}), ({"23", "28"}), ({"", "31"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_320_StemLeafBB3, 320,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 21, 0)
        ReportRun.AssertShows(report, 78, 0)
    End Sub

    ''' <summary>
    ''' 2 4 4 5 7 9 10 12: mean 6.625, SD 3.461523, 95% limits 6.625 -/+ 2.364624 * 1.223833 = 3.731094
    ''' and 9.518906; percentiles at (n + 1) p: the 75th at 6.75 is 9 + 0.75 = 9.75, the 25th at 2.25
    ''' is 4, so the interquartile range is 5.75.
    ''' </summary>
    <Fact>
    Public Sub DescriptiveStatistics()
        Dim rows()() As String = {"2", "4", "4", "5", "7", "9", "10", "12"}.Select(Function(v) New String() {v}).ToArray()
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_024_DescStat_1, 24,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(5).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 3.461523, 0.0000005)
        ReportRun.AssertShows(report, 3.731094, 0.0000005)
        ReportRun.AssertShows(report, 9.518906, 0.0000005)
        ReportRun.AssertShows(report, 9.75, 0.0000005)
        ReportRun.AssertShows(report, 5.75, 0.0000005)
    End Sub

    ''' <summary>3 1 2 3 3 a 1 and an empty row: 3 counted 3 times, 3 / 7 = 42.857143 percent, 6 / 7 = 85.714286 cumulative.</summary>
    <Fact>
    Public Sub FrequencyTable()
        Dim rows()() As String = {"3", "1", "2", "3", "", "3", "a", "1"}.Select(Function(v) New String() {v, "0"}).ToArray()
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_166_FreqTables_1, 166,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 42.857143, 0.0000005)
        ReportRun.AssertShows(report, 85.714286, 0.0000005)
    End Sub

    ''' <summary>
    ''' The list's rows of 2 4 4 5 7 9 10 12 (quartiles at (n + 1) p 4, 6 and 9.75, SD 3.461523) and of
    ''' 1 to 8 (mean 4.5, SD 2.449490), each from its own values.
    ''' </summary>
    <Fact>
    Public Sub DescriptiveSummaryList()
        Dim rows()() As String = {"2", "4", "4", "5", "7", "9", "10", "12"}.Select(Function(v, k) New String() {v, CStr(k + 1)}).ToArray()
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_397_DescStatSumList2, 397,
            Sub(p)
                p.Textbox1(1).Text = "1 2"
                p.Textbox1(3).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 3.461523, 0.0000005)
        ReportRun.AssertShows(report, 9.75, 0.0000005)
        ReportRun.AssertShows(report, 6.625, 0.0000005)
        ReportRun.AssertShows(report, 2.44949, 0.0000005)
    End Sub

End Class
