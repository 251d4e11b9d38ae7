Namespace Reporting
Partial Friend NotInheritable Class AnalysisReport

    ''' <summary>
    ''' The analysis settings and results, as the summary and cross tables read them.
    ''' </summary>
    Private ReadOnly Property ReportState As Cox.InputData
        Get
            Return Parameters2
        End Get
    End Property

End Class
End Namespace
