Namespace FENBEFEN
''' <summary>
''' The 3D surface plot window of the procedure panels (graph item 53).
''' </summary>
Public NotInheritable Class SurfacePlot3DFrm
    Inherits ChartDialog

    Friend PlotSetup3D As PlotSetupType

    Protected Overrides Function LoadSetup() As String
        Return PlotSetup3D.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        PlotSetup3D.InString = inString
    End Sub

End Class
End Namespace
