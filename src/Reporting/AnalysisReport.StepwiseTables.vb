' Writes three report tables for a stepwise term analysis through ReportPrinter, all sharing class
' state such as HeTestKind, _rulers, _rowValues, Lag and the page layout settings. The summary and
' detail writers loop over stored rows. Whenever the per-page counter Lag is zero, they first
' re-emit a title block, section title, message line and two header rows. After PageLimit rows or
' at the last row, they write a blank line and reset Lag. The introduction writes only a header
' block with no data rows.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisReport

	Private Sub WriteSummaryTable()

		' Width grows with the number of summary rows, plus a fixed base of 7.
		ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.maxTerms
		Lag = 0
		ReportPrinter.AddSectionEntry(42, 42, Segment, Sections)
		' PreviousLogLike holds the last printed Lambda, so the first printed row's change equals
		' its own Lambda.
		PreviousLogLike = 0.0
		HeTestKind.FirstSectionTitle = 1
		For ItemIndex = 1 To Parameters2.maxTerms
			If Lag = 0 Then
				'Print summary heading if first option.
				HeTestKind.TitleRuler = _rulers(1)
				ReportPrinter.WriteTitleBlock(HeTestKind)
				ProgressReporter.DoEvents()
				ReportPrinter.ApplyTabStops(_rulers(1), HeTestKind)
				ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, HeTestKind)
				ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
				ReportPrinter.WriteCells(StringTable.GetString(1113034) & Message, 0, HeTestKind)
				ReportPrinter.WriteBlankLine(HeTestKind)
				ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
				ReportPrinter.ApplyTabStops(_rulers(12), HeTestKind)
				'       Print headers for summary table.
				ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(808514), 0, StringTable.GetString(843027), 0, StringTable.GetString(650404), 0, StringTable.GetString(650404), 0, HeTestKind)
				ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(340963), 0, StringTable.GetString(247822), 0, HeTestKind)
				ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
			End If
			Lag = Lag + 1
			' ReDim clears every slot for each row; slot 0 is never used.
			ReDim _rowValues(5)
			_rowValues(1) = SumRows(ItemIndex).NumTerms
			_rowValues(2) = SumRows(ItemIndex).NumXs
			' A row with no Xs prints nothing but still advances Lag, so a page can show fewer
			' than PageLimit rows.
			If SumRows(ItemIndex).NumXs > 0 Then
				_rowValues(3) = ValueFormatter.FormatValue(SumRows(ItemIndex).LogLike, HeaderText)
				' Lambda is the fraction of the gap from ModLogLike to FullMLogL that this row's
				' log-likelihood covers. For example, ModLogLike -100, FullMLogL -50 and LogLike
				' -80 give 20/50 = 0.4. Values at or below ModLogLike give 0.
				If SumRows(ItemIndex).LogLike > Parameters2.ModLogLike Then
					Lambda = (SumRows(ItemIndex).LogLike - Parameters2.ModLogLike) / (Parameters2.FullMLogL - Parameters2.ModLogLike)
				Else
					Lambda = 0.0
				End If
				' Change is measured against the previous printed row. Lambdas of 0.4 then 0.55
				' give 0.15.
				LogLikeChange = Lambda - PreviousLogLike
				PreviousLogLike = Lambda
				_rowValues(4) = ValueFormatter.FormatValue(Lambda, SubtitleText)
				_rowValues(5) = ValueFormatter.FormatValue(LogLikeChange, SubtitleText)
				ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), Alignment, _rowValues(4), Alignment, _rowValues(5), Alignment, HeTestKind)
			End If
			' Resetting Lag makes the next iteration reprint the full heading, which gives a new
			' page.
			If Lag = ReportSettings.PageLayout.PageLimit Or ItemIndex = Parameters2.maxTerms Then
				Lag = 0
				ReportPrinter.WriteBlankLine(HeTestKind)
			End If
		Next
	End Sub

	Private Sub WriteDetailTable()

		ReportSettings.PageLayout.OutputWidth = 7 + DetailCount
		Lag = 0
		ReportPrinter.AddSectionEntry(40, 40, Segment, Sections)
		HeTestKind.FirstSectionTitle = 1
		For ItemIndex = 1 To DetailCount
			If Lag = 0 Then
				'Print summary heading if first option.
				HeTestKind.TitleRuler = _rulers(1)
				ReportPrinter.WriteTitleBlock(HeTestKind)
				ProgressReporter.DoEvents()
				ReportPrinter.ApplyTabStops(_rulers(1), HeTestKind)
				ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, HeTestKind)
				ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
				ReportPrinter.WriteCells(StringTable.GetString(1113034) & Message, 0, HeTestKind)
				ReportPrinter.WriteBlankLine(HeTestKind)
				ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
				ReportPrinter.ApplyTabStops(_rulers(13), HeTestKind)
				'       Print headers for summary table.
				ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, StringTable.GetString(843027), 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, HeTestKind)
				ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, HeTestKind)
				ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
			End If
			Lag = Lag + 1
			' Seven slots are cleared here, so when Action is 1 the last column stays empty
			' because slot 7 is never assigned.
			ReDim _rowValues(7)
			_rowValues(1) = ItemIndex
			' A Varin of zero or less has no term to name, so a fixed string is shown instead.
			If DetailRows(ItemIndex).Varin > 0 Then
				_rowValues(6) = Parameters2.ReportData.Terms(DetailRows(ItemIndex).Varin).NameCase
			Else
				_rowValues(6) = StringTable.GetString(387269)
			End If
			' Action 1 gets one label and no removed-term column. Any other action gets a second
			' label and the name of the term indexed by VarOut.
			If DetailRows(ItemIndex).Action = 1 Then
				_rowValues(2) = StringTable.GetString(521946)
			Else
				_rowValues(2) = StringTable.GetString(951267)
				_rowValues(7) = Parameters2.ReportData.Terms(DetailRows(ItemIndex).VarOut).NameCase
			End If
			_rowValues(3) = DetailRows(ItemIndex).NumTerms
			_rowValues(4) = DetailRows(ItemIndex).MX
			_rowValues(5) = ValueFormatter.FormatValue(DetailRows(ItemIndex).LogLike, HeaderText)
			ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), Alignment, _rowValues(3), Alignment, _rowValues(4), Alignment, _rowValues(5), 0, _rowValues(6), Alignment, _rowValues(7), Alignment, HeTestKind)
			If Lag = ReportSettings.PageLayout.PageLimit Or ItemIndex = DetailCount Then
				Lag = 0
				ReportPrinter.WriteBlankLine(HeTestKind)
			End If
		Next

	End Sub

	''' <summary>
	''' Prints four six-column header rows under ruler 7, with no section entry, rows or page
	''' counting.
	''' </summary>
	Private Sub WriteIntroduction()

		HeTestKind.TitleRuler = _rulers(7)
		ReportPrinter.WriteTitleBlock(HeTestKind)
		ReportPrinter.ApplyTabStops(_rulers(7), HeTestKind)
		ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
		ReportPrinter.WriteSectionTitle(StringTable.GetString(654051), 0, HeTestKind)
		ReportPrinter.WriteBlankLine(HeTestKind)
		ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
		ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959378), 0, "", 0, "", 0, HeTestKind)
		ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959395), 0, "", 0, "", 0, HeTestKind)
		ReportPrinter.WriteRow(StringTable.GetString(799489), 0, "", 0, "", 0, StringTable.GetString(950567), 0, "", 0, "", 0, HeTestKind)
		ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(950567), 0, StringTable.GetString(960394), 0, StringTable.GetString(817308), 0, "", 0, HeTestKind)
		ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)

	End Sub

End Class
End Namespace
