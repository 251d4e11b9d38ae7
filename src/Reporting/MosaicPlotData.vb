Namespace Reporting
''' <summary>
''' The mosaic plot procedure (120): the table of the counts of the first category variable's
''' values by the second's (the number of rows, or the sum of their counts), drawn as a column for
''' each value of the first as wide as its share of all, split into tiles as tall as the second's
''' shares within it; the report is the table of the counts and both shares, and the plot.
''' </summary>
Friend NotInheritable Class MosaicPlotData

    ' Panel cells: the first and second category variables, the count variable, the plot's settings
    ' and its check box.
    Private Const FirstCell As Integer = 1
    Private Const SecondCell As Integer = 2
    Private Const CountCell As Integer = 3
    Private Const PlotCell As Integer = 4

    Friend Sub Generate(ByVal formType As FENBEFEN.Enums._FormType, ByVal formOption As ReportWriter4.FormOption, ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Plot(settings, owner))
    End Sub

    Private Sub Plot(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        If PlotTableReport.Variables(cells(FirstCell).Values(0), 997236) Is Nothing OrElse PlotTableReport.Variables(cells(SecondCell).Values(0), 997236) Is Nothing Then Exit Sub
        Dim first As New PlotGroups(cells(FirstCell).Values(0)), second As New PlotGroups(cells(SecondCell).Values(0))
        Dim countVariable As Factors.FactorType = PlotGroups.Column(cells(CountCell).Values(0))
        Dim counts(first.Count, second.Count) As Double
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            Dim i As Integer = first.GroupOf(row), j As Integer = second.GroupOf(row)
            Dim size As Double? = If(countVariable.Var.VarNo > 0, PlotGroups.ValueAt(countVariable, row), 1)
            If i > 0 AndAlso j > 0 AndAlso size IsNot Nothing Then counts(i, j) += size.Value
        Next
        Dim totals(first.Count) As Double
        For i As Integer = 1 To first.Count
            For j As Integer = 1 To second.Count
                totals(i) += counts(i, j)
            Next
        Next
        Dim total As Double = totals.Sum()
        Dim table As New List(Of Object())
        For i As Integer = 1 To first.Count
            For j As Integer = 1 To second.Count
                table.Add({first.Name(i) & ", " & second.Name(j), counts(i, j), 100 * counts(i, j) / total, If(totals(i) > 0, 100 * counts(i, j) / totals(i), 0)})
            Next
        Next
        Dim sp As ScatterPlots.SpInParmsType
        sp.Labels.T = first.Title & ", " & second.Title
        sp.Labels.X = first.Title
        sp.Labels.G = second.Title
        sp.NumGroups = second.Count
        sp.GroupName = second.Names()
        sp.EditInteractive = CInt(cells(PlotCell + 1).Values(0))
        Dim report As New PlotTableReport()
        report.WriteTable(sp.Labels.T, "", {"", "Count", "Percent of all", "Percent of " & first.Title}, table)
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        Dim settings As String = CStr(cells(PlotCell).Values(0))
        PlotWriter2.AddMetaFile(sp, plotCount, fileNames, "MosaicPlot")
        PlotWriter2.EditSettings(AppContext.ActiveDocument.MosaicPlotFrm, AppContext.ActiveDocument.MosaicPlotFrm.MosaicSetup, sp, Nothing, settings)
        cells(PlotCell).Values(0) = settings
        DrawMosaic(sp, counts, totals, total)
        report.WritePictures(sp.Labels.T, plotCount, fileNames)
        report.Finish(panel)
    End Sub

    ''' <summary>
    ''' Draws the tiles on axes of shares (0 to 1): column i from the first columns' share of total
    ''' to that plus totals(i) / total, tile j of it as tall as counts(i, j) / totals(i), in the
    ''' color of j.
    ''' </summary>
    Private Shared Sub DrawMosaic(ByVal sp As ScatterPlots.SpInParmsType, ByVal counts(,) As Double, ByVal totals() As Double, ByVal total As Double)
        Dim plot As ScatterPlots.ScatterPlotType = PlotWriter2.NewPlot(sp, 0, 1, 0, 1)
        Dim symbols As ScatterPlots.SymbolGroupsStructure = LegendDrawer.GroupSymbols(sp.NumGroups)
        Using metafile As Imaging.Metafile = AxisUtil.CreateMetafile(sp.MetaFileName)
            If metafile Is Nothing OrElse total <= 0 Then Exit Sub
            Using g As Graphics = Graphics.FromImage(metafile)
                PlotWriter2.DrawFrame(plot, sp.NumGroups, sp.GroupName, symbols, g)
                Dim xAxis As ScatterPlots.AxisParmsType = plot.Axis(3), yAxis As ScatterPlots.AxisParmsType = plot.Axis(0)
                Dim left As Double = 0
                For i As Integer = 1 To totals.Length - 1
                    Dim right As Double = left + totals(i) / total, bottom As Double = 0
                    For j As Integer = 1 To sp.NumGroups
                        If totals(i) <= 0 Then Exit For
                        Dim top As Double = bottom + counts(i, j) / totals(i)
                        Dim x1 As Single = CSng(left * xAxis.Slope + xAxis.Intercept) + 1, x2 As Single = CSng(right * xAxis.Slope + xAxis.Intercept) - 1
                        Dim y1 As Single = CSng(top * yAxis.Slope + yAxis.Intercept) + 1, y2 As Single = CSng(bottom * yAxis.Slope + yAxis.Intercept) - 1
                        Using fill As New SolidBrush(Color.FromArgb(symbols.Group(j).Fill.Color))
                            If x2 > x1 AndAlso y2 > y1 Then g.FillRectangle(fill, x1, y1, x2 - x1, y2 - y1)
                        End Using
                        bottom = top
                    Next
                    left = right
                Next
                PlotWriter2.DrawGroupLegend(plot, sp.GroupName, symbols, g)
            End Using
        End Using
    End Sub

End Class
End Namespace
