' Builds a per-group table of circular statistics with optional explanatory notes. Render loops
' over the groups in order, writing the title, tab stops and a four-row column heading only when
' _firstPass is 1. It then fills _rowValues with one formatted row per group, taken from _sections
' and GroupRows. _firstPass is set back to 1 at a page break, so each new page repeats the heading
' before its next row.
Namespace Reporting
    Partial Friend NotInheritable Class GroupTableBuilder

        ''' <summary>
        ''' The heading block runs on the first group and again after each page break. Every group
        ''' gets exactly one data row, and the notes are written last.
        ''' </summary>
        Private Sub Render()
            ' Reset on every call so the headings are written on the first group (and after a break).
            _firstPass = 1
            _sheet.FirstSectionTitle = 1

            ' _groupIndex is a 1-based field used as the loop counter. If NumGroups is below 1, no
            ' rows are written, but the trailing blank line and the notes still are.
            For _groupIndex = 1 To _options.NumGroups
                '           Print the column titles
                If _firstPass = 1 Then
                    ' Width grows by one per group plus ShowNotes times 8. For example, 4 groups
                    ' with ShowNotes 1 gives 6 + 4 + 8 = 18.
                    ReportSettings.PageLayout.OutputWidth = 6 + _options.NumGroups + _options.ShowNotes * 8
                    ReportPrinter.WriteTitleBlock(_sheet)
                    ' Formatting is called with 1, 1 before the heading and with 0, 0 after it, so
                    ' the setting brackets only the heading rows.
                    ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1280737) & _options.HeadingVar, 0, _sheet)
                    ReportPrinter.WriteBlankLine(_sheet)
                    ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.8, 2.7, 3.6, 4.6, 5.4, 6.3, 7.2, 0, 1, 1, 1, 1, 1, 1, 1)
                    ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
                    ' These four calls stack to form multi-line column titles with zero spacing.
                    ' The first column stays blank until the last row, which carries the group
                    ' heading.
                    ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(804620), 0, StringTable.GetString(660777), 0, StringTable.GetString(809666), 0, StringTable.GetString(843034), 0, StringTable.GetString(1280895), 0, StringTable.GetString(1280912), 0, _sheet)
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(204463), 0, StringTable.GetString(204463), 0, StringTable.GetString(348075), 0, StringTable.GetString(824648), 0, StringTable.GetString(1280929), 0, StringTable.GetString(348075), 0, _sheet)
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(183253), 0, StringTable.GetString(183253), 0, StringTable.GetString(387208), 0, StringTable.GetString(337034), 0, StringTable.GetString(352827), 0, StringTable.GetString(387208), 0, _sheet)
                    ReportPrinter.WriteRow(_options.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936064), 0, StringTable.GetString(1280946), 0, StringTable.GetString(340963), 0, StringTable.GetString(340963), 0, StringTable.GetString(340963), 0, StringTable.GetString(340963), 0, _sheet)
                    ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                    _firstPass = 0
                End If

                ' Index 0 of this nine-slot array is left unused, so slots 1 to 8 line up with the
                ' eight cells passed to WriteRow.
                _rowValues = New Object(8) {}
                _rowValues(1) = _sections(_groupIndex).Labels(1)
                _rowValues(2) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Count, StringTable.GetString(5586))
                ' The group mean angle and the fixed Theta0 are both converted from degrees into
                ' the unit selected by DataType before formatting. Only the first argument to the
                ' conversion differs between them.
                _rowValues(3) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).MeanAngle.Value, _options.DataType), _numberFormat)
                _rowValues(4) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(0, _options.Theta0, _options.DataType), _numberFormat)
                _rowValues(5) = ValueFormatter.FormatValue(GroupRows(_groupIndex).ConcentrationTest.Value, FormatPattern)
                _rowValues(6) = ValueFormatter.FormatValue(GroupRows(_groupIndex).LinearTest.Value, FormatPattern)
                _rowValues(7) = ValueFormatter.FormatValue(GroupRows(_groupIndex).ZTest.Value, FormatPattern)
                _rowValues(8) = ValueFormatter.FormatValue(GroupRows(_groupIndex).RayleighTest.Value, FormatPattern)
                ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _rowValues(2), _columnSpacing, _rowValues(3), _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _rowValues(6), _columnSpacing, _rowValues(7), _columnSpacing, _rowValues(8), _columnSpacing, _sheet)

                ' If there is not enough room for more lines, start a new page.
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _options.NumGroups Then
                    ' The break is only taken when more groups remain. The flag is raised before
                    ' InsertPageBreakIfNeeded, and _firstPass is reset so the heading is written
                    ' again at the top of the new page.
                    ReportSettings.PageLayout.PageBreakFlag = -1
                    _firstPass = 1
                    ReportPrinter.InsertPageBreakIfNeeded(_sheet)
                End If

            Next

            '======================================
            '        Add Notes
            '         
            ReportPrinter.WriteBlankLine(_sheet)
            ' When ShowNotes is 0, the table ends after a single blank line.
            If _options.ShowNotes = 0 Then
                Exit Sub
            End If

            ' The note lines are written as plain cells, one call per line, and close with a blank
            ' line.
            ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1280963), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1281201), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1281322), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1281411), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1281538), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1281657), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End Sub
    End Class
End Namespace
