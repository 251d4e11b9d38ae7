Imports Reporting

''' <summary>
''' Procedures whose panel layout is absent from this build, run as the panel's Run would, from
''' their cells and the data sheet, against values worked independently (python with scipy).
''' </summary>
Public Class RegressionBuilderTests

    ''' <summary>
    ''' Two-sample t test for non-inferiority (procedure 414) of column 1 (5.1 6.3 5.8 7.0 6.1 5.5)
    ''' against column 2 (4.2 5.0 4.9 5.6 4.4), margin 1, 95% confidence: difference 1.146667,
    ''' pooled standard error 0.372254, t (1.146667 - 1) / 0.372254 = 0.393996 on 9 df, limits
    ''' 0.304570 and 1.988763; the first mean's limits 5.271605 and 6.661728; Brown-Forsythe F
    ''' (Levene about medians) 0.216260.
    ''' </summary>
    <Fact>
    Public Sub NonInferiorityTTestComparesTwoColumns()
        Dim rows()() As String = {({"5.1", "4.2"}), ({"6.3", "5.0"}), ({"5.8", "4.9"}), ({"7.0", "5.6"}), ({"6.1", "4.4"}), ({"5.5", ""})}
        ' Two-column input (122) of columns 1 and 2 (123, 124), confidence 95% (142), margin 1
        ' (69) above zero (2), tests at alpha 0.05 (70).
        Dim settings = ReportRun.Cells(122, 1, 123, "1", 124, "2", 142, 95, 2, 0, 69, 1, 70, 0.05)
        Dim report = ReportRun.Report(rows, Sub(panel) Call New AnalysisParameters().LoadPanel(414, settings, panel))
        ReportRun.AssertShows(report, 0.393996, 0.000001)
        ReportRun.AssertShows(report, 0.30457, 0.000001)
        ReportRun.AssertShows(report, 1.988763, 0.000001)
        ReportRun.AssertShows(report, 5.271605, 0.000001)
        ReportRun.AssertShows(report, 0.21626, 0.000001)
    End Sub

    ''' <summary>
    ''' Cross tabulation (procedure 164) of column 1 (A A B B A B B A A) by column 2 (X Y X X X Y
    ''' Y Y X): counts A 3 2, B 2 2; expected A-X 5 * 5 / 9 = 2.777778; standardized residual of
    ''' A-Y (2 - 20 / 9) / sqrt(20 / 9) = -0.149071; chi-square 0.09.
    ''' </summary>
    <Fact>
    Public Sub CrossTabulationShowsExpectedCountsAndChiSquare()
        Dim rows()() As String = {({"A", "X"}), ({"A", "Y"}), ({"B", "X"}), ({"B", "X"}), ({"A", "X"}), ({"B", "Y"}), ({"B", "Y"}), ({"A", "Y"}), ({"A", "X"})}
        ' Row variable column 1, column variable column 2, the tables' expected counts, chi-square
        ' parts and residuals; as the panel has them: both categorical, the tables with their
        ' counts and percents.
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_164_CrossTab_1, 164,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(6).Text = "2"
                For Each statistic In {70, 71, 72, 73}
                    p.Checkbox1(statistic).CheckState = CheckState.Checked
                Next
            End Sub)
        ReportRun.AssertShows(report, 2.777778, 0.000001)
        ReportRun.AssertShows(report, -0.149071, 0.000001)
        ReportRun.AssertShows(report, 0.09, 0.000001)
    End Sub

    ''' <summary>
    ''' Comparable sales (procedure 371): the subject (row 1, size 1500) against four sales (price
    ''' 100000 120000 95000 130000, size 1450 1600 1300 1750), size weighted 1 and adjusted 50 a
    ''' unit. Distances |size - 1500| / 193.649167 (the sales' standard deviation): 0.2582 0.5164
    ''' 1.0328; adjusted prices 102500 115000 105000; the value, the mean of the three nearest, 107500.
    ''' </summary>
    <Fact>
    Public Sub ComparableSalesAdjustTheNearestSales()
        Dim rows()() As String = {({"", "1500"}), ({"100000", "1450"}), ({"120000", "1600"}), ({"95000", "1300"}), ({"130000", "1750"})}
        ' Subject by row range (130, 131), price column 1 (23), column 2 both the similarity
        ' variable of weight 1 (25, 26) and the adjustment of 50 a unit (201, 202); three sales
        ' kept (83, 84, 86), valued by their mean (97), distances to 4 decimals (91), the summary
        ' and the adjustment grid (89, 88).
        Dim settings = ReportRun.Cells(130, 2, 131, "1 TO 1", 23, "1", 25, "2", 26, "1", 201, "2", 202, "50", 83, 3, 84, 3, 86, 3, 97, 2, 91, 4, 89, 1, 88, 1)
        Dim report = ReportRun.Report(rows, Sub(panel) Call New ReportBuilder21().PopulateReport(371, settings, panel))
        ReportRun.AssertShows(report, 0.2582, 0.00005)
        ReportRun.AssertShows(report, 1.0328, 0.00005)
        ReportRun.AssertShows(report, 102500, 0.5)
        ReportRun.AssertShows(report, 115000, 0.5)
        ReportRun.AssertShows(report, 107500, 0.5)
    End Sub

End Class
