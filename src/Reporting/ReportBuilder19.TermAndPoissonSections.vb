' Writes two tables into the shared _document: one compares each model term's log-likelihood and
' pseudo R-squared with the null and full models, and the other lists one row per stepwise step.
' Both methods follow the same sequence. They register the section, size the output width from the
' row count, and loop over rows, rewriting the title block, tab stops and column headings whenever
' _linesOnPage is zero. They then write section breaks. They share class fields such as
' _rowValues, _rSquared, _linesOnPage and _document, so each call overwrites these values.
Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder19

        Private Sub WriteTermSections()
            ReportPrinter.AddSectionEntry(37, 37, _activeSections, _sections)
            ' The width grows with the term count, so five terms give a width of 13.
            ReportSettings.PageLayout.OutputWidth = 8 + _analysisData.Fit.NumTerms
            _linesOnPage = 0
            _document.FirstSectionTitle = 1

            ' The loop writes NumTerms + 2 rows. Index 0 is the null-model row, the last index is
            ' the full-model row, and indices 1 to NumTerms read Fit.Terms directly. Terms must
            ' therefore be addressable from 1 to NumTerms.
            For _termIndex = 0 To _analysisData.Fit.NumTerms + 1
                ' The reset just before the loop makes the first pass write headings. After that,
                ' headings are written again only after a page-limit reset.
                If _linesOnPage = 0 Then
                    _document.TitleRuler = _rulers(14)
                    ReportPrinter.WriteTitleBlock(_document)
                    ReportPrinter.ApplyTabStops(_rulers(14), _document)
                    ReportPrinter.ApplyFormatting(_document, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867673), 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 1, 1)
                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(650404), 0, StringTable.GetString(959441), 0, "", 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(950907), 0, "", 0, StringTable.GetString(843027), 0, StringTable.GetString(959460), 0, StringTable.GetString(959395), 0, "", 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(950907), 0, StringTable.GetString(650404), 0, "", 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If

                _linesOnPage += 1
                ' Elements 1 to 6 map to the printed columns, and element 0 is not written.
                _rowValues = New Object(6) {}

                If _termIndex = 0 Then
                    _rowValues(1) = StringTable.GetString(951013)
                    _rowValues(2) = _model.NumActiveXs
                    _rowValues(3) = ValueFormatter.FormatValue(_analysisData.NullLogLike, _formatStrings(6))
                    ' Column 4 is the row's R-squared and column 5 is the gap to the full model.
                    ' The null row therefore shows 0 and FullRSquared, and the full row reverses
                    ' them.
                    _rowValues(4) = ValueFormatter.FormatValue(0.0, _formatStrings(13))
                    _rowValues(5) = ValueFormatter.FormatValue(_analysisData.FullRSquared, _formatStrings(13))
                ElseIf _termIndex = _analysisData.Fit.NumTerms + 1 Then
                    _rowValues(1) = StringTable.GetString(951032)
                    _dfValue = _model.NumActiveXs
                    _rowValues(2) = _dfValue
                    _rowValues(3) = ValueFormatter.FormatValue(_analysisData.FullLogLike, _formatStrings(6))
                    _rowValues(4) = ValueFormatter.FormatValue(_analysisData.FullRSquared, _formatStrings(13))
                    _rowValues(5) = ValueFormatter.FormatValue(0.0, _formatStrings(13))
                Else
                    _dfValue = _analysisData.Fit.Terms(_termIndex).NumDF
                    _rowValues(1) = _analysisData.Fit.Terms(_termIndex).NameCase
                    _rowValues(2) = _dfValue
                    _rowValues(3) = ValueFormatter.FormatValue(_analysisData.Fit.Terms(_termIndex).LogLike, _formatStrings(6))
                    ' The pseudo R-squared is 1 - exp(2/n × (null LL - term LL)), where n is
                    ' events plus censored. With n = 100, a null LL of -200 and a term LL of -190,
                    ' the exponent is -0.2 and R-squared is about 0.181. A term that does not beat
                    ' the null gets 0, so the value never goes negative.
                    If _analysisData.NullLogLike < _analysisData.Fit.Terms(_termIndex).LogLike Then
                        _rSquared = 1.0 - Math.Exp(2.0 / (_analysisData.NumEvents + _analysisData.NumCensored) * (_analysisData.NullLogLike - _analysisData.Fit.Terms(_termIndex).LogLike))
                    Else
                        _rSquared = 0.0
                    End If
                    _rowValues(4) = ValueFormatter.FormatValue(_rSquared, _formatStrings(13))
                    ' This column shows how much R-squared the full model adds beyond this term
                    ' alone.
                    _rowValues(5) = ValueFormatter.FormatValue(_analysisData.FullRSquared - _rSquared, _formatStrings(13))
                End If

                ' A name longer than MaxNameLength is written on its own line. Its numbers follow
                ' on the next row behind an empty first cell.
                If Len(_rowValues(1)) > _analysisData.MaxNameLength Then
                    ReportPrinter.WriteCells(_rowValues(1), 0, _document)
                    ReportPrinter.WriteRow("", 0, _rowValues(2), 0, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _document)
                Else
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _document)
                End If

                ' The counter resets only when it exactly equals PageLimit and a term row remains.
                ' Hitting the limit on the last term or the full row therefore starts no new page,
                ' and the full-model row stays with the preceding rows.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit And _termIndex < _analysisData.Fit.NumTerms Then
                    _linesOnPage = 0
                End If
            Next

            ReportPrinter.WriteSectionBreaks(_document)
        End Sub

        ''' <summary>
        ''' Writes one row per stepwise step, from 1 to _sectionCount. _stepwiseDetails is read from
        ''' index 1.
        ''' </summary>
        Private Sub WritePoissonSections()
            ' The width is seven plus the number of stepwise steps.
            ReportSettings.PageLayout.OutputWidth = 7 + _sectionCount
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(15, 15, _activeSections, _sections)
            _document.FirstSectionTitle = 1

            For _rowIndex2 = 1 To _sectionCount
                If _linesOnPage = 0 Then
                    _document.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_document)
                    ' This lets pending events be processed once per page while a long table is
                    ' written.
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), _document)
                    ReportPrinter.ApplyFormatting(_document, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, _document)
                    ReportPrinter.WriteBlankLine(_document)
                    ' The section title uses ruler 1, but the column headings and data rows use
                    ' ruler 10.
                    ReportPrinter.ApplyTabStops(_rulers(10), _document)
                    ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, StringTable.GetString(843027), 0, "", 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If

                _linesOnPage += 1
                _rowValues = New Object(8) {}
                _rowValues(1) = _rowIndex2
                ' Step 1 always gets the starting label whatever its Action is. Later steps get
                ' one of two labels depending on whether Action equals 1.
                If _rowIndex2 = 1 Then
                    _rowValues(2) = StringTable.GetString(570593)
                ElseIf _stepwiseDetails(_rowIndex2).Action = 1 Then
                    _rowValues(2) = StringTable.GetString(521946)
                Else
                    _rowValues(2) = StringTable.GetString(951267)
                End If
                _rowValues(3) = _stepwiseDetails(_rowIndex2).NumTerms
                _rowValues(4) = _stepwiseDetails(_rowIndex2).MX
                _rowValues(5) = ValueFormatter.FormatValue(_stepwiseDetails(_rowIndex2).LogLike, _formatStrings(6))
                ' This uses the same pseudo R-squared as the term table, measured against the null
                ' model with n = events plus censored and floored at 0.
                If _analysisData.NullLogLike < _stepwiseDetails(_rowIndex2).LogLike Then
                    _rSquared = 1.0 - Math.Exp(2.0 / (_analysisData.NumEvents + _analysisData.NumCensored) * (_analysisData.NullLogLike - _stepwiseDetails(_rowIndex2).LogLike))
                Else
                    _rSquared = 0.0
                End If
                _rowValues(6) = ValueFormatter.FormatValue(_rSquared, _formatStrings(13))
                ' Varin and VarOut are indices into Fit.Terms. A value of zero or less leaves that
                ' column empty.
                If _stepwiseDetails(_rowIndex2).Varin > 0 Then
                    _rowValues(7) = _analysisData.Fit.Terms(_stepwiseDetails(_rowIndex2).Varin).NameCase
                End If
                ' A removed-term name is shown only for steps whose Action is not 1.
                If _stepwiseDetails(_rowIndex2).Action <> 1 AndAlso _stepwiseDetails(_rowIndex2).VarOut > 0 Then
                    _rowValues(8) = _analysisData.Fit.Terms(_stepwiseDetails(_rowIndex2).VarOut).NameCase
                End If

                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), 0, _rowValues(6), _columnGap, _rowValues(7), 0, _rowValues(8), 0, _document)

                ' Unlike the term table, the counter also resets on the final row. The loop ends
                ' right after, so this starts no new page.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _sectionCount Then
                    _linesOnPage = 0
                End If
            Next

            ReportPrinter.WriteSectionBreaks(_document)
        End Sub

    End Class

End Namespace
