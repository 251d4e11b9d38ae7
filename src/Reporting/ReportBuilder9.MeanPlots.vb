' Draws a mean plot for each flagged one-factor model term and, when allowed, an interaction plot
' for each flagged two-factor term. Each term is a string of factor letters, and each letter
' selects a grouping variable. Cell values come from Samples05. The cells are visited by stepping
' the level counter Indices06 with TableBuilder helpers. All plots share the SPECS_none settings,
' so a y range filled in once applies to every form shown.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9

	Private Sub BuildReport()

		Dim SPECS_none As BoxPlotRendering.BoxPlotInStructure

		Dim iVarNum As Integer
		Dim iHoldNames() As String
		Dim iHoldValues() As Double
		Dim iHoldVarNames() As String
		Dim iHoldLeveVals() As String
		Dim iData(,) As Double

		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(896330))
		' These counters are reset here and then handed to the one-way and two-way ShowPlotForm
		' calls respectively.
		Number76 = 0
		Number77 = 0
		' Number31 is the highest term order plotted: main effects only with one grouping
		' variable, two-way terms as well otherwise.
		If CurrentItem.NumGroupVars > 1 Then
			Number31 = 2
		Else
			Number31 = 1
		End If

		' Scanning every cell once gives all plots a common y axis; when Number121 is zero the
		' range is left untouched.
		If Number121 <> 0 Then
			SPECS_none.YMinMax.Init = 1
			SPECS_none.YMinMax.Min = 1.7E+308
			SPECS_none.YMinMax.Max = -1.7E+308
			For iVarNum = 1 To _totalCells
				If Samples05(iVarNum) < SPECS_none.YMinMax.Min Then SPECS_none.YMinMax.Min = Samples05(iVarNum)
				If Samples05(iVarNum) > SPECS_none.YMinMax.Max Then SPECS_none.YMinMax.Max = Samples05(iVarNum)
			Next
		End If

		For Number30 = 1 To Number31
			For Number72 = 1 To CurrentItem.NumTerms
				CurrentItem.TermLength = Len(Grid02(Number72, 0))
				' A term is plotted only when its letter count equals the current order and
				' Indices15 flags it, so all one-way plots come before any two-way plot.
				If CurrentItem.TermLength = Number30 And Indices15(Number72) = 1 Then
					CurrentItem.TermLength = Len(Grid02(Number72, 0))
					For Number93 = 1 To CurrentItem.NumGroupVars
						Indices08(Number93) = 0
						Indices06(Number93) = 0
					Next Number93
					Number29 = 1
					Text09 = ""
					For Number93 = 1 To CurrentItem.TermLength
						' Maps a factor letter to its variable number, for example "C" gives 67 -
						' 64 = 3.
						Number28 = Asc(Mid(Grid02(Number72, 0), Number93, 1)) - 64
						Select Case Grid02(Number72, 0)
							Case StringTable.GetString(2626), StringTable.GetString(1022307)
								Text09 = Text15
							Case StringTable.GetString(2606)
								If Number117 <> 0 Then
									Text09 = StringTable.GetString(676623)
								Else
									Text09 = Text16
								End If
						End Select
						Indices08(Number28) = 1
						Indices06(Number28) = 1
						Number27 = _dimensions(Number28)
						' The cell count is the product of the term's factor sizes, for example
						' levels 3 and 4 give 12 cells.
						Number29 = Number29 * _dimensions(Number28)
					Next Number93
					Text08 = _baseName & StringTable.GetString(1069835)
					Number28 = Asc(Mid(Grid02(Number72, 0), 1, 1)) - 64
					If CurrentItem.TermLength = 1 Then
						Number119 = 35
						Number120 = 36
						ReDim iHoldValues(0 To Number29)
						ReDim iHoldNames(0 To _dimensions(Number28))

						For Number26 = 1 To _dimensions(Number28)
							iHoldNames(Number26) = _labels(Number28, Number26)
						Next Number26

						' Each pass turns the current levels into position Number62 in Samples05,
						' then advances Indices06, with Indices08 marking the term's factors.
						For Number26 = 1 To Number29
							TableBuilder.ComputeWeightedSum(CurrentItem.NumGroupVars, Indices06, Indices07, Number62)
							iHoldValues(Number26) = Samples05(Number62)
							TableBuilder.AdvanceCounter(CurrentItem.NumGroupVars, _dimensions, Indices06, Indices08)
						Next Number26
						ReportWriter4.WriteMeanPlot(Number29, iHoldValues, iHoldNames, Text09, Text08, StringTable.GetString(892546) & _baseName, "", SPECS_none)
						ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlotOneWay, ReportWriter4.FormOption.Plot, Number29, SPECS_none, Number76, Labels08, Entries(Number119).ParagraphValues(0), Entries(Number120).ParagraphValues(0), _panel, True)
					ElseIf Number117 = 0 Then
						Number25 = Asc(Mid(Grid02(Number72, 0), 2, 1)) - 64
						Number119 = 33
						Number120 = 34
						ReDim iData(0 To _dimensions(Number28), 0 To _dimensions(Number25))
						ReDim iHoldVarNames(0 To _dimensions(Number28))
						ReDim iHoldLeveVals(0 To _dimensions(Number25))
						For Number26 = 1 To _dimensions(Number28)
							iHoldVarNames(Number26) = _labels(Number28, Number26)
						Next Number26
						For Number24 = 1 To _dimensions(Number25)
							iHoldLeveVals(Number24) = _labels(Number25, Number24)
						Next Number24
						Text07 = Text16
						For Number26 = 1 To Number29
							TableBuilder.ComputeWeightedSum(CurrentItem.NumGroupVars, Indices06, Indices07, Number62)
							' Cells are stored by level pair, and levels start at 1, so row 0 and
							' column 0 stay unused.
							iData(Indices06(Number28), Indices06(Number25)) = Samples05(Number62)
							TableBuilder.AdvanceCounter(CurrentItem.NumGroupVars, _dimensions, Indices06, Indices08)
						Next Number26
						'note iData has already been dimed at 0 (for missing formulas)
						ReportWriter4.WriteInteractionPlot(_dimensions(Number28), _dimensions(Number25), iData, iHoldVarNames, iHoldLeveVals, Text09, Text08, Text07, StringTable.GetString(892546) & _baseName & StringTable.GetString(560761) & Text07, "", SPECS_none)
						ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlotTwoWay, ReportWriter4.FormOption.Plot, Number29, SPECS_none, Number77, Labels09, Entries(Number119).ParagraphValues(0), Entries(Number120).ParagraphValues(0), _panel, True)

					End If
				End If
			Next Number72
		Next Number30
	End Sub

End Class
End Namespace
