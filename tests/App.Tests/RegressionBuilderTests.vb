Imports Reporting

''' <summary>
''' Procedures whose panel layout is absent from this build, run as the panel's Run would, from
''' their cells and the data sheet, against values worked independently (python with scipy).
''' </summary>
Public Class RegressionBuilderTests

    ''' <summary>
    ''' Two-sample t test for non-inferiority (procedure 414) of column 1 (5.1 6.3 5.8 7.0 6.1 5.5)
    ''' against column 2 (4.2 5.0 4.9 5.6 4.4), margin 1 (check box 2 off: the upper side against -1,
    ''' as 316 tests it), 95% confidence: difference 1.146667, pooled standard error 0.372254, t
    ''' (1.146667 + 1) / 0.372254 = 5.766676 on 9 df, upper probability 0.000135, one-sided limits 1.146667 -+
    ''' 1.833113 * 0.372254 = 0.464284 and 1.829050; the first mean's limits 5.271605 and 6.661728;
    ''' Brown-Forsythe F (Levene about medians) 0.216260. With sigmas 1.5 and 2 the Z test: standard
    ''' error sqrt(1.5² / 6 + 2² / 5) = 1.083974, Z (1.146667 + 1) / 1.083974 = 1.980367, upper
    ''' probability 0.023831, limits 1.146667 -+ 1.644854 * 1.083974 = -0.636312 and 2.929646.
    ''' </summary>
    <Fact>
    Public Sub NonInferiorityTTestComparesTwoColumns()
        Dim rows()() As String = {({"5.1", "4.2"}), ({"6.3", "5.0"}), ({"5.8", "4.9"}), ({"7.0", "5.6"}), ({"6.1", "4.4"}), ({"5.5", ""})}
        ' Two-column input of columns 1 and 2, margin 1 (check box 2 off, as the panel starts); the
        ' panel's 95% confidence and alpha 0.05.
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_414_TTest2NI, 414,
            Sub(p)
                Assert.Equal("Margin above zero", p.Checkbox1(2).Text)
                p.Checkbox1(122).CheckState = CheckState.Checked
                p.Textbox1(123).Text = "1"
                p.Textbox1(124).Text = "2"
                p.Textbox1(69).Text = "1"
                p.Textbox1(140).Text = "1.5"
                p.Textbox1(141).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 5.766676, 0.000001)
        ReportRun.AssertShows(report, 0.000135, 0.000001)
        ReportRun.AssertShows(report, 0.464284, 0.000001)
        ReportRun.AssertShows(report, 1.82905, 0.000001)
        ReportRun.AssertShows(report, 5.271605, 0.000001)
        ReportRun.AssertShows(report, 0.21626, 0.000001)
        For Each value As Double In {1.980367, 0.023831, -0.636312, 2.929646}
            ReportRun.AssertShows(report, value, 0.000001)
        Next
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
    ''' Cross tabulation (164) of a 2 x 3 ordered table (1: 4 3 1, 2: 1 3 5; N 17) with the association
    ''' measures: 47 concordant and 7 discordant pairs, so Stuart's tau-c with m = 2, the smaller
    ''' dimension, is 2 * 2 * 40 / (17² * 1) = 0.553633 (m = 3 would give 0.415225).
    ''' </summary>
    <Fact>
    Public Sub CrossTabulationTauCUsesTheSmallerDimension()
        Dim rows As New List(Of String())
        For Each cell In {({1, 1, 4}), ({1, 2, 3}), ({1, 3, 1}), ({2, 1, 1}), ({2, 2, 3}), ({2, 3, 5})}
            For k As Integer = 1 To cell(2)
                rows.Add({CStr(cell(0)), CStr(cell(1))})
            Next
        Next
        Dim report = MultivariateTests.RunFromNavigator(rows.ToArray(), Function(n) n.P_164_CrossTab_1, 164,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(6).Text = "2"
                p.Checkbox1(41).CheckState = CheckState.Checked
            End Sub)
        ReportRun.AssertShows(report, 0.553633, 0.000001)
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
        ' Price column 1, column 2 both the similarity variable (the panel's weight 1) and the
        ' adjustment of 50 a unit; as the panel starts, the subject in row 1, three sales valued by
        ' their mean, distances to 4 decimals, the summary and the adjustment grid.
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_371_CompSales1b, 371,
            Sub(p)
                p.Textbox1(23).Text = "1"
                p.Textbox1(25).Text = "2"
                p.Textbox1(201).Text = "2"
                p.Textbox1(202).Text = "50"
            End Sub)
        ReportRun.AssertShows(report, 0.2582, 0.00005)
        ReportRun.AssertShows(report, 1.0328, 0.00005)
        ReportRun.AssertShows(report, 102500, 0.5)
        ReportRun.AssertShows(report, 115000, 0.5)
        ReportRun.AssertShows(report, 107500, 0.5)
    End Sub

    ''' <summary>
    ''' The sales of ComparableSalesAdjustTheNearestSales valued by the mean of five comparables
    ''' where there are only four: the mean of all four adjusted prices (102500 115000 105000
    ''' 117500), 110000, not their sum over five.
    ''' </summary>
    <Fact>
    Public Sub ComparableSalesMeanOfMoreSalesThanThereAre()
        Dim rows()() As String = {({"", "1500"}), ({"100000", "1450"}), ({"120000", "1600"}), ({"95000", "1300"}), ({"130000", "1750"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_371_CompSales1b, 371,
            Sub(p)
                p.Textbox1(23).Text = "1"
                p.Textbox1(25).Text = "2"
                p.Textbox1(201).Text = "2"
                p.Textbox1(202).Text = "50"
                p.Textbox1(86).Text = "5"
            End Sub)
        ReportRun.AssertShows(report, 110000, 0.5)
    End Sub

End Class
