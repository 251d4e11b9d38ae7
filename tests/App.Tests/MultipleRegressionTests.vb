Imports System.Reflection
Imports Reporting

''' <summary>
''' The multiple regression run (ReportBuilder5.BuildModel, procedures 157, 158, 159, 373, 382)
''' from its panel's cells and the data sheet, against the least-squares fit worked by hand.
''' </summary>
Public Class MultipleRegressionTests

    <Fact>
    Public Sub SimpleRegressionMatchesHandComputation()
        ' x 1..5, y 2.1 3.9 6.2 7.8 10.1: Sxx 10, Sxy 19.9, slope 1.99, intercept 6.02 - 3 * 1.99 =
        ' 0.05, residuals 0.06 -0.13 0.18 -0.21 0.1, SSE 0.107; SE of the slope sqrt(0.107 / 3 / 10).
        Dim ys() As Double = {2.1, 3.9, 6.2, 7.8, 10.1}
        ' The main window opens the report windows the run writes to.
        AppContext.ActiveDocument.MainForm.Show()
        Dim sheet = AppContext.ActiveDocument.Grid.DataSheet
        For r As Integer = 0 To 4
            sheet.SetValue(r, 0, CDbl(r + 1))
            sheet.SetValue(r, 1, ys(r))
        Next
        ' The panel's cells, every report section on. The report switches the run records are
        ' cell numbers in the hidden string table, whose placeholders name cells up to 6300.
        Dim cells(6400) As ReportTypes.CellRecord
        For k As Integer = 0 To 6400
            ReDim cells(k).Values(0)
        Next
        For Each section In {198, 199, 212, 213, 214, 215, 216, 217, 218, 219, 220, 221, 222, 223, 224, 225, 226, 227, 228, 229, 230, 242, 255, 256, 257, 258, 288, 361}
            cells(section).Values(0) = 1
        Next
        cells(204).Values(0) = "2"
        cells(205).Values(0) = "1"
        cells(207).Values(0) = 0.05
        cells(100).Values(0) = 0.05
        Dim run As New ReportBuilder5
        Using panel As New FENBEFEN.PanelFrm
            run.BuildModel(373, cells, panel)
        End Using
        Dim model = CType(GetType(ReportBuilder5).GetField("_model", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(run), BootSettings.MRType)
        Assert.Equal(5, model.N)
        Assert.Equal(0.05, model.Mat.Beta(0), 10)
        Assert.Equal(1.99, model.Mat.Beta(1), 10)
        Assert.Equal(0.107, model.SSError, 10)
        Assert.Equal(Math.Sqrt(0.107 / 30), model.Mat.SeBeta(1), 10)
    End Sub

End Class
