Namespace FENBEFEN
''' <summary>
''' The Pareto chart window of the procedure panels (graph item 73).
''' </summary>
Public NotInheritable Class ParetoFrm
    Inherits ChartDialog

    Friend ChartSetup As PlotSetupType

    ''' <summary>
    ''' The chart the panel's graph item asks for.
    ''' </summary>
    Friend FormKind As Enums._FormType

    Protected Overrides Function LoadSetup() As String
        Return ChartSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        ChartSetup.InString = inString
    End Sub

End Class
End Namespace
