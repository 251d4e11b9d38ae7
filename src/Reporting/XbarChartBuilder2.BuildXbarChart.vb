' Builds the statistics behind an X-bar chart and its range or SD companion chart. It reads each
' row either from the chart grid (when InputType is 0) or from records that pass the filter and
' row checks. Each kept row becomes one ChartStatistics entry holding its subgroup mean, range, SD
' and raw values. Rows inside a segment also add to per-segment sums. A second loop turns those
' sums into centre lines and sigma estimates in columns 0 to 3 of the public tables. Column 0
' holds the fixed or staged value. The method then calls the limit and run-rule routines in a set
' order, switching ChartType between them. Failures set ErrorMessage and return early.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder2

	Private Sub BuildXbarChart()
' The span read below is the union of the calculation rows and the plotted rows, so both ranges
' are filled from RowStop first.
ControlChartRules.SetRowRange(ChartParameters.RowStop, ChartParameters.CalcRows)
ControlChartRules.SetRowRange(ChartParameters.RowStop, ChartParameters.ChartRows)
' Worked example: CalcRows 10–50 and ChartRows 5–40 give First 5 and Last 50.
ChartParameters.First = ChartParameters.CalcRows.First
ChartParameters.Last = ChartParameters.CalcRows.Last
If ChartParameters.ChartRows.Last > ChartParameters.Last Then ChartParameters.Last = ChartParameters.ChartRows.Last
If ChartParameters.ChartRows.First < ChartParameters.First Then ChartParameters.First = ChartParameters.ChartRows.First
' A span of one row or less sets ErrorMessage and returns before any array is resized.
If ChartParameters.Last <= ChartParameters.First Then
	ErrorMessage = _columnHeaders(116)
	Exit Sub
End If
' For grid input, NumVars is set to the subgroup size so that each value loop below walks one grid
' column per subgroup member.
If ChartParameters.InputType = 0 Then
	CalculateSubgroupSizes()
	BuildChartGrid()
	ChartParameters.NumVars = ChartParameters.SubgroupSize
End If
' RowCount is the number of segments. Every per-segment array is indexed 1 to RowCount, and column
' 0 of the 2-D tables is kept for the fixed value set later. Redim clears old contents, so every
' sum below starts at zero.
RowCount = ChartParameters.CalcRows.NumSegments
Redim _rankedValues(RowCount)
Redim _histogramBins(RowCount)
Redim _cumulativeValues(RowCount)
Redim _sortedIndex(RowCount)
Redim _midValues(RowCount)
Redim MeanTable(RowCount,3)
Redim _covarianceMatrix(RowCount,3)
Redim _residualMatrix(RowCount,3)
Redim _rulerMarks(RowCount)
Redim AlternateMeanTable(RowCount,3)
Redim _sectionGrid(RowCount,3)
Redim _sectionMatrix(RowCount,3)
Redim SigmaFactorTable(RowCount,3)
Redim _plotCoords(RowCount,3)
Redim _plotBaseline(RowCount)
Redim _plotXValues(RowCount)
Redim _plotYValues(RowCount)
' These two tables are resized only when _bandIndex is 1.
If _bandIndex = 1 Then
	Redim _plotMatrix(RowCount,3)
	Redim _conformityMatrix(RowCount,3)
End If
Redim _plotWeights(RowCount)
Redim _plotZValues(RowCount)
Redim MeanAdjustTable(RowCount,3)
Redim _weightMatrix(RowCount,3)
Redim _indexList(RowCount)
Redim _countList(RowCount)
' _doseWeights holds the current row's values by column position, so the SD pass can revisit them
' without reading the row again.
Redim _doseWeights(ChartParameters.NumVars)
Redim ChartParameters.mincount(RowCount)
Redim ChartParameters.XCenter(RowCount)
Redim ChartParameters.XSigma(RowCount)
Redim ChartParameters.arbar(RowCount)
Redim ChartParameters.axbar(RowCount)
Redim ChartParameters.brbar(RowCount)
Redim ChartParameters.bxbar(RowCount)
Redim ChartParameters.rcenter(RowCount)
Redim ChartParameters.rsigma(RowCount)
Redim ChartParameters.Mean(RowCount)
Redim ChartParameters.Sigma(RowCount)
Redim ChartParameters.capcount(RowCount)
Redim ChartParameters.cl3Lower(RowCount)
Redim ChartParameters.cl3upper(RowCount)
Redim ChartParameters.cl4lower(RowCount)
Redim ChartParameters.cl4upper(RowCount)
Redim ChartParameters.PrcntUs(RowCount)
Redim ChartParameters.PrcntLs(RowCount)
Redim ChartParameters.bin(RowCount,7)
Redim ChartParameters.bincount(RowCount,7)
Redim ChartParameters.cpk1(RowCount)
Redim ChartParameters.cpk2(RowCount)
Redim ChartParameters.cpk(RowCount)
Redim ChartParameters.CP(RowCount)
Redim ChartParameters.ztarget(RowCount)
Redim ChartParameters.zlower(RowCount)
Redim ChartParameters.zupper(RowCount)
Redim ChartParameters.cpLower(RowCount)
Redim ChartParameters.cpUpper(RowCount)
Redim ChartParameters.cpkLower(RowCount)
Redim ChartParameters.cpkUpper(RowCount)
Redim ChartParameters.Freq(RowCount,10)
Redim ChartParameters.xbarLow(RowCount)
Redim ChartParameters.xbarUp(RowCount)
Redim ChartParameters.sbarLow(RowCount)
Redim ChartParameters.sbarUp(RowCount)
Redim ChartParameters.rbarLow(RowCount)
Redim ChartParameters.rbarUp(RowCount)
Redim ChartParameters.Count(RowCount)
Redim _plotIndices(RowCount)
Redim _caseIds(RowCount)
Redim _caseGroups(RowCount)
_rowEnd = 1000
_focusCount = 0
Redim _matrixDiagonal(_rowEnd)
' Minimum trackers start at 1.7e+308 and maximum trackers at -1.7e+308, so the first WidenRange
' call replaces both. -1.7e+308 also marks a field as having no value.
LowerBarMin = 1.7e+308
UpperBarMax = -1.7e+308
_globalMin = LowerBarMin
_globalMax = UpperBarMax
_sectionOffset = 1.7e+308
_sectionHeight = -1.7e+308
Dim currentSegment, obsIndex, lastIndex As Integer
' mincount starts at NumVars and is lowered by any subgroup in the segment that has fewer present
' values.
For ChartIndex = 1 To RowCount
	ChartParameters.mincount(ChartIndex) = ChartParameters.NumVars
