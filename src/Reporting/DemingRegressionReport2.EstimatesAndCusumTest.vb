' Writes two per-group sections of a regression text report: a table of the two coefficients with
' their lower and upper confidence limits, and a cusum test table with its statistic, z value,
' probability, decision and a closing sentence. Both methods follow the same order: set the output
' width, write the title block using _rulers(1), then write a section title. They then replace the
' tab stops with a ruler built from a ten-value preset before writing cells. They share
' _textDocument, _rulers, _regression and _numberFormat with the rest of the class, and d selects
' the group in _regression.Group and GroupingLabels.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport2
	
	Private Sub WriteRegressionEstimates(ByVal d As Integer)
		
		Dim NRows As Integer
		Dim TxtRuler As ReportTypes.RulerType
		Dim Values() As Double
		Dim s As String
		Dim s2 As String
		
		' RptText is sized 0..NRows by 0..3, and row 0 and column 0 stay unused, so rows 1 to 3
		' hold coefficient, lower limit and upper limit; the output width becomes 3 + 5 = 8.
		NRows = 3
		ReportSettings.PageLayout.OutputWidth = NRows + 5
		
		_textDocument.TitleRuler = _rulers(1)
		ReportPrinter.WriteTitleBlock(_textDocument)
		ReportPrinter.ApplyTabStops(_rulers(1), _textDocument)
		ReportPrinter.ApplyFormatting(_textDocument, 1, 1)
		_textDocument.FirstSectionTitle = 1
		s = StringTable.GetString(609790)
		' The grouping column and label are appended only when there are two or more grouping
		' levels; otherwise the title is the plain string.
		If Not (_regression.NumGroupingLevels > 1) Then
			s2 = ""
		Else
			s2 = StringTable.GetString(920663) & _groupColumnName & StringTable.GetString(567839) & ValueFormatter.FormatLabel(_regression.GroupingLabels(d), False)
		End If
		
		ReportPrinter.WriteSectionTitle(s & s2, 0, _textDocument)
		ReportPrinter.WriteBlankLine(_textDocument)
		
		' ApplyRulerPreset fills TxtRuler from these ten widths, and the table then uses its tab
		' stops instead of those from _rulers(1).
		ReDim Values(9)
		Values(0) = 0
		Values(1) = 0.50#
		Values(2) = 2.2#
		Values(3) = 1.5#
		Values(4) = 1.4#
		Values(5) = 0.9#
		Values(6) = 1#
		Values(7) = 1#
		Values(8) = 0.4#
		Values(9) = 0.2#
		
		ReportPrinter.ApplyRulerPreset(1, Values, TxtRuler)
		ReportPrinter.ApplyTabStops(TxtRuler, _textDocument)

		
		ReportPrinter.WriteCells(StringTable.GetString(893770), 0, StringTable.GetString(387269), 0, StringTable.GetString(953647), 0, _textDocument)
		ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(924447), 0, StringTable.GetString(1178344), 0, _textDocument)
		ReportPrinter.ApplyFormatting(_textDocument, 0, 0)
		
		Dim RptText(NRows, 3) As String
		
		With _regression.Group(d)
			Dim Beta1LCL, Beta1UCL, Beta2LCL, Beta2UCL As Double
			Dim I As Integer
			
			I = 1
			
			RptText(I, 1) = StringTable.GetString(1178349)
			RptText(I, 2) = ValueFormatter.FormatValue(.Beta(0), _numberFormat.Beta)
			RptText(I, 3) = ValueFormatter.FormatValue(.Beta(1), _numberFormat.Beta)
			
			' The two limits may arrive in either order, so each pair is sorted before display;
			' for example BetaLCL(0) = 2.5 and BetaUCL(0) = 1.1 give Beta1LCL = 1.1 and Beta1UCL =
			' 2.5.
			If .BetaLCL(0) < .BetaUCL(0) Then
				Beta1LCL = .BetaLCL(0)
				Beta1UCL = .BetaUCL(0)
			Else
				Beta1UCL = .BetaLCL(0)
				Beta1LCL = .BetaUCL(0)
			End If
			
			If .BetaLCL(1) < .BetaUCL(1) Then
				Beta2LCL = .BetaLCL(1)
				Beta2UCL = .BetaUCL(1)
			Else
				Beta2UCL = .BetaLCL(1)
				Beta2LCL = .BetaUCL(1)
			End If
			
			I = I + 1
			RptText(I, 1) = StringTable.GetString(416322) & _regression.AlphaCIStr & StringTable.GetString(1178394)
			RptText(I, 2) = ValueFormatter.FormatValue(Beta1LCL, _numberFormat.Beta)
			RptText(I, 3) = ValueFormatter.FormatValue(Beta2LCL, _numberFormat.Beta)
			
			I = I + 1
			RptText(I, 1) = StringTable.GetString(416393) & _regression.AlphaCIStr & StringTable.GetString(1178394)
			RptText(I, 2) = ValueFormatter.FormatValue(Beta1UCL, _numberFormat.Beta)
			RptText(I, 3) = ValueFormatter.FormatValue(Beta2UCL, _numberFormat.Beta)
			
			Dim Row As Integer
			' Each row writes its label, then the value for Beta index 0, then the value for Beta
			' index 1.
			For Row = 1 To NRows
				ReportPrinter.WriteCells(RptText(Row, 1), 0, RptText(Row, 2), 0, RptText(Row, 3), 0, _textDocument)
			Next Row
		End With
		
		ReportPrinter.WriteBlankLine(_textDocument)
		ReportPrinter.WriteBlankLine(_textDocument)
	End Sub
	
	Private Sub WriteCusumTest(ByVal d As Integer)
		
		Dim Values(9) As Double
		Dim TxtRuler As ReportTypes.RulerType
		Dim s As String
		Dim s2 As String
		
		ReportSettings.PageLayout.OutputWidth = 12
		
		_textDocument.TitleRuler = _rulers(1)
		ReportPrinter.WriteTitleBlock(_textDocument)
		
		ReportPrinter.ApplyFormatting(_textDocument, 1, 1)
		' The title area uses _rulers(4), which is later replaced by TxtRuler for the table.
		ReportPrinter.ApplyTabStops(_rulers(4), _textDocument)
		
		_textDocument.FirstSectionTitle = 1
		s = StringTable.GetString(771715)
		If Not (_regression.NumGroupingLevels > 1) Then
			s2 = ""
		Else
			s2 = StringTable.GetString(920663) & _groupColumnName & StringTable.GetString(567839) & ValueFormatter.FormatLabel(_regression.GroupingLabels(d), False)
		End If
		
		ReportPrinter.WriteSectionTitle(s & s2, 0, _textDocument)
		ReportPrinter.WriteBlankLine(_textDocument)
		
		ReDim Values(9)
		Values(0) = 0
		Values(1) = 0.50#
		Values(2) = 1.2#
		Values(3) = 1.2#
		Values(4) = 1.1#
		Values(5) = 1#
		Values(6) = 1#
		Values(7) = 0.2#
		Values(8) = 0.4#
		Values(9) = 0.2#
		
		ReportPrinter.ApplyRulerPreset(1, Values, TxtRuler)
		ReportPrinter.ApplyTabStops(TxtRuler, _textDocument)

		
		ReportPrinter.ApplyFormatting(_textDocument, 1, 0)
		
		ReportPrinter.WriteCells(StringTable.GetString(81903), 0, StringTable.GetString(1178437), 0, StringTable.GetString(1178437), 0, StringTable.GetString(1178456), 0, _textDocument)
		' The second heading line goes through WriteRow and embeds AlphaTStr in the last column
		' heading.
		ReportPrinter.WriteRow(StringTable.GetString(1178489), 0, StringTable.GetString(1178504), 0, StringTable.GetString(1178523), 0, StringTable.GetString(913744) & _regression.AlphaTStr & StringTable.GetString(233983), 0, _textDocument, 0, _textDocument)
		
		ReportPrinter.ApplyFormatting(_textDocument, 0, 0)
		
		With _regression.Group(d)
			
			' _cellValues is a class-level array that is resized and overwritten on each call;
			' only indexes 1 to 4 are filled.
			ReDim _cellValues(7)
			
			_cellValues(1) = ValueFormatter.FormatValue(.MaxCusum, _numberFormat.Cusum)
			_cellValues(2) = ValueFormatter.FormatValue(.CusumZ, _numberFormat.ZValue)
			' A negative p-value leaves the cell blank, values above 0.3 or below 0.001 show fixed
			' strings, and others are formatted; for example, 0.0004 shows the below-0.001 string
			' and 0.05 is formatted with the Prob format.
			If .CusumPValue < 0 Then
				_cellValues(3) = ""
			ElseIf .CusumPValue > 0.3 Then
				_cellValues(3) = StringTable.GetString(1178542)
			ElseIf .CusumPValue < 0.001 Then
				_cellValues(3) = StringTable.GetString(1178553)
			Else
				_cellValues(3) = ValueFormatter.FormatValue(.CusumPValue, _numberFormat.Prob)
			End If
			
			' The decision compares the p-value with Alpha_Test using a strict less-than, so a
			' p-value equal to Alpha_Test takes the second string.
			If .CusumPValue < _regression.Alpha_Test Then
				_cellValues(4) = StringTable.GetString(199614)
			Else
				_cellValues(4) = StringTable.GetString(199621)
			End If
			
			ReportPrinter.WriteCells(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), 0, _textDocument)
			ReportPrinter.WriteBlankLine(_textDocument)

			ReportPrinter.WriteCells(StringTable.GetString(1178568), 0, _textDocument)
			' This uses the opposite comparison to the decision cell, so the closing sentence
			' always matches the decision shown above it.
			If .CusumPValue >= _regression.Alpha_Test Then
				ReportPrinter.WriteCells(StringTable.GetString(1178752), 0, _textDocument)
			Else
				ReportPrinter.WriteCells(StringTable.GetString(1178823), 0, _textDocument)
			End If
			
			ReportPrinter.WriteBlankLine(_textDocument)
			ReportPrinter.WriteBlankLine(_textDocument)
		End With
	End Sub
	
End Class
End Namespace
