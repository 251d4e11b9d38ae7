Namespace Reporting
''' <summary>
''' The 3D scatter plot procedure (91): each row's point at its X, Y and Z, a color each group of
''' the group variable (Plot3D.DrawScatter); the report is the table of the points each group
''' plots and their ranges, and the plot.
''' </summary>
Friend NotInheritable Class EquivalenceReport2

    ' Panel cells: the X, Y and Z variables, the group variable, the plot's settings and its
    ' check box (edit the plot before it is drawn).
    Private Const XCell As Integer = 1
    Private Const GroupCell As Integer = 4
    Private Const PlotCell As Integer = 9
    Private Const EditCell As Integer = 21

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Plot(settings, owner))
    End Sub

    Private Sub Plot(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim sp As ScatterPlots.SpInParmsType
        Dim values() As List(Of Double) = ContourPlotter.ReadPoints(cells, XCell, sp.Labels, Nothing)
        If values Is Nothing Then Exit Sub
        Dim groups As New PlotGroups(cells(GroupCell).Values(0))
        sp.Labels.G = groups.Title
        sp.NumGroups = If(groups.Given, groups.Count, 1)
        sp.GroupName = If(groups.Given, groups.Names(), {"", ""})
        sp.EditInteractive = CInt(cells(EditCell).Values(0))
        Dim points As List(Of Double()) = Enumerable.Range(1, values(0).Count - 1).Select(Function(k) New Double() {values(1)(k), values(2)(k), values(3)(k), If(groups.Given, groups.GroupOf(CInt(values(0)(k))), 1)}).Where(Function(p) p(3) > 0).ToList()
        Dim table As New List(Of Object())
        For group As Integer = 1 To sp.NumGroups
            Dim shown As List(Of Double()) = points.Where(Function(p) p(3) = group).ToList()
            If shown.Count = 0 Then Continue For
            table.Add({sp.GroupName(group), shown.Count, shown.Min(Function(p) p(0)), shown.Max(Function(p) p(0)), shown.Min(Function(p) p(1)), shown.Max(Function(p) p(1)), shown.Min(Function(p) p(2)), shown.Max(Function(p) p(2))})
        Next
        Dim report As New PlotTableReport()
        report.WriteTable(sp.Labels.T, groups.Title, {"", "N", "X minimum", "X maximum", "Y minimum", "Y maximum", "Z minimum", "Z maximum"}, table)
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        Dim settings As String = CStr(cells(PlotCell).Values(0))
        PlotWriter2.AddMetaFile(sp, plotCount, fileNames, "ScatterPlot3D")
        PlotWriter2.EditSettings(AppContext.ActiveDocument.ScatterPlot3DFrm, AppContext.ActiveDocument.ScatterPlot3DFrm.PlotSetup3D, sp, Nothing, settings)
        cells(PlotCell).Values(0) = settings
        Plot3D.DrawScatter(sp, points)
        report.WritePictures(sp.Labels.T, plotCount, fileNames)
        report.Finish(panel)
    End Sub

End Class
End Namespace
