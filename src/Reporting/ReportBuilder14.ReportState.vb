Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14

    ''' <summary>
    ''' The model results, as the analysis of variance table reads them.
    ''' </summary>
    Private ReadOnly Property ReportState As BootSettings.MRType
        Get
            Return _model
        End Get
    End Property

End Class
End Namespace
