' Writes two paged tables into _report through ReportPrinter: a detail listing of the _detailTerms
' entries, and a base table of model terms with deviance values and chi-square tail probabilities.
' Each table registers a section entry, sets the output width from its row count, then loops over
' rows. Headings are reprinted whenever _linesOnPage is back at zero. Both tables share _rowValues
' as a per-row cell buffer and _linesOnPage as the page line counter. WriteBaseTable gets its
' headings from WriteSummaryHeader, and both loops use class fields as counters, so those fields
' keep their final values after the call.
Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder12
        ''' <summary>
        ''' Cell buffer for the row being built; index 0 is never filled. It is reallocated for
        ''' every row, so any cell a branch does not set stays Nothing for that row.
        ''' </summary>
        Private _rowValues As Object()


        ''' <summary>
        ''' Prints one row per entry of _detailTerms, indices 1 through _detailTermCount, and repeats the
        ''' column headings at the top of each page.
        ''' </summary>
        Private Sub WriteDetailReport()

            ' The output width grows with the row count, for example 7 + 25 = 32 when _detailTermCount
            ' is 25.
            ReportSettings.PageLayout.OutputWidth = 7 + _detailTermCount

            ' Starting at zero makes the first loop pass print the heading block.
            _linesOnPage = 0

            Call ReportPrinter.AddSectionEntry(40, 40, _sectionCount, _sectionList)

            _report.FirstSectionTitle = 1
            ' The counter is a class field, so its last value outlives the loop. If
            ' _detailTermCount is below 1, nothing is printed after the section entry.
            For _precisionDigits = 1 To _detailTermCount
                If _linesOnPage = 0 Then
                    _report.TitleRuler = _rulers(1)
                    Call ReportPrinter.WriteTitleBlock(_report)
                    Call ProgressReporter.DoEvents()
                    Call ReportPrinter.ApplyTabStops(_rulers(1), _report)
                    Call ReportPrinter.ApplyFormatting(_report, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, _report)
                    Call ReportPrinter.ApplyTabStops(_rulers(13), _report)
                    ' These two heading rows have seven cells each, matching cells 1 to 7 of the
                    ' data rows written below.
                    Call ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, StringTable.GetString(843027), 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, _report)
                    Call ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, _report)
                    Call ReportPrinter.ApplyFormatting(_report, 0, 0)
                End If
                _linesOnPage = _linesOnPage + 1

                ' ReDim without Preserve gives a fresh array with indices 0 to 7, dropping the
                ' previous row's values.
                ReDim _rowValues(7)

                _rowValues(1) = _precisionDigits
                ' A positive Varin is used as an index into Terms for the name; zero or a negative
                ' value prints a fixed string instead.
                If _detailTerms(_precisionDigits).Varin > 0 Then
                    _rowValues(6) = _dataSet.ReportData.Terms(_detailTerms(_precisionDigits).Varin).NameCase
                Else
                    _rowValues(6) = StringTable.GetString(387269)
                End If

                ' When Action is 1, cell 7 is never set and stays Nothing; any other action also
                ' fills cell 7 with the VarOut term's name.
                If _detailTerms(_precisionDigits).Action = 1 Then
                    _rowValues(2) = StringTable.GetString(521946)
                Else
                    _rowValues(2) = StringTable.GetString(951267)
                    _rowValues(7) = _dataSet.ReportData.Terms(_detailTerms(_precisionDigits).VarOut).NameCase
                End If

                _rowValues(3) = _detailTerms(_precisionDigits).NumTerms
                _rowValues(4) = _detailTerms(_precisionDigits).MX

                _rowValues(5) = ValueFormatter.FormatValue(_detailTerms(_precisionDigits).LogLike, XFormat)

                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag, _rowValues(4), _
                                 DoubleFlag, _rowValues(5), 0, _rowValues(6), DoubleFlag, _rowValues(7), DoubleFlag, _report)

                ' The page closes when the counter reaches PageLimit or on the last row. For
                ' example, with PageLimit 20 and 45 rows, headings print before rows 1, 21 and 41,
                ' and blank lines follow rows 20, 40 and 45.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _precisionDigits = _detailTermCount Then
                    _linesOnPage = 0
                    Call ReportPrinter.WriteBlankLine(_report)
                End If

            Next _precisionDigits

        End Sub

        ''' <summary>
        ''' Prints the title block with ruler 7, then four six-cell heading rows for the base table,
        ''' and ends with formatting set back to 0, 0.
        ''' </summary>
        Private Sub WriteSummaryHeader()

            _report.TitleRuler = _rulers(7)
            Call ReportPrinter.WriteTitleBlock(_report)
            Call ReportPrinter.ApplyTabStops(_rulers(7), _report)
            Call ReportPrinter.ApplyFormatting(_report, 1, 1)
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(654051), 0, _report)
            Call ReportPrinter.ApplyFormatting(_report, 1, 1)
            Call ReportPrinter.WriteRow("", 0, _
                             "", 0, _
                             "", 0, _
                             StringTable.GetString(959378), 0, _
                             "", 0, _
                             "", 0, _report)
            Call ReportPrinter.WriteRow("", 0, _
                             "", 0, _
                             "", 0, _
                             StringTable.GetString(959395), 0, _
                             "", 0, _
                             "", 0, _report)
            Call ReportPrinter.WriteRow(StringTable.GetString(799489), 0, _
                             "", 0, _
                             "", 0, _
                             StringTable.GetString(950567), 0, _
                             StringTable.GetString(799954), 0, _
                             "", 0, _report)
            Call ReportPrinter.WriteRow(StringTable.GetString(853160), 0, _
                             StringTable.GetString(797856), 0, _
                             StringTable.GetString(950567), 0, _
                             StringTable.GetString(960394), 0, _
                             StringTable.GetString(799963), 0, _
                             "", 0, _report)
            Call ReportPrinter.ApplyFormatting(_report, 0, 0)

        End Sub

        Private Sub WriteBaseTable()

            Call ReportPrinter.AddSectionEntry(7, 7, _sectionCount, _sectionList)

            ' Same width rule as the detail report: 7 plus one per row.
            ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.ReportData.NumTerms

            _linesOnPage = 0

            _report.FirstSectionTitle = 1
            ' Runs NumTerms + 1 rows. Row 1 is the intercept row when Intercept is 1, otherwise
            ' Terms(1). The last row is the total row. With NumTerms 0 and no intercept, the
            ' single row is the total row.
            For _columnTotal = 1 To _dataSet.ReportData.NumTerms + 1

                If _linesOnPage = 0 Then
                    Call WriteSummaryHeader()
                End If
                _linesOnPage = _linesOnPage + 1

                ReDim _rowValues(6)


                ' Intercept row: the statistic is twice the gap between LKDev and LKDevI, and the
                ' p-value is its upper chi-square tail. For example, LKDev -110 and LKDevI -100
                ' give 20; with NumBs 10 and GroupCount 3, df is 8.
                If _columnTotal = 1 And _dataSet.ReportData.Intercept = 1 Then
                    _degreesOfFreedom = _subModel.NumBs - (_dataSet.GroupCount - 1.0)
                    _rowValues(1) = StringTable.GetString(352854)
                    _rowValues(2) = _degreesOfFreedom
                    _rowValues(3) = ValueFormatter.FormatValue(-2 * _dataSet.LKDev, XFormat)
                    _effectSize = 2 * Math.Abs(_dataSet.LKDev - _dataSet.LKDevI)

                    _expectedCount = 1 - NormalDistribution.ChiSquareCdf(_effectSize, _degreesOfFreedom)
                    _rowValues(4) = ValueFormatter.FormatValue(_effectSize, XFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_expectedCount, YFormat)
                ElseIf _columnTotal = _dataSet.ReportData.NumTerms + 1 Then
                    _rowValues(1) = StringTable.GetString(951032)
                    If _dataSet.ReportData.Intercept = 1 Then
                        _degreesOfFreedom = _subModel.NumBs - (_dataSet.GroupCount - 1)
                    Else
                        _degreesOfFreedom = _subModel.NumBs
                    End If
                    _rowValues(2) = _degreesOfFreedom
                    _rowValues(3) = ValueFormatter.FormatValue(-2 * _dataSet.LKDevI, XFormat)
                Else
                    ' Term row: df is the term's NumDF times (GroupCount - 1), for example 2 × (3
                    ' - 1) = 4, tested against that term's log-likelihood gap from LKDevI.
                    _degreesOfFreedom = _dataSet.ReportData.Terms(_columnTotal).NumDF * (_dataSet.GroupCount - 1)
                    _rowValues(1) = _dataSet.ReportData.Terms(_columnTotal).NameCase
                    _rowValues(2) = _degreesOfFreedom
                    _rowValues(3) = ValueFormatter.FormatValue(-2 * _dataSet.ReportData.Terms(_columnTotal).LogLike, XFormat)
                    _effectSize = 2 * Math.Abs(_dataSet.ReportData.Terms(_columnTotal).LogLike - _dataSet.LKDevI)
                    _expectedCount = 1 - NormalDistribution.ChiSquareCdf(_effectSize, _degreesOfFreedom)
                    _rowValues(4) = ValueFormatter.FormatValue(_effectSize, XFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_expectedCount, YFormat)
                End If

                ' A name longer than MaxNameLen goes on its own line, and the numbers follow on
                ' the next row with an empty first cell.
                If Len(_rowValues(1)) > _dataSet.MaxNameLen Then
                    Call ReportPrinter.WriteCells(_rowValues(1), 0, _report)
                    Call ReportPrinter.WriteRow("", 0, _rowValues(2), 0, _rowValues(3), DoubleFlag, _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, _rowValues(6), DoubleFlag, _report)
                Else
                    Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag, _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, _rowValues(6), DoubleFlag, _report)
                End If

                ' The counter resets only while _columnTotal is below NumTerms, and no blank line
                ' is written here. If a page fills at row NumTerms or later, the remaining rows
                ' continue without new headings.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit And _columnTotal < _dataSet.ReportData.NumTerms Then
                    _linesOnPage = 0
                End If

            Next _columnTotal

            ' The table ends with a blank line, a single-cell note that reuses _rowValues(1), and
            ' another blank line.
            Call ReportPrinter.WriteBlankLine(_report)

            _rowValues(1) = StringTable.GetString(1113087)
            Call ReportPrinter.WriteCells(_rowValues(1), 0, _report)

            Call ReportPrinter.WriteBlankLine(_report)

        End Sub

    End Class

End Namespace
