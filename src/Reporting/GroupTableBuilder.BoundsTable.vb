' Writes a table with one row per group: the group label, its count, the Von Mises U2 statistic
' and probability, and the bimodal test value and probability. The `_firstPass` flag makes the
' title and column headings print before the first row and again after each page break. A break is
' forced once the current page reaches the page limit. Optional note lines close the table.
Namespace Reporting
Partial Friend NotInheritable Class GroupTableBuilder

#Region " Percents Long "

	Private Sub WriteGroupTable()
		_firstPass = 1
		_sheet.FirstSectionTitle = 1
		For _groupIndex = 1 To _options.NumGroups
			If _firstPass = 1 Then
				' Width grows with the group count and adds four when notes are shown; for
				' example, 3 groups with `ShowNotes` = 1 give 6 + 3 + 4 = 13.
				ReportSettings.PageLayout.OutputWidth = 6 + _options.NumGroups + _options.ShowNotes * 4
				ReportPrinter.WriteTitleBlock(_sheet)
				ReportPrinter.ApplyFormatting(_sheet, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(936825) & _options.HeadingVar, 0, _sheet)
				ReportPrinter.WriteBlankLine(_sheet)
				' Eight tab positions match the eight column pairs that each `WriteRow` call
				' passes.
				ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.8, 2.7, 3.6, 4.6, 5.4, 6.3, 7.2, 0, 1, 1, 1, 1, 1, 1, 1)
				ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
				ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(936403), 0, StringTable.GetString(936403), 0, StringTable.GetString(936914), 0, StringTable.GetString(936914), 0, "", 0, "", 0, _sheet)
				ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, "", 0, _sheet)
				ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, "", 0, "", 0, _sheet)
				ReportPrinter.WriteRow(_options.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936436), 0, StringTable.GetString(799963), 0, StringTable.GetString(936925), 0, StringTable.GetString(799963), 0, "", 0, "", 0, _sheet)

				' Formatting is switched back off after the heading rows so that data rows print
				' plainly.
				ReportPrinter.ApplyFormatting(_sheet, 0, 0)
				_firstPass = 0
			End If

			' Index 0 is never used, and slots 7 and 8 stay Nothing, so the last two columns print
			' empty.
			_rowValues = New Object(8) {}
			_rowValues(1) = _sections(_groupIndex).Labels(1)
			_rowValues(2) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Count, StringTable.GetString(5586))
			_rowValues(3) = ValueFormatter.FormatValue(GroupRows(_groupIndex).VonMisesU2, FormatPattern)
			_rowValues(4) = ValueFormatter.FormatValue(GroupRows(_groupIndex).VonMisesU2Prob, FormatPattern)
			_rowValues(5) = ValueFormatter.FormatValue(GroupRows(_groupIndex).BimodalTest, FormatPattern)
			_rowValues(6) = ValueFormatter.FormatValue(GroupRows(_groupIndex).BimodalProb, FormatPattern)

			ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _rowValues(2), _columnSpacing, _rowValues(3), _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _rowValues(6), _columnSpacing, _rowValues(7), _columnSpacing, _rowValues(8), _columnSpacing, _sheet)

			' The break is taken only while groups remain, so the last row never leaves an empty
			' page.
			If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _options.NumGroups Then
				ReportSettings.PageLayout.PageBreakFlag = -1
				' Resetting `_firstPass` makes the next group rewrite the title and headings on
				' the new page.
				_firstPass = 1
				ReportPrinter.InsertPageBreakIfNeeded(_sheet)
			End If
		Next
		ReportPrinter.WriteBlankLine(_sheet)

		' Any non-zero `ShowNotes` value prints the note lines.
		If _options.ShowNotes <> 0 Then
			ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)
			ReportPrinter.WriteCells(StringTable.GetString(936932), 0, _sheet)
			ReportPrinter.WriteCells(StringTable.GetString(937098), 0, _sheet)
			ReportPrinter.WriteBlankLine(_sheet)
		End If

	End Sub
#End Region

End Class
End Namespace
