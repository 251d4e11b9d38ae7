Namespace Reporting
Partial Friend NotInheritable Class ChartCalculator

    ''' <summary>The out-of-control points of subgroup LayoutRows (ControlChartRules.WriteExceptionRows).</summary>
    Private Sub WriteExceptionRows()
        ' LayoutRows picks the subgroup and also indexes ElementIndices and NodeIndices, so it
        ' must be a valid index into both arrays before this call.
        ControlChartRules.WriteExceptionRows(LayoutRows, Parameters, Bars, ColumnHeaders, ElementIndices(LayoutRows), NodeIndices(LayoutRows), IterationCount, WarningMessages, _rulers, SectionListCount, SectionList, SectionElement, Panel)
    End Sub

End Class
End Namespace
