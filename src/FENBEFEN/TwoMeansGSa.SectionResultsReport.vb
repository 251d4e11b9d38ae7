' Writes one look's information table into the shared report. It emits a title block, a ruler
' layout, summary lines and three header rows, then one row per section with information
' fractions, expected and actual information, and two counts. It reads class state (_report,
' _rulers, _looks, _sectionCount2 and the format fields), which must be filled before the call.
' Headers are written again whenever the page limit is reached.
Option Strict Off
Option Explicit On

Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa
	
	''' <summary>
	''' rowsWritten is passed back to the caller as the number of rows written since the last header
	''' block, because it is reset to zero at the page limit.
	''' </summary>
	Private Sub WriteInformationTable(ByVal lookIndex As Integer, ByRef rowsWritten As Integer)
		Dim i, j As Integer
		Dim titlesWritten As Integer
		Dim ruler As ReportTypes.RulerType
		Dim weights() As Double
		Dim labels() As String
		Dim headerRow1() As String
		Dim headerRow2() As String
		Dim headerRow3() As String
		Dim colWidth, valueWidth As Double
		Dim narrowWidth, expected As Double
		
		titlesWritten = 0
		rowsWritten = 0
		
		_report.FirstSectionTitle = 1
		ReportSettings.PageLayout.PageBreakFlag = -1
		
		For i = 1 To _sectionCount2
			If ((rowsWritten = 0) Or (titlesWritten = 0)) Then
				titlesWritten = 1
				
				'Main Report Titles
				_report.TitleRuler = _rulers(1)
				ReportPrinter.WriteTitleBlock(_report)
				colWidth = 1
				valueWidth = 1
				narrowWidth = 0.65
				' There are ten ruler weights: index 0 is zero and indices 8 and 9 are narrow
				' (0.65). ApplyRulerPreset fills ruler from them, and ApplyTabStops then puts that
				' ruler on the report.
				ReDim weights(9)
				weights(0) = 0
				weights(1) = 0.5
				weights(2) = 1.3
				weights(3) = colWidth
				weights(4) = colWidth
				weights(5) = colWidth
				weights(6) = colWidth
				weights(7) = colWidth
				weights(8) = narrowWidth
				weights(9) = narrowWidth
				ReportPrinter.ApplyRulerPreset(0, weights, ruler)
				ReportPrinter.ApplyTabStops(ruler, _report)
				'Write Report Titles Here
				
				
				ReportPrinter.ApplyFormatting(_report, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1324532) & _looks(lookIndex).InfoTitle, 0, _report)
				
				ReportPrinter.ApplyFormatting(_report, 0, 0)
				ReportPrinter.WriteCells(StringTable.GetString(1321596) & ValueFormatter.FormatValue(_looks(lookIndex).InfoValMax, _valueFormat), 0, _report)
				' The hypothesis text comes from look 0, whatever lookIndex is.
				ReportPrinter.WriteCells(StringTable.GetString(1321639) & _looks(0).AltHypoStr, 0, _report)
				ReportPrinter.WriteCells(StringTable.GetString(1322668) & ValueFormatter.FormatValue(_alphaLevel, _spentFormat), 0, _report)

				ReportPrinter.ApplyFormatting(_report, 1, 1)
				' ReDim without Preserve allocates a fresh array, so the headerRow variables keep
				' their own labels when labels is refilled. Only indices 0–6 of each header array
				' are printed.
				ReDim labels(8)
				labels(0) = StringTable.GetString(553478)
				labels(1) = StringTable.GetString(1324589)
				labels(2) = StringTable.GetString(1331051)
				labels(3) = StringTable.GetString(340985)
				labels(4) = StringTable.GetString(340985)
				labels(5) = StringTable.GetString(119935)
				labels(6) = StringTable.GetString(119935)
				labels(7) = StringTable.GetString(119935)
				labels(8) = StringTable.GetString(119935)
				headerRow1 = labels
				ReDim labels(8)
				labels(0) = StringTable.GetString(553478)
				labels(1) = StringTable.GetString(191267)
				labels(2) = StringTable.GetString(191267)
				labels(3) = StringTable.GetString(1324589)
				labels(4) = StringTable.GetString(1331051)
				labels(5) = StringTable.GetString(119935)
				labels(6) = StringTable.GetString(119935)
				labels(7) = StringTable.GetString(119935)
				labels(8) = StringTable.GetString(119935)
				headerRow2 = labels
				ReDim labels(8)
				labels(0) = StringTable.GetString(191256)
				labels(1) = StringTable.GetString(1324249)
				labels(2) = StringTable.GetString(1324249)
				labels(3) = StringTable.GetString(191267)
				labels(4) = StringTable.GetString(191267)
				labels(5) = StringTable.GetString(1236333)
				labels(6) = StringTable.GetString(1236338)
				labels(7) = StringTable.GetString(119935)
				labels(8) = StringTable.GetString(119935)
				headerRow3 = labels
				ReportPrinter.WriteBlankLine(_report)
				ReportPrinter.WriteRow(headerRow1(0), 0, headerRow1(1), 0, headerRow1(2), 0, headerRow1(3), 0, headerRow1(4), 0, headerRow1(5), 0, headerRow1(6), 0, _report)
				ReportPrinter.WriteRow(headerRow2(0), 0, headerRow2(1), 0, headerRow2(2), 0, headerRow2(3), 0, headerRow2(4), 0, headerRow2(5), 0, headerRow2(6), 0, _report)
				ReportPrinter.WriteRow(headerRow3(0), 0, headerRow3(1), 0, headerRow3(2), 0, headerRow3(3), 0, headerRow3(4), 0, headerRow3(5), 0, headerRow3(6), 0, _report)
				ReportPrinter.ApplyFormatting(_report, 0, 0)
			End If
			 
			' The array is reallocated for every row, so cells skipped below print as empty rather
			' than as the previous row's values. Filling starts at index 1.
			ReDim _rowValues(10)
			j = 0
			
			With _looks(lookIndex)
				j = j + 1
				_rowValues(j) = i.ToString
				j = j + 1
				' Column 2 always uses look 0's fractions, while column 3 uses the selected look.
				_rowValues(j) = ValueFormatter.FormatValue(_looks(0).InfoPropsAct(i), _infoFractionFormat)
				' Sections after lookIndex have no actual values for this look. j is still
				' advanced, so later columns keep their positions.
				If i <= lookIndex Then
					j = j + 1
					_rowValues(j) = ValueFormatter.FormatValue(.InfoPropsAct(i), _infoFractionFormat)
				Else
					j = j + 1
				End If
				
				' This sentinel is formatted when InfoValMax is not positive or the look-0
				' fraction is negative. For example, InfoValMax 200 with fraction 0.25 gives an
				' expected value of 50.
				expected = -1.7E+308
				If _looks(lookIndex).InfoValMax > 0 And _looks(0).InfoPropsAct(i) >= 0 Then
					expected = _looks(0).InfoPropsAct(i) * _looks(lookIndex).InfoValMax
				End If
				
				j = j + 1
				_rowValues(j) = ValueFormatter.FormatValue(expected, _valueFormat)
				If i <= lookIndex Then
					j = j + 1
					_rowValues(j) = ValueFormatter.FormatValue(.InfoVal(i), _valueFormat)
				Else
					j = j + 1
				End If
				
				j = j + 1
				_rowValues(j) = ValueFormatter.FormatValue(.N1(i), _countFormat)
				j = j + 1
				_rowValues(j) = ValueFormatter.FormatValue(.N2(i), _countFormat)
			End With
			
			rowsWritten = rowsWritten + 1
			
			ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
			' Reaching the page limit resets the row count, which forces the header block before
			' the next section row.
			If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then
				rowsWritten = 0
			End If
		Next
		
		'Table End
		ReportPrinter.WriteSectionBreaks(_report)
		
	End Sub
	
End Class
End Namespace
