Imports Reporting

''' <summary>
''' Multivariate and regression-selection procedures run as a user runs them: data typed into the
''' sheet, the panel opened from the navigator's menu item, its fields set, Run, and the report
''' read back against values worked independently (numpy). Fields whose default text is hidden in
''' the string table are cleared; the plots stay on.
''' </summary>
Public Class MultivariateTests

    ''' <summary>Types the rows, opens the panel from item, lets setup set its fields, runs it and returns the report.</summary>
    Friend Shared Function RunFromNavigator(ByVal rows()() As String, ByVal item As Func(Of FENBEFEN.PassForm, ToolStripMenuItem), ByVal id As Integer, ByVal setup As Action(Of FENBEFEN.PanelFrm)) As String
        If rows IsNot Nothing Then ReportRun.TypeRows(rows)
        MenuSetup.ShowPassForm()
        item(AppContext.ActiveDocument.PassWindow).PerformClick()
        Dim panel As FENBEFEN.PanelFrm = ReportSettings.PanelForms(id)
        setup(panel)
        ' The panel's Run item, which its green button clicks; a message box the run shows is closed.
        Using closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.Close())
            closer.Start()
            panel.GetAboutMenu().PerformClick()
        End Using
        panel.Close()
        Return ReportRun.ReportText()
    End Function

    ''' <summary>RunFromNavigator with the panel's text fields typed as given: cell, text, cell, text, ...</summary>
    Friend Shared Function RunWithFields(ByVal rows()() As String, ByVal item As Func(Of FENBEFEN.PassForm, ToolStripMenuItem), ByVal id As Integer, ParamArray fields() As Object) As String
        Return RunFromNavigator(rows, item, id,
            Sub(p)
                For k As Integer = 0 To fields.Length - 1 Step 2
                    p.Textbox1(CInt(fields(k))).Text = CStr(fields(k + 1))
                Next
            End Sub)
    End Function

    ''' <summary>
    ''' Canonical correlation (44) of (C1, C2) with (C3, C4, C5): canonical correlations 0.946456
    ''' and 0.539964; Wilks' lambda 0.073835, Rao's F 4.466982 on 6 and 10 df, p 0.018660.
    ''' </summary>
    <Fact>
    Public Sub CanonicalCorrelationOfTwoVariableSets()
        Dim rows()() As String = {({"3", "1", "2", "5", "4"}), ({"5", "2", "1", "3", "2"}), ({"7", "3", "4", "6", "5"}), ({"6", "4", "3", "2", "1"}), ({"10", "5", "6", "7", "8"}), ({"12", "6", "5", "4", "3"}), ({"11", "7", "8", "9", "6"}), ({"15", "8", "7", "3", "9"}), ({"9", "2", "6", "5", "7"}), ({"4", "5", "2", "8", "2"})}
        Dim report = RunFromNavigator(rows, Function(n) n.P_044_CanCorr_1, 44,
            Sub(p)
                p.Textbox1(3).Text = "1 2"
                p.Textbox1(4).Text = "3 4 5"
                p.Textbox1(5).Text = ""
                p.Textbox1(20).Text = ""
                p.Textbox1(21).Text = ""
                p.Combobox1(6).Text = "8"
                p.Combobox1(8).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 0.946456, 0.000001)
        ReportRun.AssertShows(report, 0.539964, 0.000001)
        ReportRun.AssertShows(report, 0.073835, 0.000001)
        ReportRun.AssertShows(report, 4.466982, 0.000001)
        ReportRun.AssertShows(report, 0.01866, 0.000001)
    End Sub

    ''' <summary>
    ''' Correspondence analysis (45) of a 4 by 3 table: principal inertias 0.149502 (90%) and
    ''' 0.016611 (10%), total 0.166113; the first row's coordinate on dimension 1 is 0.524891.
    ''' </summary>
    <Fact>
    Public Sub CorrespondenceAnalysisOfATable()
        Dim rows()() As String = {({"20", "10", "5"}), ({"10", "15", "10"}), ({"5", "10", "20"}), ({"8", "8", "8"})}
        Dim report = RunFromNavigator(rows, Function(n) n.P_045_CorrespondenceAnalysis, 45,
            Sub(p)
                p.Textbox1(1).Text = "1 2 3"
                p.Textbox1(2).Text = ""
                p.Textbox1(3).Text = ""
                p.Textbox1(4).Text = ""
                p.Combobox1(6).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 0.149502, 0.000001)
        ReportRun.AssertShows(report, 0.016611, 0.000001)
        ReportRun.AssertShows(report, 0.166113, 0.000001)
        ReportRun.AssertShows(report, 0.524891, 0.000001)
    End Sub

    ''' <summary>
    ''' Correspondence analysis (45) of the 3 by 3 table (20 10 5 / 10 15 10 / 5 10 20), total
    ''' inertia 10 / 49: the first row (mass 1 / 3, squared distance 2 / 7) has coordinates
    ''' sqrt(27 / 98) and -sqrt(1 / 98), so its share of inertia is (2 / 21) / (10 / 49) = 0.466667,
    ''' its squared correlations 27 / 28 = 0.964286 and 1 / 28 = 0.035714 (quality 1 in two
    ''' dimensions) and its angle with the first axis acos(sqrt(27 / 28)) = 10.893395 degrees.
    ''' </summary>
    <Fact>
    Public Sub CorrespondenceAnalysisPointQualities()
        Dim rows()() As String = {({"20", "10", "5"}), ({"10", "15", "10"}), ({"5", "10", "20"})}
        Dim report = RunFromNavigator(rows, Function(n) n.P_045_CorrespondenceAnalysis, 45,
            Sub(p)
                p.Textbox1(1).Text = "1 2 3"
                p.Textbox1(2).Text = ""
                p.Textbox1(3).Text = ""
                p.Textbox1(4).Text = ""
                p.Combobox1(6).Text = "2"
            End Sub)
        For Each value As Double In {0.466667, 0.964286, 0.035714, 10.893395}
            ReportRun.AssertShows(report, value, 0.000001)
        Next
    End Sub

    ''' <summary>
    ''' Correspondence analysis (45) of the 3 by 3 table above with an empty row added: the empty
    ''' row has no mass and adds nothing, so the total inertia stays 10 / 49 = 0.204082.
    ''' </summary>
    <Fact>
    Public Sub CorrespondenceAnalysisEmptyRow()
        Dim rows()() As String = {({"20", "10", "5"}), ({"0", "0", "0"}), ({"10", "15", "10"}), ({"5", "10", "20"})}
        Dim report = RunFromNavigator(rows, Function(n) n.P_045_CorrespondenceAnalysis, 45,
            Sub(p)
                p.Textbox1(1).Text = "1 2 3"
                p.Textbox1(2).Text = ""
                p.Textbox1(3).Text = ""
                p.Textbox1(4).Text = ""
                p.Combobox1(6).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 10 / 49, 0.000001)
        Assert.DoesNotContain("NaN", report)
    End Sub

    ''' <summary>
    ''' Item analysis (49) of four items: Cronbach's alpha 0.929239, standardized 0.930263; without
    ''' item 1 alpha is 0.898515 and its correlation with the other items' total 0.863934.
    ''' </summary>
    <Fact>
    Public Sub ItemAnalysisReliability()
        Dim rows()() As String = {({"1", "2", "2", "3"}), ({"2", "2", "3", "3"}), ({"3", "4", "3", "4"}), ({"4", "3", "5", "4"}), ({"5", "5", "4", "5"}), ({"2", "1", "2", "1"})}
        Dim report = RunFromNavigator(rows, Function(n) n.P_049_ItemAn1b, 49,
            Sub(p)
                p.Textbox1(1).Text = "1 2 3 4"
                p.Textbox1(2).Text = ""
            End Sub)
        ReportRun.AssertShows(report, 0.929239, 0.000001)
        ReportRun.AssertShows(report, 0.930263, 0.000001)
        ReportRun.AssertShows(report, 0.898515, 0.000001)
        ReportRun.AssertShows(report, 0.863934, 0.000001)
    End Sub

    ''' <summary>
    ''' Metric multidimensional scaling (52) of the distances between the corners of a 0.9 by 1.2
    ''' rectangle: eigenvalues 1.44 and 0.81, the corners at (+-0.6, +-0.45).
    ''' </summary>
    <Fact>
    Public Sub MultidimensionalScalingOfARectangle()
        Dim rows()() As String = {({"0", "0.9", "1.2", "1.5"}), ({"0.9", "0", "1.5", "1.2"}), ({"1.2", "1.5", "0", "0.9"}), ({"1.5", "1.2", "0.9", "0"})}
        Dim report = RunFromNavigator(rows, Function(n) n.P_052_MultidimensionalScaling, 52,
            Sub(p)
                p.Textbox1(1).Text = "1 2 3 4"
                p.Textbox1(23).Text = ""
                p.Combobox1(5).Text = "1"
                p.Combobox1(6).Text = "2"
                p.Combobox1(7).Text = "2"
            End Sub)
        ReportRun.AssertShows(report, 1.44, 0.000001)
        ReportRun.AssertShows(report, 0.81, 0.000001)
        ReportRun.AssertShows(report, 0.6, 0.000001)
        ReportRun.AssertShows(report, 0.45, 0.000001)
    End Sub

    ''' <summary>
    ''' Scaling (52) of 16 points on a line lists its 120 pairs with the column headings once a
    ''' page, not before every pair past the first page.
    ''' </summary>
    <Fact>
    Public Sub MultidimensionalScalingHeadsEachPageOnce()
        Dim rows = Enumerable.Range(0, 16).Select(Function(i) Enumerable.Range(0, 16).Select(Function(j) CStr(Math.Abs(i - j))).ToArray()).ToArray()
        Dim report = RunFromNavigator(rows, Function(n) n.P_052_MultidimensionalScaling, 52,
            Sub(p)
                p.Textbox1(1).Text = String.Join(" ", Enumerable.Range(1, 16))
                p.Textbox1(23).Text = ""
                p.Combobox1(5).Text = "1"
                p.Combobox1(6).Text = "2"
                p.Combobox1(7).Text = "2"
            End Sub)
        Assert.InRange(Text.RegularExpressions.Regex.Matches(report, "\['52:28'\]").Count, 1, 10)
    End Sub

    ''' <summary>
    ''' Variable selection (58) of C1 on C2 to C4: the best R-squared of one, two and three
    ''' predictors is 0.924625 (C2), 0.925809 (C2, C4) and 0.926449 (all three).
    ''' </summary>
    <Fact>
    Public Sub VariableSelectionBestSubsets()
        Dim rows()() As String = {({"3", "1", "2", "5"}), ({"5", "2", "1", "3"}), ({"7", "3", "4", "6"}), ({"6", "4", "3", "2"}), ({"10", "5", "6", "7"}), ({"12", "6", "5", "4"}), ({"11", "7", "8", "9"}), ({"15", "8", "7", "3"})}
        Dim report = RunFromNavigator(rows, Function(n) n.P_058_VarSel, 58,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2 3 4"
                p.Textbox1(3).Text = ""
                p.Combobox1(4).Text = "3"
            End Sub)
        ReportRun.AssertShows(report, 0.924625, 0.000001)
        ReportRun.AssertShows(report, 0.925809, 0.000001)
        ReportRun.AssertShows(report, 0.926449, 0.000001)
    End Sub

    ''' <summary>
    ''' Principal components regression (98) of C1 on C2 and C3 keeping one component: standardized
    ''' coefficients 0.4943 each, y = 1.041667 + 0.875 x1 + 0.875 x2, R-squared 0.8936, variance
    ''' inflation 3.1901 with both components; F 12.6 with p 0.034698.
    ''' </summary>
    <Fact>
    Public Sub PrincipalComponentsRegressionWithOneComponent()
        Dim rows()() As String = {({"3", "1", "2"}), ({"5", "2", "1"}), ({"7", "3", "4"}), ({"6", "4", "3"}), ({"10", "5", "6"}), ({"12", "6", "5"})}
        Dim report = RunFromNavigator(rows, Function(n) n.P_098_PrinCompR1, 98,
            Sub(p)
                p.Textbox1(204).Text = "1"
                p.Textbox1(205).Text = "2 3"
                p.Textbox1(182).Text = ""
                p.Textbox1(183).Text = ""
                p.Combobox1(237).Text = "1"
            End Sub)
        ReportRun.AssertShows(report, 0.4943, 0.00005)
        ReportRun.AssertShows(report, 1.041667, 0.000001)
        ReportRun.AssertShows(report, 0.875, 0.000001)
        ReportRun.AssertShows(report, 0.8936, 0.00005)
        ReportRun.AssertShows(report, 3.1901, 0.00005)
        ReportRun.AssertShows(report, 12.6, 0.000001)
        ReportRun.AssertShows(report, 0.034698, 0.000001)
    End Sub

End Class
