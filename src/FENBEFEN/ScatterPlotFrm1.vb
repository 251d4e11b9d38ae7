Namespace FENBEFEN
''' <summary>
''' The scatter plot window of the procedure panels (graph items 46 and 50).
''' </summary>
Public NotInheritable Class ScatterPlotFrm1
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
