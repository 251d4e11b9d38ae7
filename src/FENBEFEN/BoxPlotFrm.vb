Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The box plot window, shared by the box, density, dot, error bar, histogram, percentile and
''' combination plots (FormKind tells them apart). The procedure panels fill BoxSetup; the
''' procedures fill BoxPlot or Temp with the plotted rows as well, and the window then shows the
''' plot that BoxPlotRendering draws from them.
''' </summary>
Public NotInheritable Class BoxPlotFrm
    Inherits ChartDialog

    Friend BoxSetup As PlotSetupType
    Friend BoxPlot As PlotSetupType
    Friend Temp As BoxPlotRendering.BoxPlotInStructure

    Friend FormKind As Enums._FormType
    Friend ProcDataInputType As Enums._ProcDataInputType

    ''' <summary>
    ''' FormKind as the procedures give it, from their plot settings.
    ''' </summary>
    Friend Property Formtype As Integer
        Get
            Return FormKind
        End Get
        Set(ByVal value As Integer)
            FormKind = CType(value, Enums._FormType)
        End Set
    End Property

    Friend ReadOnly Property Canceled As Boolean
        Get
            Return Aborted
        End Get
    End Property

    Protected Overrides Function LoadSetup() As String
        If Temp.XYData IsNot Nothing Then Return Temp.InString
        If BoxPlot.XYData IsNot Nothing Then Return BoxPlot.InString
        Return BoxSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        BoxSetup.InString = inString
        BoxPlot.InString = inString
        Temp.InString = inString
    End Sub

    Protected Overrides Sub RenderPlot(ByVal inString As String, ByVal fileName As String)
        Dim input As BoxPlotRendering.BoxPlotInStructure
        If Temp.XYData IsNot Nothing Then
            input = CType(Temp.Clone, BoxPlotRendering.BoxPlotInStructure)
        ElseIf BoxPlot.XYData IsNot Nothing Then
            input.SPL = CType(BoxPlot.SPL.Clone, ScatterPlots.SpInParmsType)
            input.XYData = CType(BoxPlot.XYData.Clone, ScatterPlots.PlotArrayType())
        Else
            Exit Sub
        End If
        input.InString = inString
        input.SPL.MetaFileName = fileName
        Dim plot As BoxPlotRendering.BoxPlotStructure
        plot.PreparePlot(Formtype, ProcDataInputType, inString)
        BoxPlotRendering.DrawBoxPlot(input, plot, New System.ComponentModel.BackgroundWorker)
    End Sub

End Class
End Namespace
