' Writes a report section that tabulates circular statistics with one row per group: count, a
' value, mean direction, test statistic, probability and power. Before each group it checks
' _sectionPhase, and a value of 1 means the title and the four-line column header must be written
' first. That happens on the first group and after every page break the loop triggers, so each
' page starts with the header. The rows share one ruler and one set of header settings, and
' optional note lines follow the table.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class CircularCorr

    Private Sub BuildRoseSectionE()
        ' Setting the phase to 1 before the loop makes the header block print on the first pass.
        ' If NumGroups is 0, the loop never runs, and only the blank line and any notes are
        ' written.
        _sectionPhase = 1
        _headerSettings.FirstSectionTitle = 1
        For _groupIndex = 1 To _roseSettings.NumGroups
            If _sectionPhase = 1 Then
                ' The width grows with the number of groups. For example, NumGroups = 3 and
                ' ShowNotes = 0 give 6 + 3 + 0 = 9.
                ReportSettings.PageLayout.OutputWidth = 6 + _roseSettings.NumGroups + (_roseSettings.ShowNotes * 8)
                ReportPrinter.WriteTitleBlock(_headerSettings)
                ReportPrinter.ApplyFormatting(_headerSettings, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(937660) & _roseSettings.HeadingVar, 0, _headerSettings)
                ' The tab stops must be applied to the ruler before the header rows are written,
                ' so that the header rows and data rows line up in the same columns.
                ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.8, 2.7, 3.5, 4.3, 5.2, 6, 7, 0, 1, 1, 1,
                                     1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_rulers(2), _headerSettings)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(937717), 0, "", 0, "", 0, "", 0, "", 0, _headerSettings)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(937717), 0, StringTable.GetString(128886), 0, StringTable.GetString(937717), 0, "", 0, "", 0, "", 0, _headerSettings)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(463147), 0, StringTable.GetString(811639), 0, StringTable.GetString(937734), 0, StringTable.GetString(463429), 0, StringTable.GetString(463446), 0, "", 0, _headerSettings)
                ReportPrinter.WriteRow(_roseSettings.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936429), 0, StringTable.GetString(937755), 0, StringTable.GetString(937762), 0, StringTable.GetString(937777), 0, StringTable.GetString(937784), 0, "", 0, _headerSettings)
                ReportPrinter.ApplyFormatting(_headerSettings, 0, 0)
                ' Clearing the phase means later groups on this page print only their data rows.
                _sectionPhase = 0
            End If
            ' ReDim without Preserve resets every slot to Nothing. Slot 8 is never assigned, so
            ' the last column prints empty, and slot 0 is unused.
            ReDim _rowValues(8)
            _rowValues(1) = _sectionInfos(_groupIndex).Labels(1)
            _rowValues(2) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Count, StringTable.GetString(5586))
            _rowValues(3) = ValueFormatter.FormatValue(_groupStats(_groupIndex).ParagraphValues, _labelFormat)
            ' The mean direction is converted from degrees according to DataType before
            ' formatting. The other statistics are formatted as stored.
            _rowValues(4) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).MeanDirection, _roseSettings.DataType), _labelFormat)
            _rowValues(5) = ValueFormatter.FormatValue(_groupStats(_groupIndex).TestStatistic, _labelFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_groupStats(_groupIndex).ProbLevel, _labelFormat)
            _rowValues(7) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Power, _labelFormat)
            ReportPrinter.WriteRow(_rowValues(1), _zeroPad, _rowValues(2), _zeroPad, _rowValues(3), _zeroPad, _rowValues(4), _zeroPad, _rowValues(5),
                             _zeroPad, _rowValues(6), _zeroPad, _rowValues(7), _zeroPad, _rowValues(8), _zeroPad, _headerSettings)
            ' A page break is forced only when the page limit is reached and groups remain.
            ' Resetting the phase to 1 makes the next iteration repeat the header on the new page,
            ' and no empty page follows the last row.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _roseSettings.NumGroups Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                _sectionPhase = 1
                ReportPrinter.InsertPageBreakIfNeeded(_headerSettings)
            End If
        Next
        ReportPrinter.WriteBlankLine(_headerSettings)
        If _roseSettings.ShowNotes Then
            ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(937791), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(937949), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(938079), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(938198), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(938289), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(938421), 0, _headerSettings)
            ReportPrinter.WriteBlankLine(_headerSettings)
        End If
    End Sub
End Class
End Namespace
