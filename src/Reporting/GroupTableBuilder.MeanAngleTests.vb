' Writes a table with one row per group: the group label, count, mean angle, the reference angle
' Theta0, and the probabilities from four tests. The heading block is written whenever _firstPass
' is 1. That is true at the start and again after each page break, so the headings repeat on every
' page. Explanatory notes are added after the table when ShowNotes is set.
Namespace Reporting
Partial Friend NotInheritable Class GroupTableBuilder

    Private Sub WriteMeanAngleTests()

        ' Forces the heading block to be written on the first group.
        _firstPass = 1

        _sheet.FirstSectionTitle = 1

        For _groupIndex = 1 To _options.NumGroups
            If _firstPass = 1 Then
                ' The width grows with the group count, and ShowNotes is used as a number here.
                ' For example, 3 groups with ShowNotes at 0 give a width of 9.
                ReportSettings.PageLayout.OutputWidth = 6 + _options.NumGroups + (_options.ShowNotes * 4)
                ReportPrinter.WriteTitleBlock(_sheet)
                ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1281766) & _options.HeadingVar, 0, _sheet)
                ReportPrinter.WriteBlankLine(_sheet)
                ' Sets eight tab stops on ruler 2, one for each of the eight cells in every row
                ' written below.
                ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.8, 2.7, 3.6, 4.6, 5.4, 6.3, 7.2,
                           0, 1, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
                ' Four header rows are stacked so each column heading can span several lines. The
                ' first cell stays empty until the last row, which holds the group heading.
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(804620), 0,
                                   StringTable.GetString(660777), 0, StringTable.GetString(809666), 0,
                                   StringTable.GetString(843034), 0, StringTable.GetString(1280895), 0,
                                   StringTable.GetString(1280912), 0, _sheet)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0,
                                   StringTable.GetString(204463), 0, StringTable.GetString(204463), 0,
                                   StringTable.GetString(348075), 0, StringTable.GetString(824648), 0, StringTable.GetString(1280929), 0,
                                   StringTable.GetString(348075), 0, _sheet)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0,
                                   StringTable.GetString(183253), 0, StringTable.GetString(183253), 0,
                                   StringTable.GetString(799954), 0, StringTable.GetString(799954), 0, StringTable.GetString(799954), 0,
                                   StringTable.GetString(799954), 0, _sheet)
                ReportPrinter.WriteRow(_options.HeadingGrp, 0, StringTable.GetString(936057), 0,
                                   StringTable.GetString(936064), 0, StringTable.GetString(1280946), 0, StringTable.GetString(799963), 0,
                                   StringTable.GetString(799963), 0, StringTable.GetString(799963), 0,
                                   StringTable.GetString(799963), 0, _sheet)

                ' Reverts the formatting applied before the title so that the data rows are
                ' written without it.
                ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                _firstPass = 0
            End If
            ' Reallocates indices 0 to 8; index 0 is never filled, and 1 to 8 match the eight
            ' columns.
            ReDim _rowValues(8)
            _rowValues(1) = _sections(_groupIndex).Labels(1)
            _rowValues(2) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Count, StringTable.GetString(5586))
            _rowValues(3) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).MeanAngle.Value, _options.DataType), _numberFormat)
            ' Theta0 comes from the options rather than the group, so every row shows the same
            ' value.
            _rowValues(4) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(0, _options.Theta0, _options.DataType), _numberFormat)
            _rowValues(5) = ValueFormatter.FormatValue(GroupRows(_groupIndex).ConcentrationTest.Prob, FormatPattern)
            _rowValues(6) = ValueFormatter.FormatValue(GroupRows(_groupIndex).LinearTest.Prob, FormatPattern)
            _rowValues(7) = ValueFormatter.FormatValue(GroupRows(_groupIndex).ZTest.Prob, FormatPattern)
            _rowValues(8) = ValueFormatter.FormatValue(GroupRows(_groupIndex).RayleighTest.Prob, FormatPattern)
            ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _rowValues(2), _columnSpacing, _rowValues(3), _columnSpacing,
                              _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _rowValues(6), _columnSpacing, _rowValues(7), _columnSpacing, _rowValues(8), _columnSpacing, _sheet)

            ' The break happens only when more groups remain, so no empty heading block is left
            ' after the last row.
            If ReportSettings.PageLayout.CurrentPage >=
                ReportSettings.PageLayout.PageLimit And _groupIndex < _options.NumGroups Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                ' Makes the next iteration redraw the headings on the new page.
                _firstPass = 1
                ReportPrinter.InsertPageBreakIfNeeded(_sheet)
            End If
        Next _groupIndex
        ReportPrinter.WriteBlankLine(_sheet)

        ' Notes come after a blank line, and the notes end with one too.
        If _options.ShowNotes Then
            ReportPrinter.WriteCells(StringTable.GetString(17547) _
                         , 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1281930), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1282126), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End If

    End Sub

End Class
End Namespace
