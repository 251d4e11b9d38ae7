' Prints the stopping-rules part of a two-means sequential report, using normal probabilities of
' the observed Z values and of the boundaries. ApplyStoppingRules first writes output for the look
' selected by the first look's final stage count, calling each writer only when its flag field is
' nonzero. It then loops a shared look index from 0 up to _lookLimit, or one further when
' _lookLimit equals _sectionCount2, and calls a second set of flagged writers for each look.
' WriteLookTable is one of those writers and prints one row per analysis for a given look. The row
' counter iwaR0 is passed by reference to every writer, so a full page leads to a fresh header.
Imports System.Math
Imports Reporting

Namespace FENBEFEN

	Partial Public NotInheritable Class TwoMeansGSa
		''' <summary>
		''' Scratch row rebuilt for each printed line: slots 1 to 5 feed the five printed columns,
		''' and slot 0 is never written.
		''' </summary>
		Private _rowValues As Object()

		Private Sub ApplyStoppingRules(ByVal dValue As Double, ByVal iValue As Integer)
			Dim iwaR43 As Integer
			Dim iR3 As Integer
			iwaR43 = 71
			ReportPrinter.AddSectionEntry(iwaR43, 65, SectionIndex, _sectionLists)
			' The hypothesis title lines are set only when breaks are defined; otherwise the
			' earlier title text stays.
			If _breakParms.NumBreaks > 0 Then
				_report.Ptt.Line1a = "H0: Mean = "
				_report.Ptt.Line1b = SubtitleText
			End If
			Dim iwaR0 As Integer
			iwaR0 = 0
			' _numStages also serves as the look index: here it picks the look given by the first
			' look's final stage count, and below it becomes the loop counter, so after the loop
			' it holds iR3 + 1.
			_numStages = _looks(0).NumStagesFinal
			' Width grows by one per analysis, so 5 analyses give 16.
			ReportSettings.PageLayout.OutputWidth = 11 + _sectionCount2
			WriteDesignHeader(_numStages, iwaR0)
			If _barGap <> 0 Then
				ComputeBoundaries(_numStages, iwaR0)
			End If
			If _seriesIndex <> 0 Then
				WriteLookTable(_numStages, iwaR0)
			End If
			If _seriesCount <> 0 Then
				WriteStageReport(_numStages, iwaR0)
			End If
			If _categoryIndex <> 0 Then
				ComputeTwoMeans(_numStages, iwaR0)
			End If
			If _categoryCount <> 0 Then
				WriteInformationTable(_numStages, iwaR0)
			End If
			If _colorIndex <> 0 Then
				' Designs 3 and 6 fill three tables (indexes 1 to 3), designs 1, 2, 4, 5, 7, 8 and
				' 9 fill index 0, and any other value fills nothing.
				Select Case _looks(0).GSDesign
					Case 1
						FillSpendingTable(0, _numStages, iwaR0)
					Case 2
						FillSpendingTable(0, _numStages, iwaR0)
					Case 3
						FillSpendingTable(1, _numStages, iwaR0)
						FillSpendingTable(2, _numStages, iwaR0)
						FillSpendingTable(3, _numStages, iwaR0)
					Case 4
						FillSpendingTable(0, _numStages, iwaR0)
					Case 5
						FillSpendingTable(0, _numStages, iwaR0)
					Case 6
						FillSpendingTable(1, _numStages, iwaR0)
						FillSpendingTable(2, _numStages, iwaR0)
						FillSpendingTable(3, _numStages, iwaR0)
					Case 7
						FillSpendingTable(0, _numStages, iwaR0)
					Case 8
						FillSpendingTable(0, _numStages, iwaR0)
					Case 9
						FillSpendingTable(0, _numStages, iwaR0)
				End Select
			End If
			If _paletteSize <> 0 Then
				' Uses the same design-to-index mapping as the spending tables above.
				Select Case _looks(0).GSDesign
					Case 1
						WriteSectionRows(0, _numStages, iwaR0)
					Case 2
						WriteSectionRows(0, _numStages, iwaR0)
					Case 3
						WriteSectionRows(1, _numStages, iwaR0)
						WriteSectionRows(2, _numStages, iwaR0)
						WriteSectionRows(3, _numStages, iwaR0)
					Case 4
						WriteSectionRows(0, _numStages, iwaR0)
					Case 5
						WriteSectionRows(0, _numStages, iwaR0)
					Case 6
						WriteSectionRows(1, _numStages, iwaR0)
						WriteSectionRows(2, _numStages, iwaR0)
						WriteSectionRows(3, _numStages, iwaR0)
					Case 7
						WriteSectionRows(0, _numStages, iwaR0)
					Case 8
						WriteSectionRows(0, _numStages, iwaR0)
					Case 9
						WriteSectionRows(0, _numStages, iwaR0)
				End Select
			End If
			If _precisionDigits <> 0 Then
				FillSectionRows(_numStages, iwaR0)
			End If
			' Upper bound of the look loop: with _lookLimit 3 and 5 analyses it runs looks 0 to 3,
			' and with _lookLimit 5 it runs looks 0 to 6.
			iR3 = _lookLimit
			If _lookLimit = _sectionCount2 Then
				iR3 = iR3 + 1
			End If
			_report.FirstTopTitle = 1
			For _numStages = 0 To iR3
				If _numStages > 0 Then
					' From the second look on, CurrentPage is pushed past PageLimit, so page-full
					' checks such as the one at the end of WriteLookTable's row loop find the page
					' full.
					ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit * 2
				End If
				ReportSettings.PageLayout.OutputWidth = 11 + _sectionCount2
				If _columnWidth <> 0 Then
					ComputeBoundaries(_numStages, iwaR0)
				End If
				If _cellPadding <> 0 Then
					WriteLookTable(_numStages, iwaR0)
				End If
				If _legendPosition <> 0 Then
					ComputeTwoMeans(_numStages, iwaR0)
				End If
				If _axisOrder <> 0 Then
					WriteInformationTable(_numStages, iwaR0)
				End If
				If _gridLines <> 0 Then
					' Passes -1 here instead of the design-based index used above.
					FillSpendingTable(-1, _numStages, iwaR0)
				End If
				If _tickOffset <> 0 Then
					WritePowerSpendingTable(_numStages, iwaR0)
				End If
				If _zoomLevel <> 0 Then
					FillSectionRows(_numStages, iwaR0)
				End If
			Next
		End Sub

		''' <summary>
		''' Prints the table for look n0: a header block at the start and after each full page, then
		''' one row per analysis from 1 to _sectionCount2. iwaR0 ends as the number of rows since
		''' the last header, or 0 after a page-full.
		''' </summary>
		Private Sub WriteLookTable(ByVal n0 As Integer, ByRef iwaR0 As Integer)
			Dim iR2 As Integer
			iR2 = 0
			iwaR0 = 0
			' Sets the starting cumulative lower spending entry for this look to zero before any
			' row is printed.
			_looks(n0).BE.LoSpentCum(0) = 0.0#
			_report.FirstSectionTitle = 1
			For iR = 1 To _sectionCount2
				' iR2 forces the header on the first row; after that, the header repeats only when
				' the page-full check at the end of the loop has reset iwaR0.
				If iwaR0 = 0 Or iR2 = 0 Then
					iR2 = 1
					_report.TitleRuler = _rulers(1)
					ReportPrinter.WriteTitleBlock(_report)
					'Define ruler for one stage
					Dim dR0 As Double, dR1 As Double
					dR0 = 0.8
					dR1 = 1.2
					' Ten ruler values are given to preset 0, and ApplyRulerPreset turns them into
					' the ruler whose tab stops position the columns.
					Dim dynWa32(9) As Double
					dynWa32(0) = 0.0#
					dynWa32(1) = 0.5
					dynWa32(2) = 1.3
					dynWa32(3) = dR1
					dynWa32(4) = dR1
					dynWa32(5) = dR1 + 0.2
					dynWa32(6) = 0.01
					dynWa32(7) = 0.01
					dynWa32(8) = 0.01
					dynWa32(9) = 0.01
					Dim liwR4 As ReportTypes.RulerType
					ReportPrinter.ApplyRulerPreset(0, dynWa32, liwR4)
					ReportPrinter.ApplyTabStops(liwR4, _report)
					ReportPrinter.ApplyFormatting(_report, 1, 1)
					' The section title carries the look number n0.
					ReportPrinter.WriteSectionTitle(StringTable.GetString(1330427) & _
					 (n0).ToString, 0, _report)
					ReportPrinter.ApplyFormatting(
					 _report, 0, 0)
					ReportPrinter.WriteCells(StringTable.GetString(1321596) & _
					 ValueFormatter.FormatValue(_looks(n0).InfoValMax, _valueFormat), 0, _report)
					ReportPrinter.WriteCells(StringTable.GetString(1321639) & _looks(0).AltHypoStr, 0, _report)
					ReportPrinter.ApplyFormatting(_report, 1, 1)
					Dim dynWa30(9) As String
					dynWa30(0) = "    I     "
					dynWa30(1) = "Inf Frac"
					dynWa30(2) = " Z-Value "
					dynWa30(3) = " Nominal  "
					dynWa30(4) = ""
					dynWa30(5) = ""
					dynWa30(6) = ""
					dynWa30(7) = ""
					dynWa30(8) = ""
					dynWa30(9) = ""
					Dim dynWa29(9) As String
					dynWa29(0) = " Efficacy"
					dynWa29(1) = "Pr(<) "
					dynWa29(2) = "Pr(<) "
					dynWa29(3) = "Pr(>) "
					dynWa29(4) = "Pr(>) "
					dynWa29(5) = ""
					dynWa29(6) = ""
					dynWa29(7) = ""
					dynWa29(8) = ""
					dynWa29(9) = ""
					ReportPrinter.WriteBlankLine(_report)
					ReportPrinter.WriteRow(dynWa30(0), 0, dynWa30(1) _
					, 0, dynWa30(2), 0, dynWa30(3), 0, dynWa30(4), 0, _report)
					ReportPrinter.WriteRow(dynWa29(0), 0, dynWa29(1) _
					, 0, dynWa29(2), 0, dynWa29(3), 0, dynWa29(4), 0, _report)
					ReportPrinter.ApplyFormatting(_report, 0, 0)
				End If
				' ReDim clears every slot, so any column not set for this row prints empty.
				ReDim _rowValues(10)
				Dim iwaR41 As Integer
				iwaR41 = 0
				With _looks(n0)
					iwaR41 = iwaR41 + 1
					_rowValues(iwaR41) = iR.ToString
					' Look 0, analyses after look n0 and analyses past _lookLimit have no observed
					' Z. Only slot 4, the nominal probability of crossing the boundaries at this
					' analysis, is filled, and slots 2, 3 and 5 stay empty.
					If (n0 = 0 Or iR > n0 Or iR > _lookLimit) Then
						iwaR41 = iwaR41 + 1
						iwaR41 = iwaR41 + 1
						Dim dProb As Double
						' -1.7E+308 marks "no value"; it stays in place if AlternativeHypo is not
						' 0, 1 or 2.
						dProb = -1.7E+308
						Select Case _looks(0).AlternativeHypo
							Case 0 'two-sided
								' Two-sided case adds both tails, P(Z < low) + P(Z > up); bounds
								' -2.8 and 2.8 give 0.00256 + 0.00256 = 0.0051.
								dProb = NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndLow(iR)) + 1 - _
								NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndUp(iR))
							Case 1 'lower
								dProb = NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndLow(iR))
							Case 2 'upper
								dProb = 1 - NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndUp(iR))
						End Select
						iwaR41 = iwaR41 + 1
						_rowValues(iwaR41) = ValueFormatter.FormatValue(dProb, _nominalLevelFormat)
					Else
						iwaR41 = iwaR41 + 1
						' The Z column stays empty when the observed Z holds the no-value marker.
						If _looks(iR).Z <> -1.7E+308 Then
							_rowValues(iwaR41) = ValueFormatter.FormatValue(_looks(iR).Z, _zFormat)
						End If
						Dim dProb As Double
						dProb = -1.7E+308
						Select Case _looks(0).AlternativeHypo
							Case 0 'two-sided
								' Observed p-value: the two-sided case doubles the tail, so Z =
								' 2.5 gives 2 * (1 - 0.99379) = 0.0124.
								dProb = 2 * (1 - NormalDistribution.NormalCdf(Abs(_looks(iR).Z)))
							Case 1 'lower
								dProb = NormalDistribution.NormalCdf(_looks(iR).Z)
							Case 2 'upper
								dProb = 1 - NormalDistribution.NormalCdf(_looks(iR).Z)
						End Select
						iwaR41 = iwaR41 + 1
						_rowValues(iwaR41) = ValueFormatter.FormatValue(dProb, _nominalLevelFormat)
						dProb = -1.7E+308
						Select Case _looks(0).AlternativeHypo
							Case 0 'two-sided
								dProb = NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndLow(iR)) + 1 - _
								NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndUp(iR))
							Case 1 'lower
								dProb = NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndLow(iR))
							Case 2 'upper
								dProb = 1 - NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndUp(iR))
						End Select
						iwaR41 = iwaR41 + 1
						_rowValues(iwaR41) = ValueFormatter.FormatValue(dProb, _nominalLevelFormat)
						Dim sDecision As String
						' The decision starts as the default text, switches to another text at the
						' last analysis of the last look, and is replaced when Z crosses a
						' boundary.
						sDecision = StringTable.GetString(1321688)
						If n0 >= _sectionCount2 And iR >= _sectionCount2 Then
							sDecision = StringTable.GetString(796525)
						End If
						Select Case _looks(0).AlternativeHypo
							Case 0 'two-sided
								' Comparisons are strict, so a Z exactly on a boundary keeps the
								' earlier decision; with Z = 2.5 and bounds of ±2.8, nothing is
								' crossed.
								If _looks(iR).Z < .Del(.iDelRptId).EffBndLow(iR) Then
									sDecision = StringTable.GetString(1321705)
								End If
								If _looks(iR).Z > .Del(.iDelRptId).EffBndUp(iR) Then
									sDecision = StringTable.GetString(1321732)
								End If
							Case 1 'lower
								If _looks(iR).Z < .Del(.iDelRptId).EffBndLow(iR) Then
									sDecision = StringTable.GetString(1321705)
								End If
							Case 2 'upper
								If _looks(iR).Z > .Del(.iDelRptId).EffBndUp(iR) Then
									sDecision = StringTable.GetString(1321732)
								End If
						End Select
						iwaR41 = iwaR41 + 1
						_rowValues(iwaR41) = sDecision
					End If
				End With
				' The row is counted before it is printed; once CurrentPage reaches PageLimit the
				' count resets, and the next row reprints the header.
				iwaR0 = iwaR0 + 1
				ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _report)
				If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
					iwaR0 = 0
				End If
			Next
			' Closes the section after the last analysis row.
			ReportPrinter.WriteSectionBreaks(_report)
		End Sub
	End Class

End Namespace