Next
ChartParameters.MaxCount = 0
_sigmaEstimate = -1.7e+308
_varianceTotal = 1.7e+308
NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, _columnHeaders(34))
If ChartParameters.InputType = 0 Then
	' Grid input walks rows 1 to RowLimit of ChartGrid, so the output arrays are sized by RowLimit
	' rather than by First and Last.
	Redim _doseRecords(ChartParameters.SubgroupSize)
	ChartParameters.obscount = 0
	Redim ChartStatistics(RowLimit)
	Redim RunLabels(RowLimit)
	Redim SegmentLabels(RowLimit)
	For i As Integer = 1 To RowLimit
		Redim _flagArray(ChartParameters.SubgroupSize)
		' Every 1000 rows, pending UI events are processed and a progress note is appended.
		If i Mod 1000 = 0 Then
			ProgressReporter.DoEvents()
			NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, StringTable.GetString(987197) & CStr(i))
		End If
		' _flagArray marks each missing cell with True, and _colStart comes back as a count of
		' missing cells. A row is kept only while that count is below the subgroup size.
		CellWriter.ReadGridRecord(i, ChartParameters.SubgroupSize, ChartGrid, _flagArray, _doseRecords, _colStart)
		' A missing label cell is counted in _colStart but is not a data value, so it is taken
		' back off.
		If _colStart <> 0 AndAlso ChartParameters.LabelVar > 0 AndAlso _valueTypesA(LabelIndex).IsMissing Then _colStart -= 1
		If _colStart < ChartParameters.SubgroupSize Then
			ChartParameters.obscount += 1
			PointIndex = ChartParameters.obscount
			ChartStatistics(ChartParameters.obscount).Row = i
			ChartStatistics(ChartParameters.obscount).Segment = -1
			' The loop never exits early, so the last segment whose first row is at or before this
			' row decides the result. The result is positive if the row lies inside that segment,
			' negative if it lies past the segment's end, and -1 if it lies before every segment.
			' Example: with segments 1–10 and 11–20, row 15 gives 2 and row 25 gives -2. Only
			' positive values feed the per-segment sums.
			For _pageWidth = 1 To ChartParameters.CalcRows.NumSegments
				If ChartParameters.CalcRows.rFirst(_pageWidth) <= i Then
					If i <= ChartParameters.CalcRows.RLast(_pageWidth) Then
						ChartStatistics(ChartParameters.obscount).Segment = _pageWidth
					Else
						ChartStatistics(ChartParameters.obscount).Segment = -_pageWidth
					End If
				End If
			Next _pageWidth
			ChartIndex = ChartStatistics(ChartParameters.obscount).Segment
			ChartStatistics(ChartParameters.obscount).Missing = _colStart
			' Run labels fall back to the row number when there is no label column or the cell is
			' empty. Segment labels fall back to an empty string.
			If ChartParameters.LabelVar > 0 Then
				_labelText = CStr(ChartGrid(i, ChartParameters.SubgroupSize + 1))
				If _labelText > "" Then
					RunLabels(ChartParameters.obscount) = _labelText
				Else
					RunLabels(ChartParameters.obscount) = Format(i, "")
				End If
			Else
				RunLabels(ChartParameters.obscount) = Format(i, "")
			End If
			If ChartParameters.PointLabelVar > 0 Then
				_labelText = CStr(ChartGrid(i, ChartParameters.SubgroupSize + 2))
				If _labelText > "" Then
					SegmentLabels(ChartParameters.obscount) = _labelText
				Else
					SegmentLabels(ChartParameters.obscount) = ""
				End If
			Else
				SegmentLabels(ChartParameters.obscount) = ""
			End If
			' These are per-row accumulators: the count of present values, their sum (later the
			' mean), and the running minimum and maximum used for the range.
			_columnCount = 0
			_processSigma = 0.0
			_doseLimit = 1.7e+308
			_doseRate = -1.7e+308
			' RawData is sized to NumVars and then trimmed to the real count, so RawData(1..n)
			' holds only the present values, in column order.
			Redim Preserve ChartStatistics(PointIndex).RawData(ChartParameters.NumVars)
			For _pageWidth = 1 To ChartParameters.NumVars
				If Not _flagArray(_pageWidth) Then
					_sampleStdDev = CDbl(_doseRecords(_pageWidth))
					_doseWeights(_pageWidth) = _sampleStdDev
					' _varianceTotal and _sigmaEstimate track the lowest and highest single value
					' across all kept rows.
					MathHelper.WidenRange(_sampleStdDev, _varianceTotal, _sigmaEstimate)
					MathHelper.WidenRange(_sampleStdDev, _doseLimit, _doseRate)
					_processSigma += _doseWeights(_pageWidth)
					_columnCount += 1
					ChartStatistics(PointIndex).RawData(_columnCount) = _sampleStdDev
				End If
			Next _pageWidth
			ChartStatistics(PointIndex).NumRawData = _columnCount
			Redim Preserve ChartStatistics(PointIndex).RawData(_columnCount)
			' The range is the maximum minus the minimum of the present values. A single value
			' gives 0.
			ChartStatistics(PointIndex).Range = _doseRate - _doseLimit
			' For each segment, these add up the subgroup count, the total number of values, the
			' sum of all values (for the grand mean) and the sum of ranges.
			If ChartIndex > 0 Then
				ChartParameters.Count(ChartIndex) += 1
				_sortedIndex(ChartIndex) += _columnCount
				MeanAdjustTable(ChartIndex, 1) += _processSigma
				_midValues(ChartIndex) += ChartStatistics(PointIndex).Range
			End If
			ChartStatistics(PointIndex).Count = _columnCount
			_processSigma /= _columnCount
			ChartStatistics(PointIndex).xbar = _processSigma
			' Both the moving-average flag and the EWMA flag mark the same mean fields as having
			' no value.
			If ChartParameters.ShowMA = 1 Then
				ChartStatistics(PointIndex).Ewmaxbar = -1.7e+308
				ChartStatistics(PointIndex).ExLimits.Upper = -1.7e+308
				ChartStatistics(PointIndex).ExLimits.Lower = -1.7e+308
			End If
			If ChartParameters.ShowEwmaXbar = 1 Then
				ChartStatistics(PointIndex).Ewmaxbar = -1.7e+308
				ChartStatistics(PointIndex).ExLimits.Upper = -1.7e+308
				ChartStatistics(PointIndex).ExLimits.Lower = -1.7e+308
			End If
			If ChartParameters.ShowEwmaR = 1 Then
				ChartStatistics(PointIndex).EwmaRbar = -1.7e+308
				ChartStatistics(PointIndex).ErLimits.Upper = -1.7e+308
				ChartStatistics(PointIndex).ErLimits.Lower = -1.7e+308
			End If
			' These track the extremes of subgroup ranges and subgroup means across all kept rows.
			MathHelper.WidenRange(ChartStatistics(PointIndex).Range, LowerBarMin, UpperBarMax)
			MathHelper.WidenRange(ChartStatistics(PointIndex).xbar, _globalMin, _globalMax)
			If _columnCount > 0 And ChartIndex > 0 Then
				If _columnCount < ChartParameters.mincount(ChartIndex) Then ChartParameters.mincount(ChartIndex) = _columnCount
			End If
			' MaxCount covers every kept row, including rows outside any segment. _plotIndices
			' holds the largest subgroup in each segment.
			If _columnCount > ChartParameters.MaxCount Then ChartParameters.MaxCount = _columnCount
			If ChartIndex > 0 AndAlso _columnCount > _plotIndices(ChartIndex) Then _plotIndices(ChartIndex) = _columnCount
			' _countList counts every subgroup in the segment, while _indexList counts only those
			' with two or more values.
			If ChartIndex > 0 Then _countList(ChartIndex) += 1
			' This pass adds squared deviations from the mean to SSTotal, SD and the segment sums.
			' _groupIndex skips the first value, so SsTotalCount ends at n − 1. Example: values 2,
			' 4 and 6 have mean 4, squares 4, 0 and 4 summing to 8, a count of 2, and SD sqrt(8/2)
			' = 2.
			If _columnCount > 1 Then
				If ChartIndex > 0 Then _indexList(ChartIndex) += 1
				_groupIndex = 0
				ChartStatistics(PointIndex).SD = 0.0
				For _pageWidth = 1 To ChartParameters.NumVars
					If Not _flagArray(_pageWidth) Then
						_rulerStep = _doseWeights(_pageWidth) - _processSigma
						_rulerStep *= _rulerStep
						ChartStatistics(PointIndex).SSTotal += _rulerStep
						If ChartIndex > 0 Then
							_plotXValues(ChartIndex) += _rulerStep
						End If
						ChartStatistics(PointIndex).SD += _rulerStep
						If _groupIndex = 1 Then
							ChartStatistics(PointIndex).SsTotalCount += 1
							If ChartIndex > 0 Then
								_plotYValues(ChartIndex) += 1.0
							End If
						End If
						_groupIndex = 1
					End If
				Next _pageWidth
				' _plotWeights adds n − 1 for every subgroup of two or more values, even when its
				' SD stays 0.
				If ChartIndex > 0 Then _plotWeights(ChartIndex) += _columnCount - 1
				' A zero SD, where all values are equal, is left out of the SD extremes and of the
				' per-segment SD sum.
				If ChartStatistics(PointIndex).SD > 0.0 Then
					ChartStatistics(PointIndex).SD = Math.Sqrt(ChartStatistics(PointIndex).SD / (_columnCount - 1))
					' These two sums add SD² × (n - 1) and n - 1 per subgroup, giving a pooled SD
					' later. For example, SD 2 with n = 3 and SD 1 with n = 2 give sqrt((8 + 1) /
					' 3), about 1.73. A subgroup whose values are all equal adds only its n - 1.
					If ChartIndex > 0 Then _plotZValues(ChartIndex) += ChartStatistics(PointIndex).SD * ChartStatistics(PointIndex).SD * (_columnCount - 1)
					MathHelper.WidenRange(ChartStatistics(PointIndex).SD, _sectionOffset, _sectionHeight)
					If ChartIndex > 0 Then
						_rulerMarks(ChartIndex) += ChartStatistics(PointIndex).SD
					End If
				End If
			Else
				' Single-value subgroups add a count, a sum and a sum of squares per segment.
				' These are used for the SD of individual values when MaxCount is 1. Only the
				' first column is checked.
				If Not _flagArray(1) Then
					If ChartIndex > 0 Then
						_histogramBins(ChartIndex) += 1.0
						_rankedValues(ChartIndex) += _doseWeights(1)
						_cumulativeValues(ChartIndex) += _doseWeights(1) * _doseWeights(1)
					End If
				End If
			End If
		End If
	Next i
