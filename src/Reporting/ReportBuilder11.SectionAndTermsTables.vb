' Writes two tables into the shared report output and adds a note to the notes panel before each.
' The eigenvalue table lists each axis's eigenvalue and, for every term, how that term's summed
' squared-component-over-eigenvalue splits across the axes, in percent. `_analysisMode` chooses
' between the `CorrEv` and `AxxEv` eigen data. The terms table lists term count, X count, R2 and
' the R2 gain over the previous row for each step, repeating its headings whenever a page fills.
' Both methods rely on class fields such as `_regressionResult`, `_header` and the shared loop
' counters.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder11

	Private Sub WriteEigenvalueTable()
		Dim ruler As ReportTypes.RulerType

		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(611415))
		ReportSettings.PageLayout.OutputWidth = 4 + _regressionResult.NAX1
		MatrixPrinter.ResetPrintType(_matrixPrint)

		' Mode 1 uses NAX rows and the correlation eigen data, while any other mode uses NAX1 rows
		' and the Axx data; the same test is repeated in the loops below.
		If _analysisMode = 1 Then
			_matrixRows = _regressionResult.NAX
			_matrixPrint.SectionTitle = StringTable.GetString(862937)
			ReportPrinter.AddSectionEntry(158, 79, _sectionIndex, _sections)
		Else
			_matrixPrint.SectionTitle = StringTable.GetString(864673)
			_matrixRows = _regressionResult.NAX1
			ReportPrinter.AddSectionEntry(159, 157, _sectionIndex, _sections)
		End If

		With _matrixPrint
			.Page = _header.Ptt
			.Dbl = _zeroIndex
			.FixedColumn = 1
			.FixedColumnLabel2 = StringTable.GetString(805030)
			.FixedColumnFormat = _regressionResult.Fmt(3)
			.NumRows = _matrixRows
			.NumColumns = _matrixRows
			.MaxRows = ReportSettings.PageLayout.PageLimit
			.MaxColumns = 3
			.ColFormat(1) = _regressionResult.Fmt(4)
			.ColFormat(2) = _regressionResult.Fmt(4)
			.ColFormat(3) = _regressionResult.Fmt(4)
			.ColFormat(4) = _regressionResult.Fmt(4)
			.ColFormat(5) = _regressionResult.Fmt(4)
			.NumHeaders = 2
			.BoldHeaders = -1
			.UnderlineHeaders = -1
			.MatFormat = 1
			' One ruler serves both the label and data lines, so headers and values line up on the
			' same tab stops.
			ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2, 3.25, 4.5, 5.75, 7, 7.5, 0, 1, 1, 1, 1, 1, 1)
			.LabelRuler = ruler
			.DataRuler = ruler
			.CornerText2 = StringTable.GetString(808514)
		End With

		ReDim _indexLabels(_matrixRows)
		ReDim _columnLabels(_matrixRows)
		ReDim _labels(_matrixRows)
		' Arrays are used from index 1. Column 1 holds the eigenvalue, and columns 2 through n+1
		' hold one term each, offset by `FixedColumn`.
		ReDim _outputTable(_matrixRows, _matrixRows + 1)

		For _iterationCount = 1 To _matrixRows
			_auxRow = _regressionResult.i(_iterationCount)
			' The row whose number equals NAX1 gets a fixed label from the string table and keeps
			' an empty column label.
			If _iterationCount = _regressionResult.NAX1 Then
				_labels(_iterationCount) = StringTable.GetString(387269)
			Else
				_labels(_iterationCount) = _regressionResult.Mdl.XLab1(_auxRow)
				_columnLabels(_iterationCount) = _regressionResult.Mdl.XLab2(_auxRow)
			End If
			_indexLabels(_iterationCount) = Format(_iterationCount, "")
			If _analysisMode = 1 Then
				_outputTable(_iterationCount, 1) = _regressionResult.Mat.CorrEv(_iterationCount)
			Else
				_outputTable(_iterationCount, 1) = _regressionResult.Mat.AxxEv(_iterationCount)
			End If

			' For term i, the sum adds c(i,k)^2/ev(k) over the axes k. Axes with an eigenvalue of
			' zero or less are skipped, which also avoids dividing by zero.
			_evidenceSum = 0
			For _innerIndex = 1 To _matrixRows
				If _analysisMode = 1 Then
					If _regressionResult.Mat.CorrEv(_innerIndex) > 0 Then
						_evidenceSum += _regressionResult.Mat.CorrEvC(_iterationCount, _innerIndex) ^ 2 / _regressionResult.Mat.CorrEv(_innerIndex)
					End If
				ElseIf _regressionResult.Mat.AxxEv(_innerIndex) > 0 Then
					_evidenceSum += _regressionResult.Mat.AxxEvC(_iterationCount, _innerIndex) ^ 2 / _regressionResult.Mat.AxxEv(_innerIndex)
				End If
			Next

			' Each term's parts are written down its own column, one row per axis, so a column
			' sums to 100. For example, parts 3 and 1 become 75 and 25. A zero sum gives a column
			' of zeros, and skipped axes keep the default value set by the ReDim.
			For _innerIndex = 1 To _matrixRows
				If _evidenceSum > 0 Then
					If _analysisMode = 1 Then
						If _regressionResult.Mat.CorrEv(_innerIndex) > 0 Then
							_outputTable(_innerIndex, _iterationCount + _matrixPrint.FixedColumn) = _regressionResult.Mat.CorrEvC(_iterationCount, _innerIndex) ^ 2 / _regressionResult.Mat.CorrEv(_innerIndex) / _evidenceSum * 100
						End If
					ElseIf _regressionResult.Mat.AxxEv(_innerIndex) > 0 Then
						_outputTable(_innerIndex, _iterationCount + _matrixPrint.FixedColumn) = _regressionResult.Mat.AxxEvC(_iterationCount, _innerIndex) ^ 2 / _regressionResult.Mat.AxxEv(_innerIndex) / _evidenceSum * 100
					End If
				Else
					_outputTable(_innerIndex, _iterationCount + _matrixPrint.FixedColumn) = 0
				End If
			Next
		Next

		MatrixPrinter.PrintMatrix(0, _matrixPrint, _outputTable, _indexLabels, _columnLabels, _labels, _header)
		ReportPrinter.WriteBlankLine(_header)
		' Only the label arrays are cleared here; `_outputTable` is rebuilt by the ReDim on the
		' next call.
		Array.Clear(_columnLabels, 0, _columnLabels.Length)
		Array.Clear(_indexLabels, 0, _indexLabels.Length)
		Array.Clear(_labels, 0, _labels.Length)
	End Sub

	Private Sub WriteTermsTable()
		Dim ruler As ReportTypes.RulerType

		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164893))
		ReportSettings.PageLayout.OutputWidth = 7 + _regressionResult.SSMaxVars
		_lineCount = 0
		ReportPrinter.AddSectionEntry(211, 211, _sectionIndex, _sections)
		' Starting from 0 makes the first row's gain equal to its own R2.
		_previousR2 = 0
		_header.FirstSectionTitle = 1
		ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.5, 6.5, 0, 1, 1, 1, 1, 1, 1)

		For _rowIndex = 1 To _regressionResult.SSMaxVars
			' A count of zero marks the start of a page, so the title block, section title and two
			' heading lines are written before any data row.
			If _lineCount = 0 Then
				_header.TitleRuler = _rulers(1)
				ReportPrinter.WriteTitleBlock(_header)
				ProgressReporter.DoEvents()
				ReportPrinter.ApplyTabStops(_rulers(1), _header)
				ReportPrinter.ApplyFormatting(_header, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, _header)
				ReportPrinter.ApplyTabStops(ruler, _header)
				ReportPrinter.WriteCells(StringTable.GetString(808514), 0, StringTable.GetString(808514), 0, StringTable.GetString(647241), 0, StringTable.GetString(647241), 0, _header)
				ReportPrinter.WriteCells(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(340963), 0, StringTable.GetString(247822), 0, _header)
				ReportPrinter.ApplyFormatting(_header, 0, 0)
			End If

			_lineCount += 1
			' Only indexes 1 to 4 are filled; slots 0 and 5 stay empty.
			_rowValues = New Object(5) {}
			_rowValues(1) = _regressionResult.PS(_rowIndex).NumTerms
			_rowValues(2) = _regressionResult.PS(_rowIndex).NumXs
			_rowValues(3) = ValueFormatter.FormatValue(_regressionResult.PS(_rowIndex).R2, _regressionResult.Fmt(2))
			' For example, R2 values of 0.40 then 0.55 give a gain of 0.15 on the second row.
			_r2Delta = _regressionResult.PS(_rowIndex).R2 - _previousR2
			_previousR2 = _regressionResult.PS(_rowIndex).R2
			_rowValues(4) = ValueFormatter.FormatValue(_r2Delta, _regressionResult.Fmt(2))
			ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), _zeroIndex, _rowValues(4), _zeroIndex, _header)

			' The count resets after `PageLimit` rows or on the last step, followed by a blank
			' line. The next row then reprints the headings.
			If _lineCount = ReportSettings.PageLayout.PageLimit Or _rowIndex = _regressionResult.SSMaxVars Then
				_lineCount = 0
				ReportPrinter.WriteBlankLine(_header)
			End If
		Next
	End Sub
End Class
End Namespace
