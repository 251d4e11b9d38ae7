Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The forest plot window. The procedure panels (graph item 84) fill ChartSetup and
''' ChartOptions. The meta-analysis procedures fill one of InParms, ForestInput or PlotInput with
''' the plotted rows, the matching Plot, FORPLT or PlotOptions, the row list (FData or ForestData)
''' and the row numbers (ErrorKey, RowNumbers or RowCounts); the window then shows the forest
''' plot that ForestPlot draws from them.
''' </summary>
Public NotInheritable Class ForestPlotFrm
    Inherits ChartDialog

    Friend ChartSetup, InParms, ForestInput, PlotInput As ForestPlot.ForestPlotInStructure
    Friend ChartOptions, Plot, FORPLT, PlotOptions As ForestPlot.ForestPlotStructure
    Friend FData, ForestData As ForestPlot.ForestDataStructure
    Friend ErrorKey(), RowNumbers(), RowCounts() As Integer
    Friend FormKind As Enums._FormType

    ''' <summary>
    ''' The input the caller filled, taken when the window loads, with its plot, rows and row
    ''' numbers.
    ''' </summary>
    Private _input As ForestPlot.ForestPlotInStructure
    Private _plot As ForestPlot.ForestPlotStructure
    Private _data As ForestPlot.ForestDataStructure
    Private _rows() As Integer

    Friend ReadOnly Property OutPutCancelled As Boolean
        Get
            Return Aborted
        End Get
    End Property

    Friend ReadOnly Property Cancelled As Boolean
        Get
            Return Aborted
        End Get
    End Property

    Protected Overrides Function LoadSetup() As String
        If InParms.XYData IsNot Nothing Then
            _input = InParms : _plot = Plot : _data = FData : _rows = ErrorKey
        ElseIf ForestInput.XYData IsNot Nothing Then
            _input = ForestInput : _plot = FORPLT : _data = ForestData : _rows = RowNumbers
        ElseIf PlotInput.XYData IsNot Nothing Then
            _input = PlotInput : _plot = PlotOptions : _data = ForestData : _rows = RowCounts
        Else
            _input = ChartSetup : _plot = ChartOptions
        End If
        Return _input.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        ChartSetup.InString = inString
        InParms.InString = inString
        ForestInput.InString = inString
        PlotInput.InString = inString
    End Sub

    Protected Overrides Sub RenderPlot(ByVal inString As String, ByVal fileName As String)
        If _input.XYData Is Nothing Then Exit Sub
        Dim input As ForestPlot.ForestPlotInStructure
        Dim plot As ForestPlot.ForestPlotStructure = _plot
        input.SPL = CType(_input.SPL.Clone, ScatterPlots.SpInParmsType)
        input.SPL.MetaFileName = fileName
        input.XYData = CType(_input.XYData.Clone, ForestPlot.ForestPlotArrayType())
        input.InString = inString
        plot.SetupForm(Enums._FormType.ForestPlotFrm, inString)
        ForestPlot.RunForestPlot(input, plot, New System.ComponentModel.BackgroundWorker, _data, _rows)
    End Sub

End Class
End Namespace
