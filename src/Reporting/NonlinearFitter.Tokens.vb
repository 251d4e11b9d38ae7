' Turns formula text into tokens, reorders those tokens into postfix form, and clamps parameter
' estimates to their bounds. The token readers share a cursor: each scans FormulaText from the
' character after CharPosition, grows CurrentChar, advances CharPosition and stores the finished
' token in InputTokens after incrementing LoopIndex. A reader that rejects its input sets
' ErrorMessage and returns early. ConvertToPostfix signals a broken operator stack by raising
' error 244. ConvertToPostfix reuses LoopIndex as its own counter over InputTokens 1 to
' TokenCount, so token reading must be finished before it runs.
Namespace Reporting
Partial Friend NotInheritable Class NonlinearFitter

#Region "Methods"

	''' <summary>
	''' OperatorStackDepth is the next free slot, so the top of the stack sits at depth minus one.
	''' For a + b, where a and b classify as directly output kinds, the output is a, b, +. The final
	''' drain then also emits the never-pushed slot 0, which leaves OutputTokenCount at 5 and
	''' TokenTotal at 3, so TokenTotal excludes that slot-0 entry.
	''' </summary>
	Private Sub ConvertToPostfix()
		LoopIndex = 1
		OutputTokenCount = 1
		OperatorStackDepth = 1
		OutputValueCount = 1
		While LoopIndex <= TokenCount
			CurrentToken = InputTokens(LoopIndex)
			ClassifyFirstToken()
			If CurrentTokenKind = StringTable.GetString(191240) Or CurrentTokenKind = StringTable.GetString(352845) Then
				OutputTokens(OutputTokenCount) = CurrentToken
				OutputTokenCount = OutputTokenCount + 1
			Else
				If CurrentToken = StringTable.GetString(37189) Then
					OperatorStack(OperatorStackDepth) = CurrentToken
					OperatorStackDepth = OperatorStackDepth + 1
				ElseIf CurrentToken = StringTable.GetString(36888) Then 'If prostr is ')
					OperatorStackDepth = OperatorStackDepth - 1
					If OperatorStackDepth < 0 Then
						Error 244
					End If
					Do While OperatorStack(OperatorStackDepth) <> StringTable.GetString(37189) And OperatorStack(OperatorStackDepth) <> DataTypes.InteractionSymbol
						OutputTokens(OutputTokenCount) = OperatorStack(OperatorStackDepth)
						OutputTokenCount = OutputTokenCount + 1
						OperatorStackDepth = OperatorStackDepth - 1
						If OperatorStackDepth < 0 Then
							Error 244
						End If
					Loop
				Else
					' Operators pop while the top has equal or higher precedence, which makes
					' equal-precedence operators left-associative. Precedence comes from the
					' position of the token's first character in OperatorChars. The clamp keeps
					' the peek index at 1 or above when the stack is empty.
					StackTopIndex = OperatorStackDepth - 1
					If StackTopIndex < 1 Then StackTopIndex = 1
					StackTopToken = OperatorStack(StackTopIndex)
					OperatorPrecedence = OperatorPrecedenceTable(InStr(OperatorChars, Left(CurrentToken, 1)))
					Do While OperatorPrecedenceTable(InStr(OperatorChars, Left(StackTopToken, 1))) >= OperatorPrecedence And OperatorStackDepth > 1 And StackTopToken <> StringTable.GetString(36888) And StackTopToken <> StringTable.GetString(37189) And StackTopToken <> DataTypes.InteractionSymbol
						OutputTokens(OutputTokenCount) = StackTopToken
						OutputTokenCount = OutputTokenCount + 1
						OperatorStackDepth = OperatorStackDepth - 1
						If OperatorStackDepth < 0 Then
							Error 244
						End If
						StackTopToken = OperatorStack(OperatorStackDepth)
						StackTopIndex = OperatorStackDepth - 1
						If StackTopIndex < 1 Then StackTopIndex = 1
						StackTopToken = OperatorStack(StackTopIndex)
					Loop
					OperatorStack(OperatorStackDepth) = CurrentToken
					OperatorStackDepth = OperatorStackDepth + 1
				End If
			End If
			LoopIndex = LoopIndex + 1
		End While
		' Decrements before reading, so slots down to and including 0 are emitted, although no
		' push ever fills slot 0.
		Do While OperatorStackDepth > 0
			OperatorStackDepth = OperatorStackDepth - 1
			OutputTokens(OutputTokenCount) = OperatorStack(OperatorStackDepth)
			OutputTokenCount = OutputTokenCount + 1
		Loop
		TokenTotal = OutputTokenCount - 2
	End Sub

	''' <summary>
	''' Appends characters from the allowed set onto CurrentChar, which may already hold a first
	''' character. A character equal to the string tested inside the loop also pulls in the
	''' character after it, unchecked. The final increment steps past the first character outside
	''' the set.
	''' </summary>
	Private Sub ReadNextToken()
		SpareCounter04 = Len(FormulaText)
		SpareText01 = Mid(FormulaText, CharPosition + 1, 1)
		Dim validChars As String = StringTable.GetString(341362) + ReportSettings.PlaceholderPrefix + StringTable.GetString(927148)
		While InStr(validChars, SpareText01) > 0 And SpareCounter04 >= CharPosition
			CurrentChar = CurrentChar & SpareText01
			CharPosition = CharPosition + 1
			If SpareText01 = StringTable.GetString(473779) Then
				CurrentChar = CurrentChar & Mid(FormulaText, CharPosition + 1, 1)
				CharPosition = CharPosition + 1
			End If
			SpareText01 = Mid(FormulaText, CharPosition + 1, 1)
		End While
		CharPosition = CharPosition + 1
		LoopIndex = LoopIndex + 1
		InputTokens(LoopIndex) = CurrentChar
		' A token that is only the placeholder prefix becomes the text of -1.7E+308, a value near
		' the most negative Double.
		If InputTokens(LoopIndex) = ReportSettings.PlaceholderPrefix Then
			InputTokens(LoopIndex) = Trim(CStr(-1.7E+308))
		End If
		' The token is stored before this check, so a rejected token still stays in InputTokens.
		ValueFormatter.CountOccurrences(CurrentChar, StringTable.GetString(561188), ArgumentIndex)
		If ArgumentIndex > 1 Then
			ErrorMessage = StringTable.GetString(811239)
			Exit Sub
		End If
	End Sub

	''' <summary>
	''' Unless CurrentChar is the closing token, following characters from a three-character set are
	''' joined into one operator, and a repeated character is rejected. Each accepted pair has two
	''' spellings that map to one token; any other result longer than one character is an error. On
	''' either error, the token is not stored and the cursor skips its final step.
	''' </summary>
	Private Sub ReadRelationalOperator()
		If CurrentChar <> StringTable.GetString(36888) Then
			SpareText01 = Mid(FormulaText, CharPosition + 1, 1)
			Do While SpareText01 = StringTable.GetString(231553) Or SpareText01 = StringTable.GetString(233992) Or SpareText01 = StringTable.GetString(233989)
				If CurrentChar = SpareText01 Then
					ErrorMessage = StringTable.GetString(927422) + SpareText01 + StringTable.GetString(927441)
					Exit Sub
				End If
				CurrentChar = CurrentChar & SpareText01
				CharPosition = CharPosition + 1
				SpareText01 = Mid(FormulaText, CharPosition + 1, 1)
			Loop
			If CurrentChar = StringTable.GetString(926748) Or CurrentChar = StringTable.GetString(437567) Then
				CurrentChar = StringTable.GetString(1069205)
			ElseIf CurrentChar = StringTable.GetString(926753) Or CurrentChar = StringTable.GetString(437572) Then
				CurrentChar = StringTable.GetString(341294)
			ElseIf CurrentChar = StringTable.GetString(926758) Or CurrentChar = StringTable.GetString(437577) Then
				CurrentChar = StringTable.GetString(925432)
			ElseIf Not Len(CurrentChar) <= 1 Then
				ErrorMessage = StringTable.GetString(811379)
				Exit Sub
			End If
		End If
		CharPosition = CharPosition + 1
		LoopIndex = LoopIndex + 1
		InputTokens(LoopIndex) = CurrentChar
	End Sub

	''' <summary>
	''' The untrimmed text goes into InputTokens, while the trimmed and parsed integer goes into
	''' VariableOrder. VariableCount grows even when the range check then fails.
	''' </summary>
	Private Sub ReadNumericIndex()
		SpareText01 = Mid(FormulaText, CharPosition + 1, 1)
		Do While InStr(StringTable.GetString(927173), SpareText01) > 0 And CharPosition <= FormulaLength
			CharPosition = CharPosition + 1
			CurrentChar = CurrentChar & SpareText01
			SpareText01 = Mid(FormulaText, CharPosition + 1, 1)
		Loop
		VariableCount = VariableCount + 1
		CharPosition = CharPosition + 1
		LoopIndex = LoopIndex + 1
		InputTokens(LoopIndex) = CurrentChar
		ValueFormatter.TrimText(CurrentChar, StringTable.GetString(545872))
		VariableOrder(VariableCount) = CInt(MathHelper.ParseValue(CurrentChar))
		' The index must lie between 1 and ReportSettings.SheetColumnCount.
		If VariableOrder(VariableCount) < 1 Or VariableOrder(VariableCount) > ReportSettings.SheetColumnCount Then
			ErrorMessage = StringTable.GetString(811426) & VariableOrder(VariableCount) & StringTable.GetString(1174337)
			Exit Sub
		End If
	End Sub

	''' <summary>
	''' A label is exactly the three characters after CharPosition, and the cursor moves four, so
	''' one more character is skipped even on error. A match sets InnerIndex out of range to stop
	''' the loop. With CandidateTokenCount 4, a match leaves 15 after Next and no match leaves 5;
	''' only 5 is below 10.
	''' </summary>
	Private Sub ReadNamedToken()
		CurrentChar = Mid(FormulaText, CharPosition + 1, 3)
		CharPosition = CharPosition + 4
		For InnerIndex = 1 To CandidateTokenCount
			If ParameterLabels(InnerIndex) = CurrentChar Then
				CurrentChar = SpareTokenList(InnerIndex)
				InnerIndex = CandidateTokenCount + 10
			End If
		Next InnerIndex
		If InnerIndex < CandidateTokenCount + 6 Then
			ErrorMessage = StringTable.GetString(1174366) & CurrentChar & StringTable.GetString(1174385)
			Exit Sub
		End If
		LoopIndex = LoopIndex + 1
		InputTokens(LoopIndex) = CurrentChar
	End Sub

	''' <summary>
	''' Active parameters (those with a nonzero flag) are reset to 1 and clamped; -2 marks a lower
	''' clamp and -1 an upper clamp. ConstraintCount ends equal to the number of parameters whose
	''' flag is 0.
	''' </summary>
	Private Sub ProcessQueueEntries()
		ConstraintCount = ParameterCount
		For ColumnIndex = 1 To ParameterCount
			If ParameterActiveFlags(ColumnIndex) <> 0 Then
				ParameterActiveFlags(ColumnIndex) = 1
				ConstraintCount = ConstraintCount - 1
				If CurrentEstimates(ColumnIndex) <= LowerBoundValues(ColumnIndex) Then
					If ShowReportFlag = 1 Then
						If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then WriteFooter()
						ReportPrinter.WriteCells(VariableNameList(ColumnIndex) & StringTable.GetString(924721) & CSng(CurrentEstimates(ColumnIndex)) & StringTable.GetString(920361) & CSng(LowerBoundValues(ColumnIndex)), 0, ReportSection)
					End If
					CurrentEstimates(ColumnIndex) = LowerBoundValues(ColumnIndex)
					ParameterActiveFlags(ColumnIndex) = -2
				End If
				If CurrentEstimates(ColumnIndex) >= UpperBoundValues(ColumnIndex) Then
					If ShowReportFlag = 1 Then
						If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then WriteFooter()
						ReportPrinter.WriteCells(VariableNameList(ColumnIndex) & StringTable.GetString(924721) & CSng(CurrentEstimates(ColumnIndex)) & StringTable.GetString(920361) & CSng(UpperBoundValues(ColumnIndex)), 0, ReportSection)
					End If
					' Suppose lower is 0, upper is 0 and the estimate is 0. The parameter was just
					' clamped low and also reaches the upper bound, so it is made inactive with
					' flag 0 and counted back into ConstraintCount.
					If ParameterActiveFlags(ColumnIndex) > -2 Then
						CurrentEstimates(ColumnIndex) = UpperBoundValues(ColumnIndex)
						ParameterActiveFlags(ColumnIndex) = -1
					Else
						ParameterActiveFlags(ColumnIndex) = 0
						ConstraintCount = ConstraintCount + 1
						If ShowReportFlag = 1 Then
							If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then WriteFooter()
							ReportPrinter.WriteCells(StringTable.GetString(924746) & VariableNameList(ColumnIndex) & StringTable.GetString(924779) & CSng(UpperBoundValues(ColumnIndex)), 0, ReportSection)
						End If
					End If
				End If
			End If
			' Runs for inactive parameters too, so PreviousEstimates mirrors every value left
			' after clamping.
			PreviousEstimates(ColumnIndex) = CurrentEstimates(ColumnIndex)
		Next ColumnIndex
	End Sub

#End Region

End Class
End Namespace
