' Prints a paged table with one row per model term plus two summary rows, each showing degrees of
' freedom, a log-likelihood and fractions derived from the full, null and term log-likelihoods.
' WriteExtendedTable drives the loop and calls WriteHeader whenever the page line counter is zero.
' It builds each row in the shared _rowValues array before passing it to ReportPrinter. The loop
' index, the line counter and the degrees of freedom are class fields, not locals.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder12

	'These variables are used throughout this routine.

	Private Sub WriteHeader()
		'Writes the section title and the column headings.
		_report.TitleRuler = _rulers(17)
		ReportPrinter.WriteTitleBlock(_report)
		ReportPrinter.ApplyTabStops(_rulers(17), _report)
		ReportPrinter.ApplyFormatting(_report, 1, 1)
		ReportPrinter.WriteSectionTitle(StringTable.GetString(867673), 0, _report)
		ReportPrinter.ApplyFormatting(_report, 1, 1)
		' These three WriteRow calls stack each column heading over three printed lines, each text
		' paired with a 0 flag.
		ReportPrinter.WriteRow("", 0, "Term", 0, "DF", 0, StringTable.GetString(1113277), 0, StringTable.GetString(959441), 0, StringTable.GetString(959441), 0, _report)
		ReportPrinter.WriteRow(StringTable.GetString(950907), 0, "", 0, StringTable.GetString(843027), 0, StringTable.GetString(1087155), 0, StringTable.GetString(953401), 0, StringTable.GetString(953401), 0, _report)
		ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(950907), 0, StringTable.GetString(1111404), 0, StringTable.GetString(1113288), 0, _report)
		ReportPrinter.ApplyFormatting(_report, 0, 0)
	End Sub

	Private Sub WriteExtendedTable()
		ReportPrinter.AddSectionEntry(37, 37, _sectionCount, _sectionList)
		' Width grows with the term count, so 5 terms give 12.
		ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.ReportData.NumTerms
		' Starting at zero makes the first pass print the header.
		_linesOnPage = 0
		_report.FirstSectionTitle = 1
		' Passes 1 to NumTerms are terms, and the last two are summary rows, so 4 terms give 6
		' rows.
		For _columnTotal = 1 To _dataSet.ReportData.NumTerms + 2
			If _linesOnPage = 0 Then
				WriteHeader()
			End If
			_linesOnPage = _linesOnPage + 1
			' ReDim without Preserve resets every slot, so a slot a branch skips, such as 5 in the
			' last row, carries nothing from the previous row.
			ReDim _rowValues(6)
			If (_columnTotal = 1 And _dataSet.ReportData.Intercept = 1) Then
				'Special case for the Intercept
				_degreesOfFreedom = _dataSet.ReportData.Terms(_columnTotal).NumDF * (_dataSet.GroupCount - 1)
				_rowValues(1) = StringTable.GetString(352854)
				_rowValues(2) = _degreesOfFreedom
				_rowValues(3) = ValueFormatter.FormatValue(_dataSet.LogLikeFull, XFormat)
				_rowValues(4) = ValueFormatter.FormatValue(0.0, YFormat)
			ElseIf (_columnTotal = _dataSet.ReportData.NumTerms + 2) Then
				_rowValues(1) = StringTable.GetString(1113313)
				_degreesOfFreedom = _dataSet.Nobs * (_dataSet.GroupCount - 1)
				_rowValues(2) = _degreesOfFreedom
				_rowValues(3) = ValueFormatter.FormatValue(_dataSet.LogLikeNull, XFormat)
				_rowValues(4) = ValueFormatter.FormatValue(1.0, YFormat)
				_rowValues(6) = ValueFormatter.FormatValue(0.0, YFormat)
			ElseIf (_columnTotal = _dataSet.ReportData.NumTerms + 1) Then
				_rowValues(1) = StringTable.GetString(951032)
				' The DF is NumBs minus (groups − 1), unlike the products used in the other rows.
				_degreesOfFreedom = _subModel.NumBs - (_dataSet.GroupCount - 1.0)
				_rowValues(2) = _degreesOfFreedom
				_rowValues(3) = ValueFormatter.FormatValue(_dataSet.LogLikeResidual, XFormat)
				_rowValues(4) = ValueFormatter.FormatValue(_dataSet.ResidualFraction, YFormat)
				_rowValues(5) = ValueFormatter.FormatValue(0.0, YFormat)
				_rowValues(6) = ValueFormatter.FormatValue(1 - _dataSet.ResidualFraction, YFormat)
			Else
				'General Term
				_degreesOfFreedom = _dataSet.ReportData.Terms(_columnTotal).NumDF * (_dataSet.GroupCount - 1.0)
				_rowValues(1) = _dataSet.ReportData.Terms(_columnTotal).NameCase
				_rowValues(2) = _degreesOfFreedom
				_rowValues(3) = ValueFormatter.FormatValue(_dataSet.ReportData.Terms(_columnTotal).LogLike, XFormat)
				' The fraction is nonzero only when the term beats the full model. With full −100,
				' null −150 and term −90 it is 10/50 = 0.2, and column 6 shows 0.8.
				If (_dataSet.LogLikeFull < _dataSet.ReportData.Terms(_columnTotal).LogLike) Then
					_crossoverFraction = Math.Abs(_dataSet.LogLikeFull - _dataSet.ReportData.Terms(_columnTotal).LogLike) / Math.Abs(_dataSet.LogLikeNull - _dataSet.LogLikeFull)
				Else
					_crossoverFraction = 0
				End If
				_rowValues(4) = ValueFormatter.FormatValue(_crossoverFraction, YFormat)
				_rowValues(5) = ValueFormatter.FormatValue(_dataSet.ResidualFraction - _crossoverFraction, YFormat)
				_rowValues(6) = ValueFormatter.FormatValue(1 - _crossoverFraction, YFormat)
			End If
			' Long names get their own line, and the values follow on a row with an empty name
			' cell.
			If (Len(_rowValues(1)) > _dataSet.NameWidth) Then
				ReportPrinter.WriteCells(_rowValues(1), 0, _report)
				ReportPrinter.WriteRow("", 0, _rowValues(2), 0, _rowValues(3), DoubleFlag, _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, _rowValues(6), DoubleFlag, _report)
			Else
				ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag, _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, _rowValues(6), DoubleFlag, _report)
			End If
			' The counter is reset only while the index is below NumTerms, so the last term and
			' both summary rows never start a new header.
			If (_linesOnPage = ReportSettings.PageLayout.PageLimit And _columnTotal < _dataSet.ReportData.NumTerms) Then
				_linesOnPage = 0
			End If
		Next
		' Without an intercept, a blank line and a note follow the table.
		If _dataSet.ReportData.Intercept = 0 Then
			ReportPrinter.WriteBlankLine(_report)
			_rowValues(1) = StringTable.GetString(1072945)
			ReportPrinter.WriteCells(_rowValues(1), 0, _report)
		End If
		ReportPrinter.WriteSectionBreaks(_report)
	End Sub

End Class
End Namespace
