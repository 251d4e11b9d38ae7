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

End Class
End Namespace
