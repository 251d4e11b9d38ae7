Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The mosaic plot window of the procedure panels (graph item 86).
''' </summary>
Public NotInheritable Class MosaicPlotFrm
    Inherits ChartDialog

    ''' <summary>
    ''' The chart kind the panel's graph button sets.
    ''' </summary>
    Friend Structure OptionsType
        Dim PlotType As ReportWriter4.FormOption
    End Structure

    Friend MosaicSetup As PlotSetupType

    ''' <summary>
    ''' The chart the panel's graph item asks for.
    ''' </summary>
    Friend FormKind As Enums._FormType
    Friend MosaicOptions As OptionsType

    Protected Overrides Function LoadSetup() As String
        Return MosaicSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        MosaicSetup.InString = inString
    End Sub

End Class
End Namespace
