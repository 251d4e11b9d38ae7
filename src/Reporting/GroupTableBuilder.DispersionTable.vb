Namespace Reporting
Partial Friend NotInheritable Class GroupTableBuilder
    '================================================================================
    '   Variables
    '================================================================================

    ''' <summary>
    ''' Writes the heading block, then one row per group, moving to a new page (and heading it
    ''' again) when the page limit is reached while groups remain. If NumGroups is 0, no headings
    ''' or rows are written, but the blank line and any notes still are.
    ''' </summary>
    Private Sub BuildReport()

        _firstPass = 1
        _sheet.FirstSectionTitle = 1
        ' Groups are numbered from 1, so _sections and GroupRows need entries 1 to NumGroups.
        For _groupIndex = 1 To _options.NumGroups
            If (_firstPass = 1) Then
                'Rose plot layout
                ReportSettings.PageLayout.OutputWidth = 6 + _options.NumGroups + _options.ShowNotes * 8
                ReportPrinter.WriteTitleBlock(_sheet)
                ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(937660) + _options.HeadingVar, 0, _sheet)

                ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.8, 2.7, 3.5, 4.3, 5.2, 6, 7, 0, 1, 1, 1, 1, 1, 1, 1)
                ' The tab stops are applied before any heading row, so the headings and data rows
                ' share the same columns.
                ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
                'Column headings
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(937717), 0, "", 0, "", 0, "", 0, "", 0, _sheet)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(937717), 0, StringTable.GetString(128886), 0, StringTable.GetString(937717), 0, "", 0, "", 0, "", 0, _sheet)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(463147), 0, StringTable.GetString(811639), 0, StringTable.GetString(937734), 0, StringTable.GetString(463429), 0, StringTable.GetString(463446), 0, "", 0, _sheet)
                ReportPrinter.WriteRow(_options.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936429), 0, StringTable.GetString(937755), 0, StringTable.GetString(937762), 0, StringTable.GetString(937777), 0, StringTable.GetString(937784), 0, "", 0, _sheet)
                ReportPrinter.ApplyFormatting(_sheet, 0, 0)

                _firstPass = 0
            End If

            'Extract variables
            ReDim _rowValues(8)
            ' Only indexes 1 to 7 are filled. Index 8 stays Nothing, so the last column of every
            ' row prints empty.
            _rowValues(1) = _sections(_groupIndex).Labels(1)
            ' The count uses its own format string, not _numberFormat.
            _rowValues(2) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Count, StringTable.GetString(5586))
            ' The columns of the spread of each group, as their headings name them in the other
            ' tables: circular variance, circular standard deviation (an angle, held in radians and
            ' shown in the unit of _options.DataType), circular dispersion, skewness and kurtosis.
            _rowValues(3) = ValueFormatter.FormatValue(GroupRows(_groupIndex).CircularVariance, _numberFormat)
            _rowValues(4) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).CircularStdDev, _options.DataType), _numberFormat)
            _rowValues(5) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Dispersion, _numberFormat)
            _rowValues(6) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Skewness, _numberFormat)
            _rowValues(7) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Kurtosis, _numberFormat)

            ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _
                                   _rowValues(2), _columnSpacing, _
                                   _rowValues(3), _columnSpacing, _
                                   _rowValues(4), _columnSpacing, _
                                   _rowValues(5), _columnSpacing, _
                                   _rowValues(6), _columnSpacing, _
                                   _rowValues(7), _columnSpacing, _
                                   _rowValues(8), _columnSpacing, _sheet)

            ' No break is made after the last group, so the notes follow the table directly.
            If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _options.NumGroups) Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                _firstPass = 1
                ReportPrinter.InsertPageBreakIfNeeded(_sheet)
            End If
        Next _groupIndex
        ReportPrinter.WriteBlankLine(_sheet)
        'Rose plot notes
        If (_options.ShowNotes) Then
            ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(937791), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(937949), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(938079), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(938198), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(938289), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(938421), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End If
    End Sub

End Class
End Namespace
