Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport2

    ''' <summary>The rulers the report's tables use (slots 1 to 5).</summary>
    Private Sub InitRulers()
        ReportPrinter.SetStandardRulers(_rulers, 5)
    End Sub

End Class
End Namespace
