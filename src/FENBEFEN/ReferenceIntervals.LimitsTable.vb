' Writes the title block, the section heading and the column header rows of a reference-interval
' limits table into the shared _report object. Type chooses the layout: 0 shows both limits in
' eight columns, while 1 and 2 show one limit in five columns. caseNumbers picks a phrase for the
' heading, and pageno picks between two wordings. The output width is set from _rowCount and
' _intervalCount before the title block is written. The code reads class fields such as _cells,
' _rulers, _factors, _mode2, _alphaValue and _betaValue, and leaves _footerText holding the
' heading text.
Option Strict Off
Option Explicit On

Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ReferenceIntervals
#Region "Dimensional Variables"
#End Region
	
#Region "Write Reference Intervals LogNormal or Maximum Likelihood"
	Private Sub BuildReport(ByVal Type As Integer, ByVal pageno As Integer, ByVal caseNumbers As Integer)
		Dim VHStr As String 'Header string
		Dim VLHStr As String
		Dim Xln1 As ReportTypes.RulerType
		Dim Xln2 As ReportTypes.RulerType
		Dim Xln3 As ReportTypes.RulerType
		Dim F As String
		' A caseNumbers value outside 0 to 2 leaves F as Nothing, and Nothing joins into the
		' heading as empty text.
		Select Case caseNumbers
			Case 0
				F = StringTable.GetString(1245144)
			Case 1
				F = StringTable.GetString(1245167)
			Case 2
				F = StringTable.GetString(1245196)
		End Select
		'Headers strings
		Select Case Type
			Case 0
				VHStr = StringTable.GetString(1204732)
				VLHStr = StringTable.GetString(1245211)
			Case 1
				VHStr = StringTable.GetString(416393)
				VLHStr = StringTable.GetString(1245230)
			Case 2
				VHStr = StringTable.GetString(416322)
				VLHStr = StringTable.GetString(1245230)
		End Select
		_report.Ptt.Title = _titles(1)
		' The variable line is added only when VarNo is positive, and it takes its text from the
		' first cell's Str1.
		If _valueInfo.VarNo > 0 Then
			_report.Ptt.Line2a = StringTable.GetString(569377)
			_report.Ptt.Line2b = _cells(1, 1).Str1
		End If
		_report.TitleRuler = _rulers(5)
		' Width is 8 plus extra columns. For example, 1 row and 4 intervals give 12, while 3 rows
		' and 2 intervals give 8 + 3 * (2 + 2) = 20.
		If _rowCount = 1 And _intervalCount = 1 Then
			ReportSettings.PageLayout.OutputWidth = 8
		ElseIf _rowCount = 1 And _intervalCount > 1 Then
			ReportSettings.PageLayout.OutputWidth = 8 + _intervalCount
		ElseIf _rowCount > 1 And _intervalCount = 1 Then
			ReportSettings.PageLayout.OutputWidth = 8 + _rowCount
		Else
			ReportSettings.PageLayout.OutputWidth = 8 + _rowCount * (_intervalCount + 2)
		End If
		ReportPrinter.WriteTitleBlock(_report)
		ReportPrinter.ApplyTabStops(_rulers(5), _report)
		_report.FirstSectionTitle = 1
		Dim VS As String = ""
		Dim Vstring As String
		' With fewer than two intervals, the first column header is fixed text. Otherwise it is
		' the formatted first factor, and VS gets a label only when there are also several rows;
		' in every other case it stays empty.
		If _intervalCount < 2 Then
			Vstring = StringTable.GetString(143841)
		Else
			If _rowCount > 1 Then
				VS = StringTable.GetString(1244763)
			End If
			Vstring = Trim(ColumnWriter.FormatFactor(_factors(1), _factorIndex, 0))
		End If
		_footerText = VHStr & _sourceName & StringTable.GetString(909678) & F & StringTable.GetString(1245243) & VLHStr
		' The first cell's Str2 is appended only for a single-row table.
		Select Case _rowCount
			Case 1
				If pageno = 0 Then
					_footerText = _footerText & StringTable.GetString(1242304) & _cells(1, 1).Str2
				Else
					_footerText = _footerText & StringTable.GetString(1242304) & _cells(1, 1).Str2
				End If
		End Select
		' Any nonzero _mode2 appends a page-dependent note, but only _mode2 = 1 also writes the
		' extra cell lines below.
		If _mode2 <> 0 Then
			If pageno = 0 Then
				_footerText = _footerText & StringTable.GetString(1245264)
			Else
				_footerText = _footerText & StringTable.GetString(1245307)
			End If
		End If
		ReportPrinter.ApplyFormatting(_report, 1, 1)
		ReportPrinter.WriteSectionTitle(_footerText, 0, _report)
		If _mode2 = 1 Then
			ReportPrinter.ApplyFormatting(_report, 0, 0)
			If pageno = 0 Then
				ReportPrinter.WriteCells(StringTable.GetString(1244823), 0, _dataSetName, 0, _report)
				ReportPrinter.WriteCells(StringTable.GetString(1244864), 0, _dataSetName, 0, _report)
			Else
				ReportPrinter.WriteCells(StringTable.GetString(1244823), 0, _dataSetName, 0, _report)
				ReportPrinter.WriteCells(StringTable.GetString(1245384), 0, StringTable.GetString(1245413), 0, _report)
			End If
			ReportPrinter.ApplyFormatting(_report, 1, 1)
		End If
		ReportPrinter.WriteBlankLine(_report)
		ReportPrinter.AddSectionEntry(111, 91, _sectionCount, _sectionLists)
		' The three rulers are built from nine-entry presets. Xln1 aligns the percentage line,
		' Xln2 the VbL line, and Xln3 the narrower column-name row.
		Dim Torule() As Double = {0, 0.5, 4.19, 2.7, 0.1, 0.1, 0.1, 0.1, 0.1}
		ReportPrinter.ApplyRulerPreset(0, Torule, Xln1)
		Dim Torule1() As Double = {0, 0.5, 4.18, 2.7, 0.1, 0.1, 0.1, 0.1, 0.1}
		ReportPrinter.ApplyRulerPreset(0, Torule1, Xln2)
		Dim Torule2() As Double = {0, 0.5, 1.6, 0.9, 0.85, 0.85, 1, 0.85, 0.85}
		ReportPrinter.ApplyRulerPreset(0, Torule2, Xln3)
		ReportPrinter.ApplyFormatting(_report, 1, 1)
		Dim VbL As String = StringTable.GetString(1245468) & _alphaText & StringTable.GetString(1245473)
		Select Case Type
			Case 0
				' The alpha and beta values are scaled by 100 before formatting, so 0.025 becomes
				' 2.5.
				Dim vlatex3 As String = StringTable.GetString(1245508) & ValueFormatter.FormatValue(_alphaValue * 100, _numberFormat2) & StringTable.GetString(1245515)
				Dim vlatex4 As String = StringTable.GetString(1245508) & ValueFormatter.FormatValue(_betaValue * 100, _numberFormat2) & StringTable.GetString(1245568)
				ReportPrinter.ApplyTabStops(Xln1, _report)
				ReportPrinter.WriteCells("", 0, vlatex3, 0, vlatex4, 0, _report)
				ReportPrinter.ApplyTabStops(Xln2, _report)
				ReportPrinter.WriteCells(VS, 0, VbL, 0, VbL, 0, _report)
				ReportPrinter.ApplyTabStops(Xln3, _report)
				' Vstring is followed by seven labels, with the same three labels repeated once
				' for each limit.
				ReportPrinter.WriteRow(Vstring, 0, StringTable.GetString(623777), 0, StringTable.GetString(340963), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, StringTable.GetString(340963), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _report)
			' Case 1 shows only the beta-based limit, and case 2 shows only the alpha-based one.
			Case 1
				Dim vlatex3 As String = StringTable.GetString(1245508) & ValueFormatter.FormatValue(_betaValue * 100, _numberFormat2) & StringTable.GetString(1245621)
				ReportPrinter.ApplyTabStops(Xln1, _report)
				ReportPrinter.WriteCells("", 0, vlatex3, 0, _report)
				ReportPrinter.ApplyTabStops(Xln2, _report)
				ReportPrinter.WriteCells(VS, 0, VbL, 0, _report)
				ReportPrinter.ApplyTabStops(Xln3, _report)
				ReportPrinter.WriteRow(Vstring, 0, StringTable.GetString(623777), 0, StringTable.GetString(340963), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _report)
			Case 2
				Dim vlatex3 As String = StringTable.GetString(1245508) & ValueFormatter.FormatValue(_alphaValue * 100, _numberFormat2) & StringTable.GetString(1245674)
				ReportPrinter.ApplyTabStops(Xln1, _report)
				ReportPrinter.WriteCells("", 0, vlatex3, 0, _report)
				ReportPrinter.ApplyTabStops(Xln2, _report)
				ReportPrinter.WriteCells(VS, 0, VbL, 0, _report)
				ReportPrinter.ApplyTabStops(Xln3, _report)
				ReportPrinter.WriteRow(Vstring, 0, StringTable.GetString(623777), 0, StringTable.GetString(340963), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _report)
		End Select
		' Formatting is set back to (0, 0) so that the writes after this header start unformatted.
		ReportPrinter.ApplyFormatting(_report, 0, 0)
	End Sub
#End Region
End Class
End Namespace
