' Writes two sections of a Cox regression report into the shared document through ReportPrinter.
' WriteCoxSections writes one row per subset index from 0 to NumSubsets, each holding the number
' of Xs, the log likelihood, a pseudo R-squared and its gain over the previous row. It repeats the
' title block and the two header rows whenever the line counter drops back to zero. WriteSummary
' builds a text equation from the coefficients and variable labels, then writes it under a section
' title, followed by fixed text lines. Both methods use the class field _currentIndex as their
' loop variable.
Imports System.Text
Imports System.Math

Namespace Reporting

	Partial Friend NotInheritable Class CoxReportBuilder

		Private Sub WriteCoxSections()
			' Width grows by one for each active X, so 3 active Xs give 7 + 3 = 10.
			ReportSettings.PageLayout.OutputWidth = 7 + _model.NumActiveXs
			' Starting at 0 makes the first loop pass write the title block and headers.
			_lineCount = 0
			ReportPrinter.AddSectionEntry(6, 6, _sectionCount, _sections)

			_previousRSquared = 0

			_document.FirstSectionTitle = 1

			' Row 0 is the null model, and rows 1 to NumSubsets read _stepwiseSummaries, which
			' must hold entries at each of those indices.
			For _currentIndex = 0 To _analysis.NumSubsets
				If _lineCount = 0 Then
					_document.TitleRuler = _rulers(1)
					ReportPrinter.WriteTitleBlock(_document)
					ProgressReporter.DoEvents()
					ReportPrinter.ApplyTabStops(_rulers(1), _document)
					ReportPrinter.ApplyFormatting(_document, 1, 1)
					ReportPrinter.WriteSectionTitle(StringTable.GetString(865220), 0, _document)
					ReportPrinter.ApplyTabStops(_rulers(8), _document)

					' These two rows form a two-line header over the five columns written for each
					' subset.
					ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(840588), 0, StringTable.GetString(843027), 0, StringTable.GetString(647241), 0, StringTable.GetString(647241), 0, _document)
					ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(340963), 0, StringTable.GetString(247822), 0, _document)

					ReportPrinter.ApplyFormatting(_document, 0, 0)
				End If

				_lineCount = _lineCount + 1

				' A fresh array is built for each row, and only slots 1 to 5 are filled.
				_cellValues = New Object(7) {}
				_cellValues(1) = _currentIndex
				If _currentIndex = 0 Then
					_cellValues(3) = ValueFormatter.FormatValue(_analysis.LogLike0, _labels(6))
					_rSquared = 0
					_cellValues(2) = _currentIndex
				Else
					_cellValues(2) = _stepwiseSummaries(_currentIndex).NumXs
					_cellValues(3) = ValueFormatter.FormatValue(_stepwiseSummaries(_currentIndex).LogLike, _labels(6))
					' If the model's log likelihood does not exceed the null value, R-squared
					' stays at 0 instead of going negative.
					If _analysis.LogLike0 < _stepwiseSummaries(_currentIndex).LogLike Then
						' Pseudo R-squared is 1 - exp((2 / (NumDeaths + NumCensored)) *
						' (LogLike0 - LogLike)). For example, with 100 deaths and censored rows, a
						' null log likelihood of -60 and a model log likelihood of -50, it is 1 -
						' exp(-0.2), about 0.181.
						_rSquared = 1 - Exp((2 / (_analysis.NumDeaths + _analysis.NumCensored)) * (_analysis.LogLike0 - _stepwiseSummaries(_currentIndex).LogLike))
					Else
						_rSquared = 0
					End If
				End If
				_cellValues(4) = ValueFormatter.FormatValue(_rSquared, _labels(13))
				' The gain is measured against the previous row. Resetting _previousRSquared to 0
				' before the loop makes row 0's gain 0.
				_cellValues(5) = ValueFormatter.FormatValue(_rSquared - _previousRSquared, _labels(13))
				_previousRSquared = _rSquared

				' Only the index column is written with format 0, and the other four use
				' _numberFormat.
				ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), _numberFormat, _cellValues(3), _numberFormat, _cellValues(4), _numberFormat, _cellValues(5), _numberFormat, _document)

				' A page ends after PageLimit rows or after the last subset, so with a limit of
				' 50, rows 0 to 49 fill the first page. Resetting the counter makes the next row
				' start a new title block.
				If _lineCount = ReportSettings.PageLayout.PageLimit Or _currentIndex = _analysis.NumSubsets Then
					_lineCount = 0
					ReportPrinter.WriteBlankLine(_document)
				End If
			Next
		End Sub

		Private Sub WriteSummary()
			_modelEquation = ""
			For _currentIndex = 1 To _model.NumActiveXs
				' The first term has no leading separator. Later terms get a shared separator, and
				' non-negative coefficients get one more string before it.
				If Len(_modelEquation) = 0 Then
					_modelEquation = Trim(_model.B(_currentIndex)) & StringTable.GetString(193246) & _analysis.DataSet.df(_model.XDNum(_currentIndex)).Label
				Else
					If _model.B(_currentIndex) >= 0 Then
						_modelEquation = _modelEquation & StringTable.GetString(959485)
					End If
					_modelEquation = _modelEquation & StringTable.GetString(50054) & Trim(_model.B(_currentIndex)) & StringTable.GetString(193246) & _analysis.DataSet.df(_model.XDNum(_currentIndex)).Label
				End If
			Next

			' The summary uses the base width with no per-X columns.
			ReportSettings.PageLayout.OutputWidth = 7
			_document.TitleRuler = _rulers(4)
			ReportPrinter.WriteTitleBlock(_document)
			ReportPrinter.ApplyTabStops(_rulers(1), _document)
			ReportPrinter.ApplyFormatting(_document, 1, 1)
			_document.FirstSectionTitle = 1

			ReportPrinter.WriteSectionTitle(StringTable.GetString(867446), 0, _document)
			ReportPrinter.ApplyFormatting(_document, 0, 0)
			' Fixed strings wrap the equation, which is written as a single cell.
			_modelEquation = StringTable.GetString(959490) & _modelEquation & StringTable.GetString(561758)
			ReportPrinter.WriteCells(_modelEquation, 0, _document)
			ReportPrinter.WriteBlankLine(_document)

			ReportPrinter.WriteCells(StringTable.GetString(959501), 0, _document)
			ReportPrinter.WriteCells(StringTable.GetString(959542), 0, _document)
			ReportPrinter.WriteCells(StringTable.GetString(959754), 0, _document)
			ReportPrinter.WriteCells(StringTable.GetString(959952), 0, _document)
			ReportPrinter.WriteBlankLine(_document)
			' Clearing the field here leaves no equation text behind once the summary is written.
			_modelEquation = ""
		End Sub

	End Class

End Namespace
