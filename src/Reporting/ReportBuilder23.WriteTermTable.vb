' Writes a table of log-likelihood statistics with one row per model comparison, repeating a title
' and column-header block at the top of each page. Row 0 compares the constant-only model with the
' full PH model. The middle rows compare each term's log-likelihood with the full PH model. The
' last row shows only the full model's -2 log-likelihood. Rows are built in the shared _rowValues
' array, and _linesOnPage decides when the header block is written again.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23

    Private Sub WriteTermTable()

        'Purpose: This routine writes both the PH and ANODEV
        '         stats on the output file.
        Dim LinesPerPage As Integer = 36

        ReportPrinter.AddSectionEntry(36, LinesPerPage, _sectionCount, _sections)
        ' Add the approximate number of lines of output
        ' needed for this analysis.
        ReportSettings.PageLayout.OutputWidth = 7 + _analysis.DataSet.NumTerms

        'Write the Model and Loglikelihood
        _linesOnPage = 0
        _header.FirstSectionTitle = 1
        ' The loop runs NumTerms + 2 times: index 0 is the constant-model row, 1..NumTerms are the
        ' term rows (Terms is indexed from 1 here), and NumTerms + 1 is the closing full-model
        ' row; for example, 3 terms give indices 0 to 4, which is five rows.
        For _termIndex = 0 To _analysis.DataSet.NumTerms + 1
            ' The header block is written at the start and again whenever the page counter below
            ' has been reset to zero.
            If (_linesOnPage = 0) Then
                _header.TitleRuler = _rulers(13)
                ReportPrinter.WriteTitleBlock(_header)
                ReportPrinter.ApplyTabStops(_rulers(13), _header)
                ReportPrinter.ApplyFormatting(_header, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(654051), 0, _header)
                ReportPrinter.ApplyFormatting(_header, 1, 1)

                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959378), 0, "", 0, "", 0, _header)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959395), 0, "", 0, "", 0, _header)

                ReportPrinter.WriteRow(StringTable.GetString(950907), 0, "", 0, StringTable.GetString(950943), 0, StringTable.GetString(950567), 0, StringTable.GetString(799954), 0, "", 0, _header)
                ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(960394), 0, StringTable.GetString(799963), 0, "", 0, _header)

                ReportPrinter.ApplyFormatting(_header, 0, 0)
            End If
            'Write detail for the ANODEV and PH models
            _linesOnPage = _linesOnPage + 1
            ' Re-dimensioning without Preserve clears every slot, so cells a branch does not fill
            ' (4 and 5 on the last row, 6 on every row) print empty.
            ReDim _rowValues(6)
            If _termIndex = 0 Then
                _activeXCount = _coxModel.NumActiveXs
                _rowValues(1) = StringTable.GetString(951013)
                _rowValues(2) = _activeXCount
                _rowValues(3) = ValueFormatter.FormatValue(-2 * _analysis.LogLikeConst, _labels(6))
                ' Abs keeps the deviance non-negative whatever the order of the two values; for
                ' example, LogLikeConst -120 and LogLikePH -110 give 2 * 10 = 20, and the p-value
                ' is the upper chi-square tail at 20 with _activeXCount degrees of freedom.
                _deviance = 2 * Math.Abs(_analysis.LogLikePH - _analysis.LogLikeConst)
                _pValue = 1 - NormalDistribution.ChiSquareCdf(_deviance, _activeXCount)
                _rowValues(4) = ValueFormatter.FormatValue(_deviance, _labels(3))
                _rowValues(5) = ValueFormatter.FormatValue(_pValue, _labels(5))

            ElseIf _termIndex = _analysis.DataSet.NumTerms + 1 Then
                _rowValues(1) = StringTable.GetString(951032)
                _activeXCount = _coxModel.NumActiveXs
                _rowValues(2) = _activeXCount
                _rowValues(3) = ValueFormatter.FormatValue(-2 * _analysis.LogLikePH, _labels(6))
            Else
                ' Each term's degrees of freedom come from its own NumDF rather than the model's
                ' active count.
                _activeXCount = _analysis.DataSet.Terms(_termIndex).NumDF
                _rowValues(1) = _analysis.DataSet.Terms(_termIndex).NameCase
                _rowValues(2) = _activeXCount
                _rowValues(3) = ValueFormatter.FormatValue(-2 * _analysis.DataSet.Terms(_termIndex).LogLike, _labels(6))
                _deviance = 2 * Math.Abs(_analysis.DataSet.Terms(_termIndex).LogLike - _analysis.LogLikePH)
                _pValue = 1 - NormalDistribution.ChiSquareCdf(_deviance, _activeXCount)
                _rowValues(4) = ValueFormatter.FormatValue(_deviance, _labels(3))
                _rowValues(5) = ValueFormatter.FormatValue(_pValue, _labels(5))

            End If


            ' A label longer than the allowed width goes on a line of its own, and its numbers
            ' follow on a row with an empty first column.
            If Len(_rowValues(1)) > _analysis.MaxLabelLength Then
                ReportPrinter.WriteCells(_rowValues(1), 0, _header)
                ReportPrinter.WriteRow("", 0, _rowValues(2), 0, _rowValues(3), _numberFormat, _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _rowValues(6), _numberFormat, _header)
            Else
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _numberFormat, _rowValues(3), _numberFormat, _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _rowValues(6), _numberFormat, _header)
            End If

            ' The reset happens only while later term rows remain, so a new header is never
            ' started just for the final rows.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit And (_termIndex < _analysis.DataSet.NumTerms) Then
                _linesOnPage = 0
            End If

        Next

        ' After the table come a blank line, one closing text line and the section breaks.
        ReportPrinter.WriteBlankLine(_header)
        _rowValues(1) = StringTable.GetString(951055)
        ReportPrinter.WriteCells(_rowValues(1), 0, _header)
        ReportPrinter.WriteSectionBreaks(_header)

    End Sub

End Class
End Namespace
