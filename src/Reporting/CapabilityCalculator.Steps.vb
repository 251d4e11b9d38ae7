Namespace Reporting
Partial Friend NotInheritable Class CapabilityCalculator

    ''' <summary>The rulers the report's tables use (slots 1 to 8), set after the document is reset.</summary>
    Private Sub InitializeOutput()
        ReportPrinter.SetStandardRulers(Rulers, 8)
    End Sub

End Class
End Namespace
