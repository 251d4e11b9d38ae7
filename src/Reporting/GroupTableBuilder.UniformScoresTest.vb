' Writes the uniform-scores test section of the report: a title, two header rows, then three
' result rows, each with a statistic, its probability and one of two labels chosen by a 0.05
' cutoff, plus optional note lines. Values come from index 0 of the _options arrays and are
' formatted with FormatPattern. Each row is staged in the shared _rowValues array before it goes
' to _sheet.
Namespace Reporting

    Partial NotInheritable Class GroupTableBuilder

        Private Sub WriteUniformScoresTest()
            ' With zero or one group nothing is written, not even the title.
            If _options.NumGroups <= 1 Then Exit Sub
            ' Width is set before the title block is written. It grows by one per group, so 3
            ' groups give 9 plus the notes term.
            ReportSettings.PageLayout.OutputWidth = 6 + _options.NumGroups + (_options.ShowNotes * 6)
            Call ReportPrinter.WriteTitleBlock(_sheet)
            Call ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            _sheet.FirstSectionTitle = 1
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1279767) + _options.HeadingVar, 0, _sheet)
            ' Tab stops on ruler 2 are applied to the sheet before the header and result rows, so
            ' those rows share the same column positions.
            Call ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 2, 4.9, 5.8, 6, 6.4, 7, 7.5, 0, 0, 1, 1, 0, 1, 0, 1)
            Call ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
            Call ReportPrinter.WriteBlankLine(_sheet)
            Call ReportPrinter.WriteCells(StringTable.GetString(958769), 0, _sheet)
            Call ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(799954), 0, StringTable.GetString(796544), 0, _sheet)
            Call ReportPrinter.WriteRow(StringTable.GetString(1018099), 0, StringTable.GetString(437238), 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, StringTable.GetString(1279846), 0, _sheet)
            Call ReportPrinter.ApplyFormatting(_sheet, 0, 0)

            ' ReDim without Preserve discards the previous row's values. Only indexes 1 to 5 are
            ' filled, and index 0 stays empty.
            ReDim _rowValues(5)
            _rowValues(1) = StringTable.GetString(1279873)
            _rowValues(2) = StringTable.GetString(1279912)
            _rowValues(3) = ValueFormatter.FormatValue(_options.USValue(0), FormatPattern)
            _rowValues(4) = ValueFormatter.FormatValue(_options.USProb(0), FormatPattern)
            ' Only a probability in [0, 0.05) gets the first label. For example, 0.03 gets it,
            ' while 0.05 or a negative value such as -1 gets the second. The next two rows use the
            ' same rule.
            If _options.USProb(0) >= 0 And _options.USProb(0) < 0.05 Then
                _rowValues(5) = StringTable.GetString(199614)
            Else
                _rowValues(5) = StringTable.GetString(199621)
            End If
            ' The two label columns use zero spacing, and the three value columns are separated by
            ' _columnSpacing.
            Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _sheet)

            ReDim _rowValues(5)
            _rowValues(1) = StringTable.GetString(1279951)
            _rowValues(2) = StringTable.GetString(1279984)
            _rowValues(3) = ValueFormatter.FormatValue(_options.FTest(0), FormatPattern)
            _rowValues(4) = ValueFormatter.FormatValue(_options.FTestProb(0), FormatPattern)
            If _options.FTestProb(0) >= 0 And _options.FTestProb(0) < 0.05 Then
                _rowValues(5) = StringTable.GetString(199614)
            Else
                _rowValues(5) = StringTable.GetString(199621)
            End If
            Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _sheet)

            ReDim _rowValues(5)
            _rowValues(1) = StringTable.GetString(1280029)
            _rowValues(2) = StringTable.GetString(1280070)
            _rowValues(3) = ValueFormatter.FormatValue(_options.KappaTest(0), FormatPattern)
            _rowValues(4) = ValueFormatter.FormatValue(_options.KappaProb(0), FormatPattern)
            If _options.KappaProb(0) >= 0 And _options.KappaProb(0) < 0.05 Then
                _rowValues(5) = StringTable.GetString(199614)
            Else
                _rowValues(5) = StringTable.GetString(199621)
            End If
            Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _sheet)
            Call ReportPrinter.WriteBlankLine(_sheet)
            ' The note lines and a closing blank line are written only when ShowNotes is set.
            If _options.ShowNotes Then
                Call ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)
                Call ReportPrinter.WriteCells(StringTable.GetString(1280131), 0, _sheet)
                Call ReportPrinter.WriteCells(StringTable.GetString(1280311), 0, _sheet)
                Call ReportPrinter.WriteCells(StringTable.GetString(1280438), 0, _sheet)
                Call ReportPrinter.WriteCells(StringTable.GetString(1280551), 0, _sheet)
                Call ReportPrinter.WriteBlankLine(_sheet)
            End If
        End Sub

    End Class

End Namespace
