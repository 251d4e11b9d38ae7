Imports System.Reflection
Imports Reporting

''' <summary>
''' The two-period cross-over analyses (ScatterPlotBuilder: 145, 415, 416, 417) and the Cox
''' regressions (162, 421, 422, 423), run from the navigator on data typed into the sheet.
''' </summary>
Public Class CrossOverCoxTests

    ''' <summary>
    ''' Period 1 in C1, period 2 in C2, the sequence (1 or 2) in C3: four subjects in each. Half
    ''' period differences 2, 1.5, 2, 0.5 (sequence 1) and -2, -0.5, -2, -0.5 (sequence 2).
    ''' </summary>
    Private Shared ReadOnly CrossOverRows()() As String = {({"10", "14", "1"}), ({"12", "15", "1"}), ({"9", "13", "1"}), ({"11", "12", "1"}), ({"15", "11", "2"}), ({"13", "12", "2"}), ({"16", "12", "2"}), ({"14", "13", "2"})}

    ''' <summary>Runs a cross-over panel with only the sections kept on switched on.</summary>
    Private Shared Function RunCrossOver(ByVal item As Func(Of FENBEFEN.PassForm, ToolStripMenuItem), ByVal id As Integer, ByVal keep() As Integer, ByVal setup As Action(Of FENBEFEN.PanelFrm), Optional ByVal rows()() As String = Nothing) As String
        Return MultivariateTests.RunFromNavigator(If(rows, CrossOverRows), item, id,
            Sub(p)
                p.Textbox1(1).Text = "1"
                p.Textbox1(2).Text = "2"
                p.Textbox1(3).Text = "3"
                p.Combobox1(4).Text = "A"
                p.Combobox1(5).Text = "B"
                p.Combobox1(8).Text = "95"
                p.Combobox1(27).Text = "0.05"
                For Each box In {12, 13, 14, 15, 16, 17, 18, 23, 24, 36, 37, 75, 129, 130, 164}
                    If p.ControlDefs(box).Values IsNot Nothing AndAlso Not keep.Contains(box) Then p.ControlDefs(box).Values(0) = 0
                Next
                setup(p)
            End Sub)
    End Function

    ''' <summary>
    ''' Cross-over (145): treatment means (10.5 + 12) / 2 = 11.25 and (13.5 + 14.5) / 2 = 14;
    ''' carryover (totals) -2.5 with standard error sqrt(19 / 12) = 1.258306; the two-sided test
    ''' of the treatment difference 1.5 - (-1.25) = 2.75, standard error sqrt(3.75 / 6 / 2) =
    ''' 0.559017, t 4.919350 on 6 df, p 0.0026585.
    ''' </summary>
    <Fact>
    Public Sub CrossOverTreatmentDifference()
        Dim report = RunCrossOver(Function(n) n.P_145_CrossOver, 145, {12, 129},
            Sub(p)
                p.Textbox1(69).Text = "0"
                p.ControlDefs(145).Values(0) = 0
            End Sub)
        ReportRun.AssertShows(report, 11.25, 0.000001)
        ReportRun.AssertShows(report, 14, 0.000001)
        ReportRun.AssertShows(report, -2.5, 0.000001)
        ReportRun.AssertShows(report, 1.258306, 0.00001)
        ReportRun.AssertShows(report, 0.559017, 0.00001)
        ReportRun.AssertShows(report, 4.91935, 0.000001)
        ReportRun.AssertShows(report, 0.0026585, 0.0000001)
        Assert.Contains(StringTable.GetString(966071) & "B" & StringTable.GetString(963180) & "A", report)
    End Sub

    ''' <summary>
    ''' The cross-over's Mann-Whitney test (145) on period differences without ties, every one of
    ''' sequence 1 (4, 3, 2, 1) above every one of sequence 2 (-4, -1, -3, -2): U is 16, the largest
    ''' of the 70 orderings, so the exact two-sided p is 2 / 70 = 0.028571.
    ''' </summary>
    <Fact>
    Public Sub CrossOverMannWhitneyExactProbability()
        Dim rows()() As String = {({"10", "14", "1"}), ({"12", "15", "1"}), ({"9", "11", "1"}), ({"11", "12", "1"}), ({"15", "11", "2"}), ({"13", "12", "2"}), ({"16", "13", "2"}), ({"14", "12", "2"})}
        Dim report = RunCrossOver(Function(n) n.P_145_CrossOver, 145, {75},
            Sub(p)
                p.Textbox1(69).Text = "0"
                p.ControlDefs(145).Values(0) = 0
            End Sub, rows)
        ReportRun.AssertShows(report, 0.028571, 0.000001)
    End Sub

    ''' <summary>
    ''' The means plot of the cross-over (145), on as the panel starts, draws the period means of
    ''' each sequence (10.5 and 13.5; 14.5 and 12) into the report: one picture (blank under Mono).
    ''' </summary>
    <Fact>
    Public Sub CrossOverMeansPlot()
        RunCrossOver(Function(n) n.P_145_CrossOver, 145, {16}, Sub(p) p.Textbox1(69).Text = "0")
        Assert.Single(ReportSettings.EditorHost.textControl1.Images)
    End Sub

    ''' <summary>
    ''' Shapiro-Wilk W of each sequence's period differences, sorted: -4 -4 -3 -1 (sum of squares 6)
    ''' and 1 1 4 4 (9). Royston's coefficients for n = 4 are 0.687264 and 0.166336, so W =
    ''' (3 * 0.687264 + 0.166336)^2 / 6 = 0.827427 and (3 * (0.687264 + 0.166336))^2 / 9 = 0.728634,
    ''' probabilities 0.161191 and 0.023857.
    ''' </summary>
    <Fact>
    Public Sub CrossOverShapiroWilkOfTheDifferences()
        Dim report = RunCrossOver(Function(n) n.P_145_CrossOver, 145, {164}, Sub(p) p.Textbox1(69).Text = "0")
        ReportRun.AssertShows(report, 0.827427, 0.000001)
        ReportRun.AssertShows(report, 0.728634, 0.000001)
        ReportRun.AssertShows(report, 0.161191, 0.000001)
        ReportRun.AssertShows(report, 0.023857, 0.000001)
    End Sub

    ''' <summary>
    ''' Non-inferiority (415) and superiority (416) with margin 1, higher better (list 145 at 0):
    ''' the difference 2.75 is tested against -1 and +1, t = 3.75 / 0.559017 = 6.708204 and
    ''' 1.25 / 0.559017 = 3.130495 on 6 df, upper p 0.0002665 and 0.0101559.
    ''' </summary>
    <Theory>
    <InlineData(415, 6.708204, 0.0002665)>
    <InlineData(416, 3.130495, 0.0101559)>
    Public Sub CrossOverOneSidedTestsShiftByTheMargin(ByVal id As Integer, ByVal t As Double, ByVal probability As Double)
        Dim report = RunCrossOver(If(id = 415, Function(n As FENBEFEN.PassForm) n.P_415_CrossOverNI, Function(n As FENBEFEN.PassForm) n.P_416_CrossOverSup), id, {129},
            Sub(p)
                p.Textbox1(69).Text = "1"
                p.ControlDefs(145).Values(0) = 0
            End Sub)
        ReportRun.AssertShows(report, t, 0.000001)
        ReportRun.AssertShows(report, probability, 0.0000001)
    End Sub

    ''' <summary>
    ''' Equivalence (417) within -1 and 1 by two one-sided t tests: 3.75 / 0.559017 = 6.708204 and
    ''' 1.75 / 0.559017 = 3.130495 on 6 df give p 0.0002665 and 0.9898441; the test's probability
    ''' is the larger, so 0.9898441 is shown twice.
    ''' </summary>
    <Fact>
    Public Sub CrossOverEquivalenceTestTakesTheLargerProbability()
        Dim report = RunCrossOver(Function(n) n.P_417_CrossOverEq, 417, {37},
            Sub(p)
                p.Combobox1(6).Text = "1"
                p.Combobox1(28).Text = ""
                p.ControlDefs(7).Values(0) = 0
            End Sub)
        ReportRun.AssertShows(report, 0.0002665, 0.0000001)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(report, "0\.9898441").Count)
    End Sub

    ''' <summary>
    ''' Equivalence (417) within -5 and 5: the 90% limits 2.75 -+ 1.943180 * 0.559017 = 1.663729
    ''' and 3.836271; Westlake's symmetric limit 3.554908 (k1 + k2 = 2 (11.25 - 14) / 0.559017);
    ''' Fieller's 90% limits of the ratio 14 / 11.25 (Saa 7 / 6, Sbb 10 / 6, Sab 1 / 6), 114.2116%
    ''' and 135.6401%.
    ''' </summary>
    <Fact>
    Public Sub CrossOverEquivalenceLimits()
        Dim report = RunCrossOver(Function(n) n.P_417_CrossOverEq, 417, {14, 36},
            Sub(p)
                p.Combobox1(6).Text = "5"
                p.Combobox1(28).Text = ""
                p.ControlDefs(7).Values(0) = 0
            End Sub)
        ReportRun.AssertShows(report, 1.66373, 0.00001)
        ReportRun.AssertShows(report, 3.83627, 0.00001)
        ReportRun.AssertShows(report, 3.55491, 0.00001)
        ReportRun.AssertShows(report, 114.2116, 0.0001)
        ReportRun.AssertShows(report, 135.6401, 0.0001)
    End Sub

    ''' <summary>
    ''' Equivalence (417) with the explanations ticked (check 25), on sequences whose reference
    ''' mean 2 (period 1 of A: 1, 3, -1, 5; period 2 of B: 0, 4, -2, 6) is too near zero for
    ''' Fieller's ratio interval (2 / sqrt(60 / 6 / 8) = 1.79, below t 1.94), so the ratio row
    ''' shows no limits: its explanatory table appears, with 4 subjects in each sequence and, as
    ''' the row, no limits.
    ''' </summary>
    <Fact>
    Public Sub CrossOverEquivalenceExplanationWithoutRatioLimits()
        Dim rows()() As String = {({"1", "4", "1"}), ({"3", "5", "1"}), ({"-1", "3", "1"}), ({"5", "6", "1"}), ({"4", "0", "2"}), ({"5", "4", "2"}), ({"3", "-2", "2"}), ({"6", "6", "2"})}
        Dim report = RunCrossOver(Function(n) n.P_417_CrossOverEq, 417, {36},
            Sub(p)
                p.Combobox1(6).Text = "5"
                p.Combobox1(28).Text = ""
                p.ControlDefs(7).Values(0) = 0
                p.ControlDefs(25).Values(0) = 1
            End Sub, rows).Replace(StringTable.GetString(327846), "")
        Dim text = Function(id As Integer) StringTable.GetString(id)
        Assert.Contains(text(973361), report)
        Assert.Contains(text(966940) & "4" & text(5586) & text(966949) & "4" & text(5586), report)
        Assert.Contains(text(973176) & text(973185), report)
    End Sub

    ''' <summary>
    ''' The Cox regression's deviance and term tables (162), which its panel does not reach (the
    ''' run reads its label cells from slices of a hidden entry and stops there): the builder
    ''' holds what its fit leaves (log-likelihoods 0 terms -20, all -14, without X1 -17, without X2
    ''' -15; 6 deaths and 4 censored, so R-squared 1 - exp(2 / 10 * (-20 + 14)) = 0.698806) and
    ''' writes the two tables. By hand: the model's chi-square 12 on 2 df, p exp(-6) = 0.002479;
    ''' X1's 6 on 1 df, p 0.014306, and X2's 2, p 0.157299; without X1 R-squared
    ''' 1 - exp(-0.6) = 0.451188, so X1 adds 0.247618, and without X2 1 - exp(-1) = 0.632121, so
    ''' X2 adds 0.066685.
    ''' </summary>
    <Fact>
    Public Sub CoxDevianceAndTermTables()
        AppContext.ActiveDocument.MainForm.Show()
        ReportPrinter.ConfigureOutputForm(ReportSettings.EditorHost)
        Dim builder As New CoxReportBuilder()
        Dim field = Function(name As String) GetType(CoxReportBuilder).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim analysis As Cox.RegressionProject
        analysis.LogLike0 = -20
        analysis.LogLike = -14
        analysis.NumDeaths = 6
        analysis.NumCensored = 4
        analysis.RSquared = 1 - Math.Exp(2 / 10 * (-20 + 14))
        analysis.MaxLabelLength = 20
        analysis.MaxNameLength = 20
        analysis.DataSet.NumTerms = 2
        analysis.DataSet.Terms = New CategoryModels.MLTermType(2) {}
        analysis.DataSet.Terms(1).NameCase = "X1" : analysis.DataSet.Terms(1).NumDF = 1 : analysis.DataSet.Terms(1).LogLike = -17
        analysis.DataSet.Terms(2).NameCase = "X2" : analysis.DataSet.Terms(2).NumDF = 1 : analysis.DataSet.Terms(2).LogLike = -15
        Dim model As Cox.CoxModelType
        model.NumActiveXs = 2
        field("_analysis").SetValue(builder, analysis)
        field("_model").SetValue(builder, model)
        field("_labels").SetValue(builder, Enumerable.Repeat(StringTable.GetString(180486), 14).ToArray())
        field("_sections").SetValue(builder, New ReportTypes.SectionListType(1) {})
        Dim document As ReportTypes.HeType
        ReportPrinter.InitializeRuler(document.TitleRuler)
        ReportSettings.RulerCounter = 0
        ReportPrinter.ResetDocument(document)
        field("_document").SetValue(builder, document)
        For Each name As String In {"InitializeRulers", "SetTitles", "WriteReport", "WriteTermTable"}
            GetType(CoxReportBuilder).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(builder, Nothing)
        Next
        ReportPrinter.RefreshPageDisplay(True)
        Dim path As String = IO.Path.GetTempFileName()
        ReportSettings.EditorHost.textControl1.Save(path, TXTextControl.StreamType.PlainText)
        Dim report As String = IO.File.ReadAllText(path)
        IO.File.Delete(path)
        For Each value As Double In {12, 0.002479, 6, 0.014306, 0.157299, 0.698806, 0.451188, 0.247618, 0.632121, 0.066685}
            ReportRun.AssertShows(report, value, 0.000001)
        Next
    End Sub

End Class
