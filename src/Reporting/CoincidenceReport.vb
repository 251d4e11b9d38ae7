Imports FENBEFEN.Enums

Namespace Reporting
''' <summary>
''' The scatter plots with error bars: of each group's mean Y against its mean X, with bars of one
''' standard deviation either way (387, from the values), or of each row's X and Y with the error
''' bars its columns give (388, summaries: a plus-or-minus column or lower and upper limit columns
''' for each axis, as its error input says). The report is the table of each point and its bars'
''' ends, and the plot (PlotWriter2.DrawErrorBarPlot).
''' </summary>
Friend NotInheritable Class CoincidenceReport

    ' Panel cells: the Y, X and group (or row label) variables, the plot's settings and its check
    ' box; for 388 the Y and X error input (0 none, 1 plus or minus, 2 limits) and their columns.
    Private Const YCell As Integer = 1
    Private Const XCell As Integer = 2
    Private Const GroupCell As Integer = 3
    Private Const PlotCell As Integer = 4
    Private Const YErrorCell As Integer = 20
    Private Const XErrorCell As Integer = 22
    Private Const YColumnsCell As Integer = 24
    Private Const XColumnsCell As Integer = 27
    Private Const Missing As Double = -1.7E+308

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel, summaries As Boolean = (procedureId = 388)
        PlotTableReport.Run(Sub() Plot(summaries, settings, owner))
    End Sub

    Private Sub Plot(ByVal summaries As Boolean, ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        If PlotTableReport.Variables(cells(YCell).Values(0), 997236) Is Nothing OrElse PlotTableReport.Variables(cells(XCell).Values(0), 997382) Is Nothing Then Exit Sub
        Dim yVariable As Factors.FactorType = PlotGroups.Column(cells(YCell).Values(0)), xVariable As Factors.FactorType = PlotGroups.Column(cells(XCell).Values(0))
        Dim groups As New PlotGroups(cells(GroupCell).Values(0))
        Dim points As New List(Of ScatterPlots.PlotArrayType) From {Nothing}
        Dim names As New List(Of String) From {""}
        Dim sp As ScatterPlots.SpInParmsType
        If summaries Then
            sp.XErrorInputType = CType(CInt(MathHelper.ReadDouble(cells(XErrorCell).Values(0))), _UserErrorInputType)
            sp.YErrorInputType = CType(CInt(MathHelper.ReadDouble(cells(YErrorCell).Values(0))), _UserErrorInputType)
            Dim xColumns() As Factors.FactorType = ErrorColumns(cells, XColumnsCell), yColumns() As Factors.FactorType = ErrorColumns(cells, YColumnsCell)
            For row As Integer = 1 To CellWriter.GetCount()
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                Dim x As Double? = PlotGroups.ValueAt(xVariable, row), y As Double? = PlotGroups.ValueAt(yVariable, row)
                If x Is Nothing OrElse y Is Nothing Then Continue For
                Dim group As Integer = groups.GroupOf(row)
                names.Add(If(group > 0, groups.Name(group), CStr(row)))
                points.Add(New ScatterPlots.PlotArrayType With {.X = x.Value, .Y = y.Value, .Group = 1, .Row = row, .F = 1, .W = 1, .ErrX = Bounds(xColumns, row), .ErrY = Bounds(yColumns, row)})
            Next
        Else
            ' The groups' means, with bars of a standard deviation.
            sp.XErrorInputType = _UserErrorInputType.Delta
            sp.YErrorInputType = _UserErrorInputType.Delta
            For group As Integer = If(groups.Given, 1, 0) To groups.Count
                Dim xs As New List(Of Double), ys As New List(Of Double)
                For row As Integer = 1 To CellWriter.GetCount()
                    If Not FilterEngine.IsRowAllowed(row) OrElse (groups.Given AndAlso groups.GroupOf(row) <> group) Then Continue For
                    Dim x As Double? = PlotGroups.ValueAt(xVariable, row), y As Double? = PlotGroups.ValueAt(yVariable, row)
                    If x Is Nothing OrElse y Is Nothing Then Continue For
                    xs.Add(x.Value) : ys.Add(y.Value)
                Next
                If xs.Count = 0 Then Continue For
                names.Add(If(groups.Given, groups.Name(group), ""))
                points.Add(New ScatterPlots.PlotArrayType With {.X = xs.Average(), .Y = ys.Average(), .Group = 1, .F = xs.Count, .W = 1,
                    .ErrX = New ScatterPlots.ErrorBoundsType With {.N = xs.Count, .UserDelta = StandardDeviation(xs)},
                    .ErrY = New ScatterPlots.ErrorBoundsType With {.N = ys.Count, .UserDelta = StandardDeviation(ys)}})
            Next
        End If
        Dim yName As String = ColumnWriter.FormatFactor(yVariable, 0, 0), xName As String = ColumnWriter.FormatFactor(xVariable, 0, 0)
        sp.Labels.T = yName
        sp.Labels.X = xName
        sp.Labels.Y = yName
        sp.NumGroups = 1
        sp.GroupName = {"", ""}
        sp.NumRows = points.Count - 1
        sp.EditInteractive = CInt(cells(PlotCell + 1).Values(0))
        Dim table As New List(Of Object())
        For k As Integer = 1 To points.Count - 1
            Dim xEnds() As Double = PlotWriter2.ErrorEnds(points(k).X, points(k).ErrX, sp.XErrorInputType), yEnds() As Double = PlotWriter2.ErrorEnds(points(k).Y, points(k).ErrY, sp.YErrorInputType)
            table.Add({names(k), points(k).X, xEnds(0), xEnds(1), points(k).Y, yEnds(0), yEnds(1)})
        Next
        Dim report As New PlotTableReport()
        report.WriteTable(yName, xName, {"", "X", "X lower", "X upper", "Y", "Y lower", "Y upper"}, table)
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        Dim settings As String = CStr(cells(PlotCell).Values(0))
        PlotWriter2.AddMetaFile(sp, plotCount, fileNames, "ScatterPlot")
        PlotWriter2.EditSettings(AppContext.ActiveDocument.ScatterPlotErrorFrm, AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup, sp, points.ToArray(), settings)
        cells(PlotCell).Values(0) = settings
        PlotWriter2.DrawErrorBarPlot(sp, points.ToArray())
        report.WritePictures(yName, plotCount, fileNames)
        report.Finish(panel)
    End Sub

    ''' <summary>The error columns of an axis: plus or minus, lower and upper limit (cells first to first + 2).</summary>
    Private Shared Function ErrorColumns(ByVal cells() As ReportTypes.CellRecord, ByVal first As Integer) As Factors.FactorType()
        Return Enumerable.Range(first, 3).Select(Function(cell) PlotGroups.Column(cells(cell).Values(0))).ToArray()
    End Function

    ''' <summary>A row's error bar values in the error columns (missing where a column is not given).</summary>
    Private Shared Function Bounds(ByVal columns() As Factors.FactorType, ByVal row As Integer) As ScatterPlots.ErrorBoundsType
        Bounds.N = 1
        Bounds.UserDelta = If(PlotGroups.ValueAt(columns(0), row), 0)
        Bounds.UserLowerBound = If(PlotGroups.ValueAt(columns(1), row), Missing)
        Bounds.UserUpperBound = If(PlotGroups.ValueAt(columns(2), row), Missing)
    End Function

    Private Shared Function StandardDeviation(ByVal values As List(Of Double)) As Double
        If values.Count < 2 Then Return 0
        Dim mean As Double = values.Average()
        Return Math.Sqrt(values.Sum(Function(x) (x - mean) ^ 2) / (values.Count - 1))
    End Function

End Class
End Namespace
