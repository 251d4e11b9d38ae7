Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    ''' <summary>
    ''' The difference tests of the chosen hypothesis (HasDiffOne to HasDiffFour, one per kind):
    ''' each of the two test results (EighthStat and NinthStat) with its estimate, confidence
    ''' limits, probability and decision. Nothing is written when no difference test is chosen.
    ''' </summary>
    Private Sub ApplyLayout2()
        If (_cellRow.HasDiffOne Or _cellRow.HasDiffTwo Or _cellRow.HasDiffThree Or _cellRow.HasDiffFour) = 0 Then Exit Sub
        ReportSettings.PageLayout.OutputWidth = 6
        _document.TitleRuler = _rulers(2)
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyTabStops(_rulers(13), _document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        _document.FirstSectionTitle = 1
        ReportPrinter.WriteTitle2(_cellRow.HeadingText, 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        For Each result As PrintRecords.StatResult In New PrintRecords.StatResult() {_cellRow.EighthStat, _cellRow.NinthStat}
            ReportPrinter.Invoke(result.Label, 0, ValueFormatter.FormatValue(result.CI.Value, _cellRow.EstimateFormat), 0, ValueFormatter.FormatValue(result.CI.Lower, _cellRow.EstimateFormat), 0, ValueFormatter.FormatValue(result.CI.Upper, _cellRow.EstimateFormat), 0, ValueFormatter.FormatValue(result.Prob, _cellRow.ProbFormat), 0, result.Decision, 0, _document)
        Next
        ReportPrinter.WriteBlankLine(_document)
    End Sub

End Class
End Namespace
