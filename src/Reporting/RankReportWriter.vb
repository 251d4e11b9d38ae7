Namespace Reporting
''' <summary>
''' The scatter plot procedure (81): each Y variable against the X variable, a symbol each group
''' of the group variable, drawn by the scatter plot writer (PlotWriter2.WritePlot); the report is
''' the table of the points each group plots and their ranges, and the plot.
''' </summary>
Friend NotInheritable Class RankReportWriter

    ' Panel cells: the Y variables, the X variable, the group variable, the plot's settings and
    ' its check box.
    Private Const YCell As Integer = 1
    Private Const XCell As Integer = 2
    Private Const GroupCell As Integer = 3
    Private Const PlotCell As Integer = 4

    Friend Sub WriteReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Plots(settings, owner))
    End Sub

    Private Sub Plots(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim yVariables() As Factors.FactorType = PlotTableReport.Variables(cells(YCell).Values(0), 997236)
        If yVariables Is Nothing OrElse PlotTableReport.Variables(cells(XCell).Values(0), 997382) Is Nothing Then Exit Sub
        Dim xVariable As Factors.FactorType = PlotGroups.Column(cells(XCell).Values(0))
        Dim groups As New PlotGroups(cells(GroupCell).Values(0))
        Dim settings As String = CStr(cells(PlotCell).Values(0))
        Dim xName As String = ColumnWriter.FormatFactor(xVariable, 0, 0)
        Dim report As New PlotTableReport()
        For v As Integer = 1 To yVariables.Length - 1
            Dim yName As String = ColumnWriter.FormatFactor(yVariables(v), 0, 0)
            Dim sp As ScatterPlots.SpInParmsType = Nothing
            Dim points As List(Of ScatterPlots.PlotArrayType) = ReadPoints(yVariables(v), xVariable, groups, sp)
            sp.EditInteractive = CInt(cells(PlotCell + 1).Values(0))
            report.WriteTable(yName, xName, {"", "N", "X minimum", "X maximum", "Y minimum", "Y maximum"}, RangeRows(sp, points))
            Dim plotCount As Integer = 0
            Dim fileNames() As String = Nothing
            PlotWriter2.WritePlot(sp, points.ToArray(), plotCount, fileNames, settings, panel)
            report.WritePictures(yName, plotCount, fileNames)
        Next
        cells(PlotCell).Values(0) = settings
        report.Finish(panel)
    End Sub

    ''' <summary>
    ''' The points (from index 1) of the rows the filter allows where the X and Y variables hold a
    ''' number and the group variable (where given) a group, and the scatter plot's settings of
    ''' them in sp: the title and labels, the groups and the number of rows.
    ''' </summary>
    Friend Shared Function ReadPoints(ByVal yVariable As Factors.FactorType, ByVal xVariable As Factors.FactorType, ByVal groups As PlotGroups, ByRef sp As ScatterPlots.SpInParmsType) As List(Of ScatterPlots.PlotArrayType)
        Dim points As New List(Of ScatterPlots.PlotArrayType) From {Nothing}
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            Dim x As Double? = PlotGroups.ValueAt(xVariable, row), y As Double? = PlotGroups.ValueAt(yVariable, row)
            Dim group As Integer = If(groups.Given, groups.GroupOf(row), 1)
            If x Is Nothing OrElse y Is Nothing OrElse group = 0 Then Continue For
            points.Add(New ScatterPlots.PlotArrayType With {.X = x.Value, .Y = y.Value, .Group = group, .Row = row, .F = 1, .W = 1})
        Next
        sp.Labels.T = ColumnWriter.FormatFactor(yVariable, 0, 0)
        sp.Labels.X = ColumnWriter.FormatFactor(xVariable, 0, 0)
        sp.Labels.Y = sp.Labels.T
        sp.Labels.G = groups.Title
        sp.NumGroups = If(groups.Given, groups.Count, 1)
        sp.GroupName = If(groups.Given, groups.Names(), {"", ""})
        sp.NumRows = points.Count - 1
        Return points
    End Function

    ''' <summary>A row a group of the points (from index 1): its name, count and X and Y ranges.</summary>
    Friend Shared Function RangeRows(ByVal sp As ScatterPlots.SpInParmsType, ByVal points As List(Of ScatterPlots.PlotArrayType)) As List(Of Object())
        Dim rows As New List(Of Object())
        For group As Integer = 1 To sp.NumGroups
            Dim shown As List(Of ScatterPlots.PlotArrayType) = points.Skip(1).Where(Function(p) p.Group = group).ToList()
            If shown.Count = 0 Then Continue For
            rows.Add({sp.GroupName(group), shown.Count, shown.Min(Function(p) p.X), shown.Max(Function(p) p.X), shown.Min(Function(p) p.Y), shown.Max(Function(p) p.Y)})
        Next
        Return rows
    End Function

End Class
End Namespace
