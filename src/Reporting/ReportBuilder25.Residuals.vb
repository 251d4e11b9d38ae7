' WriteResiduals prints one report section as a four-column table built from the first four
' entries of _parameters, and skips the section entirely when _resultCount is zero. It first sets
' up the layout: page width, title ruler and block, tab stops and header formatting. It then
' writes two header rows, a heading row and thirteen value rows separated into groups by blank
' lines, followed by two derived ratio lines. All output goes through ReportPrinter using the same
' _cell object, so the width, ruler and formatting set at the top shape every later row. Working
' values live in class fields (_rowValues, _fillIndex, _firstRatio), so each call overwrites them.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder25

	Private Sub WriteResiduals()
		' With no results nothing is written, not even the title, and the page width below stays
		' unchanged.
		If _resultCount = 0 Then Exit Sub

		' This writes to the global ReportSettings and is not restored in this method, so anything
		' printed after this section also uses a width of 24.
		ReportSettings.PageLayout.OutputWidth = 24
		_cell.TitleRuler = _rulers(1)
		ReportPrinter.WriteTitleBlock(_cell)
		ReportPrinter.ApplyTabStops(_rulers(6), _cell)
		' Formatting is switched to (1, 1) for the title and the two header rows, then reset to
		' (0, 0) before the data rows.
		ReportPrinter.ApplyFormatting(_cell, 1, 1)
		_cell.FirstSectionTitle = 1

		ReportPrinter.WriteSectionTitle(StringTable.GetString(1081523), 0, _cell)

		ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(844446), 0, "", 0, StringTable.GetString(804509), 0, _cell)

		' The second header row puts ReportSettings.Columns(_selectedSection) in both the second
		' and third cells.
		ReportPrinter.WriteRow(StringTable.GetString(340278), 0, ReportSettings.Columns(_selectedSection), 0, ReportSettings.Columns(_selectedSection), 0, StringTable.GetString(824648), 0, StringTable.GetString(340974), 0, _cell)

		ReportPrinter.ApplyFormatting(_cell, 0, 0)

		' ReDim without Preserve discards earlier contents and leaves four slots, 0 to 3, one for
		' each parameter column; every row below refills all four before writing.
		ReDim _rowValues(3)

		' _fillIndex is a class field used as the loop counter, so its value after the loop is 4.
		For _fillIndex = 0 To 3
			_rowValues(_fillIndex) = _parameters(_fillIndex).Heading
		Next

		' Label cells get a flag of 0, while each value cell receives _showTotals.
		ReportPrinter.WriteRow(StringTable.GetString(1081570), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		' In rows for Value1 through Value11, columns 0 and 1 use _formatNumeric and columns 2 and
		' 3 use _formatFixed.
		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value1, _formatNumeric)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value1, _formatNumeric)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value1, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value1, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(204463), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		' Blank lines split the value rows into groups: Value1 alone, Value2–Value6,
		' Value7–Value11, and Value12–Value13.
		ReportPrinter.WriteBlankLine(_cell)

		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value2, _formatNumeric)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value2, _formatNumeric)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value2, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value2, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(81888), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value3, _formatNumeric)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value3, _formatNumeric)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value3, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value3, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(1079410), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value4, _formatNumeric)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value4, _formatNumeric)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value4, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value4, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(11433), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value5, _formatNumeric)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value5, _formatNumeric)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value5, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value5, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(1079439), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value6, _formatNumeric)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value6, _formatNumeric)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value6, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value6, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(81903), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		ReportPrinter.WriteBlankLine(_cell)

		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value7, _formatNumeric)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value7, _formatNumeric)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value7, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value7, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(373436), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value8, _formatNumeric)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value8, _formatNumeric)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value8, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value8, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(1079468), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value9, _formatNumeric)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value9, _formatNumeric)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value9, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value9, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(463147), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value10, _formatNumeric)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value10, _formatNumeric)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value10, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value10, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(1079491), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value11, _formatNumeric)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value11, _formatNumeric)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value11, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value11, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(1079520), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		ReportPrinter.WriteBlankLine(_cell)

		' From Value12 on, all four columns use _formatFixed.
		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value12, _formatFixed)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value12, _formatFixed)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value12, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value12, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(1079565), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		_rowValues(0) = ValueFormatter.FormatValue(_parameters(0).Value13, _formatFixed)
		_rowValues(1) = ValueFormatter.FormatValue(_parameters(1).Value13, _formatFixed)
		_rowValues(2) = ValueFormatter.FormatValue(_parameters(2).Value13, _formatFixed)
		_rowValues(3) = ValueFormatter.FormatValue(_parameters(3).Value13, _formatFixed)
		ReportPrinter.WriteRow(StringTable.GetString(1079614), 0, _rowValues(0), _showTotals, _rowValues(1), _showTotals, _rowValues(2), _showTotals, _rowValues(3), _showTotals, _cell)

		' A zero divisor makes the ratio 0 instead of dividing by zero; for example, Value1 of 4
		' in column 0 and 10 in column 1 gives 10 / 4 = 2.5.
		If _parameters(0).Value1 <> 0 Then
			_firstRatio = _parameters(1).Value1 / _parameters(0).Value1
		Else
			_firstRatio = 0
		End If
		' WriteCells leaves the middle cells empty and fills only the last one with the ratio, in
		' fixed format.
		ReportPrinter.WriteCells(StringTable.GetString(1079665), 0, "", 0, "", 0, ValueFormatter.FormatValue(_firstRatio, _formatFixed), _showTotals, _cell)

		' The first ratio is reused as the divisor; continuing the example, a column 2 Value1 of 5
		' gives 5 / 2.5 = 2. If the first ratio was 0, either because column 0's or column 1's
		' Value1 was zero, this line also shows 0.
		If _firstRatio <> 0 Then
			_firstRatio = _parameters(2).Value1 / _firstRatio
		Else
			_firstRatio = 0
		End If

		ReportPrinter.WriteCells(StringTable.GetString(1079692), 0, "", 0, "", 0, ValueFormatter.FormatValue(_firstRatio, _formatFixed), _showTotals, _cell)

		' Two blank lines close the section after the second ratio.
		ReportPrinter.WriteBlankLine(_cell)
		ReportPrinter.WriteBlankLine(_cell)
	End Sub

End Class
End Namespace
