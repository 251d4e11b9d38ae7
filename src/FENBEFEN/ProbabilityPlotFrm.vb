Namespace FENBEFEN
''' <summary>
''' The probability plot window of the procedure panels (graph item 58).
''' </summary>
Public NotInheritable Class ProbabilityPlotFrm
    Inherits ChartDialog

    Friend ProbabilitySetup As PlotSetupType

    Protected Overrides Function LoadSetup() As String
        Return ProbabilitySetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        ProbabilitySetup.InString = inString
    End Sub

End Class
End Namespace
