Namespace FENBEFEN
''' <summary>
''' The group sequential boundary plot window of the procedure panels (graph item 74).
''' </summary>
Public NotInheritable Class GSPlotFrm
    Inherits ChartDialog

    Friend GSSetup As PlotSetupType

    Protected Overrides Function LoadSetup() As String
        Return GSSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        GSSetup.InString = inString
    End Sub

End Class
End Namespace
