' Writes two per-variable tables of a fitted model's results into the report, one row per variable
' in the order given by _modelResults.i. Both methods follow the same sequence: append a note to
' the panel, reset the page width and line count, register a section entry, and build a ruler from
' spacing fractions and sign ranges. They then loop over the variables. Whenever _linesOnPage is
' zero they write the title and header rows, then one cell row per variable, closing the page when
' the page limit or the last variable is reached. They share _header, _linesOnPage, _rowIndex,
' _rowValues and _rulers, so neither method can run in the middle of the other.
Namespace Reporting

	Partial Friend NotInheritable Class ReportBuilder24

		''' <summary>
		''' Builds the first table, in which columns 3 and 4 are sums of squares divided by SSTotal.
		''' </summary>
		Private Sub BuildSecondSection()
			Dim SignRange() As Integer
			Dim Exact() As Double
			Dim Rule As ReportTypes.RulerType

			With _panelForm
				NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(865285))

				ReportSettings.PageLayout.OutputWidth = 7 + ColumnOffset
				' Starting at zero makes the first pass of the loop write the title and column
				' headers.
				_linesOnPage = 0
				ReportPrinter.AddSectionEntry(30, 5, _sectionIndex, _sectionLists)

				_header.FirstSectionTitle = 1
				' Both arrays have nine slots, indexes 0 to 8, and are read by
				' BuildRulerFromSpacing to produce Rule. SignRange(k) takes the FmtV entry
				' matching the Fmt index used for cell k below (here 2 for cells 2 to 6), so
				' column widths follow the value formats.
				ReDim SignRange(8)
				ReDim Exact(8)
				SignRange(0) = 0
				SignRange(1) = _modelResults.FmtV(0)
				SignRange(2) = _modelResults.FmtV(2)
				SignRange(3) = _modelResults.FmtV(2)
				SignRange(4) = _modelResults.FmtV(2)
				SignRange(5) = _modelResults.FmtV(2)
				SignRange(6) = _modelResults.FmtV(2)
				SignRange(7) = _modelResults.FmtV(0)
				SignRange(8) = _modelResults.FmtV(0)
				Exact(0) = 0
				Exact(1) = 0.5
				Exact(2) = 2
				Exact(3) = 1
				Exact(4) = 1
				Exact(5) = 1
				Exact(6) = 1
				Exact(7) = 0.7
				Exact(8) = 0.7
				ReportPrinter.BuildRulerFromSpacing(Rule, DecimalPlaces, Exact, SignRange)
				' When NAX is below 1 the loop body never runs, so only the note and section entry
				' are produced, with no headers or section break.
				For LoopIndex = 1 To _modelResults.NAX
					_rowIndex = _modelResults.i(LoopIndex)
					If _linesOnPage = 0 Then
						' The title is laid out with _rulers(1) tab stops; Rule is applied only
						' after the section title, so the header and data rows use the table's own
						' columns.
						_header.TitleRuler = _rulers(2)
						ReportPrinter.WriteTitleBlock(_header)
						ReportPrinter.ApplyTabStops(_rulers(1), _header)
						ReportPrinter.ApplyFormatting(_header, 1, 1)
						ReportPrinter.WriteSectionTitle(StringTable.GetString(1163431), 0, _header)
						ReportPrinter.ApplyTabStops(Rule, _header)

						' Five stacked header lines give the labels for the six cells, each label
						' paired with a 0 argument.
						ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(340985), 0, StringTable.GetString(1163477), 0, StringTable.GetString(50054), 0, "", 0, "", 0, _header)
						ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(1163500), 0, StringTable.GetString(1163523), 0, StringTable.GetString(1163550), 0, StringTable.GetString(650404), 0, StringTable.GetString(1163573), 0, _header)
						ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(1163594), 0, StringTable.GetString(863256), 0, StringTable.GetString(1163617), 0, StringTable.GetString(1163638), 0, StringTable.GetString(1163659), 0, _header)
						ReportPrinter.WriteRow(StringTable.GetString(1163682), 0, StringTable.GetString(1163709), 0, StringTable.GetString(1163730), 0, StringTable.GetString(1163749), 0, StringTable.GetString(1163762), 0, StringTable.GetString(1163777), 0, _header)
						ReportPrinter.WriteRow(StringTable.GetString(1163792), 0, StringTable.GetString(1163819), 0, StringTable.GetString(1163842), 0, StringTable.GetString(830514), 0, StringTable.GetString(831695), 0, StringTable.GetString(1163853), 0, _header)
						' Resets formatting to 0, 0 after the header rows, which were written with
						' 1, 1, so the data rows are not written in the header style.
						ReportPrinter.ApplyFormatting(_header, 0, 0)
					End If
					_linesOnPage = _linesOnPage + 1
					' Re-dimensioning clears the previous row. Cells 3 and 4 are filled only when
					' SSTotal is positive, so with SSTotal of zero they print empty instead of
					' repeating the last row's text.
					ReDim _rowValues(6)
					_rowValues(1) = _modelResults.Mdl.XLab(_rowIndex)
					_rowValues(2) = ValueFormatter.FormatValue(_modelResults.Mat.Sqr2(_rowIndex), _modelResults.Fmt(2))
					If (_modelResults.SSTotal > 0) Then
						' For example, IncSeqSS of 12 with SSTotal of 48 prints as 0.25 in the
						' format for Fmt(2).
						_rowValues(3) = ValueFormatter.FormatValue(_modelResults.Mat.IncSeqSS(_rowIndex) / _modelResults.SSTotal, _modelResults.Fmt(2)) ' Sequential R-Sqr
						_rowValues(4) = ValueFormatter.FormatValue(_modelResults.Mat.LastSS(_rowIndex) / _modelResults.SSTotal, _modelResults.Fmt(2)) ' Partial R-Sqr
					End If
					_rowValues(5) = ValueFormatter.FormatValue(_modelResults.Mat.Smpr2(_rowIndex), _modelResults.Fmt(2))
					' The partial correlation is shown squared here, e.g. 0.6 prints as 0.36.
					' WriteVariableCorrelations prints it unsquared.
					_rowValues(6) = ValueFormatter.FormatValue(_modelResults.Mat.PartialCorr(_rowIndex) ^ 2, _modelResults.Fmt(2))
					ReportPrinter.WriteCellRow(6, _modelResults.SkipChars, _rowValues, DecimalPlaces, _header)
					' Zeroing _linesOnPage makes the next variable start a fresh page with
					' repeated headers. On the last variable this closes the table.
					If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or LoopIndex = _modelResults.NAX Then
						_linesOnPage = 0
						ReportPrinter.WriteSectionBreaks(_header)
						ReportPrinter.InsertPageBreakIfNeeded(_header)
					End If
				Next LoopIndex

			End With
		End Sub

		''' <summary>
		''' Builds the second table, showing the raw sums of squares and the correlations unsquared.
		''' </summary>
		Private Sub WriteVariableCorrelations()
			Dim SignRange() As Integer
			Dim Exact() As Double
			Dim Rule As ReportTypes.RulerType

			With _panelForm
				NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1163874))

				ReportSettings.PageLayout.OutputWidth = 7 + ColumnOffset
				_linesOnPage = 0
				ReportPrinter.AddSectionEntry(34, 63, _sectionIndex, _sectionLists)

				_header.FirstSectionTitle = 1
				ReDim SignRange(8)
				ReDim Exact(8)
				SignRange(0) = 0
				SignRange(1) = _modelResults.FmtV(0)
				' Cells 2 to 4 hold sums of squares formatted with Fmt(6), so their sign ranges
				' come from FmtV(6), while the two correlation cells use FmtV(2).
				SignRange(2) = _modelResults.FmtV(6)
				SignRange(3) = _modelResults.FmtV(6)
				SignRange(4) = _modelResults.FmtV(6)
				SignRange(5) = _modelResults.FmtV(2)
				SignRange(6) = _modelResults.FmtV(2)
				SignRange(7) = _modelResults.FmtV(0)
				SignRange(8) = _modelResults.FmtV(0)
				Exact(0) = 0
				Exact(1) = 0.5
				Exact(2) = 2
				Exact(3) = 1
				Exact(4) = 0.9
				Exact(5) = 0.85
				Exact(6) = 0.85
				Exact(7) = 0.7
				Exact(8) = 0.7
				ReportPrinter.BuildRulerFromSpacing(Rule, DecimalPlaces, Exact, SignRange)
				For LoopIndex = 1 To _modelResults.NAX
					_rowIndex = _modelResults.i(LoopIndex)
					If _linesOnPage = 0 Then
						_header.TitleRuler = _rulers(2)
						ReportPrinter.WriteTitleBlock(_header)
						ReportPrinter.ApplyTabStops(_rulers(1), _header)
						ReportPrinter.ApplyFormatting(_header, 1, 1)
						ReportPrinter.WriteSectionTitle(StringTable.GetString(865367), 0, _header)
						' Unlike the first table, a blank line separates the title from the three
						' header lines.
						ReportPrinter.WriteBlankLine(_header)
						ReportPrinter.ApplyTabStops(Rule, _header)

						ReportPrinter.WriteRow("", 0, StringTable.GetString(821234), 0, StringTable.GetString(821283), 0, StringTable.GetString(329283), 0, "", 0, "", 0, _header)
						ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(799926), 0, StringTable.GetString(799926), 0, StringTable.GetString(799926), 0, StringTable.GetString(733815), 0, StringTable.GetString(803284), 0, _header)
						ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(799939), 0, StringTable.GetString(799939), 0, StringTable.GetString(799939), 0, StringTable.GetString(201047), 0, StringTable.GetString(201047), 0, _header)
						ReportPrinter.ApplyFormatting(_header, 0, 0)
					End If
					_linesOnPage = _linesOnPage + 1
					ReDim _rowValues(6)
					_rowValues(1) = _modelResults.Mdl.XLab(_rowIndex)
					' This scales Sqr2 back up by SSTotal with no zero check. For example, Sqr2 of
					' 0.25 with SSTotal of 48 prints 12.
					_rowValues(2) = ValueFormatter.FormatValue(_modelResults.Mat.Sqr2(_rowIndex) * _modelResults.SSTotal, _modelResults.Fmt(6))
					_rowValues(3) = ValueFormatter.FormatValue(_modelResults.Mat.IncSeqSS(_rowIndex), _modelResults.Fmt(6))
					_rowValues(4) = ValueFormatter.FormatValue(_modelResults.Mat.LastSS(_rowIndex), _modelResults.Fmt(6))
					_rowValues(5) = ValueFormatter.FormatValue(_modelResults.Mat.SimpleCorr(_rowIndex), _modelResults.Fmt(2))
					_rowValues(6) = ValueFormatter.FormatValue(_modelResults.Mat.PartialCorr(_rowIndex), _modelResults.Fmt(2))
					ReportPrinter.WriteCellRow(6, _modelResults.SkipChars, _rowValues, DecimalPlaces, _header)
					' Uses the same page-break rule as the first table, so both tables repeat
					' their headers after each page.
					If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or LoopIndex = _modelResults.NAX Then
						_linesOnPage = 0
						ReportPrinter.WriteSectionBreaks(_header)
						ReportPrinter.InsertPageBreakIfNeeded(_header)
					End If
				Next LoopIndex

			End With
		End Sub

	End Class

End Namespace
