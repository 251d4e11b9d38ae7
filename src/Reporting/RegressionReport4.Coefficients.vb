' Writes a regression's coefficient table to the report document, with one column for coefficient
' index 0 and one for index 1, followed by a one-line fitted equation. All figures and format
' codes are read from _regression, and the page width is set on ReportSettings.PageLayout. Every
' line is written to _document through ReportPrinter. The order is the title and column headers,
' then estimates, confidence limits, standard errors, test statistics, an optional randomization
' probability, decisions, power and three slope rows. The equation section comes last, under a
' narrower width.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport4
#Region "Local Variables"

#End Region

	''' <summary>
	''' Output width depends on Notes: it is 21 when Notes is 0 and 30 for any other value. It is
	''' reset to 4 before the equation section.
	''' </summary>
	Private Sub WriteCoefficientTable()
		If _regression.Notes = 0 Then
			ReportSettings.PageLayout.OutputWidth = 21
		Else
			ReportSettings.PageLayout.OutputWidth = 30
		End If
		' OutputLevel is set to 0 just before the test below, so the header block runs on each
		' call. It is incremented once afterwards, so later code sees 1.
		OutputLevel = 0
		ReportPrinter.AddSectionEntry(5, 5, _sectionCount, _sectionLists)
		_document.FirstSectionTitle = 1
		If OutputLevel = 0 Then
			' The title ruler must be set before WriteTitleBlock. Ruler 1 then ruler 12 supply the
			' tab stops for the header and for the rows that follow.
			_document.TitleRuler = _rulers(6)

			ProgressReporter.DoEvents()
			Call ReportPrinter.WriteTitleBlock(_document)
			Call ReportPrinter.ApplyTabStops(_rulers(1), _document)

			' Formatting (1,1) covers the section title and column headers. The (0,0) call after
			' them restores body formatting for the data rows.
			Call ReportPrinter.ApplyFormatting(_document, 1, 1)
			Call ReportPrinter.WriteSectionTitle(StringTable.GetString(955228), 0, _document)
			Call ReportPrinter.WriteBlankLine(_document)
			Call ReportPrinter.ApplyTabStops(_rulers(12), _document)
			Call ReportPrinter.WriteCells("", 0, StringTable.GetString(387269), 0, _
			StringTable.GetString(953647), 0, _document)
			Call ReportPrinter.WriteCells(StringTable.GetString(796405), 0, _
			StringTable.GetString(955287), 0, _
			StringTable.GetString(955296), 0, _document)

			Call ReportPrinter.ApplyFormatting(_document, 0, 0)
		End If
		OutputLevel = OutputLevel + 1
		' Each row passes a label cell with format 0, then two value cells formatted by
		' ValueFormatter.FormatValue with the row's format code and _regression.Dbl as the cell
		' format.
		Call ReportPrinter.WriteCells(StringTable.GetString(609790), 0, ValueFormatter.FormatValue(_regression.Beta(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.Beta(1), _regression.FmtB), _regression.Dbl, _document)
		' The confidence-limit labels place AlphaCL between two string-table pieces.
		Call ReportPrinter.WriteCells(StringTable.GetString(416322) & _regression.AlphaCL & StringTable.GetString(955305), 0, ValueFormatter.FormatValue(_regression.BetaLCL(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.BetaLCL(1), _regression.FmtB), _regression.Dbl, _document)
		Call ReportPrinter.WriteCells(StringTable.GetString(416393) & _regression.AlphaCL & StringTable.GetString(955305), 0, ValueFormatter.FormatValue(_regression.BetaUCL(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.BetaUCL(1), _regression.FmtB), _regression.Dbl, _document)
		Call ReportPrinter.WriteCells(StringTable.GetString(412105), 0, ValueFormatter.FormatValue(_regression.SeBeta(0), _regression.FmtSE), _regression.Dbl, ValueFormatter.FormatValue(_regression.SeBeta(1), _regression.FmtSE), _regression.Dbl, _document)
		' The first cell is a formatted 0.0 rather than StdBeta(0), so only StdBeta(1) is read.
		Call ReportPrinter.WriteCells(StringTable.GetString(955342), 0, ValueFormatter.FormatValue(0.0, _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.StdBeta(1), _regression.FmtB), _regression.Dbl, _document)
		Call ReportPrinter.WriteBlankLine(_document)
		Call ReportPrinter.WriteCells(StringTable.GetString(955391), 0, ValueFormatter.FormatValue(_regression.TValue(0), _regression.FmtT), _regression.Dbl, ValueFormatter.FormatValue(_regression.TValue(1), _regression.FmtT), _regression.Dbl, _document)
		Call ReportPrinter.WriteCells(StringTable.GetString(955406), 0, ValueFormatter.FormatValue(_regression.TProb(0), _regression.FmtPr), _regression.Dbl, ValueFormatter.FormatValue(_regression.TProb(1), _regression.FmtPr), _regression.Dbl, _document)
		' This row is written only when NRandTest is positive. Its first value cell is empty, so
		' ProbRand appears in the second column.
		If _regression.NRandTest > 0 Then
			Call ReportPrinter.WriteCells(StringTable.GetString(955445) & _regression.ProbRandN & StringTable.GetString(36888), 0, "", 0, ValueFormatter.FormatValue(_regression.ProbRand, _regression.FmtPr), _regression.Dbl, _document)
		End If
		' Decision entries are written as strings with format 0, while the power row uses Dbl.
		Call ReportPrinter.WriteCells(StringTable.GetString(955514) & ValueFormatter.FormatValue(_regression.Alpha, _regression.FmtPr) & StringTable.GetString(36888), 0, _regression.Decision(0), 0, _regression.Decision(1), 0, _document)
		Call ReportPrinter.WriteCells(StringTable.GetString(955553) & ValueFormatter.FormatValue(_regression.Alpha, _regression.FmtPr) & StringTable.GetString(36888), 0, ValueFormatter.FormatValue(_regression.Power(0), _regression.FmtPr), _regression.Dbl, ValueFormatter.FormatValue(_regression.Power(1), _regression.FmtPr), _regression.Dbl, _document)
		Call ReportPrinter.WriteBlankLine(_document)
		Call ReportPrinter.WriteCells(StringTable.GetString(955584), 0, ValueFormatter.FormatValue(_regression.Beta(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.Beta(1), _regression.FmtB), _regression.Dbl, _document)
		Call ReportPrinter.WriteCells(StringTable.GetString(955625), 0, ValueFormatter.FormatValue(_regression.BXY(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.BXY(1), _regression.FmtB), _regression.Dbl, _document)
		Call ReportPrinter.WriteCells(StringTable.GetString(955686), 0, ValueFormatter.FormatValue(_regression.BYX(0), _regression.FmtB), _regression.Dbl, ValueFormatter.FormatValue(_regression.BYX(1), _regression.FmtB), _regression.Dbl, _document)
		Call ReportPrinter.WriteBlankLine(_document)
		' Report section 19 is added only when Notes is exactly 1. Other nonzero values widen the
		' page but add no section.
		If _regression.Notes = 1 Then
			Call RegressionMethods.WriteReportSection(19, _document)
		End If
		ReportSettings.PageLayout.OutputWidth = 4
		Call ReportPrinter.WriteTitleBlock(_document)
		Call ReportPrinter.ApplyFormatting(_document, 1, 1)
		Call ReportPrinter.WriteCells(StringTable.GetString(924942), 0, _document)
		Call ReportPrinter.ApplyFormatting(_document, 0, 0)
		' When NoInt is 0, the equation shows Beta(0) and Beta(1) around Collab(Xp). Otherwise it
		' shows only Beta(1). These numbers use default string conversion, not FmtB.
		If _regression.NoInt = 0 Then
			ResponseLabel = StringTable.GetString(37189) & _regression.Beta(0) & StringTable.GetString(955751) & _regression.Beta(1) & StringTable.GetString(955762) & _regression.Collab(_regression.Xp) & StringTable.GetString(36888)
		Else
			ResponseLabel = _regression.Beta(1) & StringTable.GetString(193246) & _regression.Collab(_regression.Xp)
		End If
		Call ReportPrinter.WriteCells(ResponseLabel, 0, _document)
		' Clearing ResponseLabel after it is written keeps the equation text from remaining in it
		' once this method returns.
		ResponseLabel = ""
		Call ReportPrinter.WriteBlankLine(_document)
	End Sub

End Class

End Namespace
