' Writes one report section describing the experiment's factors. It sets the output width from
' MaxParts, writes the title block and a section title, then builds a summary sentence from
' Replicates, 2 raised to CellLimit, Offset and TrialCount. When CellLimit is positive, two
' further titled blocks list the level names and the lettered terms. When ThirdFactorCount is
' positive, the selected codes are listed, sorted and grouped by length. ApplyFormatting(1, 1)
' wraps each heading and ApplyFormatting(0, 0) restores body text, while Summary and Lines serve
' as shared scratch space and are cleared after each write.
Namespace Reporting
Partial Friend NotInheritable Class ExperimentReport

#Region " Other Stuff "

	Private Sub WriteFactorSection()

		' Width grows by one column per part, so a MaxParts of 5 gives an output width of 17.
		ReportSettings.PageLayout.OutputWidth = 12 + MaxParts
		Call ReportPrinter.WriteTitleBlock(Writer)
		Call ReportPrinter.ApplyFormatting(Writer, 1, 1)
		Call ReportPrinter.ApplyTabStops(Rulers(2), Writer)
		Writer.FirstSectionTitle = 1
		Call ReportPrinter.WriteSectionTitle(Titles(7), 0, Writer)
		Call ReportPrinter.AddSectionEntry(1, 7, [Option], Sections)
		Call ReportPrinter.ApplyFormatting(Writer, 0, 0)

		Summary = Trim(CStr(Replicates)) & StringTable.GetString(233980) & CStr(2 ^ CellLimit) & StringTable.GetString(1021566) _
		  & CStr(Offset) & StringTable.GetString(1021599)

		If TrialCount = 1 Then
			Summary &= StringTable.GetString(198807)
		Else
			' The per-trial figure uses floating division, RowCountN / TrialCount / Replicates;
			' for example, 48 rows, 2 trials and 3 replicates print as 8.
			Summary = Summary & StringTable.GetString(558382) & CStr(TrialCount) _
			  & StringTable.GetString(1021616) & CStr(RowCountN / TrialCount / Replicates) & StringTable.GetString(1021639)
		End If
		Call ReportPrinter.WriteCells(Summary, 0, Writer)
		Summary = ""

		Call ReportPrinter.WriteBlankLine(Writer)


		If CellLimit > 0 Then
			Call ReportPrinter.ApplyFormatting(Writer, 1, 1)
			Call ReportPrinter.WriteCells(Titles(8), 0, Writer)
			Call ReportPrinter.AddSectionEntry(1, 8, [Option], Sections)
			Call ReportPrinter.ApplyFormatting(Writer, 0, 0)

			Summary = StringTable.GetString(1021652)
			For Labels = 1 To MaxParts
				Summary &= LevelNames(Labels)
				If Labels < MaxParts Then
					Summary &= StringTable.GetString(567839)
				End If
				' Once the accumulated text passes 70 characters it is flushed, so a long list of
				' level names wraps over several written lines. The write after the loop prints
				' whatever remains, which may be empty.
				If Len(Summary) > 70 Then
					Call ReportPrinter.WriteCells(Summary, 0, Writer)
					Summary = ""
				End If
			Next Labels
			Call ReportPrinter.WriteCells(Summary, 0, Writer)
			Summary = ""
			Call ReportPrinter.WriteBlankLine(Writer)

			Call ReportPrinter.ApplyFormatting(Writer, 1, 1)
			Call ReportPrinter.WriteCells(Titles(9), 0, Writer)
			Call ReportPrinter.AddSectionEntry(1, 9, [Option], Sections)
			Call ReportPrinter.ApplyFormatting(Writer, 0, 0)

			Summary = StringTable.GetString(1021661)
			For Labels = 1 To EffectiveLevels
				' Level letters start at A, since Chr(1 + 64) is "A", so an EffectiveLevels of 3
				' gives A, B and C.
				Summary = Summary & Chr(Labels + 64) & StringTable.GetString(50054)
			Next Labels

			Summary &= StringTable.GetString(1021718)

			Call ReportPrinter.WriteCells(Summary, 0, Writer)
			Call ReportPrinter.WriteCells(StringTable.GetString(1021723), 0, Writer)
			Call ReportPrinter.WriteCells(StringTable.GetString(1021828), 0, Writer)
			Summary = ""

			For TermIndex = 1 To CellLimit
				' Term letters continue after the level letters, so with 3 levels term 1 is D.
				' Left drops the last character of each name, so every name needs at least one
				' character.
				Summary = Summary & Chr(EffectiveLevels + 64 + TermIndex) & StringTable.GetString(231553) _
				  & Left(Names(TermIndex), Len(Names(TermIndex)) - 1) & StringTable.GetString(50054)
			Next TermIndex
			Call ReportPrinter.WriteCells(Summary, 0, Writer)
			Call ReportPrinter.WriteBlankLine(Writer)
		End If


		If ThirdFactorCount > 0 Then
			Call ReportPrinter.ApplyFormatting(Writer, 1, 1)
			Call ReportPrinter.WriteCells(StringTable.GetString(1021895), 0, Writer)
			Call ReportPrinter.ApplyFormatting(Writer, 0, 0)

			If SelectedCount > 0 Then
				ReDim Lines(SelectedCount)
				MaxLabelLength = 0
				For RepeatIndex = 1 To SelectedCount
					Lines(RepeatIndex) = Codes(Selected(RepeatIndex))
					LabelLength = Len(Lines(RepeatIndex))
					If LabelLength > MaxLabelLength Then
						MaxLabelLength = LabelLength
					End If
				Next RepeatIndex

				Call ArraySorter.Sort(SelectedCount, Lines)

				Summary = ""
				' The sorted codes are emitted grouped by length, shortest first, and keep their
				' sorted order within each length. A code of length zero is never emitted.
				For TermIndex = 1 To MaxLabelLength
					For RepeatIndex = 1 To SelectedCount
						If Len(Lines(RepeatIndex)) = TermIndex Then
							Summary = Summary & Lines(RepeatIndex) & StringTable.GetString(50054)
						End If
					Next RepeatIndex
				Next TermIndex
				Erase Lines

				Call ReportPrinter.WriteCells(Summary, 0, Writer)
				Summary = ""
			End If
			Call ReportPrinter.WriteBlankLine(Writer)
		End If

	End Sub

#End Region

End Class
End Namespace
