Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder2

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function IsRowValid(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, ChartParams)
    End Function

End Class
End Namespace
