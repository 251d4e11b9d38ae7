' Writes two paged tables of per-variable statistics into the shared report document. Both methods
' run the same steps: post a note to the panel, set the output width, register a section entry,
' and build a column ruler. Then they walk _model.NAX rows in the order given by _model.i, writing
' a header block whenever _linesOnPage is zero before each data row. _linesOnPage, _rowIndex,
' _rowIndex2 and _rowValues are class fields shared by both methods, so each method resets
' _linesOnPage before its loop.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14

	Private Sub WriteSecondTable()

		With _panel
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(865285))
		End With

		' The width is the label width plus 8; with _labelWidth 12 the output width is 20.
		ReportSettings.PageLayout.OutputWidth = 8 + _labelWidth
		_linesOnPage = 0
		ReportPrinter.AddSectionEntry(30, 5, _sectionIndex, _sectionLists)
		_document.FirstSectionTitle = 1
		' sa and w are parallel by column: index 0 is zero and each of indices 1 to 8 pairs a
		' format value from _model.FmtV with a relative width, which BuildRulerFromSpacing turns
		' into the ruler v.
		Dim sa((8)) As Integer
		sa(0) = 0
		sa(1) = _model.FmtV(0)
		sa(2) = _model.FmtV(2)
		sa(3) = _model.FmtV(2)
		sa(4) = _model.FmtV(2)
		sa(5) = _model.FmtV(2)
		sa(6) = _model.FmtV(2)
		sa(7) = _model.FmtV(0)
		sa(8) = _model.FmtV(0)
		Dim v As Reporting.ReportTypes.RulerType
		Dim w((8)) As Double
		w(0) = 0
		w(1) = 0.5
		w(2) = 2
		w(3) = 1
		w(4) = 1
		w(5) = 1
		w(6) = 1
		w(7) = 0.7
		w(8) = 0.7
		ReportPrinter.BuildRulerFromSpacing(v, DoubleSpaced, w, sa)
		' _rowIndex2 is the printed position and _model.i maps it to the model row _rowIndex, so
		' rows appear in the mapped order.
		For _rowIndex2 = 1 To _model.NAX
			_rowIndex = _model.i(_rowIndex2)
			' A zero counter means a fresh page or the first row, so the title, section title and
			' heading rows are written before any data.
			If _linesOnPage = 0 Then
				_document.TitleRuler = _rulers(2)
				ReportPrinter.WriteTitleBlock(_document)
				ReportPrinter.ApplyTabStops(_rulers(1), _document)
				ReportPrinter.ApplyFormatting(_document, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1163431), 0, _document)
				ReportPrinter.ApplyTabStops(v, _document)
				ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(340985), 0, StringTable.GetString(1163477), 0, StringTable.GetString(50054), 0, "", 0, "", 0, _document)
				ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(1163500), 0, StringTable.GetString(1163523), 0, StringTable.GetString(1163550), 0, StringTable.GetString(650404), 0, StringTable.GetString(1163573), 0, _document)
				ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(1163594), 0, StringTable.GetString(863256), 0, StringTable.GetString(1163617), 0, StringTable.GetString(1163638), 0, StringTable.GetString(1163659), 0, _document)
				ReportPrinter.WriteRow(StringTable.GetString(1163682), 0, StringTable.GetString(1163709), 0, StringTable.GetString(1163730), 0, StringTable.GetString(1163749), 0, StringTable.GetString(1163762), 0, StringTable.GetString(1163777), 0, _document)
				ReportPrinter.WriteRow(StringTable.GetString(1163792), 0, StringTable.GetString(1163819), 0, StringTable.GetString(1163842), 0, StringTable.GetString(830514), 0, StringTable.GetString(831695), 0, StringTable.GetString(1163853), 0, _document)
				ReportPrinter.ApplyFormatting(_document, 0, 0)
			End If
			_linesOnPage = _linesOnPage + 1
			' A new array every row means a cell skipped below stays empty rather than keeping the
			' previous row's text.
			ReDim _rowValues(6)
			_rowValues(1) = _model.Mdl.XLab(_rowIndex)
			_rowValues(2) = ValueFormatter.FormatValue(_model.Mat.Sqr2(_rowIndex), _model.Fmt(2))
			' When SSTotal is not positive the two share columns stay empty, which avoids dividing
			' by zero.
			If _model.SSTotal > 0 Then
				_rowValues(3) = ValueFormatter.FormatValue(_model.Mat.IncSeqSS(_rowIndex) / _model.SSTotal, _model.Fmt(2))
				_rowValues(4) = ValueFormatter.FormatValue(_model.Mat.LastSS(_rowIndex) / _model.SSTotal, _model.Fmt(2))
			End If
			_rowValues(5) = ValueFormatter.FormatValue(_model.Mat.Smpr2(_rowIndex), _model.Fmt(2))
			' The partial correlation is squared, so -0.4 prints as 0.16.
			_rowValues(6) = ValueFormatter.FormatValue(Math.Pow(_model.Mat.PartialCorr(_rowIndex), 2), _model.Fmt(2))
			ReportPrinter.WriteCellRow(6, _model.SkipChars, _rowValues, DoubleSpaced, _document)
			' Or evaluates both tests. On the page limit or the last row, the counter resets so
			' the next row repeats the header, and section breaks and a page break are written.
			If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _model.NAX Then
				_linesOnPage = 0
				ReportPrinter.WriteSectionBreaks(_document)
				ReportPrinter.InsertPageBreakIfNeeded(_document)
			End If
		Next _rowIndex2
	End Sub

	''' <summary>
	''' Uses the same layout steps as WriteSecondTable but prints sums of squares and unsquared
	''' correlations instead of shares of SSTotal.
	''' </summary>
	Private Sub FillReport()

		With _panel
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1163874))
		End With

		ReportSettings.PageLayout.OutputWidth = 8 + _labelWidth
		_linesOnPage = 0
		ReportPrinter.AddSectionEntry(34, 63, _sectionIndex, _sectionLists)
		_document.FirstSectionTitle = 1
		' Columns 2 to 4 take format slot 6 here instead of 2, because they hold sums of squares
		' rather than ratios.
		Dim sa((8)) As Integer
		sa(0) = 0
		sa(1) = _model.FmtV(0)
		sa(2) = _model.FmtV(6)
		sa(3) = _model.FmtV(6)
		sa(4) = _model.FmtV(6)
		sa(5) = _model.FmtV(2)
		sa(6) = _model.FmtV(2)
		sa(7) = _model.FmtV(0)
		sa(8) = _model.FmtV(0)
		Dim v As Reporting.ReportTypes.RulerType
		Dim w((8)) As Double
		w(0) = 0
		w(1) = 0.5
		w(2) = 2
		w(3) = 1
		w(4) = 0.9
		w(5) = 0.85
		w(6) = 0.85
		w(7) = 0.7
		w(8) = 0.7
		ReportPrinter.BuildRulerFromSpacing(v, DoubleSpaced, w, sa)
		For _rowIndex2 = 1 To _model.NAX
			_rowIndex = _model.i(_rowIndex2)
			' This header adds a blank line after the section title and has three heading rows.
			If _linesOnPage = 0 Then
				_document.TitleRuler = _rulers(2)
				ReportPrinter.WriteTitleBlock(_document)
				ReportPrinter.ApplyTabStops(_rulers(1), _document)
				ReportPrinter.ApplyFormatting(_document, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(865367), 0, _document)
				ReportPrinter.WriteBlankLine(_document)
				ReportPrinter.ApplyTabStops(v, _document)
				ReportPrinter.WriteRow("", 0, StringTable.GetString(821234), 0, StringTable.GetString(821283), 0, StringTable.GetString(329283), 0, "", 0, "", 0, _document)
				ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(799926), 0, StringTable.GetString(799926), 0, StringTable.GetString(799926), 0, StringTable.GetString(733815), 0, StringTable.GetString(803284), 0, _document)
				ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(799939), 0, StringTable.GetString(799939), 0, StringTable.GetString(799939), 0, StringTable.GetString(201047), 0, StringTable.GetString(201047), 0, _document)
				ReportPrinter.ApplyFormatting(_document, 0, 0)
			End If
			_linesOnPage = _linesOnPage + 1
			ReDim _rowValues(6)
			_rowValues(1) = _model.Mdl.XLab(_rowIndex)
			' Sqr2 is scaled back by SSTotal: 0.25 with SSTotal 80 prints 20. Nothing is divided
			' here, so there is no SSTotal guard.
			_rowValues(2) = ValueFormatter.FormatValue(_model.Mat.Sqr2(_rowIndex) * _model.SSTotal, _model.Fmt(6))
			_rowValues(3) = ValueFormatter.FormatValue(_model.Mat.IncSeqSS(_rowIndex), _model.Fmt(6))
			_rowValues(4) = ValueFormatter.FormatValue(_model.Mat.LastSS(_rowIndex), _model.Fmt(6))
			' Both correlations are printed as they are, with the ratio format Fmt(2).
			_rowValues(5) = ValueFormatter.FormatValue(_model.Mat.SimpleCorr(_rowIndex), _model.Fmt(2))
			_rowValues(6) = ValueFormatter.FormatValue(_model.Mat.PartialCorr(_rowIndex), _model.Fmt(2))
			ReportPrinter.WriteCellRow(6, _model.SkipChars, _rowValues, DoubleSpaced, _document)
			' This is the same page-end test as in WriteSecondTable, so the header repeats on each
			' new page of this table.
			If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _model.NAX Then
				_linesOnPage = 0
				ReportPrinter.WriteSectionBreaks(_document)
				ReportPrinter.InsertPageBreakIfNeeded(_document)
			End If
		Next _rowIndex2
	End Sub

End Class
End Namespace
