Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder5

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function HasValidData(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, _chartParams)
    End Function

    ''' <summary>The rulers the report's sections use (slots 1 to 8), set after the document is reset.</summary>
    Private Sub InitRulers()
        ReportPrinter.SetStandardRulers(_rulers, 8)
    End Sub

    ''' <summary>
    ''' The report's section of each stage: when its option is set (_sectionCount), the points
    ''' outside their limits between the stage's first and last rows
    ''' (ControlChartRules.WriteLimitExceptions).
    ''' </summary>
    Private Sub BuildReportSections()
        If _sectionCount = 0 Then Exit Sub
        For stage As Integer = 1 To _flagOne
            ControlChartRules.WriteLimitExceptions(stage, _chartParams, _xbarData, _labelsA, _permutation(stage), _ranks(stage), _flagFive, _rulers, _flagTwo, _sectionLists, _heInfo)
        Next stage
    End Sub

End Class
End Namespace
