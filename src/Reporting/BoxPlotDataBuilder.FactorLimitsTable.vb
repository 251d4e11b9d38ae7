' Writes a paged table of rows for each section and each level of its factor. Each row holds a
' label, a mean, a standard error and the lower and upper limits from the row's StdDev. The output
' width is sized first from the total row count. A header block is written again whenever
' _linesOnPage is zero, which happens at the start or near the page limit. The method reads
' class-wide state (_sections2, _lastSectionIndex, _options, _document, _rulers, _reportKind) and
' ends with an optional footnote, WriteModeLines and section breaks.
Namespace Reporting
Partial Friend NotInheritable Class BoxPlotDataBuilder

	Private Sub WriteFactorLimitsTable()
		' Nothing is written and the width stays unchanged when the first section has no levels or
		' TRep is zero.
		If _sections2(0).MCnt = 0 Then Exit Sub
		If _sections2(0).TRep = 0 Then Exit Sub
		Dim Repeats, NumRws As Integer
		Dim RTtl As String
		Dim i, j, k As Integer
		Dim BarChts As Boolean
		Dim x As ReportTypes.RulerType
		'compute space needed for rows
		For i = 0 To _lastSectionIndex
			For j = 1 To _sections2(i).MCnt
				' Each level adds 2 plus 1.5 per row, and CInt rounds the running sum with
				' banker's rounding; for example, from 0 with 3 rows, CInt(6.5) gives 6.
				NumRws = CInt(NumRws + (2.0 + _sections2(i).MLev(j).NumTRows * 1.5))
			Next j
		Next i
		'add in spacing for header levels
		If _lastSectionIndex > 0 Then NumRws += (3 * (_lastSectionIndex + 1)) - 1
		' The width starts at 9 plus the row estimate, then grows by 1 for NumNXVars, by 5 for
		' FixedX and by 2 for a non-Standard adjustment.
		ReportSettings.PageLayout.OutputWidth = 9 + NumRws
		If _options.NumNXVars > 0 Then ReportSettings.PageLayout.OutputWidth += 1
		If _sections2(0).FixedX Then ReportSettings.PageLayout.OutputWidth += 5
		_linesOnPage = 0
		_document.FirstSectionTitle = 1
		With _panel
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(901057))
			RTtl = ""
			If _sections2(0).TRepFact <> CategoryModels.AdjustmentMethod.Standard Then
				ReportSettings.PageLayout.OutputWidth += 2
				RTtl = StringTable.GetString(193246)
			End If
			For k = 0 To _lastSectionIndex
				BarChts = _lastSectionIndex > 0
				For i = 1 To _sections2(k).MCnt
					With _sections2(k).MLev(i)
						For j = 1 To .NumTRows
							' Once CurrentPage plus 3 reaches PageLimit, the counter resets so the
							' header block is written again before this row.
							If (ReportSettings.PageLayout.CurrentPage + 3) >= ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
							If _linesOnPage = 0 Then
								_document.TitleRuler = _rulers(2)
								ReportPrinter.WriteTitleBlock(_document)
								ReportPrinter.ApplyTabStops(_rulers(1), _document)
								ReportPrinter.ApplyFormatting(_document, 1, 1)
								ReportPrinter.WriteSectionHeader(StringTable.GetString(901237), "", 0, _document)
								ReportPrinter.ApplyFormatting(_document, 0, 0)
								ReportPrinter.WriteCells(StringTable.GetString(899843), 0, .TRows(j).Mean.DenDF, 0, _document)
								WriteGroupHeader()
								If _reportKind <> 430 Then _
								ReportPrinter.WriteCells(StringTable.GetString(900294), 0, _sections2(k).FacName, 0, _document)
								If _reportKind = 428 Or _reportKind = 429 Then
									' Repeats is set only for kinds 428 and 429 and is kept for
									' the footnote below; otherwise it stays 0.
									Repeats = .NumTRows
									ReportPrinter.WriteCells(StringTable.GetString(900404), 0, Repeats, 0, _document)
								End If
								ReportPrinter.WriteBlankLine(_document)
								' Tab stops for the five-column table are built into x and then
								' applied.
								ReportPrinter.SetRulerSevenTabStops(x, 7, 0.5, 2.8, 3.8, 5.0, 6.2, 6.6, 7.3, 7.5, 0, 1, 1, 1, 1, 1, 1, 0)
								ReportPrinter.ApplyTabStops(x, _document)
								ReportPrinter.ApplyFormatting(_document, 1, 0)
								ReportPrinter.WriteRow("", 0, StringTable.GetString(900449), 0, "", 0, _
								StringTable.GetString(416322) & (_options.ConfLevelStr & StringTable.GetString(29085)), 0, _
								StringTable.GetString(416393) & (_options.ConfLevelStr & StringTable.GetString(29085)), 0, _document)
								ReportPrinter.WriteRow("", 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, StringTable.GetString(901403), 0, StringTable.GetString(901403), 0, _document)
								' RTtl is empty for the Standard method, so the limit headings get
								' a suffix only when the table is adjusted.
								ReportPrinter.WriteRow(StringTable.GetString(690126), 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, StringTable.GetString(847078) & RTtl, 0, StringTable.GetString(847078) & RTtl, 0, _document)
								ReportPrinter.ApplyFormatting(_document, 0, 0)
								' Resetting BarChts after a header makes the section caption
								' repeat under every reprinted header.
								BarChts = _lastSectionIndex > 0
							End If
							' The level caption is written at the first row of each level and
							' again after every header.
							If j = 1 Or _linesOnPage = 0 Then
								ReportPrinter.WriteBlankLine(_document)
								ReportPrinter.ApplyFormatting(_document, 1, 0)
								If BarChts Then
									ReportPrinter.WriteCells(FormatRowText(k, 0), 0, _document)
									ReportPrinter.WriteBlankLine(_document)
									BarChts = False
								End If
								If _reportKind = 427 Then
									ReportPrinter.WriteCells(.FacName & StringTable.GetString(900542) & _
									CStr(.NumTRows) & StringTable.GetString(900551) & _
									If(.NumTRows > 1, StringTable.GetString(900574), StringTable.GetString(327220)), 0, _document)
								Else
									ReportPrinter.WriteCells(.FacName, 0, _document)
								End If
								ReportPrinter.ApplyFormatting(_document, 0, 0)
							End If
							_linesOnPage += 1
							' ReDim allocates indexes 0 to 5, but only 1 to 5 are filled and
							' passed as the five cells.
							ReDim _rowValues(5)
							_rowValues(1) = .TRows(j).Mean.Label
							_rowValues(2) = ValueFormatter.FormatValue(.TRows(j).Mean.Mean, _options.Fmt(5))
							_rowValues(3) = ValueFormatter.FormatValue(.TRows(j).Mean.SE, _options.Fmt(11))
							_rowValues(4) = ValueFormatter.FormatValue(.TRows(j).StdDev.LCL, _options.Fmt(5))
							_rowValues(5) = ValueFormatter.FormatValue(.TRows(j).StdDev.UCL, _options.Fmt(5))
							ReportPrinter.WriteCellRow(5, _options.SkipChars, _rowValues, _rowCounter, _document)
						Next j
					End With
					' A blank line separates levels in every section except the last.
					If _lastSectionIndex > 0 And k < _lastSectionIndex Then ReportPrinter.WriteBlankLine(_document)
				Next i
			Next k
			If _sections2(0).TRepFact <> CategoryModels.AdjustmentMethod.Standard Then
				ReportPrinter.WriteBlankLine(_document)
				If _reportKind = 427 Then
					ReportPrinter.WriteCells(StringTable.GetString(901428) & _
					_sections2(0).FacName & StringTable.GetString(557114), 0, _document)
				Else
					' Repeats holds the row count captured the last time a header was written for
					' kinds 428 or 429.
					ReportPrinter.WriteCells(StringTable.GetString(901616) & _
					CStr(Repeats) & _
					StringTable.GetString(900895) & _
					_sections2(0).FacName & StringTable.GetString(557114), 0, _document)
				End If
			End If
			WriteModeLines()
			ReportPrinter.WriteSectionBreaks(_document)
		End With
	End Sub

End Class
End Namespace
