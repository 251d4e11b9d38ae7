Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder4

    ''' <summary>The chart of the second pass, drawn after its values are stored.</summary>
    Private Sub DrawSecondPassChart()
        WriteNoteAndXbarChart()
    End Sub

    ''' <summary>
    ''' The report's section of each stage: when its option is set (PanelIndex), the points outside
    ''' their limits between the stage's first and last rows (ControlChartRules.WriteLimitExceptions).
    ''' </summary>
    Private Sub DrawCharts()
        If PanelIndex = 0 Then Exit Sub
        For stage As Integer = 1 To PointCountX
            ControlChartRules.WriteLimitExceptions(stage, QcParams, XbarItems, ColumnNames, ResultCounts(stage), ResultIndexes(stage), GridColumns, RulerItems, PointCountY, SectionItems, HeaderInfo)
        Next stage
    End Sub

End Class
End Namespace
