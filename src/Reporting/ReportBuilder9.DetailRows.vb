' Writes the detail rows of a report, resets shared state before responses are read, and works out
' a per-term value from factor dimensions. Terms are strings in Grid02 whose letters name factors,
' with A as factor 1, B as factor 2 and so on, and _dimensions holds each factor's level count.
' WriteDetailRows prints an overall row and then each flagged term with one row per level
' combination, using Number20 as the line counter on the page and BuildSummary to start a new
' page.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9

	Private Sub WriteDetailRows()

		ReportSettings.PageLayout.OutputWidth = 7 + Number22
		Text05 = Labels06(14)
		Number21 = ReportSettings.PageLayout.CurrentPage
		Number20 = Number21
		CurrentHeight.FirstSectionTitle = 1

		' Number30 is the term length in letters, so pass 0 prints the overall row and later
		' passes print one-letter terms, then two-letter terms, and so on.
		For Number30 = 0 To CurrentItem.FactorCount
			If Number30 = 0 Then
				BuildSummary()
				Number20 = Number21
				Real12 = Samples05(0)
				Payloads01 = New Object(5) {}
				Payloads01(1) = Labels06(38)
				Payloads01(2) = Indices19(0)
				Payloads01(3) = ValueFormatter.FormatValue(Real12, Labels01(4))
				If Number113 <> 0 Then
					Payloads01(4) = ValueFormatter.FormatValue(Real12 - Real31, Labels01(4))
				End If
				ReportPrinter.WriteCells(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, CurrentHeight)
				Number20 = Number20 + 1
			Else
				For Number72 = 1 To CurrentItem.TermCount
					CurrentItem.TermLength = Len(Grid02(Number72, 0))
					' Only terms whose letter count matches this pass and whose Indices15 flag is
					' 1 are printed.
					If CurrentItem.TermLength = Number30 And Indices15(Number72) = 1 Then
						If Number20 = Number21 Then
							BuildSummary()
							Number20 = Number21
						End If
						CurrentItem.TermLength = Len(Grid02(Number72, 0))
						For Number93 = 1 To CurrentItem.FactorCount
							Indices08(Number93) = 0
							Indices06(Number93) = 0
						Next
						Number29 = 1
						Text04 = ""
						For Number93 = 1 To CurrentItem.TermLength
							' Subtracting 64 from the character code maps letters to factor
							' numbers, so "C" gives 3.
							Number28 = Asc(Mid(Grid02(Number72, 0), Number93, 1)) - 64
							If Number28 <> 2 Then
								Text04 = Text04 & ColumnWriter.FormatFactor(_factors(Number28), Number112, 0)
							Else
								Text04 = Text04 & Text16
							End If
							If Number93 < CurrentItem.TermLength Then
								Text04 = Text04 & StringTable.GetString(37148)
							End If
							Indices08(Number28) = 1
							Indices06(Number28) = 1
							' Number29 becomes the number of level combinations: factors with 2
							' and 3 levels give 6 rows.
							Number29 = Number29 * _dimensions(Number28)
						Next
						ReportPrinter.WriteCells(Text04, 0, CurrentHeight)
						Number20 = Number20 + 1
						For Number26 = 1 To Number29
							Payloads01(1) = ""
							For Number33 = 1 To CurrentItem.FactorCount
								If Indices06(Number33) > 0 Then
									If Len(Payloads01(1)) > 0 Then
										Payloads01(1) = Payloads01(1) & StringTable.GetString(37148)
									End If
									Payloads01(1) = Payloads01(1) & _labels(Number33, Indices06(Number33))
								End If
							Next
							' The current levels in Indices06 combine into Number62, which indexes
							' both Samples05 and Indices19.
							TableBuilder.ComputeWeightedSum(CurrentItem.FactorCount, Indices06, Indices07, Number62)
							Real12 = Samples05(Number62)
							Number19 = Indices19(Number62)
							Payloads01(2) = Number19
							Payloads01(3) = ValueFormatter.FormatValue(Real12, Labels01(4))
							If Number113 <> 0 Then
								Payloads01(4) = ValueFormatter.FormatValue(Real12 - Real31, Labels01(4))
							End If
							ReportPrinter.WriteCells(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, CurrentHeight)
							Number20 = Number20 + 1
							' A page break happens only if more rows follow, and the term heading
							' is repeated on the new page.
							If Number20 > ReportSettings.PageLayout.PageLimit AndAlso Number26 < Number29 Then
								BuildSummary()
								ReportPrinter.WriteCells(Text04, 0, CurrentHeight)
								Number20 = Number21
							End If
							TableBuilder.AdvanceCounter(CurrentItem.FactorCount, _dimensions, Indices06, Indices08)
						Next
						If Number20 > ReportSettings.PageLayout.PageLimit - 4 Then
							Number20 = Number21
						End If
					End If
				Next
			End If
		Next

		ReportPrinter.WriteBlankLine(CurrentHeight)
		Text03 = ""
		Text04 = ""
		Text11 = ""

	End Sub

	Private Sub InitializeNotes()

		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(799803))

		Number37 = 0
		CurrentItem.ModelCount = 0
		ReDim Indices19(0)
		ReDim Grid04(0, 0)
		ReDim _dimensions(10)
		Number18 = 20
		' A non-empty Text18 after reading ends the setup early.
		If Number110 = 1 Then
			ReadOneResponse()
			If Len(Text18) > 0 Then Exit Sub
		Else
			ReadSeveralResponses()
			If Len(Text18) > 0 Then Exit Sub
		End If

	End Sub

	Private Sub ComputeLineValues()

		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(896419))

		For Number72 = 1 To CurrentItem.TermCount
			' Terms containing this marker are skipped and keep their earlier Indices18 value.
			If InStr(Grid02(Number72, 0), StringTable.GetString(37189)) = 0 Then
				Number01 = Len(Grid02(Number72, 0))
				Number33 = 0
				Number116 = 1
				Number59 = 1
				Do
					Number33 = Number33 + 1
					Text01 = Mid(Grid02(Number72, 0), Number33, 1)
					If Text01 = StringTable.GetString(37189) Then
						Number116 = 0
					ElseIf Text01 = StringTable.GetString(36888) Then
						Number116 = 1
					Else
						' Each factor adds its level count minus Number116, so levels 3 and 4 give
						' 2 × 3 = 6.
						Number59 = Number59 * (_dimensions(Asc(Text01) - 64) - Number116)
					End If
				Loop Until Number33 = Number01
				Indices18(Number72) = Number59
			End If
			' Negative products are set to zero.
			If Indices18(Number72) < 0 Then
				Indices18(Number72) = 0
			End If
		Next

	End Sub

End Class
End Namespace
