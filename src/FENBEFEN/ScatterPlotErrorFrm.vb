Namespace FENBEFEN
''' <summary>
''' The scatter plot with error bars window of the procedure panels (graph item 54).
''' </summary>
Public NotInheritable Class ScatterPlotErrorFrm
    Inherits ChartDialog

    Friend PlotSetup As PlotSetupType

    Protected Overrides Function LoadSetup() As String
        Return PlotSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        PlotSetup.InString = inString
    End Sub

End Class
End Namespace
