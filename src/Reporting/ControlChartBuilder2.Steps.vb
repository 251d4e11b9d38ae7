Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder2

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function QXValid(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, _chartParams)
    End Function

End Class
End Namespace
