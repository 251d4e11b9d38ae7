' Writes a results table into _document with one row for each optbox flag on _cellRow that is
' nonzero, up to four rows. If any flag is set, it first sets the page width, writes the title
' block and section title, loads a ten-stop ruler and writes three header rows. Each set flag then
' adds a data row built from FirstStat, SecondStat and one further statistic with its bounds. The
' shared _rowValues array is rebuilt for every row, a note follows only when optbox is set, and
' two blank lines close the table.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    ''' <summary>
    ''' Reads _cellRow, _rulers and _document and overwrites _rowValues; when all four flags are
    ''' zero it writes nothing and changes no layout setting.
    ''' </summary>
    Private Sub WriteReportSections()
        'This subroutine calls the routines that generate the various
        ' reports.

        If _cellRow.optbox <> 0 Or _cellRow.optbox2 <> 0 Or _cellRow.optbox3 <> 0 Or _cellRow.optbox4 <> 0 Then
            ' The header block runs under the same combined condition as the trailing spacing, so
            ' a table is either started and closed or not touched at all.
            ReportSettings.PageLayout.OutputWidth = 11
            _document.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ' FirstSectionTitle is set just before the section title is written, and formatting is
            ' set to (1, 1) around that title.
            _document.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(730853), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ReportPrinter.WriteBlankLine(_document)
            ' Ten tab widths go into _rulers(13), which is then applied, so headers and data rows
            ' share the same columns; the widths add up to 0.5 + 2.2 + 5 × 0.9 + 0.5 + 0.6 = 8.3.
            ReportPrinter.ApplyRulerPreset(0, New Double() {0, 0.5, 2.2, 0.9, 0.9, 0.9, 0.9, 0.9, 0.5, 0.6}, _rulers(13))
            ReportPrinter.ApplyTabStops(_rulers(13), _document)
            ' Each WriteRow call takes seven text-and-flag pairs, one per column; in this first
            ' header row the fifth and sixth headings end with _cellRow.LabelY.
            ReportPrinter.WriteRow(StringTable.GetString(840363), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(915714), 0, StringTable.GetString(84070) & _cellRow.LabelY, 0, StringTable.GetString(84133) & _cellRow.LabelY, 0, StringTable.GetString(840363), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(1195885), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(808044), 0, StringTable.GetString(1195906), 0, StringTable.GetString(1195906), 0, StringTable.GetString(1195921), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(1195938), 0, StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, StringTable.GetString(1195864), 0, StringTable.GetString(1197361), 0, StringTable.GetString(1197361), 0, StringTable.GetString(105117), 0, _document)
            ' Formatting goes back to (0, 0) after the three header rows, so the data rows below
            ' use that setting rather than (1, 1).
            ReportPrinter.ApplyFormatting(_document, 0, 0)
        End If

        If _cellRow.optbox <> 0 Then
            ' Object(7) has indexes 0 to 7; index 0 is never used and 1 to 7 are the seven
            ' columns. A fresh array means cell 7 is Nothing unless set below, so a width from an
            ' earlier row cannot carry over.
            _rowValues = New Object(7) {}
            _rowValues(1) = StringTable.GetString(1197376)
            _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
            _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
            _rowValues(4) = ValueFormatter.FormatValue(_cellRow.Option1Stat.Value, _cellRow.ValueFormat)
            _rowValues(5) = ValueFormatter.FormatValue(_cellRow.Option1Stat.Lower, _cellRow.ValueFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_cellRow.Option1Stat.Upper, _cellRow.ValueFormat)
            ' The width cell is filled only when neither bound equals -1.7E+308; for example Lower
            ' 2.5 and Upper 4.0 give a formatted 1.5, while a Lower of -1.7E+308 leaves the cell
            ' Nothing.
            If Not (_cellRow.Option1Stat.Lower = -1.7E+308) And Not (_cellRow.Option1Stat.Upper = -1.7E+308) Then
                _rowValues(7) = ValueFormatter.FormatValue(_cellRow.Option1Stat.Upper - _cellRow.Option1Stat.Lower, _cellRow.ValueFormat)
            End If
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
        End If

        ' Same layout as the row above, except for the label and the use of Option2Stat in cells 4
        ' to 7.
        If _cellRow.optbox2 <> 0 Then
            _rowValues = New Object(7) {}
            _rowValues(1) = StringTable.GetString(617153)
            _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
            _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
            _rowValues(4) = ValueFormatter.FormatValue(_cellRow.Option2Stat.Value, _cellRow.ValueFormat)
            _rowValues(5) = ValueFormatter.FormatValue(_cellRow.Option2Stat.Lower, _cellRow.ValueFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_cellRow.Option2Stat.Upper, _cellRow.ValueFormat)
            If Not (_cellRow.Option2Stat.Lower = -1.7E+308) And Not (_cellRow.Option2Stat.Upper = -1.7E+308) Then
                _rowValues(7) = ValueFormatter.FormatValue(_cellRow.Option2Stat.Upper - _cellRow.Option2Stat.Lower, _cellRow.ValueFormat)
            End If
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
        End If

        ' This row uses ThirdStat in cells 4 to 7, with the same -1.7E+308 check on its bounds
        ' before the width cell is filled.
        If _cellRow.optbox3 <> 0 Then
            _rowValues = New Object(7) {}
            _rowValues(1) = StringTable.GetString(730975)
            _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
            _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
            _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ValueFormat)
            _rowValues(5) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Lower, _cellRow.ValueFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Upper, _cellRow.ValueFormat)
            If Not (_cellRow.ThirdStat.Lower = -1.7E+308) And Not (_cellRow.ThirdStat.Upper = -1.7E+308) Then
                _rowValues(7) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Upper - _cellRow.ThirdStat.Lower, _cellRow.ValueFormat)
            End If
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
        End If

        ' The last data row uses Option4Stat, so any rows that appear keep the fixed order of
        ' option 1, 2, 3, then 4.
        If _cellRow.optbox4 <> 0 Then
            _rowValues = New Object(7) {}
            _rowValues(1) = StringTable.GetString(1197407)
            _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
            _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
            _rowValues(4) = ValueFormatter.FormatValue(_cellRow.Option4Stat.Value, _cellRow.ValueFormat)
            _rowValues(5) = ValueFormatter.FormatValue(_cellRow.Option4Stat.Lower, _cellRow.ValueFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_cellRow.Option4Stat.Upper, _cellRow.ValueFormat)
            If Not (_cellRow.Option4Stat.Lower = -1.7E+308) And Not (_cellRow.Option4Stat.Upper = -1.7E+308) Then
                _rowValues(7) = ValueFormatter.FormatValue(_cellRow.Option4Stat.Upper - _cellRow.Option4Stat.Lower, _cellRow.ValueFormat)
            End If
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
        End If

        ' The note is written only for the first option, after all data rows and after a blank
        ' line, so it follows the whole table and not its own row.
        If _cellRow.optbox <> 0 Then
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteCells(StringTable.GetString(1197430), 0, _document)
        End If

        If _cellRow.optbox <> 0 Or _cellRow.optbox2 <> 0 Or _cellRow.optbox3 <> 0 Or _cellRow.optbox4 <> 0 Then
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteBlankLine(_document)
        End If

    End Sub


End Class
End Namespace
