' Builds a forest plot's input from the caller's parameters and data, prepares the plot form for
' the requested subtype, then passes both to ForestPlot.ForestPlot for drawing.
Imports System.ComponentModel
Imports FENBEFEN.Enums

Namespace Reporting
    Partial Friend NotInheritable Class PlotReportBuilder

#Region " Forest Plot"

        ''' <summary>
        ''' Main call for forest plots.
        ''' </summary>
        Private Sub StartForestPlot(ByRef PlotSubType As _ForestSubType, _
                                    ByRef sp As ScatterPlots.SpInParmsType, _
                                    ByRef XYData() As ForestPlot.ForestPlotArrayType, _
                                    ByRef InString As String, _
                                    ByRef DataStructure As ForestPlot.ForestDataStructure, _
                                    ByRef ForestSubgroupIDs() As Integer)
            Dim Forest As New ForestPlot.ForestPlotStructure
            Dim ForestIn As ForestPlot.ForestPlotInStructure

            ForestIn.SPL = sp.Clone
            ' Array Clone yields a separate array, so replacing elements in ForestIn.XYData leaves
            ' the caller's array unchanged.
            ForestIn.XYData = XYData.Clone
            ForestIn.InString = InString

            Forest.PlotSubType = PlotSubType
            Forest.SetupForm(_FormType.ForestPlotFrm, InString)

            ' A new BackgroundWorker is created here, so no other code holds a reference to it.
            ForestPlot.ForestPlot(ForestIn, Forest, New BackgroundWorker, DataStructure, ForestSubgroupIDs)
        End Sub

#End Region


    End Class
End Namespace
