Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport

    ''' <summary>The rulers the report's tables use (slots 1 to 8).</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(Rulers, 8)
    End Sub

End Class
End Namespace
