' Writes a table of per-term estimates to Writer. It first resets the running totals, then prints
' a title, a section entry and two header rows. Next it writes one row for each column from 1 to
' TotalColumns, giving the term's share, its ratio to StdDevMean and a tail value. It finishes
' with pooled, error and total rows and at most one closing note. It reads Sum, SumSq, RowCountN,
' Mean and Highs as already set, and calls ParseLine before each row is written.
Namespace Reporting
Partial Friend NotInheritable Class ExperimentReport


	Private Sub WriteEstimates()

		TotalSquares = Sum
		' Residual is SumSq minus N times Mean squared; for values 1, 2 and 3 that is 14 - 3*2*2 =
		' 2.
		Residual = SumSq - RowCountN * Mean * Mean
		Snapshot = Residual
		Marker = 0
		TotalShare = 0.0#
		' The output width is eight plus one for each term column.
		ReportSettings.PageLayout.OutputWidth = 8 + TotalColumns

		Call ReportPrinter.WriteTitleBlock(Writer)
		Call ReportPrinter.ApplyFormatting(Writer, 1, 1)
		Writer.FirstSectionTitle = 1
		Call ReportPrinter.WriteSectionTitle(Titles(6) & ReportSettings.Columns(FactorIndex), 0, Writer)
		Call ReportPrinter.AddSectionEntry(1, 6, [Option], Sections)
		Call ReportPrinter.WriteBlankLine(Writer)

		Call ReportPrinter.ApplyTabStops(Rulers(2), Writer)
		If ThirdFactorCount > 0 Then
			Call ReportPrinter.WriteCells(StringTable.GetString(1021263) & ReportSettings.Columns(ThirdFactorCount), 0, Writer)
			Call ReportPrinter.WriteBlankLine(Writer)
		End If

		'Table header.
		Call ReportPrinter.ApplyTabStops(Rulers(3), Writer)
		Call ReportPrinter.WriteRow(StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, "", 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(1021280), 0, Writer)
		Call ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(64943), 0, StringTable.GetString(797856), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, StringTable.GetString(898789), 0, Writer)
		Call ReportPrinter.ApplyFormatting(Writer, 0, 0)

		'Data for the printed report.
		For TermIndex = 1 To TotalColumns
			ProgressStep = 1
			' A term's share is N/4 times its Highs value squared; N = 8 and Highs = 3 give 2*9 =
			' 18.
			Share = RowCountN / 4 * Highs(TermIndex) * Highs(TermIndex)
			[Step] = Share
			TotalSquares += Share
			' Only terms whose text contains this marker string add to TotalShare.
			If InStr(Text(TermIndex), StringTable.GetString(800675)) > 0 Then TotalShare += Share

			' When StdDevMean is not positive, or ReplicateCount is zero, the ratio and the tail
			' both get the -1.7E+308 sentinel.
			If (StdDevMean > 0) Then
				SpreadValue = StdDevMean
				Scale = 1
				RatioLimit = ReplicateCount
				If (RatioLimit = 0) Then SpreadValue = 0

				If (SpreadValue > 0) Then
					RatioValue = [Step] / SpreadValue
					Scale = ProgressStep

					If (RatioValue > 0) Then
						' The tail is one minus FCdf at the ratio, with 1 and ReplicateCount as
						' its other arguments; a ratio that is not positive gives 1.
						MinRatio = 1 - NormalDistribution.FCdf(RatioValue, Scale, RatioLimit)
					Else
						MinRatio = 1
					End If
				Else
					RatioValue = -1.7E+308
					MinRatio = -1.7E+308
				End If
			Else
				RatioValue = -1.7E+308
				MinRatio = -1.7E+308
			End If
			Call ParseLine()

			' The ratio test against Epsilon comes before the tail test against LowerBound.
			If (RatioValue < ReportSettings.Epsilon) Then
				Token = StringTable.GetString(907556)
			ElseIf (MinRatio < LowerBound) Then
				Token = StringTable.GetString(199614)
			Else
				Token = StringTable.GetString(199621)
			End If

			Call ReportPrinter.WriteRow(CStr(TermIndex), 0, Summary, 0, StringTable.GetString(28070), 0, ValueFormatter.FormatValue([Step], Format), ZeroPad, ValueFormatter.FormatValue(RatioValue, StringTable.GetString(894086)), ZeroPad, ValueFormatter.FormatValue(MinRatio, StringTable.GetString(892355)), ZeroPad, Token, 0, Writer)

		Next TermIndex

		If (TrialCount > 1) Then
			' The pooled row is skipped when TrialCount is 1 or less, which avoids dividing by
			' zero.
			Share = TotalShare / (TrialCount - 1)
			Call ReportPrinter.WriteCells("", 0, StringTable.GetString(800675), 0, CStr(TrialCount - 1), 0, ValueFormatter.FormatValue(Share, Format), ZeroPad, Writer)
		End If

		Call ReportPrinter.WriteCells("", 0, StringTable.GetString(340974), 0, CStr(ReplicateCount), 0, ValueFormatter.FormatValue(StdDevMean, Format), ZeroPad, Writer)
		' TotalSquares began at Sum and has gained every term's share.
		Call ReportPrinter.WriteCells("", 0, StringTable.GetString(553682), 0, CStr(RowCountN - 1), 0, ValueFormatter.FormatValue(TotalSquares, Format), ZeroPad, Writer)

		Call ReportPrinter.WriteBlankLine(Writer)

		' UpperBound takes precedence over RepeatCount, so at most one note is written.
		If UpperBound > 0 Then
			Call ReportPrinter.WriteCells(StringTable.GetString(1021307), 0, Writer)
			Call ReportPrinter.WriteBlankLine(Writer)
		ElseIf (RepeatCount > 0) Then
			Call ReportPrinter.WriteCells(StringTable.GetString(1021434), 0, Writer)
			Call ReportPrinter.WriteBlankLine(Writer)
		End If

	End Sub


End Class
End Namespace
