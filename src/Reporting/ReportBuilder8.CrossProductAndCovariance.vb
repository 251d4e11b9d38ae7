' Lays out two tables from the fields of _regression: XX entries beside XXI entries with two
' determinants, then Vc entries. Each table follows the same steps: apply ruler 14 as tab stops,
' write heading rows under formatting (1, 1), then switch to (0, 0) for the numeric rows. NoInt
' picks the layout. At 0, matrix index 0 is included; otherwise every index-0 row and column is
' dropped. Each number goes through FormatValue with FmtMat and is followed by Dbl, while each
' text label is followed by 0.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8

	Private Sub BuildReport()

		If _regression.Notes = 0 Then
			ReportSettings.PageLayout.OutputWidth = 15
		Else
			ReportSettings.PageLayout.OutputWidth = 15
		End If

		'Title
		_document.TitleRuler = _rulers(6)
		ReportPrinter.WriteTitleBlock(_document)

		'Header
		ReportPrinter.ApplyTabStops(_rulers(1), _document)

		ReportPrinter.ApplyFormatting(_document, 1, 1)
		_document.FirstSectionTitle = 1
		ReportPrinter.WriteSectionTitle(StringTable.GetString(642623), 0, _document)

		'First Section
		ReportPrinter.AddSectionEntry(55, 55, _sectionCount, _sectionLists)

		ReportPrinter.ApplyTabStops(_rulers(14), _document)

		' With NoInt = 0, WriteRow fills six columns: the row label, XX columns 0 to 2, then XXI
		' columns 0 and 1.
		If _regression.NoInt = 0 Then
			ReportPrinter.WriteRow("", 0, StringTable.GetString(953496), 0, StringTable.GetString(953496), 0, StringTable.GetString(953503), 0, StringTable.GetString(649146), 0, StringTable.GetString(649146), 0, "", 0, _document)
			ReportPrinter.ApplyFormatting(_document, 1, 1)
			ReportPrinter.WriteRow(StringTable.GetString(485599), 0, StringTable.GetString(5586), 0, StringTable.GetString(28070), 0, StringTable.GetString(20296), 0, StringTable.GetString(5586), 0, StringTable.GetString(28070), 0, "", 0, _document)
			ReportPrinter.ApplyFormatting(_document, 0, 0)
			ReportPrinter.WriteRow(StringTable.GetString(5586), 0, ValueFormatter.FormatValue(_regression.XX(0, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(0, 1), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(0, 2), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XXI(0, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XXI(0, 1), _regression.FmtMat), _regression.Dbl, _document)
			ReportPrinter.WriteRow(StringTable.GetString(28070), 0, ValueFormatter.FormatValue(_regression.XX(1, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(1, 1), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(1, 2), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XXI(1, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XXI(1, 1), _regression.FmtMat), _regression.Dbl, _document)
			' For index 2 only the diagonal XX(2,2) is shown, and the empty strings keep it in the
			' third XX column.
			ReportPrinter.WriteRow(StringTable.GetString(953510), 0, "", _regression.Dbl, "", _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(2, 2), _regression.FmtMat), _regression.Dbl, "", _regression.Dbl, "", _regression.Dbl, _document)
			' The 2×2 determinant of the XXI block is a·d − c·b. For example, XXI = [[2,1],[1,3]]
			' gives 2·3 − 1·1 = 5. It is printed under the last XXI column, while Det sits under
			' the last XX column.
			_determinant = _regression.XXI(0, 0) * _regression.XXI(1, 1) - _regression.XXI(1, 0) * _regression.XXI(0, 1)
			ReportPrinter.WriteRow(StringTable.GetString(832979), 0, "", 0, ValueFormatter.FormatValue(_regression.Det, _regression.FmtMat), _regression.Dbl, "", 0, "", 0, ValueFormatter.FormatValue(_determinant, _regression.FmtMat), _regression.Dbl, _document)
		Else
			' Without index 0, WriteCells takes four label/value pairs: the label, XX column 1, XX
			' column 2 and XXI column 1.
			ReportPrinter.WriteCells("", 0, StringTable.GetString(953496), 0, StringTable.GetString(953503), 0, StringTable.GetString(649146), 0, _document)
			ReportPrinter.ApplyFormatting(_document, 1, 1)
			ReportPrinter.WriteCells(StringTable.GetString(485599), 0, StringTable.GetString(28070), 0, StringTable.GetString(20296), 0, StringTable.GetString(28070), 0, _document)
			ReportPrinter.ApplyFormatting(_document, 0, 0)
			ReportPrinter.WriteCells(StringTable.GetString(28070), 0, ValueFormatter.FormatValue(_regression.XX(1, 1), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(1, 2), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XXI(1, 1), _regression.FmtMat), _regression.Dbl, _document)
			ReportPrinter.WriteCells(StringTable.GetString(953510), 0, "", 0, ValueFormatter.FormatValue(_regression.XX(2, 2), _regression.FmtMat), _regression.Dbl, _document)
			' Once XXI is cut down to the single entry (1,1), that entry is its own determinant,
			' so it fills the determinant cell; _determinant is not updated on this path.
			ReportPrinter.WriteCells(StringTable.GetString(832979), 0, ValueFormatter.FormatValue(_regression.Det, _regression.FmtMat), _regression.Dbl, "", 0, ValueFormatter.FormatValue(_regression.XXI(1, 1), _regression.FmtMat), _regression.Dbl, _document)
		End If

		ReportPrinter.WriteBlankLine(_document)

		'Second Section
		ReportPrinter.ApplyFormatting(_document, 1, 1)
		_document.FirstSectionTitle = 1
		ReportPrinter.WriteSectionTitle(StringTable.GetString(953525), 0, _document)

		ReportPrinter.ApplyTabStops(_rulers(14), _document)

		' Vc is shown as its index 0–1 block when NoInt is 0, or as Vc(1,1) alone otherwise. Both
		' heading rows keep the (1, 1) formatting applied before the section title, because the
		' switch to (0, 0) comes only before the numeric rows.
		If _regression.NoInt = 0 Then
			ReportPrinter.WriteCells("", 0, StringTable.GetString(953636), 0, StringTable.GetString(953636), 0, _document)
			ReportPrinter.WriteCells(StringTable.GetString(485599), 0, StringTable.GetString(5586), 0, StringTable.GetString(28070), 0, _document)
			ReportPrinter.ApplyFormatting(_document, 0, 0)
			ReportPrinter.WriteCells(StringTable.GetString(5586), 0, ValueFormatter.FormatValue(_regression.Vc(0, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.Vc(0, 1), _regression.FmtMat), _regression.Dbl, _document)
			ReportPrinter.WriteCells(StringTable.GetString(28070), 0, ValueFormatter.FormatValue(_regression.Vc(1, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.Vc(1, 1), _regression.FmtMat), _regression.Dbl, _document)
		Else
			ReportPrinter.WriteCells("", 0, StringTable.GetString(953636), 0, _document)
			ReportPrinter.WriteCells(StringTable.GetString(485599), 0, StringTable.GetString(28070), 0, _document)
			ReportPrinter.ApplyFormatting(_document, 0, 0)
			ReportPrinter.WriteCells(StringTable.GetString(28070), 0, ValueFormatter.FormatValue(_regression.Vc(1, 1), _regression.FmtMat), _regression.Dbl, _document)
		End If
		ReportPrinter.WriteBlankLine(_document)

	End Sub

End Class
End Namespace
