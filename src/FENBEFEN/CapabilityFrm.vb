Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The process capability chart window of the procedure panels (graph item 85).
''' </summary>
Public NotInheritable Class CapabilityFrm
    Inherits ChartDialog

    ''' <summary>
    ''' The line style the panel's graph button sets.
    ''' </summary>
    Friend Structure OptionsType
        Dim PlotType As DensityPlotTypes.PlotLineStyles
    End Structure

    Friend CapabilitySetup As PlotSetupType
    Friend CapabilityOptions As OptionsType

    Protected Overrides Function LoadSetup() As String
        Return CapabilitySetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        CapabilitySetup.InString = inString
    End Sub

End Class
End Namespace
