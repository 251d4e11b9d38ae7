' Writes a summary table for a model report. It sets the output width, writes the title block and
' a section title, then prints rows through ReportPrinter.WriteCells with values taken from
' _analysis and _coxModel. Each row holds two label and value pairs, lined up by the tab stops
' from _rulers. _headerTitle is reused as scratch for text picked by several conditions before
' each row that needs it.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23

	Private Sub WriteSummary()

		' The width is set before anything is written, so the title block and every row use it.
		ReportSettings.PageLayout.OutputWidth = 17

		_header.TitleRuler = _rulers(6)
		ReportPrinter.WriteTitleBlock(_header)
		ReportPrinter.ApplyTabStops(_rulers(1), _header)
		ReportPrinter.ApplyFormatting(_header, 1, 1)
		_header.FirstSectionTitle = 1
		ReportPrinter.WriteSectionTitle(StringTable.GetString(634084), 0, _header)
		ReportPrinter.AddSectionEntry(16, 16, _sectionCount, _sections)
		ReportPrinter.WriteBlankLine(_header)

		' Switches from the title tab stops to the ruler used by the four-cell table rows below.
		ReportPrinter.ApplyTabStops(_rulers(11), _header)

		'Subheadings
		ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, _header)
		' Formatting set with 1, 1 before the section title is set with 0, 0 here, so the data
		' rows use the second setting.
		ReportPrinter.ApplyFormatting(_header, 0, 0)

		'First row of table
		ReportPrinter.WriteCells(StringTable.GetString(927803), 0, _analysis.intPHNumCases + _analysis.intPHNumMissing + _analysis.intPHNumCensoring, 0, StringTable.GetString(626458), 0, _analysis.TimeVarName, 0, _header)

		' With no censoring variable, the same fallback text as the frequency and distribution
		' cells fills the cell.
		If _analysis.CensorVarCount > 0 Then
			_headerTitle = _analysis.CensorVarName
		Else
			_headerTitle = StringTable.GetString(165885)
		End If
		ReportPrinter.WriteCells(StringTable.GetString(898296), 0, _analysis.intPHNumMissing, 0, StringTable.GetString(626571), 0, _headerTitle, 0, _header)

		If _analysis.FreqVarCount > 0 Then
			_headerTitle = _analysis.FreqVarName
		Else
			_headerTitle = StringTable.GetString(165885)
		End If
		ReportPrinter.WriteCells(StringTable.GetString(949932), 0, _analysis.intPHNumCensoring, 0, StringTable.GetString(950182), 0, _headerTitle, 0, _header)

		' Only distribution types 1 and 2 get their own text. Any other value shows the fallback
		' text.
		Select Case _analysis.intDistributionType
			Case 1
				_headerTitle = StringTable.GetString(234415)
			Case 2
				_headerTitle = StringTable.GetString(949811)
			Case Else
				_headerTitle = StringTable.GetString(165885)
		End Select
		ReportPrinter.WriteCells(StringTable.GetString(898254), 0, _analysis.intPHNumCases, 0, StringTable.GetString(950266), 0, _headerTitle, 0, _header)

		' The predictor count adds active and fixed ones, so 3 active and 2 fixed show as 5.
		ReportPrinter.WriteCells(StringTable.GetString(959022), 0, _analysis.NumUniqueTimes, 0, StringTable.GetString(959063), 0, _analysis.NumActiveXs + _analysis.NumFixedX, 0, _header)
		ReportPrinter.WriteCells(StringTable.GetString(959104), 0, _analysis.SumCensored, 0, StringTable.GetString(959127), 0, _coxModel.NumActiveXs, 0, _header)
		ReportPrinter.WriteCells(StringTable.GetString(959166), 0, _analysis.SumFrequencies, 0, StringTable.GetString(809744), 0, _coxModel.Iterations, 0, _header)
		' These rows pass _numberFormat instead of 0 as the fourth cell's format argument.
		ReportPrinter.WriteCells(StringTable.GetString(950035), 0, _analysis.FinalLogLikelihood, 0, StringTable.GetString(959193), 0, _analysis.MaxIterations, _numberFormat, _header)
		ReportPrinter.WriteCells(StringTable.GetString(959230), 0, _analysis.LogLikelihoodChange, 0, StringTable.GetString(950324), 0, _analysis.MaxRelativeChange, _numberFormat, _header)
		ReportPrinter.WriteCells(StringTable.GetString(959267), 0, _analysis.RelativeChange, 0, StringTable.GetString(950420), 0, _coxModel.Convergence, _numberFormat, _header)

		' With a limit of 20, reaching 20 or more iterations selects the first text, while 15
		' iterations selects the second.
		If _analysis.MaxIterations <= _coxModel.Iterations Then
			_headerTitle = StringTable.GetString(950461)
		Else
			_headerTitle = StringTable.GetString(950532)
		End If
		' The precision value is formatted with _labels(6) first and passed as a string.
		ReportPrinter.WriteCells(StringTable.GetString(959300), 0, ValueFormatter.FormatValue(_analysis.PrecisionValue, _labels(6)), _numberFormat, StringTable.GetString(898532), 0, _headerTitle, 0, _header)

		' Values 0 to 4 become 0, 0.3, 1, -0.3 and -1. Value 5 writes one cell joined with
		' IniBetas, and any other value writes no row.
		Select Case _analysis.iTied
			Case 0
				ReportPrinter.WriteCells(StringTable.GetString(950584), 0, 0, 0, _header)
			Case 1
				ReportPrinter.WriteCells(StringTable.GetString(950584), 0, 0.3, 0, _header)
			Case 2
				ReportPrinter.WriteCells(StringTable.GetString(950584), 0, 1, 0, _header)
			Case 3
				ReportPrinter.WriteCells(StringTable.GetString(950584), 0, -0.3, 0, _header)
			Case 4
				ReportPrinter.WriteCells(StringTable.GetString(950584), 0, -1, 0, _header)
			Case 5
				ReportPrinter.WriteCells(StringTable.GetString(950609) & _analysis.IniBetas, 0, _header)
		End Select

		ReportPrinter.WriteSectionBreaks(_header)

	End Sub
End Class
End Namespace
