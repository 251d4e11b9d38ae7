' Writes three sections of a summary report: a coefficients table with derived ratios and an
' F-distribution tail value, a per-variable table of counts, means, spreads, maxima and sums, and
' a square matrix of loadings. Each routine sets the page output width, writes the title block,
' applies rulers and formatting to the shared _tableFormat, and then writes rows through
' ReportPrinter or MatrixPrinter. Values come from shared fields such as _meanValues,
' _eigenValues, _caseRecords, _designMatrix and SampleSize, which must hold data before any
' routine runs. The value -1.7E+308 marks a cell that cannot be computed.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class SummaryReport

	Private Sub WriteCoefficientsTable()

		' This table has a fixed width of 12, while the other two routines size the width from
		' Marker or LastRow.
		ReportSettings.PageLayout.OutputWidth = 12

		'Title information
		_tableFormat.TitleRuler = _rulers(6)
		Call ReportPrinter.WriteTitleBlock(_tableFormat)
		Call ReportPrinter.ApplyTabStops(_rulers(1), _tableFormat)

		'First section on page
		Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
		_tableFormat.FirstSectionTitle = 1

		'Insert title information
		Call ReportPrinter.WriteSectionTitle(_messageTexts(2) & Keyword, 0, _tableFormat)

		Call ReportPrinter.AddSectionEntry(152, 2, Bucket, Sections)

		'Second ruler
		Call ReportPrinter.ApplyTabStops(_rulers(4), _tableFormat)

		'First paragraph
		Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 0)
		Call ReportPrinter.WriteRow("", 0, "", 0, _messageTexts(163), 0, _messageTexts(18), 0, "", 0, _messageTexts(161), 0, _tableFormat)

		'Second paragraph
		Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
		Call ReportPrinter.WriteRow(_messageTexts(10), 0, _messageTexts(17), 0, _messageTexts(164), 0, _messageTexts(165), 0, _messageTexts(33), 0, _messageTexts(28), 0, _tableFormat)

		'Third Paragraph
		Call ReportPrinter.ApplyFormatting(_tableFormat, 0, 0)
		' Baseline is the squared mean of variable Marker scaled by Radius; a mean of 2 and a
		' Radius of 5 give 20, which is written twice in the row.
		Baseline = _meanValues(Marker) * _meanValues(Marker) * Radius

		Call ReportPrinter.WriteCells(_messageTexts(32), 0, 1, Capacity, Baseline, Capacity, Baseline, Capacity, _tableFormat)

		'Fourth paragraph
		[Step] = _eigenValues(Marker) * _caseRecords(_factorIndex).Proportion
		Limit = _eigenValues(Marker) - [Step]
		Ratio = LastRow
		' Bias is SampleSize minus Marker; 20 and 3 give 17.
		Bias = SampleSize - Marker

		' A negative Bias leaves no degrees of freedom, so every derived value is set to
		' -1.7E+308, close to Double.MinValue. Margin is reset to the same value.
		If Bias < 0 Then
			Bias = -1.7E+308
			Margin = -1.7E+308
			Gain = -1.7E+308
			Threshold = -1.7E+308
			Tolerance = -1.7E+308
			Thickness = -1.7E+308
			Padding = -1.7E+308
		Else
			' Gain is Limit per Bias degree and Margin is Step per Ratio degree, and their
			' quotient Tolerance is tested against an F distribution with Ratio and Bias degrees;
			' Limit 6.8, Bias 17, Step 3 and Ratio 1 give Gain 0.4, Margin 3 and Tolerance 7.5,
			' and Thickness is the upper-tail area beyond that.
			Gain = Limit / Bias
			Threshold = Math.Sqrt(Math.Abs(Gain))
			Margin = [Step] / Ratio
			Tolerance = Margin / Gain
			Thickness = 1 - NormalDistribution.FCdf(Tolerance, Ratio, Bias)

			' The Epsilon test avoids dividing by a mean at or near zero and writes 0 in that
			' case.
			If Math.Abs(_meanValues(Marker)) > ReportSettings.Epsilon Then
				Padding = Math.Sqrt(Math.Abs(Gain)) / _meanValues(Marker)
			Else
				Padding = 0
			End If
		End If

		' Tolerance and Thickness are formatted with their own string-table formats, while the
		' other cells are passed as numbers with Capacity.
		Call ReportPrinter.WriteRow(_messageTexts(19), 0, LastRow, Capacity, [Step], Capacity, Margin, Capacity, ValueFormatter.FormatValue(Tolerance, StringTable.GetString(894553)), Capacity, ValueFormatter.FormatValue(Thickness, StringTable.GetString(892355)), Capacity, _tableFormat)

		Call ReportPrinter.WriteCells(_messageTexts(24), 0, Bias, Capacity, Limit, Capacity, Gain, Capacity, _tableFormat)
		' This row uses SampleSize - 1 degrees and divides the eigenvalue by them.
		Call ReportPrinter.WriteCells(_messageTexts(37), 0, SampleSize - 1, Capacity, _eigenValues(Marker), Capacity, _eigenValues(Marker) / (SampleSize - 1), Capacity, _tableFormat)

		Call ReportPrinter.WriteBlankLine(_tableFormat)

		Call ReportPrinter.ApplyTabStops(_rulers(5), _tableFormat)
		Call ReportPrinter.WriteCells(_messageTexts(39), 0, _meanValues(Marker), Capacity, _tableFormat)
		Call ReportPrinter.WriteCells(_messageTexts(38), 0, Threshold, Capacity, _tableFormat)
		Call ReportPrinter.WriteCells(_messageTexts(30), 0, ValueFormatter.FormatValue(_caseRecords(_factorIndex).Proportion, _columnFormats(3)), Capacity, _tableFormat)
		Call ReportPrinter.WriteCells(_messageTexts(40), 0, Padding, Capacity, _tableFormat)

		' Caption and FontName lines are written only when they are non-empty.
		If Caption <> "" Then
			Call ReportPrinter.WriteCells(Caption, 0, _tableFormat)
		End If
		If FontName <> "" Then
			Call ReportPrinter.WriteCells(FontName, 0, _tableFormat)
		End If

		Call ReportPrinter.WriteBlankLine(_tableFormat)

	End Sub

	Private Sub BuildCoefficientTable()

		ReportSettings.PageLayout.OutputWidth = 4 + Marker

		'Title information
		_tableFormat.TitleRuler = _rulers(6)
		Call ReportPrinter.WriteTitleBlock(_tableFormat)
		Call ReportPrinter.ApplyTabStops(_rulers(1), _tableFormat)

		'First section on page
		Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
		_tableFormat.FirstSectionTitle = 1

		'Insert title information
		Call ReportPrinter.WriteSectionTitle(_messageTexts(6), 0, _tableFormat)

		Call ReportPrinter.AddSectionEntry(144, 6, Bucket, Sections)

		'Second ruler
		Call ReportPrinter.ApplyTabStops(_rulers(8), _tableFormat)

		'First paragraph
		Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 0)
		Call ReportPrinter.WriteCells("", 0, "", 0, "", 0, _messageTexts(23), 0, _tableFormat)

		'Second paragraph
		Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
		Call ReportPrinter.WriteRow(_messageTexts(7), 0, _messageTexts(9), 0, _messageTexts(18), 0, _messageTexts(20), 0, _messageTexts(168), 0, _messageTexts(169), 0, _tableFormat)

		'One row per variable
		Call ReportPrinter.ApplyFormatting(_tableFormat, 0, 0)
		For Delay = 1 To Marker
			' MapToBlockIndex turns the diagonal position (Delay, Delay) into the Anchor and [End]
			' indices of _designMatrix.
			Call MatrixPrinter.MapToBlockIndex(Delay, Delay, Anchor, [End])
			' Weight keeps the sentinel unless the diagonal entry is positive and SampleSize
			' exceeds 1, which avoids a zero divisor and a negative root; 36 with SampleSize 10
			' gives 2.
			Weight = -1.7E+308
			If _designMatrix(Anchor, [End]) > 0 And SampleSize > 1 Then
				Weight = Math.Sqrt(_designMatrix(Anchor, [End]) / (SampleSize - 1))
			End If
			Call ReportPrinter.WriteRow(_rowLabels(Delay), 0, SampleSize, Capacity, _meanValues(Delay), Capacity, Weight, Capacity, Maxima(Delay), Capacity, Sums(Delay), Capacity, _tableFormat)
		Next Delay

		Call ReportPrinter.WriteBlankLine(_tableFormat)

	End Sub

	Private Sub BuildMatrixTable()

		' Unlike the other two routines, this one registers its section entry before it sets the
		' page width.
		Call ReportPrinter.AddSectionEntry(115, 115, Bucket, Sections)

		ReportSettings.PageLayout.OutputWidth = 4 + LastRow

		'Matrix layout
		Call MatrixPrinter.ResetPrintType(_matrixPrinter)
		_matrixPrinter.Page = _tableFormat.Ptt
		_matrixPrinter.SectionTitle = _messageTexts(115)
		_matrixPrinter.Dbl = Capacity
		' Only six column formats are set, which matches MaxColumns of 6.
		For Delay = 1 To 6
			_matrixPrinter.ColFormat(Delay) = _columnFormats(1)
		Next Delay
		_matrixPrinter.NumHeaders = 1
		_matrixPrinter.BoldHeaders = -1
		_matrixPrinter.UnderlineHeaders = -1
		_matrixPrinter.MatFormat = 1
		_matrixPrinter.NumRows = LastRow
		_matrixPrinter.NumColumns = LastRow
		_matrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
		Call ProgressReporter.DoEvents()
		_matrixPrinter.MaxColumns = 6
		_matrixPrinter.LabelRuler = _rulers(3)
		_matrixPrinter.DataRuler = _rulers(3)
		_matrixPrinter.CornerText1 = _messageTexts(61)

		'Column headings
		ReDim Titles(LastRow)
		For Delay = 1 To LastRow
			Titles(Delay) = CStr(Delay)
		Next Delay

		'Row headings
		ReDim Footers(LastRow)
		For Delay = 1 To LastRow
			' Row headings take variable names from Factors2 in the order given by Ranks.
			Footers(Delay) = Factors2(Ranks(Delay)).VarName
		Next Delay

		'Matrix values
		ReDim _summaryStats(LastRow, LastRow)
		For TickCount = 1 To LastRow
			For Delay = 1 To LastRow
				' Each matrix row holds the first LastRow loadings of one case record.
				_summaryStats(TickCount, Delay) = _caseRecords(TickCount).Loadings(Delay)
			Next Delay
		Next TickCount

		Call MatrixPrinter.PrintMatrix(0, _matrixPrinter, _summaryStats, Titles, Footers, _rowLabels, _tableFormat)
		' Array.Clear zeroes the values after printing but keeps the LastRow by LastRow array.
		Array.Clear(_summaryStats, 0, _summaryStats.Length)

	End Sub

End Class


End Namespace
