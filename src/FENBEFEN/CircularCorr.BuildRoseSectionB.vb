' Writes a paged table of per-group statistics: a heading block, one row of seven formatted
' statistics per group, then optional notes. _sectionPhase works as a flag meaning "print headings
' before the next row"; it is cleared once headings are written and set again when a page fills
' up. Rows depend on the tab stops in _rulers(2), which are configured in the heading step, so
' headings must run before the first row.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class CircularCorr

#Region " BuildRoseSectionB "
    Private Sub BuildRoseSectionB()

        ' Starting at 1 makes the first loop pass print the headings. If NumGroups is zero the
        ' loop is skipped, so no headings appear and only the trailing blank line and notes are
        ' written.
        _sectionPhase = 1
        _headerSettings.FirstSectionTitle = 1
        For _groupIndex = 1 To _roseSettings.NumGroups
            If _sectionPhase = 1 Then
                ' Width grows by one per group. For example, 4 groups with ShowNotes at zero give
                ' 6 + 4 + 0 = 10.
                ReportSettings.PageLayout.OutputWidth = 6 + _roseSettings.NumGroups + (_roseSettings.ShowNotes * 5)
                ReportPrinter.WriteTitleBlock(_headerSettings)
                ReportPrinter.ApplyFormatting(_headerSettings, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(936280) & _roseSettings.HeadingVar, 0, _headerSettings)
                ReportPrinter.WriteBlankLine(_headerSettings)
                ' Eight tab stops from 0.5 to 7.2, matching the eight cells each row passes.
                ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.8, 2.7, 3.6, 4.6, 5.4, 6.3, 7.2, 0, 1, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_rulers(2), _headerSettings)
                ' Four heading rows, each with eight cells. Only the last row carries the group
                ' heading text, in the first column.
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(936365), 0, StringTable.GetString(936365), 0, StringTable.GetString(936386), 0, StringTable.GetString(936386), 0, StringTable.GetString(936403), 0, StringTable.GetString(936403), 0, _headerSettings)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, _headerSettings)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, _headerSettings)
                ReportPrinter.WriteRow(_roseSettings.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936420), 0, StringTable.GetString(799963), 0, StringTable.GetString(936429), 0, StringTable.GetString(799963), 0, StringTable.GetString(936436), 0, StringTable.GetString(799963), 0, _headerSettings)
                ReportPrinter.ApplyFormatting(_headerSettings, 0, 0)
                _sectionPhase = 0
            End If
            ' ReDim reallocates the array for every row. Index 0 is unused; indices 1 to 8 map to
            ' the eight columns.
            ReDim _rowValues(8)
            _rowValues(1) = _sectionInfos(_groupIndex).Items(1)
            ' The first statistic takes its own format string from the string table, while the
            ' other six share _labelFormatAlt.
            _rowValues(2) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat1, StringTable.GetString(5586))
            _rowValues(3) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat2, _labelFormatAlt)
            _rowValues(4) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat3, _labelFormatAlt)
            _rowValues(5) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat4, _labelFormatAlt)
            _rowValues(6) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat5, _labelFormatAlt)
            _rowValues(7) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat6, _labelFormatAlt)
            _rowValues(8) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Stat7, _labelFormatAlt)
            ReportPrinter.WriteRow(_rowValues(1), _zeroPad, _rowValues(2), _zeroPad, _rowValues(3), _zeroPad, _rowValues(4), _zeroPad, _rowValues(5), _zeroPad, _rowValues(6), _zeroPad, _rowValues(7), _zeroPad, _rowValues(8), _zeroPad, _headerSettings)

            'if it is too near the end of the page, print the heading for the next page
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _roseSettings.NumGroups Then
                ' The _groupIndex < NumGroups test in the condition above skips the break after
                ' the last group, so headings are never left alone on an otherwise empty page.
                ReportSettings.PageLayout.PageBreakFlag = -1
                _sectionPhase = 1
                ReportPrinter.InsertPageBreakIfNeeded(_headerSettings)
            End If
        Next
        ReportPrinter.WriteBlankLine(_headerSettings)
        ' The notes are four fixed string-table lines followed by a blank line.
        If _roseSettings.ShowNotes Then
            ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(936445), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(936607), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(936708), 0, _headerSettings)
            ReportPrinter.WriteBlankLine(_headerSettings)
        End If
    End Sub
#End Region

End Class
End Namespace
