Imports System.Reflection
Imports Reporting

''' <summary>
''' The multiple regression run (ReportBuilder5.BuildModel, procedures 157, 158, 159, 373, 382)
''' from its panel's cells and the data sheet, against least-squares fits worked by hand.
''' </summary>
Public Class MultipleRegressionTests

    <Fact>
    Public Sub SimpleRegressionMatchesHandComputation()
        ' x 1..5, y 2.1 3.9 6.2 7.8 10.1: Sxx 10, Sxy 19.9, slope 1.99, intercept 6.02 - 3 * 1.99 =
        ' 0.05, residuals 0.06 -0.13 0.18 -0.21 0.1, SSE 0.107; SE of the slope sqrt(0.107 / 3 / 10).
        Dim model = Run(373, {2.1, 3.9, 6.2, 7.8, 10.1}, {198, 199, 212, 213, 214, 215, 216, 217, 218, 219, 220, 221, 222, 223, 224, 225, 226, 227, 228, 229, 230, 242, 255, 256, 257, 258, 288, 361})
        Assert.Equal(5, model.N)
        Assert.Equal(0.05, model.Mat.Beta(0), 10)
        Assert.Equal(1.99, model.Mat.Beta(1), 10)
        Assert.Equal(0.107, model.SSError, 10)
        Assert.Equal(Math.Sqrt(0.107 / 30), model.Mat.SeBeta(1), 10)
    End Sub

    <Fact>
    Public Sub RobustFitSetsAnOutlierAside()
        ' An outlier at x = 6 pulls the least-squares slope (the first iteration) to Sxy / Sxx =
        ' 110.65 / 42; Huber's weights bring the fit back to the slope of the other rows, about 2.
        Dim model = Run(158, {2.1, 3.9, 6.2, 7.8, 10.1, 30, 14.1, 15.9}, {119, 257}, {203, 1}, {44, 1.345}, {45, 0.0001}, {46, 30})
        Assert.Equal(110.65 / 42, model.Rob.Beta(0, 1), 10)
        Assert.InRange(model.Mat.Beta(1), 1.99, 2.02)
        Assert.InRange(model.SumWeights, 6.0, 7.9)
    End Sub

    ''' <summary>
    ''' The robust regression's page of coefficients at each iteration (section 116): iteration
    ''' 0 is the least-squares fit of the data with the outlier, intercept 11.2625 - 4.5 * 110.65 /
    ''' 42 = -0.592857 and slope 110.65 / 42 = 2.634524.
    ''' </summary>
    <Fact>
    Public Sub RobustIterationsPageShowsEachFit()
        Dim rows()() As String = {({"1", "2.1"}), ({"2", "3.9"}), ({"3", "6.2"}), ({"4", "7.8"}), ({"5", "10.1"}), ({"6", "30"}), ({"7", "14.1"}), ({"8", "15.9"})}
        Dim report = ReportRun.Report(rows, Sub(p) Call New ReportBuilder5().BuildModel(158, ReportRun.Cells(116, 1, 203, 1, 44, 1.345, 45, 0.0001, 46, 30, 204, "2", 205, "1", 207, 0.05, 100, 0.05), p))
        ReportRun.AssertShows(report, -0.592857, 0.000001)
        ReportRun.AssertShows(report, 2.634524, 0.000001)
    End Sub

    ''' <summary>
    ''' The coefficient and collinearity tables (sections 214 and 225) of C2 on C1 (1 to 7; C2 2 4 3
    ''' 7 5 6 9), worked with numpy and scipy: standardized slope 0.864249 (r), the power of the
    ''' two-sided t tests at 5% (noncentral t on 5 df) 0.862511 for the slope and 0.155351 for the
    ''' intercept; the one predictor's 1 - R-squared is 1 and its inverse diagonal 1 / Sxx = 1 / 28.
    ''' (A second predictor joins the model with a hidden operator, which the model parser cannot read.)
    ''' </summary>
    <Fact>
    Public Sub CoefficientAndCollinearityTables()
        Dim rows()() As String = {({"1", "2"}), ({"2", "4"}), ({"3", "3"}), ({"4", "7"}), ({"5", "5"}), ({"6", "6"}), ({"7", "9"})}
        Dim report = ReportRun.Report(rows, Sub(p) Call New ReportBuilder5().BuildModel(157, ReportRun.Cells(214, 1, 225, 1, 204, "2", 205, "1", 207, 0.05, 100, 0.05), p))
        For Each value In {0.864249, 0.862511, 0.155351, 1 / 28}
            ReportRun.AssertShows(report, value, 0.000001)
        Next
    End Sub

    ''' <summary>
    ''' Runs the regression of column 2 on column 1 (1, 2, ...) with the given sections on and the
    ''' given cells set, tests at alpha 0.05, and returns its model.
    ''' </summary>
    Private Shared Function Run(ByVal procedure As Integer, ByVal ys() As Double, ByVal sections() As Integer, ParamArray settings()() As Double) As BootSettings.MRType
        ' The main window opens the report windows the run writes to.
        AppContext.ActiveDocument.MainForm.Show()
        Dim sheet = AppContext.ActiveDocument.Grid.DataSheet
        sheet.ClearRange(-1, -1, -1, -1, False)
        For r As Integer = 0 To ys.Length - 1
            sheet.SetValue(r, 0, CDbl(r + 1))
            sheet.SetValue(r, 1, ys(r))
        Next
        ' The report switches the run notes are cell numbers in the hidden string table, whose
        ' placeholders name cells up to 6300.
        Dim cells(6400) As ReportTypes.CellRecord
        For k As Integer = 0 To 6400
            ReDim cells(k).Values(0)
        Next
        For Each section In sections
            cells(section).Values(0) = 1
        Next
        For Each setting In settings
            cells(CInt(setting(0))).Values(0) = setting(1)
        Next
        cells(204).Values(0) = "2"
        cells(205).Values(0) = "1"
        cells(207).Values(0) = 0.05
        cells(100).Values(0) = 0.05
        Dim builder As New ReportBuilder5
        ' As the panel's Run does, the report window is set up first.
        ReportPrinter.ConfigureOutputForm(ReportSettings.EditorHost)
        Using panel As New FENBEFEN.PanelFrm
            builder.BuildModel(procedure, cells, panel)
        End Using
        Return CType(GetType(ReportBuilder5).GetField("_model", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(builder), BootSettings.MRType)
    End Function

End Class
