' Both methods build a per-record table page from the regression data, one row per record with
' residual values beside text bars. They follow the same order: set the output width, register a
' section entry, then loop over records. Inside the loop, each row's cells are built, a title
' block and column headings are written whenever the line counter is zero, and then the row is
' written. They share class fields (_rowIndex, _currentRow, _rowValues, _linesOnPage, _document)
' and overwrite them on each call, so the two must not run interleaved. The regression page has
' two residual columns and the residual page has three.
Namespace Reporting
	Partial Friend NotInheritable Class ReportBuilder19

		Private Sub BuildRegressionReport()
			' Width grows with the record count, so 50 records give 56 here.
			ReportSettings.PageLayout.OutputWidth = 6 + _analysisData.RecordCount

			'==================================
			'Set up the Column Layout array
			ReportPrinter.AddSectionEntry(40, 40, _activeSections, _sections)

			' Zero forces the title block and headings to be written before the first row.
			_linesOnPage = 0

			_document.FirstSectionTitle = 1

			For _rowIndex = 1 To _analysisData.RecordCount
				' ProgressReporter.DoEvents is called on rows 10, 20, 30 and so on, not on every
				' row.
				If _rowIndex Mod 10 = 0 Then
					ProgressReporter.DoEvents()
				End If
				' When IsOrdered is 1, records print in stored sequence. Otherwise the Order field
				' of the i-th entry names the record to print, so output row 1 may show record 7.
				If _analysisData.IsOrdered = 1 Then
					_currentRow = _rowIndex
				Else
					_currentRow = _regData(_rowIndex).Order
				End If
				'========================================================================
				'**************** Title Line to Variable Identification ****************
				With _regData(_currentRow)
					' A fresh array is built for each row so no cell carries over from the
					' previous record; slots 1 to 6 are filled.
					_rowValues = New Object(7) {}

					_rowValues(1) = .Row
					' Records whose Censor is 0 get an extra string appended to their row label.
					If .Censor = 0 Then
						_rowValues(1) &= StringTable.GetString(433444)
					End If
					_rowValues(2) = ValueFormatter.FormatValue(.Time, _formatStrings(8))
					_rowValues(3) = ValueFormatter.FormatValue(.ResidM0, _formatStrings(2))
					' The bar is sized by the residual's magnitude against a maximum with width
					' 15, so positive and negative residuals of equal size draw equal bars.
					_rowValues(4) = ValueFormatter.FormatBar(System.Math.Abs(.ResidM0), _analysisData.MaxResidM0, 15)
					_rowValues(5) = ValueFormatter.FormatValue(.ResidM, _formatStrings(2))
					_rowValues(6) = ValueFormatter.FormatBar(System.Math.Abs(.ResidM), _model.MaxResidM, 15)
				End With

				'********************* V A R I A B L E *********************************

				If _linesOnPage = 0 Then
					' The title block, tab stops, section title and three heading rows are written
					' only while the line counter is zero.
					_document.TitleRuler = _rulers(6)

					ReportPrinter.WriteTitleBlock(_document)

					ReportPrinter.ApplyTabStops(_rulers(1), _document)
					'========================================================================
					ReportPrinter.ApplyFormatting(_document, 1, 1)

					' The same section title goes both to the notes panel and into the document.
					NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(659918))
					ReportPrinter.WriteSectionTitle(StringTable.GetString(659918), 0, _document)
					ReportPrinter.ApplyTabStops(_rulers(16), _document)
					ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(958769), 0, "", 0, "", 0, "", 0, _document)
					ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(958778), 0, "", 0, StringTable.GetString(958778), 0, "", 0, _document)
					ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _analysisData.TimeLabel, 0, StringTable.GetString(57007), 0, "", 0, StringTable.GetString(57007), 0, "", 0, _document)

					ReportPrinter.ApplyFormatting(_document, 0, 0)

				End If
				' Label and bar cells get _columnGap padding, while the time and numeric cells get
				' none.
				ReportPrinter.WriteRow(_rowValues(1), _columnGap, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _document)
				_linesOnPage += 1
				' Once the current page reaches PageLimit, the counter is reset, so the next row
				' is preceded by the title block again.
				If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
					_linesOnPage = 0
				End If
			Next
			' Section breaks are written once, after all rows.
			ReportPrinter.WriteSectionBreaks(_document)
		End Sub

		Private Sub BuildResidualPages()
			' Two more than the regression page, matching its two extra cells per row.
			ReportSettings.PageLayout.OutputWidth = 8 + _analysisData.RecordCount

			'==================================
			'Set up the Column Layout array
			ReportPrinter.AddSectionEntry(39, 39, _activeSections, _sections)

			_linesOnPage = 0

			_document.FirstSectionTitle = 1

			For _rowIndex = 1 To _analysisData.RecordCount
				If _rowIndex Mod 10 = 0 Then
					ProgressReporter.DoEvents()
				End If
				If _analysisData.IsOrdered = 1 Then
					_currentRow = _rowIndex
				Else
					_currentRow = _regData(_rowIndex).Order
				End If
				'========================================================================
				'**************** Title Line to Variable Identification ****************
				With _regData(_currentRow)
					' Nine slots this time; 1 to 8 are filled with label, time and three value/bar
					' pairs.
					_rowValues = New Object(8) {}

					_rowValues(1) = .Row
					If .Censor = 0 Then
						_rowValues(1) &= StringTable.GetString(433444)
					End If
					_rowValues(2) = ValueFormatter.FormatValue(.Time, _formatStrings(8))

					_rowValues(3) = ValueFormatter.FormatValue(.ResidC, _formatStrings(2))
					_rowValues(4) = ValueFormatter.FormatBar(System.Math.Abs(.ResidC), _model.MaxResidC, 15)

					_rowValues(5) = ValueFormatter.FormatValue(.ResidM, _formatStrings(2))
					_rowValues(6) = ValueFormatter.FormatBar(System.Math.Abs(.ResidM), _model.MaxResidM, 15)

					_rowValues(7) = ValueFormatter.FormatValue(.ResidD, _formatStrings(2))
					_rowValues(8) = ValueFormatter.FormatBar(System.Math.Abs(.ResidD), _model.MaxResidD, 15)
				End With

				'********************* V A R I A B L E *********************************

				If _linesOnPage = 0 Then
					_document.TitleRuler = _rulers(6)

					ReportPrinter.WriteTitleBlock(_document)

					ReportPrinter.ApplyTabStops(_rulers(1), _document)
					'========================================================================
					ReportPrinter.ApplyFormatting(_document, 1, 1)

					NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(960361))
					ReportPrinter.WriteSectionTitle(StringTable.GetString(960361), 0, _document)
					ReportPrinter.ApplyTabStops(_rulers(16), _document)

					' ReDim clears both heading arrays each time headings are written. Slots never
					' assigned stay Nothing and print as empty cells.
					ReDim _formattedValues(8), _labelValues(8)
					_labelValues(1) = StringTable.GetString(553675)
					_formattedValues(2) = ""
					_labelValues(2) = _analysisData.TimeLabel
					_columnIndex2 = 3
					_formattedValues(3) = StringTable.GetString(958920)
					_labelValues(3) = StringTable.GetString(57007)
					_formattedValues(5) = StringTable.GetString(958778)
					_labelValues(5) = StringTable.GetString(57007)
					_formattedValues(7) = StringTable.GetString(950567)
					_labelValues(7) = StringTable.GetString(57007)

					' Only two heading rows here, where the regression page writes three.
					ReportPrinter.WriteRow(_formattedValues(1), 0, _formattedValues(2), 0, _formattedValues(3), 0, _formattedValues(4), 0, _formattedValues(5), 0, _formattedValues(6), 0, _formattedValues(7), 0, _formattedValues(8), 0, _document)
					ReportPrinter.WriteRow(_labelValues(1), 0, _labelValues(2), 0, _labelValues(3), 0, _labelValues(4), 0, _labelValues(5), 0, _labelValues(6), 0, _labelValues(7), 0, _labelValues(8), 0, _document)

					ReportPrinter.ApplyFormatting(_document, 0, 0)
				End If

				ReportPrinter.WriteRow(_rowValues(1), _columnGap, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _rowValues(7), _columnGap, _rowValues(8), _columnGap, _document)

				_linesOnPage += 1
				' Same reset rule as the regression page.
				If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
					_linesOnPage = 0
				End If
			Next
			ReportPrinter.WriteSectionBreaks(_document)
		End Sub
	End Class
End Namespace
