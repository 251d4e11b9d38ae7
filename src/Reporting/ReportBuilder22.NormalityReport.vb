' Writes the normality test section of the report, with notes, a column ruler, a bold-or-plain
' header block and one row per test. FormatStatisticPair fills the shared fields _cachedResult,
' _lastResult and _alphaLevel2, and the next WriteCells call reads them. Each row therefore has to
' be written right after its own FormatStatisticPair call, before another call overwrites those
' fields.
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22

	Private Sub BuildNormalityReport()
		Dim FinalRuler() As Integer 'To keep track of the rulers for the Normality Test Report
		Dim FinalFrac() As Double	 'To keep track of the column widths for the Normality Test Report
		Dim Ruler As ReportTypes.RulerType

		'Output Notes
		NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1164455))

		'Output the Tests for Normality table
		ReportSettings.PageLayout.OutputWidth = 11
		Const TableWidth As Integer = 153
		Const TableElements As Integer = 120
		ReportPrinter.AddSectionEntry(TableWidth, TableElements, _sectionCount, _sections)

		_document.FirstSectionTitle = 1

		' FinalRuler and FinalFrac are read together by index, so both must keep nine entries. The
		' third and fourth entries come from FmtV(12) and FmtV(8), which must match the Fmt(12)
		' and Fmt(8) used to format the statistic and probability cells below.
		FinalRuler = New Integer() {0, Results.FmtV(0), Results.FmtV(12), Results.FmtV(8), Results.FmtV(0), _
									Results.FmtV(0), Results.FmtV(0), Results.FmtV(0), Results.FmtV(0)}
		FinalFrac = New Double() {0, 0.5, 2.3, 1, 0.7, 0.7, 0.7, 0.7, 1}
		' Ruler gets its tab positions here, and ApplyTabStops uses it after the title block.
		ReportPrinter.BuildRulerFromSpacing(Ruler, BlankSpan, FinalFrac, FinalRuler)

		' The title block is written with ruler 2 from _rulers, not the ruler just built, so this
		' assignment must come before WriteTitleBlock.
		_document.TitleRuler = _rulers(2)
		ReportPrinter.WriteTitleBlock(_document)
		ReportPrinter.ApplyTabStops(Ruler, _document)

		' The four header rows are written under the (1, 1) formatting, and the test rows under
		' (0, 0) once it is reset.
		ReportPrinter.ApplyFormatting(_document, 1, 1)

		ReportPrinter.WriteSectionTitle(StringTable.GetString(597571), 0, _document)
		ReportPrinter.WriteCells("", 0, StringTable.GetString(804804), 0, "", 0, StringTable.GetString(800326), 0, _document)

		ReportPrinter.WriteCells(StringTable.GetString(348075), 0, StringTable.GetString(899391), 0, StringTable.GetString(799954), 0, StringTable.GetString(1164498), 0, _document)
		ReportPrinter.WriteCells(StringTable.GetString(437238), 0, StringTable.GetString(1164509), 0, StringTable.GetString(799963), 0, Results.AlphaAssumptionsStr & StringTable.GetString(898819), 0, _document)

		ReportPrinter.ApplyFormatting(_document, 0, 0)

		'One row per test: statistic, probability and the decision at the alpha level
		FormatStatisticPair(Results.SWilk, Results.SWilkProb, _cachedResult, _lastResult, Results.AlphaAssumptions, _
					_alphaLevel2, Results.Fmt(12), Results.Fmt(8))
		' Choose is 1-based: an _alphaLevel2 of 1 leaves the decision cell blank, 2 picks string
		' 199614 and 3 picks string 199621. Any other value makes Choose return Nothing.
		ReportPrinter.WriteCells(StringTable.GetString(954717), 0, _cachedResult, BlankSpan, _lastResult, BlankSpan, _
					Choose(_alphaLevel2, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)

		FormatStatisticPair(Results.AD, Results.ADProb, _cachedResult, _lastResult, Results.AlphaAssumptions, _
					_alphaLevel2, Results.Fmt(12), Results.Fmt(8))
		ReportPrinter.WriteCells(StringTable.GetString(954742), 0, _cachedResult, BlankSpan, _lastResult, BlankSpan, _
					Choose(_alphaLevel2, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)

		FormatStatisticPair(Results.Ntd.Sb1z, Results.Ntd.Sb1Prob, _cachedResult, _lastResult, Results.AlphaAssumptions, _
					_alphaLevel2, Results.Fmt(12), Results.Fmt(8))
		ReportPrinter.WriteCells(StringTable.GetString(905965), 0, _cachedResult, BlankSpan, _lastResult, BlankSpan, _
					Choose(_alphaLevel2, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)

		FormatStatisticPair(Results.Ntd.B2z, Results.Ntd.B2prob, _cachedResult, _lastResult, Results.AlphaAssumptions, _
					_alphaLevel2, Results.Fmt(12), Results.Fmt(8))
		ReportPrinter.WriteCells(StringTable.GetString(906004), 0, _cachedResult, BlankSpan, _lastResult, BlankSpan, _
					Choose(_alphaLevel2, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)

		FormatStatisticPair(Results.Ntd.OmniK, Results.Ntd.OmniProb, _cachedResult, _lastResult, Results.AlphaAssumptions, _
					_alphaLevel2, Results.Fmt(12), Results.Fmt(8))
		ReportPrinter.WriteCells(StringTable.GetString(906043), 0, _cachedResult, BlankSpan, _lastResult, BlankSpan, _
					Choose(_alphaLevel2, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)

		' Section breaks close the table after the last test row.
		ReportPrinter.WriteSectionBreaks(_document)

	End Sub
End Class
End Namespace
