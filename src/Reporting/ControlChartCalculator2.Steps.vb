Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function IsRowIncluded(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, _chartParams)
    End Function

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function UsableRow(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, _chartParams)
    End Function

    ''' <summary>The rulers the report's tables use (slots 1 to 15), set after the document is reset.</summary>
    Private Sub SetReportRulers()
        ReportPrinter.SetStandardRulers(_rulers, 15)
    End Sub

End Class
End Namespace
