Namespace Reporting
''' <summary>
''' The scatter plot matrix (107): each variable down the matrix against each variable across it
''' (the same variables where none are named across), a symbol each group of the group variable;
''' with curve fits (RankSumReport, 19) each panel with its least-squares polynomial. The report
''' is the table of each panel's points and ranges (with fits, the polynomial and its R squared)
''' and the panels' plots, row by row, each drawn by the scatter plot writer.
''' </summary>
Friend NotInheritable Class VarianceReport

    ' Panel cells: the variables down the matrix, the variables across it, the group variable and
    ' the plots' settings.
    Private Const DownCell As Integer = 1
    Private Const AcrossCell As Integer = 2
    Private Const GroupCell As Integer = 3
    Private Const PlotCell As Integer = 9

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Matrix(settings, settings(GroupCell).Values(0), PlotCell, 0, 0, owner))
    End Sub

    ''' <summary>
    ''' The matrix of the variables of cells 1 (down) and 2 (across), grouped by the variable
    ''' groupSpec names, its plots' settings in cell plotCell (edited first where cell editCell,
    ''' when not 0, is checked); degree (1 to 3) fits each panel's polynomial of that degree.
    ''' </summary>
    Friend Shared Sub Matrix(ByVal cells() As ReportTypes.CellRecord, ByVal groupSpec As Object, ByVal plotCell As Integer, ByVal editCell As Integer, ByVal degree As Integer, ByVal panel As FENBEFEN.PanelFrm)
        Dim down() As Factors.FactorType = PlotTableReport.Variables(cells(DownCell).Values(0), 997236)
        If down Is Nothing Then Exit Sub
        Dim across() As Factors.FactorType = If(Trim(CStr(If(cells(AcrossCell).Values(0), ""))) = "", down, PlotTableReport.Variables(cells(AcrossCell).Values(0), 997382))
        If across Is Nothing Then Exit Sub
        Dim groups As New PlotGroups(groupSpec)
        Dim settings As String = CStr(cells(plotCell).Values(0))
        Dim table As New List(Of Object())
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        For Each y As Factors.FactorType In down.Skip(1)
            For Each x As Factors.FactorType In across.Skip(1)
                If x.Var.VarNo = y.Var.VarNo Then Continue For
                Dim sp As ScatterPlots.SpInParmsType = Nothing
                Dim points As List(Of ScatterPlots.PlotArrayType) = RankReportWriter.ReadPoints(y, x, groups, sp)
                sp.EditInteractive = If(editCell > 0, CInt(cells(editCell).Values(0)), 0)
                Dim name As String = sp.Labels.Y & ", " & sp.Labels.X
                If degree = 0 Then
                    For Each row As Object() In RankReportWriter.RangeRows(sp, points)
                        row(0) = If(groups.Given, name & ", " & CStr(row(0)), name)
                        table.Add(row)
                    Next
                    PlotWriter2.WritePlot(sp, points.ToArray(), plotCount, fileNames, settings, panel)
                    Continue For
                End If
                Dim xs() As Double = points.Skip(1).Select(Function(p) p.X).ToArray(), ys() As Double = points.Skip(1).Select(Function(p) p.Y).ToArray()
                Dim coefficients() As Double = Nothing
                If xs.Distinct().Count() > degree Then coefficients = MathNet.Numerics.Fit.Polynomial(xs, ys, degree)
                Dim line As New List(Of Object) From {name, xs.Length}
                If coefficients IsNot Nothing Then
                    line.Add(MathNet.Numerics.GoodnessOfFit.CoefficientOfDetermination(xs.Select(Function(v) MathNet.Numerics.Polynomial.Evaluate(v, coefficients)), ys))
                    line.AddRange(coefficients.Cast(Of Object))
                End If
                table.Add(line.ToArray())
                PlotWriter2.AddMetaFile(sp, plotCount, fileNames, "ScatterPlot")
                PlotWriter2.EditSettings(AppContext.ActiveDocument.ScatterPlotFrm1, AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup, sp, points.ToArray(), settings)
                PlotWriter2.DrawScatterPlot(sp, points.ToArray(), False, Function(group, v) If(coefficients Is Nothing, -1.7E+308, MathNet.Numerics.Polynomial.Evaluate(v, coefficients)))
            Next
        Next
        Dim title As String = String.Join(", ", down.Skip(1).Select(Function(v) ColumnWriter.FormatFactor(v, 0, 0)))
        Dim heads() As String = If(degree = 0, {"", "N", "X minimum", "X maximum", "Y minimum", "Y maximum"}, New String() {"", "N", "R squared", "Intercept", "X", "X squared", "X cubed"}.Take(degree + 4).ToArray())
        Dim report As New PlotTableReport()
        report.WriteTable(title, "Scatter plot matrix", heads, table)
        report.WritePictures(title, plotCount, fileNames)
        cells(plotCell).Values(0) = settings
        report.Finish(panel)
    End Sub

End Class
End Namespace
