Namespace Reporting
Partial Friend NotInheritable Class ChartLimitCalculator

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function IsRowIncluded(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, Parameters)
    End Function

End Class
End Namespace
