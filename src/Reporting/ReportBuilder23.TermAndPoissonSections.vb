' Writes two tables of a model report, one row per model term and one row per logged step. Both
' methods share class fields with the rest of the builder: _header, _rowValues, _probability and
' the page-line counter _linesOnPage. Each method resets _linesOnPage to 0 and reprints the title
' and column headings whenever it is 0, so a new page gets its headings. Each row is gathered in
' _rowValues, formatted with ValueFormatter and written with ReportPrinter.WriteRow. Both tables
' end with WriteSectionBreaks.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder23

        ''' <summary>
        ''' The term table has a first row built from the null log-likelihood, one row per model
        ''' term, and a last row built from the full log-likelihood. In every row, column 5 is
        ''' RSquared minus column 4, so it is RSquared in the first row and 0 in the last.
        ''' </summary>
        Private Sub WriteTermSection()
            'Setup columns
            ReportPrinter.AddSectionEntry(37, 37, _sectionCount, _sections)

            ReportSettings.PageLayout.OutputWidth = 8 + _analysis.Model.NumTerms
            _linesOnPage = 0
            _header.FirstSectionTitle = 1

            ' The loop runs NumTerms + 2 times. Index 0 and index NumTerms + 1 are the two summary
            ' rows, and indexes 1 to NumTerms read Model.Terms directly.
            For _termIndex = 0 To _analysis.Model.NumTerms + 1
                ' When the counter is 0, at the start or after a page fills, the title and the
                ' three heading rows are written again.
                If _linesOnPage = 0 Then
                    _header.TitleRuler = _rulers(14)
                    ReportPrinter.WriteTitleBlock(_header)
                    ReportPrinter.ApplyTabStops(_rulers(14), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867673), 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(650404), 0, StringTable.GetString(959441), 0, "", 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(950907), 0, "", 0, StringTable.GetString(843027), 0, StringTable.GetString(959460), 0, StringTable.GetString(959395), 0, "", 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(950907), 0, StringTable.GetString(650404), 0, "", 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If

                _linesOnPage = _linesOnPage + 1

                ' ReDim clears every entry on each pass, so no value from the previous row carries
                ' over. Entry 0 is never used, and entry 6 is never filled in this table, so it
                ' prints empty.
                ReDim _rowValues(6)

                If _termIndex = 0 Then
                    _rowValues(1) = StringTable.GetString(951013)
                    _rowValues(2) = _coxModel.NumActiveXs
                    _rowValues(3) = ValueFormatter.FormatValue(_analysis.NullLogLike, _labels(6))
                    _rowValues(4) = ValueFormatter.FormatValue(0.0, _labels(13))
                    _rowValues(5) = ValueFormatter.FormatValue(_analysis.RSquared, _labels(13))
                ElseIf _termIndex = _analysis.Model.NumTerms + 1 Then
                    ' Closing row. Column 4 holds the full RSquared and column 5 holds 0.
                    _rowValues(1) = StringTable.GetString(951032)
                    _activeXCount = _coxModel.NumActiveXs
                    _rowValues(2) = _activeXCount
                    _rowValues(3) = ValueFormatter.FormatValue(_analysis.FullLogLike, _labels(6))
                    _rowValues(4) = ValueFormatter.FormatValue(_analysis.RSquared, _labels(13))
                    _rowValues(5) = ValueFormatter.FormatValue(0.0, _labels(13))
                Else
                    ' The per-term value in column 4 is derived only when the term's
                    ' log-likelihood is above the null log-likelihood. Otherwise it is 0, which
                    ' also keeps Exp from giving a negative result.
                    _activeXCount = _analysis.Model.Terms(_termIndex).NumDF
                    _rowValues(1) = _analysis.Model.Terms(_termIndex).NameCase
                    _rowValues(2) = _activeXCount
                    _rowValues(3) = ValueFormatter.FormatValue(_analysis.Model.Terms(_termIndex).LogLike, _labels(6))

                    If _analysis.NullLogLike < _analysis.Model.Terms(_termIndex).LogLike Then
                        ' Example: with NullLogLike -100, a term LogLike of -90 and DFError +
                        ' DFNoValue = 20, the exponent is 2/20 * (-10) = -1, and 1 - Exp(-1) ≈
                        ' 0.632.
                        _probability = 1 - System.Math.Exp((2 / (_analysis.DFError + _analysis.DFNoValue)) * (_analysis.NullLogLike - _analysis.Model.Terms(_termIndex).LogLike))
                    Else : _probability = 0
                    End If

                    _rowValues(4) = ValueFormatter.FormatValue(_probability, _labels(13))

                    _rowValues(5) = ValueFormatter.FormatValue(_analysis.RSquared - _probability, _labels(13))
                End If

                ' A label longer than WordWrapLength is written alone on its own line. The numbers
                ' then follow on the next line with an empty first cell, and in that case column 2
                ' is written with format 0 rather than _numberFormat.
                Select Case Len(_rowValues(1))
                    Case Is > _analysis.WordWrapLength
                        ReportPrinter.WriteCells(_rowValues(1), 0, _header)
                        ReportPrinter.WriteRow("", 0,
                        _rowValues(2), 0, _rowValues(3), _numberFormat, _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _rowValues(6), _numberFormat, _header)
                    Case Else
                        ReportPrinter.WriteRow(_rowValues(1), 0,
                        _rowValues(2), _numberFormat, _rowValues(3), _numberFormat, _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _rowValues(6), _numberFormat, _header)
                End Select

                ' The counter is reset only while _termIndex < NumTerms. If the page fills at the
                ' last term, the closing row is still printed without a new heading block.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit And _termIndex < _analysis.Model.NumTerms Then _linesOnPage = 0
            Next _termIndex

            'Clean Tables
            ReportPrinter.WriteSectionBreaks(_header)

        End Sub

        ''' <summary>
        ''' The step table has one row per logged step, from index 1 to _logRowCount in
        ''' _stepwiseDetails. Each row shows the step number, an action label, the term count, MX,
        ''' the log-likelihood, the same derived value as in the term table, and the names of the
        ''' term that entered and the term that left.
        ''' </summary>
        Private Sub WritePoissonSection()
            ReportSettings.PageLayout.OutputWidth = 7 + _logRowCount
            _linesOnPage = 0

            'Setup columns
            ReportPrinter.AddSectionEntry(15, 15, _sectionCount, _sections)
            _header.FirstSectionTitle = 1

            For _currentX = 1 To _logRowCount
                If _linesOnPage = 0 Then
                    _header.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_header)
                    ProgressReporter.DoEvents()
                    ' The title is laid out with _rulers(1). The heading rows and the data rows
                    ' use _rulers(10), which is applied next.
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, _header)
                    ReportPrinter.WriteBlankLine(_header)
                    ReportPrinter.ApplyTabStops(_rulers(10), _header)
                    ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, StringTable.GetString(843027), 0, "", 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If

                _linesOnPage = _linesOnPage + 1

                ReDim _rowValues(8)

                _rowValues(1) = _currentX
                ' Step 1 always gets its own label, whatever its Action value. Details are read
                ' from index 1 up to _logRowCount.
                If _currentX = 1 Then
                    _rowValues(2) = StringTable.GetString(570593)
                ElseIf _stepwiseDetails(_currentX).Action = 1 Then
                    _rowValues(2) = StringTable.GetString(521946)
                Else
                    _rowValues(2) = StringTable.GetString(951267)
                End If
                _rowValues(3) = _stepwiseDetails(_currentX).NumTerms
                _rowValues(4) = _stepwiseDetails(_currentX).MX

                ' LogLike is already a formatted string here, so it is written with format 0.
                _rowValues(5) = ValueFormatter.FormatValue(_stepwiseDetails(_currentX).LogLike, _labels(6))

                ' This uses the same formula and the same zero fallback as the term rows, but it
                ' is applied to the log-likelihood of this step.
                If _analysis.NullLogLike < _stepwiseDetails(_currentX).LogLike Then
                    _probability = 1 - System.Math.Exp((2 / (_analysis.DFError + _analysis.DFNoValue)) * (_analysis.NullLogLike - _stepwiseDetails(_currentX).LogLike))
                Else : _probability = 0
                End If

                _rowValues(6) = ValueFormatter.FormatValue(_probability, _labels(13))

                ' Varin and VarOut are indexes into Model.Terms. A value of 0 or less leaves the
                ' cell empty.
                If _stepwiseDetails(_currentX).Varin > 0 Then
                    _rowValues(7) = _analysis.Model.Terms(_stepwiseDetails(_currentX).Varin).NameCase
                End If

                ' A step with Action 1 never shows a removed term, even when VarOut is positive.
                If _stepwiseDetails(_currentX).Action <> 1 Then
                    If _stepwiseDetails(_currentX).VarOut > 0 Then
                        _rowValues(8) = _analysis.Model.Terms(_stepwiseDetails(_currentX).VarOut).NameCase
                    End If
                End If

                ReportPrinter.WriteRow(_rowValues(1), 0,
                _rowValues(2), 0, _rowValues(3), _numberFormat, _rowValues(4), _numberFormat, _rowValues(5), 0, _rowValues(6), _numberFormat,
                _rowValues(7), 0, _rowValues(8), 0, _header)

                ' The counter also resets on the last row, which only leaves it at 0 once the loop
                ' ends. Mid-table, it resets when the page limit is reached, so the headings are
                ' reprinted.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit _
                Or _currentX = _logRowCount Then _linesOnPage = 0
            Next _currentX

            'Clean Tables
            ReportPrinter.WriteSectionBreaks(_header)
        End Sub

    End Class
End Namespace
