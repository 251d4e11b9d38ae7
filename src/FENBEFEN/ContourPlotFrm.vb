Namespace FENBEFEN
''' <summary>
''' The contour plot window of the procedure panels (graph item 78).
''' </summary>
Public NotInheritable Class ContourPlotFrm
    Inherits ChartDialog

    ''' <summary>
    ''' The contour kind the panel's graph button sets.
    ''' </summary>
    Friend Structure OptionsType
        Dim PlotSubType As Enums._ContourSubType
    End Structure

    Friend ContourSetup As PlotSetupType
    Friend ContourOptions As OptionsType

    Protected Overrides Function LoadSetup() As String
        Return ContourSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        ContourSetup.InString = inString
    End Sub

End Class
End Namespace