Else
	' Record input fetches values by variable number, so the buffer is sized by _maxVarNo. At most
	' Last rows can be kept, so the output arrays are sized by Last.
	Redim _doseRecords(_maxVarNo)
	ChartParameters.obscount = 0
	Redim ChartStatistics(ChartParameters.Last)
	Redim RunLabels(ChartParameters.Last)
	Redim SegmentLabels(ChartParameters.Last)
	For CurrentRow = ChartParameters.First To ChartParameters.Last
		If CurrentRow Mod 1000 = 0 Then
			ProgressReporter.DoEvents()
			NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(CurrentRow))
		End If
		' A row must pass both the filter and IsRowValid before it is read.
		If FilterEngine.IsRowAllowed(CurrentRow) Then
			IsRowIncluded = IsRowValid(CurrentRow)
			If IsRowIncluded Then
				CellWriter.ReadRecord(CurrentRow, LabelIndex, _valueTypesA, _doseRecords, _colStart)
				' Missing label and point-label variables are counted in _colStart but are not
				' data values, so they are taken back off.
				If _colStart <> 0 Then
					If ChartParameters.LabelVar > 0 AndAlso _valueTypesA(_doseRun).IsMissing Then _colStart -= 1
					If ChartParameters.PointLabelVar > 0 AndAlso _valueTypesA(_doseStep).IsMissing Then _colStart -= 1
				End If
				If _colStart < ChartParameters.NumVars Then
					ChartParameters.obscount += 1
					PointIndex = ChartParameters.obscount
					ChartStatistics(ChartParameters.obscount).Row = CurrentRow
					ChartStatistics(ChartParameters.obscount).Segment = -1
					For _pageWidth = 1 To ChartParameters.CalcRows.NumSegments
						If ChartParameters.CalcRows.rFirst(_pageWidth) <= CurrentRow Then
							If CurrentRow <= ChartParameters.CalcRows.RLast(_pageWidth) Then
								ChartStatistics(ChartParameters.obscount).Segment = _pageWidth
							Else
								ChartStatistics(ChartParameters.obscount).Segment = -_pageWidth
							End If
						End If
					Next _pageWidth
					ChartIndex = ChartStatistics(ChartParameters.obscount).Segment
					ChartStatistics(ChartParameters.obscount).Missing = _colStart
					If ChartParameters.LabelVar > 0 Then
						_labelText = CStr(_doseRecords(ChartParameters.LabelVar))
						If _labelText > "" Then
							RunLabels(ChartParameters.obscount) = _labelText
						Else
							RunLabels(ChartParameters.obscount) = Format(CurrentRow, "")
						End If
					Else
						RunLabels(ChartParameters.obscount) = Format(CurrentRow, "")
					End If
					If ChartParameters.PointLabelVar > 0 Then
						_labelText = CStr(_doseRecords(ChartParameters.PointLabelVar))
						If _labelText > "" Then
							SegmentLabels(ChartParameters.obscount) = _labelText
						Else
							SegmentLabels(ChartParameters.obscount) = ""
						End If
					Else
						SegmentLabels(ChartParameters.obscount) = ""
					End If
					_columnCount = 0
					_processSigma = 0.0
					_doseLimit = 1.7e+308
					_doseRate = -1.7e+308
					Redim Preserve ChartStatistics(PointIndex).RawData(ChartParameters.NumVars)
					For _pageWidth = 1 To ChartParameters.NumVars
						' From here on the branch mirrors the grid branch, except that missing
						' values are checked through _valueTypesA and each value is fetched by its
						' VarNo.
						If Not _valueTypesA(_pageWidth).IsMissing Then
							_sampleStdDev = CDbl(_doseRecords(_valueTypesA(_pageWidth).VarNo))
							_doseWeights(_pageWidth) = _sampleStdDev
							MathHelper.WidenRange(_sampleStdDev, _varianceTotal, _sigmaEstimate)
							MathHelper.WidenRange(_sampleStdDev, _doseLimit, _doseRate)
							_processSigma += _doseWeights(_pageWidth)
							_columnCount += 1
							ChartStatistics(PointIndex).RawData(_columnCount) = _sampleStdDev
						End If
					Next _pageWidth
					ChartStatistics(PointIndex).NumRawData = _columnCount
					Redim Preserve ChartStatistics(PointIndex).RawData(_columnCount)
					ChartStatistics(PointIndex).Range = _doseRate - _doseLimit
					If ChartIndex > 0 Then
						ChartParameters.Count(ChartIndex) += 1
						_sortedIndex(ChartIndex) += _columnCount
						MeanAdjustTable(ChartIndex, 1) += _processSigma
						_midValues(ChartIndex) += ChartStatistics(PointIndex).Range
					End If
					ChartStatistics(PointIndex).Count = _columnCount
					_processSigma /= _columnCount
					ChartStatistics(PointIndex).xbar = _processSigma
					If ChartParameters.ShowMA = 1 Then
						ChartStatistics(PointIndex).Ewmaxbar = -1.7e+308
						ChartStatistics(PointIndex).ExLimits.Upper = -1.7e+308
						ChartStatistics(PointIndex).ExLimits.Lower = -1.7e+308
					End If
					If ChartParameters.ShowEwmaXbar = 1 Then
						ChartStatistics(PointIndex).Ewmaxbar = -1.7e+308
						ChartStatistics(PointIndex).ExLimits.Upper = -1.7e+308
						ChartStatistics(PointIndex).ExLimits.Lower = -1.7e+308
					End If
					If ChartParameters.ShowEwmaR = 1 Then
						ChartStatistics(PointIndex).EwmaRbar = -1.7e+308
						ChartStatistics(PointIndex).ErLimits.Upper = -1.7e+308
						ChartStatistics(PointIndex).ErLimits.Lower = -1.7e+308
					End If
					MathHelper.WidenRange(ChartStatistics(PointIndex).Range, LowerBarMin, UpperBarMax)
					MathHelper.WidenRange(ChartStatistics(PointIndex).xbar, _globalMin, _globalMax)
					If _columnCount > 0 And ChartIndex > 0 Then
						If _columnCount < ChartParameters.mincount(ChartIndex) Then ChartParameters.mincount(ChartIndex) = _columnCount
					End If
					If _columnCount > ChartParameters.MaxCount Then ChartParameters.MaxCount = _columnCount
					If ChartIndex > 0 AndAlso _columnCount > _plotIndices(ChartIndex) Then _plotIndices(ChartIndex) = _columnCount
					If ChartIndex > 0 Then _countList(ChartIndex) += 1
					If _columnCount > 1 Then
						If ChartIndex > 0 Then _indexList(ChartIndex) += 1
						_groupIndex = 0
						ChartStatistics(PointIndex).SD = 0.0
						For _pageWidth = 1 To ChartParameters.NumVars
							If Not _valueTypesA(_pageWidth).IsMissing Then
								_rulerStep = _doseWeights(_pageWidth) - _processSigma
								_rulerStep *= _rulerStep
								ChartStatistics(PointIndex).SSTotal += _rulerStep
								If ChartIndex > 0 Then
									_plotXValues(ChartIndex) += _rulerStep
								End If
								ChartStatistics(PointIndex).SD += _rulerStep
								If _groupIndex = 1 Then
									ChartStatistics(PointIndex).SsTotalCount += 1
									If ChartIndex > 0 Then
										_plotYValues(ChartIndex) += 1.0
									End If
								End If
								_groupIndex = 1
							End If
						Next _pageWidth
						If ChartIndex > 0 Then _plotWeights(ChartIndex) += _columnCount - 1
						If ChartStatistics(PointIndex).SD > 0.0 Then
							ChartStatistics(PointIndex).SD = Math.Sqrt(ChartStatistics(PointIndex).SD / (_columnCount - 1))
							If ChartIndex > 0 Then _plotZValues(ChartIndex) += ChartStatistics(PointIndex).SD * ChartStatistics(PointIndex).SD * (_columnCount - 1)
							MathHelper.WidenRange(ChartStatistics(PointIndex).SD, _sectionOffset, _sectionHeight)
							If ChartIndex > 0 Then
								_rulerMarks(ChartIndex) += ChartStatistics(PointIndex).SD
							End If
						End If
					Else
						If Not _valueTypesA(1).IsMissing Then
							If ChartIndex > 0 Then
								_histogramBins(ChartIndex) += 1.0
								_rankedValues(ChartIndex) += _doseWeights(1)
								_cumulativeValues(ChartIndex) += _doseWeights(1) * _doseWeights(1)
							End If
						End If
					End If
				End If
			End If
		End If
	Next CurrentRow
