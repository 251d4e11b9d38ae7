' Computes weighted distances from a subject row to each comparable item, orders the items,
' adjusts their sale prices column by column and derives several indicated values.
' ComputeComparables first caps the counts at _groupIndex and fills each item's distances, writing
' them to cells. It then builds ItemIndexes, applies time and per-column adjustments, and
' summarises the results, so the ordering must be settled before the adjustment and summary loops
' run. BuildRuler writes header text and formatting to Sheet through ReportPrinter.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder21

	Private Sub ComputeComparables()
		' Counts are capped at _groupIndex so later loops never index past the filled items; when
		' _nodeCount is nonzero, both comparable counts follow _loadStepCount instead.
		If RowCount2 > _groupIndex Then RowCount2 = _groupIndex

		If _nodeCount = 0 Then
			If _tableCompCount > _groupIndex Then _tableCompCount = _groupIndex
			If _compCount > _groupIndex Then _compCount = _groupIndex
		Else
			_tableCompCount = _loadStepCount
			_compCount = _loadStepCount
		End If

		' ReDim clears the distance arrays and _indicatedValues, so the sums kept at indices 3 and
		' 4 start from zero on each call.
		ReDim _euclideanDistances(_groupIndex), _minkowskiDistances(_groupIndex)
		ReDim _indicatedValues(4)
		Dim divisor As Double
		Dim scaledDistance As Double
		For RowIndex = 1 To _groupIndex
			With Items(RowIndex)
				.AbsDollarAdj = 0
				.DistanceEucl = 0
				.DistanceMink = 0
				ReDim .SalePriceAdj(ColumnBase)
				ReDim .Adj(ColumnBase)

				' Each Euclidean term is the difference divided by the column's TotalValues (or 1
				' when that isn't positive), squared and weighted by Weight/_weightSum. For
				' example, item 120 against subject 100, with TotalValues 40, weight 2 and weight
				' sum 4, gives 0.5 squared times 0.5, which is 0.125.
				For ColumnIndex = 1 To DateXSimIndex
					If Records(ColumnIndex).TotalValues > 0 Then
						divisor = Records(ColumnIndex).TotalValues
					Else
						divisor = 1
					End If
					If UseDateColumn = 0 Then
						_difference = (.XSim(ColumnIndex) - DataTypes(LabelIndex).XSim(ColumnIndex)) / divisor
					ElseIf ColumnIndex = DateXSimIndex Then
						_difference = (.XSim(ColumnIndex) - DateValue) / divisor
					Else
						_difference = (.XSim(ColumnIndex) - DataTypes(LabelIndex).XSim(ColumnIndex)) / divisor
					End If
					.DistanceEucl = .DistanceEucl + _difference * _difference * Records(ColumnIndex).Weight / _weightSum
					' The Minkowski term divides the absolute difference by the subject's own
					' value and weights it, with no squaring or root: 120 against 100 with half
					' weight gives 0.2 times 0.5, which is 0.1.
					If DataTypes(LabelIndex).XSim(ColumnIndex) > 0 Then
						divisor = DataTypes(LabelIndex).XSim(ColumnIndex)
					Else
						divisor = 1
					End If
					_difference = Math.Abs(.XSim(ColumnIndex) - DataTypes(LabelIndex).XSim(ColumnIndex)) / divisor
					.DistanceMink = .DistanceMink + _difference * Records(ColumnIndex).Weight / _weightSum
				Next
				.DistanceEucl = Math.Sqrt(.DistanceEucl)
				_euclideanDistances(RowIndex) = .DistanceEucl
				_minkowskiDistances(RowIndex) = .DistanceMink

				' ReportMode 0 writes the Euclidean distance and 1 writes the Minkowski distance
				' times 100. Any other mode writes a percentage closeness against BaseValue, and
				' writes nothing when BaseValue isn't positive.
				If _pageRange > 0 Then
					Select Case ReportMode
						Case 0
							Call CellWriter.WriteNumber(.DistanceEucl, .Row, _pageRange)
						Case 1
							scaledDistance = 100 * .DistanceMink
							Call CellWriter.WriteNumber(scaledDistance, .Row, _pageRange)
						Case Else
							If BaseValue > 0 Then
								scaledDistance = (BaseValue - .DistanceEucl) / BaseValue * 100
								Call CellWriter.WriteNumber(scaledDistance, .Row, _pageRange)
							End If
					End Select
				End If
			End With
		Next

		ReDim ItemIndexes(_groupIndex)
		' With _nodeCount 0, items are ranked by the distance that matches ReportMode. With 2,
		' they follow _columnLabels by matching OrderLabel. Otherwise the loaded order is kept; in
		' the last two cases, appended indices go after _loadStepCount.
		If _nodeCount = 0 Then
			If ReportMode = 0 Or ReportMode = 2 Then
				Call ArraySorter.RankIndices(_groupIndex, _euclideanDistances, ItemIndexes)
			Else
				Call ArraySorter.RankIndices(_groupIndex, _minkowskiDistances, ItemIndexes)
			End If
		ElseIf _nodeCount = 2 Then
			For RowIndex = 1 To _loadStepCount
				For ColumnIndex = 1 To _labelCount
					If Items(_originalIndices(RowIndex)).OrderLabel = _columnLabels(ColumnIndex) Then ItemIndexes(ColumnIndex) = _originalIndices(RowIndex)
				Next
			Next
			If _appendedCount > 0 Then
				For RowIndex = 1 To _appendedCount
					ItemIndexes(RowIndex + _loadStepCount) = _appendedIndices(RowIndex)
				Next
			End If
		Else
			For RowIndex = 1 To _loadStepCount
				ItemIndexes(RowIndex) = _originalIndices(RowIndex)
			Next
			If _appendedCount > 0 Then
				For RowIndex = 1 To _appendedCount
					ItemIndexes(RowIndex + _loadStepCount) = _appendedIndices(RowIndex)
				Next
			End If
		End If

		' Column 0 holds the time adjustment and must run first, because each later column builds
		' on SalePriceAdj from the column before.
		For RecordIndex = 0 To ColumnBase
			If RecordIndex = 0 Then
				For RowIndex = 1 To _groupIndex
					With Items(ItemIndexes(RowIndex))
						If .Days <> 0 And DateValue <> 0 Then
							' Months elapsed uses an average month of 30.4375 days. For example,
							' 365.25 days with a rate of 0.01 gives 12 months, which scales the
							' price by 0.88.
							_monthsElapsed = (.Days - DateValue) / 30.4375
							.SalePriceAdj(0) = .SalePrice * (1 - _monthsElapsed * _timeAdjustmentRate)
							.Adj(0) = .SalePriceAdj(0) - .SalePrice
							.AbsDollarAdj = .AbsDollarAdj + Math.Abs(.Adj(0))
						Else
							.SalePriceAdj(0) = .SalePrice
							.Adj(0) = 0
						End If
					End With
				Next
			Else
				For RowIndex = 1 To _groupIndex
					With Items(ItemIndexes(RowIndex))
						_dampingRatio = DataTypes(LabelIndex).X(RecordIndex) - .X(RecordIndex)
						' When IsList is 0, the rule is a flat amount per unit of difference
						' between the subject and the item.
						If _adjustmentRules(RecordIndex).IsList = 0 Then
							.Adj(RecordIndex) = _adjustmentRules(RecordIndex).Value * _dampingRatio
						Else
							_minZ = _adjustmentRules(RecordIndex).Value / 100 * _dampingRatio
							' Percentage rules apply to the running adjusted price, so they
							' compound in column order. For example, Value 5 with a difference
							' of 2 gives 10% of the price from the step before.
							.Adj(RecordIndex) = _minZ * .SalePriceAdj(RecordIndex - 1)
						End If
						.SalePriceAdj(RecordIndex) = .SalePriceAdj(RecordIndex - 1) + .Adj(RecordIndex)
						.AbsDollarAdj = .AbsDollarAdj + Math.Abs(.Adj(RecordIndex))
					End With
				Next
			End If
		Next

		' Value 1 is the first ordered item's final price. Value 2 is the item with the smallest
		' total absolute adjustment; only a strictly smaller total replaces it, so ties keep the
		' earliest.
		_indicatedValues(1) = Items(ItemIndexes(1)).SalePriceAdj(ColumnBase)

		_bestCompIndex = 1
		_maxZ = Items(ItemIndexes(1)).AbsDollarAdj
		_shearForce = 0
		_accumulatedValue = 0
		For RowIndex = 1 To _groupIndex
			If _printIndex > 0 Then
				Call CellWriter.WriteNumber(Items(ItemIndexes(RowIndex)).SalePriceAdj(ColumnBase), Items(ItemIndexes(RowIndex)).Row, _printIndex)
			End If
			If Items(ItemIndexes(RowIndex)).AbsDollarAdj < _maxZ Then
				_maxZ = Items(ItemIndexes(RowIndex)).AbsDollarAdj
				_bestCompIndex = RowIndex
			End If
			' Only the first _compCount items feed value 3, a plain mean, and value 4, a mean
			' weighted by percentage closeness to _massPerLength, floored at zero. For example,
			' _massPerLength 2 and distance 0.5 give a weight of 75.
			If RowIndex <= _compCount Then
				If _reportSummaryRows > 0 Then
					Call CellWriter.WriteNumber(Items(ItemIndexes(RowIndex)).SalePriceAdj(ColumnBase), Items(ItemIndexes(RowIndex)).Row, _reportSummaryRows)
				End If
				_indicatedValues(3) = _indicatedValues(3) + Items(ItemIndexes(RowIndex)).SalePriceAdj(ColumnBase)
				If ReportMode = 0 Or ReportMode = 2 Then
					_difference = (_massPerLength - Items(ItemIndexes(RowIndex)).DistanceEucl) / _massPerLength * 100
				Else
					_difference = (_massPerLength - Items(ItemIndexes(RowIndex)).DistanceMink) / _massPerLength * 100
				End If
				If _difference < 0 Then _difference = 0
				_shearForce += _difference
				_indicatedValues(4) = _indicatedValues(4) + _difference * Items(ItemIndexes(RowIndex)).SalePriceAdj(ColumnBase)
			End If
		Next
		_indicatedValues(2) = Items(ItemIndexes(_bestCompIndex)).SalePriceAdj(ColumnBase)
		_indicatedValues(3) = _indicatedValues(3) / _compCount
		If _shearForce > 0 Then _indicatedValues(4) = _indicatedValues(4) / _shearForce


		' The index is offset by one, so _reportMonth 0 writes value 1 to the subject's row and 3
		' writes value 4.
		If _storageColumn > 0 Then Call CellWriter.WriteNumber(_indicatedValues(_reportMonth + 1), DataTypes(LabelIndex).Row, _storageColumn)
	End Sub
	
	Private Sub BuildRuler()
		Call ReportPrinter.ApplyTabStops(_rulers(1), Sheet)
		Sheet.TitleRuler = _rulers(1)
		' OutputWidth is set just before WriteTitleBlock, and the _rulers(1) tab stops are applied
		' again after it.
		ReportSettings.PageLayout.OutputWidth = 20 : Call ReportPrinter.WriteTitleBlock(Sheet)
		Call ReportPrinter.ApplyTabStops(_rulers(1), Sheet)
		Call ReportPrinter.ApplyFormatting(Sheet, 1, 1)
		' The footer appends the subject's first label only when there is more than one label.
		If LabelCount > 1 Then
			FooterLine = StringTable.GetString(1289461) + DataTypes(LabelIndex).Label(0)
		Else
			FooterLine = StringTable.GetString(753107)
		End If
		Call ReportPrinter.WriteSectionTitle(FooterLine, 0, Sheet)
		Call ReportPrinter.ApplyTabStops(_rulers(6), Sheet)
		Call ReportPrinter.ApplyFormatting(Sheet, 1, 1)
		Call ReportPrinter.WriteBlankLine(Sheet)
		Call ReportPrinter.WriteCells(StringTable.GetString(948965), 0, StringTable.GetString(948965), 0, Sheet)
		Call ReportPrinter.WriteCells(StringTable.GetString(829804), 0, StringTable.GetString(685219), 0, Sheet)
		Call ReportPrinter.ApplyFormatting(Sheet, 0, 0)
		' IsBlockStart is set to 1 once the header rows and formatting have been written.
		IsBlockStart = 1
	End Sub
	
End Class
End Namespace
