Imports Reporting

''' <summary>
''' The cluster procedures run as a user runs them: data typed into the sheet, the panel opened
''' from the navigator's menu item, its fields set, Run with the panel's plots on, and the report
''' read back against values worked by hand.
''' </summary>
Public Class ClusterTests

    ''' <summary>
    ''' Group average linkage of 1, 2, 4, 8, 9 (one variable, not scaled): rows 1 and 2 join at 1,
    ''' rows 4 and 5 at 1, row 3 joins the first pair at (3 + 2) / 2 = 2.5, and the two clusters
    ''' join at (2 x 7 + 4.5) / 3 = 6.1667; the cophenetic correlation is 0.9013 (Pearson's r of
    ''' the ten distances with 1, 2.5, 6.1667 ... by hand).
    ''' </summary>
    <Fact>
    Public Sub HierarchicalClusteringGroupAverage()
        Dim rows()() As String = {({"1"}), ({"2"}), ({"4"}), ({"8"}), ({"9"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_006_HCluster_1, 6,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Checkbox1(5).CheckState = CheckState.Unchecked
                p.Combobox1(6).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 2.5, 0.00005)
        ReportRun.AssertShows(report, 6.1667, 0.00005)
        ReportRun.AssertShows(report, 0.9013, 0.00005)
        Assert.Contains("Dendrogram", report)
    End Sub

    ''' <summary>
    ''' Two medoids of 1, 2, 3, 10, 11, 13 (not scaled): 2 and 11, distance to them 2 + 3 = 5,
    ''' pairs within the clusters 4 + 6 = 10; row 1's silhouette is 1 - 1.5 / (31 / 3) = 0.854839
    ''' and the average of the six (0.854839, 0.892857, 0.82, 0.75, 0.833333, 0.772727) 0.820626.
    ''' </summary>
    <Fact>
    Public Sub MedoidPartitioningSilhouettes()
        Dim rows()() As String = {({"1"}), ({"2"}), ({"3"}), ({"10"}), ({"11"}), ({"13"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_009_MCluster, 9,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Checkbox1(5).CheckState = CheckState.Unchecked
                p.Combobox1(8).Text = "6"
            End Sub)
        Assert.Contains("5.000000", report)
        Assert.Contains("10.000000", report)
        ReportRun.AssertShows(report, 0.854839, 0.0000005)
        ReportRun.AssertShows(report, 0.820626, 0.0000005)
    End Sub

    ''' <summary>
    ''' Two k-means clusters of 1, 2, 3, 10, 11, 13 (not scaled), started at 1 and 13: means 2 and
    ''' 11.333333, within sums of squares 2 and 4.666667, total 137.333333, between 130.666667,
    ''' 95.145631 percent between (by hand).
    ''' </summary>
    <Fact>
    Public Sub KMeansSumsOfSquares()
        Dim rows()() As String = {({"1"}), ({"2"}), ({"3"}), ({"10"}), ({"11"}), ({"13"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_008_KCluster, 8,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Checkbox1(5).CheckState = CheckState.Unchecked
                p.Combobox1(3).Text = "2"
                p.Combobox1(8).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 11.333333, 0.0000005)
        ReportRun.AssertShows(report, 4.666667, 0.0000005)
        ReportRun.AssertShows(report, 137.333333, 0.0000005)
        ReportRun.AssertShows(report, 130.666667, 0.0000005)
        ReportRun.AssertShows(report, 95.145631, 0.0000005)
    End Sub

    ''' <summary>
    ''' Fuzzy c-means of 1, 2, 3, 10, 11, 13 (not scaled) in two clusters with fuzzifier 2, started
    ''' at 1 and 13 and run to a change below 1E-12: centres 2.000584 and 11.331662, objective
    ''' 6.532646, partition coefficient 0.975745, row 1's membership 0.990708 (the same updates
    ''' iterated in an independent script).
    ''' </summary>
    <Fact>
    Public Sub FuzzyClusteringMemberships()
        Dim rows()() As String = {({"1"}), ({"2"}), ({"3"}), ({"10"}), ({"11"}), ({"13"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_007_FCluster, 7,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Checkbox1(7).CheckState = CheckState.Unchecked
                p.Combobox1(5).Text = "500"
                p.Combobox1(6).Text = "1E-12"
                p.Combobox1(10).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 2.000584, 0.0000005)
        ReportRun.AssertShows(report, 11.331662, 0.0000005)
        ReportRun.AssertShows(report, 6.532646, 0.0000005)
        ReportRun.AssertShows(report, 0.975745, 0.0000005)
        ReportRun.AssertShows(report, 0.990708, 0.0000005)
    End Sub

    ''' <summary>
    ''' Two regression clusters of Y on X: the rows (1, 1.1), (2, 1.9), (3, 3.2), (4, 3.8) fit
    ''' Y = 0.15 + 0.94 X and (1, 11), (2, 12.2), (3, 12.9), (4, 14.1) fit Y = 10.05 + X, residual
    ''' sums of squares 0.082 + 0.05 = 0.132 (by hand).
    ''' </summary>
    <Fact>
    Public Sub RegressionClusteringLines()
        Dim rows()() As String = {({"1", "1.1"}), ({"2", "1.9"}), ({"3", "3.2"}), ({"4", "3.8"}), ({"1", "11"}), ({"2", "12.2"}), ({"3", "12.9"}), ({"4", "14.1"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_010_RCluster, 10,
            Sub(p)
                p.Textbox1(1).Text = "2"
                p.Textbox1(2).Text = "1"
                p.Combobox1(8).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 0.94, 0.0000005)
        ReportRun.AssertShows(report, 0.15, 0.0000005)
        ReportRun.AssertShows(report, 10.05, 0.0000005)
        ReportRun.AssertShows(report, 0.132, 0.0000005)
    End Sub

    ''' <summary>
    ''' Clustered heat map of (1, 2), (2, 2), (8, 9), (9, 9) with the panel's group average and
    ''' Euclidean lists: the pairs join at 1 and the two pairs at (sqrt 98 + sqrt 113 + sqrt 85 +
    ''' sqrt 98) / 4 = 9.9122; the two variables, (1, 2, 8, 9) and (2, 2, 9, 9), at sqrt 2 = 1.4142.
    ''' </summary>
    <Fact>
    Public Sub ClusteredHeatMapLinkages()
        Dim rows()() As String = {({"1", "2"}), ({"2", "2"}), ({"8", "9"}), ({"9", "9"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_282_ClustHeapMap, 282,
            Sub(p)
                p.Textbox1(1).Text = "1 2"
                p.Textbox1(7).Text = ""
            End Sub)
        ReportRun.AssertShows(report, 9.9122, 0.00005)
        ReportRun.AssertShows(report, 1.4142, 0.00005)
        Assert.Contains("Heat map", report)
    End Sub

End Class