End If
' For each segment, _classMarks gets the lowest row and _sampleOrder the highest row of its
' observations. Abs means rows past a segment's end count toward it. A segment with no
' observations keeps Last and 0.
If _rPlotEnabled <> 0 Then
	Redim _classMarks(RowCount)
	For ChartIndex = 1 To RowCount
		_classMarks(ChartIndex) = ChartParameters.Last
	Next ChartIndex
	Redim _sampleOrder(RowCount)
	For PointIndex = 1 To ChartParameters.obscount
		ChartIndex = Math.Abs(ChartStatistics(PointIndex).Segment)
		If ChartIndex > 0 Then
			CurrentRow = ChartStatistics(PointIndex).Row
			If CurrentRow > _sampleOrder(ChartIndex) Then _sampleOrder(ChartIndex) = CurrentRow
			If CurrentRow < _classMarks(ChartIndex) Then _classMarks(ChartIndex) = CurrentRow
		End If
	Next PointIndex
End If
ProgressReporter.DoEvents()
' If no row held any value, or no row was kept, ErrorMessage is set and the method returns.
If ChartParameters.MaxCount <= 0 Or ChartParameters.obscount < 1 Then
	ErrorMessage = _columnHeaders(117)
	Exit Sub
End If
Redim Preserve ChartStatistics(ChartParameters.obscount)
' The constants depend only on MaxCount, so each pass of this loop gets the same values. Subgroups
' of one use n = 2, which matches moving ranges of consecutive pairs.
For ChartIndex = 1 To RowCount
	If ChartParameters.MaxCount > 1 Then
		SigmaValue = NormalDistribution.D2Constant(ChartParameters.MaxCount, CountWeights)
		D3Estimate = NormalDistribution.D3Constant(ChartParameters.MaxCount, CountTable)
		CountEstimate = NormalDistribution.C4Constant(ChartParameters.MaxCount)
		ChartParameters.f1mc = NormalDistribution.F1Constant(ChartParameters.MaxCount, CountEstimate)
	Else
		SigmaValue = NormalDistribution.D2Constant(2, CountWeights)
		D3Estimate = NormalDistribution.D3Constant(2, CountTable)
		CountEstimate = NormalDistribution.C4Constant(2)
		ChartParameters.f1mc = NormalDistribution.F1Constant(2, CountEstimate)
	End If
	' _plotBaseline is the summed squared deviations divided by the summed degrees of freedom.
	' _plotMatrix column 1 is the pooled SD, and it needs more than one degree of freedom.
	If _plotYValues(ChartIndex) > 1.0 Then
		_plotBaseline(ChartIndex) = _plotXValues(ChartIndex) / _plotYValues(ChartIndex)
		If _bandIndex = 1 Then _plotMatrix(ChartIndex, 1) = If(_plotWeights(ChartIndex) > 0, Math.Sqrt(_plotZValues(ChartIndex) / _plotWeights(ChartIndex)), 0.0)
	Else
		_plotBaseline(ChartIndex) = 0.0
		_plotMatrix(ChartIndex, 1) = 0.0
	End If
	' With only single values, the range chart is turned off and moving ranges are built over all
	' observations in order, across segments. Example: means 5, 8 and 6 give no value, then 3,
	' then 2, for a mean range of 2.5. This is redone on each pass of the segment loop with the
	' same result.
	If ChartParameters.MaxCount = 1 Then
		ChartParameters.RangeChart = 0
		NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, _columnHeaders(133))
		_rangeCount = 0
		_rangeSum = 0.0
		_yUpperBound = -1.7e+308
		For PointIndex = 1 To ChartParameters.obscount
			If PointIndex Mod 1000 = 0 Then
				ProgressReporter.DoEvents()
				NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(PointIndex))
			End If
			_plotSeriesScale = ChartStatistics(PointIndex).xbar
			If _yUpperBound <> -1.7e+308 And _plotSeriesScale <> -1.7e+308 Then
				_rangeCount += 1
				ChartStatistics(PointIndex).Range = Math.Abs(_yUpperBound - _plotSeriesScale)
				MathHelper.WidenRange(ChartStatistics(PointIndex).Range, LowerBarMin, UpperBarMax)
				_rangeSum += ChartStatistics(PointIndex).Range
			Else
				ChartStatistics(PointIndex).Range = -1.7e+308
			End If
			If _plotSeriesScale <> -1.7e+308 Then _yUpperBound = _plotSeriesScale
		Next PointIndex
		ProgressReporter.DoEvents()
		If _rangeCount > 0 Then
			_meanRange = _rangeSum / _rangeCount
		Else
			_meanRange = 0.0
		End If
	End If
	' The grand mean is weighted by the number of values. Example: a subgroup summing to 12 over 3
	' values and another summing to 8 over 2 values give 20/5 = 4.
	If _sortedIndex(ChartIndex) > 0 Then
		_conformityMatrix(ChartIndex, 1) = MeanAdjustTable(ChartIndex, 1) / _sortedIndex(ChartIndex)
		_conformityMatrix(ChartIndex, 2) = _conformityMatrix(ChartIndex, 1)
		_conformityMatrix(ChartIndex, 3) = _conformityMatrix(ChartIndex, 1)
	End If
	' Every range column gets the mean range (Rbar). SD columns 2 and 3 get the mean subgroup SD
	' over all subgroups in the segment, and column 1 gets the pooled SD. A segment with no
	' subgroups keeps zeros.
	If ChartParameters.Count(ChartIndex) > 0 Then
		If ChartParameters.MaxCount > 1 Then
			_covarianceMatrix(ChartIndex, 2) = _midValues(ChartIndex) / ChartParameters.Count(ChartIndex)
			_covarianceMatrix(ChartIndex, 3) = _covarianceMatrix(ChartIndex, 2)
			_covarianceMatrix(ChartIndex, 1) = _covarianceMatrix(ChartIndex, 2)
			_sectionGrid(ChartIndex, 3) = _rulerMarks(ChartIndex) / ChartParameters.Count(ChartIndex)
			_sectionGrid(ChartIndex, 2) = _sectionGrid(ChartIndex, 3)
			_sectionGrid(ChartIndex, 1) = _plotMatrix(ChartIndex, 1)
		Else
			' Individual values get the moving-range mean and an SD computed as sqrt((Σx² −
			' n·mean²)/(n − 1)), with a negative rounding result clamped to 0. Example: 2, 4 and 6
			' give (56 − 48)/2 = 4, so SD 2, which is then divided by c4(n).
			_covarianceMatrix(ChartIndex, 2) = _meanRange
			_covarianceMatrix(ChartIndex, 3) = _meanRange
			_covarianceMatrix(ChartIndex, 1) = _meanRange
			_sectionGrid(ChartIndex, 3) = 0.0
			_sectionGrid(ChartIndex, 2) = 0.0
			If _histogramBins(ChartIndex) > 1.0 Then
				_rankedValues(ChartIndex) = _rankedValues(ChartIndex) / _histogramBins(ChartIndex)
				_sectionGrid(ChartIndex, 1) = (_cumulativeValues(ChartIndex) - _rankedValues(ChartIndex) * _rankedValues(ChartIndex) * _histogramBins(ChartIndex)) / (_histogramBins(ChartIndex) - 1)
				If Not (_sectionGrid(ChartIndex, 1) >= 0.0) Then _sectionGrid(ChartIndex, 1) = 0.0
				_sectionGrid(ChartIndex, 1) = Math.Sqrt(_sectionGrid(ChartIndex, 1))
				_c4Constant = NormalDistribution.C4Constant(_histogramBins(ChartIndex))
				_plotMatrix(ChartIndex, 1) = _sectionGrid(ChartIndex, 1) / _c4Constant
			End If
		End If
	End If

	' ColumnIndex picks which sigma column the final pass uses. Mode 0 picks the range column or
	' the SD column, mode 1 picks the pooled column, and modes 2 and 3 pick fixed column 0. Any
	' other mode leaves it unchanged.
	Select Case _mode
		Case 0
			If ChartParameters.RangeChart = 0 Then
				ColumnIndex = 2
			Else
				ColumnIndex = 3
			End If
		Case 1 : ColumnIndex = 1
		Case 2, 3 : ColumnIndex = 0
	End Select

	CenterBase = CountEstimate
	ChartParameters.d3mc = D3Estimate
	RangeSpreadBase = SigmaValue
	' Column 0 sigma is 0 when _decimalPlaces is 0. Otherwise it is the single fixed sigma, or the
	' staged value for the segment, with segments past the last stage reusing that stage.
	If _bandIndex = 1 Then
		If _decimalPlaces = 0 Then
			_plotMatrix(ChartIndex, 0) = 0.0
		Else
			If ChartParameters.StageType = 0 Then
				_plotMatrix(ChartIndex, 0) = ChartParameters.FixedSigma
			Else
				If ChartIndex <= _stageSigmaCount Then
					_plotMatrix(ChartIndex, 0) = _bandWeights(ChartIndex)
				Else
					_plotMatrix(ChartIndex, 0) = _bandWeights(_stageSigmaCount)
				End If
			End If
		End If
	End If
	' Centre lines for the fixed-sigma column are sigma × d2 for ranges and sigma × c4 for SDs,
	' unless _savedMode is 1.
	_covarianceMatrix(ChartIndex, 0) = _plotMatrix(ChartIndex, 0) * RangeSpreadBase
	If _savedMode = 1 Then
		_sectionGrid(ChartIndex, 0) = _plotMatrix(ChartIndex, 0)
	Else
		_sectionGrid(ChartIndex, 0) = _plotMatrix(ChartIndex, 0) * CenterBase
	End If
	If _bandIndex = 1 Then
		' The fixed mean for column 0 follows the same rules as the fixed sigma above, using
		' _stageMeanCount and _bandValues.
		If ChartParameters.FixedMeanInt = 0 Then
			_conformityMatrix(ChartIndex, 0) = 0.0
		Else
			If ChartParameters.StageType = 0 Then
				_conformityMatrix(ChartIndex, 0) = ChartParameters.fixedxbar
			Else
				If ChartIndex <= _stageMeanCount Then
					_conformityMatrix(ChartIndex, 0) = _bandValues(ChartIndex)
				Else
					_conformityMatrix(ChartIndex, 0) = _bandValues(_stageMeanCount)
				End If
			End If
		End If
	End If
	ProgressReporter.DoEvents()
	' Column 0 of the public tables holds the fixed sigma, the centre lines derived from it and
	' the fixed mean.
	SigmaFactorTable(ChartIndex, 0) = _plotMatrix(ChartIndex, 0)
	MeanTable(ChartIndex, 0) = _covarianceMatrix(ChartIndex, 0)
	AlternateMeanTable(ChartIndex, 0) = _sectionGrid(ChartIndex, 0)
	MeanAdjustTable(ChartIndex, 0) = _conformityMatrix(ChartIndex, 0)
	' Sigma estimates: column 2 is Rbar / d2 and column 3 is the mean SD / c4. Example: if Rbar is
	' 6 and D2Constant gives 3, column 2 is 2.
	_plotMatrix(ChartIndex, 2) = _covarianceMatrix(ChartIndex, 2) / RangeSpreadBase
	_plotMatrix(ChartIndex, 3) = _sectionGrid(ChartIndex, 3) / CenterBase
	' With subgroups of two or more, column 1 takes the pooled SD. With single values it keeps the
	' individuals SD / c4 computed above.
	If ChartParameters.MaxCount > 1 Then _plotMatrix(ChartIndex, 1) = _sectionGrid(ChartIndex, 1)
	For _pageWidth = 1 To 3
		SigmaFactorTable(ChartIndex, _pageWidth) = _plotMatrix(ChartIndex, _pageWidth)
		AlternateMeanTable(ChartIndex, _pageWidth) = _sectionGrid(ChartIndex, _pageWidth)
		MeanAdjustTable(ChartIndex, _pageWidth) = _conformityMatrix(ChartIndex, _pageWidth)
		MeanTable(ChartIndex, _pageWidth) = _covarianceMatrix(ChartIndex, _pageWidth)
	Next _pageWidth
