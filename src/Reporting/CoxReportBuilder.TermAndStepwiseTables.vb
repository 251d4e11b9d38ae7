' Writes two tables into the shared _document through ReportPrinter: a per-term table comparing
' log-likelihoods and R-squared values, and a table with one row per stepwise step. Each method
' registers a section entry, sets the output width from its row count and resets the shared
' _lineCount. A header is printed whenever _lineCount is 0, and the count is reset when a page
' fills, so the header repeats on each page. Each row is built in the class field _cellValues and
' passed to ReportPrinter.WriteRow with a format for each column. R-squared is 1 - exp(2 / n *
' (reference - candidate)) with n = NumDeaths + NumCensored, and is 0 when the candidate
' log-likelihood is not above the reference.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class CoxReportBuilder

	''' <summary>
	''' Relies on DataSet.Terms holding entries 1 to NumTerms, and on the fields _model, _labels,
	''' _rulers and _numberFormat being set before it is called.
	''' </summary>
	Private Sub WriteTermTable()
		Dim TabNum, SubTable As Integer
        TabNum = 37
        SubTable = 37
		' The parentheses make each argument an expression, so a ByRef parameter cannot write back
		' into TabNum or SubTable.
		ReportPrinter.AddSectionEntry((TabNum), (SubTable), _sectionCount, _sections)
        ReportSettings.PageLayout.OutputWidth = 7 + _analysis.DataSet.NumTerms
		_lineCount = 0
		_document.FirstSectionTitle = 1
		
		' Row 0 is the null model, rows 1 to NumTerms are the single terms, and row NumTerms + 1
		' is the full model, so Terms is read only from index 1.
		For _termIndex = 0 To _analysis.DataSet.NumTerms + 1
			
			' _lineCount is 0 on the first row and again after a page fills, so the title block,
			' rulers and three header rows are printed at the top of each page.
			If _lineCount = 0 Then
				_document.TitleRuler = _rulers(14)
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(14), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(866377), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(647241), 0, StringTable.GetString(959441), 0, "", 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(950907), 0, "", 0, StringTable.GetString(843027), 0, StringTable.GetString(959460), 0, StringTable.GetString(959395), 0, "", 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(950907), 0, StringTable.GetString(647241), 0, "", 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
			End If
			
            _lineCount = _lineCount + 1

            ' ReDim clears the previous row's values. Cell 6 is never assigned in this table, so
            ' it always prints empty, and cell 0 is unused.
            ReDim _cellValues(6)
			If _termIndex = 0 Then
				_cellValues(1) = StringTable.GetString(951013)
				_cellValues(2) = _model.NumActiveXs
				
                ' The null-model row shows LogLike0, with 0 in column 4 and the whole RSquared in
                ' column 5.
                _cellValues(3) = ValueFormatter.FormatValue(_analysis.LogLike0, _labels(6))
				_cellValues(4) = ValueFormatter.FormatValue(0.0, _labels(13))
				_cellValues(5) = ValueFormatter.FormatValue(_analysis.RSquared, _labels(13))
			ElseIf _termIndex = _analysis.DataSet.NumTerms + 1 Then 
				_cellValues(1) = StringTable.GetString(951032)
				_degreesFreedom = _model.NumActiveXs
                _cellValues(2) = _degreesFreedom
                _cellValues(3) = ValueFormatter.FormatValue(_analysis.LogLike, _labels(6))
                ' This row mirrors the null-model row: all of RSquared is kept and nothing lost.
                _cellValues(4) = ValueFormatter.FormatValue(_analysis.RSquared, _labels(13))
                _cellValues(5) = ValueFormatter.FormatValue(0.0, _labels(13))
			Else
				_degreesFreedom = _analysis.DataSet.Terms(_termIndex).NumDF
				_cellValues(1) = _analysis.DataSet.Terms(_termIndex).NameCase
                _cellValues(2) = _degreesFreedom
                _cellValues(3) = ValueFormatter.FormatValue(_analysis.DataSet.Terms(_termIndex).LogLike, _labels(6))

                ' The R-squared of the model without the term, against the null model: 0 unless the
                ' term's log-likelihood is above the null model's, with n = NumDeaths +
                ' NumCensored; e.g. n = 100, null -200, term -195 gives 1 - exp(0.02 * -5) = 0.0952.
                If (_analysis.LogLike0 < _analysis.DataSet.Terms(_termIndex).LogLike) Then
                    _rSquared = 1 - Math.Exp(2 / (_analysis.NumDeaths + _analysis.NumCensored) * (_analysis.LogLike0 - _analysis.DataSet.Terms(_termIndex).LogLike))
                Else
                    _rSquared = 0
                End If

				_cellValues(4) = ValueFormatter.FormatValue(_rSquared, _labels(13))
				' Column 5 is RSquared minus the share kept without the term: the share the term adds.
				_cellValues(5) = ValueFormatter.FormatValue((_analysis.RSquared - _rSquared), _labels(13))
			End If

			' A name longer than MaxNameLength gets its own line, and the numbers follow on a
			' second row with an empty name cell. Without this, a long name would push the numbers
			' out of their tab columns.
			If Len(_cellValues(1)) > _analysis.MaxNameLength Then
				ReportPrinter.WriteCells((_cellValues(1)), 0, _document)
                ReportPrinter.WriteRow("", 0, (_cellValues(2)), 0, (_cellValues(3)), _numberFormat, (_cellValues(4)), _numberFormat, (_cellValues(5)), _numberFormat, (_cellValues(6)), _numberFormat, _document)
			Else
				ReportPrinter.WriteRow((_cellValues(1)), 0, (_cellValues(2)), _numberFormat, (_cellValues(3)), _numberFormat, (_cellValues(4)), _numberFormat, (_cellValues(5)), _numberFormat, (_cellValues(6)), _numberFormat, _document)
			End If
			
			' For example, with PageLimit 40 and NumTerms 50, the count resets after the row at
			' _termIndex 39, so a header precedes row 40. No reset happens once _termIndex reaches
			' NumTerms, so the last term and the full-model row stay under the current header.
			If _lineCount = ReportSettings.PageLayout.PageLimit And _termIndex < _analysis.DataSet.NumTerms Then
				_lineCount = 0
			End If
		Next
        ' Separates this table from whatever is written next.
        ReportPrinter.WriteBlankLine(_document)
    End Sub

    ''' <summary>
    ''' Prints rows 1 to _logRowCount from _stepwiseDetails, which must be filled up to that index.
    ''' </summary>
    Private Sub WriteStepwiseTable()
        ReportSettings.PageLayout.OutputWidth = 7 + _logRowCount
        _lineCount = 0
        ReportPrinter.AddSectionEntry(15, 15, _sectionCount, _sections)
        _document.FirstSectionTitle = 1
        For _currentIndex = 1 To _logRowCount
            If (_lineCount = 0) Then
                _document.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_document)
                ' Called once for each page header rather than for each row.
                ProgressReporter.DoEvents()
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865157), 0, _document)
                ReportPrinter.ApplyTabStops(_rulers(10), _document)
                ReportPrinter.WriteRow("", 0, "", 0, _
                           StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, StringTable.GetString(843027), 0, _
                           "", 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, _
                           StringTable.GetString(843034), 0, StringTable.GetString(647241), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
            _lineCount = _lineCount + 1
            ReDim _cellValues(8)
			_cellValues(1) = _currentIndex
            ' Row 1 always gets the same label, whatever its Action. Later rows show one label for
            ' Action = 1 and another for any other value.
            If (_currentIndex = 1) Then
                _cellValues(2) = StringTable.GetString(570593)
            ElseIf _stepwiseDetails(_currentIndex).Action = 1 Then
                _cellValues(2) = StringTable.GetString(521946)
            Else
                _cellValues(2) = StringTable.GetString(951267)
            End If
			_cellValues(3) = _stepwiseDetails(_currentIndex).NumTerms
            _cellValues(4) = _stepwiseDetails(_currentIndex).MX

            _cellValues(5) = ValueFormatter.FormatValue(_stepwiseDetails(_currentIndex).LogLike, _labels(6))

            ' Unlike the term table, the reference here is the full model's LogLike. For example,
            ' with n = 50, full -100 and step -98, the result is 1 - exp(0.04 * -2) = 0.0769.
            If (_analysis.LogLike < _stepwiseDetails(_currentIndex).LogLike) Then
                _rSquared = 1 - Math.Exp(2 / (_analysis.NumDeaths + _analysis.NumCensored) * (_analysis.LogLike - _stepwiseDetails(_currentIndex).LogLike))
            Else
                _rSquared = 0
            End If

			_cellValues(6) = ValueFormatter.FormatValue(_rSquared, _labels(13))
			
            ' Varin names a term by its index in Terms. A value of 0 or less leaves column 7
            ' blank.
            If _stepwiseDetails(_currentIndex).Varin > 0 Then
                _cellValues(7) = _analysis.DataSet.Terms(_stepwiseDetails(_currentIndex).Varin).NameCase
            End If

            ' The removed term is shown only for steps whose Action is not 1, so column 8 stays
            ' blank on Action-1 rows even if VarOut is set.
            If _stepwiseDetails(_currentIndex).Action <> 1 Then
                If _stepwiseDetails(_currentIndex).VarOut > 0 Then
                    _cellValues(8) = _analysis.DataSet.Terms(_stepwiseDetails(_currentIndex).VarOut).NameCase
                End If
            End If

            ReportPrinter.WriteRow((_cellValues(1)), 0, (_cellValues(2)), 0, _
                       (_cellValues(3)), _numberFormat, _
                       (_cellValues(4)), _numberFormat, (_cellValues(5)), 0, _
                       (_cellValues(6)), _numberFormat, (_cellValues(7)), 0, _
                       (_cellValues(8)), 0, _document)
			
            ' A blank line is written both at each page break, before the next header, and after
            ' the last step, which ends the table.
            If ((_lineCount = ReportSettings.PageLayout.PageLimit) Or _
                 _currentIndex = _logRowCount) Then
                _lineCount = 0
                ReportPrinter.WriteBlankLine(_document)
            End If
        Next
    End Sub

End Class
End Namespace
