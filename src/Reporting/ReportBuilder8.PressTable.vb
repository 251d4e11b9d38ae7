' Writes a table that sets the regression's Press, PressAbs and PressR2 beside SSE, ResidAbs and
' R2. It sets the page width, writes the title block and a section title, and registers the
' section entry. It then writes three heading rows, three value rows and a blank line. When Notes
' is 1 it appends section 13.
Namespace Reporting
	Partial Friend NotInheritable Class ReportBuilder8

		Private Sub WritePressTable()
			' Only a Notes value of exactly zero gives width 9. Any other value, including
			' negatives, gives 18.
			If _regression.Notes = 0 Then
				ReportSettings.PageLayout.OutputWidth = 9
			Else
				ReportSettings.PageLayout.OutputWidth = 18
			End If
			_document.TitleRuler = _rulers(6)
			ReportPrinter.WriteTitleBlock(_document)
			ReportPrinter.ApplyTabStops(_rulers(1), _document)
			ReportPrinter.ApplyFormatting(_document, 1, 1)
			_document.FirstSectionTitle = 1
			ReportPrinter.WriteSectionTitle(StringTable.GetString(857377), 0, _document)
			ReportPrinter.AddSectionEntry(9, 9, _sectionCount, _sectionLists)
			ReportPrinter.ApplyTabStops(_rulers(4), _document)
			ReportPrinter.ApplyFormatting(_document, 1, 1)
			ReportPrinter.WriteCells("", 0, StringTable.GetString(953401), 0, StringTable.GetString(953401), 0, _document)
			ReportPrinter.WriteCells("", 0, StringTable.GetString(642769), 0, StringTable.GetString(823008), 0, _document)
			ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(13674), 0, StringTable.GetString(13674), 0, _document)
			ReportPrinter.ApplyFormatting(_document, 0, 0)
			' Each value column passes _regression.Dbl where heading cells pass 0. Both sums of
			' squares share FmtSS.
			ReportPrinter.WriteCells(StringTable.GetString(953410), 0, ValueFormatter.FormatValue(_regression.Press, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSE, _regression.FmtSS), _regression.Dbl, _document)
			ReportPrinter.WriteCells(StringTable.GetString(953459), 0, ValueFormatter.FormatValue(_regression.PressAbs, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.ResidAbs, _regression.FmtSS), _regression.Dbl, _document)
			' The two R2 values use FmtR2 rather than FmtSS.
			ReportPrinter.WriteCells(StringTable.GetString(647241), 0, ValueFormatter.FormatValue(_regression.PressR2, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(_regression.R2, _regression.FmtR2), _regression.Dbl, _document)
			ReportPrinter.WriteBlankLine(_document)
			' Unlike the width test, this needs Notes to be exactly 1. A value such as 2 widens
			' the page but adds no section.
			If _regression.Notes = 1 Then
				RegressionMethods.WriteReportSection(13, _document)
			End If
		End Sub

	End Class
End Namespace
