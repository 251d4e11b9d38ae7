Namespace FENBEFEN
''' <summary>
''' The profile plot window of the procedure panels (graph item 77).
''' </summary>
Public NotInheritable Class ProfilePlotFrm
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
