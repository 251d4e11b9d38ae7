Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder4

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function IsRowValid(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, QcParams)
    End Function

    ''' <summary>The rulers the report's tables use (slots 1 to 8), set after the document is reset.</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(RulerItems, 8)
    End Sub

End Class
End Namespace
