Imports Reporting

''' <summary>
''' The analyses of variance, discriminant, principal components and Hotelling procedures run
''' from their menu items on typed data, against values worked by hand.
''' </summary>
Public Class AnovaMultivariateTests

    ''' <summary>
    ''' Discriminant analysis (46) of three groups of four on two variables, group means (2, 2),
    ''' (4, 4), (6, 6): W = 6 I, B = 32 J, so W^-1 B has the eigenvalue 64 / 6 = 10.666667 (the
    ''' other 0), canonical correlation sqrt(64 / 70) = 0.956183, Wilks' lambda 6 / 70 = 0.085714
    ''' and Bartlett's chi-square -(11 - 5 / 2) ln(0.085714) = 20.882254; classification function of
    ''' group 2 with S = W / 9: 6 x1 + 6 x2 - 24; the first case (1, 2) scores 3, -6, -27, so its
    ''' posterior probabilities are 99.98766% and 0.012339% (equal priors).
    ''' </summary>
    <Fact>
    Public Sub DiscriminantAnalysis()
        Dim rows()() As String = {({"1", "1", "2"}), ({"1", "2", "1"}), ({"1", "3", "2"}), ({"1", "2", "3"}), ({"2", "3", "4"}), ({"2", "4", "3"}), ({"2", "5", "4"}), ({"2", "4", "5"}), ({"3", "5", "6"}), ({"3", "6", "5"}), ({"3", "7", "6"}), ({"3", "6", "7"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_046_Discrim_3, 46,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(3).Text = "2 3"
                For Each box As Integer In {21, 27, 32}
                    p.Checkbox1(box).CheckState = CheckState.Checked
                Next
            End Sub)
        ReportRun.AssertShows(report, 10.666667, 0.000001)
        ReportRun.AssertShows(report, 0.956183, 0.000001)
        ReportRun.AssertShows(report, 0.085714, 0.000001)
        ReportRun.AssertShows(report, 20.882254, 0.000001)
        ReportRun.AssertShows(report, -24, 0.000001)
        ReportRun.AssertShows(report, 99.98766, 0.00001)
        ReportRun.AssertShows(report, 0.012339, 0.000001)
    End Sub

    ''' <summary>
    ''' Principal components (53) of three variables of six rows, on their correlation matrix
    ''' (r12 0.956260, r13 0.839274, r23 0.939120): eigenvalues 2.824052, 0.161359 and 0.014589
    ''' (by Jacobi rotations), the first 94.135068% of the total 3; the first component's score of
    ''' the first row, stored in C5, is the standardized row times the first eigenvector over
    ''' sqrt(2.824052): 1.295205 (eigenvector signs as the decomposition gives them).
    ''' </summary>
    <Fact>
    Public Sub PrincipalComponents()
        Dim rows()() As String = {({"2", "4", "1"}), ({"3", "5", "3"}), ({"5", "6", "2"}), ({"6", "9", "5"}), ({"8", "9", "4"}), ({"9", "12", "6"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.PrincipalComponents, 53,
            Sub(p)
                p.Textbox1(1).Text = "1 2 3"
                p.Combobox1(7).Text = "100"
                p.Textbox1(35).Text = "5"
                p.Textbox1(36).Text = ""
            End Sub)
        ReportRun.AssertShows(report, 0.95626, 0.000001)
        ReportRun.AssertShows(report, 2.824052, 0.000001)
        ReportRun.AssertShows(report, 0.161359, 0.000001)
        ReportRun.AssertShows(report, 0.014589, 0.000001)
        ReportRun.AssertShows(report, 94.135068, 0.000001)
        Assert.Equal(1.295205, CDbl(AppContext.ActiveDocument.Grid.DataSheet.GetText(0, 4)), 6)
    End Sub

    ''' <summary>
    ''' One-sample Hotelling T-squared (155) of (2, 3), (4, 5), (3, 7), (5, 6), (6, 9) against the
    ''' means (3, 5): means (4, 6), S = [[2.5, 2.25], [2.25, 5]], T2 = 5 d' S^-1 d = 2.025316 and
    ''' F = 3 T2 / 8 = 0.759494 on 2 and 3 df.
    ''' </summary>
    <Fact>
    Public Sub OneSampleHotelling()
        Dim rows()() As String = {({"2", "3"}), ({"4", "5"}), ({"3", "7"}), ({"5", "6"}), ({"6", "9"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_155_Hotell1_2, 155,
            Sub(p)
                p.Textbox1(1).Text = "1 2"
                p.Textbox1(2).Text = "3 5"
                p.Textbox1(3).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 2.025316, 0.0000005)
        ReportRun.AssertShows(report, 0.759494, 0.0000005)
    End Sub

    ''' <summary>
    ''' Two-sample Hotelling T-squared (154): the five rows above as group 1 and (5, 6), (7, 9),
    ''' (6, 8), (8, 11) as group 2 (means (6.5, 8.5)), pooled S from the summed cross-products over
    ''' 7: T2 = 20 / 9 d' S^-1 d = 7.255390 and F = 6 T2 / 14 = 3.109453 on 2 and 6 df.
    ''' </summary>
    <Fact>
    Public Sub TwoSampleHotelling()
        Dim rows()() As String = {({"2", "3", "1"}), ({"4", "5", "1"}), ({"3", "7", "1"}), ({"5", "6", "1"}), ({"6", "9", "1"}), ({"5", "6", "2"}), ({"7", "9", "2"}), ({"6", "8", "2"}), ({"8", "11", "2"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_154_Hotell2_2, 154,
            Sub(p)
                p.Textbox1(1).Text = "1 2"
                p.Textbox1(2).Text = "3"
                p.Textbox1(3).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 7.25539, 0.0000005)
        ReportRun.AssertShows(report, 3.109453, 0.0000005)
    End Sub

    ''' <summary>
    ''' Box's M (47) of two groups of five on two variables: S1 = [[2.5, 2.75], [2.75, 5]], S2 =
    ''' [[2.5, 2.75], [2.75, 3.7]], M = 8 ln|S| - 4 ln|S1| - 4 ln|S2| = 1.101196, chi-square
    ''' M (1 - c1) = 0.802956 on 3 df and F 0.267734 (Box's scale factors worked separately).
    ''' </summary>
    <Fact>
    Public Sub EqualCovariancesBoxsM()
        Dim rows()() As String = {({"1", "2", "3"}), ({"1", "4", "5"}), ({"1", "3", "7"}), ({"1", "5", "6"}), ({"1", "6", "9"}), ({"2", "5", "6"}), ({"2", "7", "9"}), ({"2", "6", "8"}), ({"2", "8", "11"}), ({"2", "9", "10"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.EstimatedCovariance, 47,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2 3"
            End Sub)
        ReportRun.AssertShows(report, 2.75, 0.0000005)
        ReportRun.AssertShows(report, 1.101196, 0.0000005)
        ReportRun.AssertShows(report, 0.802956, 0.0000005)
        ReportRun.AssertShows(report, 0.267734, 0.0000005)
    End Sub

    ''' <summary>
    ''' One-way MANOVA (4) of two responses over three groups of four: E = [[15, 9], [9, 21]],
    ''' H = [[72, 56], [56, 50.666667]]: Wilks' lambda |E| / |E + H| = 0.154076 with Rao's F
    ''' 6.190445 on 4 and 16 df, Pillai's trace 0.917495 (F 3.814050), Hotelling-Lawley 5.025806,
    ''' Roy's largest root 4.931615; the first response's F (72 / 2) / (15 / 9) = 21.6.
    ''' </summary>
    <Fact>
    Public Sub OneWayManova()
        Dim rows()() As String = {({"2", "3", "1"}), ({"4", "5", "1"}), ({"3", "7", "1"}), ({"5", "6", "1"}), ({"5", "6", "2"}), ({"7", "9", "2"}), ({"6", "8", "2"}), ({"8", "11", "2"}), ({"9", "8", "3"}), ({"10", "12", "3"}), ({"8", "10", "3"}), ({"11", "11", "3"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_004_MANOVA_2, 4,
            Sub(p)
                p.Textbox1(1).Text = "1 2"
                p.Textbox1(2).Text = "3"
                p.Textbox1(3).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 0.154076, 0.0000005)
        ReportRun.AssertShows(report, 6.190445, 0.0000005)
        ReportRun.AssertShows(report, 0.917495, 0.0000005)
        ReportRun.AssertShows(report, 3.81405, 0.0000005)
        ReportRun.AssertShows(report, 5.025806, 0.0000005)
        ReportRun.AssertShows(report, 4.931615, 0.0000005)
        ReportRun.AssertShows(report, 21.6, 0.0000005)
    End Sub

    ''' <summary>
    ''' Two-factor analysis of variance (1) of an unbalanced 2 x 2 layout (cells 3 5 | 4 6 5 | 7 9 |
    ''' 10 12): residual sum of squares 8 on 5 df; Type III sums of squares, worked by solving the
    ''' effect-coded normal equations with and without each term: A 54.545455 (F 34.090909),
    ''' B 8.727273 (F 5.454545), A*B 2.181818 (F 1.363636).
    ''' </summary>
    <Fact>
    Public Sub FactorialAnalysisOfVariance()
        Dim rows()() As String = {({"3", "a", "x"}), ({"5", "a", "x"}), ({"4", "a", "y"}), ({"6", "a", "y"}), ({"5", "a", "y"}), ({"7", "b", "x"}), ({"9", "b", "x"}), ({"10", "b", "y"}), ({"12", "b", "y"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_001_ANOVA, 1,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2 3"
                p.Textbox1(3).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 54.545455, 0.0000005)
        ReportRun.AssertShows(report, 34.090909, 0.0000005)
        ReportRun.AssertShows(report, 8.727273, 0.0000005)
        ReportRun.AssertShows(report, 5.454545, 0.0000005)
        ReportRun.AssertShows(report, 2.181818, 0.0000005)
        ReportRun.AssertShows(report, 1.363636, 0.0000005)
        ReportRun.AssertShows(report, 1.6, 0.0000005)
    End Sub

    ''' <summary>
    ''' Repeated measures (108): two groups of three subjects measured at three times, one row a
    ''' measurement. The usual split-plot sums of squares: groups 2 (F 0.642857 against subjects
    ''' 12.444444), time 24.777778 (F 44.6), group*time 7 (F 12.6) against 2.222222 on 8 df;
    ''' the pooled covariance of the times gives the Geisser-Greenhouse epsilon 0.609756 and the
    ''' Huynh-Feldt 0.956140 (the double-centred formulas worked separately).
    ''' </summary>
    <Fact>
    Public Sub RepeatedMeasuresAnalysis()
        Dim values = {({"g1", "s1", "3", "5", "7"}), ({"g1", "s2", "4", "6", "9"}), ({"g1", "s3", "2", "5", "6"}), ({"g2", "s4", "5", "6", "6"}), ({"g2", "s5", "6", "8", "7"}), ({"g2", "s6", "4", "5", "6"})}
        Dim rows()() As String = values.SelectMany(Function(v) Enumerable.Range(1, 3).Select(Function(t) New String() {v(1 + t), v(1), CStr(t), v(0)})).ToArray()
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_108_RMANOVA, 108,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(11).Text = "2"
                p.Textbox1(14).Text = "3"
                p.Textbox1(2).Text = "4"
                For Each field As Integer In {5, 8, 17, 20}
                    p.Textbox1(field).Text = ""
                Next
            End Sub)
        ReportRun.AssertShows(report, 0.642857, 0.0000005)
        ReportRun.AssertShows(report, 12.444444, 0.0000005)
        ReportRun.AssertShows(report, 24.777778, 0.0000005)
        ReportRun.AssertShows(report, 44.6, 0.0000005)
        ReportRun.AssertShows(report, 12.6, 0.0000005)
        ReportRun.AssertShows(report, 2.222222, 0.0000005)
        ReportRun.AssertShows(report, 0.609756, 0.0000005)
        ReportRun.AssertShows(report, 0.95614, 0.0000005)
    End Sub

    ''' <summary>
    ''' Log-linear models (3) of a 2 x 2 x 2 table of counts (20 15 10 25 12 18 30 8, a frequency
    ''' column): G2 of the equal-cells model 23.104189 (7 df), of independence 22.350222 (4 df,
    ''' margins' products), of no three-way effect 16.614550 with Pearson 16.308778 (1 df) and the
    ''' first cell's expected count 14.205947 (iterative fitting of the two-way margins worked
    ''' separately).
    ''' </summary>
    <Fact>
    Public Sub LogLinearModels()
        Dim counts = {20, 15, 10, 25, 12, 18, 30, 8}
        Dim rows()() As String = Enumerable.Range(0, 8).Select(Function(c) New String() {CStr(c \ 4), CStr((c \ 2) Mod 2), CStr(c Mod 2), CStr(counts(c))}).ToArray()
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_003_LogLin1b, 3,
            Sub(p)
                p.Textbox1(1).Text = "1 2 3"
                p.Textbox1(2).Text = "4"
                p.Textbox1(4).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 23.104189, 0.0000005)
        ReportRun.AssertShows(report, 22.350222, 0.0000005)
        ReportRun.AssertShows(report, 16.61455, 0.0000005)
        ReportRun.AssertShows(report, 16.308778, 0.0000005)
        ReportRun.AssertShows(report, 14.205947, 0.0000005)
    End Sub

    ''' <summary>
    ''' Item response analysis (50) of four 0/1 items of six rows (scores 3 1 4 1 3 3, stored in
    ''' C6): item 1's correlation with the rest 0.857493, item 3's 0.408248 with standard deviation
    ''' 0.547723; in two score groups (the rows scoring 1 and 3, then the one scoring 4) item 1 is
    ''' answered 1 by 60% of the first.
    ''' </summary>
    <Fact>
    Public Sub ItemResponseAnalysis()
        Dim rows()() As String = {({"1", "1", "0", "1"}), ({"0", "1", "0", "0"}), ({"1", "1", "1", "1"}), ({"0", "0", "0", "1"}), ({"1", "0", "1", "1"}), ({"1", "1", "1", "0"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_050_IRA1b, 50,
            Sub(p)
                p.Textbox1(1).Text = "1 2 3 4"
                p.Textbox1(2).Text = ""
                p.Textbox1(3).Text = ""
                p.Textbox1(4).Text = ""
                p.Combobox1(5).Text = "2"
                p.Textbox1(19).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 0.857493, 0.0000005)
        ReportRun.AssertShows(report, 0.408248, 0.0000005)
        ReportRun.AssertShows(report, 0.547723, 0.0000005)
        ReportRun.AssertShows(report, 60, 0.0000005)
        Assert.Equal("4", AppContext.ActiveDocument.Grid.DataSheet.GetText(2, 5))
    End Sub

    ''' <summary>
    ''' Item response analysis (50) of C1 (0 to 5 twice) and C2 (0 six times, then 6): twelve
    ''' scores 0 to 11, a score group each when no number of groups is given; the groups go eight to
    ''' a table, so groups 9 to 12 (scores 8 to 11, the rows where C2 is 6) have a table of their own,
    ''' C2's answer 6 at 100% in each of them, one row each; each table is titled with its item.
    ''' </summary>
    <Fact>
    Public Sub ItemResponseAnalysisShowsEveryScoreGroup()
        Dim rows = ReportRun.Rows({"0", "1", "2", "3", "4", "5", "0", "1", "2", "3", "4", "5"}, {"0", "0", "0", "0", "0", "0", "6", "6", "6", "6", "6", "6"})
        Dim report = MultivariateTests.RunWithFields(rows, Function(n) n.P_050_IRA1b, 50, 1, "1 2", 2, "", 3, "", 4, "", 19, "")
        Assert.Contains("Responses by score group " & PlotJobTests.Name(2) & StringTable.GetString(327846) & PlotJobTests.Line("Response", "Group 9", "Group 10", "Group 11", "Group 12"), report)
        Assert.Contains(PlotJobTests.Line(6, 100, 100, 100, 100), report)
        Assert.Contains(PlotJobTests.Line("N", 1, 1, 1, 1) & StringTable.GetString(327846) & StringTable.GetString(327846), report)
    End Sub

    ''' <summary>
    ''' General linear model of one fixed factor (427): y of three groups of four (means 5.05, 7.5,
    ''' 6.075): the factor's sum of squares 12.111667 on 2 df against the residual 32.9775 on 9 df
    ''' (mean square 3.664167), F 1.652718.
    ''' </summary>
    <Fact>
    Public Sub GeneralLinearModelOfOneFactor()
        Dim rows()() As String = {({"a", "3.0"}), ({"a", "4.1"}), ({"a", "5.9"}), ({"a", "7.2"}), ({"b", "5.2"}), ({"b", "6.8"}), ({"b", "8.1"}), ({"b", "9.9"}), ({"c", "4.0"}), ({"c", "5.1"}), ({"c", "7.0"}), ({"c", "8.2"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_427_GLMFF, 427,
            Sub(p)
                p.Textbox1(204).Text = "2"
                p.Textbox1(247).Text = "1"
            End Sub)
        ReportRun.AssertShows(report, 12.111667, 0.0000005)
        ReportRun.AssertShows(report, 32.9775, 0.0000005)
        ReportRun.AssertShows(report, 3.664167, 0.0000005)
        ReportRun.AssertShows(report, 1.652718, 0.0000005)
    End Sub

End Class
