' Writes four regression report sections: a table of variable means, the correlation matrix, the
' coefficient table with significance and an optional equation line, and coefficient confidence
' intervals. Each method sets the output width and registers its section entry, then writes rows
' to _printTarget. The methods share the fields _currentIndex, _betaIndex, _lineCount, _rowValues
' and _betaLabel. When _lineCount is 0 the page layout is drawn again, and each method resets it
' at a page limit. The coefficient sections visit terms through the order list _analysis.i, from
' Mdl.NoInt to NAX.
Imports Reporting
Imports System.Math
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport2

	Private Sub WriteMeanSection()

		' Width grows with the variable count, e.g. MC = 3 gives 7.
		ReportSettings.PageLayout.OutputWidth = 4 + _analysis.MC

		ReportPrinter.AddSectionEntry(144, 6, _sectionNumber, _sectionList)

		_lineCount = 0
		_printTarget.FirstSectionTitle = 1

		'----- TABLE 1. MEANS -----
		For _currentIndex = 1 To _analysis.MC
			' Indices run 0..6; slot 0 stays Nothing and columns 1..6 are filled below.
			_rowValues = New Object(6) {}

			If _lineCount = 0 Then
				RowPredictor.LayoutReportPage(10, 0, _printTarget, _rulers, _messageTexts, _analysis)
			End If

			_rowValues(1) = _analysis.Mdl.XLab(_currentIndex)
			_rowValues(2) = _analysis.N
			_rowValues(3) = ValueFormatter.FormatValue(_analysis.CO.Mean(_currentIndex), _analysis.FmtMean)
			' CO.SD is divided by N - 1 and then square-rooted, e.g. 18 with N = 10 gives Sqrt(2)
			' ≈ 1.414. The guard keeps N = 1 from dividing by zero.
			If _analysis.CO.SD(_currentIndex) > 0 And _analysis.N > 1 Then
				_rowValues(4) = ValueFormatter.FormatValue(Sqrt(Abs(_analysis.CO.SD(_currentIndex) / (_analysis.N - 1))), _analysis.FmtMean)
			Else
				' This is the same marker value that WriteCoefficientTable tests TvBeta against.
				_rowValues(4) = -1.7E+308
			End If
			_rowValues(5) = _analysis.CO.Min(_currentIndex)
			_rowValues(6) = _analysis.CO.Max(_currentIndex)

			ReportPrinter.WriteCellRow(6, _analysis.SkipChars, _rowValues, _zeroIndex, _printTarget)

			_lineCount = _lineCount + 1

			' A page break is taken only while rows remain, so the last row is never followed by
			' one.
			If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _currentIndex < _analysis.MC Then
				_lineCount = 0
				ReportPrinter.InsertPageBreakIfNeeded(_printTarget)
			End If

		Next _currentIndex

		ReportPrinter.WriteBlankLine(_printTarget)

	End Sub
	Private Sub WriteCorrelationMatrix()

		ReportPrinter.AddSectionEntry(156, 12, _sectionNumber, _sectionList)
		ReportSettings.PageLayout.OutputWidth = 4 + _analysis.MC
		' The printer is reset before the fields below are assigned for this matrix.
		MatrixPrinter.ResetPrintType(_matrixPrinter)

		'--------- FORMATTING CORRLATION MATRIX
		_matrixPrinter.Page = _printTarget.Ptt
		_matrixPrinter.SectionTitle = _messageTexts(12)
		_matrixPrinter.Dbl = _zeroIndex
		' 4 columns
		_matrixPrinter.MaxColumns = 4
		' All four columns share the correlation number format.
		For _currentIndex = 1 To _matrixPrinter.MaxColumns
			_matrixPrinter.ColFormat(_currentIndex) = _analysis.FmtCorr
		Next
		_matrixPrinter.NumHeaders = 2
		_matrixPrinter.BoldHeaders = True
		_matrixPrinter.UnderlineHeaders = True
		_matrixPrinter.MatFormat = 0
		' The matrix is square, MC by MC.
		_matrixPrinter.NumRows = _analysis.MC
		_matrixPrinter.NumColumns = _analysis.MC
		_matrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
		' Label and data rulers each get their own Clone of ruler 14.
		_matrixPrinter.LabelRuler = _rulers(14).Clone
		_matrixPrinter.DataRuler = _rulers(14).Clone

		'prints the matrix, labels and everything
		MatrixPrinter.PrintMatrix(0, _matrixPrinter, _analysis.Mat.Corr, _analysis.Mdl.XLab, _analysis.Mdl.XLab2, _analysis.Mdl.XLab1, _printTarget)
		ReportPrinter.WriteBlankLine(_printTarget)

	End Sub

	Private Sub WriteCoefficientTable()

		' For example, MC = 4 gives 13, or 15 when option 242 adds room for the equation line.
		ReportSettings.PageLayout.OutputWidth = 7 + _analysis.MC * 1.5
		If _optionItems(242).ParagraphValues(0) <> 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 2

		_lineCount = 0
		' The error degrees of freedom are stored before the rows are laid out with _analysis.
		_analysis.df = _analysis.DFe
		ReportPrinter.AddSectionEntry(145, 13, _sectionNumber, _sectionList)
		_betaLabel = ""
		_printTarget.FirstSectionTitle = 1

		'BETA COEFFICIENTS , SD, T VALUE, SIGNIFICANCE LEVEL
		For _betaIndex = _analysis.Mdl.NoInt To _analysis.NAX
			_currentIndex = _analysis.i(_betaIndex)
			If _lineCount = 0 Then
				RowPredictor.LayoutReportPage(5, 0, _printTarget, _rulers, _messageTexts, _analysis)
			End If
			_lineCount = _lineCount + 1
			'----- ENTER B
			_betaSignificance = ""
			' A term whose t value holds the marker gets an empty significance cell. Otherwise p ≤
			' AlphaTests selects the first text and anything larger selects the second.
			If _analysis.Mat.TvBeta(_currentIndex) <> -1.7E+308 Then
				If _analysis.Mat.TpBeta(_currentIndex) <= _analysis.AlphaTests Then
					_betaSignificance = StringTable.GetString(199614)
				Else
					_betaSignificance = StringTable.GetString(199621)
				End If
			End If

			_rowValues = New Object(7) {}
			_rowValues(1) = _analysis.Mdl.XLab(_currentIndex)
			_rowValues(2) = ValueFormatter.FormatValue(_analysis.Mat.Beta(_currentIndex), _analysis.FmtBeta)
			_rowValues(3) = ValueFormatter.FormatValue(_analysis.Mat.SeBeta(_currentIndex), _analysis.FmtBeta)
			_rowValues(4) = ValueFormatter.FormatValue(_analysis.Mat.TvBeta(_currentIndex), _analysis.FmtT)
			_rowValues(5) = ValueFormatter.FormatValue(_analysis.Mat.TpBeta(_currentIndex), _analysis.FmtPr)
			_rowValues(6) = _betaSignificance
			ReportPrinter.WriteCellRow(7, _analysis.SkipChars, _rowValues, _zeroIndex, _printTarget)


			' Builds the equation text from raw, unformatted coefficients. Term 0 contributes only
			' its coefficient, and every other term adds coefficient, separator and label. The
			' joining string is inserted only before non-negative coefficients that follow
			' existing text. For example, Beta(0) = 2 and Beta(1) = -0.5 give "2-0.5" followed by
			' the separator and label.
			If _optionItems(242).ParagraphValues(0) <> 0 Then
				If _currentIndex = 0 Then
					_betaLabel = _analysis.Mat.Beta(_currentIndex)
				ElseIf VB.Len(_betaLabel) = 0 Then
					_betaLabel = _analysis.Mat.Beta(_currentIndex) & StringTable.GetString(193246) & _analysis.Mdl.XLab(_currentIndex)
				Else
					If _analysis.Mat.Beta(_currentIndex) >= 0 Then _betaLabel = _betaLabel & StringTable.GetString(433444)
					_betaLabel = _betaLabel & _analysis.Mat.Beta(_currentIndex) & StringTable.GetString(193246) & _analysis.Mdl.XLab(_currentIndex)
				End If
			End If

			' A blank line and a page break close each page and the final term.
			If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _betaIndex = _analysis.NAX Then
				ReportPrinter.WriteBlankLine(_printTarget)
				_lineCount = 0
				ReportPrinter.InsertPageBreakIfNeeded(_printTarget)
			End If

		Next _betaIndex

		' The heading is written with formatting switched on, then the formatting is switched off
		' for the equation.
		If _optionItems(242).ParagraphValues(0) <> 0 Then
			ReportPrinter.ApplyFormatting(_printTarget, 1, 1)

			ReportPrinter.WriteCells(StringTable.GetString(924942), 0, _printTarget)

			ReportPrinter.ApplyFormatting(_printTarget, 0, 0)

			ReportPrinter.WriteCells(_betaLabel, 0, _printTarget)
			ReportPrinter.WriteBlankLine(_printTarget)
			' Clearing the text keeps it from being carried into a later call.
			_betaLabel = ""

		End If

	End Sub

	Private Sub WriteCoefficientIntervals()

		ReportSettings.PageLayout.OutputWidth = 7 + _analysis.MC * 1.5
		_lineCount = 0
		ReportPrinter.AddSectionEntry(146, 3, _sectionNumber, _sectionList)
		_printTarget.FirstSectionTitle = 1

		'STANDARDIZED (BETA) BETAS, SE, CONFIDENCE  INTERVALS
		For _betaIndex = _analysis.Mdl.NoInt To _analysis.NAX
			_currentIndex = _analysis.i(_betaIndex)
			If _lineCount = 0 Then
				RowPredictor.LayoutReportPage(6, 0, _printTarget, _rulers, _messageTexts, _analysis)
			End If
			_lineCount = _lineCount + 1
			_rowValues = New Object(6) {}
			_rowValues(1) = _analysis.Mdl.XLab(_currentIndex)
			_rowValues(2) = ValueFormatter.FormatValue(_analysis.Mat.Beta(_currentIndex), _analysis.FmtBeta)
			_rowValues(3) = ValueFormatter.FormatValue(_analysis.Mat.SeBeta(_currentIndex), _analysis.FmtBeta)
			' The interval is Beta ± TTValue·SE, e.g. 2 ± 2.0·0.5 gives 1.0 to 3.0. When SE is not
			' positive, slots 4 and 5 stay Nothing.
			If _analysis.Mat.SeBeta(_currentIndex) > 0 Then
				_rowValues(4) = ValueFormatter.FormatValue(_analysis.Mat.Beta(_currentIndex) - _analysis.TTValue * _analysis.Mat.SeBeta(_currentIndex), _analysis.FmtBeta)
				_rowValues(5) = ValueFormatter.FormatValue(_analysis.Mat.Beta(_currentIndex) + _analysis.TTValue * _analysis.Mat.SeBeta(_currentIndex), _analysis.FmtBeta)
			End If

			_rowValues(6) = ValueFormatter.FormatValue(_analysis.Mat.StdBeta(_currentIndex), _analysis.FmtBeta)

			ReportPrinter.WriteCellRow(6, _analysis.SkipChars, _rowValues, _zeroIndex, _printTarget)
			If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _betaIndex = _analysis.NAX Then
				_lineCount = 0
				' A note showing TTValue ends each page and the last term.
				ReportPrinter.WriteCells(StringTable.GetString(899630) & ValueFormatter.FormatValue(_analysis.TTValue, _analysis.FmtT) & StringTable.GetString(198807), _zeroIndex, _printTarget)
				ReportPrinter.WriteBlankLine(_printTarget)
				ReportPrinter.InsertPageBreakIfNeeded(_printTarget)
			End If
		Next _betaIndex

	End Sub


End Class
End Namespace
