Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function CheckRowIncluded(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, _chartParams)
    End Function

    ''' <summary>The rulers the report's tables use (slots 1 to 15), set after the document is reset.</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(_rulers, 15)
    End Sub

    ''' <summary>The out-of-control points of stage ColumnIndex (ControlChartRules.WriteExceptionRows).</summary>
    Private Sub WriteExceptionRows()
        ControlChartRules.WriteExceptionRows(ColumnIndex, _chartParams, ChartTypes, _caseNames, _restrainedDofs(ColumnIndex), _supportNodes(ColumnIndex), _decimalPlaces, _noteTexts, _rulers, _rulerCount2, _sectionList, _heType, _panelForm)
    End Sub

End Class
End Namespace
