' Writes a paged table with one row per GridRecords entry to _sheet through ReportPrinter, in a
' wide and a narrow form. Each method returns without writing anything when the record count
' exceeds MaxRows; otherwise it registers a section entry and loops over the records. The title
' block, tab stops and header rows are rewritten whenever _linesOnPage is zero. The wide form
' scales tolerance and dispersion by a residual term taken from a quadratic form on the submodel
' and ends with a footer row, while the narrow form prints those values unscaled plus a weight.
' Both share _linesOnPage, _rowValues, _rulers(9) and _sheet with the rest of the class.
Namespace Reporting
	Partial Friend NotInheritable Class ReportBuilder13

		Private Sub WriteWideRows()
			' Because this check comes first, the output width, section list and _sheet stay
			' unchanged when the table is too long.
			If Data.CountType.Total > ReportSettings.MaxRows Then
				Exit Sub
			End If
			ReportSettings.PageLayout.OutputWidth = 4 + Data.CountType.Total
			' Starting at zero makes the first record print the page header.
			_linesOnPage = 0
			Dim Task, TextItem As Integer
			Task = 10
			TextItem = 10
			' The same number goes in as both task and text item: 10 here and 8 in the narrow
			' form.
			ReportPrinter.AddSectionEntry(Task, TextItem, _sectionCount, Sections)
			_sheet.FirstSectionTitle = 1

			For RowIndex = 1 To Data.CountType.Total
				' The UI gets a turn on rows 10, 20, 30 and so on, so long tables stay responsive.
				If RowIndex Mod 10 = 0 Then
					ProgressReporter.DoEvents()
				End If

				If _linesOnPage = 0 Then
					_sheet.TitleRuler = _rulers(9)
					ProgressReporter.DoEvents()
					ReportPrinter.WriteTitleBlock(_sheet)
					ReportPrinter.ApplyTabStops(_rulers(9), _sheet)
					ReportPrinter.ApplyFormatting(_sheet, 1, 1)
					ReportPrinter.WriteSectionTitle(StringTable.GetString(857510), 0, _sheet)
					ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(863967), 0, StringTable.GetString(863967), 0, "", 0, _sheet)
					ReportPrinter.WriteRow("", 0, Data.Label2, 0, StringTable.GetString(568862), 0, StringTable.GetString(1072150), 0, StringTable.GetString(803074), 0, StringTable.GetString(950567), 0, StringTable.GetString(863917), 0, _sheet)
					ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(1072033), 0, StringTable.GetString(340963), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(863924), 0, _sheet)
					ReportPrinter.ApplyFormatting(_sheet, 0, 0)
				End If
				_linesOnPage = _linesOnPage + 1

				' ReDim empties all entries, so any of columns 5 to 7 that are skipped below print
				' blank instead of keeping the previous row's text; index 0 is never used.
				ReDim _rowValues(7)
				_rowValues(1) = GridRecords(RowIndex).Index
				_rowValues(2) = ValueFormatter.FormatValue(GridRecords(RowIndex).Scale, FormatStrings(7))
				_rowValues(3) = ValueFormatter.FormatValue(GridRecords(RowIndex).Leverage, FormatStrings(9))
				_rowValues(4) = ValueFormatter.FormatValue(GridRecords(RowIndex).Gradient, FormatStrings(2))
				' Scale2 is taken as the quadratic form of this record's Targets over XXI, limited
				' to the active indices in IXD.
				MatrixInversion.IndexedQuadraticForm(_subModel.NumActiveXs, _subModel.IXD, GridRecords(RowIndex).Targets, _subModel.XXI, Scale2)
				ExpectedPower = GridRecords(RowIndex).Leverage * Scale2
				' Abs keeps Sqrt defined when ExpectedPower exceeds 1. For example, ExpectedPower
				' 0.75 gives Sqrt(0.25) = 0.5, which doubles the printed tolerance and dispersion.
				ResidualVariance = Math.Sqrt(Math.Abs(1 - ExpectedPower))

				' When ExpectedPower is exactly 1 the divisor is zero, so this whole block is
				' skipped and columns 5 to 7 stay blank.
				If ResidualVariance > 0 Then
					' A value equal to -1.7E+308 leaves its column blank.
					If GridRecords(RowIndex).Tolerance <> -1.7E+308 Then
						_rowValues(5) = ValueFormatter.FormatValue(GridRecords(RowIndex).Tolerance * Data.Minimum / ResidualVariance, FormatStrings(10))
					End If

					If GridRecords(RowIndex).Dispersion <> -1.7E+308 Then
						_rowValues(6) = ValueFormatter.FormatValue(GridRecords(RowIndex).Dispersion / ResidualVariance, FormatStrings(10))
					End If

					_rowValues(7) = ValueFormatter.FormatValue(ExpectedPower, FormatStrings(11))
				End If

				ReportPrinter.WriteRow(_rowValues(1), OutputFlags, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _rowValues(6), OutputFlags, _rowValues(7), OutputFlags, _sheet)
				' Resetting on a full page or on the last record makes the next record start with
				' headers. With PageLimit 50, rows 1, 51 and 101 get them.
				If _linesOnPage = ReportSettings.PageLayout.PageLimit Or RowIndex = Data.CountType.Total Then
					_linesOnPage = 0
				End If
			Next RowIndex

			' The footer value is 2 * NumActiveXs / Kappa; for example, 3 active Xs and a Kappa of
			' 60 give 0.1.
			ReportPrinter.WriteRow(StringTable.GetString(1183557), 0, "", 0, "", 0, "", 0, "", 0, ValueFormatter.FormatValue(2.0 * _subModel.NumActiveXs / Data.Kappa, FormatStrings(5)), 0, _sheet)
			ReportPrinter.WriteBlankLine(_sheet)
		End Sub

		Private Sub WriteNarrowRows()
			If Data.CountType.Total > ReportSettings.MaxRows Then
				Exit Sub
			End If
			ReportSettings.PageLayout.OutputWidth = 4 + Data.CountType.Total
			_linesOnPage = 0
			Dim Task, TextItem As Integer
			Task = 8
			TextItem = 8
			' Section number 8 keeps this table separate in the section list from the wide table's
			' 10.
			ReportPrinter.AddSectionEntry(Task, TextItem, _sectionCount, Sections)
			_sheet.FirstSectionTitle = 1

			For RowIndex = 1 To Data.CountType.Total

				If RowIndex Mod 10 = 0 Then
					ProgressReporter.DoEvents()
				End If

				If _linesOnPage = 0 Then
					_sheet.TitleRuler = _rulers(9)
					ProgressReporter.DoEvents()
					ReportPrinter.WriteTitleBlock(_sheet)
					ReportPrinter.ApplyTabStops(_rulers(9), _sheet)
					ReportPrinter.ApplyFormatting(_sheet, 1, 1)
					ReportPrinter.WriteSectionTitle(StringTable.GetString(865948), 0, _sheet)
					ReportPrinter.WriteRow("", 0, Data.Label2, 0, StringTable.GetString(568862), 0, StringTable.GetString(1072150), 0, StringTable.GetString(803074), 0, StringTable.GetString(950567), 0, Data.Caption, 0, _sheet)
					ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(1072033), 0, StringTable.GetString(340963), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(1072040), 0, _sheet)
					ReportPrinter.ApplyFormatting(_sheet, 0, 0)
				End If
				_linesOnPage = _linesOnPage + 1

				ReDim _rowValues(7)
				_rowValues(1) = GridRecords(RowIndex).Index
				_rowValues(2) = ValueFormatter.FormatValue(GridRecords(RowIndex).Scale, FormatStrings(7))
				_rowValues(3) = ValueFormatter.FormatValue(GridRecords(RowIndex).Leverage, FormatStrings(9))
				_rowValues(4) = ValueFormatter.FormatValue(GridRecords(RowIndex).Gradient, FormatStrings(2))
				' Same blank rule as the wide form, but no residual scaling is applied here.
				If GridRecords(RowIndex).Tolerance <> -1.7E+308 Then
					_rowValues(5) = ValueFormatter.FormatValue(GridRecords(RowIndex).Tolerance * Data.Minimum, FormatStrings(10))
				End If
				If GridRecords(RowIndex).Dispersion <> -1.7E+308 Then
					_rowValues(6) = ValueFormatter.FormatValue(GridRecords(RowIndex).Dispersion, FormatStrings(10))
				End If
				' Column 7 is always filled here, unlike the wide form where it depends on the
				' residual term.
				_rowValues(7) = ValueFormatter.FormatValue(GridRecords(RowIndex).Weight, FormatStrings(8))

				ReportPrinter.WriteRow(_rowValues(1), OutputFlags, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _rowValues(6), OutputFlags, _rowValues(7), OutputFlags, _sheet)
				If _linesOnPage = ReportSettings.PageLayout.PageLimit Or RowIndex = Data.CountType.Total Then
					_linesOnPage = 0
				End If
			Next RowIndex

			' The table closes with only a blank line and no footer row.
			ReportPrinter.WriteBlankLine(_sheet)
		End Sub

	End Class
End Namespace
