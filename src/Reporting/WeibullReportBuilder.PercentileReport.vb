' Builds the percentile table for the currently selected group. For each requested percentile it
' derives a standardized quantile z for the chosen distribution. From z it produces a
' probability-plot estimate and a maximum-likelihood estimate with a confidence band. Each row is
' printed to the report and, optionally, written to storage columns. The routine works entirely
' through shared fields of the partial class: _dataSet supplies fits, percentiles and settings,
' _cdfValue the interval multiplier, and _pageCounter counts rows since the last printed header.
Namespace Reporting
Partial NotInheritable Class WeibullReportBuilder

#Region "Routines"

	''' <summary>
	''' Returns with no output when the MLE fit has zero parameters (M = 0).
	''' </summary>
	Private Sub WritePercentileTable()
		_pageCounter = 0
		With _dataSet.Groups(_dataSet.GroupIndex)
			_mleCount = .wMLE.M
			If _mleCount = 0 Then Exit Sub
			' One extra output column per percentile, e.g. 9 percentiles give a width of 14.
			ReportSettings.PageLayout.OutputWidth = 5 + _dataSet.PercentileCount
			With _panelForm ' frmPanel
				NoteWriter.AppendText(.RichTextBox_Notes, _labels(86))
			End With
			' Redimensioned once per call, so entry 3 is zeroed and stays 0 for every row; only
			' entries 1 and 2 are set inside the loop.
			ReDim _initialValues(3)
			_heSection.FirstSectionTitle = 1
			For _rowIndex2 = 1 To _dataSet.PercentileCount
				ReDim _rowCells(5)

				' Each branch yields z plus a location (_logScale) and spread (_inverseShape) from
				' the probability-plot fit. For types 4 and 8, shape and scale are converted:
				' location = ln|scale| and spread = 1/shape. A zero shape or scale leaves whatever
				' value the field already held.
				Select Case _dataSet.DistributionType
					Case 4, 8
						_residualValue = NormalDistribution.ComputeExtremeValueQuantile(_dataSet.Percentiles(_rowIndex2))
						If .wPP.Shape.Value <> 0 Then _inverseShape = 1 / .wPP.Shape.Value
						If .wPP.Scale.Value <> 0 Then _logScale = Math.Log(Math.Abs(.wPP.Scale.Value))

					Case 5
						_residualValue = NormalDistribution.ComputeExtremeValueQuantile(_dataSet.Percentiles(_rowIndex2))
						_logScale = .wPP.Shape.Value
						_inverseShape = .wPP.Scale.Value

					Case 6, 7
						_residualValue = NormalDistribution.ComputeLogisticQuantile(_dataSet.Percentiles(_rowIndex2))
						_logScale = .wPP.Shape.Value
						_inverseShape = .wPP.Scale.Value

					Case 1, 2, 3
						_residualValue = NormalDistribution.ComputeNormalQuantile(_dataSet.Percentiles(_rowIndex2))
						_logScale = .wPP.Shape.Value
						_inverseShape = .wPP.Scale.Value
				End Select
				' Linear predictor on the fitted scale, e.g. location 4.605 (ln 100), spread 0.5
				' and z = -0.3665 give 4.422.
				_inputValue = _logScale + _residualValue * _inverseShape
				' Maps the predictor back to data units. ScaleType 0 keeps it, 1 exponentiates and
				' any other value raises 10 to it; the threshold is added in every case.
				' Continuing the example, ScaleType 1 gives about 83.26 plus the threshold.
				Select Case _dataSet.ScaleType
					Case 0
						_convergenceTol = _inputValue + .wPP.Threshold.Value
					Case 1
						_convergenceTol = Math.Exp(_inputValue) + .wPP.Threshold.Value
					Case Else
						_convergenceTol = (10 ^ _inputValue) + .wPP.Threshold.Value
				End Select

				' The gradient g = (1, z) of B(1,1) + z*B(1,2). The loops form g'Vc g over the
				' first _mleCount entries, e.g. for two parameters Vc(1,1) + z*(Vc(1,2)+Vc(2,1)) +
				' z^2*Vc(2,2).
				_initialValues(1) = 1
				_percentileStdError = 0

				_initialValues(2) = _residualValue

				For _maxRow = 1 To _mleCount
					For _rowOffset = 1 To _mleCount
						_percentileStdError = _percentileStdError + _initialValues(_maxRow) * _initialValues(_rowOffset) * .wMLE.Vc(_maxRow, _rowOffset)
					Next _rowOffset
				Next _maxRow
				' Abs keeps Sqrt from returning NaN if the quadratic form comes out negative.
				_percentileStdError = Math.Sqrt(Math.Abs(_percentileStdError))
				_percentileEstimate = .wMLE.B(1, 1) + _residualValue * .wMLE.B(1, 2)
				' Symmetric band on the transformed scale with half-width _cdfValue times the
				' standard error.
				_lowerConfidenceLimit = _percentileEstimate - _cdfValue * _percentileStdError
				_upperCi = _percentileEstimate + _cdfValue * _percentileStdError
				' Back-transforms the estimate and both limits. Types 2, 4, 6 and 8 exponentiate,
				' type 1 uses base 10, and types 3, 5 and 7 only add the MLE threshold. A value of
				' 300 or more becomes the sentinel -1.7E+308 instead, which the storage step
				' skips.
				Select Case _dataSet.DistributionType
					Case 2, 4, 6, 8
						If _percentileEstimate < 300 Then _percentileEstimate = Math.Exp(_percentileEstimate) + .wMLE.Threshold.Value Else _percentileEstimate = -1.7E+308
						If _lowerConfidenceLimit < 300 Then _lowerConfidenceLimit = Math.Exp(_lowerConfidenceLimit) + .wMLE.Threshold.Value Else _lowerConfidenceLimit = -1.7E+308
						If _upperCi < 300 Then _upperCi = Math.Exp(_upperCi) + .wMLE.Threshold.Value Else _upperCi = -1.7E+308
					Case 1
						If _percentileEstimate < 300 Then _percentileEstimate = (10 ^ _percentileEstimate) + .wMLE.Threshold.Value Else _percentileEstimate = -1.7E+308
						If _lowerConfidenceLimit < 300 Then _lowerConfidenceLimit = (10 ^ _lowerConfidenceLimit) + .wMLE.Threshold.Value Else _lowerConfidenceLimit = -1.7E+308
						If _upperCi < 300 Then _upperCi = (10 ^ _upperCi) + .wMLE.Threshold.Value Else _upperCi = -1.7E+308
					Case 3, 5, 7
						_percentileEstimate = _percentileEstimate + .wMLE.Threshold.Value
						_lowerConfidenceLimit = _lowerConfidenceLimit + .wMLE.Threshold.Value
						_upperCi = _upperCi + .wMLE.Threshold.Value
				End Select

				' A nonzero _valueColumn enables printing; the storage block below runs
				' regardless.
				If _valueColumn <> 0 Then
					' Header is printed on the first row and again whenever the row counter has
					' been reset to 0.
					If _pageCounter = 0 Then
						_heSection.TitleRuler = _rulers(5)
						ReportPrinter.WriteTitleBlock(_heSection)
						ReportPrinter.ApplyTabStops(_rulers(1), _heSection)
						ReportPrinter.ApplyFormatting(_heSection, 1, 1)

						' Group variable and label are appended only when there is more than one
						' group.
						If _dataSet.GroupCount = 1 Then
							_headerText = WeibullCalculations.GetDistributionName(_dataSet.DistributionType) + StringTable.GetString(50054) + _labels(86)
						Else
							_headerText = WeibullCalculations.GetDistributionName(_dataSet.DistributionType) + StringTable.GetString(50054) + _labels(86) + StringTable.GetString(912502) + _unitNames(_dataSet.GroupVariable) + StringTable.GetString(567839) + _groupLabels(_groupIndex)
						End If
						If .wMLE.Threshold.Value <> 0 Then _headerText = _headerText + StringTable.GetString(1019136) + ValueFormatter.FormatValue(.wMLE.Threshold.Value, _dataSet.ValueFormat)
						ReportPrinter.WriteSectionTitle(_headerText, 0, _heSection)
						_headerText = ""
						ReportPrinter.ApplyTabStops(_rulers(9), _heSection)

						' SetTitleWords spreads each column heading over up to four lines; a line
						' empty in all five columns is not printed.
						_lineCount = 4
						ReDim _groupTitles(_lineCount), _groupLabels2(_lineCount), _axisLabels(_lineCount), _footerTexts(_lineCount), _footnotes(_lineCount)

						WeibullCalculations.SetTitleWords(1, StringTable.GetString(423224), "", _bottomTitle, _groupTitles)
						WeibullCalculations.SetTitleWords(3, StringTable.GetString(1019167), StringTable.GetString(879204), _bottomTitle, _groupLabels2)
						WeibullCalculations.SetTitleWords(3, StringTable.GetString(1019186), StringTable.GetString(879204), _bottomTitle, _axisLabels)
						WeibullCalculations.SetTitleWords(3, _titlePrefix + StringTable.GetString(912599), StringTable.GetString(1019203), _bottomTitle, _footerTexts)
						WeibullCalculations.SetTitleWords(3, _titlePrefix + StringTable.GetString(912614), StringTable.GetString(1019203), _bottomTitle, _footnotes)

						For _titleLineIndex = 1 To _lineCount
							If Len(_groupTitles(_titleLineIndex) & _groupLabels2(_titleLineIndex) & _axisLabels(_titleLineIndex) & _footerTexts(_titleLineIndex) & _footnotes(_titleLineIndex)) > 0 Then ReportPrinter.WriteRow(_groupTitles(_titleLineIndex), 0, _groupLabels2(_titleLineIndex), 0, _axisLabels(_titleLineIndex), 0, _footerTexts(_titleLineIndex), 0, _footnotes(_titleLineIndex), 0, _heSection)
						Next _titleLineIndex
						ReportPrinter.ApplyFormatting(_heSection, 0, 0)
						' The counter restarts from the current page value and then counts printed
						' rows. Reaching PageLimit resets it to 0, so the next row reprints the
						' header.
						_pageCounter = ReportSettings.PageLayout.CurrentPage

					End If

					' Percentile is shown in percent, e.g. 0.1 prints as 10.
					_rowCells(1) = ValueFormatter.FormatValue(_dataSet.Percentiles(_rowIndex2) * 100, _numberFormat)
					_rowCells(2) = ValueFormatter.FormatValue(_convergenceTol, _dataSet.ValueFormat)
					_rowCells(3) = ValueFormatter.FormatValue(_percentileEstimate, _dataSet.ValueFormat)
					_rowCells(4) = ValueFormatter.FormatValue(_lowerConfidenceLimit, _dataSet.ValueFormat)
					_rowCells(5) = ValueFormatter.FormatValue(_upperCi, _dataSet.ValueFormat)
					ReportPrinter.WriteRow(_rowCells(1), _columnIndex2, _rowCells(2), _columnIndex2, _rowCells(3), _columnIndex2, _rowCells(4), _columnIndex2, _rowCells(5), _columnIndex2, _heSection)

					_pageCounter = _pageCounter + 1
					If _pageCounter >= ReportSettings.PageLayout.PageLimit Then _pageCounter = 0
				End If

				' Each percentile goes to the next storage row, _iterationCount, in columns 7 to
				' 12. The counter is not reset here, so repeated calls append rows. Cells holding
				' the sentinel are left unwritten.
				If _maxIterations > 0 Then
					_iterationCount = _iterationCount + 1
					Call CellWriter.WriteStorageValue(_dataSet.Percentiles(_rowIndex2) * 100, 7, 1, _iterationCount, _counters, _decimalPlaces)
					If _convergenceTol <> -1.7E+308 Then Call CellWriter.WriteStorageValue(_convergenceTol, 8, 1, _iterationCount, _counters, _decimalPlaces)
					If _percentileEstimate <> -1.7E+308 Then Call CellWriter.WriteStorageValue(_percentileEstimate, 9, 1, _iterationCount, _counters, _decimalPlaces)
					If _lowerConfidenceLimit <> -1.7E+308 Then Call CellWriter.WriteStorageValue(_lowerConfidenceLimit, 10, 1, _iterationCount, _counters, _decimalPlaces)
					If _upperCi <> -1.7E+308 Then Call CellWriter.WriteStorageValue(_upperCi, 11, 1, _iterationCount, _counters, _decimalPlaces)
					Call CellWriter.WriteStorageValue(_cellValues(_groupIndex), 12, 1, _iterationCount, _counters, _decimalPlaces)
				End If

			Next _rowIndex2

			' Separates the finished table from whatever follows.
			If _valueColumn <> 0 Then ReportPrinter.WriteBlankLine(_heSection)

		End With
	End Sub

#End Region

End Class
End Namespace
