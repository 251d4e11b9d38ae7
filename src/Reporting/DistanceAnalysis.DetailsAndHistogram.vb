' Writes two report sections through the shared writer _heWriter. The first is a pairwise details
' table that compares each observed pair distance with an expected value and ends with fit
' statistics. The second is a per-row summary with text bars. Each writer calls its header routine
' whenever the shared counter _progressTicks is zero and sets it back to zero when a page fills,
' so headers repeat after every page break. Both writers reuse the class's cursor and label
' fields, blank the labels at the end and add a section entry.
Imports System.Math

Namespace Reporting

	Friend NotInheritable Partial Class DistanceAnalysis

		''' <summary>
		''' Writes the title and a two-line column header for the details section; with _plotMode
		''' zero the header has six columns, otherwise only the first four.
		''' </summary>
		Private Sub WriteColumnHeaders()
			_heWriter.TitleRuler = _rulers(6)
			ReportPrinter.WriteTitleBlock(_heWriter)
			ProgressReporter.DoEvents()
			ReportPrinter.ApplyTabStops(_rulers(1), _heWriter)
			ReportPrinter.ApplyFormatting(_heWriter, 1, 1)
			ReportPrinter.WriteSectionTitle(_messages(40), 0, _heWriter)
			ReportPrinter.ApplyTabStops(_rulers(4), _heWriter)
			If _plotMode = 0 Then
				ReportPrinter.WriteRow("", 0, "", 0, _messages(35), 0, _messages(38), 0, _messages(35), 0, _messages(7), 0, _heWriter)
				ReportPrinter.WriteRow(_messages(29), 0, _messages(32), 0, _messages(28), 0, _messages(28), 0, _messages(39), 0, _messages(39), 0, _heWriter)
			Else
				ReportPrinter.WriteCells("", 0, "", 0, _messages(35), 0, _messages(38), 0, _heWriter)
				ReportPrinter.WriteCells(_messages(29), 0, _messages(32), 0, _messages(28), 0, _messages(28), 0, _heWriter)
			End If
			ReportPrinter.ApplyFormatting(_heWriter, 0, 0)
		End Sub

		Private Sub WriteDetails()
			NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(40))

			'Compute the number of lines.
			ScaleMin = (_itemCount * (_itemCount - 1)) / 2
			If (ScaleMin > 1000) Then
				ScaleMin = 1000
			End If

			ReportSettings.PageLayout.OutputWidth = 8 + ScaleMin
			_progressTicks = 0

			_cumulativePercent = 0 'clear this out
			_heWriter.FirstSectionTitle = 1

			' Visits each unordered pair with row below column exactly once; with 3 items the
			' order is (1,2), (1,3), (2,3).
			For _rowCursor = 1 To _itemCount - 1
				For _columnCursor = _rowCursor + 1 To _itemCount

					'If this is first
					If (_progressTicks = 0) Then
						WriteColumnHeaders()
					End If

					_progressTicks = _progressTicks + 1

					'Retrieve them in order
					_pairCounter = _pairIndexMatrix(_rowCursor, _columnCursor)
					' Keeps the matrix index before it is mapped through _sortOrder, because
					' _savedWeights is read by that original index while the distances and
					' expected values use the sorted one.
					_pairSource = _pairCounter
					_pairCounter = _sortOrder(_pairCounter)
					_pairRow = _pairRowIndices(_pairCounter)
					_pairColumn = _pairColumnIndices(_pairCounter)

					If (_useColumnMode <> 0) Then
						_expectedValue = _savedWeights(_pairSource)
					Else
						_expectedValue = _expectedDistances(_pairCounter)
					End If
					_residual = _pairDistances(_pairCounter) - _expectedValue

					'compute percent error
					If (_pairDistances(_pairCounter) <> 0) Then
						_percentChange = 100.0 * _residual / _pairDistances(_pairCounter)
					Else
						If (_expectedValue = 0) Then
							_percentChange = 0
						Else
							_percentChange = 100.0 * _residual / _expectedValue
						End If
					End If

					'keep track of things for standard error, etc.
					_sumSquaresA = _sumSquaresA + _pairDistances(_pairCounter) * _pairDistances(_pairCounter)
					_sumSquaresB = _sumSquaresB + _residual * _residual
					_sumSquaresTotal = _sumSquaresTotal + (_totalDistance - _pairDistances(_pairCounter)) * (_totalDistance - _pairDistances(_pairCounter))

					_rowLabel = _pairRow & StringTable.GetString(50054) & _labels(_pairRow)
					_columnLabel = _pairColumn & StringTable.GetString(50054) & _labels(_pairColumn)

					If (_useColumnMode <> 0) Then
						ReportPrinter.WriteCells(_rowLabel, 0, _columnLabel, 0, ValueFormatter.FormatValue(_pairDistances(_pairCounter), StringTable.GetString(892374)), _zeroIndex, ValueFormatter.FormatValue(_expectedValue, StringTable.GetString(892374)), _zeroIndex, _heWriter)
					Else
						ReportPrinter.WriteRow(_rowLabel, 0, _columnLabel, 0, ValueFormatter.FormatValue(_pairDistances(_pairCounter), StringTable.GetString(892374)), _zeroIndex, ValueFormatter.FormatValue(_expectedValue, StringTable.GetString(892374)), _zeroIndex, ValueFormatter.FormatValue(_residual, StringTable.GetString(892374)), _zeroIndex, ValueFormatter.FormatValue(_percentChange, StringTable.GetString(894086)), _zeroIndex, _heWriter)
					End If

					' Setting the counter to zero makes the next pair write fresh column headers
					' after the page break.
					If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then

						'start a new page, this needs to be at the end
						_progressTicks = 0

						ReportPrinter.InsertPageBreakIfNeeded(_heWriter)
					End If
				Next _columnCursor
			Next _rowCursor

			ProgressReporter.DoEvents()

			_rowLabel = ""
			_columnLabel = ""

			If (_plotMode = 0) Then

				' Ratio of residual to observed sum of squares; its root is printed below, so B=2
				' and A=8 give 0.25, printed as 0.5.
				If (_sumSquaresA > 0) Then
					_percentChange = _sumSquaresB / _sumSquaresA
				Else
					_percentChange = 0
				End If
				' Fit is 1 - B/Total, clamped at 0, and 1 when Total is zero, then scaled to a
				' percent; B=2 and Total=10 give 80.
				If (_sumSquaresTotal > 0.0) Then
					_percentFit = 1 - _sumSquaresB / _sumSquaresTotal
					If (_percentFit < 0) Then
						_percentFit = 0
					End If
				Else
					_percentFit = 1
				End If
				_percentFit = 100 * _percentFit

				ReportPrinter.WriteBlankLine(_heWriter)

				ReportPrinter.ApplyTabStops(_rulers(7), _heWriter)
				ReportPrinter.WriteCells(_messages(27), 0, _stepCursor, _zeroIndex, _heWriter)
				ReportPrinter.WriteCells(_messages(25), 0, ValueFormatter.FormatValue(_sumOfSquares, StringTable.GetString(892374)), _zeroIndex, _heWriter)

				' The residual sum-of-squares line appears only when column mode is off, the mode
				' that also writes the residual column.
				If (_useColumnMode = 0) Then
					ReportPrinter.WriteCells(_messages(42), 0, ValueFormatter.FormatValue(_sumSquaresB, StringTable.GetString(892374)), _zeroIndex, _heWriter)
				End If

				' A value equal to -1.7E+308 is printed unchanged rather than passed through
				' Sqrt(Abs(...)).
				If (_percentChange <> -1.7E+308) Then
					ReportPrinter.WriteCells(_messages(19), 0, ValueFormatter.FormatValue(Sqrt(Abs(_percentChange)), StringTable.GetString(892374)), _zeroIndex, _heWriter)
				Else
					ReportPrinter.WriteCells(_messages(19), 0, ValueFormatter.FormatValue(_percentChange, StringTable.GetString(892374)), _zeroIndex, _heWriter)
				End If

				ReportPrinter.WriteCells(_messages(43), 0, ValueFormatter.FormatValue(_percentFit, StringTable.GetString(892374)), _zeroIndex, _heWriter)
			End If

			ReportPrinter.WriteBlankLine(_heWriter)
			ReportPrinter.AddSectionEntry(40, 40, _sectionIndex, _sectionList)
		End Sub

		Private Sub WriteSummaryHeader()
			_heWriter.TitleRuler = _rulers(6)
			ProgressReporter.DoEvents()
			ReportPrinter.WriteTitleBlock(_heWriter)
			ReportPrinter.ApplyTabStops(_rulers(1), _heWriter)
			ReportPrinter.ApplyFormatting(_heWriter, 1, 1)
			ReportPrinter.WriteSectionTitle(_messages(50), 0, _heWriter)
			ReportPrinter.ApplyTabStops(_rulers(8), _heWriter)
			ReportPrinter.WriteRow(_messages(54), 0, _messages(45), 0, "", 0, _messages(53), 0, _messages(9), 0, _heWriter)
			ReportPrinter.WriteRow(_messages(55), 0, _messages(47), 0, _messages(19), 0, _messages(51), 0, _messages(52), 0, _heWriter)
			ReportPrinter.ApplyFormatting(_heWriter, 0, 0)
		End Sub

		''' <summary>
		''' Writes one summary row for each index from ReplicateCount to LastRow, paging in the same
		''' way as WriteDetails.
		''' </summary>
		Private Sub WriteHistogram()
			NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(50))

			ReportSettings.PageLayout.OutputWidth = 5 + LastRow
			_progressTicks = 0
			_heWriter.FirstSectionTitle = 1

			For _rowCursor = ReplicateCount To LastRow

				'If this is first
				If (_progressTicks = 0) Then
					WriteSummaryHeader()
				End If

				_progressTicks = _progressTicks + 1

				' Bar length is 500 times the absolute centre; for example, 0.05 gives 25 "I"
				' characters. Above 50 the bar is cut to 48 and a suffix string is added, and zero
				' gives only the prefix.
				_pairLimitB = Abs(_clusterCentres(_rowCursor)) * 500
				If _pairLimitB > 0 Then
					If _pairLimitB <= 50 Then
						_rowLabel = StringTable.GetString(233995) & StrDup(_pairLimitB, "I")
					Else
						_rowLabel = StringTable.GetString(233995) & StrDup(48, "I") & StringTable.GetString(1119037)
					End If
				Else
					_rowLabel = StringTable.GetString(233995)
				End If

				' The size column shows the message at position size + 56, so each size value
				' selects its own entry from the message table.
				ReportPrinter.WriteRow(_rowCursor, 0, ValueFormatter.FormatValue(_clusterWeights(_rowCursor), StringTable.GetString(894086)), _zeroIndex, ValueFormatter.FormatValue(_clusterCentres(_rowCursor), StringTable.GetString(892374)), _zeroIndex, _messages(_clusterSizes(_rowCursor) + 56), 0, _rowLabel, 0, _heWriter)

				' Unlike WriteDetails, this compares the local row counter with PageLimit rather
				' than the layout's CurrentPage.
				If (_progressTicks = ReportSettings.PageLayout.PageLimit) Then
					_progressTicks = 0

					ReportPrinter.InsertPageBreakIfNeeded(_heWriter)
				End If
			Next _rowCursor

			_rowLabel = ""
			_columnLabel = ""

			ReportPrinter.WriteBlankLine(_heWriter)
			ReportPrinter.AddSectionEntry(40, 40, _sectionIndex, _sectionList)
		End Sub

		Private Sub Unused()
		End Sub
	End Class

End Namespace
