' Writes a table with one row per case from 1 to MC into the shared document, holding the label,
' N, formatted mean, a deviation value, minimum and maximum. The output width, section entry and
' column ruler are set before the loop. Title and column-head rows are rewritten whenever
' _linesOnPage is False, which is at the start and after each page break.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class BoxPlotDataBuilder
	
	Private Sub FillReport()
		
		Dim AlignV() As Integer
		Dim PctV() As Double
		Dim colRuler As ReportTypes.RulerType
		Dim linew As Integer
		
		With _panel
			
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(713006))
			
			'~~> SETS LINE WIDTH BASED ON CONTENTS OF FIRST COL...
			linew = RegressionSolver.GetCount(_options.MC, 1, _options.Mdl.XLab, _options.SkipChars)
			' A first-column count of 12 gives a width of 19.
			ReportSettings.PageLayout.OutputWidth = 7 + linew
			
			ReportPrinter.AddSectionEntry(144, 6, SectionCount, _sections)
			
			_linesOnPage = False
			'~~~ SET TITLE ROW 1 ATTRIBUTES ~~~
			_document.FirstSectionTitle = 1
			AlignV = New Int32() {0, _options.FmtV(0), _options.FmtV(0), _options.FmtV(5), _options.FmtV(9), _options.FmtV(0), _options.FmtV(0), _options.FmtV(0), _options.FmtV(0)}
			' Each width fraction pairs with the AlignV entry at the same index when the ruler is
			' built.
			PctV = New Double() {0, 0.5, 2, 1.1, 1.1, 1.1, 1.1, 0.9, 0.7}
			ReportPrinter.BuildRulerFromSpacing(colRuler, _rowCounter, PctV, AlignV)
			
			For CurrentCase = 1 To _options.MC
				
				' Without Preserve each case gets a fresh array, and index 0 stays unset.
				ReDim _rowValues(6)
				
				If (_linesOnPage = False) Then
					
					'Row titles
					_document.TitleRuler = _rulers(2)
					ReportPrinter.WriteTitleBlock(_document)
					ReportPrinter.ApplyTabStops(_rulers(1), _document)
					ReportPrinter.ApplyFormatting(_document, 1, 1)
					ReportPrinter.WriteSectionTitle(StringTable.GetString(201097), 0, _document)
					ReportPrinter.WriteBlankLine(_document)
					
					'Add column heads
					ReportPrinter.ApplyTabStops(colRuler, _document)
					ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, _document)
					ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(811639), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, _document)
					
					ReportPrinter.ApplyFormatting(_document, 0, 0)
					
				End If
				
				_rowValues(1) = _options.Mdl.XLab(CurrentCase)
				_rowValues(2) = _options.N
				_rowValues(3) = ValueFormatter.FormatValue(_options.Mat.Mean(CurrentCase), _options.Fmt(5))
				EndIndex = _options.IR(CurrentCase, CurrentCase)
				ColumnCount = _options.IC(CurrentCase, CurrentCase)
				' The deviation is the square root of AX over N minus 1, so AX of 18 with N of 10
				' gives about 1.414. A non-positive AX, or N of 1 or less, stores -1.7E+308
				' instead, which also keeps the division away from zero.
				If ((_options.Mat.AX(EndIndex, ColumnCount)) > 0 And _options.N > 1) Then
					_rowValues(4) = ValueFormatter.FormatValue((Math.Sqrt(Math.Abs(_options.Mat.AX(EndIndex, ColumnCount) / (_options.N - 1)))), _options.Fmt(9))
				Else
					_rowValues(4) = -1.7E+308
				End If
				
				_rowValues(5) = _options.Mat.MinHold(CurrentCase)
				_rowValues(6) = _options.Mat.MaxHold(CurrentCase)
				
				'Add row
				ReportPrinter.WriteCellRow(6, _options.SkipChars, _rowValues, _rowCounter, _document)
				
				' Adding 1 leaves this non-False, so the heads are skipped until a page break
				' resets it.
				_linesOnPage = _linesOnPage + 1
				
				'If page is full and more rows remain, start new page, reset counter...
				If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And CurrentCase < _options.MC) Then
					' The reset happens only while cases remain, so the next row's page gets its
					' own title and heads.
					_linesOnPage = False
					ReportPrinter.InsertPageBreakIfNeeded(_document)
				End If
				
			Next CurrentCase
			
			Call ReportPrinter.WriteSectionBreaks(_document)
		End With
	End Sub
End Class
End Namespace
