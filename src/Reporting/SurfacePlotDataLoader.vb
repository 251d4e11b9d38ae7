Namespace Reporting
''' <summary>
''' The 3D surface plot procedure (92): the Z variable over the X and Y variables, each row's
''' point joined to its neighbours on the grid the X and Y values form (Plot3D.DrawSurface); the
''' report is the table of the counts and ranges of X, Y and Z, as the contour plot's, and the plot.
''' </summary>
Friend NotInheritable Class SurfacePlotDataLoader

    ' Panel cells: the X, Y and Z variables, the plot's settings and its check box (edit the plot
    ' before it is drawn).
    Private Const XCell As Integer = 1
    Private Const PlotCell As Integer = 6

    Friend Sub LoadPlotData(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Plot(settings, owner))
    End Sub

    Private Sub Plot(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim sp As ScatterPlots.SpInParmsType
        Dim table As List(Of Object()) = Nothing
        Dim values() As List(Of Double) = ContourPlotter.ReadPoints(cells, XCell, sp.Labels, table)
        If values Is Nothing Then Exit Sub
        Dim report As New PlotTableReport()
        report.WriteTable(sp.Labels.T, "", {"", "N", "Minimum", "Maximum"}, table)
        sp.EditInteractive = CInt(cells(PlotCell + 1).Values(0))
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        Dim settings As String = CStr(cells(PlotCell).Values(0))
        PlotWriter2.AddMetaFile(sp, plotCount, fileNames, "SurfacePlot")
        PlotWriter2.EditSettings(AppContext.ActiveDocument.SurfacePlot3DFrm, AppContext.ActiveDocument.SurfacePlot3DFrm.PlotSetup3D, sp, Nothing, settings)
        cells(PlotCell).Values(0) = settings
        Plot3D.DrawSurface(sp, Enumerable.Range(1, values(1).Count - 1).Select(Function(k) New Double() {values(1)(k), values(2)(k), values(3)(k)}).ToList())
        report.WritePictures(sp.Labels.T, plotCount, fileNames)
        report.Finish(panel)
    End Sub

End Class
End Namespace
