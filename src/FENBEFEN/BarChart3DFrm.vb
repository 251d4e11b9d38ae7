Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The 3D bar chart window of the procedure panels (graph items 56 and 57, told apart by
''' FormKind3D).
''' </summary>
Public NotInheritable Class BarChart3DFrm
    Inherits ChartDialog

    ''' <summary>
    ''' The chart kind the panel's graph button sets.
    ''' </summary>
    Friend Structure OptionsType
        Dim PlotType As ReportWriter4.FormOption
    End Structure

    Friend Chart3DSetup As PlotSetupType

    ''' <summary>
    ''' The chart the panel's graph item asks for.
    ''' </summary>
    Friend FormKind3D As Enums._FormType
    Friend Chart3DOptions As OptionsType

    Protected Overrides Function LoadSetup() As String
        Return Chart3DSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        Chart3DSetup.InString = inString
    End Sub

End Class
End Namespace
