Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder4

    ''' <summary>Whether the chart keeps this row by its row choices (ControlChartRules.KeepsRow).</summary>
    Private Function RowHasData(ByVal row As Integer) As Boolean
        Return ControlChartRules.KeepsRow(row, QcParams)
    End Function

    ''' <summary>The rulers the report's sections use (slots 1 to 8), set after the document is reset.</summary>
    Private Sub InitializeReport()
        ReportPrinter.SetStandardRulers(Rulers, 8)
    End Sub

    ''' <summary>
    ''' The report's section of each stage: when its option is set (Slot), the points outside their
    ''' limits between the stage's first and last rows (ControlChartRules.WriteLimitExceptions).
    ''' </summary>
    Private Sub BuildReportSections()
        If Slot = 0 Then Exit Sub
        For stage As Integer = 1 To PanelLeft
            ControlChartRules.WriteLimitExceptions(stage, QcParams, XBars, Headers, Ranks(stage), Ties(stage), LegendX, Rulers, PanelTop, Sections, HeSettings)
        Next stage
    End Sub

End Class
End Namespace