Next ChartIndex
' After all segments, column 0 of _plotMatrix is replaced by the chosen sigma estimate. The mean
' becomes the grand mean unless a fixed mean is set. SigmaFactorTable keeps the fixed value in its
' column 0.
If _bandIndex = 1 Then
	For ChartIndex = 1 To RowCount
		_plotMatrix(ChartIndex, 0) = SigmaFactorTable(ChartIndex, ColumnIndex)
		If ChartParameters.FixedMeanInt = 0 Then
			_conformityMatrix(ChartIndex, 0) = MeanAdjustTable(ChartIndex, 1)
		Else
			_conformityMatrix(ChartIndex, 0) = MeanAdjustTable(ChartIndex, 0)
		End If
	Next ChartIndex
End If
' Each change of segment between consecutive observations appends a piece to the title containing
' the index of the last observation before the change. With a single segment the title is cleared.
If _bandIndex = 2 Then
	If RowCount > 1 Then
		currentSegment = ChartStatistics(1).Segment
		For obsIndex = 1 To ChartParameters.obscount
			If ChartStatistics(obsIndex).Segment <> currentSegment Then
				lastIndex = obsIndex - 1
				ChartTitle = ChartTitle & StringTable.GetString(50054) & lastIndex.ToString & StringTable.GetString(920824)
				currentSegment = ChartStatistics(obsIndex).Segment
			End If
		Next obsIndex
	Else
		ChartTitle = ""
	End If
End If
' The moving-average and EWMA extremes are reset so the later calls can widen them from scratch.
ChartParameters.MAmin = 1.7e+308
ChartParameters.MAmax = -1.7e+308
ChartParameters.xewmamin = 1.7e+308
ChartParameters.xewmamax = -1.7e+308
ChartParameters.REWMAmin = 1.7e+308
ChartParameters.REWMAmax = -1.7e+308
_rulerCount = 1
' ChartType is 1 for the first limit calculation and run count, then 0 for the range limits and
' the second run count, so each CountRunViolations call runs under a different chart type.
ChartParameters.ChartType = 1
CalculateLimits()
CountRunViolations()
ChartParameters.ChartType = 0
CalculateRangeLimits()
CountRunViolations()
CalculateXbarLimits()
End Sub

End Class
End Namespace
