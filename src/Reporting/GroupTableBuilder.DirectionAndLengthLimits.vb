' Writes a report table with one row per group: its label, its count, the mean direction with
' lower and upper limits, and the kappa value with its limits. A header block is written before
' the first row and again after every page break. The header block holds the title block, the
' section title, the tab stops and four heading rows. The _firstPass flag controls when the header
' is written. Each row is collected in _rowValues and passed to ReportPrinter.WriteRow. When
' ShowNotes is nonzero, three note lines follow the table.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class GroupTableBuilder

    Private Sub WriteDirectionAndLengthLimits()

        ' Starting at 1 makes the first loop pass write the header; the header step clears it back
        ' to 0.
        _firstPass = 1
        _sheet.FirstSectionTitle = 1

        For _groupIndex = 1 To _options.NumGroups
            If _firstPass = 1 Then
                ' The width is 6 plus one per group plus 4 times ShowNotes. For example, 5 groups
                ' give 11 with ShowNotes 0 and 15 with ShowNotes 1.
                ReportSettings.PageLayout.OutputWidth = 6 + _options.NumGroups + _options.ShowNotes * 4
                ReportPrinter.WriteTitleBlock(_sheet)
                ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(937183) & _options.HeadingVar, 0, _sheet)
                ReportPrinter.WriteBlankLine(_sheet)
                ' Eight tab stops, from 0.5 to 7.2, line up the eight cells that each heading row
                ' and data row passes.
                ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8L, 0.5, 1.8, 2.7, 3.6, 4.6, 5.4, 6.3, 7.2, 0, 1, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(416322) & _options.CAlphaStr, 0, StringTable.GetString(416393) & _options.CAlphaStr, 0, "", 0, StringTable.GetString(416322) & _options.CAlphaStr, 0, StringTable.GetString(416393) & _options.CAlphaStr, 0, _sheet)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(204463), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, StringTable.GetString(937266), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, _sheet)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(183253), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(937285), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _sheet)
                ReportPrinter.WriteRow(_options.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936064), 0, StringTable.GetString(936079), 0, StringTable.GetString(936079), 0, StringTable.GetString(937296), 0, StringTable.GetString(937311), 0, StringTable.GetString(937311), 0, _sheet)
                ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                _firstPass = 0
            End If
            ' ReDim clears the previous group's values. Index 0 is left unused, so indexes 1 to 8
            ' map to the eight columns.
            ReDim _rowValues(8)
            _rowValues(1) = _sections(_groupIndex).CGLabel(1)
            _rowValues(2) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Count, StringTable.GetString(5586))
            ' Mean direction and its limits are converted from degrees to the chosen unit. The
            ' KappaLimits values below are printed without conversion.
            _rowValues(3) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).DirectionLimits.Value, _options.DataType), _numberFormat)
            _rowValues(4) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).DirectionLimits.Lower, _options.DataType), _numberFormat)
            _rowValues(5) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).DirectionLimits.Upper, _options.DataType), _numberFormat)
            _rowValues(6) = ValueFormatter.FormatValue(GroupRows(_groupIndex).KappaLimits.Value, _numberFormat)
            _rowValues(7) = ValueFormatter.FormatValue(GroupRows(_groupIndex).KappaLimits.Lower, _numberFormat)
            _rowValues(8) = ValueFormatter.FormatValue(GroupRows(_groupIndex).KappaLimits.Upper, _numberFormat)
            ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _rowValues(2), _columnSpacing, _rowValues(3), _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _rowValues(6), _columnSpacing, _rowValues(7), _columnSpacing, _rowValues(8), _columnSpacing, _sheet)
            ' A break happens only when the page limit is reached and more groups remain, so no
            ' empty header is printed after the last row. Resetting _firstPass repeats the
            ' headings on the new page.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _options.NumGroups Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                _firstPass = 1
                ReportPrinter.InsertPageBreakIfNeeded(_sheet)
            End If
        Next _groupIndex
        ReportPrinter.WriteBlankLine(_sheet)

        ' The notes block is written once, after the whole table, and not after each page.
        If _options.ShowNotes <> 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(937328), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(937512), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End If

    End Sub

End Class
End Namespace
