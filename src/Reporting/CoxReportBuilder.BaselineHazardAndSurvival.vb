' Builds two paged tables of a Cox report from the per-record results in _records.
' BuildSummaryReport prints one row per record: time, baseline cumulative hazard, linear
' predictor, its exponential, the record's cumulative hazard and its survival. FillResultsSection
' prints the baseline survival table, one row per run of records sharing Row1 that has positive
' DT. Both stop early when the row count exceeds ReportSettings.MaxRows, register a section with
' AddSectionEntry, and write a title and column-header block whenever _lineCount is zero. They
' share class fields (_rowIndex2, _lineCount, _cellValues, _hazard), and each resets the ones it
' needs on entry.
Namespace Reporting
Partial Friend NotInheritable Class CoxReportBuilder

    Private Sub BuildSummaryReport()
        'This routine writes out the baseline hazard and survival table

        If _analysis.RowCount > ReportSettings.MaxRows Then Exit Sub

        'Set Levels
        ReportSettings.PageLayout.OutputWidth = 4 + _analysis.RowCount

        ' A zero count makes the first loop pass write the title and header block before any data
        ' row.
        _lineCount = 0

        'Write the Preamble
        ReportPrinter.AddSectionEntry(8, 8, _sectionCount, _sections)

        _document.FirstSectionTitle = 1 'used to delimit locations in the output, and first Section Title Number

        For _rowIndex = 1 To _analysis.RowCount

            ' Calls ProgressReporter.DoEvents on every 10th row rather than on every row.
            If (_rowIndex Mod 10) = 0 Then ProgressReporter.DoEvents()

            ' With UseDataOrder = 1 records print in stored order. Otherwise the Order of the
            ' record at position _rowIndex picks which record prints there, so if
            ' _records(1).Order is 5, record 5 prints first.
            If _analysis.UseDataOrder = 1 Then
                _rowIndex2 = _rowIndex
            Else
                _rowIndex2 = _records(_rowIndex).Order
            End If

            'Write the Tables
            If _lineCount = 0 Then
                ' The header block is written on the first row and again after each page break
                ' resets _lineCount.
                _document.TitleRuler = _rulers(9)
                ProgressReporter.DoEvents()
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(9), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865983), 0, _document)

                ' These three header rows have seven columns each, matching the seven cells
                ' written per data row below.
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(802546), 0, StringTable.GetString(166081), 0 _
                                       , StringTable.GetString(100926), 0, StringTable.GetString(958939), 0 _
                                       , StringTable.GetString(802546), 0, _document)
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(632602), 0, StringTable.GetString(958960), 0 _
                                       , StringTable.GetString(884549), 0, StringTable.GetString(912726), 0 _
                                       , StringTable.GetString(215447), 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _analysis.TimeLabel, 0 _
                                       , StringTable.GetString(912726), 0, StringTable.GetString(660732), 0 _
                                       , StringTable.GetString(660737), 0, StringTable.GetString(958979), 0 _
                                       , StringTable.GetString(958992), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If

            _lineCount = _lineCount + 1

            ' ReDim discards the previous row's cells. Only indices 1 to 7 are filled.
            ReDim _cellValues(8)

            With _records(_rowIndex2)
                _cellValues(1) = .Row
                _cellValues(2) = ValueFormatter.FormatValue(.Time, _labels(8))
                ' A record with Censor = 0 gets a marker string appended to its row label.
                If .Censor = 0 Then _cellValues(1) = _cellValues(1) & StringTable.GetString(433444)

                _cellValues(3) = ValueFormatter.FormatValue(.H0, _labels(7))
                _cellValues(4) = ValueFormatter.FormatValue(.Xb, _labels(7))
                _cellValues(5) = ValueFormatter.FormatValue(.ExpXB, _labels(7))

                ' The record's cumulative hazard is the baseline hazard scaled by exp(xb). For
                ' example, H0 = 0.2 and ExpXB = 1.5 give 0.3.
                _hazard = .H0 * .ExpXB
            End With
            _cellValues(6) = ValueFormatter.FormatValue(_hazard, _labels(7))
            ' _hazard is reused to hold survival exp(-H). For H = 0.3 that is about 0.741.
            _hazard = Math.Exp(-_hazard)
            _cellValues(7) = ValueFormatter.FormatValue(_hazard, _labels(7))

            ReportPrinter.WriteRow(_cellValues(1), _numberFormat _
                                 , _cellValues(2), _numberFormat _
                                 , _cellValues(3), _numberFormat _
                                 , _cellValues(4), _numberFormat _
                                 , _cellValues(5), _numberFormat _
                                 , _cellValues(6), _numberFormat _
                                 , _cellValues(7), _numberFormat _
                                 , _document)

            ' After PageLimit rows, or on the last row, the count returns to zero so the next row
            ' starts with a fresh header block.
            If _lineCount = ReportSettings.PageLayout.PageLimit Or _
                _rowIndex = _analysis.RowCount Then
                _lineCount = 0
            End If

        Next

        ReportPrinter.WriteBlankLine(_document)

    End Sub

    Private Sub FillResultsSection()
        'This routine writes out the baseline survival table

        If _analysis.RowCount > ReportSettings.MaxRows Then Exit Sub

        'Set Levels
        ReportPrinter.AddSectionEntry(14, 14, _sectionCount, _sections)

        ' The output width here follows _foldCount rather than the row count.
        ReportSettings.PageLayout.OutputWidth = _foldCount + 7

        _lineCount = 0
        ' Starting at zero means a record whose Row1 is 0 is skipped until a different Row1 has
        ' been printed.
        _previousRow1 = 0

        _document.FirstSectionTitle = 1 'used to delimit locations in the output, and first Section Title Number

        ' This table walks records in stored order and ignores Order and UseDataOrder.
        For _rowIndex2 = 1 To _analysis.RowCount

            If (_rowIndex2 Mod 50) = 0 Then ProgressReporter.DoEvents()

            ' Cells are cleared on every record. A negative S0, H0 or Alpha below therefore leaves
            ' its column blank instead of repeating an earlier value.
            ReDim _cellValues(5)

            'Write the Tables
            With _records(_rowIndex2)
                ' Only the first record of each run of consecutive equal Row1 values prints, and
                ' only when its DT is positive.
                If Not _previousRow1 = .Row1 And .DT > 0 Then
                    If _lineCount = 0 Then

                        ' The title block uses ruler 6 with ruler 1 tab stops. The table body
                        ' switches to ruler 15 before the headers.
                        _document.TitleRuler = _rulers(6)
                        ReportPrinter.WriteTitleBlock(_document)
                        ReportPrinter.ApplyTabStops(_rulers(1), _document)
                        ReportPrinter.ApplyFormatting(_document, 1, 1)

                        'add title to the Rich Textbox Notes
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(876438))
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(876438), 0, _document)

                        ReportPrinter.ApplyTabStops(_rulers(15), _document)

                        ' An optional extra header row appears above the standard three when
                        ' ExtraHeader = 1.
                        If _analysis.ExtraHeader = 1 Then
                            ReportPrinter.ApplyFormatting(_document, 1, 0)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(959005), 0 _
                                                 , StringTable.GetString(959005), 0, "", 0 _
                                                 , StringTable.GetString(959005), 0, _document)
                            ReportPrinter.ApplyFormatting(_document, 1, 1)
                        End If

                        ReportPrinter.WriteRow("", 0, StringTable.GetString(632602), 0 _
                                             , StringTable.GetString(632602), 0, "", 0 _
                                             , StringTable.GetString(632602), 0, _document)
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(802546), 0 _
                                             , StringTable.GetString(802546), 0, "", 0 _
                                             , StringTable.GetString(912726), 0, _document)
                        ReportPrinter.WriteRow(StringTable.GetString(423290), 0, StringTable.GetString(215447), 0 _
                                             , StringTable.GetString(912726), 0, StringTable.GetString(576102), 0 _
                                             , StringTable.GetString(942393), 0, _document)
                        ReportPrinter.ApplyFormatting(_document, 0, 0)

                    End If

                    _lineCount = _lineCount + 1

                    _cellValues(1) = ValueFormatter.FormatValue(.Time, _labels(8))

                    If .S0 >= 0 Then _cellValues(2) = ValueFormatter.FormatValue(.S0, _labels(5))
                    If .H0 >= 0 Then _cellValues(3) = ValueFormatter.FormatValue(.H0, _labels(5))
                    ' Alpha and its complement are written together. For example, Alpha = 0.95
                    ' gives 0.05 in the last column.
                    If .Alpha >= 0 Then
                        _cellValues(4) = ValueFormatter.FormatValue(.Alpha, _labels(5))
                        _cellValues(5) = ValueFormatter.FormatValue(1 - .Alpha, _labels(5))
                    End If

                    ReportPrinter.WriteRow(_cellValues(1), _numberFormat _
                                       , _cellValues(2), _numberFormat _
                                       , _cellValues(3), _numberFormat _
                                       , _cellValues(4), _numberFormat _
                                       , _cellValues(5), _numberFormat _
                                       , _document)

                    ' The header repeats once the current page reaches PageLimit, or after the
                    ' last record.
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Or _
                        _rowIndex2 = _analysis.RowCount Then
                        _lineCount = 0
                    End If

                    ' Only printed rows update the tracker, so a record with a new Row1 but DT <=
                    ' 0 does not block a later record with that same Row1.
                    _previousRow1 = .Row1
                End If
            End With

        Next

        ' A blank line separates this table from whatever is written next.
        ReportPrinter.WriteBlankLine(_document)

    End Sub

End Class
End Namespace
