Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The bar chart window of the procedure panels (graph items 71 and 72, told apart by
''' FormKind).
''' </summary>
Public NotInheritable Class BarChartFrm
    Inherits ChartDialog

    ''' <summary>
    ''' The chart kind the panel's graph button sets.
    ''' </summary>
    Friend Structure OptionsType
        Dim PlotType As ReportWriter4.FormOption
    End Structure

    Friend ChartSetup As PlotSetupType

    ''' <summary>
    ''' The chart the panel's graph item asks for.
    ''' </summary>
    Friend FormKind As Enums._FormType
    Friend ChartOptions As OptionsType

    Protected Overrides Function LoadSetup() As String
        Return ChartSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        ChartSetup.InString = inString
    End Sub

End Class
End Namespace
