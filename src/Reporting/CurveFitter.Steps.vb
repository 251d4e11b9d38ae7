Namespace Reporting
    Partial Friend NotInheritable Class CurveFitter

        ''' <summary>The rulers the report's tables use (slots 1 to 10).</summary>
        Private Sub InitializeRulers()
            ReportPrinter.SetStandardRulers(RulerTypes, 10)
        End Sub

    End Class
End Namespace
