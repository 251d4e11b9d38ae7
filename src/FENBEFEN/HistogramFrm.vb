Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The histogram window. The procedure panels (graph item 47) fill PlotSetup;
''' PlotRenderer.CreateHistogram fills ScatterBase with the values as well, and the window then
''' shows the histogram that HistogramDefinitions draws from them.
''' </summary>
Public NotInheritable Class HistogramFrm
    Inherits ChartDialog

    Friend PlotSetup As PlotSetupType
    Friend ScatterBase As PlotSetupType

    ''' <summary>
    ''' Set to 1 before the window opens: HistogramMode by the procedure panels, InitMode by
    ''' CreateHistogram.
    ''' </summary>
    Friend HistogramMode As Integer
    Friend InitMode As Integer

    Friend ReadOnly Property Cancel As Boolean
        Get
            Return Aborted
        End Get
    End Property

    Protected Overrides Function LoadSetup() As String
        If ScatterBase.XYData IsNot Nothing Then Return ScatterBase.InString
        Return PlotSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        PlotSetup.InString = inString
        ScatterBase.InString = inString
    End Sub

    Protected Overrides Sub RenderPlot(ByVal inString As String, ByVal fileName As String)
        If ScatterBase.XYData Is Nothing Then Exit Sub
        Dim spl As ScatterPlots.SpInParmsType = CType(ScatterBase.SPL.Clone, ScatterPlots.SpInParmsType)
        Dim xyData() As ScatterPlots.PlotArrayType = CType(ScatterBase.XYData.Clone, ScatterPlots.PlotArrayType())
        spl.MetaFileName = fileName
        HistogramDefinitions.CmdInitInitialize(spl, xyData, inString)
    End Sub

End Class
End Namespace
