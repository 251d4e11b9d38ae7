Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The correlogram window of the procedure panels (graph item 79).
''' </summary>
Public NotInheritable Class CorrelogramFrm
    Inherits ChartDialog

    ''' <summary>
    ''' The chart kind the panel's graph button sets.
    ''' </summary>
    Friend Structure OptionsType
        Dim PlotType As PlotWriter.ChartState
    End Structure

    Friend CorrelogramSetup As PlotSetupType
    Friend CorrelogramOptions As OptionsType

    Protected Overrides Function LoadSetup() As String
        Return CorrelogramSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        CorrelogramSetup.InString = inString
    End Sub

End Class
End Namespace
