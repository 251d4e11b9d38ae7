' Turns the filtered rows between _chartParams.First and _chartParams.Last into a subgroup matrix
' for an Xbar chart, with one row per subgroup and one column per observation.
' ComputeSubgroupSizes must run first: it counts subgroups into ObservationCount and, for
' value-defined subgroups, sets SubgroupSize to the longest run. BuildSubgroupCells then sizes
' CellValues from those two numbers and fills it. Subgroups are either runs of equal consecutive
' subgroup values (SubgroupType 0) or fixed chunks of SubgroupSize included rows. While filling,
' ResetSegmentBounds and RecordRowInSegments rewrite the CalcRows and ChartRows segment bounds
' from data-row numbers into subgroup numbers, sharing the RowIndex field as the current row.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder


#Region " Xbar Charts "

	'*****************************************************************************************************************
	'Permanent flag variables
	'*****************************************************************************************************************

	'*****************************************************************************************************************
	'Identifies highest number of subgroups in each group
	'*****************************************************************************************************************
	Private Sub ComputeSubgroupSizes()
		Dim Count As Integer
		Dim MaxCount As Integer
		Dim SubgroupVal As Object, Index As Object, Value As New ValueModel.ValueType
		' The subgroup column is read as text, so a run is a sequence of consecutive values that
		' compare equal as strings.
		Value.VarNo = _chartParams.SubgroupVar
		Value.InternalType = FENBEFEN.Enums._InternalType.Text

		' FirstValueFlag stays True until the first included row with a non-empty subgroup value;
		' until then each row restarts the counts, so leading blank rows are not counted.
		FirstValueFlag = True

		' Example for SubgroupType 0: included values A, A, "", A, B, B, B give runs A(3) and
		' B(3), because blank rows are skipped without breaking a run, so MaxCount is 3 and
		' ObservationCount is 2.
		If _chartParams.SubgroupType = 0 Then

			_chartParams.SubgroupSize = 0

			For RowIndex = _chartParams.First To _chartParams.Last

				If FilterEngine.IsRowAllowed(RowIndex) Then

					RowIncluded = CheckRowIncluded(RowIndex)

					If RowIncluded = True Then

						If FirstValueFlag = True Then

							Count = 1
							MaxCount = 1
							Value.Row = RowIndex
							SubgroupVal = DataReader.GetValue(Value)
							Index = DataReader.GetValue(Value)
							If SubgroupVal <> "" Then FirstValueFlag = False
							ObservationCount = 1

						Else

							Value.Row = RowIndex
							SubgroupVal = DataReader.GetValue(Value)

							If SubgroupVal <> "" Then
								' Index holds the previous non-empty subgroup value; a change of
								' value starts a new run and a new subgroup.
								If SubgroupVal = Index Then

									Count += 1
									If Count > MaxCount Then
										MaxCount = Count
									End If

								Else

									Count = 1
									ObservationCount += 1

								End If
								Index = SubgroupVal

							End If

						End If
					End If

				End If

			Next RowIndex

			' SubgroupSize becomes the longest run so that every subgroup fits in one row of
			' CellValues.
			_chartParams.SubgroupSize = MaxCount

		Else
			' The first subgroup is already open, so ObservationCount starts at 1 and grows each
			' time a chunk exceeds SubgroupSize; with 10 included rows and size 4, rows 5 and 9
			' start new subgroups, giving 3, the last one partial.
			Count = 0
			ObservationCount = 1
			For RowIndex = _chartParams.First To _chartParams.Last
				If FilterEngine.IsRowAllowed(RowIndex) Then
					RowIncluded = CheckRowIncluded(RowIndex)
					If RowIncluded = True Then
						Count += 1

						If Count > _chartParams.SubgroupSize Then
							Count = 1
							ObservationCount += 1
						End If
					End If

				End If

			Next RowIndex

		End If

	End Sub


	'*****************************************************************************************************************
	' Organizes data
	'*****************************************************************************************************************
	Private Sub BuildSubgroupCells()
		Dim Value As New ValueModel.ValueType
		Dim Res As New ValueModel.ValueType
		Dim LabVar As New ValueModel.ValueType
		Dim PointLabel As New ValueModel.ValueType

		Dim SubGroupVal, LabVal As Object
		Dim Count As Integer
		Dim CountNum As Integer

		' Column SubgroupSize + 1 holds the label and SubgroupSize + 2 the point label; when both
		' are set the second ReDim gives the wider array, which still holds column SubgroupSize +
		' 1. Index 0 of both dimensions stays unused.
		If _chartParams.LabelVar > 0 Then
			ReDim CellValues(ObservationCount, _chartParams.SubgroupSize + 1)
			LabVar.VarNo = _chartParams.LabelVar
			LabVar.InternalType = FENBEFEN.Enums._InternalType.Text
		End If

		If _chartParams.PointLabelVar > 0 Then
			ReDim CellValues(ObservationCount, _chartParams.SubgroupSize + 2)
			PointLabel.VarNo = _chartParams.PointLabelVar
			PointLabel.InternalType = FENBEFEN.Enums._InternalType.Text
		End If

		If _chartParams.LabelVar <= 0 And _chartParams.PointLabelVar <= 0 Then
			ReDim CellValues(ObservationCount, _chartParams.SubgroupSize)
		End If

		Res.VarNo = _chartParams.RespVar
		Res.InternalType = FENBEFEN.Enums._InternalType.Numeric

		Value.VarNo = _chartParams.SubgroupVar
		Value.InternalType = FENBEFEN.Enums._InternalType.Text
		FirstValueFlag = True

		' Must run before any RecordRowInSegments call, since it saves the old row bounds in the
		' Hold arrays and clears rFirst and RLast to 0 for refilling.
		ResetSegmentBounds()

		ValueCount = 0

		If _chartParams.SubgroupType = 0 Then

			For RowIndex = _chartParams.First To _chartParams.Last

				If FilterEngine.IsRowAllowed(RowIndex) Then

					RowIncluded = CheckRowIncluded(RowIndex)

					If RowIncluded = True Then

						If FirstValueFlag = True Then
							Value.Row = RowIndex
							Res.Row = RowIndex
							SubGroupVal = DataReader.GetValue(Value)
							' LabVal holds the previous subgroup value, not a label; later rows
							' compare against it to detect a subgroup change.
							LabVal = DataReader.GetValue(Value)
							If SubGroupVal <> "" Then
								FirstValueFlag = False
								CountNum = 1
								Count = 1
								' Response values fill columns 1 to SubgroupSize of row CountNum,
								' while the label and point label come from the first row of each
								' subgroup.
								CellValues(CountNum, Count) = DataReader.GetValue(Res)

								RecordRowInSegments(CountNum)

								' Tack on Label variable if it exists
								If _chartParams.LabelVar > 0 Then

									LabVar.Row = RowIndex
									CellValues(CountNum, _chartParams.SubgroupSize + 1) = DataReader.GetValue(LabVar)

								End If

								' Tack on label variable if it exists
								If _chartParams.PointLabelVar > 0 Then

									PointLabel.Row = RowIndex
									CellValues(CountNum, _chartParams.SubgroupSize + 2) = DataReader.GetValue(PointLabel)

								End If

							End If

						Else

							Value.Row = RowIndex
							Res.Row = RowIndex
							SubGroupVal = DataReader.GetValue(Value)

							If SubGroupVal <> "" Then

								If SubGroupVal = LabVal Then

									Count += 1
									CellValues(CountNum, Count) = DataReader.GetValue(Res)

									RecordRowInSegments(CountNum)

								Else

									'fill up rest of row with -1.7E308 so the mean function will correctly find the number of subgroups
									If Count < _chartParams.SubgroupSize Then
										For c = Count + 1 To _chartParams.SubgroupSize
											CellValues(CountNum, c) = -1.7E+308
										Next c
										' Whether or not the previous subgroup needed padding, the
										' new subgroup starts at column 1 of the next row.
										Count = 1
										CountNum += 1
										CellValues(CountNum, Count) = DataReader.GetValue(Res)

										RecordRowInSegments(CountNum)
									Else
										Count = 1
										CountNum += 1
										CellValues(CountNum, Count) = DataReader.GetValue(Res)

										RecordRowInSegments(CountNum)
									End If


									' Tack on label variable if it exists
									If _chartParams.LabelVar > 0 Then

										LabVar.Row = RowIndex
										CellValues(CountNum, _chartParams.SubgroupSize + 1) = DataReader.GetValue(LabVar)

									End If

									' Tack on label variable if it exists
									If _chartParams.PointLabelVar > 0 Then

										PointLabel.Row = RowIndex
										CellValues(CountNum, _chartParams.SubgroupSize + 2) = DataReader.GetValue(PointLabel)

									End If

								End If

								LabVal = SubGroupVal

							Else

								' A row with an empty subgroup value adds no cell but is still
								' mapped to the current subgroup for segment bounds.
								RecordRowInSegments(CountNum)

							End If

						End If

					End If

				Else

					' Rows the filter rejects are likewise mapped to the current subgroup in any
					' segment whose saved row range contains them.
					RecordRowInSegments(CountNum)

				End If

			Next RowIndex

		Else

			CountNum = 1
			Count = 0
			For RowIndex = _chartParams.First To _chartParams.Last
				If FilterEngine.IsRowAllowed(RowIndex) Then
					RowIncluded = CheckRowIncluded(RowIndex)
					If RowIncluded = True Then
						Count += 1
						' Labels for the first subgroup come from its first included row; later
						' subgroups take theirs in the rollover below.
						If CountNum = 1 And Count = 1 Then

							If _chartParams.LabelVar > 0 Then
								LabVar.Row = RowIndex
								CellValues(CountNum, _chartParams.SubgroupSize + 1) = DataReader.GetValue(LabVar)
							End If

							If _chartParams.PointLabelVar > 0 Then
								PointLabel.Row = RowIndex
								CellValues(CountNum, _chartParams.SubgroupSize + 2) = DataReader.GetValue(PointLabel)
							End If
						End If
						' With SubgroupSize 4, the fifth included row gives Count 5, which moves
						' to CountNum 2 and becomes its observation 1.
						If Count > _chartParams.SubgroupSize Then
							CountNum += 1
							Count = 1

							If _chartParams.LabelVar > 0 Then
								LabVar.Row = RowIndex
								CellValues(CountNum, _chartParams.SubgroupSize + 1) = DataReader.GetValue(LabVar)
							End If

							If _chartParams.PointLabelVar > 0 Then
								PointLabel.Row = RowIndex
								CellValues(CountNum, _chartParams.SubgroupSize + 2) = DataReader.GetValue(PointLabel)
							End If
						End If

						'get response value
						Res.Row = RowIndex
						CellValues(CountNum, Count) = DataReader.GetValue(Res)

						RecordRowInSegments(CountNum)

					End If

				Else

					RecordRowInSegments(CountNum)

				End If

			Next RowIndex

			' Only the final fixed-size subgroup can be partial; its empty cells get the same
			' -1.7E+308 filler as the value-defined branch.
			If Count < _chartParams.SubgroupSize Then
				For c = Count + 1 To _chartParams.SubgroupSize
					CellValues(CountNum, c) = -1.7E+308
					RecordRowInSegments(CountNum)
				Next c
			End If
		End If
	End Sub



	''' <summary>
	''' Copies each segment's first and last data rows into the Hold arrays, then reallocates rFirst
	''' and RLast at the same size, which zeroes them, so RecordRowInSegments can fill them with
	''' subgroup numbers.
	''' </summary>
	Private Sub ResetSegmentBounds()

		'create holder for values so we can fill at the end
		ReDim _chartParams.CalcRows.rFirstHold(_chartParams.CalcRows.NumSegments), _chartParams.CalcRows.RLastHold(_chartParams.CalcRows.NumSegments)
		' Segments are numbered from 1, so index 0 is not copied.
		For i = 1 To _chartParams.CalcRows.NumSegments
			_chartParams.CalcRows.rFirstHold(i) = _chartParams.CalcRows.rFirst(i)
			_chartParams.CalcRows.RLastHold(i) = _chartParams.CalcRows.RLast(i)
		Next i


		ReDim _chartParams.ChartRows.rFirstHold(_chartParams.ChartRows.NumSegments), _chartParams.ChartRows.RLastHold(_chartParams.ChartRows.NumSegments)
		For i = 1 To _chartParams.ChartRows.NumSegments
			_chartParams.ChartRows.rFirstHold(i) = _chartParams.ChartRows.rFirst(i)
			_chartParams.ChartRows.RLastHold(i) = _chartParams.ChartRows.RLast(i)
		Next i

		'Resets array to store analysis data location
		ReDim _chartParams.CalcRows.rFirst(_chartParams.CalcRows.NumSegments), _chartParams.CalcRows.RLast(_chartParams.CalcRows.NumSegments)
		ReDim _chartParams.ChartRows.rFirst(_chartParams.ChartRows.NumSegments), _chartParams.ChartRows.RLast(_chartParams.ChartRows.NumSegments)

	End Sub

	''' <summary>
	''' For each segment whose saved row range contains the shared RowIndex, rFirst takes the first
	''' subgroup number seen (0 means not yet set) and RLast the largest; a segment over rows 1 to 8
	''' with fixed subgroups of 4 and all rows included ends with rFirst 1 and RLast 2.
	''' </summary>
	Private Sub RecordRowInSegments(ByVal Count As Integer)

		For i = 1 To _chartParams.CalcRows.NumSegments
			If RowIndex >= _chartParams.CalcRows.rFirstHold(i) And RowIndex <= _chartParams.CalcRows.RLastHold(i) Then
				If _chartParams.CalcRows.rFirst(i) = 0 Then _chartParams.CalcRows.rFirst(i) = Count
				If Count > _chartParams.CalcRows.RLast(i) Then
					_chartParams.CalcRows.RLast(i) = Count
				End If
			End If
		Next

		' ChartRows segments get the same mapping as CalcRows, each tested against its own saved
		' bounds.
		For i = 1 To _chartParams.ChartRows.NumSegments
			If RowIndex >= _chartParams.ChartRows.rFirstHold(i) And RowIndex <= _chartParams.ChartRows.RLastHold(i) Then
				If _chartParams.ChartRows.rFirst(i) = 0 Then _chartParams.ChartRows.rFirst(i) = Count
				If Count > _chartParams.ChartRows.RLast(i) Then
					_chartParams.ChartRows.RLast(i) = Count
				End If
			End If
		Next

	End Sub




#End Region


End Class
End Namespace
