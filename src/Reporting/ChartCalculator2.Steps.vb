Namespace Reporting
Partial Friend NotInheritable Class ChartCalculator2

    ''' <summary>The rulers the report's tables use (slots 1 to 8), set after the document is reset.</summary>
    Private Sub ShowColumnInfo()
        ReportPrinter.SetStandardRulers(Rulers, 8)
    End Sub

End Class
End Namespace
