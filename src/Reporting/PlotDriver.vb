Namespace Reporting
''' <summary>
''' The boundary plot of the group sequential procedures.
''' </summary>
Module PlotDriver

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' Writes the group sequential plot of looks 1 to sp.NumRows into a new metafile: the test
    ''' statistic (Y) of each look and, from GS(0) of each row, the two efficacy and two futility
    ''' boundaries, each joined across the looks at their X (sample size for plot type 2,
    ''' information for 0). The group sequential plot window edits the settings inString first.
    ''' </summary>
    Sub PlotSpline(ByVal plotType As Integer, ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numPlots As Integer, ByRef fileNames() As String, ByRef inString As String, ByRef panel As FENBEFEN.PanelFrm)
        PlotWriter2.AddMetaFile(sp, numPlots, fileNames, "GroupSequentialPlot")
        sp.GSParms.GSPlotType = plotType
        Dim window As FENBEFEN.GSPlotFrm = AppContext.ActiveDocument.GSPlotFrm
        PlotWriter2.EditSettings(window, window.GSSetup, sp, data, inString)
        Dim series As New List(Of ScatterPlots.PlotArrayType)
        For row As Integer = 1 To Math.Min(sp.NumRows, data.Length - 1)
            Dim look As ScatterPlots.PlotArrayType = data(row)
            Dim values() As Double = {look.Y, Missing, Missing, Missing, Missing}
            If look.GS IsNot Nothing AndAlso look.GS.Length > 0 Then
                values = {look.Y, look.GS(0).Eff1, look.GS(0).Eff2, look.GS(0).Fut1, look.GS(0).Fut2}
            End If
            For group As Integer = 0 To 4
                If values(group) = Missing Then Continue For
                series.Add(New ScatterPlots.PlotArrayType With {.X = look.X, .Y = values(group), .Group = group + 1, .F = 1, .W = 1})
            Next
        Next
        Dim plotted As ScatterPlots.SpInParmsType = CType(sp.Clone, ScatterPlots.SpInParmsType)
        plotted.NumGroups = 5
        plotted.GroupName = {"", If(sp.GroupName IsNot Nothing AndAlso sp.GroupName.Length > 1, sp.GroupName(1), ""), "Eff1", "Eff2", "Fut1", "Fut2"}
        plotted.NumRows = series.Count
        series.Insert(0, Nothing)
        PlotWriter2.DrawScatterPlot(plotted, series.ToArray(), True)
    End Sub

End Module
End Namespace
