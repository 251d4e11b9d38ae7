Namespace Reporting
Partial Friend NotInheritable Class ChartCalculator

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function CheckRowIncluded(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, Parameters)
    End Function

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function SubgroupInUse(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, Parameters)
    End Function

End Class
End Namespace
