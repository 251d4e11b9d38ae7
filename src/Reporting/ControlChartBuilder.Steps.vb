Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function IsRowIncluded(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, Parameters)
    End Function

    ''' <summary>The rulers the report's tables use (slots 1 to 15), set after the document is reset.</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(Rulers, 15)
    End Sub

End Class
End Namespace
