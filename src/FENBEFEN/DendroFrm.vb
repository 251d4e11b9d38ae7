Namespace FENBEFEN
''' <summary>
''' The dendrogram window of the procedure panels (graph item 83).
''' </summary>
Public NotInheritable Class DendroFrm
    Inherits ChartDialog

    Friend DendroSetup As PlotSetupType

    Protected Overrides Function LoadSetup() As String
        Return DendroSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        DendroSetup.InString = inString
    End Sub

End Class
End Namespace
