' Builds a report table of per-term statistics: a header, a row for the mean with its standard
' error, then one row per column term. BuildReport reads StdDevMean, Counts and RepeatCount, which
' LoadSectionData sets from the term numbers in Comment, so LoadSectionData runs first. ParseLine
' forms each row label. State passes through shared fields such as TermIndex, Rank and Summary.
Namespace Reporting
Partial Friend NotInheritable Class ExperimentReport
	
	' Variables for Section Title tags in Report


	' Sections in Report

	Private Sub BuildReport()
		ReportSettings.PageLayout.OutputWidth = 12
		ReportPrinter.ApplyFormatting(Writer, 1, 1)
		Writer.FirstSectionTitle = 1
		ReportPrinter.WriteSectionTitle(Titles(5) & Factors(1).VarName, 0, Writer)
		ReportPrinter.AddSectionEntry(1, 5, [Option], Sections)
		ReportPrinter.WriteBlankLine(Writer)
		ReportPrinter.ApplyTabStops(Rulers(2), Writer)
		ReportPrinter.ApplyFormatting(Writer, 0, 0)
		ReportPrinter.ApplyFormatting(Writer, 1, 1)
		ReportPrinter.ApplyTabStops(Rulers(4), Writer)
		ReportPrinter.WriteRow(StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, "", 0, "", 0, StringTable.GetString(844446), 0, StringTable.GetString(128886), 0, Writer)
		ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(64943), 0, StringTable.GetString(1021100), 0, StringTable.GetString(1021113), 0, StringTable.GetString(799531), 0, StringTable.GetString(340974), 0, Writer)
		ReportPrinter.ApplyFormatting(Writer, 0, 0)
		If RowCountN > 0 Then
			' Standard error of the mean is sqrt(variance / N), e.g. StdDevMean 8 and RowCountN 2
			' give 2; zero rows give 0 instead of dividing by zero.
			StdError = Math.Sqrt(StdDevMean / RowCountN)
		Else
			StdError = 0
		End If
		ReportPrinter.WriteRow(StringTable.GetString(5586), 0, StringTable.GetString(1021126), 0, "", 0, "", 0, ValueFormatter.FormatValue(Mean, NumberFormat), ZeroPad, ValueFormatter.FormatValue(StdError, NumberFormat), ZeroPad, Writer)
		If StdDevMean > 0 Then
			' Each term uses sqrt(4 × variance / N), e.g. StdDevMean 2 and RowCountN 8 give 1.
			StdError = Math.Sqrt(4 * StdDevMean / RowCountN)
		Else
			StdError = 0
		End If
		' TermIndex is a shared field, so ParseLine reads the current term through it.
		For TermIndex = 1 To TotalColumns
			ParseLine()
			ReportPrinter.WriteRow(CStr(TermIndex), 0, Summary, 0, ValueFormatter.FormatValue(Averages(TermIndex), NumberFormat), ZeroPad, ValueFormatter.FormatValue(Spread(TermIndex), NumberFormat), ZeroPad, ValueFormatter.FormatValue(Highs(TermIndex), NumberFormat), ZeroPad, ValueFormatter.FormatValue(StdError, NumberFormat), ZeroPad, Writer)
		Next
		ReportPrinter.WriteBlankLine(Writer)
	End Sub

	Private Sub ParseLine()
		Summary = Text(TermIndex)
		' The label is cut before the first separator; a separator at position 1 leaves it whole.
		Rank = InStr(Summary, StringTable.GetString(433444))
		If Rank > 1 Then
			Summary = Left(Summary, Rank - 1)
		End If
		If Len(Summary) = 1 Then
			' A single-letter label maps to a factor number by character code, "A" to 1 and "C" to
			' 3, used only when below SheetColumnCount.
			SuffixLength = Asc(Summary) - 64
			If SuffixLength > 0 And SuffixLength < ReportSettings.SheetColumnCount Then
				Summary = Summary & StringTable.GetString(49370) & FactorsByIndex(SuffixLength).VarName & StringTable.GetString(36888)
			End If
		End If
		If RepeatCount > 0 Then
			' Rank is reused as the loop counter; the marker is appended at most once when the
			' term appears in Counts.
			For Rank = 1 To RepeatCount
				If Counts(Rank) = TermIndex Then
					Summary &= StringTable.GetString(193246)
					Exit For
				End If
			Next
		End If
	End Sub

	Private Sub LoadSectionData()
		RepeatCount = 0
		' Four separator strings are replaced by one common string so SplitWords sees a single
		' delimiter.
		If Len(Comment) > 0 Then
			Comment = UCase(Comment)
			Comment = ValueFormatter.ResolveLabel(1, Comment, StringTable.GetString(433444), StringTable.GetString(50054))
			Comment = ValueFormatter.ResolveLabel(1, Comment, StringTable.GetString(37148), StringTable.GetString(50054))
			Comment = ValueFormatter.ResolveLabel(1, Comment, StringTable.GetString(76846), StringTable.GetString(50054))
			Comment = ValueFormatter.ResolveLabel(1, Comment, DataTypes.InteractionSymbol, StringTable.GetString(50054))
			ReDim Keys(1)
			ColumnNo = StringSplitter.SplitWords(Comment, Keys)
			ReDim Counts(TotalColumns + 5000)
			RepeatCount = 0
			ProgressReporter.DoEvents()
			For Rank = 1 To ColumnNo
				SecondTerm = MathHelper.ParseNumber(Keys(Rank))
				' An out-of-range number sets ErrorMessage and returns at once, skipping the
				' pooling below.
				If SecondTerm < 1 Or SecondTerm > TotalColumns Then
					ErrorMessage = StringTable.GetString(1021147) & Keys(Rank) & StringTable.GetString(1021174)
					Exit Sub
				End If
				RepeatCount += 1
				Counts(RepeatCount) = CInt(SecondTerm)
			Next
		End If
		FirstTerm = 0
		If RepeatCount > 0 Then
			For TermIndex = 1 To RepeatCount
				' Each listed term adds N/4 × Highs², e.g. N 8 and Highs 3 add 18.
				FirstTerm += RowCountN / 4 * Highs(Counts(TermIndex)) * Highs(Counts(TermIndex))
			Next
		End If
		' Residual count is N minus (TotalColumns + 1), e.g. 16 rows and 7 columns give 8.
		ReplicateCount = RowCountN - (TotalColumns + 1)
		If ReplicateCount = 0 Then
			StdDevMean = 0
		End If
		If UpperBound > 0 Then
			StdDevMean = UpperBound
			ReplicateCount = CInt(Math.Abs(MathHelper.ReadDouble(Items(131).ParagraphValues(0))))
		ElseIf RepeatCount > 0 Then
			' Pooled variance is (variance × count + FirstTerm) / (count + RepeatCount), e.g. (2×8
			' + 18) / 9 ≈ 3.78.
			StdDevMean = StdDevMean * ReplicateCount + FirstTerm
			ReplicateCount += RepeatCount
			StdDevMean /= ReplicateCount
		End If
	End Sub

End Class
End Namespace
