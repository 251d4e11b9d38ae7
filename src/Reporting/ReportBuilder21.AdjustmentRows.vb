' Writes one comparable-adjustment grid to Sheet through ReportPrinter, row by row, and then a
' closing note. BuildReport walks RecordIndex from 0 to ColumnBase. Pass 0 emits the header, sale
' price, component and optional time rows, and each later pass emits one row for
' _adjustmentRules(RecordIndex). After the loop it adds the net difference, absolute difference
' and adjusted sale price rows, then text explaining the indicated value. Each row is staged in
' RowValues, and comparables are reached through RowMap and ItemIndexes into Items, so those
' fields must be filled before the call.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder21
	
	Private Sub BuildReport()
		' _comments is chosen once from _rowCount (1, 2, or anything else) and reused as the side
		' text written before several rows whenever _convergenceCode is nonzero.
		Select Case _rowCount
			Case 1
				_comments = StringTable.GetString(1291690)
			Case 2
				_comments = StringTable.GetString(1291822)
			Case Else
				_comments = StringTable.GetString(1292010)
		End Select
		
		' This method only ever clears IsBlockStart. It does so here, so the first record calls
		' WriteReport, and after any record that leaves CurrentPage past PageLimit, so the next
		' record calls it again.
		IsBlockStart = 0
		' Record 0 carries the heading block and records 1 to ColumnBase are the adjustment lines,
		' so a ColumnBase of 0 writes no adjustment rows.
		For RecordIndex = 0 To ColumnBase
			
			If (IsBlockStart = 0) Then WriteReport()
			
			If RecordIndex = 0 Then
				' Cells 1 to 11 are used: 1 is the caption, 2 and 3 belong to the subject, and
				' comparable slot RowIndex takes cells 2*RowIndex+2 and 2*RowIndex+3, so slot 1
				' uses 4 and 5 and slot 4 uses 10 and 11.
				ReDim RowValues(11)
				Select Case (ReportMode)
					Case (0)
						RowValues(1) = StringTable.GetString(1292254)
					Case (1)
						RowValues(1) = StringTable.GetString(1292287)
					Case Else
						RowValues(1) = StringTable.GetString(948322)
				End Select
				
				RowValues(2) = EmptyText
				RowValues(3) = EmptyText
				
				For RowIndex = 1 To XCount
					' A RowMap entry of zero marks an empty slot, whose cells keep the blank
					' values left by ReDim.
					If RowMap(RowIndex) > 0 Then
						' Only the left cell of each pair is filled here. Mode 0 shows
						' DistanceEucl, mode 1 shows DistanceMink times 100 with the 29085 suffix,
						' and any other mode shows how far DistanceEucl lies below BaseValue as a
						' percentage. Each value is floored at 0.
						Select Case (ReportMode)
							Case (0)
								_difference = Items(ItemIndexes(RowMap(RowIndex))).DistanceEucl
								If (_difference < 0.0) Then _difference = 0.0
								RowValues(RowIndex + RowIndex + 2) = (EmptyText & ValueFormatter.FormatValue(_difference, ReportSettings.FormatStrings(DistanceUnitIndex)))
							Case (1)
								_difference = Items(ItemIndexes(RowMap(RowIndex))).DistanceMink * 100
								If (_difference < 0.0) Then _difference = 0.0
								RowValues(RowIndex + RowIndex + 2) = (EmptyText & ValueFormatter.FormatValue(_difference, ReportSettings.FormatStrings(DistanceUnitIndex)) & StringTable.GetString(29085))
							Case Else
								' With BaseValue 10 and DistanceEucl 4 this gives (10 - 4) / 10 *
								' 100 = 60, while a DistanceEucl of 12 gives -20, which the next
								' line turns into 0.
								_difference = (BaseValue - Items(ItemIndexes(RowMap(RowIndex))).DistanceEucl) / BaseValue * 100.0
								If (_difference < 0.0) Then _difference = 0.0
								RowValues(RowIndex + RowIndex + 2) = (EmptyText & ValueFormatter.FormatValue(_difference, ReportSettings.FormatStrings(PercentUnitIndex)) & StringTable.GetString(29085))
						End Select
					End If
				Next RowIndex
				' The _comments text goes out through WriteCells just before the row whenever
				' _convergenceCode is nonzero; the same check precedes most rows below.
				If (_convergenceCode <> 0) Then ReportPrinter.WriteCells("", 0, _comments, 0, Sheet)
				ReportPrinter.WriteRow(RowValues(1), 2, RowValues(2), 2, RowValues(3), 2, RowValues(4), 2, RowValues(5), 2, RowValues(6), 2, RowValues(7), 2, RowValues(8), 2, RowValues(9), 2, RowValues(10), 2, RowValues(11), 2, Sheet)
			End If
			ReDim RowValues(11)
			If RecordIndex = 0 Then
				RowValues(1) = SummaryRecord.Caption
				RowValues(2) = EmptyText
				RowValues(3) = EmptyText
				
				For RowIndex = 1 To XCount
					If RowMap(RowIndex) > 0 Then
						' The sale price fills the left cell and the right cell is set to an empty
						' string.
						RowValues(RowIndex + RowIndex + 2) = (EmptyText & ValueFormatter.FormatValue(Items(ItemIndexes(RowMap(RowIndex))).SalePrice, PriceFormat))
						RowValues(RowIndex + RowIndex + 3) = ""
					End If
				Next RowIndex
				ReportPrinter.WriteRow(RowValues(1), 2, RowValues(2), 2, RowValues(3), 2, RowValues(4), 2, RowValues(5), 2, RowValues(6), 2, RowValues(7), 2, RowValues(8), 2, RowValues(9), 2, RowValues(10), 2, RowValues(11), 2, Sheet)
			End If
			
			If RecordIndex = 0 Then
				ReDim RowValues(11)
				' One row per component, 1 to ColumnOffset, with the subject's label from
				' DataTypes(LabelIndex) in cell 3 and each comparable's Label for that component
				' in its left cell.
				For _minRecord = 1 To ColumnOffset
					ReDim RowValues(11)
					RowValues(1) = _frontComponents(_minRecord).Caption
					RowValues(2) = EmptyText
					RowValues(3) = EmptyText & DataTypes(LabelIndex).Label(_minRecord)
					
					For RowIndex = 1 To XCount
						If RowMap(RowIndex) > 0 Then
							RowValues(RowIndex + RowIndex + 2) = (EmptyText & Items(ItemIndexes(RowMap(RowIndex))).Label(_minRecord))
						End If
					Next RowIndex
					
					If (_convergenceCode <> 0) Then ReportPrinter.WriteCells("", 0, _comments, 0, Sheet)
					ReportPrinter.WriteRow(RowValues(1), 2, RowValues(2), 2, RowValues(3), 2, RowValues(4), 2, RowValues(5), 2, RowValues(6), 2, RowValues(7), 2, RowValues(8), 2, RowValues(9), 2, RowValues(10), 2, RowValues(11), 2, Sheet)
				Next _minRecord
			End If
			
			' The time row appears only when TitleEnabled is exactly 1 and only on record 0, so it
			' sits after the component rows and before the first adjustment row.
			If TitleEnabled = 1 Then
				Dim stressText As String
				stressText = CStr(_timeAdjustmentRate * 100.0)
				ReDim RowValues(11)
				If RecordIndex = 0 Then
					RowValues(1) = StringTable.GetString(1292316)
					
					' The suffix depends on the text length of CStr(_timeAdjustmentRate * 100.0), separator
					' included. A _timeAdjustmentRate of 0.125 gives "12.5", four characters, and takes
					' 1292345, while 0.3333 gives "33.33" and takes 29085.
					If (stressText).Length > 4 Then
						RowValues(2) = EmptyText & CStr(_timeAdjustmentRate * 100.0) & StringTable.GetString(29085)
					Else
						RowValues(2) = EmptyText & CStr(_timeAdjustmentRate * 100.0) & StringTable.GetString(1292345)
					End If
					' _minX and each comparable's Days are read as OLE Automation dates and
					' printed with DateFormat. The right cell holds Adj(0), so index 0 is this
					' row's amount and indexes 1 to ColumnBase belong to the rules below.
					RowValues(3) = (EmptyText & Date.FromOADate(_minX).ToString(DateFormat))
					For RowIndex = 1 To XCount
						If (RowMap(RowIndex) > 0) Then
							RowValues(RowIndex + RowIndex + 2) = (EmptyText & Date.FromOADate(Items(ItemIndexes(RowMap(RowIndex))).Days).ToString(DateFormat))
							RowValues(RowIndex + RowIndex + 3) = ValueFormatter.FormatValue(Items(ItemIndexes(RowMap(RowIndex))).Adj(0), PriceFormat)
						End If
					Next RowIndex
					If (_convergenceCode <> 0) Then ReportPrinter.WriteCells("", 0, _comments, 0, Sheet)
					ReportPrinter.WriteRow(RowValues(1), 2, RowValues(2), 2, RowValues(3), 2, RowValues(4), 2, RowValues(5), 2, RowValues(6), 2, RowValues(7), 2, RowValues(8), 2, RowValues(9), 2, RowValues(10), 2, RowValues(11), 2, Sheet)
				End If
			End If
			'---ADJUSTMENTS   _____________________________________________________________________________
			If (RecordIndex) > 0 Then
				ReDim RowValues(11)
				' A rule row shows the caption, the rule's Value in cell 2, the subject's
				' X(RecordIndex) in cell 3, and for each comparable its X(RecordIndex) on the left
				' and Adj(RecordIndex) as a price on the right.
				RowValues(1) = _adjustmentRules(RecordIndex).Caption
				With _adjustmentRules(RecordIndex)
					' IsList 0 puts the 423381 text before Value, and any other kind appends
					' the 29085 suffix.
					If (.IsList = 0) Then
						RowValues(2) = (EmptyText & StringTable.GetString(423381) & CStr(.Value))
					Else
						RowValues(2) = (EmptyText & CStr(.Value) & StringTable.GetString(29085))
					End If
					' FormatIndex 0 prints X with plain CStr; any other value is one-based into
					' ReportSettings.FormatStrings, so a FormatIndex of 3 formats with
					' FormatStrings(2).
					If (.FormatIndex = 0.0) Then
						RowValues(3) = EmptyText & CStr(DataTypes(LabelIndex).X(RecordIndex))
					Else
						RowValues(3) = (EmptyText & ValueFormatter.FormatValue(DataTypes(LabelIndex).X(RecordIndex), ReportSettings.FormatStrings(.FormatIndex - 1)))
					End If
					
					For RowIndex = 1 To XCount
						If RowMap(RowIndex) > 0 Then
							If (.FormatIndex = 0.0) Then
								RowValues(RowIndex + RowIndex + 2) = (EmptyText & CStr(Items(ItemIndexes(RowMap(RowIndex))).X(RecordIndex)))
							Else
								RowValues(RowIndex + RowIndex + 2) = (EmptyText & ValueFormatter.FormatValue(Items(ItemIndexes(RowMap(RowIndex))).X(RecordIndex), ReportSettings.FormatStrings(.FormatIndex - 1)))
							End If
							RowValues(RowIndex + RowIndex + 3) = ValueFormatter.FormatValue(Items(ItemIndexes(RowMap(RowIndex))).Adj(RecordIndex), PriceFormat)
						End If
					Next RowIndex
				End With
				' Unlike the heading rows, the adjustment block gets the _comments text only once,
				' before the first rule row.
				If RecordIndex = 1 Then
					If _convergenceCode <> 0 Then
						ReportPrinter.WriteCells("", 0, _comments, 0, Sheet)
					End If
				End If
				ReportPrinter.WriteRow(RowValues(1), 2, RowValues(2), 2, RowValues(3), 2, RowValues(4), 2, RowValues(5), 2, RowValues(6), 2, RowValues(7), 2, RowValues(8), 2, RowValues(9), 2, RowValues(10), 2, RowValues(11), 2, Sheet)
			End If
			
			' This is checked after each record's rows, so a page break reported by PageLayout
			' makes the next record begin a new block through WriteReport.
			If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
				IsBlockStart = 0
			End If
			
		Next RecordIndex
		ReDim RowValues(11)
		' Net difference row: for each comparable, SalePriceAdj(ColumnBase) minus SalePrice, shown
		' as a percent of SalePrice on the left and as a price on the right.
		RowValues(1) = StringTable.GetString(1292354)
		RowValues(2) = EmptyText
		RowValues(3) = EmptyText
		'----DIFFERENCE   _____________________________________________________________________________
		For RowIndex = 1 To XCount
			If RowMap(RowIndex) > 0 Then
				_priceAdjustment = Items(ItemIndexes(RowMap(RowIndex))).SalePriceAdj(ColumnBase) - Items(ItemIndexes(RowMap(RowIndex))).SalePrice
				
				If (Items(ItemIndexes(RowMap(RowIndex))).SalePrice <> 0) Then
					' A SalePrice of 200000 and a SalePriceAdj of 210000 give a _priceAdjustment
					' of 10000 and a percent of 5. A zero SalePrice shows 0 instead of dividing.
					_adjustmentPercent = 100.0 * _priceAdjustment / Items(ItemIndexes(RowMap(RowIndex))).SalePrice
				Else
					_adjustmentPercent = 0.0
				End If
				RowValues(RowIndex + RowIndex + 2) = EmptyText & ValueFormatter.FormatValue(_adjustmentPercent, ReportSettings.FormatStrings(_firstRow)) & StringTable.GetString(29085)
				RowValues(RowIndex + RowIndex + 3) = ValueFormatter.FormatValue(_priceAdjustment, PriceFormat)
			End If
		Next RowIndex
		If (_convergenceCode <> 0) Then ReportPrinter.WriteCells("", 0, _comments, 0, Sheet)
		ReportPrinter.WriteRow(RowValues(1), 2, RowValues(2), 2, RowValues(3), 2, RowValues(4), 2, RowValues(5), 2, RowValues(6), 2, RowValues(7), 2, RowValues(8), 2, RowValues(9), 2, RowValues(10), 2, RowValues(11), 2, Sheet)
		'----ABSOLUTE DIFFERENCE   _____________________________________________________________________________
		ReDim RowValues(11)
		' Gross row: _lowerBound holds AbsDollarAdj and _upperBound that amount as a percent of
		' SalePrice, so 15000 on a 200000 sale gives 7.5. This row is written without the
		' _comments text.
		RowValues(1) = StringTable.GetString(1292385)
		RowValues(2) = EmptyText
		RowValues(3) = EmptyText
		For RowIndex = 1 To XCount
			If RowMap(RowIndex) > 0 Then
				_lowerBound = Items(ItemIndexes(RowMap(RowIndex))).AbsDollarAdj
				If (Items(ItemIndexes(RowMap(RowIndex))).SalePrice <> 0) Then
					_upperBound = 100.0 * _lowerBound / Items(ItemIndexes(RowMap(RowIndex))).SalePrice
				Else
					_upperBound = 0.0
				End If
				RowValues(RowIndex + RowIndex + 2) = EmptyText & ValueFormatter.FormatValue(_upperBound, ReportSettings.FormatStrings(_firstRow)) & StringTable.GetString(29085)
				
				RowValues(RowIndex + RowIndex + 3) = ValueFormatter.FormatValue(_lowerBound, PriceFormat)
			End If
		Next RowIndex
		ReportPrinter.WriteRow(RowValues(1), 2, RowValues(2), 2, RowValues(3), 2, RowValues(4), 2, RowValues(5), 2, RowValues(6), 2, RowValues(7), 2, RowValues(8), 2, RowValues(9), 2, RowValues(10), 2, RowValues(11), 2, Sheet)
		'---ADJUSTED ..SALE PRICE----------------------------------------------------------------------------------------------
		ReDim RowValues(11)
		' HasNote selects this caption and, further down, whether explanatory text follows the
		' row.
		If (HasNote) <> 0 Then
			RowValues(1) = StringTable.GetString(1292420)
		Else
			RowValues(1) = StringTable.GetString(1292453)
		End If
		RowValues(2) = EmptyText
		RowValues(3) = EmptyText
		' The indicated value is read at _reportMonth + 1, so a _reportMonth of 0 reads element 1,
		' and the same element is quoted again in the note text.
		RowValues(4) = ValueFormatter.FormatValue(_indicatedValues(_reportMonth + 1), PriceFormat)
		For RowIndex = 1 To XCount
			If RowMap(RowIndex) > 0 Then
				' In this row column 4 holds _indicatedValues(_reportMonth + 1), so each
				' comparable's pair moves one cell right. Comparable 1 fills 5 and 6 here.
				RowValues(RowIndex + RowIndex + 3) = EmptyText
				RowValues(RowIndex + RowIndex + 4) = ValueFormatter.FormatValue(Items(ItemIndexes(RowMap(RowIndex))).SalePriceAdj(ColumnBase), PriceFormat)
			End If
		Next RowIndex
		If (_convergenceCode <> 0) Then ReportPrinter.WriteCells("", 0, _comments, 0, Sheet)
		' This row uses the _rulers(12) tab stops and WriteIntValues, which takes a triple per
		' cell and leaves RowValues(2) out. Only cell 4 gets a third argument of 1. _rulers(10) is
		' applied afterwards for the text that follows.
		ReportPrinter.ApplyTabStops(_rulers(12), Sheet)
		ReportPrinter.WriteIntValues(RowValues(1), 2, 0, RowValues(3), 2, 0, RowValues(4), 2, 1, RowValues(5), 2, 0, RowValues(6), 2, 0, RowValues(7), 2, 0, RowValues(8), 2, 0, RowValues(9), 2, 0, RowValues(10), 2, 0, RowValues(11), 2, 0, Sheet)
		ReportPrinter.ApplyTabStops(_rulers(10), Sheet)
		If (HasNote) <> 0 Then
			ReportPrinter.WriteBlankLine(Sheet)
			' The note opens with the formatted indicated value between fixed strings picked by
			' _reportMonth. Cases 0, 2 and the default branch on _nodeCount, and cases 2 and the
			' default also append _compCount.
			Select Case (_reportMonth)
				Case 0
					
					If _nodeCount = 0 Then
						ReportPrinter.WriteCells(StringTable.GetString(1292484) & ValueFormatter.FormatValue(_indicatedValues(_reportMonth + 1), PriceFormat) & StringTable.GetString(1292565), 0, Sheet)
						' With _nodeCount 0, a second line is chosen by ReportMode.
						Select Case (ReportMode)
							Case (0)
								ReportPrinter.WriteCells(StringTable.GetString(1292692), 0, Sheet)
							Case (1)
								ReportPrinter.WriteCells(StringTable.GetString(1292771), 0, Sheet)
							Case Else
								ReportPrinter.WriteCells(StringTable.GetString(1292850), 0, Sheet)
						End Select
					Else
						ReportPrinter.WriteCells(StringTable.GetString(1292484) & ValueFormatter.FormatValue(_indicatedValues(_reportMonth + 1), PriceFormat) & StringTable.GetString(1292921), 0, Sheet)
					End If
					
				Case 1
					ReportPrinter.WriteCells(StringTable.GetString(1292484) & ValueFormatter.FormatValue(_indicatedValues(_reportMonth + 1), PriceFormat) & StringTable.GetString(1293059), 0, Sheet)
					ReportPrinter.WriteCells(StringTable.GetString(1293186), 0, Sheet)
					
				Case 2
					
					If _nodeCount = 0 Then
						ReportPrinter.WriteCells(StringTable.GetString(1292484) & ValueFormatter.FormatValue(_indicatedValues(_reportMonth + 1), PriceFormat) & StringTable.GetString(1293247) & CStr(_compCount), 0, Sheet)
						Select Case (ReportMode)
							Case (0)
								ReportPrinter.WriteCells(StringTable.GetString(1293366), 0, Sheet)
							Case (1)
								ReportPrinter.WriteCells(StringTable.GetString(1293506), 0, Sheet)
							Case Else
								ReportPrinter.WriteCells(StringTable.GetString(1293646), 0, Sheet)
						End Select
					Else
						ReportPrinter.WriteCells(StringTable.GetString(1292484) & ValueFormatter.FormatValue(_indicatedValues(_reportMonth + 1), PriceFormat) & StringTable.GetString(1293247) & CStr(_compCount), 0, Sheet)
						ReportPrinter.WriteCells(StringTable.GetString(1293778), 0, Sheet)
					End If
					
				Case Else
					If _nodeCount = 0 Then
						ReportPrinter.WriteCells(StringTable.GetString(1292484) & ValueFormatter.FormatValue(_indicatedValues(_reportMonth + 1), PriceFormat) & StringTable.GetString(1293843) & CStr(_compCount), 0, Sheet)
						Select Case (ReportMode)
							Case (0)
								ReportPrinter.WriteCells(StringTable.GetString(1293966), 0, Sheet)
							Case (1)
								ReportPrinter.WriteCells(StringTable.GetString(1294184), 0, Sheet)
							Case Else
								ReportPrinter.WriteCells(StringTable.GetString(1294402), 0, Sheet)
						End Select
						' _massPerLength is placed three times into the same line, between fixed
						' strings.
						ReportPrinter.WriteCells(StringTable.GetString(1294612) & _massPerLength & StringTable.GetString(1294663) & _massPerLength & StringTable.GetString(1294706) & _massPerLength & StringTable.GetString(198807), 0, Sheet)
					Else
						ReportPrinter.WriteCells(StringTable.GetString(1292484) & ValueFormatter.FormatValue(_indicatedValues(_reportMonth + 1), PriceFormat) & StringTable.GetString(1293843) & CStr(_compCount), 0, Sheet)
						' For a nonzero _nodeCount, ReportMode 1 opens with 1294946 and every
						' other mode with 1294729.
						Select Case (ReportMode)
							Case (0)
								ReportPrinter.WriteCells(StringTable.GetString(1294729) & CStr(_massPerLength) & StringTable.GetString(1294925), 0, Sheet)
							Case (1)
								ReportPrinter.WriteCells(StringTable.GetString(1294946) & CStr(_massPerLength) & StringTable.GetString(1294925), 0, Sheet)
							Case Else
								ReportPrinter.WriteCells(StringTable.GetString(1294729) & CStr(_massPerLength) & StringTable.GetString(1294925), 0, Sheet)
						End Select
						ReportPrinter.WriteCells(StringTable.GetString(1295142) & _massPerLength & StringTable.GetString(1294706) & _massPerLength & StringTable.GetString(198807), 0, Sheet)
					End If
			End Select
			' Both branches end in blank output: one line after the note, or two when HasNote is
			' 0.
			ReportPrinter.WriteBlankLine(Sheet)
		Else
			ReportPrinter.WriteBlankLine(Sheet)
			ReportPrinter.WriteBlankLine(Sheet)
		End If
		
	End Sub
	
End Class
End Namespace
