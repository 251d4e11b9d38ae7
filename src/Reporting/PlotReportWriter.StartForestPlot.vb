' Builds the input and form structures for a forest plot from the caller's parameters, data and
' text, then hands them to ForestPlot.RunForestPlot.
Imports System.ComponentModel

Namespace Reporting
Partial Friend NotInheritable Class PlotReportWriter

    Private Sub StartForestPlot(ByRef subType As PlotWriter.ChartState, ByRef parms As ScatterPlots.SpInParmsType, ByRef plotData() As ForestPlot.ForestPlotArrayType, ByRef inString As String, ByRef forestData As ForestPlot.ForestDataStructure, ByRef indexes() As Integer)

        Dim clonedParms = parms.Clone
        Dim plotStructure As New ForestPlot.ForestPlotStructure
        Dim inStructure As New ForestPlot.ForestPlotInStructure

        inStructure.SPL = CType(clonedParms, ScatterPlots.SpInParmsType)
        ' Array Clone gives the plot its own array, so reassigning slots in the caller's plotData
        ' afterwards does not change it.
        inStructure.XYData = CType(plotData.Clone, ForestPlot.ForestPlotArrayType())
        inStructure.InString = inString
        plotStructure.PlotSubType = subType
        plotStructure.SetupForm(FENBEFEN.Enums._FormType.ForestPlotFrm, inString)
        ' A new worker is created on every call and passed to RunForestPlot.
        Dim worker As New BackgroundWorker
        ForestPlot.RunForestPlot(inStructure, plotStructure, worker, forestData, indexes)

    End Sub

End Class
End Namespace
