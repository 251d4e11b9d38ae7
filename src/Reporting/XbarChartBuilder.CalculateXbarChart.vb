' Builds the per-subgroup statistics behind an X-bar chart and then its limits. It merges the
' calculation and chart row ranges, then reads each subgroup either from columns (InputType 0) or
' from rows. Each subgroup's values, mean, range and SD go into ChartTypes, while counts, totals,
' ranges and squared deviations are summed per segment of CalcRows. A second pass over the
' segments turns those sums into grand means, average ranges, average and pooled SDs and sigma
' estimates in the 2-D tables, and picks one column of them by _axisCount. The method ends by
' calling ComputeLimits, ComputeControlLimits, DetectRunRules and ComputeSigmaMultipleLimits on
' this shared state.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder

	Private Sub CalculateXbarChart()
		' Both row sets are first bounded by RowStop. First and Last then become their union, so
		' the reading loops cover every row either set needs; CalcRows 5..40 with ChartRows 1..30
		' gives First 1 and Last 40.
		ControlChartRules.SetRowRange(_chartParams.RowStop, _chartParams.CalcRows)
		ControlChartRules.SetRowRange(_chartParams.RowStop, _chartParams.ChartRows)
		_chartParams.First = _chartParams.CalcRows.First
		_chartParams.Last = _chartParams.CalcRows.Last
		If _chartParams.ChartRows.Last > _chartParams.Last Then
			_chartParams.Last = _chartParams.ChartRows.Last
		End If
		If _chartParams.ChartRows.First < _chartParams.First Then
			_chartParams.First = _chartParams.ChartRows.First
		End If


		' An empty or single-row span sets the error text and returns before any array is
		' re-created, so nothing below runs.
		If _chartParams.Last <= _chartParams.First Then
			_errorMessage = _noteTexts(116)
			Exit Sub
		End If

		' ComputeSubgroupSizes and BuildSubgroupCells run first for column input, and NumVars
		' takes SubgroupSize, which then sizes _extraB and each RawData.
		If _chartParams.InputType = 0 Then
			ComputeSubgroupSizes()
			BuildSubgroupCells()
			_chartParams.NumVars = _chartParams.SubgroupSize
		End If


		' Each per-segment array is re-created zero-filled with indices 0..SubgroupTotal; segment
		' k uses index k, and index 0 of the 1-D arrays is never written here.
		SubgroupTotal = _chartParams.CalcRows.NumSegments
		ReDim _displacementValues(SubgroupTotal)
		ReDim _stressValues(SubgroupTotal)
		ReDim _strainValues(SubgroupTotal)
		ReDim _rankIndices(SubgroupTotal)
		ReDim _weights(SubgroupTotal)
		ReDim CenterTable(SubgroupTotal, 3)
		ReDim _massMatrix(SubgroupTotal, 3)
		ReDim _transformMatrix(SubgroupTotal, 3)
		ReDim _rulerPositions(SubgroupTotal)
		ReDim F1CenterTable(SubgroupTotal, 3)
		ReDim _sectionGrid(SubgroupTotal, 3)
		ReDim _sectionInertia(SubgroupTotal, 3)
		ReDim SigmaMultiplierTable(SubgroupTotal, 3)
		ReDim _plotGridZ(SubgroupTotal, 3)
		ReDim _tickValues(SubgroupTotal)
		ReDim _xValues(SubgroupTotal)
		ReDim _yValues(SubgroupTotal)
		' _plotGridY and _influenceMatrix are re-created only on page 1; on other pages they keep
		' the values from the last call that allocated them, including the sigma and center
		' written at the end of that call.
		If _pageIndex = 1 Then
			ReDim _plotGridY(SubgroupTotal, 3)
			ReDim _influenceMatrix(SubgroupTotal, 3)
		End If
		ReDim _wValues(SubgroupTotal)
		ReDim _zValues(SubgroupTotal)
		ReDim _meanTable(SubgroupTotal, 3)
		ReDim _compliance(SubgroupTotal, 3)
		ReDim _rowIndices(SubgroupTotal)
		ReDim _columnIndices(SubgroupTotal)
		' _extraB is scratch for the current subgroup, indexed by value position rather than by
		' segment.
		ReDim _extraB(_chartParams.NumVars)
		ReDim _chartParams.mincount(SubgroupTotal)
		ReDim _chartParams.XCenter(SubgroupTotal)
		ReDim _chartParams.XSigma(SubgroupTotal)
		ReDim _chartParams.arbar(SubgroupTotal)
		ReDim _chartParams.axbar(SubgroupTotal)
		ReDim _chartParams.brbar(SubgroupTotal)
		ReDim _chartParams.bxbar(SubgroupTotal)
		ReDim _chartParams.rcenter(SubgroupTotal)
		ReDim _chartParams.rsigma(SubgroupTotal)
		ReDim _chartParams.Mean(SubgroupTotal)
		ReDim _chartParams.Sigma(SubgroupTotal)
		ReDim _chartParams.capcount(SubgroupTotal)
		ReDim _chartParams.cl3Lower(SubgroupTotal)
		ReDim _chartParams.cl3upper(SubgroupTotal)
		ReDim _chartParams.cl4lower(SubgroupTotal)
		ReDim _chartParams.cl4upper(SubgroupTotal)
		ReDim _chartParams.PrcntUs(SubgroupTotal)
		ReDim _chartParams.PrcntLs(SubgroupTotal)

		ReDim _chartParams.bin(SubgroupTotal, 7)
		ReDim _chartParams.bincount(SubgroupTotal, 7)
		ReDim _chartParams.cpk1(SubgroupTotal)
		ReDim _chartParams.cpk2(SubgroupTotal)
		ReDim _chartParams.cpk(SubgroupTotal)
		ReDim _chartParams.CP(SubgroupTotal)
		ReDim _chartParams.ztarget(SubgroupTotal)
		ReDim _chartParams.zlower(SubgroupTotal)
		ReDim _chartParams.zupper(SubgroupTotal)
		ReDim _chartParams.cpLower(SubgroupTotal)
		ReDim _chartParams.cpUpper(SubgroupTotal)
		ReDim _chartParams.cpkLower(SubgroupTotal)
		ReDim _chartParams.cpkUpper(SubgroupTotal)
		ReDim _chartParams.Freq(SubgroupTotal, 10)
		ReDim _chartParams.xbarLow(SubgroupTotal)
		ReDim _chartParams.xbarUp(SubgroupTotal)

		ReDim _chartParams.sbarLow(SubgroupTotal)
		ReDim _chartParams.sbarUp(SubgroupTotal)
		ReDim _chartParams.rbarLow(SubgroupTotal)
		ReDim _chartParams.rbarUp(SubgroupTotal)
		ReDim _chartParams.Count(SubgroupTotal)
		ReDim _indexValues(SubgroupTotal)
		ReDim _pointIds(SubgroupTotal)
		ReDim _lineIds(SubgroupTotal)

		_endNodeId = 1000
		_duplexMode = 0
		ReDim _dofValues(_endNodeId)
		' These min/max pairs start at opposite extremes of Double: MinBarLower/MaxBarUpper for
		' subgroup ranges, _minLimit/_fatigueValue for means, _sectionRadius/_sectionModulus for
		' SDs.
		MinBarLower = 1.7E+308
		MaxBarUpper = -1.7E+308
		_minLimit = MinBarLower
		_fatigueValue = MaxBarUpper
		_sectionRadius = 1.7E+308
		_sectionModulus = -1.7E+308

		Dim Segment As Integer
		Dim g As Integer
		Dim i As Integer

		' mincount starts at the largest possible subgroup size, so each kept subgroup's count can
		' only lower it.
		For ColumnIndex = 1 To SubgroupTotal
			_chartParams.mincount(ColumnIndex) = _chartParams.NumVars
		Next

		_chartParams.MaxCount = 0
		' _curvatureValue and _strainValue track the smallest and largest single value over all
		' subgroups.
		_strainValue = -1.7E+308
		_curvatureValue = 1.7E+308

		With _panelForm
			NoteWriter.AppendText(.RichTextBox_Notes, _noteTexts(34))
		End With

		If _chartParams.InputType = 0 Then  'subgroups in columns
			ReDim _extraValues(_chartParams.SubgroupSize)
			_chartParams.obscount = 0
			' ChartTypes and the label arrays get one slot per input row; kept subgroups fill them
			' in order, and ChartTypes is trimmed to obscount later.
			ReDim ChartTypes(ObservationCount)
			ReDim _caseNames(ObservationCount)
			ReDim _caseLabels(ObservationCount)
			For i = 1 To ObservationCount
				' Re-created on every row so flags from the previous row never carry over.
				ReDim _flagValues(_chartParams.SubgroupSize)
				' Every 1000th row yields to the message loop and posts the row number as
				' progress.
				If i Mod 1000 = 0 Then
					ProgressReporter.DoEvents()
					With _panelForm
						NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(987197) & i)
					End With



				End If


				CellWriter.ReadSubgroupRow(i, _chartParams.SubgroupSize, CellValues, _flagValues, _extraValues, _materialId)
				' _materialId is stored below as the row's Missing value. A missing label cell is
				' taken off it so only data cells count against SubgroupSize, and the row is kept
				' only while that count stays below SubgroupSize.
				If _materialId <> 0 Then
					If _chartParams.LabelVar > 0 Then
						If _valueTypesA(_labelIndex).IsMissing Then _materialId -= 1
					End If
				End If

				If _materialId < _chartParams.SubgroupSize Then

					_chartParams.obscount += 1
					_barCount = _chartParams.obscount
					ChartTypes(_chartParams.obscount).Row = i
					ChartTypes(_chartParams.obscount).Segment = -1
					' Every segment is scanned, and the last one starting at or before the row
					' wins: inside it gives +k, past its end gives -k, and before the first
					' segment the -1 default stays. With segments 1..10 and 21..30, row 25 gets 2,
					' row 15 gets -1 and row 35 gets -2. Only positive segments feed the
					' per-segment sums.
					For _panelIndex = 1 To _chartParams.CalcRows.NumSegments
						If _chartParams.CalcRows.rFirst(_panelIndex) <= i Then
							If i <= _chartParams.CalcRows.RLast(_panelIndex) Then
								ChartTypes(_chartParams.obscount).Segment = _panelIndex
							Else
								ChartTypes(_chartParams.obscount).Segment = -_panelIndex
							End If
						End If
					Next
					ColumnIndex = ChartTypes(_chartParams.obscount).Segment
					ChartTypes(_chartParams.obscount).Missing = _materialId


					' Labels come from the cells after the subgroup values: SubgroupSize+1 holds
					' the case name and +2 the point label. An empty case name falls back to the
					' row number.
					If _chartParams.LabelVar > 0 Then
						_labelSuffix = CellValues(i, _chartParams.SubgroupSize + 1)
						If _labelSuffix > "" Then
							_caseNames(_chartParams.obscount) = _labelSuffix
						Else
							_caseNames(_chartParams.obscount) = Format(i)
						End If
					Else
						_caseNames(_chartParams.obscount) = Format(i)
					End If

					If _chartParams.PointLabelVar > 0 Then
						_labelSuffix = CellValues(i, _chartParams.SubgroupSize + 2)
						If _labelSuffix > "" Then
							_caseLabels(_chartParams.obscount) = _labelSuffix
						Else
							_caseLabels(_chartParams.obscount) = ""
						End If
					Else
						_caseLabels(_chartParams.obscount) = ""
					End If

					' Per-subgroup accumulators: _nodeCount counts present values, _shrinkageValue
					' sums them (later the mean), and _dofLimit/_dofTolerance bound them.
					_nodeCount = 0
					_shrinkageValue = 0.0
					_dofLimit = 1.7E+308
					_dofTolerance = -1.7E+308

					' RawData is sized for every value, filled with the present ones from index 1,
					' then trimmed to _nodeCount.
					ReDim Preserve ChartTypes(_barCount).RawData(_chartParams.NumVars)

					For _panelIndex = 1 To _chartParams.NumVars
						If _flagValues(_panelIndex) = False Then
							_yieldValue = _extraValues(_panelIndex)
							_extraB(_panelIndex) = _yieldValue
							MathHelper.WidenRange(_yieldValue, _curvatureValue, _strainValue)
							MathHelper.WidenRange(_yieldValue, _dofLimit, _dofTolerance)
							_shrinkageValue += _extraB(_panelIndex)
							_nodeCount += 1
							ChartTypes(_barCount).RawData(_nodeCount) = _yieldValue
						End If

					Next
					ChartTypes(_barCount).NumRawData = _nodeCount
					ReDim Preserve ChartTypes(_barCount).RawData(_nodeCount)

					' Range is the largest minus the smallest present value; for 3, 7, 5 it is 4.
					ChartTypes(_barCount).Range = (_dofTolerance - _dofLimit)

					' Per-segment sums: Count of subgroups, _rankIndices of values,
					' _meanTable(k,1) of value totals and _weights of ranges. The second pass
					' divides them into the grand mean and the average range.
					If ColumnIndex > 0 Then
						With _chartParams
							.Count(ColumnIndex) += 1


						End With
						_rankIndices(ColumnIndex) += _nodeCount
						_meanTable(ColumnIndex, 1) += _shrinkageValue
						_weights(ColumnIndex) += ChartTypes(_barCount).Range
					End If


					ChartTypes(_barCount).Count = _nodeCount
					' The sum becomes the mean here, and the deviation loop below measures against
					' it.
					_shrinkageValue = (_shrinkageValue / _nodeCount)
					ChartTypes(_barCount).xbar = _shrinkageValue


					' Moving-average and EWMA fields start at -1.7E+308, the same sentinel this
					' method uses to mark an absent mean or range.
					If _chartParams.ShowMA = 1 Then
						ChartTypes(_barCount).Ewmaxbar = -1.7E+308
						ChartTypes(_barCount).ExLimits.Upper = -1.7E+308
						ChartTypes(_barCount).ExLimits.Lower = -1.7E+308
					End If

					If _chartParams.ShowEwmaXbar = 1 Then
						ChartTypes(_barCount).Ewmaxbar = -1.7E+308
						ChartTypes(_barCount).ExLimits.Upper = -1.7E+308
						ChartTypes(_barCount).ExLimits.Lower = -1.7E+308
					End If

					If _chartParams.ShowEwmaR = 1 Then
						ChartTypes(_barCount).EwmaRbar = -1.7E+308
						ChartTypes(_barCount).ErLimits.Upper = -1.7E+308
						ChartTypes(_barCount).ErLimits.Lower = -1.7E+308
					End If


					MathHelper.WidenRange(ChartTypes(_barCount).Range, MinBarLower, MaxBarUpper)
					MathHelper.WidenRange(ChartTypes(_barCount).xbar, _minLimit, _fatigueValue)

					' mincount and _indexValues keep the smallest and largest subgroup size per
					' segment. MaxCount is the largest over all subgroups and later selects the
					' d2, d3, c4 and F1 constants.
					If _nodeCount > 0 And ColumnIndex > 0 Then
						If _nodeCount < _chartParams.mincount(ColumnIndex) Then _chartParams.mincount(ColumnIndex) = _nodeCount
					End If

					If _nodeCount > _chartParams.MaxCount Then _chartParams.MaxCount = _nodeCount
					If ColumnIndex > 0 AndAlso _nodeCount > _indexValues(ColumnIndex) Then
						_indexValues(ColumnIndex) = _nodeCount
					End If

					If ColumnIndex > 0 Then
						_columnIndices(ColumnIndex) += 1
					End If

					' Only subgroups with two or more values have a spread; _rowIndices counts
					' them per segment.
					If _nodeCount > 1 Then
						If ColumnIndex > 0 Then
							_rowIndices(ColumnIndex) += 1
						End If
						_loadCount = 0
						ChartTypes(_barCount).SD = 0.0
						' _loadCount skips the first present value, so SsTotalCount and _yValues
						' grow by n-1 while SSTotal and _xValues collect the squared deviations.
						' For 2, 4, 6 with mean 4, that adds 8 and 2.
						For _panelIndex = 1 To _chartParams.NumVars
							If _flagValues(_panelIndex) = False Then
								_rulerSpacing = _extraB(_panelIndex) - _shrinkageValue
								_rulerSpacing = _rulerSpacing * _rulerSpacing
								ChartTypes(_barCount).SSTotal += _rulerSpacing
								If ColumnIndex > 0 Then
									_xValues(ColumnIndex) += _rulerSpacing
								End If
								ChartTypes(_barCount).SD += _rulerSpacing
								If _loadCount = 1 Then
									ChartTypes(_barCount).SsTotalCount += 1
									If ColumnIndex > 0 Then
										_yValues(ColumnIndex) += 1
									End If
								End If


								_loadCount = 1
							End If


						Next
						' A subgroup whose values are all equal skips this block. It still adds to
						' _xValues, _yValues and _wValues, but not to _zValues or _rulerPositions.
						If ColumnIndex > 0 Then _wValues(ColumnIndex) += (_nodeCount - 1)
						If ChartTypes(_barCount).SD > 0.0 Then

							' Sample SD with n-1 in the divisor; for 2, 4, 6 it is Sqrt(8 / 2) =
							' 2.
							ChartTypes(_barCount).SD = Sqrt(ChartTypes(_barCount).SD / (_nodeCount - 1))
							If ColumnIndex > 0 Then
								' SD² times (n-1) gives back the sum of squared deviations, so
								' _zValues / _wValues is the pooled variance of all the
								' subgroups.
								_zValues(ColumnIndex) += (ChartTypes(_barCount).SD * ChartTypes(_barCount).SD * (_nodeCount - 1))
							End If

							' _rulerPositions sums subgroup SDs per segment; the second pass
							' divides it by Count to get the average SD.
							MathHelper.WidenRange(ChartTypes(_barCount).SD, _sectionRadius, _sectionModulus)
							If ColumnIndex > 0 Then
								_rulerPositions(ColumnIndex) += ChartTypes(_barCount).SD
							End If
						End If
					Else
						' Single-value subgroups feed an individuals estimate with a count, sum
						' and sum of squares, but only when the first position holds the value.
						If _flagValues(1) = False Then
							If ColumnIndex > 0 Then
								_stressValues(ColumnIndex) += 1
								_displacementValues(ColumnIndex) += _extraB(1)
								_strainValues(ColumnIndex) += (_extraB(1) * _extraB(1))
							End If
						End If

					End If

				End If
			Next
		Else                    'subgroups in rows
			' Row input treats each row in First..Last as one subgroup of NumVars variables; the
			' arrays are sized by Last, which is at least the number of rows kept.
			ReDim _extraValues(_startNodeId)
			_chartParams.obscount = 0
			ReDim ChartTypes(_chartParams.Last)
			ReDim _caseNames(_chartParams.Last)
			ReDim _caseLabels(_chartParams.Last)

			For RowIndex = _chartParams.First To _chartParams.Last
				If RowIndex Mod 1000 = 0 Then
					ProgressReporter.DoEvents()
					With _panelForm
						NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & RowIndex)
					End With

				End If
				' A row is read only if it passes both the filter and CheckRowIncluded.
				If FilterEngine.IsRowAllowed(RowIndex) Then
					RowIncluded = CheckRowIncluded(RowIndex)

					If RowIncluded Then
						CellWriter.ReadRecord(RowIndex, _labelIndex, _valueTypesA, _extraValues, _materialId)

						' As in the column branch, missing label and point-label cells come off
						' the Missing value, and the row is kept only while that value stays below
						' NumVars.
						If _materialId <> 0 Then
							If _chartParams.LabelVar > 0 Then
								If _valueTypesA(_extraCount).IsMissing Then _materialId -= 1
							End If
							If _chartParams.PointLabelVar > 0 Then
								If _valueTypesA(_extraTotal).IsMissing Then _materialId -= 1
							End If
						End If

						If _materialId < _chartParams.NumVars Then


							_chartParams.obscount += 1
							_barCount = _chartParams.obscount
							ChartTypes(_chartParams.obscount).Row = RowIndex
							ChartTypes(_chartParams.obscount).Segment = -1
							' Same segment rule as the column branch, applied to the sheet row
							' number.
							For _panelIndex = 1 To _chartParams.CalcRows.NumSegments
								If _chartParams.CalcRows.rFirst(_panelIndex) <= RowIndex Then
									If RowIndex <= _chartParams.CalcRows.RLast(_panelIndex) Then
										ChartTypes(_chartParams.obscount).Segment = _panelIndex
									Else
										ChartTypes(_chartParams.obscount).Segment = -_panelIndex
									End If
								End If
							Next


							ColumnIndex = ChartTypes(_chartParams.obscount).Segment
							ChartTypes(_chartParams.obscount).Missing = _materialId


							If _chartParams.LabelVar > 0 Then
								' Here labels are read from the record's own values at LabelVar
								' and PointLabelVar.
								_labelSuffix = _extraValues(_chartParams.LabelVar)
								If _labelSuffix > "" Then
									_caseNames(_chartParams.obscount) = _labelSuffix
								Else
									_caseNames(_chartParams.obscount) = Format(RowIndex)
								End If
							Else
								_caseNames(_chartParams.obscount) = Format(RowIndex)
							End If
							If _chartParams.PointLabelVar > 0 Then
								_labelSuffix = _extraValues(_chartParams.PointLabelVar)
								If _labelSuffix > "" Then
									_caseLabels(_chartParams.obscount) = _labelSuffix
								Else
									_caseLabels(_chartParams.obscount) = ""
								End If

							Else
								_caseLabels(_chartParams.obscount) = ""
							End If

							_nodeCount = 0
							_shrinkageValue = 0.0
							_dofLimit = 1.7E+308
							_dofTolerance = -1.7E+308

							ReDim Preserve ChartTypes(_barCount).RawData(_chartParams.NumVars)

							' Each variable is read through its VarNo, and the missing test comes
							' from _valueTypesA instead of _flagValues; the statistics that follow
							' match the column branch.
							For _panelIndex = 1 To _chartParams.NumVars
								If _valueTypesA(_panelIndex).IsMissing = False Then
									_yieldValue = _extraValues(_valueTypesA(_panelIndex).VarNo)
									_extraB(_panelIndex) = _yieldValue

									MathHelper.WidenRange(_yieldValue, _curvatureValue, _strainValue)
									MathHelper.WidenRange(_yieldValue, _dofLimit, _dofTolerance)
									_shrinkageValue += _extraB(_panelIndex)
									_nodeCount += 1
									ChartTypes(_barCount).RawData(_nodeCount) = _yieldValue
								End If

							Next
							ChartTypes(_barCount).NumRawData = _nodeCount
							ReDim Preserve ChartTypes(_barCount).RawData(_nodeCount)
							ChartTypes(_barCount).Range = _dofTolerance - _dofLimit

							If ColumnIndex > 0 Then
								With _chartParams
									.Count(ColumnIndex) += 1
								End With
								_rankIndices(ColumnIndex) += _nodeCount
								_meanTable(ColumnIndex, 1) += _shrinkageValue
								_weights(ColumnIndex) += ChartTypes(_barCount).Range
							End If


							ChartTypes(_barCount).Count = _nodeCount
							_shrinkageValue = _shrinkageValue / _nodeCount
							ChartTypes(_barCount).xbar = _shrinkageValue

							If _chartParams.ShowMA = 1 Then
								ChartTypes(_barCount).Ewmaxbar = -1.7E+308
								ChartTypes(_barCount).ExLimits.Upper = -1.7E+308
								ChartTypes(_barCount).ExLimits.Lower = -1.7E+308
							End If


							If _chartParams.ShowEwmaXbar = 1 Then
								ChartTypes(_barCount).Ewmaxbar = -1.7E+308
								ChartTypes(_barCount).ExLimits.Upper = -1.7E+308
								ChartTypes(_barCount).ExLimits.Lower = -1.7E+308
							End If

							If _chartParams.ShowEwmaR = 1 Then
								ChartTypes(_barCount).EwmaRbar = -1.7E+308
								ChartTypes(_barCount).ErLimits.Upper = -1.7E+308
								ChartTypes(_barCount).ErLimits.Lower = -1.7E+308
							End If


							MathHelper.WidenRange(ChartTypes(_barCount).Range, MinBarLower, MaxBarUpper)
							MathHelper.WidenRange(ChartTypes(_barCount).xbar, _minLimit, _fatigueValue)

							If _nodeCount > 0 And ColumnIndex > 0 Then
								If _nodeCount < _chartParams.mincount(ColumnIndex) Then _chartParams.mincount(ColumnIndex) = _nodeCount
							End If
							If _nodeCount > _chartParams.MaxCount Then _chartParams.MaxCount = _nodeCount
							If ColumnIndex > 0 AndAlso _nodeCount > _indexValues(ColumnIndex) Then
								_indexValues(ColumnIndex) = _nodeCount
							End If


							If ColumnIndex > 0 Then
								_columnIndices(ColumnIndex) += 1
							End If


							If _nodeCount > 1 Then
								If ColumnIndex > 0 Then
									_rowIndices(ColumnIndex) += 1
								End If
								_loadCount = 0
								ChartTypes(_barCount).SD = 0.0
								For _panelIndex = 1 To _chartParams.NumVars
									If _valueTypesA(_panelIndex).IsMissing = False Then
										_rulerSpacing = _extraB(_panelIndex) - _shrinkageValue
										_rulerSpacing = _rulerSpacing * _rulerSpacing
										ChartTypes(_barCount).SSTotal += _rulerSpacing
										If ColumnIndex > 0 Then
											_xValues(ColumnIndex) += _rulerSpacing
										End If
										ChartTypes(_barCount).SD += _rulerSpacing

										If _loadCount = 1 Then
											ChartTypes(_barCount).SsTotalCount += 1
											If ColumnIndex > 0 Then
												_yValues(ColumnIndex) += 1
											End If
										End If
										_loadCount = 1
									End If

								Next


								If ColumnIndex > 0 Then _wValues(ColumnIndex) = _wValues(ColumnIndex) + (_nodeCount - 1)
								If ChartTypes(_barCount).SD > 0.0 Then
									ChartTypes(_barCount).SD = Sqrt(ChartTypes(_barCount).SD / (_nodeCount - 1))

									If ColumnIndex > 0 Then
										_zValues(ColumnIndex) = _zValues(ColumnIndex) + (ChartTypes(_barCount).SD * ChartTypes(_barCount).SD * (_nodeCount - 1))
									End If

									MathHelper.WidenRange(ChartTypes(_barCount).SD, _sectionRadius, _sectionModulus)
									If ColumnIndex > 0 Then
										_rulerPositions(ColumnIndex) += ChartTypes(_barCount).SD
									End If
								End If

							Else
								If _valueTypesA(1).IsMissing = False Then
									If ColumnIndex > 0 Then
										_stressValues(ColumnIndex) += 1
										_displacementValues(ColumnIndex) += _extraB(1)
										_strainValues(ColumnIndex) += (_extraB(1) * _extraB(1))
									End If
								End If
							End If

						End If
					End If

				End If
			Next

		End If
		' Records the lowest and highest sheet row per segment. Abs folds rows past a segment's
		' end into that segment, and folds the -1 default into segment 1.
		If _emitSectionNotes <> 0 Then

			ReDim _restrainedDofs(SubgroupTotal)
			For ColumnIndex = 1 To SubgroupTotal
				_restrainedDofs(ColumnIndex) = _chartParams.Last
			Next

			ReDim _supportNodes(SubgroupTotal)

			For _barCount = 1 To _chartParams.obscount
				ColumnIndex = Abs(ChartTypes(_barCount).Segment)
				If ColumnIndex > 0 Then
					RowIndex = ChartTypes(_barCount).Row
					If RowIndex > _supportNodes(ColumnIndex) Then _supportNodes(ColumnIndex) = RowIndex
					If RowIndex < _restrainedDofs(ColumnIndex) Then _restrainedDofs(ColumnIndex) = RowIndex

				End If
			Next
		End If

		ProgressReporter.DoEvents()

		' If no subgroup held a value, the method stops with an error before any limits are
		' computed.
		If _chartParams.MaxCount <= 0 Or _chartParams.obscount < 1 Then
			_errorMessage = _noteTexts(117)
			Exit Sub
		End If
		' Drops the unused tail so ChartTypes has exactly obscount entries.
		ReDim Preserve ChartTypes(_chartParams.obscount)
		' Second pass, per segment. In the 2-D tables, column 0 holds the fixed or staged value
		' and columns 1 to 3 hold estimates: the average range in _massMatrix, the pooled SD and
		' then the average SD in _sectionGrid, the grand mean in _influenceMatrix, and in
		' _plotGridY the pooled SD, the average range over d2 and the average SD over c4.
		For ColumnIndex = 1 To SubgroupTotal
			' The constants depend only on MaxCount and are never taken below the n = 2 values,
			' which the individuals case needs for moving ranges.
			If _chartParams.MaxCount > 1 Then
				SigmaValue = NormalDistribution.GetD2(_chartParams.MaxCount, MinCountValues)
				_stressLimit = NormalDistribution.GetD3(_chartParams.MaxCount, LowerLimitValues)
				CenterUpperValue = NormalDistribution.GetC4(_chartParams.MaxCount)
				_chartParams.f1mc = NormalDistribution.GetF1(_chartParams.MaxCount, CenterUpperValue)
			Else
				SigmaValue = NormalDistribution.GetD2(2, MinCountValues)
				_stressLimit = NormalDistribution.GetD3(2, LowerLimitValues)
				CenterUpperValue = NormalDistribution.GetC4(2)
				_chartParams.f1mc = NormalDistribution.GetF1(2, CenterUpperValue)
			End If

			' When the segment has more than one degree of freedom, _tickValues takes the pooled
			' variance and, on page 1, _plotGridY(k,1) the pooled SD; the else branch zeroes
			' _plotGridY(k,1) on every page.
			If _yValues(ColumnIndex) > 1 Then
				_tickValues(ColumnIndex) = _xValues(ColumnIndex) / _yValues(ColumnIndex)
				If _pageIndex = 1 Then
					_plotGridY(ColumnIndex, 1) = If(_wValues(ColumnIndex) > 0, Sqrt(_zValues(ColumnIndex) / _wValues(ColumnIndex)), 0.0)
				End If
			Else
				_tickValues(ColumnIndex) = 0.0
				_plotGridY(ColumnIndex, 1) = 0.0
			End If

			' Individuals: no range chart, and each observation's Range becomes the moving range
			' to the previous present mean. The loop covers every observation whatever its
			' segment, so every segment gets the same average. Means 10, 12, 9 give ranges absent,
			' 2 and 3, so _scaleValue is 2.5.
			If _chartParams.MaxCount = 1 Then
				_chartParams.RangeChart = 0
				With _panelForm
					NoteWriter.AppendText(.RichTextBox_Notes, _noteTexts(133))
				End With
				_flagCount = 0
				_scaleLimit = 0.0
				_previousXbar = -1.7E+308
				For _barCount = 1 To _chartParams.obscount
					If _barCount Mod 1000 = 0 Then
						ProgressReporter.DoEvents()
						With _panelForm
							NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & _barCount)
						End With
					End If

					_currentXbar = ChartTypes(_barCount).xbar

					' An absent mean leaves _previousXbar unchanged (see below), so the next range
					' spans the gap.
					If _previousXbar <> -1.7E+308 And _currentXbar <> -1.7E+308 Then

						_flagCount += 1
						ChartTypes(_barCount).Range = Abs(_previousXbar - _currentXbar)

						MathHelper.WidenRange(ChartTypes(_barCount).Range, MinBarLower, MaxBarUpper)
						_scaleLimit += ChartTypes(_barCount).Range
					Else
						ChartTypes(_barCount).Range = -1.7E+308

					End If


					If _currentXbar <> -1.7E+308 Then _previousXbar = _currentXbar

				Next
				ProgressReporter.DoEvents()
				If _flagCount > 0 Then
					_scaleValue = (_scaleLimit / _flagCount)
				Else
					_scaleValue = 0.0
				End If
			End If

			' Grand mean of every value in the segment, copied into columns 1 to 3.
			If _rankIndices(ColumnIndex) > 0 Then
				_influenceMatrix(ColumnIndex, 1) = _meanTable(ColumnIndex, 1) / _rankIndices(ColumnIndex)

				_influenceMatrix(ColumnIndex, 2) = _influenceMatrix(ColumnIndex, 1)
				_influenceMatrix(ColumnIndex, 3) = _influenceMatrix(ColumnIndex, 1)
			End If

			If _chartParams.Count(ColumnIndex) > 0 Then

				' Average range and average SD are taken over all Count subgroups, including those
				' with one value or zero spread.
				If _chartParams.MaxCount > 1 Then
					_massMatrix(ColumnIndex, 2) = _weights(ColumnIndex) / _chartParams.Count(ColumnIndex)
					_massMatrix(ColumnIndex, 3) = _massMatrix(ColumnIndex, 2)
					_massMatrix(ColumnIndex, 1) = _massMatrix(ColumnIndex, 2)

					_sectionGrid(ColumnIndex, 3) = _rulerPositions(ColumnIndex) / _chartParams.Count(ColumnIndex)
					_sectionGrid(ColumnIndex, 2) = _sectionGrid(ColumnIndex, 3)
					_sectionGrid(ColumnIndex, 1) = _plotGridY(ColumnIndex, 1)
				Else

					' Individuals: the average moving range stands in for the average range, and
					' the SD comes from the single values.
					_massMatrix(ColumnIndex, 2) = _scaleValue
					_massMatrix(ColumnIndex, 3) = _scaleValue
					_massMatrix(ColumnIndex, 1) = _scaleValue

					_sectionGrid(ColumnIndex, 3) = 0
					_sectionGrid(ColumnIndex, 2) = 0
					If _stressValues(ColumnIndex) > 1.0 Then

						_displacementValues(ColumnIndex) = _displacementValues(ColumnIndex) / _stressValues(ColumnIndex)

						' Sample variance from the sums: for 2, 4, 6 it is (56 - 4 * 4 * 3) / 2 =
						' 4. The check turns a NaN or a small negative left by rounding into 0
						' before Sqrt.
						_sectionGrid(ColumnIndex, 1) = (_strainValues(ColumnIndex) - (_displacementValues(ColumnIndex) * _displacementValues(ColumnIndex) * _stressValues(ColumnIndex))) / (_stressValues(ColumnIndex) - 1)
						If Not (_sectionGrid(ColumnIndex, 1) >= 0.0) Then _sectionGrid(ColumnIndex, 1) = 0.0
						_sectionGrid(ColumnIndex, 1) = Sqrt(_sectionGrid(ColumnIndex, 1))

						' The SD is divided by c4 for the number of single values.
						_c4Value = NormalDistribution.GetC4(_stressValues(ColumnIndex))
						_plotGridY(ColumnIndex, 1) = _sectionGrid(ColumnIndex, 1) / _c4Value
					End If
				End If

			End If
			' SubIndex picks which column becomes the working sigma after the loop: 0 the fixed or
			' staged value, 1 the pooled SD, 2 the range-based one, 3 the SD-based one. RangeChart
			' is cleared above first, so an individuals chart with _axisCount 0 uses column 2. Any
			' other _axisCount keeps the previous SubIndex.
			Select Case _axisCount
				Case 0
					If _chartParams.RangeChart = 0 Then SubIndex = 2 Else SubIndex = 3
				Case 1
					SubIndex = 1
				Case 2, 3
					SubIndex = 0
			End Select


			' These are c4, d3 and d2 for MaxCount, or for n = 2 in the individuals case.
			BaseCenter = CenterUpperValue

			_chartParams.d3mc = _stressLimit

			BaseSpread = SigmaValue

			' Column 0 on page 1 is zero when _columnCount is 0, FixedSigma when StageType is 0,
			' and otherwise a staged value per segment.
			If _pageIndex = 1 Then
				If _columnCount = 0 Then
					_plotGridY(ColumnIndex, 0) = 0.0
				ElseIf _chartParams.StageType = 0 Then
					_plotGridY(ColumnIndex, 0) = _chartParams.FixedSigma
				Else
					' Segments beyond _secondIndex reuse the value stored at _secondIndex.
					If ColumnIndex <= _secondIndex Then
						_plotGridY(ColumnIndex, 0) = _sectionWidths(ColumnIndex)
					Else
						_plotGridY(ColumnIndex, 0) = _sectionWidths(_secondIndex)
					End If
				End If
			End If

			' Column 0 of the range and SD tables is scaled from that sigma: by d2 for ranges, and
			' by c4 for SDs unless _fourthIndex is 1.
			_massMatrix(ColumnIndex, 0) = _plotGridY(ColumnIndex, 0) * BaseSpread
			If _fourthIndex = 1 Then
				_sectionGrid(ColumnIndex, 0) = _plotGridY(ColumnIndex, 0)
			Else
				_sectionGrid(ColumnIndex, 0) = _plotGridY(ColumnIndex, 0) * BaseCenter
			End If
			' Fixed center on page 1 follows the same rule: zero, fixedxbar, or a staged value per
			' segment, with _firstIndex holding the last one stored.
			If _pageIndex = 1 Then
				If _chartParams.FixedMeanInt = 0 Then
					_influenceMatrix(ColumnIndex, 0) = 0.0
				ElseIf _chartParams.StageType = 0 Then
					_influenceMatrix(ColumnIndex, 0) = _chartParams.fixedxbar
				Else
					If ColumnIndex <= _firstIndex Then
						_influenceMatrix(ColumnIndex, 0) = _sectionDepths(ColumnIndex)
					Else
						_influenceMatrix(ColumnIndex, 0) = _sectionDepths(_firstIndex)
					End If
				End If
			End If

			ProgressReporter.DoEvents()
			' Column 0 of the four output tables is copied from the working arrays.
			SigmaMultiplierTable(ColumnIndex, 0) = _plotGridY(ColumnIndex, 0)
			CenterTable(ColumnIndex, 0) = _massMatrix(ColumnIndex, 0)
			F1CenterTable(ColumnIndex, 0) = _sectionGrid(ColumnIndex, 0)
			_meanTable(ColumnIndex, 0) = _influenceMatrix(ColumnIndex, 0)

			' Column 2 becomes the average range over d2 and column 3 the average SD over c4. With
			' subgroups of more than one value, column 1 is reset to the pooled SD.
			_plotGridY(ColumnIndex, 2) = _massMatrix(ColumnIndex, 2) / BaseSpread
			_plotGridY(ColumnIndex, 3) = _sectionGrid(ColumnIndex, 3) / BaseCenter
			If _chartParams.MaxCount > 1 Then _plotGridY(ColumnIndex, 1) = _sectionGrid(ColumnIndex, 1)

			For _panelIndex = 1 To 3
				SigmaMultiplierTable(ColumnIndex, _panelIndex) = _plotGridY(ColumnIndex, _panelIndex)
				F1CenterTable(ColumnIndex, _panelIndex) = _sectionGrid(ColumnIndex, _panelIndex)
				_meanTable(ColumnIndex, _panelIndex) = _influenceMatrix(ColumnIndex, _panelIndex)
				CenterTable(ColumnIndex, _panelIndex) = _massMatrix(ColumnIndex, _panelIndex)
			Next
		Next

		' On page 1, each segment's working sigma becomes the SubIndex column, and its center
		' becomes the grand mean or the fixed mean.
		If _pageIndex = 1 Then
			For ColumnIndex = 1 To SubgroupTotal
				_plotGridY(ColumnIndex, 0) = SigmaMultiplierTable(ColumnIndex, SubIndex)
				If _chartParams.FixedMeanInt = 0 Then
					_influenceMatrix(ColumnIndex, 0) = _meanTable(ColumnIndex, 1)
				Else
					_influenceMatrix(ColumnIndex, 0) = _meanTable(ColumnIndex, 0)
				End If
			Next

		End If

		' Page 2 appends to _annotationText one entry at each change of segment between
		' consecutive observations, and g is the last observation before the change. Segments 1,
		' 1, 1, 2, 2 give one entry with g = 3. A -k value counts as a segment of its own here.
		If _pageIndex = 2 Then
			If SubgroupTotal > 1 Then
				Segment = ChartTypes(1).Segment
				For i = 1 To _chartParams.obscount
					If ChartTypes(i).Segment <> Segment Then
						g = i - 1
						_annotationText = _annotationText & StringTable.GetString(50054) & g.ToString() & StringTable.GetString(920824)
						Segment = ChartTypes(i).Segment
					End If
				Next i
			Else
				_annotationText = ""
			End If
		End If

		' Resets the moving-average and EWMA min/max trackers before the limit methods run.
		_chartParams.MAmin = 1.7E+308
		_chartParams.MAmax = -1.7E+308
		_chartParams.xewmamin = 1.7E+308
		_chartParams.xewmamax = -1.7E+308
		_chartParams.REWMAmin = 1.7E+308
		_chartParams.REWMAmax = -1.7E+308

		_rulerCount = 1

		' ChartType is set before each pair of calls, so each DetectRunRules call runs with the
		' chart type whose limits were just computed.
		_chartParams.ChartType = 1
		ComputeLimits()

		DetectRunRules()

		_chartParams.ChartType = 0
		ComputeControlLimits()

		DetectRunRules()

		ComputeSigmaMultipleLimits()


	End Sub
End Class
End Namespace
