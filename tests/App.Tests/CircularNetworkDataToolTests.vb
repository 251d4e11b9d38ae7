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
    ''' The angles 50 100 150 in grads (unit 2) are 45 90 135 degrees (0.9 degree a grad): mean
    ''' resultant length (1 + 2 cos 45) / 3 = 0.804738, circular standard deviation
    ''' sqrt(-2 ln 0.804738) = 37.7665 degrees, shown as 41.9627 grads.
    ''' </summary>
    <Fact>
    Public Sub CircularStatisticsOfAnglesInGrads()
        Dim rows()() As String = {({"50"}), ({"100"}), ({"150"})}
        Dim report = MultivariateTests.RunWithFields(rows, Function(n) n.P_261_Circular_1, 261, 1, "1", 4, "2")
        ReportRun.AssertShows(report, 0.8047, 0.00005)
        ReportRun.AssertShows(report, 41.9627, 0.00005)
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

    ''' <summary>The panel of the data matching: group variable C1, matching variable C2, the other variable fields cleared.</summary>
    Private Shared Sub MatchOnSecondColumn(ByVal p As FENBEFEN.PanelFrm)
        For Each k As Integer In {1, 4, 5, 6}
            p.Textbox1(k).Text = ""
        Next
        p.Textbox1(2).Text = "1"
        p.Textbox1(3).Text = "2"
    End Sub

    ''' <summary>
    ''' Optimal matching of the treatment rows (group 1) x = 1.0, 1.5 with the controls 1.4, 0.0, 5.0
    ''' on the Mahalanobis distance of x, |difference| / 1.895257 (the standard deviation of the five
    ''' values): 1.0 with 0.0 and 1.5 with 1.4 cost 0.527633 + 0.052763 = 0.580396, less than the
    ''' 0.211053 + 0.791449 of pairing 1.0 first with its nearest control.
    ''' </summary>
    <Fact>
    Public Sub OptimalMatchingTakesTheLeastTotalDistance()
        Dim rows()() As String = {({"1", "1.0"}), ({"1", "1.5"}), ({"0", "1.4"}), ({"0", "0.0"}), ({"0", "5.0"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_297_DataMatchOptimal, 297, AddressOf MatchOnSecondColumn)
        ReportRun.AssertShows(report, 0.52763, 0.000005)
        ReportRun.AssertShows(report, 0.05276, 0.000005)
        ReportRun.AssertShows(report, 0.5804, 0.000005)
    End Sub

    ''' <summary>
    ''' Greedy matching of the treatment rows x = 1.0, 3.0 with the controls 1.2, 2.6, 9.0: each takes
    ''' its nearest control, 0.2 / 3.269251 = 0.061176 and 0.4 / 3.269251 = 0.122352 (the standard
    ''' deviation of the five values), whatever the order.
    ''' </summary>
    <Fact>
    Public Sub GreedyMatchingTakesTheNearestControl()
        Dim rows()() As String = {({"1", "1.0"}), ({"1", "3.0"}), ({"0", "1.2"}), ({"0", "2.6"}), ({"0", "9.0"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_299_DataMatchGreedy, 299, AddressOf MatchOnSecondColumn)
        ReportRun.AssertShows(report, 0.06118, 0.000005)
        ReportRun.AssertShows(report, 0.12235, 0.000005)
    End Sub

    ''' <summary>
    ''' Five propensity strata of the scores 0.12 0.30 0.31 0.45 0.50 0.62 0.70 0.71 0.88 0.93 (the
    ''' treatment rows 0.12 0.45 0.62 0.71 0.88): cut at the 2nd, 4th, 6th and 8th smallest scores,
    ''' each stratum holds a pair, and the treatment less control mean scores are -0.18, 0.14, 0.12,
    ''' 0.01 and -0.05.
    ''' </summary>
    <Fact>
    Public Sub PropensityStrataCutAtTheQuantiles()
        Dim rows()() As String = {({"1", "0.12"}), ({"0", "0.30"}), ({"0", "0.31"}), ({"1", "0.45"}), ({"0", "0.50"}), ({"1", "0.62"}), ({"0", "0.70"}), ({"1", "0.71"}), ({"1", "0.88"}), ({"0", "0.93"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_298_PropensityStrat, 298,
            Sub(p)
                p.Textbox1(1).Text = "2"
                p.Textbox1(2).Text = "1"
                p.Textbox1(6).Text = ""
                p.Textbox1(8).Text = ""
            End Sub)
        ReportRun.AssertShows(report, -0.18, 0.000005)
        ReportRun.AssertShows(report, 0.14, 0.000005)
        ReportRun.AssertShows(report, 0.12, 0.000005)
        ReportRun.AssertShows(report, 0.01, 0.000005)
        ReportRun.AssertShows(report, -0.05, 0.000005)
    End Sub

    ''' <summary>The arcs A-B 4.5, A-C 2.25, B-C 1.5, B-D 5.75, C-D 8.5, C-E 10.25, D-E 2.5 (from, to, distance).</summary>
    Private Shared ReadOnly Arcs()() As String = {({"A", "B", "4.5"}), ({"A", "C", "2.25"}), ({"B", "C", "1.5"}), ({"B", "D", "5.75"}), ({"C", "D", "8.5"}), ({"C", "E", "10.25"}), ({"D", "E", "2.5"})}

    ''' <summary>The network panels' arc variables: from C1, to C2, distance, cost or capacity C3.</summary>
    Private Shared Sub ArcColumns(ByVal p As FENBEFEN.PanelFrm)
        p.Textbox1(2).Text = "1"
        p.Textbox1(3).Text = "2"
        p.Textbox1(1).Text = "3"
    End Sub

    ''' <summary>
    ''' Kruskal's tree of the arcs: B-C 1.5, A-C 2.25, D-E 2.5, then A-B would close a cycle and
    ''' B-D 5.75 joins D and E: total 12.
    ''' </summary>
    <Fact>
    Public Sub MinimumSpanningTreeOfFiveNodes()
        Dim report = MultivariateTests.RunFromNavigator(Arcs, Function(n) n.P_366_MST, 366, AddressOf ArcColumns)
        ReportRun.AssertShows(report, 12, 0.000001)
    End Sub

    ''' <summary>
    ''' From A to E along the arcs' directions: A-C-E 12.5, shorter than A-B-D-E 12.75 and
    ''' A-C-D-E 13.25.
    ''' </summary>
    <Fact>
    Public Sub ShortestRouteFromAToE()
        Dim report = MultivariateTests.RunFromNavigator(Arcs, Function(n) n.P_367_SR, 367,
            Sub(p)
                ArcColumns(p)
                p.Textbox1(11).Text = "A"
                p.Textbox1(12).Text = "E"
            End Sub)
        ReportRun.AssertShows(report, 12.5, 0.000001)
    End Sub

    ''' <summary>
    ''' The maximum flow from A to E with capacities A-B 4, A-C 3, B-C 1, B-D 7, C-D 9, C-E 11, D-E 2:
    ''' A-C-E 3, A-B-C-E 1 and A-B-D-E 2 fill the cut A-C, B-C, D-E of capacity 6.
    ''' </summary>
    <Fact>
    Public Sub MaximumFlowFillsTheMinimumCut()
        Dim rows()() As String = {({"A", "B", "4"}), ({"A", "C", "3"}), ({"B", "C", "1"}), ({"B", "D", "7"}), ({"C", "D", "9"}), ({"C", "E", "11"}), ({"D", "E", "2"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_368_MF, 368,
            Sub(p)
                ArcColumns(p)
                p.Textbox1(11).Text = "A"
                p.Textbox1(12).Text = "E"
            End Sub)
        ReportRun.AssertShows(report, 6, 0.000001)
    End Sub

    ''' <summary>The arcs with capacities 4 2 1 5 8 10 2 (C4), and A supplying 4 units that E needs (C5, C6).</summary>
    Private Shared Function ArcsWithSupplies() As String()()
        Dim capacities() As String = {"4", "2", "1", "5", "8", "10", "2"}
        Return Enumerable.Range(0, 7).Select(Function(k) Arcs(k).Concat({capacities(k), If(k = 0, "A", If(k = 1, "E", "")), If(k = 0, "4", If(k = 1, "-4", ""))}).ToArray()).ToArray()
    End Function

    ''' <summary>
    ''' Four units from A to E at the least cost within the capacities: two along A-C-E (12.5 a unit,
    ''' A-C holds 2) and two along A-B-D-E (12.75, D-E holds 2), 25 + 25.5 = 50.5.
    ''' </summary>
    <Fact>
    Public Sub MinimumCostFlowWithinCapacities()
        Dim report = MultivariateTests.RunFromNavigator(ArcsWithSupplies(), Function(n) n.P_369_MCCF, 369,
            Sub(p)
                ArcColumns(p)
                p.Textbox1(4).Text = "4"
                p.Textbox1(15).Text = "5"
                p.Textbox1(16).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 50.5, 0.000001)
    End Sub

    ''' <summary>Without capacities all four units go along the cheapest route A-C-E: 4 x 12.5 = 50.</summary>
    <Fact>
    Public Sub TransshipmentTakesTheCheapestRoute()
        Dim report = MultivariateTests.RunFromNavigator(ArcsWithSupplies(), Function(n) n.P_380_Transship, 380,
            Sub(p)
                ArcColumns(p)
                p.Textbox1(15).Text = "5"
                p.Textbox1(16).Text = "6"
            End Sub)
        ReportRun.AssertShows(report, 50, 0.000001)
    End Sub

    ''' <summary>The data sheet's cell of row and column (1-based) as text.</summary>
    Private Shared Function SheetText(ByVal row As Integer, ByVal column As Integer) As String
        Return AppContext.ActiveDocument.Grid.DataSheet.GetText(row - 1, column - 1)
    End Function

    ''' <summary>The data report lists the values of the chosen variables row by row.</summary>
    <Fact>
    Public Sub DataReportListsTheValues()
        Dim rows()() As String = {({"1.5", "7"}), ({"2.75", "8"}), ({"4.125", "9"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_093_DataReport, 93, Sub(p) p.Textbox1(1).Text = "1 2")
        ReportRun.AssertShows(report, 2.75, 0.000001)
        ReportRun.AssertShows(report, 4.125, 0.000001)
    End Sub

    ''' <summary>
    ''' From 2024-01-01 08:00 to 2024-01-03 20:00 is 60 hours, from 2024-02-28 00:00 to 2024-03-01
    ''' 06:00 (a leap year) 54 hours; their mean 57.
    ''' </summary>
    <Fact>
    Public Sub TimeCalculationInHours()
        Dim rows()() As String = {({"2024-01-01 08:00", "2024-01-03 20:00"}), ({"2024-02-28 00:00", "2024-03-01 06:00"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_184_TimeCalc_1, 184,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Textbox1(3).Text = "1"
            End Sub)
        ReportRun.AssertShows(report, 60, 0.000001)
        ReportRun.AssertShows(report, 54, 0.000001)
        ReportRun.AssertShows(report, 57, 0.000001)
    End Sub

    ''' <summary>
    ''' Merging a file of ID and Score by the sheet's ID column (1, 2, 3): the file's rows for 2 and
    ''' 1 land in sheet rows 2 and 1 of the new Score column, row 3 stays empty.
    ''' </summary>
    <Fact>
    Public Sub DataMergeByKey()
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, "ID" & vbTab & "Score" & vbLf & "2" & vbTab & "7.5" & vbLf & "1" & vbTab & "3.25" & vbLf)
        Dim rows()() As String = {({"1"}), ({"2"}), ({"3"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_260_DataMerge, 260,
            Sub(p)
                AppContext.ActiveDocument.MainForm.VariableSheet.SetValue(0, 0, "ID")
                p.Textbox1(1).Text = path
                p.Textbox1(2).Text = "1"
            End Sub)
        IO.File.Delete(path)
        Assert.Equal("3.25", SheetText(1, 2))
        Assert.Equal("7.5", SheetText(2, 2))
        Assert.Equal("", SheetText(3, 2))
    End Sub

    ''' <summary>Fifty draws of Uniform(2, 4) go into C1, each between 2 and 4.</summary>
    <Fact>
    Public Sub DataSimulationFillsTheColumn()
        Dim rows()() As String = {({""})}
        MultivariateTests.RunFromNavigator(rows, Function(n) n.P_287_DataSim_2, 287,
            Sub(p)
                p.Textbox1(1).Text = "Uniform(2, 4)"
                p.Combobox1(3).Text = "50"
                p.Textbox1(30).Text = "1"
            End Sub)
        Dim values = Enumerable.Range(1, 50).Select(Function(r) Double.Parse(SheetText(r, 1), Globalization.CultureInfo.InvariantCulture)).ToList()
        Assert.True(values.All(Function(v) v >= 2 AndAlso v <= 4))
        Assert.Equal("", SheetText(51, 1))
    End Sub

    ''' <summary>Twelve subjects in permuted blocks of six over A, B, C: each block holds each treatment twice.</summary>
    <Fact>
    Public Sub RandomListInPermutedBlocks()
        Dim rows()() As String = {({""})}
        MultivariateTests.RunFromNavigator(rows, Function(n) n.P_304_RandLists, 304,
            Sub(p)
                p.Textbox1(1).Text = "12"
                p.Textbox1(2).Text = "A B C"
                p.Textbox1(3).Text = "6"
                p.Textbox1(4).Text = "7"
                p.Textbox1(5).Text = "1"
            End Sub)
        For Each block As Integer In {0, 6}
            Dim treatments = Enumerable.Range(block + 1, 6).Select(Function(r) SheetText(r, 1)).ToList()
            For Each t As String In {"A", "B", "C"}
                Assert.Equal(2, treatments.Where(Function(x) x = t).Count())
            Next
        Next
    End Sub

End Class
