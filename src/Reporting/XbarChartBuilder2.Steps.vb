Namespace Reporting
    Partial Friend NotInheritable Class XbarChartBuilder2

        ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
        Private Function IsRowValid(ByVal row As Integer) As Boolean
            Return ControlChartRules.KeepsRow(row, ChartParameters)
        End Function

        ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
        Private Function UseThisRow(ByVal row As Integer) As Boolean
            Return ControlChartRules.KeepsRow(row, ChartParameters)
        End Function

        ''' <summary>The rulers the report's tables use (slots 1 to 15), set after the document is reset.</summary>
        Private Sub PrepareReport()
            ReportPrinter.SetStandardRulers(_rulers, 15)
        End Sub

        ''' <summary>The out-of-control points of segment ChartIndex (ControlChartRules.WriteExceptionRows).</summary>
        Private Sub WriteExceptionRows()
            ControlChartRules.WriteExceptionRows(ChartIndex, ChartParameters, ChartStatistics, RunLabels, _classMarks(ChartIndex), _sampleOrder(ChartIndex), _iterationCount, _columnHeaders, _rulers, _sectionCount, _sectionList, _header, ChartPanel)
        End Sub

    End Class
End Namespace
