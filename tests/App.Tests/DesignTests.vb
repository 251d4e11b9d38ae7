Imports Reporting

''' <summary>
''' The design procedures run from their menu items (or, where none opens them, from
''' their panels): each writes its design into the data sheet, checked against designs worked by
''' hand; and the cluster-randomized sample sizes.
''' </summary>
Public Class DesignTests

    ''' <summary>
    ''' Fractional factorial design (29) of five factors in eight runs: A, B, C the 2^3 factorial in
    ''' standard order, D = ABC (the longest word), E = BC (every further word gives two words of
    ''' three letters; the first tried is kept); the defining relation I = ABCD = BCE = ADE as the
    ''' two-level analysis finds it.
    ''' </summary>
    <Fact>
    Public Sub FractionalFactorialAndItsDefiningRelation()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_029_DOEFF, 29, Sub(p) p.Textbox1(4).Text = "1")
        Assert.Equal("-1 1 -1 1 -1 1 -1 1", Column(1, 8))
        Assert.Equal("-1 1 1 -1 1 -1 -1 1", Column(4, 8))
        Assert.Equal("1 1 -1 -1 -1 -1 1 1", Column(5, 8))
        Assert.Contains("ABCD", report)
        Assert.Contains("ADE", report)
    End Sub

    ''' <summary>
    ''' Fractional factorial design (29) of six factors in sixteen runs: E = BCD and F = ACD give I =
    ''' BCDE = ACDF = ABEF, of resolution IV (E = ABCD, the longest word, leaves F only words that
    ''' make a word of three letters).
    ''' </summary>
    <Fact>
    Public Sub FractionalFactorialOfResolutionFour()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_029_DOEFF, 29,
            Sub(p)
                p.Combobox1(1).Text = "6"
                p.Combobox1(2).Text = "16"
                p.Textbox1(4).Text = "1"
            End Sub)
        Assert.Equal("-1 -1 1 1 1 1 -1 -1 1 1 -1 -1 -1 -1 1 1", Column(5, 16))
        Assert.Equal("-1 1 -1 1 1 -1 1 -1 1 -1 1 -1 -1 1 -1 1", Column(6, 16))
        Assert.Contains("BCDE", report)
        Assert.Contains("ACDF", report)
        Assert.Contains("ABEF", report)
    End Sub

    ''' <summary>
    ''' Response surface design (30): the rotatable central composite design of two factors, the
    ''' 2^2 factorial, the axial runs at 4^(1/4) = 1.414214 and two center runs.
    ''' </summary>
    <Fact>
    Public Sub RotatableCentralCompositeDesign()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_030_DOERS, 30,
            Sub(p)
                p.Combobox1(1).Text = "2"
                p.Combobox1(4).Text = "2"
                p.Textbox1(6).Text = "1"
            End Sub)
        Dim a = Column(1, 10).Split(" "c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
        Dim b = Column(2, 10).Split(" "c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
        Assert.Equal({-1.0, 1, -1, 1}, a.Take(4))
        Assert.Equal({-1.0, -1, 1, 1}, b.Take(4))
        Assert.Equal(-1.414214, a(4), 6)
        Assert.Equal(1.414214, b(7), 6)
        Assert.Equal({0.0, 0}, a.Skip(8))
    End Sub

    ''' <summary>
    ''' D-optimal design (105) of three runs for the quadratic in x (the candidate columns x and
    ''' x^2 after the intercept) from x = -1 -0.5 0 0.5 1: the ends and the middle, whose X'X has
    ''' determinant 2^2 = 4 (det X = 2).
    ''' </summary>
    <Fact>
    Public Sub DOptimalRunsOfAQuadratic()
        Dim rows()() As String = {({"-1", "1"}), ({"-0.5", "0.25"}), ({"0", "0"}), ({"0.5", "0.25"}), ({"1", "1"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_105_DOEDO, 105,
            Sub(p)
                p.Combobox1(1).Text = "3"
                p.Textbox1(2).Text = "1 2"
                p.Combobox1(3).Text = "1"
                p.Combobox1(8).Text = "5"
                p.Combobox1(13).Text = "0"
                p.Combobox1(14).Text = "0"
                p.Textbox1(7).Text = "3"
                p.Textbox1(27).Text = "5"
            End Sub)
        Assert.Equal("-1 0 1", Column(3, 3))
        Assert.Equal("1 3 5", Column(5, 3))
        ReportRun.AssertShows(report, 4, 0.000001)
    End Sub

    ''' <summary>
    ''' D-optimal design (105) of two runs for the line through the origin (x alone, no intercept,
    ''' a model of one parameter) from x = 1 2 3: both runs at 3, X'X = 9 + 9 = 18.
    ''' </summary>
    <Fact>
    Public Sub DOptimalRunsOfAModelOfOneParameter()
        Dim rows()() As String = {({"1"}), ({"2"}), ({"3"})}
        Dim report = MultivariateTests.RunFromNavigator(rows, Function(n) n.P_105_DOEDO, 105,
            Sub(p)
                p.Combobox1(1).Text = "2"
                p.Textbox1(2).Text = "1"
                p.Checkbox1(10).CheckState = CheckState.Unchecked
                p.Combobox1(3).Text = "1"
                p.Combobox1(8).Text = "5"
                p.Combobox1(13).Text = "0"
                p.Combobox1(14).Text = "0"
                p.Textbox1(7).Text = "3"
                p.Textbox1(27).Text = "5"
            End Sub)
        Assert.Equal("3 3", Column(3, 2))
        ReportRun.AssertShows(report, 18, 0.000001)
    End Sub

    ''' <summary>
    ''' Screening design (31) of five factors: eight runs, the cyclic shifts of Paley's row for 7
    ''' (+ at 0 and at the residues 1, 2, 4) and a run of lows: factor A + - - + - + + -, factor B
    ''' + + - - + - + -, written from column 1 as the factors' low and high values.
    ''' </summary>
    <Fact>
    Public Sub ScreeningDesignOfFiveFactors()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_031_DOESD, 31,
            Sub(p)
                For k As Integer = 5 To 10
                    p.Combobox1(k).Text = If(k < 10, "L H", "")
                Next
                p.Textbox1(4).Text = "1"
            End Sub)
        Assert.Equal("H L L H L H H L", Column(1, 8))
        Assert.Equal("H H L L H L H L", Column(2, 8))
        Assert.Equal("", Column(6, 8).Trim())
    End Sub

    ''' <summary>
    ''' Design generator (86): factor A at 1 2 and B at L M H, each run twice: the 6 combinations
    ''' (B changing fastest) in 12 runs.
    ''' </summary>
    <Fact>
    Public Sub DesignGeneratorRepeatsTheFullFactorial()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_086_DOEDG, 86,
            Sub(p)
                p.Combobox1(2).Text = "L M H"
                p.Combobox1(9).Text = "2"
                p.Textbox1(11).Text = "1"
            End Sub)
        Assert.Equal("1 1 1 1 1 1 2 2 2 2 2 2", Column(1, 12))
        Assert.Equal("L L M M H H L L M M H H", Column(2, 12))
    End Sub

    ''' <summary>
    ''' Two-level factorial design (33, opened by its id, as no menu item opens it): factors A and B
    ''' at -1 1 in standard order (A fastest), twice, each replicate a block (column 3).
    ''' </summary>
    <Fact>
    Public Sub TwoLevelFactorialInTwoBlocks()
        RunPanel(33,
            Sub(p)
                p.Textbox1(1).Text = "2"
                p.Combobox1(7).Text = "-1 1"
                p.Combobox1(8).Text = "-1 1"
                p.Combobox1(9).Text = ""
                p.Textbox1(6).Text = "1"
                p.Textbox1(5).Text = "3"
            End Sub)
        Assert.Equal("-1 1 -1 1 -1 1 -1 1", Column(1, 8))
        Assert.Equal("-1 -1 1 1 -1 -1 1 1", Column(2, 8))
        Assert.Equal("1 1 1 1 2 2 2 2", Column(3, 8))
    End Sub

    ''' <summary>
    ''' Taguchi design (32) of a three-level and a two-level factor: the L9 array, A in its first
    ''' column (1 1 1 2 2 2 3 3 3), B in the second (1 2 3 1 2 3 ...) with its levels in turn (3
    ''' taken as 1, a dummy level).
    ''' </summary>
    <Fact>
    Public Sub TaguchiArrayWithADummyLevel()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_032_DOET, 32,
            Sub(p)
                p.Combobox1(4).Text = "1"
                p.Combobox1(5).Text = "1"
                p.Combobox1(6).Text = "0"
                p.Combobox1(7).Text = "0"
                p.Textbox1(3).Text = "1"
            End Sub)
        Assert.Equal("1 1 1 2 2 2 3 3 3", Column(1, 9))
        Assert.Equal("1 2 1 1 2 1 1 2 1", Column(2, 9))
    End Sub

    ''' <summary>
    ''' Latin square (99) of the treatments A B C with the second letters x y z: A B C / B C A /
    ''' C A B and (i + 2 j) mod 3: x z y / y x z / z y x, rows and columns numbered.
    ''' </summary>
    <Fact>
    Public Sub GraecoLatinSquareOfThree()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_099_DOELS, 99,
            Sub(p)
                p.Combobox1(3).Text = ""
                p.Combobox1(4).Text = ""
                p.Combobox1(5).Text = "A B C"
                p.Combobox1(6).Text = "x y z"
                p.Textbox1(1).Text = "1"
            End Sub)
        Assert.Equal("1 1 1 2 2 2 3 3 3", Column(1, 9))
        Assert.Equal("A B C B C A C A B", Column(3, 9))
        Assert.Equal("x z y y x z z y x", Column(4, 9))
    End Sub

    ''' <summary>
    ''' Balanced Latin square (104, from its panel, as no menu item opens it) of A B C D: sequences
    ''' A B D C, B C A D, C D B A, D A C B (each treatment follows every other once).
    ''' </summary>
    <Fact>
    Public Sub WilliamsSquareOfFour()
        RunPanel(104,
            Sub(p)
                p.Combobox1(4).Text = "A B C D"
                p.Textbox1(1).Text = "1"
            End Sub)
        Assert.Equal("A B D C B C A D C D B A D A C B", Column(3, 16))
    End Sub

    ''' <summary>
    ''' Cluster-randomized trial of means (424): group A's clusters 1 3 | 5 7, group B's 2 2 | 4 6.
    ''' Cluster means 2 6 and 2 5: pooled variance (8 + 4.5) / 2, standard error 2.5, t = 0.5 / 2.5 =
    ''' 0.2; between clusters 25 on 2 df, within 6 on 4, m0 = (8 - 4) / 2: ICC = (12.5 - 1.5) /
    ''' (12.5 + 1.5) = 0.7857, design effect 1 + (16 / 8 - 1) ICC = 1.7857.
    ''' </summary>
    <Fact>
    Public Sub ClusterTrialOfMeans()
        Dim report = RunTrial(Function(n) n.P_424_ClustMeans_2, 424, {({"1", "A", "1"}), ({"3", "A", "1"}), ({"5", "A", "2"}), ({"7", "A", "2"}),
            ({"2", "B", "3"}), ({"2", "B", "3"}), ({"4", "B", "4"}), ({"6", "B", "4"})}, Sub(p) Return)
        ReportRun.AssertShows(report, 0.2, 0.00005)
        ReportRun.AssertShows(report, 0.7857, 0.00005)
        ReportRun.AssertShows(report, 1.7857, 0.00005)
    End Sub

    ''' <summary>
    ''' Cluster-randomized trial of proportions (425): group A's clusters 1 1 0 0 | 1 0 0 0, B's 0 0 0
    ''' 0 | 1 0 0 0; proportions 3/8 and 1/8, pooled 1/4. Between clusters 0.25 on 2 df, within 2.5
    ''' on 12, m0 = 4: ICC = (0.125 - 0.2083) / 0.75 = -0.1111, inflation 1 + 3 ICC = 2/3; adjusted
    ''' chi-square 2 x 8 (1/8)^2 / (2/3 x 3/16) = 2.
    ''' </summary>
    <Fact>
    Public Sub ClusterTrialOfProportions()
        Dim rows As New List(Of String())
        For Each cluster In {({"A", "1", "1100"}), ({"A", "2", "1000"}), ({"B", "3", "0000"}), ({"B", "4", "1000"})}
            rows.AddRange(cluster(2).Select(Function(c) New String() {c.ToString(), cluster(0), cluster(1)}))
        Next
        Dim report = RunTrial(Function(n) n.P_425_ClustProps_2, 425, rows.ToArray(), Sub(p) Return)
        ReportRun.AssertShows(report, -0.1111, 0.00005)
        ReportRun.AssertShows(report, 2, 0.00005)
        ReportRun.AssertShows(report, 0.25, 0.00005)
    End Sub

    ''' <summary>
    ''' Cluster-randomized trial of rates (426): group A's clusters 4 and 6 events in 100 each, B's 2
    ''' and 2: rates 0.05 and 0.02, ratio 2.5; cluster rates 0.04 0.06 and 0.02 0.02, pooled variance
    ''' 0.0002 / 2, standard error 0.01, t = 0.03 / 0.01 = 3.
    ''' </summary>
    <Fact>
    Public Sub ClusterTrialOfRates()
        Dim report = RunTrial(Function(n) n.P_426_ClustRates_2, 426, {({"4", "A", "1", "100"}), ({"6", "A", "2", "100"}), ({"2", "B", "3", "100"}), ({"2", "B", "4", "100"})},
            Sub(p) p.Textbox1(6).Text = "4")
        ReportRun.AssertShows(report, 2.5, 0.00005)
        ReportRun.AssertShows(report, 3, 0.00005)
    End Sub

    ''' <summary>Runs a cluster-randomized trial on the value (column 1), group (2) and cluster (3).</summary>
    Private Shared Function RunTrial(ByVal item As Func(Of FENBEFEN.PassForm, ToolStripMenuItem), ByVal id As Integer, ByVal rows()() As String, ByVal setup As Action(Of FENBEFEN.PanelFrm)) As String
        Return MultivariateTests.RunFromNavigator(rows, item, id,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Textbox1(3).Text = "3"
                setup(p)
            End Sub)
    End Function

    ''' <summary>
    ''' Builds the panel of a procedure that no menu item opens as SeriesBuilder.OpenEntryForm
    ''' builds a procedure's panel (the procedure table has no panel for it), sets it up and presses
    ''' its Run item on an empty sheet.
    ''' </summary>
    Private Shared Sub RunPanel(ByVal id As Integer, ByVal setup As Action(Of FENBEFEN.PanelFrm))
        ReportRun.TypeRows({})
        MenuSetup.ShowPassForm()
        Dim panel As New FENBEFEN.PanelFrm With {.ProcIdNum = id}
        ReportSettings.PanelForms(id) = panel
        panel.Panel_Init()
        panel.Show()
        setup(panel)
        Using closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.Close())
            closer.Start()
            panel.GetAboutMenu().PerformClick()
        End Using
        panel.Close()
    End Sub

    ''' <summary>Rows 1 to n of the data sheet's column c, joined by spaces.</summary>
    Friend Shared Function Column(ByVal c As Integer, ByVal n As Integer) As String
        Dim sheet = AppContext.ActiveDocument.Grid.DataSheet
        Return String.Join(" ", Enumerable.Range(0, n).Select(Function(r) sheet.GetText(r, c - 1)))
    End Function

End Class
