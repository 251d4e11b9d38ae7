Namespace Reporting
''' <summary>
''' The contour plot procedure (75): the Z variable over the X and Y variables, each row's point a
''' cell of the grid its values form, colored from the lowest Z to the highest (the contour
''' drawing of the response surface, ColorFillResolver.CreateContourPlot); the report is the table
''' of the points and the ranges of X, Y and Z, and the plot.
''' </summary>
Friend NotInheritable Class ContourPlotter

    ' Panel cells: the X, Y and Z variables, the plot's settings and its check box.
    Private Const XCell As Integer = 1
    Private Const PlotCell As Integer = 4

    Friend Sub PlotContour(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Plot(settings, owner))
    End Sub

    Private Sub Plot(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim labels As ScatterPlots.LabelSubstitutesType
        Dim table As List(Of Object()) = Nothing
        Dim values() As List(Of Double) = ReadPoints(cells, XCell, labels, table)
        If values Is Nothing Then Exit Sub
        Dim report As New PlotTableReport()
        report.WriteTable(labels.T, "", {"", "N", "Minimum", "Maximum"}, table)
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        ColorFillResolver.CreateContourPlot(FENBEFEN.Enums._ContourSubType.Plot, values(1).Count - 1, values(1).ToArray(), values(2).ToArray(), values(3).ToArray(), labels, plotCount, fileNames, PlotCell + 1, PlotCell, cells, panel)
        report.WritePictures(labels.T, plotCount, fileNames)
        report.Finish(panel)
    End Sub

    ''' <summary>
    ''' The X, Y and Z variables of cells firstCell to firstCell + 2 (Nothing, after the program's
    ''' message, where one names none): values(1), (2) and (3) hold the X, Y and Z of each row the
    ''' filter allows and that misses none of them, values(0) the row, from index 1; labels
    ''' their names (the title Z's), table their counts and ranges.
    ''' </summary>
    Friend Shared Function ReadPoints(ByVal cells() As ReportTypes.CellRecord, ByVal firstCell As Integer, ByRef labels As ScatterPlots.LabelSubstitutesType, ByRef table As List(Of Object())) As List(Of Double)()
        Dim variables(3) As Factors.FactorType
        For axis As Integer = 1 To 3
            If PlotTableReport.Variables(cells(firstCell + axis - 1).Values(0), If(axis = 1, 997382, 997236)) Is Nothing Then Return Nothing
            variables(axis) = PlotGroups.Column(cells(firstCell + axis - 1).Values(0))
        Next
        Dim values(3) As List(Of Double)
        For axis As Integer = 0 To 3
            values(axis) = New List(Of Double) From {0}
        Next
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            Dim x As Double? = PlotGroups.ValueAt(variables(1), row), y As Double? = PlotGroups.ValueAt(variables(2), row), z As Double? = PlotGroups.ValueAt(variables(3), row)
            If x Is Nothing OrElse y Is Nothing OrElse z Is Nothing Then Continue For
            values(0).Add(row) : values(1).Add(x.Value) : values(2).Add(y.Value) : values(3).Add(z.Value)
        Next
        labels.X = ColumnWriter.FormatFactor(variables(1), 0, 0)
        labels.Y = ColumnWriter.FormatFactor(variables(2), 0, 0)
        labels.Z = ColumnWriter.FormatFactor(variables(3), 0, 0)
        labels.T = labels.Z
        table = New List(Of Object())
        For axis As Integer = 1 To 3
            If values(axis).Count > 1 Then table.Add({ColumnWriter.FormatFactor(variables(axis), 0, 0), values(axis).Count - 1, values(axis).Skip(1).Min(), values(axis).Skip(1).Max()})
        Next
        Return values
    End Function

End Class
End Namespace
