Namespace Reporting
    Partial Friend NotInheritable Class XbarChartCalculator

        ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
        Private Function IsDataOK(ByVal row As Integer) As Boolean
            Return ControlChartRules.KeepsRow(row, _parameters)
        End Function

        ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
        Private Function IsValidSubgroup(ByVal row As Integer) As Boolean
            Return ControlChartRules.KeepsRow(row, _parameters)
        End Function

        ''' <summary>The rulers the report's tables use (slots 1 to 15), set after the document is reset.</summary>
        Private Sub PrepareReport()
            ReportPrinter.SetStandardRulers(_rulers, 15)
        End Sub

        ''' <summary>The out-of-control points of segment _rowIndex (ControlChartRules.WriteExceptionRows).</summary>
        Private Sub WriteExceptionRows()
            ControlChartRules.WriteExceptionRows(_rowIndex, _parameters, XbarPoints, Names, SupportIds(_rowIndex), NodeIds(_rowIndex), StepIndex, _messages, _rulers, Sampling, SectionList, HeadKind, _panel)
        End Sub

    End Class
End Namespace
