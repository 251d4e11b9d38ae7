' Writes comparison tables that set each item against the entry at DataTypes(LabelIndex),
' spreading the compared XSim columns over successive tables of four. BuildComparison splits the
' columns into chunks by filling RowMap, then calls BuildRows once per chunk. BuildRows prints one
' row per item and calls WriteHeaderSection whenever IsBlockStart is 0, which happens at the start
' of a chunk and after the page count passes PageLimit. WriteHeaderSection prints the titles, the
' column captions and the reference row, then sets IsBlockStart to 1. The shared RowValues array
' is rebuilt for every row.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder21

	Private Sub WriteHeaderSection()
		ReportPrinter.ApplyTabStops(_rulers(1), Sheet)
		Sheet.TitleRuler = _rulers(1)
		ReportSettings.PageLayout.OutputWidth = 8 + RowCount2
		ReportPrinter.WriteTitleBlock(Sheet)
		ReportPrinter.ApplyTabStops(_rulers(1), Sheet)

		' RowValues runs from 0 to 9, but only slots 1 to 7 are printed: slot 1 holds the first
		' caption, slot 3 the summary caption and slots 4 to 7 the captions of the chunk's mapped
		' columns.
		RowValues = New Object(9) {}
		If CurrentRecord.Count > 0 Then
			RowValues(1) = CurrentRecord.Caption
		Else
			RowValues(1) = StringTable.GetString(553675)
		End If
		RowValues(3) = SummaryRecord.Caption

		' RowMap entries of 0 mark unused trailing slots in the last chunk, so their captions stay
		' Nothing.
		For ColumnIndex = 1 To RowCount
			If RowMap(ColumnIndex) > 0 Then
				RowValues(ColumnIndex + 3) = Records(RowMap(ColumnIndex)).Caption
			End If
		Next

		ReportPrinter.ApplyFormatting(Sheet, 1, 1)

		If LabelCount > 1 Then
			FooterLine = StringTable.GetString(948984) & DataTypes(LabelIndex).Label(0) & FooterText
		Else
			FooterLine = StringTable.GetString(581947) & FooterText
		End If

		' BuildRows resets FooterWritten at each chunk, so the first header of a chunk gets the
		' plain footer line, and a header reprinted after a page break in the same chunk gets the
		' string 341581 appended.
		If FooterWritten = 0 Then
			FooterWritten = 1
		Else
			FooterLine = FooterLine & StringTable.GetString(341581)
		End If

		ReportPrinter.WriteSectionTitle(FooterLine, 0, Sheet)

		ReportPrinter.WriteBlankLine(Sheet)

		ReportPrinter.ApplyTabStops(_rulers(2), Sheet)
		ReportPrinter.ApplyFormatting(Sheet, 1, 1)

		If TitleEnabled = 1 Then
			SubtitleText = StringTable.GetString(1290177)
		Else
			SubtitleText = ""
		End If

		' Modes 0 and 1 differ only in the title string; any other mode picks its title by
		' HasNote, and all of them label column 2 for the rows below.
		Select Case ReportMode
			Case 0
				ReportPrinter.WriteRow("", 0, StringTable.GetString(1290202), 0, SubtitleText, 0, "", 0, "", 0, "", 0, "", 0, Sheet)
				RowValues(2) = StringTable.GetString(807881)
			Case 1
				ReportPrinter.WriteRow("", 0, StringTable.GetString(1290221), 0, SubtitleText, 0, "", 0, "", 0, "", 0, "", 0, Sheet)
				RowValues(2) = StringTable.GetString(807881)
			Case Else
				If HasNote Then
					ReportPrinter.WriteRow("", 0, StringTable.GetString(1290240), 0, SubtitleText, 0, "", 0, "", 0, "", 0, "", 0, Sheet)
				Else
					ReportPrinter.WriteRow("", 0, StringTable.GetString(948322), 0, SubtitleText, 0, "", 0, "", 0, "", 0, "", 0, Sheet)
				End If

				RowValues(2) = StringTable.GetString(1290269)
		End Select
		ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), 0, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, RowValues(7), 0, Sheet)
		ReportPrinter.ApplyFormatting(Sheet, 0, 0)

		RowValues = New Object(9) {}

		' This row shows the reference entry's own values under each caption, so the items below
		' can be compared with it; its date cell comes from DateValue rather than from XSim.
		RowValues(1) = ElideText(DataTypes(LabelIndex).Label(0), DistanceIndex, FooterRowEnd, FooterColumnEnd)
		For ColumnIndex = 1 To RowCount
			If RowMap(ColumnIndex) > 0 Then
				If UseDateColumn Then
					If RowMap(ColumnIndex) = DateXSimIndex Then
						If HasNote Then
							NoteSuffix = StringTable.GetString(193246)
						Else
							NoteSuffix = ""
						End If
						RowValues(ColumnIndex + 3) = Date.FromOADate(DateValue).ToString(DateFormat) & NoteSuffix
					Else
						RowValues(ColumnIndex + 3) = DataTypes(LabelIndex).XSim(RowMap(ColumnIndex))
					End If
				Else
					RowValues(ColumnIndex + 3) = DataTypes(LabelIndex).XSim(RowMap(ColumnIndex))
				End If

			End If
		Next

		ReportPrinter.WriteRow(RowValues(1), 2, "", 2, "", 2, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, RowValues(7), 0, Sheet)

		' Setting IsBlockStart to 1 stops BuildRows from reprinting this header until the page
		' count exceeds PageLimit.
		IsBlockStart = 1

	End Sub

	Private Sub BuildComparison()

		' Each table shows four compared columns; RowMap(0) is never used.
		RowCount = 4

		ReDim RowMap(RowCount)

		FooterWritten = 0

		Sheet.FirstSectionTitle = 1

		' Each pass maps four consecutive column indexes. For example, with DateXSimIndex 10 the
		' passes start at 1, 5 and 9, and the last pass maps 9, 10, 0, 0.
		For _rulerOffset = 1 To DateXSimIndex Step RowCount

			For RowIndex = 1 To RowCount

				RowMap(RowIndex) = _rulerOffset + RowIndex - 1
				If RowMap(RowIndex) > DateXSimIndex Then
					RowMap(RowIndex) = 0
				End If

			Next

			' Only chunks after the first carry the continuation text into their footer line.
			If _rulerOffset > 1 Then
				FooterText = StringTable.GetString(341581)
			Else
				FooterText = ""
			End If

			BuildRows()

		Next

		If HasNote AndAlso UseDateColumn Then
			ReportPrinter.WriteCells(StringTable.GetString(1290124) & ExportNote & StringTable.GetString(557114), 0, Sheet)
		End If

		' Prints a legend: row 0 gives the reference label, and rows 1 to RowCount2 give each
		' item's label in the same order as the tables.
		If _columnSpan Then

			IsBlockStart = 0

			FooterWritten = 0

			ReportPrinter.WriteBlankLine(Sheet)
			ReportPrinter.WriteBlankLine(Sheet)

			For RowIndex = 0 To RowCount2

				If IsBlockStart = 0 Then
					WriteHeader()
				End If

				RowValues = New Object(2) {}

				If RowIndex = 0 Then
					RowValues(1) = StringTable.GetString(913405)
					RowValues(2) = DataTypes(LabelIndex).Label(0)
				Else
					RowValues(1) = StringTable.GetString(1290292) & RowIndex
					CurrentItemId = ItemIndexes(RowIndex)
					RowValues(2) = Items(CurrentItemId).Label(0)
				End If

				ReportPrinter.WriteCells(RowValues(1), 0, RowValues(2), 0, Sheet)

				If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
					IsBlockStart = 0
				End If

			Next

		End If

		ReportPrinter.WriteBlankLine(Sheet)

		ReportPrinter.WriteBlankLine(Sheet)

	End Sub

	Private Sub BuildRows()

		' Clearing both flags forces a fresh header and a plain footer at the start of every
		' chunk.
		IsBlockStart = 0

		FooterWritten = 0

		For RowIndex = 1 To RowCount2

			If IsBlockStart = 0 Then
				WriteHeaderSection()
			End If

			CurrentItemId = ItemIndexes(RowIndex)

			RowValues = New Object(9) {}

			RowValues(1) = ElideText(Items(CurrentItemId).Label(0), DistanceIndex, FooterRowEnd, FooterColumnEnd)

			' Mode 0 prints the Euclidean distance and mode 1 prints the Minkowski distance times
			' 100. Other modes print how far below BaseValue the Euclidean distance lies, as a
			' percentage; for example, BaseValue 50 and distance 40 give 20. When BaseValue is not
			' positive, the cell stays empty.
			Select Case ReportMode
				Case 0
					RowValues(2) = ValueFormatter.FormatValue(Items(CurrentItemId).DistanceEucl, ReportSettings.NumberFormats(DistanceUnitIndex))
				Case 1
					RowValues(2) = ValueFormatter.FormatValue(100 * Items(CurrentItemId).DistanceMink, ReportSettings.NumberFormats(DistanceUnitIndex)) & StringTable.GetString(29085)
				Case Else
					If BaseValue > 0 Then
						RowValues(2) = ValueFormatter.FormatValue((BaseValue - Items(CurrentItemId).DistanceEucl) / BaseValue * 100, ReportSettings.NumberFormats(PercentUnitIndex)) & StringTable.GetString(29085)
					End If
			End Select

			RowValues(3) = ValueFormatter.FormatValue(Items(CurrentItemId).SalePrice, PriceFormat)

			' Zeros in RowMap only follow the real columns, so the first zero ends the row.
			For ColumnIndex = 1 To RowCount

				If RowMap(ColumnIndex) <= 0 Then
					Exit For
				End If

				If UseDateColumn Then
					If RowMap(ColumnIndex) = DateXSimIndex Then
						' The date column holds an OLE Automation date number, which is converted
						' before formatting.
						RowValues(ColumnIndex + 3) = Date.FromOADate(Items(CurrentItemId).XSim(RowMap(ColumnIndex))).ToString(DateFormat)
					Else
						RowValues(ColumnIndex + 3) = Items(CurrentItemId).XSim(RowMap(ColumnIndex))
					End If
				Else
					RowValues(ColumnIndex + 3) = Items(CurrentItemId).XSim(RowMap(ColumnIndex))
				End If

			Next

			ReportPrinter.WriteRow(RowValues(1), 2, RowValues(2), 2, RowValues(3), 2, RowValues(4), 2, RowValues(5), 2, RowValues(6), 2, RowValues(7), 2, Sheet)

			If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
				IsBlockStart = 0
			End If

		Next

		' In the percentage mode the note states the BaseValue the percentages were measured
		' against.
		If HasNote AndAlso ReportMode = 2 Then
			ReportPrinter.WriteBlankLine(Sheet)
			ReportPrinter.WriteCells(StringTable.GetString(1290313) & BaseValue & StringTable.GetString(1290507) & BaseValue & StringTable.GetString(198807), 0, Sheet)
		End If

	End Sub

End Class
End Namespace
