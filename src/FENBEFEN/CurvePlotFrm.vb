Namespace FENBEFEN
''' <summary>
''' The curve plot window of the procedure panels (graph item 59).
''' </summary>
Public NotInheritable Class CurvePlotFrm
    Inherits ChartDialog

    Friend CurveSetup As PlotSetupType

    Protected Overrides Function LoadSetup() As String
        Return CurveSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        CurveSetup.InString = inString
    End Sub

End Class
End Namespace
