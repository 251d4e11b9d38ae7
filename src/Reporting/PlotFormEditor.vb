Namespace Reporting
''' <summary>
''' The Deming regression plots: the points of each group with the group's fitted line, written as
''' the scatter plots are (PlotWriter2), after the scatter plot window has edited the settings.
''' </summary>
Module PlotFormEditor

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' Writes rows 1 to sp.NumRows into a new metafile, whose name is added to metaFileNames
    ''' (numMetaFiles counts them), with the line Beta(0) + Beta(1) x of each group of sp.Deming
    ''' whose fit did not fail (the points' Group numbers index sp.Deming.Group).
    ''' </summary>
    Sub WriteDemingPlot(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numMetaFiles As Integer, ByRef metaFileNames() As String, ByRef inString As String, ByRef panel As FENBEFEN.PanelFrm)
        PlotWriter2.AddMetaFile(sp, numMetaFiles, metaFileNames, "ScatterPlot")
        Dim window As FENBEFEN.ScatterPlotFrm1 = AppContext.ActiveDocument.ScatterPlotFrm1
        PlotWriter2.EditSettings(window, window.PlotSetup, sp, data, inString)
        Dim groups() As Regression.DemingRegGroupType = sp.Deming.Group
        PlotWriter2.DrawScatterPlot(sp, data, False,
            Function(group As Integer, x As Double) As Double
                If groups Is Nothing OrElse group >= groups.Length Then Return Missing
                With groups(group)
                    If .BetaError OrElse .Beta Is Nothing Then Return Missing
                    Return .Beta(0) + .Beta(1) * x
                End With
            End Function)
    End Sub

    Sub ShowPlot(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numMetaFiles As Integer, ByRef metaFileNames() As String, ByRef inString As String, ByRef panel As FENBEFEN.PanelFrm)
        WriteDemingPlot(sp, data, numMetaFiles, metaFileNames, inString, panel)
    End Sub

    Sub EditPlot(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numMetaFiles As Integer, ByRef metaFileNames() As String, ByRef inString As String, ByRef panel As FENBEFEN.PanelFrm)
        WriteDemingPlot(sp, data, numMetaFiles, metaFileNames, inString, panel)
    End Sub

End Module
End Namespace
