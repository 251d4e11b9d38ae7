' Writes a table of per-group circular statistics to the report sheet, one row for each group from
' 1 to NumGroups. WriteReport takes each group's label from _sections and its figures from
' GroupRows, formats them, and hands ten cells to ReportPrinter.WriteRow. The _firstPass flag
' controls the title block and the two header rows. It starts at 1, is cleared once the headers
' are written, and is set again whenever a page break is inserted, so each page opens with
' headers. Optional notes follow the table.
Namespace Reporting
Partial Friend NotInheritable Class GroupTableBuilder
    '-----------------------------------------
    '   Write tabular output

    Private Sub WriteReport()
        ' Starting the flag at 1 makes the first loop iteration write the title and headers.
        _firstPass = 1
        _sheet.FirstSectionTitle = 1
        For _groupIndex = 1 To _options.NumGroups
            ' Title and headers are written before the first row and again on each new page.
            If _firstPass = 1 Then
                ' The width depends on the group count and on ShowNotes, and is set before the
                ' title block is written.
                ReportSettings.PageLayout.OutputWidth = 6 + _options.NumGroups + 3 * _options.ShowNotes
                ReportPrinter.WriteTitleBlock(_sheet)
                ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(938532) + _options.HeadingVar, 0, _sheet)
                ReportPrinter.SetRulerTenTabStops(_rulers(2), 11, 0.5, 1.8, 2.5, 3.2, 3.9, 4.6, 5.3, 6, 6.7, 7.4, 7.8, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
                ReportPrinter.WriteBlankLine(_sheet)
                ' This first header row puts one caption over columns three to six and leaves the
                ' other cells blank. The next row names every column.
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(204463), 0, StringTable.GetString(204463), 0, StringTable.GetString(204463), 0, StringTable.GetString(204463), 0, "", 0, "", 0, "", 0, "", 0, _sheet)
                ReportPrinter.WriteRow(_options.HeadingGrp, 0, StringTable.GetString(191240), 0, StringTable.GetString(938591), 0, StringTable.GetString(938604), 0, StringTable.GetString(938617), 0, StringTable.GetString(938632), 0, StringTable.GetString(938647), 0, StringTable.GetString(938658), 0, StringTable.GetString(843194), 0, StringTable.GetString(938671), 0, _sheet)
                ' The 1, 1 formatting call made before the title is paired with this 0, 0 call, so
                ' only the title and headers get that formatting.
                ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                _firstPass = 0
            End If '_firstPass = 1

            ' ReDim discards the previous row's cells. Index 0 stays unused, so cells 1 to 10
            ' match the ten header columns.
            ReDim _rowValues(10)
            _rowValues(1) = _sections(_groupIndex).Labels(1)
            ' Count is formatted with its own format string rather than _numberFormat.
            _rowValues(2) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Count, StringTable.GetString(5586))
            _rowValues(3) = ValueFormatter.FormatValue(GroupRows(_groupIndex).MeanCos, _numberFormat)
            _rowValues(4) = ValueFormatter.FormatValue(GroupRows(_groupIndex).MeanSin, _numberFormat)
            _rowValues(5) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Cos2, _numberFormat)
            _rowValues(6) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Sin2, _numberFormat)
            _rowValues(7) = ValueFormatter.FormatValue(GroupRows(_groupIndex).RBar, _numberFormat)
            _rowValues(8) = ValueFormatter.FormatValue(GroupRows(_groupIndex).ResultantLength2, _numberFormat)
            ' The angles are held in radians and shown in the unit given by DataType.
            _rowValues(9) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).MeanDirection, _options.DataType), _numberFormat)
            ' Both mean directions go through the same conversion with DataType, so the two
            ' direction columns share one unit.
            _rowValues(10) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).MeanDirection2, _options.DataType), _numberFormat)
            ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _rowValues(2), _columnSpacing, _rowValues(3), _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _
                _rowValues(6), _columnSpacing, _rowValues(7), _columnSpacing, _rowValues(8), _columnSpacing, _rowValues(9), _columnSpacing, _rowValues(10), _columnSpacing, _sheet)
            ' A break is taken only when the page limit is reached and groups remain. For example,
            ' with 5 groups, reaching the limit on group 5 ends the loop without a break or a
            ' repeated header.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _options.NumGroups Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                _firstPass = 1
                ReportPrinter.InsertPageBreakIfNeeded(_sheet)
            End If
        Next _groupIndex
        ReportPrinter.WriteBlankLine(_sheet)
        ' The notes come after the blank line that closes the table and are written only when
        ' ShowNotes is set.
        If _options.ShowNotes Then
            ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(938684), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End If
    End Sub
End Class
End Namespace
