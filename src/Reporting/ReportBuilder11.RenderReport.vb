' Writes a regression analysis-of-variance table into the report, after appending a note to the
' panel's notes box and setting the page width and section entry. A nine-slot ruler is built first
' and reused for every heading and data row. Rows go in order: an optional intercept row, the
' model row, one row per model term, then error and total rows. The class fields _header, _rulers
' and _zeroIndex carry the output state through every ReportPrinter call. _lineCount drives the
' repeated heading on page overflow.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Reporting
	Partial Friend NotInheritable Class ReportBuilder11

		Private Sub RenderReport()
			Dim formats() As Integer
			Dim spacing() As Double
			Dim ruler As ReportTypes.RulerType

			NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(200858))
			' The width grows with the number of terms; for example, 4 terms give CInt(12 + 6) =
			' 18.
			ReportSettings.PageLayout.OutputWidth = CInt(12 + _regressionResult.Mdl.NumTerms * 1.5)
			ReportPrinter.AddSectionEntry(152, 2, _sectionIndex, _sections)
			_header.FirstSectionTitle = 1

			' Formats and spacing pair up by index across nine slots, and slot 0 is zero in both.
			' The column formats come from selected entries of FmtV.
			formats = New Integer() {0, _regressionResult.FmtV(0), _regressionResult.FmtV(0), _regressionResult.FmtV(2), _regressionResult.FmtV(6), _regressionResult.FmtV(6), _regressionResult.FmtV(12), _regressionResult.FmtV(8), _regressionResult.FmtV(8)}
			spacing = New Double() {0, 0.5, 2, 0.9, 1, 1, 0.8, 0.8, 0.7}
			ReportPrinter.BuildRulerFromSpacing(ruler, _zeroIndex, spacing, formats)

			'Table heading
			_header.TitleRuler = _rulers(2)
			ReportPrinter.WriteTitleBlock(_header)
			ReportPrinter.ApplyTabStops(_rulers(1), _header)
			ReportPrinter.ApplyFormatting(_header, 1, 1)
			ReportPrinter.WriteSectionTitle(StringTable.GetString(655586), 0, _header)
			ReportPrinter.ApplyTabStops(ruler, _header)
			ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164001), 0, "", 0, "", 0, "", 0, "", 0, _header)
			ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164016), 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(799954), 0, _header)
			ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(830514), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, _header)
			ReportPrinter.ApplyFormatting(_header, 0, 0)

			'Intercept (mean) row
			If (_regressionResult.Mdl.NoInt = 0) Then
				' This row is written only when the model has an intercept, so its df (1 - NoInt)
				' is always 1. With one degree of freedom the mean square equals SSMean, which is
				' why SSMean fills both columns.
				ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1 - _regressionResult.Mdl.NoInt, _zeroIndex, "", 0, ValueFormatter.FormatValue(_regressionResult.SSMean, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.SSMean, _regressionResult.Fmt(6)), _zeroIndex, _header)
			End If

			'Model row
			BetaValue = -1.7E+308
			' -1.7E+308 marks a missing value throughout. The critical F value at level 1 -
			' AlphaTests is computed only when FRatio is present and the error df is positive,
			' because zero denominator df cannot be used.
			If (_regressionResult.FRatio <> -1.7E+308) Then
				_maximumX = _regressionResult.NAX
				_dfeValue = _regressionResult.DFe
				If (_dfeValue > 0) Then
					_criticalValue = NormalDistribution.InverseFDistribution(1 - _regressionResult.AlphaTests, _maximumX, _dfeValue)
				End If
			End If
			ReportPrinter.WriteRow(StringTable.GetString(584088), 0, _regressionResult.NAX, _zeroIndex, ValueFormatter.FormatValue(_regressionResult.RSquare, _regressionResult.Fmt(2)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.SSModel, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.MSModel, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.FRatio, _regressionResult.Fmt(12)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.FFProb, _regressionResult.Fmt(8)), _zeroIndex, _header)

			'One row per independent variable
			_lineCount = 1
			' With an intercept (NoInt 0), terms start at 2 and coefficient indices shift up by
			' one. Without an intercept, both start unshifted.
			For _rowIndex = 2 - _regressionResult.Mdl.NoInt To _regressionResult.Mdl.NumTerms
				_termFound = 0
				' A term gets a row only if at least one selected column maps to it; terms with no
				' selected column are skipped silently.
				For _columnIndex = 1 To _regressionResult.NAX
					_coefficientIndex = _regressionResult.i(_columnIndex) + (1 - _regressionResult.Mdl.NoInt)
					If (_regressionResult.Mdl.df(_coefficientIndex).Term = _rowIndex) Then
						_termFound = 1
						Exit For
					End If
				Next
				If (_termFound = 1) Then
					' A zero line count means the previous row pushed past the page limit. In that
					' case the headings are rewritten under a continuation title.
					If (_lineCount = 0) Then
						'Repeat the heading on a new page
						_header.TitleRuler = _rulers(2)
						ReportPrinter.WriteTitleBlock(_header)
						ReportPrinter.ApplyTabStops(_rulers(1), _header)
						ReportPrinter.ApplyFormatting(_header, 1, 1)
						ReportPrinter.WriteSectionTitle(StringTable.GetString(1166655), 0, _header)
						ReportPrinter.ApplyTabStops(ruler, _header)
						ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164001), 0, "", 0, "", 0, "", 0, "", 0, _header)
						ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164016), 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(799954), 0, _header)
						ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(830514), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, _header)
						ReportPrinter.ApplyFormatting(_header, 0, 0)
					End If
					' The term's sum of squares is SSModel minus Terms.R2 times SST, so SSModel
					' 50, R2 0.4 and SST 100 give 10. A negative difference is clamped to zero.
					_termSumOfSquares = _regressionResult.SSModel - _regressionResult.Mdl.Terms(_rowIndex).R2 * _regressionResult.SST
					If (_termSumOfSquares < 0) Then
						_termSumOfSquares = 0
					End If
					If (_regressionResult.SSTotal > 0) Then
						' Despite its name, this value is the term's share of the total sum of
						' squares, printed in the R-squared column. For example, 10 / 100 gives
						' 0.1; it is zero when SSTotal is not positive.
						_meanSquare = _termSumOfSquares / _regressionResult.SSTotal
					Else
						_meanSquare = 0
					End If
					_termDf = _regressionResult.Mdl.Terms(_rowIndex).NumDF
					_termMeanSquare = _termSumOfSquares / _termDf
					If (_regressionResult.MSError > 0) Then
						' The F ratio and p-value need a positive error mean square. Power is one
						' minus the noncentral F CDF at the critical value, with noncentrality
						' termDf × F. For example, termMS 10, MSError 2 and 2 df give F 5 and
						' noncentrality 10.
						_fRatio = _termMeanSquare / _regressionResult.MSError
						_fProbability = 1 - NormalDistribution.FCdf(_fRatio, _termDf, _regressionResult.DFe)
						If (_regressionResult.DFe > 0) Then
							Me._criticalValue = NormalDistribution.InverseFDistribution(1 - _regressionResult.AlphaTests, _termDf, _regressionResult.DFe)
							Me.BetaValue = 1 - NormalDistribution.NoncentralFDistribution(_criticalValue, _termDf, _regressionResult.DFe, _termDf * _fRatio)
						End If
					Else
						_fRatio = -1.7E+308
						_fProbability = -1.7E+308
						BetaValue = -1.7E+308
					End If
					' A fresh array is built for each row; slots 1 to 7 are filled and slot 0 is
					' left empty.
					_rowValues = New Object(8) {}
					_rowValues(1) = _regressionResult.Mdl.Terms(_rowIndex).NameCase
					_rowValues(2) = _termDf
					_rowValues(3) = ValueFormatter.FormatValue(_meanSquare, _regressionResult.Fmt(2))
					_rowValues(4) = ValueFormatter.FormatValue(_termSumOfSquares, _regressionResult.Fmt(6))
					_rowValues(5) = ValueFormatter.FormatValue(_termMeanSquare, _regressionResult.Fmt(6))
					_rowValues(6) = ValueFormatter.FormatValue(_fRatio, _regressionResult.Fmt(12))
					_rowValues(7) = ValueFormatter.FormatValue(_fProbability, _regressionResult.Fmt(8))
					ReportPrinter.WriteCellRow(7, _regressionResult.SkipChars, _rowValues, _zeroIndex, _header)
					_lineCount = _lineCount + 1
					' Passing the page limit resets the counter, so the next term row repeats the
					' headings.
					If (ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit) Then
						_lineCount = 0
					End If
				End If
			Next

			'Error row
			If (_regressionResult.RSquare >= 0) Then
				' Slot 3 is reused here as scratch for the error share, 1 - RSquare. It is left
				' blank when RSquare is negative.
				_rowValues(3) = ValueFormatter.FormatValue(1 - _regressionResult.RSquare, _regressionResult.Fmt(2))
			Else
				_rowValues(3) = ""
			End If
			ReportPrinter.WriteRow(StringTable.GetString(340974), 0, _regressionResult.DFe, _zeroIndex, _rowValues(3), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.SSError, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.MSError, _regressionResult.Fmt(6)), _zeroIndex, _header)

			'Total row
			If (_regressionResult.Mdl.NoInt = 0) Then
				' The total label depends on whether the model has an intercept.
				_rowValues(3) = StringTable.GetString(851282)
			Else
				_rowValues(3) = StringTable.GetString(553682)
			End If
			' Total df is N - 1 with an intercept and N without one. For example, N = 20 gives 19
			' or 20.
			ReportPrinter.WriteRow(_rowValues(3), 0, _regressionResult.N + _regressionResult.Mdl.NoInt - 1, _zeroIndex, "", _zeroIndex, ValueFormatter.FormatValue(_regressionResult.SSTotal, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.MSTotal, _regressionResult.Fmt(6)), _zeroIndex, _header)
			ReportPrinter.WriteSectionBreaks(_header)
		End Sub

	End Class
End Namespace
