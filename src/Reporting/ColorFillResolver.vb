Namespace Reporting
''' <summary>
''' The response surface contour plot of the contour procedure.
''' </summary>
Module ColorFillResolver

    ''' <summary>
    ''' Writes the contour plot of grid points 1 to count (x, y and the predicted z) into a new
    ''' metafile: each grid cell filled in a color running from blue (lowest z) to red (highest),
    ''' titled with the label substitutes. The settings are in cells(specRow) and the editing
    ''' choice in cells(editRow); the contour plot window edits them first.
    ''' </summary>
    Sub CreateContourPlot(ByVal subType As FENBEFEN.Enums._ContourSubType, ByVal count As Integer, ByVal x() As Double, ByVal y() As Double, ByVal z() As Double, ByVal labels As ScatterPlots.LabelSubstitutesType, ByRef numPlots As Integer, ByRef fileNames() As String, ByVal editRow As Integer, ByVal specRow As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        If count <= 0 Then Exit Sub
        Dim sp As ScatterPlots.SpInParmsType
        sp.Labels = labels
        sp.NumGroups = 1
        ReDim sp.GroupName(1)
        sp.NumRows = count
        sp.EditInteractive = CInt(cells(editRow).Values(0))
        sp.PlotSubType = CInt(subType)
        Dim grid(count) As ScatterPlots.PlotArrayType
        For point As Integer = 1 To count
            grid(point) = New ScatterPlots.PlotArrayType With {.X = x(point), .Y = y(point), .Z = z(point), .Group = 1, .F = 1, .W = 1}
        Next
        PlotWriter2.AddMetaFile(sp, numPlots, fileNames, "ContourPlot")
        Dim window As FENBEFEN.ContourPlotFrm = AppContext.ActiveDocument.ContourPlotFrm
        window.ContourOptions.PlotSubType = subType
        Dim inString As String = CStr(cells(specRow).Values(0))
        PlotWriter2.EditSettings(window, window.ContourSetup, sp, grid, inString)
        cells(specRow).Values(0) = inString
        PlotWriter2.DrawContourPlot(sp, grid)
    End Sub

End Module
End Namespace
