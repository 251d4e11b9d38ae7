' Builds the per-row and per-segment statistics behind an X-bar/R/S or individuals control chart,
' then hands them to the limit and run routines. The rows come from one of two sources. With
' InputType 0, each row of a subgroup grid is one observation. Otherwise, records from First to
' Last that pass FilterEngine and ControlChartRules are used. Each kept row gets an entry in
' XbarTypes with its mean, range and SD, and its segment's running sums grow. A per-segment pass
' then turns those sums into sigma estimates and center lines in columns 1 to 3, with a fixed
' value in column 0, and copies them into Scales, BottomValues, CenterFactors and
' _centerLineTable. Failures set _errorMessage and return before ComputeControlLimits, DetectRuns
' and CalculateControlLimits run.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder

	''' <summary>
	''' Reads all of its inputs from Parameters and class fields and writes its results back into
	''' them; it takes no arguments and returns nothing.
	''' </summary>
	Private Sub BuildChart()
		ControlChartRules.SetRowRange(Parameters.RowStop, Parameters.CalcRows)
		ControlChartRules.SetRowRange(Parameters.RowStop, Parameters.ChartRows)

		' First and Last span the union of the calculation and chart ranges, so every row either
		' range needs is read; for example, CalcRows 10..50 and ChartRows 1..60 give First 1 and
		' Last 60.
		Parameters.First = Parameters.CalcRows.First
		Parameters.Last = Parameters.CalcRows.Last

		If Parameters.ChartRows.Last > Parameters.Last Then Parameters.Last = Parameters.ChartRows.Last
		If Parameters.ChartRows.First < Parameters.First Then Parameters.First = Parameters.ChartRows.First

		' An empty or reversed span stops here, before any array is allocated.
		If Parameters.Last <= Parameters.First Then
			_errorMessage = Captions(116)
			Exit Sub
		End If

		' On grid input each grid row holds SubgroupSize cells, so NumVars is set to that width
		' for the value loops below.
		If Parameters.InputType = 0 Then
			ComputeSubgroupSizes()
			BuildSubgroupGrid()
			Parameters.NumVars = Parameters.SubgroupSize
		End If

		' Every per-segment array has upper bound SubgroupCount and is indexed from 1; column 0 of
		' the 2-D tables holds fixed or chosen values, and columns 1 to 3 hold estimates.
		SubgroupCount = Parameters.CalcRows.NumSegments
		ReDim _subgroupSums(SubgroupCount)
		ReDim _subgroupCounts(SubgroupCount)
		ReDim _subgroupSumSquares(SubgroupCount)
		ReDim _rowOrder(SubgroupCount)
		ReDim _gridSpacing(SubgroupCount)
		ReDim CenterFactors(SubgroupCount, 3)
		ReDim _massMatrix(SubgroupCount, 3)
		ReDim _flexibilityMatrix(SubgroupCount, 3)
		ReDim _sectionAreas(SubgroupCount)
		ReDim BottomValues(SubgroupCount, 3)
		ReDim _sectionStresses(SubgroupCount, 3)
		ReDim _sectionCurvatures(SubgroupCount, 3)
		ReDim Scales(SubgroupCount, 3)
		ReDim _curvatureMatrix(SubgroupCount, 3)
		ReDim _cornerPoints(SubgroupCount)
		ReDim _lowerCurve(SubgroupCount)
		ReDim _upperCurve(SubgroupCount)
		' _momentMatrix and _interactionMatrix are only re-created on the first pass, so a later
		' pass still holds the column 0 sigma and center chosen at the end of the first pass.
		If _iterationCount = 1 Then
			ReDim _momentMatrix(SubgroupCount, 3)
			ReDim _interactionMatrix(SubgroupCount, 3)
		End If
		ReDim _baselineCurve(SubgroupCount)
		ReDim _midCurve(SubgroupCount)
		ReDim _centerLineTable(SubgroupCount, 3)
		ReDim _displacementMatrix(SubgroupCount, 3)
		ReDim _rowGroups(SubgroupCount)
		ReDim Ids(SubgroupCount)
		ReDim _biasVector(Parameters.NumVars)
		ReDim Parameters.mincount(SubgroupCount)
		ReDim Parameters.XCenter(SubgroupCount)
		ReDim Parameters.XSigma(SubgroupCount)
		ReDim Parameters.arbar(SubgroupCount)
		ReDim Parameters.axbar(SubgroupCount)
		ReDim Parameters.brbar(SubgroupCount)
		ReDim Parameters.bxbar(SubgroupCount)
		ReDim Parameters.rcenter(SubgroupCount)
		ReDim Parameters.rsigma(SubgroupCount)
		ReDim Parameters.Mean(SubgroupCount)
		ReDim Parameters.Sigma(SubgroupCount)
		ReDim Parameters.capcount(SubgroupCount)
		ReDim Parameters.cl3Lower(SubgroupCount)
		ReDim Parameters.cl3upper(SubgroupCount)
		ReDim Parameters.cl4lower(SubgroupCount)
		ReDim Parameters.cl4upper(SubgroupCount)
		ReDim Parameters.PrcntUs(SubgroupCount)
		ReDim Parameters.PrcntLs(SubgroupCount)
		ReDim Parameters.bin(SubgroupCount, 7)
		ReDim Parameters.bincount(SubgroupCount, 7)
		ReDim Parameters.cpk1(SubgroupCount)
		ReDim Parameters.cpk2(SubgroupCount)
		ReDim Parameters.cpk(SubgroupCount)
		ReDim Parameters.CP(SubgroupCount)
		ReDim Parameters.ztarget(SubgroupCount)
		ReDim Parameters.zlower(SubgroupCount)
		ReDim Parameters.zupper(SubgroupCount)
		ReDim Parameters.cpLower(SubgroupCount)
		ReDim Parameters.cpUpper(SubgroupCount)
		ReDim Parameters.cpkLower(SubgroupCount)
		ReDim Parameters.cpkUpper(SubgroupCount)
		ReDim Parameters.Freq(SubgroupCount, 10)
		ReDim Parameters.xbarLow(SubgroupCount)
		ReDim Parameters.xbarUp(SubgroupCount)
		ReDim Parameters.sbarLow(SubgroupCount)
		ReDim Parameters.sbarUp(SubgroupCount)
		ReDim Parameters.rbarLow(SubgroupCount)
		ReDim Parameters.rbarUp(SubgroupCount)
		ReDim Parameters.Count(SubgroupCount)
		ReDim Numbers(SubgroupCount)
		ReDim _elementOrder(SubgroupCount)
		ReDim _nodeOrder(SubgroupCount)
		_rowIndex = 1000
		_dataOffset = 0
		ReDim _loadSteps(_rowIndex)
		' Each min/max pair starts at opposite extremes so that the first value passed to
		' MathHelper.WidenRange sets it: ChartMin/ChartMax collect row ranges,
		' _etaFactor/_kappaFactor row means and _sectionWeight/_sectionRadius row SDs.
		ChartMin = 1.7E+308
		ChartMax = -1.7E+308
		_etaFactor = ChartMin
		_kappaFactor = ChartMax
		_sectionWeight = 1.7E+308
		_sectionRadius = -1.7E+308
		Dim segnum, obsIndex, NumObs, Itel As Integer
		' mincount starts at the largest possible count, NumVars, and is lowered below to the
		' smallest nonzero count seen in the segment.
		For CurrentSubgroup = 1 To SubgroupCount
			Parameters.mincount(CurrentSubgroup) = Parameters.NumVars
		Next
		' MaxCount stays 0 if no row yields a value, which triggers the Captions(117) error after
		' the loop.
		Parameters.MaxCount = 0
		_dataMax = -1.7E+308
		_dataMin = 1.7E+308
		NoteWriter.AppendText(_panel.RichTextBox_Notes, Captions(34))

		If Parameters.InputType = 0 Then
			' Grid path: observation slots are sized by the grid's row count, and obscount numbers
			' only the rows that are kept.
			ReDim _pendingValues(Parameters.SubgroupSize)
			Parameters.obscount = 0
			ReDim XbarTypes(SubgroupRowCount)
			ReDim _headerNames(SubgroupRowCount)
			ReDim _footerNames(SubgroupRowCount)
			For Itel = 1 To SubgroupRowCount
				' The flags are re-created for every row; a set flag marks a cell whose value is
				' not used.
				ReDim _isEnabledFlags(Parameters.SubgroupSize)
				' Every 1000 rows, the UI gets a chance to process events and a progress note is
				' added.
				If Itel Mod 1000 = 0 Then
					ProgressReporter.DoEvents()
					NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(987197) & Itel)
				End If
				CellWriter.ReadSubgroup(Itel, Parameters.SubgroupSize, CellGrid, _isEnabledFlags, _pendingValues, _pageNumber)
				' _pageNumber is the row's missing count; a missing label is not counted against
				' the values.
				If _pageNumber <> 0 AndAlso Parameters.LabelVar > 0 AndAlso _valueEntries(_labelVarIndex).IsMissing Then
					_pageNumber -= 1
				End If

				' A row is kept only while at least one of its cells is not counted missing.
				If _pageNumber < Parameters.SubgroupSize Then
					Parameters.obscount += 1
					_chartIndex = Parameters.obscount
					XbarTypes(Parameters.obscount).Row = Itel
					XbarTypes(Parameters.obscount).Segment = -1
					' The last segment whose first row is at or before this row decides. Inside
					' it, Segment is that segment's number; past its end, it is the negative
					' number; before every segment, it stays -1. With segments 1..20 and 21..40,
					' row 25 gets 2 and row 45 gets -2. Negative segments are kept for plotting
					' but skipped by every per-segment sum below.
					For _rowCount = 1 To Parameters.CalcRows.NumSegments
						If Parameters.CalcRows.rFirst(_rowCount) <= Itel Then
							If Itel <= Parameters.CalcRows.RLast(_rowCount) Then
								XbarTypes(Parameters.obscount).Segment = _rowCount
							Else
								XbarTypes(Parameters.obscount).Segment = -_rowCount
							End If
						End If
					Next
					CurrentSubgroup = XbarTypes(Parameters.obscount).Segment
					XbarTypes(Parameters.obscount).Missing = _pageNumber

					If Parameters.LabelVar > 0 Then
						' The label sits in the grid column just after the values; an empty label
						' falls back to the row number.
						Marker = CStr(CellGrid(Itel, Parameters.SubgroupSize + 1))
						If Marker > "" Then
							_headerNames(Parameters.obscount) = Marker
						Else
							_headerNames(Parameters.obscount) = Format(Itel)
						End If
					Else
						_headerNames(Parameters.obscount) = Format(Itel)
					End If

					If Parameters.PointLabelVar > 0 Then
						' The point label sits two columns after the values; an empty one stays
						' empty.
						Marker = CStr(CellGrid(Itel, Parameters.SubgroupSize + 2))
						If Marker > "" Then
							_footerNames(Parameters.obscount) = Marker
						Else
							_footerNames(Parameters.obscount) = ""
						End If
					Else
						_footerNames(Parameters.obscount) = ""
					End If

					' Per-row accumulators: _loadCaseIndex counts used values, _alphaFactor holds
					' their sum and then their mean, and _minStepSize/_maxIterationTolerance hold
					' their min and max.
					_loadCaseIndex = 0
					_alphaFactor = 0.0#
					_minStepSize = 1.7E+308
					_maxIterationTolerance = -1.7E+308
					ReDim Preserve XbarTypes(_chartIndex).RawData(Parameters.NumVars)
					' Each used value goes to _biasVector at its column position for the SD pass,
					' and is packed into RawData at the next free slot, which is then trimmed to
					' the count.
					For _rowCount = 1 To Parameters.NumVars
						If Not _isEnabledFlags(_rowCount) Then
							_gammaFactor = CDbl(_pendingValues(_rowCount))
							_biasVector(_rowCount) = _gammaFactor
							MathHelper.WidenRange(_gammaFactor, _dataMin, _dataMax)
							MathHelper.WidenRange(_gammaFactor, _minStepSize, _maxIterationTolerance)
							_alphaFactor += _biasVector(_rowCount)
							_loadCaseIndex += 1
							XbarTypes(_chartIndex).RawData(_loadCaseIndex) = _gammaFactor
						End If
					Next
					XbarTypes(_chartIndex).NumRawData = _loadCaseIndex
					ReDim Preserve XbarTypes(_chartIndex).RawData(_loadCaseIndex)
					' For the values 4, 7 and 5, the range is 7 - 4 = 3 and the mean is 16/3,
					' about 5.33.
					XbarTypes(_chartIndex).Range = _maxIterationTolerance - _minStepSize
					' Segment totals: rows in Count, values in _rowOrder, the sum of values in
					' column 1 of _centerLineTable, and the sum of ranges in _gridSpacing.
					If CurrentSubgroup > 0 Then
						Parameters.Count(CurrentSubgroup) += 1
						_rowOrder(CurrentSubgroup) += _loadCaseIndex
						_centerLineTable(CurrentSubgroup, 1) += _alphaFactor
						_gridSpacing(CurrentSubgroup) += XbarTypes(_chartIndex).Range
					End If

					XbarTypes(_chartIndex).Count = _loadCaseIndex
					_alphaFactor /= _loadCaseIndex
					XbarTypes(_chartIndex).xbar = _alphaFactor
					' When one of the moving-average or EWMA charts is on, its value and limits
					' start at the -1.7E+308 marker.
					If Parameters.ShowMA = 1 Then
						XbarTypes(_chartIndex).Ewmaxbar = -1.7E+308
						XbarTypes(_chartIndex).ExLimits.Upper = -1.7E+308
						XbarTypes(_chartIndex).ExLimits.Lower = -1.7E+308
					End If

					If Parameters.ShowEwmaXbar = 1 Then
						XbarTypes(_chartIndex).Ewmaxbar = -1.7E+308
						XbarTypes(_chartIndex).ExLimits.Upper = -1.7E+308
						XbarTypes(_chartIndex).ExLimits.Lower = -1.7E+308
					End If

					If Parameters.ShowEwmaR = 1 Then
						XbarTypes(_chartIndex).EwmaRbar = -1.7E+308
						XbarTypes(_chartIndex).ErLimits.Upper = -1.7E+308
						XbarTypes(_chartIndex).ErLimits.Lower = -1.7E+308
					End If

					' The chart-wide range and mean spans include rows of every segment, negative
					' ones too.
					MathHelper.WidenRange(XbarTypes(_chartIndex).Range, ChartMin, ChartMax)
					MathHelper.WidenRange(XbarTypes(_chartIndex).xbar, _etaFactor, _kappaFactor)

					If _loadCaseIndex > 0 And CurrentSubgroup > 0 Then
						If _loadCaseIndex < Parameters.mincount(CurrentSubgroup) Then Parameters.mincount(CurrentSubgroup) = _loadCaseIndex
					End If

					If _loadCaseIndex > Parameters.MaxCount Then Parameters.MaxCount = _loadCaseIndex

					If CurrentSubgroup > 0 AndAlso _loadCaseIndex > Numbers(CurrentSubgroup) Then Numbers(CurrentSubgroup) = _loadCaseIndex

					If CurrentSubgroup > 0 Then
						Ids(CurrentSubgroup) += 1
					End If

					' An SD needs at least two values; _rowGroups counts the rows in the segment
					' that have one.
					If _loadCaseIndex > 1 Then
						If CurrentSubgroup > 0 Then _rowGroups(CurrentSubgroup) += 1

						' _nodeCount skips the first value, so SsTotalCount and _upperCurve each
						' grow by n - 1 per row: the row's degrees of freedom. XbarTypes was
						' re-created at the start of the pass, so SSTotal starts from zero.
						_nodeCount = 0
						XbarTypes(_chartIndex).SD = 0.0#

						For _rowCount = 1 To Parameters.NumVars
							If Not _isEnabledFlags(_rowCount) Then
								' For 4, 7 and 5, with a mean of 5.33, the squared deviations are
								' 1.78, 2.78 and 0.11, which sum to 4.67.
								_sectionDepth = _biasVector(_rowCount) - _alphaFactor
								_sectionDepth *= _sectionDepth
								XbarTypes(_chartIndex).SSTotal += _sectionDepth

								If CurrentSubgroup > 0 Then _lowerCurve(CurrentSubgroup) += _sectionDepth

								XbarTypes(_chartIndex).SD += _sectionDepth

								If _nodeCount = 1 Then
									XbarTypes(_chartIndex).SsTotalCount += 1
									If CurrentSubgroup > 0 Then _upperCurve(CurrentSubgroup) += 1.0#
								End If
								_nodeCount = 1
							End If
						Next

						' A subgroup whose values are all equal has SD 0. It adds its degrees of
						' freedom to the pooled divisor and nothing to the other sums or the SD total.
						If CurrentSubgroup > 0 Then _baselineCurve(CurrentSubgroup) += (_loadCaseIndex - 1)
						If XbarTypes(_chartIndex).SD > 0.0# Then
							' The sample SD divides by n - 1. For the example, sqrt(4.67 / 2) is
							' about 1.53. _midCurve gets SD² (n - 1), which is the row's sum of
							' squares again, and _sectionAreas sums the SDs for the average SD.
							XbarTypes(_chartIndex).SD = Math.Sqrt(XbarTypes(_chartIndex).SD / (_loadCaseIndex - 1))
							If CurrentSubgroup > 0 Then _midCurve(CurrentSubgroup) += XbarTypes(_chartIndex).SD * XbarTypes(_chartIndex).SD * (_loadCaseIndex - 1)
							MathHelper.WidenRange(XbarTypes(_chartIndex).SD, _sectionWeight, _sectionRadius)
							If CurrentSubgroup > 0 Then _sectionAreas(CurrentSubgroup) += XbarTypes(_chartIndex).SD
						End If
					ElseIf Not _isEnabledFlags(1) AndAlso CurrentSubgroup > 0 Then
						_subgroupCounts(CurrentSubgroup) += 1.0#
						_subgroupSums(CurrentSubgroup) += _biasVector(1)
						_subgroupSumSquares(CurrentSubgroup) += _biasVector(1) * _biasVector(1)
					End If
				End If
			Next Itel

		Else
			' Record path: only rows from First to Last that the filter and
			' ControlChartRules.KeepsRow both accept are read.
			ReDim _pendingValues(_columnIndex)
			Parameters.obscount = 0
			ReDim XbarTypes(Parameters.Last)
			ReDim _headerNames(Parameters.Last)
			ReDim _footerNames(Parameters.Last)
			For RowIndex = Parameters.First To Parameters.Last
				If RowIndex Mod 1000 = 0 Then
					ProgressReporter.DoEvents()
					NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & RowIndex)
				End If
				If FilterEngine.IsRowAllowed(RowIndex) Then
					IsValidRow = ControlChartRules.KeepsRow(RowIndex, Parameters)
					If IsValidRow Then
						' ReadRecord fills _pendingValues, marks each variable's entry missing or
						' present, and returns the missing count in _pageNumber.
						CellWriter.ReadRecord(RowIndex, _labelVarIndex, _valueEntries, _pendingValues, _pageNumber)
						If _pageNumber <> 0 Then
							' Missing label or point label variables are taken back off the count,
							' so only missing chart variables decide whether the row is kept.
							If Parameters.LabelVar > 0 AndAlso _valueEntries(_sequenceNumber).IsMissing Then _pageNumber -= 1
							If Parameters.PointLabelVar > 0 AndAlso _valueEntries(_mode).IsMissing Then _pageNumber -= 1
						End If

						If _pageNumber < Parameters.NumVars Then
							Parameters.obscount += 1
							_chartIndex = Parameters.obscount
							XbarTypes(Parameters.obscount).Row = RowIndex
							XbarTypes(Parameters.obscount).Segment = -1
							For _rowCount = 1 To Parameters.CalcRows.NumSegments
								If Parameters.CalcRows.rFirst(_rowCount) <= RowIndex Then
									If RowIndex <= Parameters.CalcRows.RLast(_rowCount) Then
										XbarTypes(Parameters.obscount).Segment = _rowCount
									Else
										XbarTypes(Parameters.obscount).Segment = -_rowCount
									End If
								End If
							Next
							CurrentSubgroup = XbarTypes(Parameters.obscount).Segment
							XbarTypes(Parameters.obscount).Missing = _pageNumber

							If Parameters.LabelVar > 0 Then
								' Labels here are read from the record by variable number, not
								' from grid columns.
								Marker = CStr(_pendingValues(Parameters.LabelVar))
								If Marker > "" Then
									_headerNames(Parameters.obscount) = Marker
								Else
									_headerNames(Parameters.obscount) = Format(RowIndex)
								End If
							Else
								_headerNames(Parameters.obscount) = Format(RowIndex)
							End If

							If Parameters.PointLabelVar > 0 Then
								Marker = CStr(_pendingValues(Parameters.PointLabelVar))
								If Marker > "" Then
									_footerNames(Parameters.obscount) = Marker
								Else
									_footerNames(Parameters.obscount) = ""
								End If
							Else
								_footerNames(Parameters.obscount) = ""
							End If

							_loadCaseIndex = 0
							_alphaFactor = 0.0#
							_minStepSize = 1.7E+308
							_maxIterationTolerance = -1.7E+308
							ReDim Preserve XbarTypes(_chartIndex).RawData(Parameters.NumVars)
							For _rowCount = 1 To Parameters.NumVars
								If Not _valueEntries(_rowCount).IsMissing Then
									' VarNo maps the k-th chart variable to its slot in the record
									' buffer.
									_gammaFactor = CDbl(_pendingValues(_valueEntries(_rowCount).VarNo))
									_biasVector(_rowCount) = _gammaFactor
									MathHelper.WidenRange(_gammaFactor, _dataMin, _dataMax)
									MathHelper.WidenRange(_gammaFactor, _minStepSize, _maxIterationTolerance)
									_alphaFactor += _biasVector(_rowCount)
									_loadCaseIndex += 1
									XbarTypes(_chartIndex).RawData(_loadCaseIndex) = _gammaFactor
								End If
							Next
							XbarTypes(_chartIndex).NumRawData = _loadCaseIndex
							ReDim Preserve XbarTypes(_chartIndex).RawData(_loadCaseIndex)
							XbarTypes(_chartIndex).Range = _maxIterationTolerance - _minStepSize
							If CurrentSubgroup > 0 Then
								Parameters.Count(CurrentSubgroup) += 1
								_rowOrder(CurrentSubgroup) += _loadCaseIndex
								_centerLineTable(CurrentSubgroup, 1) += _alphaFactor
								_gridSpacing(CurrentSubgroup) += XbarTypes(_chartIndex).Range
							End If
							XbarTypes(_chartIndex).Count = _loadCaseIndex
							_alphaFactor /= _loadCaseIndex
							XbarTypes(_chartIndex).xbar = _alphaFactor
							If Parameters.ShowMA = 1 Then
								XbarTypes(_chartIndex).Ewmaxbar = -1.7E+308
								XbarTypes(_chartIndex).ExLimits.Upper = -1.7E+308
								XbarTypes(_chartIndex).ExLimits.Lower = -1.7E+308
							End If

							If Parameters.ShowEwmaXbar = 1 Then
								XbarTypes(_chartIndex).Ewmaxbar = -1.7E+308
								XbarTypes(_chartIndex).ExLimits.Upper = -1.7E+308
								XbarTypes(_chartIndex).ExLimits.Lower = -1.7E+308
							End If

							If Parameters.ShowEwmaR = 1 Then
								XbarTypes(_chartIndex).EwmaRbar = -1.7E+308
								XbarTypes(_chartIndex).ErLimits.Upper = -1.7E+308
								XbarTypes(_chartIndex).ErLimits.Lower = -1.7E+308
							End If

							MathHelper.WidenRange(XbarTypes(_chartIndex).Range, ChartMin, ChartMax)
							MathHelper.WidenRange(XbarTypes(_chartIndex).xbar, _etaFactor, _kappaFactor)
							If _loadCaseIndex > 0 And CurrentSubgroup > 0 Then
								If _loadCaseIndex < Parameters.mincount(CurrentSubgroup) Then Parameters.mincount(CurrentSubgroup) = _loadCaseIndex
							End If

							If _loadCaseIndex > Parameters.MaxCount Then Parameters.MaxCount = _loadCaseIndex

							If CurrentSubgroup > 0 AndAlso _loadCaseIndex > Numbers(CurrentSubgroup) Then Numbers(CurrentSubgroup) = _loadCaseIndex

							If CurrentSubgroup > 0 Then
								Ids(CurrentSubgroup) += 1
							End If

							If _loadCaseIndex > 1 Then
								If CurrentSubgroup > 0 Then _rowGroups(CurrentSubgroup) += 1

								_nodeCount = 0
								XbarTypes(_chartIndex).SD = 0.0#
								For _rowCount = 1 To Parameters.NumVars
									If Not _valueEntries(_rowCount).IsMissing Then
										_sectionDepth = _biasVector(_rowCount) - _alphaFactor
										_sectionDepth *= _sectionDepth
										XbarTypes(_chartIndex).SSTotal += _sectionDepth

										If CurrentSubgroup > 0 Then _lowerCurve(CurrentSubgroup) += _sectionDepth

										XbarTypes(_chartIndex).SD += _sectionDepth

										If _nodeCount = 1 Then
											XbarTypes(_chartIndex).SsTotalCount += 1
											If CurrentSubgroup > 0 Then _upperCurve(CurrentSubgroup) += 1.0#
										End If
										_nodeCount = 1
									End If
								Next
								If CurrentSubgroup > 0 Then _baselineCurve(CurrentSubgroup) += (_loadCaseIndex - 1)
								If XbarTypes(_chartIndex).SD > 0.0# Then
									XbarTypes(_chartIndex).SD = Math.Sqrt(XbarTypes(_chartIndex).SD / (_loadCaseIndex - 1))
									If CurrentSubgroup > 0 Then _midCurve(CurrentSubgroup) += XbarTypes(_chartIndex).SD * XbarTypes(_chartIndex).SD * (_loadCaseIndex - 1)
									MathHelper.WidenRange(XbarTypes(_chartIndex).SD, _sectionWeight, _sectionRadius)
									If CurrentSubgroup > 0 Then _sectionAreas(CurrentSubgroup) += XbarTypes(_chartIndex).SD
								End If
							ElseIf Not _valueEntries(1).IsMissing AndAlso CurrentSubgroup > 0 Then
								_subgroupCounts(CurrentSubgroup) += 1.0#
								_subgroupSums(CurrentSubgroup) += _biasVector(1)
								_subgroupSumSquares(CurrentSubgroup) += _biasVector(1) * _biasVector(1)
							End If
						End If
					End If
				End If
			Next
			If Parameters.MaxCount = 1 AndAlso (Parameters.CalcRows.Method = 1 Or Parameters.CalcRows.Method = 3) AndAlso Parameters.First > 1 Then
				'this is the case of individuals and using a moving first. If you have moving first you need this to compute the range. The range
				'is the difference between the current and previous value and the previous cannot be missing.
				ReDim _cachedValues(1)
				' The row just before First supplies the previous value, so the first kept row can
				' still get a moving range; a missing value leaves the -1.7E+308 marker.
				CellWriter.ReadRecord(Parameters.First - 1, _labelVarIndex, _valueEntries, _cachedValues, _pageNumber)
				If Not _valueEntries(1).IsMissing Then
					_upperLimit = CDbl(_cachedValues(_valueEntries(1).VarNo))
				Else
					_upperLimit = -1.7E+308
				End If
			End If
		End If
		' For each segment, finds the lowest and highest row among its observations, including
		' rows past its end, since the absolute Segment is used. Lows start at Last and highs at
		' 0, so any row replaces them; for rows 12, 15 and 19 in segment 1, the result is 12 and
		' 19.
		If _shearStepCount <> 0 Then
			ReDim _releaseIndices(SubgroupCount)
			For CurrentSubgroup = 1 To SubgroupCount
				_releaseIndices(CurrentSubgroup) = Parameters.Last
			Next
			ReDim _supportIndices(SubgroupCount)
			For _chartIndex = 1 To Parameters.obscount
				CurrentSubgroup = Math.Abs(XbarTypes(_chartIndex).Segment)
				If CurrentSubgroup > 0 Then
					RowIndex = XbarTypes(_chartIndex).Row
					If RowIndex > _supportIndices(CurrentSubgroup) Then _supportIndices(CurrentSubgroup) = RowIndex
					If RowIndex < _releaseIndices(CurrentSubgroup) Then _releaseIndices(CurrentSubgroup) = RowIndex
				End If
			Next
		End If
		ProgressReporter.DoEvents()
		' Stops when no row was kept or no kept row had a value.
		If Parameters.MaxCount <= 0 Or Parameters.obscount < 1 Then
			_errorMessage = Captions(117)
			Exit Sub
		End If
		' Trims the observation array to the rows actually kept.
		ReDim Preserve XbarTypes(Parameters.obscount)
		For CurrentSubgroup = 1 To SubgroupCount
			If Parameters.MaxCount > 1 Then
				' The d2, d3 and c4 constants depend only on MaxCount, and individuals use n = 2
				' because a moving range spans two values; every segment therefore gets the same
				' constants.
				SpreadError = NormalDistribution.GetD2(Parameters.MaxCount, LowerLimitBuffer)
				_d3Value = NormalDistribution.GetD3(Parameters.MaxCount, LowerBoundBuffer)
				MeanError = NormalDistribution.GetC4(Parameters.MaxCount)
				Parameters.f1mc = NormalDistribution.GetF1(Parameters.MaxCount, MeanError)
			Else
				SpreadError = NormalDistribution.GetD2(2, LowerLimitBuffer)
				_d3Value = NormalDistribution.GetD3(2, LowerBoundBuffer)
				MeanError = NormalDistribution.GetC4(2)
				Parameters.f1mc = NormalDistribution.GetF1(2, MeanError)
			End If

			' More than one degree of freedom gives a pooled variance in _cornerPoints and a
			' pooled SD in column 1; for rows with sums of squares 4.67 and 2.0 and 4 degrees of
			' freedom, the SD is sqrt(6.67 / 4), about 1.29.
			If _upperCurve(CurrentSubgroup) > 1.0# Then
				_cornerPoints(CurrentSubgroup) = _lowerCurve(CurrentSubgroup) / _upperCurve(CurrentSubgroup)
				If _iterationCount = 1 Then
					_momentMatrix(CurrentSubgroup, 1) = Math.Sqrt(_midCurve(CurrentSubgroup) / _baselineCurve(CurrentSubgroup))
				End If
			Else
				_cornerPoints(CurrentSubgroup) = 0.0#
				_momentMatrix(CurrentSubgroup, 1) = 0.0#
			End If

			' Individuals chart: each range is the absolute gap between consecutive observation
			' means across the whole list, not per segment. _scaleFactor is their average; for 10,
			' 12 and 9 with no previous value, the ranges are the marker, 2 and 3, which average
			' to 2.5.
			If Parameters.MaxCount = 1 Then
				Parameters.RangeChart = 0
				NoteWriter.AppendText(_panel.RichTextBox_Notes, Captions(133))
				_activeCount = 0
				_cutoffLoad = 0.0#
				' Only methods 1 and 3 with a first row after row 1 seed the previous value read
				' before the loop; otherwise the first observation gets no range.
				If Parameters.CalcRows.Method = 1 Or Parameters.CalcRows.Method = 3 Then
					If Parameters.First > 1 Then
						_staticFactor = _upperLimit
					Else
						_staticFactor = -1.7E+308
					End If
				Else
					_staticFactor = -1.7E+308
				End If
				For _chartIndex = 1 To Parameters.obscount
					If _chartIndex Mod 1000 = 0 Then
						ProgressReporter.DoEvents()
						NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & _chartIndex)
					End If
					_pressureLimit = XbarTypes(_chartIndex).xbar
					If Not (_staticFactor = -1.7E+308) And Not (_pressureLimit = -1.7E+308) Then
						_activeCount += 1
						XbarTypes(_chartIndex).Range = Math.Abs(_staticFactor - _pressureLimit)
						MathHelper.WidenRange(XbarTypes(_chartIndex).Range, ChartMin, ChartMax)
						_cutoffLoad += XbarTypes(_chartIndex).Range
					Else
						XbarTypes(_chartIndex).Range = -1.7E+308
					End If
					' A missing mean does not replace the previous value, so the next range spans
					' back to the last present value.
					If _pressureLimit <> -1.7E+308 Then
						_staticFactor = _pressureLimit
					End If
				Next
				ProgressReporter.DoEvents()
				If _activeCount > 0 Then
					_scaleFactor = _cutoffLoad / _activeCount
				Else
					_scaleFactor = 0.0#
				End If
			End If

			' The grand mean is the sum of values over the count of values, not the mean of row
			' means, and it fills columns 1 to 3.
			If _rowOrder(CurrentSubgroup) > 0 Then
				_interactionMatrix(CurrentSubgroup, 1) = _centerLineTable(CurrentSubgroup, 1) / _rowOrder(CurrentSubgroup)
				_interactionMatrix(CurrentSubgroup, 2) = _interactionMatrix(CurrentSubgroup, 1)
				_interactionMatrix(CurrentSubgroup, 3) = _interactionMatrix(CurrentSubgroup, 1)
			End If

			If Parameters.Count(CurrentSubgroup) > 0 Then
				If Parameters.MaxCount > 1 Then
					'******** computing the average range
					_massMatrix(CurrentSubgroup, 2) = _gridSpacing(CurrentSubgroup) / Parameters.Count(CurrentSubgroup)
					_massMatrix(CurrentSubgroup, 3) = _massMatrix(CurrentSubgroup, 2)
					_massMatrix(CurrentSubgroup, 1) = _massMatrix(CurrentSubgroup, 2)
					'******** next line is from computing the average std dev
					_sectionStresses(CurrentSubgroup, 3) = _sectionAreas(CurrentSubgroup) / Parameters.Count(CurrentSubgroup)
					_sectionStresses(CurrentSubgroup, 2) = _sectionStresses(CurrentSubgroup, 3)
					_sectionStresses(CurrentSubgroup, 1) = _momentMatrix(CurrentSubgroup, 1)
				Else
					' Individuals: the average moving range fills every range column and the SD
					' columns are zeroed.
					_massMatrix(CurrentSubgroup, 2) = _scaleFactor
					_massMatrix(CurrentSubgroup, 3) = _scaleFactor
					_massMatrix(CurrentSubgroup, 1) = _scaleFactor
					_sectionStresses(CurrentSubgroup, 3) = 0.0#
					_sectionStresses(CurrentSubgroup, 2) = 0.0#

					If _subgroupCounts(CurrentSubgroup) > 0.0# Then
						' _subgroupSums is overwritten with the mean of the single values here.
						_subgroupSums(CurrentSubgroup) = _subgroupSums(CurrentSubgroup) / _subgroupCounts(CurrentSubgroup)
						If _subgroupCounts(CurrentSubgroup) > 1.0# Then
							' This is the sample variance as (Σx² - n·mean²)/(n - 1). For 10, 12
							' and 9: (325 - 10.33²·3)/2, about 2.33, so SD is about 1.53. Negative
							' rounding results are clamped to 0, and the SD over c4(n) goes into
							' column 1.
							_sectionStresses(CurrentSubgroup, 1) = (_subgroupSumSquares(CurrentSubgroup) - _subgroupSums(CurrentSubgroup) * _subgroupSums(CurrentSubgroup) * _subgroupCounts(CurrentSubgroup)) / (_subgroupCounts(CurrentSubgroup) - 1.0#)
							If _sectionStresses(CurrentSubgroup, 1) < 0.0# Then _sectionStresses(CurrentSubgroup, 1) = 0.0#
							_sectionStresses(CurrentSubgroup, 1) = Math.Sqrt(_sectionStresses(CurrentSubgroup, 1))
							_c4Factor = NormalDistribution.GetC4(_subgroupCounts(CurrentSubgroup))
							_momentMatrix(CurrentSubgroup, 1) = _sectionStresses(CurrentSubgroup, 1) / _c4Factor
						End If
					End If
				End If
			End If
			' ColumnIndex picks which sigma column becomes the working sigma after the loop: 2 is
			' average range over d2, 3 is average SD over c4, 1 is the pooled or individuals SD,
			' and 0 is the fixed value.
			Select Case Stage
				Case 0
					If Parameters.RangeChart = 0 Then
						ColumnIndex = 2
					Else
						ColumnIndex = 3
					End If
				Case 1
					ColumnIndex = 1
				Case 2, 3
					ColumnIndex = 0
			End Select
			' c4 goes to CurrentMean and d2 to BaseValue for the column 0 and column 2/3
			' conversions below.
			CurrentMean = MeanError
			Parameters.d3mc = _d3Value
			BaseValue = SpreadError

			' Fixed sigma is zero when _passCount is 0 and FixedSigma when StageType is 0.
			' Otherwise each segment takes its own _lowerBounds entry, and segments past
			' _outputIndex take the entry at _outputIndex, the last sigma entered.
			If _iterationCount = 1 Then
				If _passCount = 0 Then
					_momentMatrix(CurrentSubgroup, 0) = 0.0#
				ElseIf Parameters.StageType = 0 Then
					_momentMatrix(CurrentSubgroup, 0) = Parameters.FixedSigma
				ElseIf CurrentSubgroup <= _outputIndex Then
					_momentMatrix(CurrentSubgroup, 0) = _lowerBounds(CurrentSubgroup)
				Else
					_momentMatrix(CurrentSubgroup, 0) = _lowerBounds(_outputIndex)
				End If
			End If
			' Column 0 turns the fixed sigma into a range center through d2; for example, sigma 2
			' with n = 5 (d2 2.326) gives 4.65.
			_massMatrix(CurrentSubgroup, 0) = _momentMatrix(CurrentSubgroup, 0) * BaseValue

			' With _reportIndex 1 the SD column holds sigma itself; otherwise it holds sigma times
			' c4.
			If _reportIndex = 1 Then
				_sectionStresses(CurrentSubgroup, 0) = _momentMatrix(CurrentSubgroup, 0)
			Else
				_sectionStresses(CurrentSubgroup, 0) = _momentMatrix(CurrentSubgroup, 0) * CurrentMean
			End If

			' The fixed center follows the same pattern as the fixed sigma: 0 when FixedMeanInt is
			' 0, fixedxbar for StageType 0, otherwise the segment's _upperBounds entry, or the one
			' at _sampleCount for later segments.
			If _iterationCount = 1 Then
				If Parameters.FixedMeanInt = 0 Then
					_interactionMatrix(CurrentSubgroup, 0) = 0.0#
				ElseIf Parameters.StageType = 0 Then
					_interactionMatrix(CurrentSubgroup, 0) = Parameters.fixedxbar
				ElseIf CurrentSubgroup <= _sampleCount Then
					_interactionMatrix(CurrentSubgroup, 0) = _upperBounds(CurrentSubgroup)
				Else
					_interactionMatrix(CurrentSubgroup, 0) = _upperBounds(_sampleCount)
				End If
			End If

			ProgressReporter.DoEvents()

			Scales(CurrentSubgroup, 0) = _momentMatrix(CurrentSubgroup, 0)
			CenterFactors(CurrentSubgroup, 0) = _massMatrix(CurrentSubgroup, 0)
			BottomValues(CurrentSubgroup, 0) = _sectionStresses(CurrentSubgroup, 0)
			_centerLineTable(CurrentSubgroup, 0) = _interactionMatrix(CurrentSubgroup, 0)
			' Columns 2 and 3 convert the average range and average SD back to sigma; column 1 is
			' overwritten only for subgroups, because individuals already set it from the
			' c4-corrected SD.
			_momentMatrix(CurrentSubgroup, 2) = _massMatrix(CurrentSubgroup, 2) / BaseValue
			_momentMatrix(CurrentSubgroup, 3) = _sectionStresses(CurrentSubgroup, 3) / CurrentMean
			If Parameters.MaxCount > 1 Then _momentMatrix(CurrentSubgroup, 1) = _sectionStresses(CurrentSubgroup, 1)
			' The working tables get columns 1 to 3: Scales holds sigma, BottomValues SD,
			' _centerLineTable center lines and CenterFactors ranges.
			For _rowCount = 1 To 3
				Scales(CurrentSubgroup, _rowCount) = _momentMatrix(CurrentSubgroup, _rowCount)
				BottomValues(CurrentSubgroup, _rowCount) = _sectionStresses(CurrentSubgroup, _rowCount)
				_centerLineTable(CurrentSubgroup, _rowCount) = _interactionMatrix(CurrentSubgroup, _rowCount)
				CenterFactors(CurrentSubgroup, _rowCount) = _massMatrix(CurrentSubgroup, _rowCount)
			Next
		Next
		' After the first pass, column 0 holds the chosen sigma and either the grand mean or the
		' fixed center; because these matrices survive into later passes, those passes build
		' column 0 from them.
		If _iterationCount = 1 Then
			For CurrentSubgroup = 1 To SubgroupCount
				_momentMatrix(CurrentSubgroup, 0) = Scales(CurrentSubgroup, ColumnIndex)
				If Parameters.FixedMeanInt = 0 Then
					_interactionMatrix(CurrentSubgroup, 0) = _centerLineTable(CurrentSubgroup, 1)
				Else
					_interactionMatrix(CurrentSubgroup, 0) = _centerLineTable(CurrentSubgroup, 0)
				End If
			Next
		End If

		' On the second pass, the description records where the segment changes, with the count of
		' observations before each change; segments 1, 1, 1, 2 give 3.
		If _iterationCount = 2 Then
			If SubgroupCount > 1 Then
				segnum = XbarTypes(1).Segment
				For obsIndex = 1 To Parameters.obscount
					If XbarTypes(obsIndex).Segment <> segnum Then
						NumObs = obsIndex - 1
						_description = _description & StringTable.GetString(50054) & NumObs.ToString & StringTable.GetString(920824)
						segnum = XbarTypes(obsIndex).Segment
					End If
				Next obsIndex
			Else
				_description = ""
			End If
		End If

		' Moving-average and EWMA spans restart at opposite extremes, and the three routines then
		' run on the completed tables in this order.
		Parameters.MAmin = 1.7E+308
		Parameters.MAmax = -1.7E+308
		Parameters.xewmamin = 1.7E+308
		Parameters.xewmamax = -1.7E+308
		Parameters.REWMAmin = 1.7E+308
		Parameters.REWMAmax = -1.7E+308
		_rulerCount = 1
		Parameters.ChartType = 0
		ComputeControlLimits()
		DetectRuns()
		CalculateControlLimits()

	End Sub

End Class
End Namespace
