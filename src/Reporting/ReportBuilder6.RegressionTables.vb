' Builds three paged regression tables and a set of bootstrap histograms from the shared
' regression model. Each table method appends a note, sets the output width, registers a section,
' then walks the terms in the order held in i(1..NAX). The header is rebuilt whenever _linesOnPage
' is zero, and that counter is reset at a page end or after the last term. The fields _alphaIndex,
' _termIndex, _rowValues and _linesOnPage are shared by all four methods. Slot 0 of _rowValues is
' unused; slot 1 holds the term label and the higher slots hold formatted numbers.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder6


	Private Sub WriteRegressionReport()
		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1163328))
		' Width grows by 1.5 per MC before rounding, so MC = 4 gives CInt(11) = 11, and MC = 3
		' gives CInt(9.5) = 10 under VB banker's rounding.
		ReportSettings.PageLayout.OutputWidth = CInt(5 + 1.5 * _regressionModel.MC)
		_linesOnPage = 0
		ReportPrinter.AddSectionEntry(29, 89, _sectionIndex, _sectionList)
		_header.FirstSectionTitle = 1
		' _alphaIndex counts steps in entry order, and _termIndex is the model term entered at
		' that step.
		For _alphaIndex = 1 To _regressionModel.NAX
			_termIndex = _regressionModel.i(_alphaIndex)
			ReDim _rowValues(7)
			If _linesOnPage = 0 Then RegressionEngine2.BuildReportHeader(2, 0, _header, _rulers, _labels2, _regressionModel)
			_linesOnPage = _linesOnPage + 1
			_rowValues(1) = _regressionModel.Mdl.XLab(_termIndex)
			_dfNumerator1 = _alphaIndex
			' Denominator df for the cumulative test at this step. For example, N = 50, NoInt = 0
			' and alpha = 3 give 50 + 0 - 3 - 1 = 46.
			_dfDenominator1 = _regressionModel.N + _regressionModel.Mdl.NoInt - _alphaIndex - 1
			_dfNumerator2 = _regressionModel.NAX - _alphaIndex
			_dfDenominator2 = _regressionModel.DFe
			' These sentinels are formatted as they stand whenever a df or 1 - R² test below
			' fails.
			_fChange1 = -1.7E+308
			_pValueChange1 = -1.7E+308
			_fChange2 = -1.7E+308
			_pValueChange2 = -1.7E+308
			If _dfNumerator1 > 0.0# And _dfDenominator1 > 0.0# Then
				If 1.0# - _regressionModel.Mat.Sqr2(_termIndex) > 0.0# Then
					' F = (R²/df1) / ((1 - R²)/df2). For example, R² = 0.4, df1 = 2 and df2 = 40
					' give 0.2 / 0.015 ≈ 13.33.
					_fChange1 = _regressionModel.Mat.Sqr2(_termIndex) / _dfNumerator1 / ((1.0# - _regressionModel.Mat.Sqr2(_termIndex)) / _dfDenominator1)
					' The p-value is 1 minus the value FProbability returns for this F and these
					' dfs.
					_pValueChange1 = 1.0# - NormalDistribution.FProbability(_fChange1, _dfNumerator1, _dfDenominator1)
				End If
			End If
			If _dfNumerator2 > 0.0# And _dfDenominator2 > 0.0# Then
				If 1.0# - _regressionModel.RSquare > 0.0# Then
					' Tests the R² still added by the NAX - alpha later terms against the full
					' model's residual. For example, RSquare = 0.6, step R² = 0.4, df 2 and DFe 40
					' give 0.1 / (0.4/40) = 10.
					_fChange2 = (_regressionModel.RSquare - _regressionModel.Mat.Sqr2(_termIndex)) / _dfNumerator2 / ((1.0# - _regressionModel.RSquare) / _dfDenominator2)
					_pValueChange2 = 1.0# - NormalDistribution.FProbability(_fChange2, _dfNumerator2, _dfDenominator2)
				End If
			End If
			_rowValues(2) = ValueFormatter.FormatValue(_regressionModel.Mat.Sqr2(_termIndex), _regressionModel.FmtCorr)
			_rowValues(3) = ValueFormatter.FormatValue(_regressionModel.RSquare - _regressionModel.Mat.Sqr2(_termIndex), _regressionModel.FmtCorr)
			_rowValues(4) = ValueFormatter.FormatValue(_fChange1, _regressionModel.FmtT)
			_rowValues(5) = ValueFormatter.FormatValue(_pValueChange1, _regressionModel.FmtPr)
			_rowValues(6) = ValueFormatter.FormatValue(_fChange2, _regressionModel.FmtT)
			_rowValues(7) = ValueFormatter.FormatValue(_pValueChange2, _regressionModel.FmtPr)

			ReportPrinter.WriteCellRow(7, _regressionModel.SkipChars, _rowValues, _defaultIndex, _header)

			' Fires near the page limit or on the last term, and writes three label lines plus a
			' blank line. Zeroing _linesOnPage makes the next row rebuild the header.
			If ((ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit - 3) Or (_alphaIndex = _regressionModel.NAX)) Then
				_linesOnPage = 0
				ReportPrinter.WriteCells(_labels2(94), 0, _header)
				ReportPrinter.WriteCells(_labels2(92), 0, _header)
				ReportPrinter.WriteCells(_labels2(93), 0, _header)
				ReportPrinter.WriteBlankLine(_header)
			End If
		Next _alphaIndex
	End Sub

	Private Sub WriteInterceptBlock()
		_bootstrapPictureCount = 0
		' Histograms are drawn only when bootstrapping is active. The intercept plot, from B(0),
		' is added only when the model has an intercept.
		If _regressionModel.BT.Active <> 0.0# Then
			If _regressionModel.Mdl.NoInt = 0 Then
				PlotRenderer.CreateHistogram("", _dataBlocks(84).Values(0), CInt(_dataBlocks(85).Values(0)), _dataBlocks(84).SelectedIndex, _bootstrapPictureCount, _categories, _regressionModel.BT.Nb, _regressionModel.BT.MRB.B(0).X, StringTable.GetString(39112), StringTable.GetString(1163377), _panel)
			End If

			' Draws one histogram per entered term, from the bootstrap samples at that term's
			' index in B.
			For _alphaIndex = 1 To _regressionModel.NAX
				_termIndex = _regressionModel.i(_alphaIndex)
				PlotRenderer.CreateHistogram("", _dataBlocks(84).Values(0), CInt(_dataBlocks(85).Values(0)), _dataBlocks(84).SelectedIndex, _bootstrapPictureCount, _categories, _regressionModel.BT.Nb, _regressionModel.BT.MRB.B(_termIndex).X, StringTable.GetString(39112), StringTable.GetString(1163406) & _regressionModel.Mdl.XLab(_termIndex) & StringTable.GetString(36888), _panel)
			Next _alphaIndex
		End If
	End Sub

	Private Sub WriteSimpleCorrTable()
		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(865285))
		ReportSettings.PageLayout.OutputWidth = 4 + _regressionModel.NAX1
		_linesOnPage = 0
		ReportPrinter.AddSectionEntry(30, 5, _sectionIndex, _sectionList)
		_header.FirstSectionTitle = 1
		For _alphaIndex = 1 To _regressionModel.NAX
			_termIndex = _regressionModel.i(_alphaIndex)
			If _linesOnPage = 0 Then RegressionEngine2.BuildReportHeader(3, 0, _header, _rulers, _labels2, _regressionModel)
			_linesOnPage = _linesOnPage + 1
			ReDim _rowValues(6)
			_rowValues(1) = _regressionModel.Mdl.XLab(_termIndex)
			_rowValues(2) = ValueFormatter.FormatValue(_regressionModel.Mat.Sqr2(_termIndex), _regressionModel.FmtCorr)
			' When SSTotal is not positive, slots 3 and 4 stay Nothing from the ReDim instead of
			' dividing by zero.
			If _regressionModel.SSTotal > 0.0# Then
				_rowValues(3) = ValueFormatter.FormatValue(_regressionModel.Mat.IncSeqSS(_termIndex) / _regressionModel.SSTotal, _regressionModel.FmtCorr)
				_rowValues(4) = ValueFormatter.FormatValue(_regressionModel.Mat.LastSS(_termIndex) / _regressionModel.SSTotal, _regressionModel.FmtCorr)
			End If
			_rowValues(5) = ValueFormatter.FormatValue(_regressionModel.Mat.Smpr2(_termIndex), _regressionModel.FmtCorr)
			' Squares the partial correlation so it matches the squared measures in the other
			' columns.
			_rowValues(6) = ValueFormatter.FormatValue(System.Math.Pow(_regressionModel.Mat.PartialCorr(_termIndex), 2.0#), _regressionModel.FmtCorr)

			ReportPrinter.WriteCellRow(6, _regressionModel.SkipChars, _rowValues, _defaultIndex, _header)

			' Unlike the regression report, this page test uses equality with PageLimit, and it
			' ends with a page-break check instead of label lines.
			If ((ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit) Or (_alphaIndex = _regressionModel.NAX)) Then
				_linesOnPage = 0
				ReportPrinter.WriteBlankLine(_header)
				ReportPrinter.InsertPageBreakIfNeeded(_header)
			End If
		Next
	End Sub

	Private Sub WriteSumOfSquaresTable()
		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1163874))
		ReportSettings.PageLayout.OutputWidth = 4 + _regressionModel.NAX1
		_linesOnPage = 0
		ReportPrinter.AddSectionEntry(34, 63, _sectionIndex, _sectionList)
		_header.FirstSectionTitle = 1
		For _alphaIndex = 1 To _regressionModel.NAX
			_termIndex = _regressionModel.i(_alphaIndex)
			If _linesOnPage = 0 Then RegressionEngine2.BuildReportHeader(4, 0, _header, _rulers, _labels2, _regressionModel)
			_linesOnPage = _linesOnPage + 1
			ReDim _rowValues(6)
			_rowValues(1) = _regressionModel.Mdl.XLab(_termIndex)
			' Multiplying the step's R² by SSTotal turns it into a regression sum of squares; for
			' example, 0.4 × 250 = 100.
			_rowValues(2) = ValueFormatter.FormatValue(_regressionModel.Mat.Sqr2(_termIndex) * _regressionModel.SSTotal, _regressionModel.FmtMS)
			_rowValues(3) = ValueFormatter.FormatValue(_regressionModel.Mat.IncSeqSS(_termIndex), _regressionModel.FmtMS)
			_rowValues(4) = ValueFormatter.FormatValue(_regressionModel.Mat.LastSS(_termIndex), _regressionModel.FmtMS)
			_rowValues(5) = ValueFormatter.FormatValue(_regressionModel.Mat.SimpleCorr(_termIndex), _regressionModel.FmtCorr)
			_rowValues(6) = ValueFormatter.FormatValue(_regressionModel.Mat.PartialCorr(_termIndex), _regressionModel.FmtCorr)

			ReportPrinter.WriteCellRow(6, _regressionModel.SkipChars, _rowValues, _defaultIndex, _header)

			If ((ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit) Or (_alphaIndex = _regressionModel.NAX)) Then
				_linesOnPage = 0
				ReportPrinter.WriteBlankLine(_header)
				ReportPrinter.InsertPageBreakIfNeeded(_header)
			End If
		Next
	End Sub

End Class
End Namespace
