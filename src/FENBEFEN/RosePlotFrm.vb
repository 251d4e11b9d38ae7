Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The rose diagram window. The procedure panels (graph item 80) fill PlotSetup; the circular
''' statistics procedures fill RosePlotInf, Parms, InParms or RosePlotIn1 with the angles as well,
''' and the window then shows the rose that RosePlotRenderer draws from them.
''' </summary>
Public NotInheritable Class RosePlotFrm
    Inherits ChartDialog

    Friend PlotSetup, RosePlotInf, Parms, InParms, RosePlotIn1 As ScatterPlots.RosePlotInType

    ''' <summary>
    ''' The input the caller filled, taken when the window loads.
    ''' </summary>
    Private _input As ScatterPlots.RosePlotInType

    Friend ReadOnly Property Cancel As Boolean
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
        _input = PlotSetup
        For Each candidate As ScatterPlots.RosePlotInType In New ScatterPlots.RosePlotInType() {RosePlotInf, Parms, InParms, RosePlotIn1}
            If candidate.XYData IsNot Nothing Then _input = candidate
        Next
        If Len(_input.InString) > 0 Then Return _input.InString
        Dim defaults As ScatterPlots.RosePlotType
        defaults.Initialize("")
        Return defaults.Serialize()
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        PlotSetup.InString = inString
        RosePlotInf.InString = inString
        Parms.InString = inString
        InParms.InString = inString
        RosePlotIn1.InString = inString
    End Sub

    Protected Overrides Sub RenderPlot(ByVal inString As String, ByVal fileName As String)
        If _input.XYData Is Nothing Then Exit Sub
        Dim roseIn As ScatterPlots.RosePlotInType
        Dim plot As ScatterPlots.RosePlotType
        roseIn.SPL = CType(_input.SPL.Clone, ScatterPlots.SpInParmsType)
        roseIn.SPL.MetaFileName = fileName
        roseIn.XYData = CType(_input.XYData.Clone, ScatterPlots.PlotArrayType())
        roseIn.InString = inString
        plot.Initialize(inString)
        RosePlotRenderer.PlotRose(roseIn, plot, New System.ComponentModel.BackgroundWorker)
    End Sub

End Class
End Namespace
