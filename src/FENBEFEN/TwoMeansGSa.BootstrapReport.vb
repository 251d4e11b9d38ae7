' Writes the bootstrap part of a two-means report from the bootstrap results of the current look,
' _looks(_currentIndex).T(0).Boot. BuildReport prints a title block and column headers, then three
' detail tables in order: difference, first mean, second mean. Before the next table it starts a
' new page, with the headers repeated, when the table might not fit. It ends with a
' confidence-limit line and, optionally, a picture section of histograms. LoadPageDetails fills
' _sectionBuffer and _sectionCount for that section, so BuildReport must size the buffer before
' calling it and read the count after it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.PowerPacks
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model
Imports TXTextControl

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa
	
	''' <summary>
	''' Resets _sectionCount to zero so each call starts a fresh set. When Boot.Active is zero
	''' nothing is added, the count stays zero, and BuildReport then skips the picture section.
	''' </summary>
	Private Sub LoadPageDetails()
		_sectionCount = 0
		
		' Every histogram here uses the same bin settings from _chartElements(44) and (45) and the
		' same Nb. They differ only in the data series (Diff, M1, M2) and the caption, and this
		' call order fixes their order in the section.
		If _looks(_currentIndex).T(0).Boot.Active <> 0 Then
			Reporting.PlotRenderer.CreateHistogram("", _chartElements(44).ParagraphValues(0), CInt(_chartElements(45).ParagraphValues(0)), _chartElements(44).ItemIndex, _sectionCount, _sectionBuffer, _looks(_currentIndex).T(0).Boot.Nb, _looks(_currentIndex).T(0).Boot.T2B.Diff.X, Reporting.StringTable.GetString(39112), Reporting.StringTable.GetString(1121316), _panel)
			Reporting.PlotRenderer.CreateHistogram("", _chartElements(44).ParagraphValues(0), CInt(_chartElements(45).ParagraphValues(0)), _chartElements(44).ItemIndex, _sectionCount, _sectionBuffer, _looks(_currentIndex).T(0).Boot.Nb, _looks(_currentIndex).T(0).Boot.T2B.M1.X, Reporting.StringTable.GetString(39112), Reporting.StringTable.GetString(1315939), _panel)
			Reporting.PlotRenderer.CreateHistogram("", _chartElements(44).ParagraphValues(0), CInt(_chartElements(45).ParagraphValues(0)), _chartElements(44).ItemIndex, _sectionCount, _sectionBuffer, _looks(_currentIndex).T(0).Boot.Nb, _looks(_currentIndex).T(0).Boot.T2B.M2.X, Reporting.StringTable.GetString(39112), Reporting.StringTable.GetString(1315994), _panel)
		End If
	End Sub
	
	Private Sub BuildReport()
		Dim C As String
		
		' Uses at least six alpha rows for layout even when fewer alphas exist: NAlphas 3 gives 6,
		' NAlphas 8 gives 8. The value also serves as the row estimate in the page-break checks
		' below.
		If _looks(_currentIndex).T(0).Boot.NAlphas < 6 Then
			_alphaCount = 6
		Else
			_alphaCount = _looks(_currentIndex).T(0).Boot.NAlphas
		End If
		' Width grows four units per alpha row plus four: _alphaCount 6 gives 28, and 8 gives 36.
		Reporting.ReportSettings.PageLayout.OutputWidth = 4 + _alphaCount * 4
		Reporting.ReportPrinter.AddSectionEntry(57, 57, SectionIndex, _sectionLists)
		
		' The title ruler is set before the title block is written, and the same sequence opens
		' each continuation page below.
		_report.TitleRuler = _rulers(6)
		Reporting.ProgressReporter.DoEvents()
		Reporting.ReportPrinter.WriteTitleBlock(_report)
		Reporting.ReportPrinter.ApplyTabStops(_rulers(1), _report)
		Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
		' Set before WriteSectionTitle so the first title of this section is flagged.
		_report.FirstSectionTitle = 1
		Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(584940), 0, _report)
		Reporting.ReportPrinter.WriteBlankLine(_report)
		Reporting.ReportPrinter.ApplyTabStops(_rulers(12), _report)
		' The column headers are written as a row of four cells followed by a row of five cells.
		' The identical pair is rewritten on every continuation page.
		Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(929116), 0, Reporting.StringTable.GetString(929187), 0, Reporting.StringTable.GetString(929212), 0, Reporting.StringTable.GetString(929305), 0, _report)
		Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(796405), 0, Reporting.StringTable.GetString(811864), 0, Reporting.StringTable.GetString(929338), 0, Reporting.StringTable.GetString(84070), 0, Reporting.StringTable.GetString(84133), 0, _report)
		Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
		
		' The label and caption are set once and shared by all three detail tables. Only C, the
		' table name, changes between them.
		_firstLabel = Reporting.StringTable.GetString(562005)
		_caption = Reporting.StringTable.GetString(561996)
		C = Reporting.StringTable.GetString(808044)
		Reporting.HypothesisTests.WriteDetailTable(C, _firstLabel, _caption, _looks(_currentIndex).T(0).Boot.T2B.Diff, _looks(_currentIndex).T(0).Boot.NAlphas, _looks(_currentIndex).T(0).Boot.Alpha, _resultCode, _report)
		
		' Starts a new page when the next table may not fit. With CurrentPage 50, _alphaCount 6
		' and PageLimit 55, 56 exceeds 55, so the title block, a continuation line and the headers
		' are written first. Because _alphaCount is never below 6, at least six rows are reserved
		' even when NAlphas is smaller.
		If Reporting.ReportSettings.PageLayout.CurrentPage + _alphaCount > Reporting.ReportSettings.PageLayout.PageLimit Then
			_report.TitleRuler = _rulers(6)
			Reporting.ProgressReporter.DoEvents()
			Reporting.ReportPrinter.WriteTitleBlock(_report)
			Reporting.ReportPrinter.ApplyTabStops(_rulers(1), _report)
			Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
			Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(858569), 0, _report)
			Reporting.ReportPrinter.WriteBlankLine(_report)
			Reporting.ReportPrinter.ApplyTabStops(_rulers(12), _report)
			Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(929116), 0, Reporting.StringTable.GetString(929187), 0, Reporting.StringTable.GetString(929212), 0, Reporting.StringTable.GetString(929305), 0, _report)
			Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(796405), 0, Reporting.StringTable.GetString(811864), 0, Reporting.StringTable.GetString(929338), 0, Reporting.StringTable.GetString(84070), 0, Reporting.StringTable.GetString(84133), 0, _report)
			Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
		End If
		
		C = Reporting.StringTable.GetString(1316049)
		Reporting.HypothesisTests.WriteDetailTable(C, _firstLabel, _caption, _looks(_currentIndex).T(0).Boot.T2B.M1, _looks(_currentIndex).T(0).Boot.NAlphas, _looks(_currentIndex).T(0).Boot.Alpha, _resultCode, _report)
		
		' Same page-break test and continuation layout, run before the second-mean table.
		If Reporting.ReportSettings.PageLayout.CurrentPage + _alphaCount > Reporting.ReportSettings.PageLayout.PageLimit Then
			_report.TitleRuler = _rulers(6)
			Reporting.ProgressReporter.DoEvents()
			Reporting.ReportPrinter.WriteTitleBlock(_report)
			Reporting.ReportPrinter.ApplyTabStops(_rulers(1), _report)
			Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
			Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(858569), 0, _report)
			Reporting.ReportPrinter.WriteBlankLine(_report)
			Reporting.ReportPrinter.ApplyTabStops(_rulers(12), _report)
			Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(929116), 0, Reporting.StringTable.GetString(929187), 0, Reporting.StringTable.GetString(929212), 0, Reporting.StringTable.GetString(929305), 0, _report)
			Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(796405), 0, Reporting.StringTable.GetString(811864), 0, Reporting.StringTable.GetString(929338), 0, Reporting.StringTable.GetString(84070), 0, Reporting.StringTable.GetString(84133), 0, _report)
			Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
		End If
		
		C = Reporting.StringTable.GetString(1316062)
		Reporting.HypothesisTests.WriteDetailTable(C, _firstLabel, _caption, _looks(_currentIndex).T(0).Boot.T2B.M2, _looks(_currentIndex).T(0).Boot.NAlphas, _looks(_currentIndex).T(0).Boot.Alpha, _resultCode, _report)
		' The test is repeated after the last table, so the closing confidence-limit line may also
		' begin on a new page.
		If Reporting.ReportSettings.PageLayout.CurrentPage + _alphaCount > Reporting.ReportSettings.PageLayout.PageLimit Then
			_report.TitleRuler = _rulers(6)
			Reporting.ProgressReporter.DoEvents()
			Reporting.ReportPrinter.WriteTitleBlock(_report)
			Reporting.ReportPrinter.ApplyTabStops(_rulers(1), _report)
			Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
			Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(858569), 0, _report)
			Reporting.ReportPrinter.WriteBlankLine(_report)
			Reporting.ReportPrinter.ApplyTabStops(_rulers(12), _report)
			Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(929116), 0, Reporting.StringTable.GetString(929187), 0, Reporting.StringTable.GetString(929212), 0, Reporting.StringTable.GetString(929305), 0, _report)
			Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(796405), 0, Reporting.StringTable.GetString(811864), 0, Reporting.StringTable.GetString(929338), 0, Reporting.StringTable.GetString(84070), 0, Reporting.StringTable.GetString(84133), 0, _report)
			Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
		End If
		
		Reporting.ReportPrinter.WriteBlankLine(_report)
		
		' A CL_Type of 0 selects one label, and any other value selects the other.
		If _looks(_currentIndex).T(0).Boot.CL_Type = 0 Then
			_clTypeLabel = Reporting.StringTable.GetString(147311)
		Else
			_clTypeLabel = Reporting.StringTable.GetString(928832)
		End If
		' The line joins fixed text, the chosen label and Nb, the bootstrap sample count also
		' given to the histograms. Both shared fields are emptied once the line is written.
		_headerText = Reporting.StringTable.GetString(1316075) & _clTypeLabel & Reporting.StringTable.GetString(928943) & CStr(_looks(_currentIndex).T(0).Boot.Nb) & Reporting.StringTable.GetString(198807)
		Reporting.ReportPrinter.WriteCells(_headerText, 0, _report)
		_headerText = ""
		_clTypeLabel = ""
		
		Reporting.ReportPrinter.WriteBlankLine(_report)
		Reporting.ReportPrinter.WriteBlankLine(_report)
		
		' The histogram section is produced only when _offsetX is nonzero. The ReDim discards any
		' previous buffer contents and leaves five slots (0 to 4), which covers the three
		' histograms LoadPageDetails can add.
		If _offsetX <> 0 Then
			ReDim _sectionBuffer(4)
			
			LoadPageDetails()
			
			' WritePictureSection runs only when at least one histogram was added, so an empty section
			' is never emitted.
			If _sectionCount > 0 Then
				' Both report flags are set immediately before WritePictureSection, which receives
				' the count, buffer and shared layout arrays.
				_report.PictureSizeFlag = 0
				_report.FirstSectionTitle = 1
				Reporting.ReportPrinter.WritePictureSection(_sectionCount, Reporting.StringTable.GetString(651719), 58, 58, 6, _sectionBuffer, SectionIndex, _columnNames, _rulers, _sectionLists, _report)
			End If
		End If
	End Sub

End Class
End Namespace
