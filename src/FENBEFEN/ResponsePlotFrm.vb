Namespace FENBEFEN
''' <summary>
''' The response plot window of the procedure panels (graph item 60).
''' </summary>
Public NotInheritable Class ResponsePlotFrm
    Inherits ChartDialog

    Friend ResponseSetup As PlotSetupType

    Protected Overrides Function LoadSetup() As String
        Return ResponseSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        ResponseSetup.InString = inString
    End Sub

End Class
End Namespace
