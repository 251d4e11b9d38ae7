Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder4

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function IsRowValid(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, QcParams)
    End Function

End Class
End Namespace
