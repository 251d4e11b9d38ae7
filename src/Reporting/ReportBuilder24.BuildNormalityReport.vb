' Writes the residual normality section of a multiple regression report. It logs a note, registers
' the section, builds a column ruler and writes the title block and three header rows. It then
' writes one row for each of five normality tests. Each row depends on ClassifyEstimate filling
' the shared fields _cachedValue, _lastValue and _alphaSelector, so every WriteCells call must
' come straight after its own ClassifyEstimate call.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24

	Private Sub BuildNormalityReport()
		'Generates a report which
		'Shows the Residual Normality of Multiple Regression
		Dim rcol(8) As Integer
		' Index 0 of rwid and rcol is set to zero, so the layout comes from indices 1 to 8.
		Dim rwid(8) As Double
		Dim ruler As ReportTypes.RulerType
		With _panelForm
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164455))
		End With
		ReportSettings.PageLayout.OutputWidth = 10
		ReportPrinter.AddSectionEntry(153, 120, _sectionIndex, _sectionLists)
		_header.FirstSectionTitle = 1
		rcol(0) = 0
		rcol(1) = _modelResults.FmtV(0)
		rcol(2) = _modelResults.FmtV(12)
		rcol(3) = _modelResults.FmtV(8)
		rcol(4) = _modelResults.FmtV(0)
		rcol(5) = _modelResults.FmtV(0)
		rcol(6) = _modelResults.FmtV(0)
		rcol(7) = _modelResults.FmtV(0)
		rcol(8) = _modelResults.FmtV(0)
		rwid(0) = 0
		' The widths from index 1 to 8 add up to 7.6, all set directly below.
		rwid(1) = 0.5
		rwid(2) = 2.3
		rwid(3) = 1.0
		rwid(4) = 0.7
		rwid(5) = 0.7
		rwid(6) = 0.7
		rwid(7) = 0.7
		rwid(8) = 1.0
		' The format codes at indices 12 and 8 are the same ones passed as Fmt(12) and Fmt(8) to
		' ClassifyEstimate below.
		ReportPrinter.BuildRulerFromSpacing(ruler, DecimalPlaces, rwid, rcol)
		' The title block is written with the stored title ruler. The tab stops switch to the body
		' ruler only after the title block has been written.
		_header.TitleRuler = _rulers(2)
		ReportPrinter.WriteTitleBlock(_header)
		ReportPrinter.ApplyTabStops(ruler, _header)
		' The formatting set with 1, 1 covers the section title and three header rows, and is
		' reset with 0, 0 before the data rows.
		ReportPrinter.ApplyFormatting(_header, 1, 1)
		ReportPrinter.WriteSectionTitle(StringTable.GetString(597571), 0, _header)
		ReportPrinter.WriteCells("", 0, StringTable.GetString(804804), 0, "", 0, StringTable.GetString(800326), 0, _header)
		ReportPrinter.WriteCells(StringTable.GetString(348075), 0, StringTable.GetString(899391), 0, StringTable.GetString(799954), 0, StringTable.GetString(1164498), 0, _header)
		ReportPrinter.WriteCells(StringTable.GetString(437238), 0, StringTable.GetString(1164509), 0, StringTable.GetString(799963), 0, _modelResults.AlphaAssumptionsStr & StringTable.GetString(898819), 0, _header)
		ReportPrinter.ApplyFormatting(_header, 0, 0)

		ClassifyEstimate(_modelResults.SWilk, _modelResults.SWilkProb, _cachedValue, _lastValue, _modelResults.AlphaAssumptions, _alphaSelector, _modelResults.Fmt(12), _modelResults.Fmt(8))
		' Choose counts from 1: selector 1 gives an empty verdict, and 2 and 3 give the two
		' verdict strings.
		ReportPrinter.WriteCells(StringTable.GetString(954717), 0, _cachedValue, DecimalPlaces, _lastValue, DecimalPlaces, Choose(_alphaSelector, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

		ClassifyEstimate(_modelResults.AD, _modelResults.ADProb, _cachedValue, _lastValue, _modelResults.AlphaAssumptions, _alphaSelector, _modelResults.Fmt(12), _modelResults.Fmt(8))
		ReportPrinter.WriteCells(StringTable.GetString(954742), 0, _cachedValue, DecimalPlaces, _lastValue, DecimalPlaces, Choose(_alphaSelector, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

		ClassifyEstimate(_modelResults.Ntd.Sb1z, _modelResults.Ntd.Sb1Prob, _cachedValue, _lastValue, _modelResults.AlphaAssumptions, _alphaSelector, _modelResults.Fmt(12), _modelResults.Fmt(8))
		ReportPrinter.WriteCells(StringTable.GetString(905965), 0, _cachedValue, DecimalPlaces, _lastValue, DecimalPlaces, Choose(_alphaSelector, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

		ClassifyEstimate(_modelResults.Ntd.B2z, _modelResults.Ntd.B2prob, _cachedValue, _lastValue, _modelResults.AlphaAssumptions, _alphaSelector, _modelResults.Fmt(12), _modelResults.Fmt(8))
		ReportPrinter.WriteCells(StringTable.GetString(906004), 0, _cachedValue, DecimalPlaces, _lastValue, DecimalPlaces, Choose(_alphaSelector, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

		ClassifyEstimate(_modelResults.Ntd.OmniK, _modelResults.Ntd.OmniProb, _cachedValue, _lastValue, _modelResults.AlphaAssumptions, _alphaSelector, _modelResults.Fmt(12), _modelResults.Fmt(8))
		ReportPrinter.WriteCells(StringTable.GetString(906043), 0, _cachedValue, DecimalPlaces, _lastValue, DecimalPlaces, Choose(_alphaSelector, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)
		' The trailing blank line separates this section from whatever is written after it.
		ReportPrinter.WriteBlankLine(_header)
	End Sub
End Class
End Namespace
