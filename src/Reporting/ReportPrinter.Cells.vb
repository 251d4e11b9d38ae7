' Turns report values into display text and sends them, one row at a time, to lower-level line
' writers. The FormatValue overloads pick a string by the value's variant type and the cell kind's
' NumberType. The WriteCells overloads pack value/kind or value/format pairs into 1-based arrays
' and pass them on; the kind-based ones go to WriteFormattedLines and the format-based ones go to
' WriteSummaryLine. WriteCellRow and WriteWrappedText sit above them and decide when a long label
' or long text gets a line of its own. The section writers reset state.FirstSectionTitle to 0, and
' WriteSectionHeader reads it later.
Namespace Reporting
Partial Module ReportPrinter
	''' <summary>
	''' Strings pass through unchanged. Empty, Null, zero and non-numeric values all give an empty
	''' string, so a zero cell prints blank. For NumberType 2, a value below 1.0E+31 is narrowed to
	''' Single before formatting. Other types are formatted as they stand.
	''' </summary>
	Function FormatValue(value As Object, kind As ReportTypes.CellKind) As String
		Select Case VarType(value)
			Case VariantType.String
				Return CStr(value)
			Case VariantType.Empty, VariantType.Null
				Return ""
			Case Else
				If IsNumeric(value) Then
					If value <> 0 Then
						Select Case kind.NumberType
							Case 2
								' The test only bounds from above, so negative numbers also take
								' the Single path. A value such as 2.5E+31 returns the constant
								' 9.999E+32 converted to text.
								If value < 1.0E+31 Then
									Return Format(CSng(value), "")
								Else
									Return 9.999E+32
								End If
							Case Else
								Return Format(value, "")
						End Select
					Else
						Return ""
					End If
				Else
					Return ""
				End If
		End Select
	End Function
	''' <summary>
	''' Behaves like the two-argument overload, except that non-type-2 numbers use the caller's
	''' pattern. NumberType 2 still ignores the pattern.
	''' </summary>
	Function FormatValue(value As Object, kind As ReportTypes.CellKind, pattern As String) As String
		Select Case VarType(value)
			Case VariantType.String
				Return CStr(value)
			Case VariantType.Empty, VariantType.Null
				Return ""
			Case Else
				If IsNumeric(value) Then
					If value <> 0 Then
						Select Case kind.NumberType
							Case 2
								If value < 1.0E+31 Then
									Return Format(CSng(value), "")
								Else
									Return 9.999E+32
								End If
							Case Else
								Return Format(value, pattern)
						End Select
					Else
						Return ""
					End If
				Else
					Return ""
				End If
		End Select
	End Function
	''' <summary>
	''' Writes values(1) to values(columnCount) as one row, using format 0 for the label and the
	''' shared valueFormat for every other cell. Counts outside 2 to 9 write nothing. When the label
	''' is longer than labelWidth, it goes on its own line and the values follow under a blank first
	''' cell. For example, with labelWidth 10, "Total revenue" (13 characters) and columnCount 3,
	''' two lines are written.
	''' </summary>
	Sub WriteCellRow(ByRef columnCount As Integer, ByRef labelWidth As Integer, ByRef values() As Object, ByRef valueFormat As Integer, ByRef state As ReportTypes.HeType)
		Select Case columnCount
			Case 2
				If Len(values(1)) > labelWidth Then
					' The literal 0 is an Integer, so these calls resolve to the Integer-format
					' WriteCells overloads, which end in WriteSummaryLine.
					WriteCells(values(1), 0, state)
					WriteCells("", 0, values(2), valueFormat, state)
				Else
					WriteCells(values(1), 0, values(2), valueFormat, state)
				End If
			Case 3
				If Len(values(1)) > labelWidth Then
					WriteCells(values(1), 0, state)
					WriteCells("", 0, values(2), valueFormat, values(3), valueFormat, state)
				Else
					WriteCells(values(1), 0, values(2), valueFormat, values(3), valueFormat, state)
				End If
			Case 4
				If Len(values(1)) > labelWidth Then
					WriteCells(values(1), 0, state)
					WriteCells("", 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, state)
				Else
					WriteCells(values(1), 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, state)
				End If
			Case 5
				If Len(values(1)) > labelWidth Then
					WriteCells(values(1), 0, state)
					' The WriteCells overloads here take at most four pairs, so rows of five or
					' more columns go through WriteRow.
					WriteRow("", 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, values(5), valueFormat, state)
				Else
					WriteRow(values(1), 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, values(5), valueFormat, state)
				End If
			Case 6
				If Len(values(1)) > labelWidth Then
					WriteCells(values(1), 0, state)
					WriteRow("", 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, values(5), valueFormat, values(6), valueFormat, state)
				Else
					WriteRow(values(1), 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, values(5), valueFormat, values(6), valueFormat, state)
				End If
			Case 7
				If Len(values(1)) > labelWidth Then
					WriteCells(values(1), 0, state)
					WriteRow("", 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, values(5), valueFormat, values(6), valueFormat, values(7), valueFormat, state)
				Else
					WriteRow(values(1), 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, values(5), valueFormat, values(6), valueFormat, values(7), valueFormat, state)
				End If
			Case 8
				If Len(values(1)) > labelWidth Then
					WriteCells(values(1), 0, state)
					WriteRow("", 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, values(5), valueFormat, values(6), valueFormat, values(7), valueFormat, values(8), valueFormat, state)
				Else
					WriteRow(values(1), 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, values(5), valueFormat, values(6), valueFormat, values(7), valueFormat, values(8), valueFormat, state)
				End If
			Case 9
				If Len(values(1)) > labelWidth Then
					WriteCells(values(1), 0, state)
					WriteRow("", 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, values(5), valueFormat, values(6), valueFormat, values(7), valueFormat, values(8), valueFormat, values(9), valueFormat, state)
				Else
					WriteRow(values(1), 0, values(2), valueFormat, values(3), valueFormat, values(4), valueFormat, values(5), valueFormat, values(6), valueFormat, values(7), valueFormat, values(8), valueFormat, values(9), valueFormat, state)
				End If
		End Select
	End Sub
	''' <summary>
	''' Word-wraps cells(2) to width, with cells(1) as the label on the first line only.
	''' StringSplitter.SplitText returns the word count and fills words from index 1. Continuation
	''' lines start with an 11-space indent, and that indent counts toward width.
	''' </summary>
	Sub WriteWrappedText(ByRef width As Integer, ByRef cells() As Object, ByRef separator As String, ByRef state As ReportTypes.HeType)
		Dim words() As String, index As Integer, textLength As Integer, wordCount As Integer
		Dim line(2) As Object
		textLength = Len(cells(2))
		wordCount = StringSplitter.SplitText(cells(2), separator, words)
		' Text that already fits, or a single word that cannot be split, is written as is, even if
		' it is over-long.
		If textLength <= width Or wordCount = 1 Then
			WriteCells(cells(1), 0, cells(2), 0, state)
			Exit Sub
		End If
		line(1) = cells(1)
		' Current keeps a trailing separator so the next word can be appended directly, and that
		' separator counts in its length.
		Dim current As String = words(1) & separator
		For index = 2 To wordCount
			' If current is already over width (one long word), it is flushed without trying to
			' append the next word.
			If Len(current) <= width Then
				Dim candidate As String = current & words(index)
				If index < wordCount Then candidate &= separator
				' Example with width 20 and the words alpha beta gamma delta: current grows to
				' "alpha beta gamma " (17). Adding the last word, which gets no separator, makes
				' 22, so "alpha beta gamma " is written and current becomes eleven spaces plus
				' "delta".
				If Len(candidate) > width Then
					line(2) = current
					WriteCells(line(1), 0, line(2), 0, state)
					' Clearing the label keeps cells(1) on the first output line only.
					line(1) = ""
					current = Space(11) & words(index)
					If index < wordCount Then current &= separator
				Else
					current = candidate
				End If
			Else
				line(2) = current
				WriteCells(line(1), 0, line(2), 0, state)
				line(1) = ""
				current = Space(11) & words(index)
				If index < wordCount Then current &= separator
			End If
			' The loop is the only place lines are written, so the last word's line must be
			' flushed here.
			If index = wordCount Then
				line(2) = current
				WriteCells(line(1), 0, line(2), 0, state)
			End If
		Next index
	End Sub
	''' <summary>
	''' Single-value overload for the kind-based path. Like every WriteCells overload, it sizes the
	''' arrays one larger than the value count and leaves index 0 unused.
	''' </summary>
	Sub WriteCells(value As Object, kind As ReportTypes.CellKind, state As ReportTypes.HeType)
		Dim values(1) As Object, kinds(1) As ReportTypes.CellKind
		values(1) = value
		kinds(1) = kind
		WriteFormattedLines(values, kinds, state)
	End Sub
	Sub WriteCells(value As Object, valueFormat As Integer, state As ReportTypes.HeType)
		Dim values(1) As Object, formats(1) As Integer
		values(1) = value
		formats(1) = valueFormat
		WriteSummaryLine(values, formats, state)
	End Sub
	''' <summary>
	''' Builds a style from state.Bold, the default font name and size, and the given color, then
	''' appends the formatted value with False as the last argument.
	''' </summary>
	Sub WriteStyled(value As Object, valueFormat As Integer, textColor As Color, state As ReportTypes.HeType)
		Dim style As ReportTypes.CellKind
		style.Font.Bold = state.Bold
		style.Font.FontName = ReportSettings.DefaultFonts.Font.FontName
		style.Font.Size = ReportSettings.DefaultFonts.Font.Size
		style.ForeColor = textColor
		AppendStyledText(FormatValue(value, valueFormat), style, False)
	End Sub
	''' <summary>
	''' Same as WriteStyled, but appends a non-breaking space (ChrW(160)) to the text and passes
	''' True instead of False.
	''' </summary>
	Sub WriteStyledLine(value As Object, valueFormat As Integer, textColor As Color, state As ReportTypes.HeType)
		Dim style As ReportTypes.CellKind
		style.Font.Bold = state.Bold
		style.Font.FontName = ReportSettings.DefaultFonts.Font.FontName
		style.Font.Size = ReportSettings.DefaultFonts.Font.Size
		style.ForeColor = textColor
		AppendStyledText(FormatValue(value, valueFormat) & ChrW(160), style, True)
	End Sub
	''' <summary>
	''' Wraps a single value and format into 1-based arrays for WriteRedLine.
	''' </summary>
	Sub WriteCellValue(value As Object, valueFormat As Integer, state As ReportTypes.HeType)
		Dim values(1) As Object, formats(1) As Integer
		values(1) = value
		formats(1) = valueFormat
		WriteRedLine(values, formats, state)
	End Sub
	Sub WriteSection(title As Object, width As Integer, ByRef state As ReportTypes.HeType)
		WriteSection(title, "", width, state)
	End Sub
	''' <summary>
	''' The note goes to WriteSectionLine unchanged. Resetting FirstSectionTitle to 0 afterwards
	''' changes the caller's state, since state is ByRef.
	''' </summary>
	Sub WriteSection(title As Object, note As String, width As Integer, ByRef state As ReportTypes.HeType)
		Dim values(1) As Object, widths(1) As Integer
		values(1) = title
		widths(1) = width
		WriteSectionLine(values, note, widths, state)
		state.FirstSectionTitle = 0
	End Sub
	Sub WriteSectionTitle(title As Object, width As Integer, ByRef state As ReportTypes.HeType)
		WriteSectionTitle(title, "", width, state)
	End Sub
	''' <summary>
	''' Wraps a non-empty note in single spaces, so "Sales" with note "Q1" gives "Sales Q1 ". Title
	''' plus suffix is always passed as the note argument. Only when TitleMode is 0 does it also
	''' replace the cell value; otherwise the cell keeps the original title object.
	''' </summary>
	Sub WriteSectionTitle(title As Object, note As String, width As Integer, ByRef state As ReportTypes.HeType)
		Dim values(1) As Object
		values(1) = title
		Dim suffix As String, text As String = CStr(title)
		If note = "" Then
			suffix = ""
		Else
			suffix = " " & note & " "
		End If
		If ReportSettings.TitleMode = 0 Then values(1) = text & suffix
		Dim widths(1) As Integer
		widths(1) = width
		WriteSectionLine(values, text & suffix, widths, state)
		state.FirstSectionTitle = 0
	End Sub
	Sub WriteSectionHeader(title As Object, note As String, width As Integer, ByRef state As ReportTypes.HeType)
		' "(Cont.)" is added whenever FirstSectionTitle is 0, which every WriteSection and
		' WriteSectionTitle call leaves it at.
		WriteSectionTitle(title & If(state.FirstSectionTitle <> 0, "", "(Cont.)"), note, width, state)
	End Sub
	''' <summary>
	''' Two-pair kind overload; the CellKind arguments are copied into kinds(1) and kinds(2) in call
	''' order.
	''' </summary>
	Sub WriteCells(value1 As Object, kind1 As ReportTypes.CellKind, value2 As Object, kind2 As ReportTypes.CellKind, state As ReportTypes.HeType)
		Dim values(2) As Object
		values(1) = value1
		values(2) = value2
		Dim kinds(2) As ReportTypes.CellKind
		kinds(1) = kind1
		kinds(2) = kind2
		WriteFormattedLines(values, kinds, state)
	End Sub
	''' <summary>
	''' Two-pair format overload, used by WriteCellRow and WriteWrappedText when the label and value
	''' share one line.
	''' </summary>
	Sub WriteCells(value1 As Object, format1 As Integer, value2 As Object, format2 As Integer, state As ReportTypes.HeType)
		Dim values(2) As Object
		values(1) = value1
		values(2) = value2
		Dim formats(2) As Integer
		formats(1) = format1
		formats(2) = format2
		WriteSummaryLine(values, formats, state)
	End Sub
	Sub WriteCells(value1 As Object, kind1 As ReportTypes.CellKind, value2 As Object, kind2 As ReportTypes.CellKind, value3 As Object, kind3 As ReportTypes.CellKind, state As ReportTypes.HeType)
		Dim values(3) As Object
		values(1) = value1
		values(2) = value2
		values(3) = value3
		Dim kinds(3) As ReportTypes.CellKind
		kinds(1) = kind1
		kinds(2) = kind2
		kinds(3) = kind3
		WriteFormattedLines(values, kinds, state)
	End Sub
	Sub WriteCells(value1 As Object, format1 As Integer, value2 As Object, format2 As Integer, value3 As Object, format3 As Integer, state As ReportTypes.HeType)
		Dim values(3) As Object
		values(1) = value1
		values(2) = value2
		values(3) = value3
		Dim formats(3) As Integer
		formats(1) = format1
		formats(2) = format2
		formats(3) = format3
		WriteSummaryLine(values, formats, state)
	End Sub
	''' <summary>
	''' Four-pair kind overload, the widest on this path; rows with more cells need another writer.
	''' </summary>
	Sub WriteCells(value1 As Object, kind1 As ReportTypes.CellKind, value2 As Object, kind2 As ReportTypes.CellKind, value3 As Object, kind3 As ReportTypes.CellKind, value4 As Object, kind4 As ReportTypes.CellKind, state As ReportTypes.HeType)
		Dim values(4) As Object
		values(1) = value1
		values(2) = value2
		values(3) = value3
		values(4) = value4
		Dim kinds(4) As ReportTypes.CellKind
		kinds(1) = kind1
		kinds(2) = kind2
		kinds(3) = kind3
		kinds(4) = kind4
		WriteFormattedLines(values, kinds, state)
	End Sub
	''' <summary>
	''' Four-pair format overload, which WriteCellRow reaches for columnCount 4 after the label
	''' cell.
	''' </summary>
	Sub WriteCells(value1 As Object, format1 As Integer, value2 As Object, format2 As Integer, value3 As Object, format3 As Integer, value4 As Object, format4 As Integer, state As ReportTypes.HeType)
		Dim values(4) As Object
		values(1) = value1
		values(2) = value2
		values(3) = value3
		values(4) = value4
		Dim formats(4) As Integer
		formats(1) = format1
		formats(2) = format2
		formats(3) = format3
		formats(4) = format4
		WriteSummaryLine(values, formats, state)
	End Sub
End Module
End Namespace
