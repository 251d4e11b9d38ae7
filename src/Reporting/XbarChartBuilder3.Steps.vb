Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder3

    ''' <summary>The row-range prefix of a section title, as the other charts write it.</summary>
    Private ReadOnly Property RString As String
        Get
            Return StringTable.GetString(987166)
        End Get
    End Property

    ''' <summary>The stage prefix of a section title, as the other charts write it.</summary>
    Private ReadOnly Property CLevels As String
        Get
            Return StringTable.GetString(920774)
        End Get
    End Property

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function RowXbarLimSub(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, _chartParams)
    End Function

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function CheckRowIncluded(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, _chartParams)
    End Function

    ''' <summary>The rulers the report's tables use (slots 1 to 15), set after the document is reset.</summary>
    Private Sub InitializeReport()
        ReportPrinter.SetStandardRulers(_rulers, 15)
    End Sub

    ''' <summary>The out-of-control points of section FirstSection (ControlChartRules.WriteExceptionRows).</summary>
    Private Sub WriteExceptionRows()
        ControlChartRules.WriteExceptionRows(FirstSection, _chartParams, BarTypes, FirstNames, OrderIndexes(FirstSection), RankIndexes(FirstSection), StartIndex, LabelTexts, _rulers, SectionCount, SectionList, HeInfo, _panelForm)
    End Sub

End Class
End Namespace
