' Writes an analysis-of-variance table through ReportPrinter: a progress note, a nine-column ruler
' built from format and width arrays, a title block with two heading rows, an optional mean row,
' the model row, one row per model term, then error and total rows. The model row's power uses NAX
' and DFe. Each term row's sum of squares is SSModel minus that term's R2 times SST, floored at
' zero, and its F, probability and power are taken against MSError and DFe. _linesOnPage counts
' rows since the last header, so the header is written again once the page count passes the page
' limit.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24
	Private Sub BuildRegressionReport()
		' The Analysis of Variance Table Report section
		Dim formats() As Integer
		Dim widths() As Double
		Dim ruler As ReportTypes.RulerType
		With _panelForm
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1163947))
		End With

		' Width is 12 plus 1.5 per term; e.g. 4 terms give 18, and 5 terms give CInt(19.5), which
		' VB rounds to 20.
		ReportSettings.PageLayout.OutputWidth = CInt(12 + Mdl.NumTerms * 1.5)
		ReportPrinter.AddSectionEntry(152, 2, _sectionIndex, _sectionLists)
		_header.FirstSectionTitle = 1

		' Index 0 is a zero-width leading column; indices 1 to 8 match the eight cells of each
		' row, so both arrays are kept the same length.
		ReDim formats(8), widths(8)
		formats(0) = 0
		formats(1) = FmtV(0)
		formats(2) = FmtV(0)
		formats(3) = FmtV(2)
		formats(4) = FmtV(6)
		formats(5) = FmtV(6)
		formats(6) = FmtV(12)
		formats(7) = FmtV(8)
		formats(8) = FmtV(8)

		widths(0) = 0
		widths(1) = 0.5
		widths(2) = 1.4
		widths(3) = 0.8
		widths(4) = 1.0#
		widths(5) = 1.0#
		widths(6) = 0.8
		widths(7) = 0.7
		widths(8) = 0.7

		' ruler is filled here and applied after each section title, including when the header is
		' repeated.
		ReportPrinter.BuildRulerFromSpacing(ruler, DecimalPlaces, widths, formats)
		_header.TitleRuler = _rulers(2)
		ReportPrinter.WriteTitleBlock(_header)
		ReportPrinter.ApplyTabStops(_rulers(1), _header)
		ReportPrinter.ApplyFormatting(_header, 1, 1)
		ReportPrinter.WriteSectionTitle(StringTable.GetString(1166655), 0, _header)
		ReportPrinter.ApplyTabStops(ruler, _header)
		ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(797452), 0, _header)
		ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(650404), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, StringTable.GetString(37189) & AlphaTestsStr & StringTable.GetString(920129), 0, _header)
		ReportPrinter.ApplyFormatting(_header, 0, 0)
		' Only models with an intercept get a mean row, whose df 1 - NoInt is then 1.
		If Mdl.NoInt = 0 Then ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1 - Mdl.NoInt, DecimalPlaces, "", 0, ValueFormatter.FormatValue(SSMean, Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(SSMean, Fmt(6)), DecimalPlaces, _header)
		' Reset so the model row prints -1.7E+308 as power unless FRatio differs from that value
		' and DFe is positive.
		_power = -1.7E+308
		If FRatio <> -1.7E+308 Then
			_modelDf = NAX
			_savedDfe = DFe
			' Power is 1 minus the noncentral F CDF at the AlphaTests critical value, with
			' noncentrality df times F; e.g. NAX = 3 and FRatio = 4 give 12.
			If _savedDfe > 0 Then _criticalF = NormalDistribution.InverseF(1.0# - AlphaTests, _modelDf, _savedDfe) : _power = 1.0# - NormalDistribution.NoncentralF(_criticalF, _modelDf, _savedDfe, _modelDf * FRatio)
		End If
		ReportPrinter.WriteRow(StringTable.GetString(584088), 0, NAX, DecimalPlaces, ValueFormatter.FormatValue(RSquare, Fmt(2)), DecimalPlaces, ValueFormatter.FormatValue(SSModel, Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(MSModel, Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(FRatio, Fmt(12)), DecimalPlaces, ValueFormatter.FormatValue(FFProb, Fmt(8)), DecimalPlaces, ValueFormatter.FormatValue(_power, Fmt(8)), DecimalPlaces, _header)
		' Starting at 1 lets the first term rows reuse the header already written.
		_linesOnPage = 1

		' With an intercept the loop starts at term 2, without one at term 1.
		For _rowIndex = 2 - Mdl.NoInt To Mdl.NumTerms
			With _panelForm
				NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164037) & _rowIndex & StringTable.GetString(325985) & Mdl.NumTerms)
			End With

			_termFound = 0
			' A term gets a row only if one of the first NAX entries of i, offset by 1 - NoInt,
			' maps to a df entry of this term. _termFound is used as the found flag.
			For _firstIndex = 1 To NAX
				' With NoInt = 0, an entry i(k) = 3 looks up df(4).
				_labelDecimals = i(_firstIndex) + (1 - Mdl.NoInt)
				If Mdl.df(_labelDecimals).Term = _rowIndex Then _termFound = 1 : Exit For
			Next _firstIndex
			If _termFound = 1 Then
				' Set to 0 after a page break, so the full header block is repeated before this
				' row.
				If _linesOnPage = 0 Then
					_header.TitleRuler = _rulers(2)
					ReportPrinter.WriteTitleBlock(_header)
					ReportPrinter.ApplyTabStops(_rulers(1), _header)
					ReportPrinter.ApplyFormatting(_header, 1, 1)
					ReportPrinter.WriteSectionTitle(StringTable.GetString(1166655), 0, _header)
					ReportPrinter.ApplyTabStops(ruler, _header)
					ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(797452), 0, _header)
					ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(650404), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, StringTable.GetString(37189) & AlphaTestsStr & StringTable.GetString(920129), 0, _header)
					ReportPrinter.ApplyFormatting(_header, 0, 0)
				End If
				' E.g. SSModel = 50, R2 = 0.3 and SST = 100 give 20.
				_termSumOfSquares = SSModel - Mdl.Terms(_rowIndex).R2 * SST

				If _termSumOfSquares < 0 Then _termSumOfSquares = 0
				' The term's share of SSTotal, or 0 when SSTotal is not positive.
				If SSTotal > 0 Then _predictedValue = _termSumOfSquares / SSTotal Else _predictedValue = 0
				_termDf = Mdl.Terms(_rowIndex).NumDF
				_termMeanSquare = _termSumOfSquares / _termDf
				If MSError > 0 Then
					_termF = _termMeanSquare / MSError
					_termProbability = 1.0# - NormalDistribution.FCdf(_termF, _termDf, DFe)
					If DFe > 0 Then _criticalF = NormalDistribution.InverseF(1.0# - AlphaTests, _termDf, DFe) : _power = 1.0# - NormalDistribution.NoncentralF(_criticalF, _termDf, DFe, _termDf * _termF)
				Else
					' With no positive MSError, F, probability and power all print as -1.7E+308.
					_termF = -1.7E+308 : _termProbability = -1.7E+308 : _power = -1.7E+308
				End If
				' A new array for each row; index 0 stays empty, and WriteCellRow is told there
				' are 8 cells.
				_rowValues = New Object(8) {}
				_rowValues(1) = Mdl.Terms(_rowIndex).NameCase
				_rowValues(2) = _termDf
				_rowValues(3) = ValueFormatter.FormatValue(_predictedValue, Fmt(2))
				_rowValues(4) = ValueFormatter.FormatValue(_termSumOfSquares, Fmt(6))
				_rowValues(5) = ValueFormatter.FormatValue(_termMeanSquare, Fmt(6))
				_rowValues(6) = ValueFormatter.FormatValue(_termF, Fmt(12))
				_rowValues(7) = ValueFormatter.FormatValue(_termProbability, Fmt(8))
				_rowValues(8) = ValueFormatter.FormatValue(_power, Fmt(8))
				ReportPrinter.WriteCellRow(8, SkipChars, _rowValues, DecimalPlaces, _header)
				_linesOnPage = _linesOnPage + 1
				' The next term row that is written will first repeat the header.
				If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
			End If

		Next _rowIndex


		' _rowValues(3) is reused as scratch for the error share, 1 - RSquare; e.g. 0.82 gives
		' 0.18, and a negative RSquare leaves it blank.
		If RSquare >= 0 Then _rowValues(3) = ValueFormatter.FormatValue(1.0# - RSquare, Fmt(2)) Else _rowValues(3) = ""
		ReportPrinter.WriteRow(StringTable.GetString(340974), 0, DFe, DecimalPlaces, _rowValues(3), DecimalPlaces, ValueFormatter.FormatValue(SSError, Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(MSError, Fmt(6)), DecimalPlaces, _header)
		' The total label depends on the intercept; its df is N - 1 with one and N without, e.g.
		' 19 or 20 for N = 20.
		If Mdl.NoInt = 0 Then _rowValues(3) = StringTable.GetString(851282) Else _rowValues(3) = StringTable.GetString(553682)
		ReportPrinter.WriteRow(_rowValues(3), 0, N + Mdl.NoInt - 1, DecimalPlaces, ValueFormatter.FormatValue(1, Fmt(2)), DecimalPlaces, ValueFormatter.FormatValue(SSTotal, Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(MSTotal, Fmt(6)), DecimalPlaces, _header)
		ReportPrinter.WriteSectionBreaks(_header)

	End Sub

End Class
End Namespace
