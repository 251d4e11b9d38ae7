' Builds one section of a report: it appends a note to the panel's notes box, registers the
' section, lays out nine columns of tabs and writes a formatted three-row header. It then writes
' five result rows, each showing a statistic, its probability and a decision cell.
' ConvertStatValue writes the fields _statisticText, _probabilityText and _decisionIndex, and the
' WriteCells call after it reads them. Section breaks close the output.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14

	Private Sub PopulateReport()
		
		' FmtCol and fmtH are parallel arrays over indices 0 to 8. Index 0 is zero in both.
		' Indices 1 to 8 pair a column's format code with its width for BuildRulerFromSpacing.
		Dim FmtCol(8) As Integer
		Dim fmtH(8) As Double
		Dim rst As ReportTypes.RulerType
		
		With _panel
			
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164455))
			
			ReportSettings.PageLayout.OutputWidth = 10
			
			ReportPrinter.AddSectionEntry(153, 120, _sectionIndex, _sectionLists)
			
			_document.FirstSectionTitle = 1 ' we want the title
			
			FmtCol(0) = 0
			FmtCol(1) = _model.FmtV(0)
			' Columns 2 and 3 take FmtV(12) and FmtV(8), the same indices as the Fmt(12) and
			' Fmt(8) that ConvertStatValue uses for the statistic and probability text.
			FmtCol(2) = _model.FmtV(12)
			FmtCol(3) = _model.FmtV(8)
			FmtCol(4) = _model.FmtV(0)
			FmtCol(5) = _model.FmtV(0)
			FmtCol(6) = _model.FmtV(0)
			FmtCol(7) = _model.FmtV(0)
			FmtCol(8) = _model.FmtV(0)
			
			fmtH(0) = 0
			' The widths in columns 1 to 8 add up to 0.5 + 2.3 + 1 + 4 × 0.7 + 1 = 7.6.
			fmtH(1) = 0.5
			fmtH(2) = 2.3
			fmtH(3) = 1
			fmtH(4) = 0.7
			fmtH(5) = 0.7
			fmtH(6) = 0.7
			fmtH(7) = 0.7
			fmtH(8) = 1
			
			' rst gets its tab layout only from this call, so the call must come before
			' ApplyTabStops reads rst.
			ReportPrinter.BuildRulerFromSpacing(rst, DoubleSpaced, fmtH, FmtCol)
			' The title block uses _rulers(2), not rst. The column ruler is applied only after the
			' title is written.
			_document.TitleRuler = _rulers(2)
			ReportPrinter.WriteTitleBlock(_document)
			Call ReportPrinter.ApplyTabStops(rst, _document)
			With _document
				' Formatting is set to 1, 1 for the title and three header rows, then reset to 0,
				' 0 before the data rows.
				ReportPrinter.ApplyFormatting(_document, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(597571), 0, _document) ' column one
				' Each header row fills four cells, one per table column. This first row leaves
				' the first and third cells empty.
				ReportPrinter.WriteCells("", 0, StringTable.GetString(804804), 0, "", 0, StringTable.GetString(800326), 0, _document)
				ReportPrinter.WriteCells(StringTable.GetString(348075), 0, StringTable.GetString(899391), 0, StringTable.GetString(799954), 0, StringTable.GetString(1164498), 0, _document)
				' The alpha string from the model is joined to a table string in the last header
				' cell.
				ReportPrinter.WriteCells(StringTable.GetString(437238), 0, StringTable.GetString(1164509), 0, StringTable.GetString(799963), 0, _model.AlphaAssumptionsStr & StringTable.GetString(898819), 0, _document)
				ReportPrinter.ApplyFormatting(_document, 0, 0)
			End With
			
			' Each row prints _statisticText, _probabilityText and _decisionIndex as they stand after the
			' call just above it, so each conversion must stay directly before its own row.
			ConvertStatValue(_model.SWilk, _model.SWilkProb, _statisticText, _probabilityText, _model.AlphaAssumptions, _decisionIndex, _model.Fmt(12), _model.Fmt(8))
			' Choose is 1-based: an _decisionIndex of 1 leaves the decision cell empty, 2 and 3 pick
			' the two strings, and any other value makes Choose return Nothing.
			ReportPrinter.WriteCells(StringTable.GetString(954717), 0, _statisticText, DoubleSpaced, _probabilityText, DoubleSpaced, VB.Choose(_decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)
			ConvertStatValue(_model.AD, _model.ADProb, _statisticText, _probabilityText, _model.AlphaAssumptions, _decisionIndex, _model.Fmt(12), _model.Fmt(8))
			ReportPrinter.WriteCells(StringTable.GetString(954742), 0, _statisticText, DoubleSpaced, _probabilityText, DoubleSpaced, VB.Choose(_decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)
			' The last three rows take their values and probabilities from _model.Ntd rather than
			' directly from _model.
			ConvertStatValue(_model.Ntd.Sb1z, _model.Ntd.Sb1Prob, _statisticText, _probabilityText, _model.AlphaAssumptions, _decisionIndex, _model.Fmt(12), _model.Fmt(8))
			ReportPrinter.WriteCells(StringTable.GetString(905965), 0, _statisticText, DoubleSpaced, _probabilityText, DoubleSpaced, VB.Choose(_decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)
			ConvertStatValue(_model.Ntd.B2z, _model.Ntd.B2prob, _statisticText, _probabilityText, _model.AlphaAssumptions, _decisionIndex, _model.Fmt(12), _model.Fmt(8))
			ReportPrinter.WriteCells(StringTable.GetString(906004), 0, _statisticText, DoubleSpaced, _probabilityText, DoubleSpaced, VB.Choose(_decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)
			ConvertStatValue(_model.Ntd.OmniK, _model.Ntd.OmniProb, _statisticText, _probabilityText, _model.AlphaAssumptions, _decisionIndex, _model.Fmt(12), _model.Fmt(8))
			ReportPrinter.WriteCells(StringTable.GetString(906043), 0, _statisticText, DoubleSpaced, _probabilityText, DoubleSpaced, VB.Choose(_decisionIndex, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)
			
			' Section breaks are written only after the fifth result row.
			ReportPrinter.WriteSectionBreaks(_document)
			
		End With
		
	End Sub
End Class
End Namespace
