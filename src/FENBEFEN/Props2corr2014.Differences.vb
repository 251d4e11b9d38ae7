Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    ''' <summary>
    ''' The difference tests the panel's group between the first and the second hypothesis groups
    ''' asks for (records 465 and 466, loaded as OptionFive and OptionSix), in that place of the
    ''' report: each chosen test result (EighthStat, NinthStat) with its estimate, confidence
    ''' limits, probability and decision. Nothing is written when neither is chosen.
    ''' </summary>
    Private Sub WriteDifferenceTests()
        If (_cellRow.OptionFive Or _cellRow.OptionSix) = 0 Then Exit Sub
        ReportSettings.PageLayout.OutputWidth = 6
        _document.TitleRuler = _rulers(2)
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyTabStops(_rulers(13), _document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        _document.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(_cellRow.HeadingText, 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        Dim chosen() As Integer = {_cellRow.OptionFive, _cellRow.OptionSix}
        Dim results() As PrintRecords.StatResult = {_cellRow.EighthStat, _cellRow.NinthStat}
        For k As Integer = 0 To 1
            If chosen(k) = 0 Then Continue For
            Dim result As PrintRecords.StatResult = results(k)
            ReportPrinter.WriteRow(result.Label, 0, ValueFormatter.FormatValue(result.CI.Value, _cellRow.EstimateFormat), 0, ValueFormatter.FormatValue(result.CI.Lower, _cellRow.EstimateFormat), 0, ValueFormatter.FormatValue(result.CI.Upper, _cellRow.EstimateFormat), 0, ValueFormatter.FormatValue(result.Prob, _cellRow.ProbFormat), 0, result.Decision, 0, _document)
        Next
        ReportPrinter.WriteBlankLine(_document)
    End Sub

End Class
End Namespace
