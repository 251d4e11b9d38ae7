' Writes two pairwise-comparison tables to the report sheet, one row for each unordered pair of
' groups (i, j) with i < j. Both methods run the same nested loop and keep a running pair count in
' ColumnWidth. They share _firstPass, which decides when the heading block and tab stops are
' written: before the first row, and again after each forced page break. Each row is built in
' _rowValues, formatted with FormatPattern and written with _columnSpacing between cells. Note
' lines follow each table when ShowNotes is nonzero.
Namespace Reporting
Friend NotInheritable Partial Class GroupTableBuilder

#Region "Reports"

    ''' <summary>
    ''' ColumnWidth numbers the pairs in loop order. With NumGroups = 4, the pairs
    ''' (1,2),(1,3),(1,4),(2,3),(2,4),(3,4) get 1 to 6, and that number indexes the USValue, USProb,
    ''' FTest, FTestProb, KappaTest and KappaProb arrays. With fewer than two groups the outer loop
    ''' does not run, so only the blank line and any notes are written.
    ''' </summary>
    Private Sub WriteFirstSection()
        _firstPass = 1
        ColumnWidth = 0
        _sheet.FirstSectionTitle = 1
        For GroupRowIndex = 1 To _options.NumGroups - 1
            For FirstRow = GroupRowIndex + 1 To _options.NumGroups
                ColumnWidth = ColumnWidth + 1
                If _firstPass = 1 Then
                    ' The width is 6 plus the pair count, plus 7 when ShowNotes is 1. For
                    ' NumGroups = 4 and ShowNotes = 1 that is 6 + 6 + 7 = 19. The product n(n-1)
                    ' is always even, so the floating division passed to CInt is exact.
                    ReportSettings.PageLayout.OutputWidth = CInt(6 + _options.NumGroups * (_options.NumGroups - 1) / 2 + _options.ShowNotes * 7)
                    ReportPrinter.WriteTitleBlock(_sheet)
                    ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1282308) & _options.HeadingVar, 0, _sheet)
                    ReportPrinter.WriteBlankLine(_sheet)
                    ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 3.6, 5.2, 6.8, 7.4, 7.5, 7.6, 7.7, 0, 1, 1, 1, 1, 1, 1, 1)
                    ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
                    ReportPrinter.WriteCells("", 0, StringTable.GetString(1279873), 0, StringTable.GetString(1279951), 0, StringTable.GetString(1280029), 0, _sheet)
                    ' The ruler is reset after the top heading line so that the two column-heading
                    ' rows and the data rows use the eight-column tab layout.
                    ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.5, 2.9, 3.6, 4.5, 5.2, 6.1, 6.8, 0, 0, 1, 1, 1, 1, 1, 1)
                    ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
                    ReportPrinter.WriteRow(StringTable.GetString(519933), 0, StringTable.GetString(808031), 0, StringTable.GetString(348075), 0, StringTable.GetString(799954), 0, StringTable.GetString(348075), 0, StringTable.GetString(799954), 0, StringTable.GetString(348075), 0, StringTable.GetString(799954), 0, _sheet)
                    ReportPrinter.WriteRow(SectionLabel, 0, SectionLabel, 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, _sheet)
                    ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                    ' Clearing the flag makes later pairs skip the heading until a page break sets
                    ' it back to 1.
                    _firstPass = 0
                End If
                ' Object(8) has slots 0 to 8. Slot 0 is left unused, and slots 1 to 8 match the
                ' eight printed columns.
                _rowValues = New Object(8) {}
                _rowValues(1) = _sections(GroupRowIndex).Labels(1)
                _rowValues(2) = _sections(FirstRow).Labels(1)
                _rowValues(3) = ValueFormatter.FormatValue(_options.USValue(ColumnWidth), FormatPattern)
                _rowValues(4) = ValueFormatter.FormatValue(_options.USProb(ColumnWidth), FormatPattern)
                _rowValues(5) = ValueFormatter.FormatValue(_options.FTest(ColumnWidth), FormatPattern)
                _rowValues(6) = ValueFormatter.FormatValue(_options.FTestProb(ColumnWidth), FormatPattern)
                _rowValues(7) = ValueFormatter.FormatValue(_options.KappaTest(ColumnWidth), FormatPattern)
                _rowValues(8) = ValueFormatter.FormatValue(_options.KappaProb(ColumnWidth), FormatPattern)
                ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _rowValues(2), _columnSpacing, _rowValues(3), _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _rowValues(6), _columnSpacing, _rowValues(7), _columnSpacing, _rowValues(8), _columnSpacing, _sheet)
                ' The flag is set before the call, and the heading flag is set so the heading
                ' block is written again on the new page.
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And ColumnWidth < _options.NumGroups * (_options.NumGroups - 1) \ 2 Then
                    ' Comparing the count with the total number of pairs keeps a page break from
                    ' following the last row. For example, with 4 groups no break is requested
                    ' after the sixth row.
                    ReportSettings.PageLayout.PageBreakFlag = -1
                    _firstPass = 1
                    ReportPrinter.InsertPageBreakIfNeeded(_sheet)
                End If
            Next
        Next
        ReportPrinter.WriteBlankLine(_sheet)
        ' The notes start with the line that is shared by both tables, followed by five lines
        ' specific to this table.
        If _options.ShowNotes <> 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1280131), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1280311), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1282377), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1282575), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1282789), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same pair loop and paging rule as WriteFirstSection, but reads its values from
    ''' CellStyles indexed by the group pair (GroupRowIndex, FirstRow) instead of by the running
    ''' count. ColumnWidth here only decides whether a page break may follow a row.
    ''' </summary>
    Private Sub WriteSecondSection()
        _firstPass = 1
        ColumnWidth = 0
        _sheet.FirstSectionTitle = 1
        For GroupRowIndex = 1 To _options.NumGroups - 1
            For FirstRow = GroupRowIndex + 1 To _options.NumGroups
                ColumnWidth = ColumnWidth + 1
                If _firstPass = 1 Then
                    ' The width uses the same formula as the first table, even though this table
                    ' has fewer columns.
                    ReportSettings.PageLayout.OutputWidth = CInt(6 + _options.NumGroups * (_options.NumGroups - 1) / 2 + _options.ShowNotes * 7)
                    ReportPrinter.WriteTitleBlock(_sheet)
                    ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(938807), 0, _sheet)
                    ReportPrinter.WriteBlankLine(_sheet)
                    ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.7, 3.4, 4.3, 5, 5.2, 6.1, 6.8, 0, 0, 1, 1, 1, 1, 1, 1)
                    ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
                    ReportPrinter.WriteRow(StringTable.GetString(519933), 0, StringTable.GetString(808031), 0, StringTable.GetString(201047), 0, "", 0, StringTable.GetString(799954), 0, _sheet)
                    ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, StringTable.GetString(821983), 0, StringTable.GetString(188752), 0, StringTable.GetString(799963), 0, _sheet)
                    ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                    _firstPass = 0
                End If
                ' Only slots 1 to 5 are filled. Slots 6 to 8 stay Nothing and are not printed.
                _rowValues = New Object(8) {}
                _rowValues(1) = _sections(GroupRowIndex).Labels(1)
                _rowValues(2) = _sections(FirstRow).Labels(1)
                _rowValues(3) = ValueFormatter.FormatValue(CellStyles(GroupRowIndex, FirstRow).Value, FormatPattern)
                _rowValues(4) = ValueFormatter.FormatValue(CellStyles(GroupRowIndex, FirstRow).Statistic, FormatPattern)
                _rowValues(5) = ValueFormatter.FormatValue(CellStyles(GroupRowIndex, FirstRow).Probability, FormatPattern)
                ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _rowValues(2), _columnSpacing, _rowValues(3), _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _sheet)
                ' This is the same break rule as in the first table. _firstPass makes the
                ' five-column heading print again on the new page.
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And ColumnWidth < _options.NumGroups * (_options.NumGroups - 1) \ 2 Then
                    ReportSettings.PageLayout.PageBreakFlag = -1
                    _firstPass = 1
                    ReportPrinter.InsertPageBreakIfNeeded(_sheet)
                End If
            Next
        Next
        ReportPrinter.WriteBlankLine(_sheet)
        ' The shared leading note line is followed by three lines specific to this table.
        If _options.ShowNotes <> 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(938864), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(939002), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(939103), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End If
    End Sub

#End Region

End Class
End Namespace
