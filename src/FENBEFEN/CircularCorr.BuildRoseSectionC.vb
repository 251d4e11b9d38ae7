' Prints one report table section that has a row per group. Each row holds the group's first label
' and five formatted statistics. _sectionPhase records whether column headings are pending: it
' starts at 1, drops to 0 once the heading block is printed, and goes back to 1 after a page break
' so the headings are repeated on the next page. If ShowNotes is nonzero, three note lines follow
' the table.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class CircularCorr

    Private Sub BuildRoseSectionC()
        ' Setting this to 1 makes the first loop pass print the heading block.
        _sectionPhase = 1

        _headerSettings.FirstSectionTitle = 1
        For _groupIndex = 1 To _roseSettings.NumGroups
            If _sectionPhase = 1 Then
                ' Width grows with the group count, plus 4 when notes are on; for example, 3
                ' groups with ShowNotes = 1 give 6 + 3 + 4 = 13.
                ReportSettings.PageLayout.OutputWidth = 6 + _roseSettings.NumGroups + _roseSettings.ShowNotes * 4
                ReportPrinter.WriteTitleBlock(_headerSettings)
                ReportPrinter.ApplyFormatting(_headerSettings, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(936825) & _roseSettings.HeadingVar, 0, _headerSettings)
                ReportPrinter.WriteBlankLine(_headerSettings)
                ' The tab stops are set and applied before the heading rows, so headings and data
                ' rows use the same column positions.
                ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8L, 0.5, 1.8, 2.7, 3.6, 4.6, 5.4, 6.3, 7.2, 0, 1, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_rulers(2), _headerSettings)
                ' Four stacked heading rows follow; only the last one carries the group heading in
                ' the first column, and the final two columns stay empty in all four.
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(936403), 0, StringTable.GetString(936403), 0, StringTable.GetString(936914), 0, StringTable.GetString(936914), 0, "", 0, "", 0, _headerSettings)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, "", 0, _headerSettings)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, "", 0, "", 0, _headerSettings)
                ReportPrinter.WriteRow(_roseSettings.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936436), 0, StringTable.GetString(799963), 0, StringTable.GetString(936925), 0, StringTable.GetString(799963), 0, "", 0, "", 0, _headerSettings)
                ReportPrinter.ApplyFormatting(_headerSettings, 0, 0)
                _sectionPhase = 0
            End If
            ' A fresh nine-slot array is made for each row: slot 0 is unused, and slots 7 and 8
            ' stay Nothing, leaving the last two columns blank.
            _rowValues = New Object(8) {}
            _rowValues(1) = _sectionInfos(_groupIndex).Labels(1)
            ' The first statistic uses its own format string, while the other four share
            ' _labelFormatAlt.
            _rowValues(2) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat1, StringTable.GetString(5586))
            _rowValues(3) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat2, _labelFormatAlt)
            _rowValues(4) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat3, _labelFormatAlt)
            _rowValues(5) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat4, _labelFormatAlt)
            _rowValues(6) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat5, _labelFormatAlt)
            ReportPrinter.WriteRow(_rowValues(1), _zeroPad, _rowValues(2), _zeroPad, _rowValues(3), _zeroPad, _rowValues(4), _zeroPad, _rowValues(5), _zeroPad, _rowValues(6), _zeroPad, _rowValues(7), _zeroPad, _rowValues(8), _zeroPad, _headerSettings)
            ' A break is forced only while groups remain, so the last row never leaves a following
            ' page that holds only headings.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _roseSettings.NumGroups Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                _sectionPhase = 1
                ReportPrinter.InsertPageBreakIfNeeded(_headerSettings)
            End If
        Next _groupIndex
        ReportPrinter.WriteBlankLine(_headerSettings)
        ' Notes print only when ShowNotes is nonzero, the same setting that widened the output.
        If _roseSettings.ShowNotes <> 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(936932), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(937098), 0, _headerSettings)
            ReportPrinter.WriteBlankLine(_headerSettings)
        End If
    End Sub
End Class
End Namespace
