' Packs the scatter-plot parameters, point array and input text into a forest-plot input, prepares
' the forest form with that text, then passes everything to ForestPlot.RunInBackground with a new
' BackgroundWorker.
Imports Nevron.Chart.WinForm
Imports Nevron.Chart

Namespace Reporting
Partial Friend NotInheritable Class PlotBuilder
    Private Sub StartForestPlot(ByRef plotSubType As PlotWriter.ChartState, ByRef spl As ScatterPlots.SpInParmsType, ByRef xydata() As ForestPlot.ForestPlotArrayType, ByRef inString As String, ByRef FStruct As ForestPlot.ForestDataStructure, ByRef ResultsThere() As Integer)

        Dim Loc_SPL As New ScatterPlots.SpInParmsType
        Loc_SPL = spl.Clone

        Dim Parms As New ForestPlot.ForestPlotStructure
        Dim inStruct As New ForestPlot.ForestPlotInStructure

        inStruct.SPL = Loc_SPL
        inStruct.XYData = xydata.Clone
        inStruct.InString = inString
        ' The chart state becomes the forest subtype by its underlying value, so both enums must
        ' keep matching numbering.
        Parms.PlotSubType = CType(plotSubType, FENBEFEN.Enums._ForestSubType)

        Parms.SetupForm(FENBEFEN.Enums._FormType.ForestPlotFrm, inString)

        Dim BGW As New System.ComponentModel.BackgroundWorker()

        ForestPlot.RunInBackground(inStruct, Parms, BGW, FStruct, ResultsThere)

    End Sub


End Class
End Namespace
