Namespace Reporting
''' <summary>
''' The function plots (11): up to three functions of X typed as expressions (FormulaParser: any
''' name in them stands for X), each evaluated at the given number of points spaced evenly from
''' the lowest to the highest X and drawn through them as a smooth curve by the scatter plot
''' writer. The report is the table of the points and the plot.
''' </summary>
Friend NotInheritable Class PowerReport

    Private Const Missing As Double = -1.7E+308

    ' Panel cells: the three functions, the lowest and highest X, the number of points, the
    ' plot's settings and its check box (edit the plot before it is drawn).
    Private Const FunctionCell As Integer = 1
    Private Const LowCell As Integer = 4
    Private Const HighCell As Integer = 5
    Private Const PointsCell As Integer = 6
    Private Const PlotCell As Integer = 7

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Plot(settings, owner))
    End Sub

    Private Sub Plot(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim texts As New List(Of String)
        Dim programs As New List(Of List(Of FormulaParser.Token))
        For cell As Integer = FunctionCell To FunctionCell + 2
            Dim text As String = Trim(CStr(If(cells(cell).Values(0), "")))
            If text = "" Then Continue For
            Dim program As List(Of FormulaParser.Token) = Nothing
            Dim errorPos As Integer
            ' Every name in the function is variable 1: X.
            Dim names As Func(Of String, Integer) = FormulaParser.VariableNumber
            FormulaParser.VariableNumber = Function(name) 1
            Dim parsed As Boolean = FormulaParser.Compile(text, program, errorPos)
            FormulaParser.VariableNumber = names
            If Not parsed Then
                Cursor.Current = Cursors.Default
                MsgBox("Function " & cell & " does not parse at position " & errorPos & ": " & text)
                Exit Sub
            End If
            texts.Add(text)
            programs.Add(program)
        Next
        If texts.Count = 0 Then
            Cursor.Current = Cursors.Default
            MsgBox(StringTable.GetString(997236))
            Exit Sub
        End If
        Dim low As Double = MathHelper.ReadDouble(cells(LowCell).Values(0)), high As Double = MathHelper.ReadDouble(cells(HighCell).Values(0))
        Dim count As Integer = Math.Max(CInt(Val(cells(PointsCell).Values(0))), 2)
        Dim valueAt As Func(Of Integer, Double, Double) =
            Function(f, x)
                Dim value As Object = FormulaParser.Evaluate(programs(f - 1), {Nothing, x})
                Dim y As Double = If(IsNumeric(value), CDbl(value), Missing)
                Return If(ProbPlotBuilder.InvalidDblNum(y), Missing, y)
            End Function
        Dim table As New List(Of Object())
        Dim points As New List(Of ScatterPlots.PlotArrayType) From {Nothing}
        For k As Integer = 0 To count - 1
            Dim x As Double = low + (high - low) * k / (count - 1)
            Dim row As New List(Of Object) From {x}
            For f As Integer = 1 To texts.Count
                Dim y As Double = valueAt(f, x)
                row.Add(y)
                points.Add(New ScatterPlots.PlotArrayType With {.X = x, .Y = y, .Group = f, .Row = k + 1, .F = 1, .W = 1})
            Next
            table.Add(row.ToArray())
        Next
        Dim sp As ScatterPlots.SpInParmsType
        sp.Labels.T = String.Join(", ", texts)
        sp.Labels.X = "X"
        sp.NumGroups = texts.Count
        sp.GroupName = {""}.Concat(texts).ToArray()
        sp.NumRows = points.Count - 1
        sp.EditInteractive = CInt(cells(PlotCell + 1).Values(0))
        Dim report As New PlotTableReport()
        report.WriteTable(sp.Labels.T, "", {"X"}.Concat(texts).ToArray(), table)
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        Dim settings As String = CStr(cells(PlotCell).Values(0))
        PlotWriter2.AddMetaFile(sp, plotCount, fileNames, "FunctionPlot")
        PlotWriter2.EditSettings(AppContext.ActiveDocument.ScatterPlotFrm1, AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup, sp, points.ToArray(), settings)
        cells(PlotCell).Values(0) = settings
        PlotWriter2.DrawScatterPlot(sp, points.ToArray(), False, valueAt)
        report.WritePictures(sp.Labels.T, plotCount, fileNames)
        report.Finish(panel)
    End Sub

End Class
End Namespace
