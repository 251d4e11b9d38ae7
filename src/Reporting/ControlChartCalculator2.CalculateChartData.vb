' Turns the rows of a control chart's input into one summary point per kept row, then works out
' per-segment centre lines and sigma estimates before handing off to the limit, run and CUSUM
' steps. With InputType 0, rows come from a subgroup table filled just before the loop. Otherwise
' they are read one record at a time across the combined chart and calculation row range, and each
' record must pass both row filters. Each kept row gets its present readings, mean, range and
' sample SD, and a segment number from CalcRows. That segment number picks which per-segment
' accumulator arrays the row feeds. A second pass over segments turns those sums into centre lines
' and into sigma columns 0 to 3, picks one sigma column by display mode, and then calls
' ComputeSigmaBands, ProcessRuns, ComputeChartLimits, ProcessRuns again, ComputeControlLimits,
' RunAnalysis and ComputeCusum, in that order.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2

   Private Sub CalculateChartData()
      ' Both row ranges are clipped to RowStop first, so the First/Last union below spans
      ' whichever of the two reaches lower and higher.
      Call ControlChartRules.SetRowRange(_chartParams.RowStop, _chartParams.CalcRows)
      Call ControlChartRules.SetRowRange(_chartParams.RowStop, _chartParams.ChartRows)
      ' First and Last become the union of both ranges. For example, calculation rows 5 to 40 and
      ' chart rows 1 to 30 give First 1 and Last 40.
      _chartParams.First = _chartParams.CalcRows.First
      _chartParams.Last = _chartParams.CalcRows.Last
      If _chartParams.ChartRows.Last > _chartParams.Last Then _chartParams.Last = _chartParams.ChartRows.Last
      If _chartParams.ChartRows.First < _chartParams.First Then _chartParams.First = _chartParams.ChartRows.First
      ' An empty or one-row span stops here with caption 116, before any array is sized.
      If _chartParams.Last <= _chartParams.First Then _errorMessage = _captions(116) : Exit Sub
      ' Subgroup input sizes and fills _table first, and each row's reading count becomes the
      ' subgroup size.
      If _chartParams.InputType = 0 Then
         Call ComputeSubgroupSizes()
         Call FillSubgroupTable()
         _chartParams.NumVars = _chartParams.SubgroupSize
      End If
      ' Every per-segment array below is declared with upper bound _segmentCount2, so segments are
      ' addressed 1 to _segmentCount2. Slot 0 of the 1-D arrays is unused, and column 0 of the 2-D
      ' ones holds the known or fixed value.
      _segmentCount2 = _chartParams.CalcRows.NumSegments
      _plotZValues = New Double(_segmentCount2) {}
      _plotXValues = New Double(_segmentCount2) {}
      _plotYValues = New Double(_segmentCount2) {}
      _cellTypes = New Integer(_segmentCount2) {}
      _weights = New Double(_segmentCount2) {}
      _centerMatrix = New Double(_segmentCount2, 3) {}
      _massMatrix = New Double(_segmentCount2, 3) {}
      _eigenVectors = New Double(_segmentCount2, 3) {}
      _gridPositions = New Double(_segmentCount2) {}
      _altCenterMatrix = New Double(_segmentCount2, 3) {}
      _gridDeltas = New Double(_segmentCount2, 3) {}
      _gridWeights = New Double(_segmentCount2, 3) {}
      _auxiliaryValues = New Double(_segmentCount2, 3) {}
      _forceTable = New Double(_segmentCount2, 3) {}
      _scatterValues = New Double(_segmentCount2) {}
      _scatterXs = New Double(_segmentCount2) {}
      _scatterYs = New Double(_segmentCount2) {}
      ' _strainTable and _influenceMatrix are created only when _bayCount is 1.
      If _bayCount = 1 Then
         _strainTable = New Double(_segmentCount2, 3) {}
         _influenceMatrix = New Double(_segmentCount2, 3) {}
      End If
      _scatterWeights = New Double(_segmentCount2) {}
      _scatterZs = New Double(_segmentCount2) {}
      _fixedMeanValues = New Double(_segmentCount2, 3) {}
      _rotationMatrix = New Double(_segmentCount2, 3) {}
      _sortIndices = New Integer(_segmentCount2) {}
      _rankIndices = New Integer(_segmentCount2) {}
      ' _blockForces holds the current row's readings by variable position. The SD pass reads them
      ' back after the mean is known.
      _blockForces = New Double(_chartParams.NumVars) {}
      _chartParams.mincount = New Integer(_segmentCount2) {}
      _chartParams.XCenter = New Double(_segmentCount2) {}
      _chartParams.XSigma = New Double(_segmentCount2) {}
      _chartParams.arbar = New Double(_segmentCount2) {}
      _chartParams.axbar = New Double(_segmentCount2) {}
      _chartParams.brbar = New Double(_segmentCount2) {}
      _chartParams.bxbar = New Double(_segmentCount2) {}
      _chartParams.rcenter = New Double(_segmentCount2) {}
      _chartParams.rsigma = New Double(_segmentCount2) {}
      _chartParams.Mean = New Double(_segmentCount2) {}
      _chartParams.Sigma = New Double(_segmentCount2) {}
      _chartParams.capcount = New Double(_segmentCount2) {}
      _chartParams.cl3Lower = New Double(_segmentCount2) {}
      _chartParams.cl3upper = New Double(_segmentCount2) {}
      _chartParams.cl4lower = New Double(_segmentCount2) {}
      _chartParams.cl4upper = New Double(_segmentCount2) {}
      _chartParams.PrcntUs = New Double(_segmentCount2) {}
      _chartParams.PrcntLs = New Double(_segmentCount2) {}
      _chartParams.bin = New ChartTypes.LimitsType(_segmentCount2, 7) {}
      _chartParams.bincount = New Double(_segmentCount2, 7) {}
      _chartParams.cpk1 = New Double(_segmentCount2) {}
      _chartParams.cpk2 = New Double(_segmentCount2) {}
      _chartParams.cpk = New Double(_segmentCount2) {}
      _chartParams.CP = New Double(_segmentCount2) {}
      _chartParams.ztarget = New Object(_segmentCount2) {}
      _chartParams.zlower = New Object(_segmentCount2) {}
      _chartParams.zupper = New Object(_segmentCount2) {}
      _chartParams.cpLower = New Double(_segmentCount2) {}
      _chartParams.cpUpper = New Double(_segmentCount2) {}
      _chartParams.cpkLower = New Double(_segmentCount2) {}
      _chartParams.cpkUpper = New Double(_segmentCount2) {}
      _chartParams.Freq = New Double(_segmentCount2, 10) {}
      _chartParams.xbarLow = New Double(_segmentCount2) {}
      _chartParams.xbarUp = New Double(_segmentCount2) {}
      _chartParams.sbarLow = New Double(_segmentCount2) {}
      _chartParams.sbarUp = New Double(_segmentCount2) {}
      _chartParams.rbarLow = New Double(_segmentCount2) {}
      _chartParams.rbarUp = New Double(_segmentCount2) {}
      _chartParams.Count = New Integer(_segmentCount2) {}
      _scatterGroups = New Integer(_segmentCount2) {}
      _jointIds = New Integer(_segmentCount2) {}
      _memberIds = New Integer(_segmentCount2) {}
      _combinationCount = 1000
      _qcRecordCount = 0
      _blockValues = New Double(_combinationCount) {}

      ' Each min/max pair starts at opposite extremes, so the first value passed to WidenRange
      ' sets both ends. _minLower/_maxUpper track row ranges, _angleValue/_ratioValue row means,
      ' and _troughValue/_peakValue row SDs.
      _minLower = 1.7E+308
      _maxUpper = -1.7E+308
      _angleValue = _minLower
      _ratioValue = _maxUpper

      _troughValue = 1.7E+308
      _peakValue = -1.7E+308

      Dim i As Integer
      ' mincount starts at the largest possible reading count and is only lowered as rows with
      ' fewer readings are seen.
      For _currentSubgroup = 1 To _segmentCount2
         _chartParams.mincount(_currentSubgroup) = _chartParams.NumVars
      Next
      _chartParams.MaxCount = 0
      ' _endStation and _startStation end up as the smallest and largest single reading over all
      ' kept rows, whatever their segment.
      _startStation = -1.7E+308
      _endStation = 1.7E+308
      NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(34))
      If _chartParams.InputType = 0 Then
         ' Subgroup path: rows 1 to _breakCount of _table, so the point arrays are sized by
         ' _breakCount.
         _blockLabels = New Object(_chartParams.SubgroupSize) {}
         _chartParams.obscount = 0
         _xbarPoints = New ChartTypes.Xbartype(_breakCount) {}
         _pointLabels = New String(_breakCount) {}
         _columnNames = New String(_breakCount) {}
         For i = 1 To _breakCount
            ' The flag array is recreated for each row, so flags from the previous row never carry
            ' over.
            _flagArray = New Boolean(_chartParams.SubgroupSize) {}
            ' Every 1000th row yields to the UI and writes a progress note.
            If i Mod 1000 = 0 Then
               Call ProgressReporter.DoEvents()
               NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(987197) & CStr(i))
            End If
            Call CellWriter.ReadSubgroupRecord(i, _chartParams.SubgroupSize, _table, _flagArray, _blockLabels, _envelopeCount)
            ' A missing label field is taken out of _envelopeCount, so it does not count against
            ' the row's readings.
            If _envelopeCount <> 0 AndAlso _chartParams.LabelVar > 0 Then
               If _primaryValues(_labelIndex).IsMissing Then
                  _envelopeCount -= 1
               End If
            End If
            ' A row is kept only while fewer fields are counted than the subgroup size. Otherwise
            ' it gets no point and feeds no sums.
            If _envelopeCount < _chartParams.SubgroupSize Then
               _chartParams.obscount += 1
               _currentIndex = _chartParams.obscount
               _xbarPoints(_chartParams.obscount).Row = i
               _xbarPoints(_chartParams.obscount).Segment = -1
               ' Later segments overwrite earlier ones, so Segment ends as the last segment
               ' starting at or before the row: positive if the row is within its end, negative if
               ' past it, -1 if before every segment. With segments 1–10 and 11–20, row 5 gives 1,
               ' row 15 gives 2 and row 25 gives -2.
               For _rawDataIndex = 1 To _chartParams.CalcRows.NumSegments
                  If _chartParams.CalcRows.rFirst(_rawDataIndex) <= i Then
                     If i <= _chartParams.CalcRows.RLast(_rawDataIndex) Then
                        _xbarPoints(_chartParams.obscount).Segment = _rawDataIndex
                     Else
                        _xbarPoints(_chartParams.obscount).Segment = -_rawDataIndex
                     End If
                  End If
               Next
               ' From here on, only a positive _currentSubgroup feeds the per-segment sums. Rows
               ' with a negative segment still get a point and still widen the overall min/max
               ' values.
               _currentSubgroup = _xbarPoints(_chartParams.obscount).Segment
               _xbarPoints(_chartParams.obscount).Missing = _envelopeCount
               ' The point label falls back to the row number when no label column is set or its
               ' text is empty.
               If _chartParams.LabelVar > 0 Then
                  _sectionName = CStr(_table(i, _chartParams.SubgroupSize + 1))
                  If _sectionName > "" Then
                     _pointLabels(_chartParams.obscount) = _sectionName
                  Else
                     _pointLabels(_chartParams.obscount) = Format(i)
                  End If
               Else
                  _pointLabels(_chartParams.obscount) = Format(i)
               End If
               ' The column-name text is built in two parts: a lower part from column +2 or a
               ' default string, then an upper part from column +3, or a default suffix when that
               ' is absent.
               If _chartParams.PointLabelVar > 0 Then
                  _sectionName = CStr(_table(i, _chartParams.SubgroupSize + 2))
                  If _sectionName > "" Then
                     _columnNames(_chartParams.obscount) = _sectionName
                  Else
                     _columnNames(_chartParams.obscount) = StringTable.GetString(571061)
                  End If
               Else
                  _columnNames(_chartParams.obscount) = StringTable.GetString(571061)
               End If
               If _chartParams.PointLabelUpperVar > 0 Then
                  _sectionName = CStr(_table(i, _chartParams.SubgroupSize + 3))
                  If _sectionName > "" Then
                     _columnNames(_chartParams.obscount) = _columnNames(_chartParams.obscount) & StringTable.GetString(571050) & _sectionName
                  Else
                     _columnNames(_chartParams.obscount) = _columnNames(_chartParams.obscount) & StringTable.GetString(987218)
                  End If
               Else
                  _columnNames(_chartParams.obscount) = _columnNames(_chartParams.obscount) & StringTable.GetString(987218)
               End If
               ' Per-row accumulators restart here: reading count, sum (later the mean), and the
               ' min/max pair that gives the range.
               _columnCount = 0
               _offsetValue = 0.0#
               _blockSigma = 1.7E+308
               _blockMean = -1.7E+308
               ' RawData is sized for every variable and then trimmed to the present count, so
               ' present readings are packed at 1.._columnCount with no gaps.
               ReDim Preserve _xbarPoints(_currentIndex).RawData(_chartParams.NumVars)
               For _rawDataIndex = 1 To _chartParams.NumVars
                  If _flagArray(_rawDataIndex) = False Then
                     _minValue = CDbl(_blockLabels(_rawDataIndex))
                     _blockForces(_rawDataIndex) = _minValue
                     ' The reading widens the overall reading span and then the row's own min/max.
                     MathHelper.WidenRange(_minValue, _endStation, _startStation)
                     MathHelper.WidenRange(_minValue, _blockSigma, _blockMean)
                     _offsetValue += _blockForces(_rawDataIndex)
                     _columnCount += 1
                     _xbarPoints(_currentIndex).RawData(_columnCount) = _minValue
                  End If
               Next
               _xbarPoints(_currentIndex).NumRawData = _columnCount
               ReDim Preserve _xbarPoints(_currentIndex).RawData(_columnCount)
               ' Range is read as _blockMean minus _blockSigma after every present reading has
               ' gone through WidenRange. Both fields start at opposite extremes for each row.
               ' Readings 4, 5, 9 give a range of 5.
               _xbarPoints(_currentIndex).Range = _blockMean - _blockSigma
               ' Segment sums are taken before the sum is divided, so _fixedMeanValues(seg, 1)
               ' holds a raw total of readings and _cellTypes the number of readings. Count holds
               ' rows and _weights the sum of ranges.
               If _currentSubgroup > 0 Then
                  _chartParams.Count(_currentSubgroup) += 1
                  _cellTypes(_currentSubgroup) += _columnCount
                  _fixedMeanValues(_currentSubgroup, 1) += _offsetValue
                  _weights(_currentSubgroup) += _xbarPoints(_currentIndex).Range
               End If
               _xbarPoints(_currentIndex).Count = _columnCount
               ' Turns the row sum into the row mean, which the SD pass below uses as the centre.
               _offsetValue /= _columnCount
               _xbarPoints(_currentIndex).xbar = _offsetValue
               ' The -1.7E+308 sentinel marks moving-average and EWMA values as not yet worked
               ' out. The MA and EWMA-xbar options set the same fields.
               If _chartParams.ShowMA = 1 Then
                  _xbarPoints(_currentIndex).Ewmaxbar = -1.7E+308
                  _xbarPoints(_currentIndex).ExLimits.Upper = -1.7E+308
                  _xbarPoints(_currentIndex).ExLimits.Lower = -1.7E+308
               End If
               If _chartParams.ShowEwmaXbar = 1 Then
                  _xbarPoints(_currentIndex).Ewmaxbar = -1.7E+308
                  _xbarPoints(_currentIndex).ExLimits.Upper = -1.7E+308
                  _xbarPoints(_currentIndex).ExLimits.Lower = -1.7E+308
               End If
               If _chartParams.ShowEwmaR = 1 Then
                  _xbarPoints(_currentIndex).EwmaRbar = -1.7E+308
                  _xbarPoints(_currentIndex).ErLimits.Upper = -1.7E+308
                  _xbarPoints(_currentIndex).ErLimits.Lower = -1.7E+308
               End If
               ' The overall range and mean spans include rows of every segment, including
               ' negative ones.
               Call MathHelper.WidenRange(_xbarPoints(_currentIndex).Range, _minLower, _maxUpper)
               Call MathHelper.WidenRange(_xbarPoints(_currentIndex).xbar, _angleValue, _ratioValue)
               ' mincount keeps the smallest non-zero reading count per segment. MaxCount keeps
               ' the largest count over all kept rows and later picks the bias factors and the
               ' individuals-versus-subgroup path.
               If _columnCount > 0 And _currentSubgroup > 0 Then
                  If _columnCount < _chartParams.mincount(_currentSubgroup) Then _chartParams.mincount(_currentSubgroup) = _columnCount
               End If
               If _columnCount > _chartParams.MaxCount Then _chartParams.MaxCount = _columnCount
               If _currentSubgroup > 0 AndAlso _columnCount > _scatterGroups(_currentSubgroup) Then _scatterGroups(_currentSubgroup) = _columnCount
               If _currentSubgroup > 0 Then _rankIndices(_currentSubgroup) += 1
               ' SD work needs at least two readings. For readings 4, 5, 9 with mean 6, the
               ' squared deviations 4, 1, 9 sum to 14, and the SD is √(14/2) ≈ 2.646.
               If _columnCount > 1 Then
                  If _currentSubgroup > 0 Then _sortIndices(_currentSubgroup) += 1
                  ' _elementCount skips the first present reading, so SsTotalCount and _scatterYs
                  ' grow by one less than the reading count, which is the row's degrees of
                  ' freedom.
                  _elementCount = 0
                  _xbarPoints(_currentIndex).SD = 0.0
                  For _rawDataIndex = 1 To _chartParams.NumVars
                     If _flagArray(_rawDataIndex) = False Then
                        _rulerSpacing = _blockForces(_rawDataIndex) - _offsetValue
                        _rulerSpacing = _rulerSpacing * _rulerSpacing
                        _xbarPoints(_currentIndex).SSTotal += _rulerSpacing
                        If _currentSubgroup > 0 Then _scatterXs(_currentSubgroup) += _rulerSpacing
                        _xbarPoints(_currentIndex).SD += _rulerSpacing
                        If _elementCount = 1 Then
                           _xbarPoints(_currentIndex).SsTotalCount += 1
                           If _currentSubgroup > 0 Then _scatterYs(_currentSubgroup) += 1.0#
                        End If
                        _elementCount = 1
                     End If
                  Next
                  ' A row whose readings are all equal has SD 0. It adds its degrees of freedom
                  ' to _scatterWeights and nothing to the pooled sums or _gridPositions, and it
                  ' is still counted in _sortIndices.
                  If _currentSubgroup > 0 Then _scatterWeights(_currentSubgroup) += (_columnCount - 1)
                  ' Dividing by n−1 gives the sample SD. Squaring it back times n−1 adds the same
                  ' sum of squares to _scatterZs, and _gridPositions sums SDs for the average SD.
                  If _xbarPoints(_currentIndex).SD > 0.0 Then
                     _xbarPoints(_currentIndex).SD = Math.Sqrt(_xbarPoints(_currentIndex).SD / (_columnCount - 1))
                     If _currentSubgroup > 0 Then _scatterZs(_currentSubgroup) += _xbarPoints(_currentIndex).SD * _xbarPoints(_currentIndex).SD * (_columnCount - 1)
                     Call MathHelper.WidenRange(_xbarPoints(_currentIndex).SD, _troughValue, _peakValue)
                     If _currentSubgroup > 0 Then _gridPositions(_currentSubgroup) += _xbarPoints(_currentIndex).SD
                  End If
               ElseIf _flagArray(1) = False AndAlso _currentSubgroup > 0 Then
                  _plotXValues(_currentSubgroup) += 1
                  _plotZValues(_currentSubgroup) += _blockForces(1)
                  _plotYValues(_currentSubgroup) += _blockForces(1) * _blockForces(1)
               End If
            End If
         Next i
      Else
         ' Record path: rows First to Last of the sheet. The point arrays are sized by Last, so
         ' obscount can never pass their bound.
         _blockLabels = New Object(_loadPatternCount) {}
         _chartParams.obscount = 0
         _xbarPoints = New ChartTypes.Xbartype(_chartParams.Last) {}
         _pointLabels = New String(_chartParams.Last) {}
         _columnNames = New String(_chartParams.Last) {}
         For _currentRow = _chartParams.First To _chartParams.Last
            If _currentRow Mod 1000 = 0 Then
               Call ProgressReporter.DoEvents()
               NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_currentRow))
            End If
            ' A row must pass both FilterEngine and IsRowIncluded before its record is read.
            If FilterEngine.IsRowAllowed(_currentRow) = True Then
               _isFiltered = IsRowIncluded(_currentRow)
               If _isFiltered = True Then
                  ' _primaryValues maps each reading position to a column number (VarNo) and a
                  ' missing flag. _blockLabels holds the record's field values by column number.
                  Call CellWriter.ReadRecord(_currentRow, _labelIndex, _primaryValues, _blockLabels, _envelopeCount)
                  ' Any label field that is set and missing is taken out of the count, so only
                  ' missing readings are weighed against NumVars.
                  If _envelopeCount <> 0 Then
                     If _chartParams.LabelVar > 0 Then
                        If _primaryValues(_blockStartIndex).IsMissing = True Then
                           _envelopeCount -= 1
                        End If
                     End If
                     If _chartParams.PointLabelVar > 0 Then
                        If _primaryValues(_blockEndIndex).IsMissing Then
                           _envelopeCount -= 1
                        End If
                     End If
                     If _chartParams.PointLabelUpperVar > 0 Then
                        If _primaryValues(_blockFinalIndex).IsMissing Then
                           _envelopeCount -= 1
                        End If
                     End If
                  End If
                  ' Everything from here to the end of the row repeats the subgroup path. The only
                  ' differences are that readings and labels come from _blockLabels by column
                  ' number and that missing flags come from _primaryValues.
                  If _envelopeCount < _chartParams.NumVars Then
                     _chartParams.obscount += 1
                     _currentIndex = _chartParams.obscount
                     _xbarPoints(_chartParams.obscount).Row = _currentRow
                     _xbarPoints(_chartParams.obscount).Segment = -1
                     For _rawDataIndex = 1 To _chartParams.CalcRows.NumSegments
                        If _chartParams.CalcRows.rFirst(_rawDataIndex) <= _currentRow Then
                           If _currentRow <= _chartParams.CalcRows.RLast(_rawDataIndex) Then
                              _xbarPoints(_chartParams.obscount).Segment = _rawDataIndex
                           Else
                              _xbarPoints(_chartParams.obscount).Segment = -_rawDataIndex
                           End If
                        End If
                     Next
                     _currentSubgroup = _xbarPoints(_chartParams.obscount).Segment
                     _xbarPoints(_chartParams.obscount).Missing = _envelopeCount
                     If _chartParams.LabelVar > 0 Then
                        ' Label fields are looked up by their own column numbers, not by offsets
                        ' past the readings.
                        _sectionName = CStr(_blockLabels(_chartParams.LabelVar))
                        If _sectionName > "" Then
                           _pointLabels(_chartParams.obscount) = _sectionName
                        Else
                           _pointLabels(_chartParams.obscount) = Format(_currentRow)
                        End If
                     Else
                        _pointLabels(_chartParams.obscount) = Format(_currentRow)
                     End If
                     If _chartParams.PointLabelVar > 0 Then
                        _sectionName = CStr(_blockLabels(_chartParams.PointLabelVar))
                        If _sectionName > "" Then
                           _columnNames(_chartParams.obscount) = _sectionName
                        Else
                           _columnNames(_chartParams.obscount) = StringTable.GetString(571061)
                        End If
                     Else
                        _columnNames(_chartParams.obscount) = StringTable.GetString(571061)
                     End If
                     If _chartParams.PointLabelUpperVar > 0 Then
                        _sectionName = CStr(_blockLabels(_chartParams.PointLabelUpperVar))
                        If _sectionName > "" Then
                           _columnNames(_chartParams.obscount) = _columnNames(_chartParams.obscount) & StringTable.GetString(571050) & _sectionName
                        Else
                           _columnNames(_chartParams.obscount) = _columnNames(_chartParams.obscount) & StringTable.GetString(987218)
                        End If
                     Else
                        _columnNames(_chartParams.obscount) = _columnNames(_chartParams.obscount) & StringTable.GetString(987218)
                     End If
                     _columnCount = 0
                     _offsetValue = 0.0#
                     _blockSigma = 1.7E+308
                     _blockMean = -1.7E+308
                     ReDim Preserve _xbarPoints(_currentIndex).RawData(_chartParams.NumVars)
                     For _rawDataIndex = 1 To _chartParams.NumVars
                        If _primaryValues(_rawDataIndex).IsMissing = False Then
                           ' The reading position is turned into its column number before the
                           ' field value is looked up.
                           _minValue = CDbl(_blockLabels(_primaryValues(_rawDataIndex).VarNo))
                           _blockForces(_rawDataIndex) = _minValue
                           MathHelper.WidenRange(_minValue, _endStation, _startStation)
                           MathHelper.WidenRange(_minValue, _blockSigma, _blockMean)
                           _offsetValue += _blockForces(_rawDataIndex)
                           _columnCount += 1
                           _xbarPoints(_currentIndex).RawData(_columnCount) = _minValue
                        End If
                     Next
                     _xbarPoints(_currentIndex).NumRawData = _columnCount
                     ReDim Preserve _xbarPoints(_currentIndex).RawData(_columnCount)
                     _xbarPoints(_currentIndex).Range = _blockMean - _blockSigma
                     If _currentSubgroup > 0 Then
                        _chartParams.Count(_currentSubgroup) += 1
                        _cellTypes(_currentSubgroup) += _columnCount
                        _fixedMeanValues(_currentSubgroup, 1) += _offsetValue
                        _weights(_currentSubgroup) += _xbarPoints(_currentIndex).Range
                     End If
                     _xbarPoints(_currentIndex).Count = _columnCount
                     _offsetValue /= _columnCount
                     _xbarPoints(_currentIndex).xbar = _offsetValue
                     If _chartParams.ShowMA = 1 Then
                        _xbarPoints(_currentIndex).Ewmaxbar = -1.7E+308
                        _xbarPoints(_currentIndex).ExLimits.Upper = -1.7E+308
                        _xbarPoints(_currentIndex).ExLimits.Lower = -1.7E+308
                     End If
                     If _chartParams.ShowEwmaXbar = 1 Then
                        _xbarPoints(_currentIndex).Ewmaxbar = -1.7E+308
                        _xbarPoints(_currentIndex).ExLimits.Upper = -1.7E+308
                        _xbarPoints(_currentIndex).ExLimits.Lower = -1.7E+308
                     End If
                     If _chartParams.ShowEwmaR = 1 Then
                        _xbarPoints(_currentIndex).EwmaRbar = -1.7E+308
                        _xbarPoints(_currentIndex).ErLimits.Upper = -1.7E+308
                        _xbarPoints(_currentIndex).ErLimits.Lower = -1.7E+308
                     End If
                     Call MathHelper.WidenRange(_xbarPoints(_currentIndex).Range, _minLower, _maxUpper)
                     Call MathHelper.WidenRange(_xbarPoints(_currentIndex).xbar, _angleValue, _ratioValue)
                     If _columnCount > 0 And _currentSubgroup > 0 Then
                        If _columnCount < _chartParams.mincount(_currentSubgroup) Then _chartParams.mincount(_currentSubgroup) = _columnCount
                     End If
                     If _columnCount > _chartParams.MaxCount Then _chartParams.MaxCount = _columnCount
                     If _currentSubgroup > 0 AndAlso _columnCount > _scatterGroups(_currentSubgroup) Then _scatterGroups(_currentSubgroup) = _columnCount
                     If _currentSubgroup > 0 Then _rankIndices(_currentSubgroup) += 1
                     If _columnCount > 1 Then
                        If _currentSubgroup > 0 Then _sortIndices(_currentSubgroup) += 1
                        _elementCount = 0
                        _xbarPoints(_currentIndex).SD = 0.0
                        For _rawDataIndex = 1 To _chartParams.NumVars
                           If _primaryValues(_rawDataIndex).IsMissing = False Then
                              _rulerSpacing = _blockForces(_rawDataIndex) - _offsetValue
                              _rulerSpacing = _rulerSpacing * _rulerSpacing
                              _xbarPoints(_currentIndex).SSTotal += _rulerSpacing
                              If _currentSubgroup > 0 Then _scatterXs(_currentSubgroup) += _rulerSpacing
                              _xbarPoints(_currentIndex).SD += _rulerSpacing
                              If _elementCount = 1 Then
                                 _xbarPoints(_currentIndex).SsTotalCount += 1
                                 If _currentSubgroup > 0 Then _scatterYs(_currentSubgroup) += 1.0#
                              End If
                              _elementCount = 1
                           End If
                        Next
                        If _currentSubgroup > 0 Then _scatterWeights(_currentSubgroup) += (_columnCount - 1)
                        If _xbarPoints(_currentIndex).SD > 0.0 Then
                           _xbarPoints(_currentIndex).SD = Math.Sqrt(_xbarPoints(_currentIndex).SD / (_columnCount - 1))
                           If _currentSubgroup > 0 Then _scatterZs(_currentSubgroup) += _xbarPoints(_currentIndex).SD * _xbarPoints(_currentIndex).SD * (_columnCount - 1)
                           Call MathHelper.WidenRange(_xbarPoints(_currentIndex).SD, _troughValue, _peakValue)
                           If _currentSubgroup > 0 Then _gridPositions(_currentSubgroup) += _xbarPoints(_currentIndex).SD
                        End If
                     ElseIf _primaryValues(1).IsMissing = False AndAlso _currentSubgroup > 0 Then
                        _plotXValues(_currentSubgroup) += 1
                        _plotZValues(_currentSubgroup) += _blockForces(1)
                        _plotYValues(_currentSubgroup) += _blockForces(1) * _blockForces(1)
                     End If
                  End If
               End If
            End If
         Next
      End If
#Region "Missing segments"
      ' For each segment, the smallest and largest kept row are recorded. Absolute segment numbers
      ' are used, so rows past a segment's end count toward it. A segment with no rows keeps Last
      ' and 0.
      If _sectionListEnd <> 0 Then
         _restraintCodes = New Integer(_segmentCount2) {} ' Smallest Row
         For _currentSubgroup = 1 To _segmentCount2
            _restraintCodes(_currentSubgroup) = _chartParams.Last
         Next
         _supportNodes = New Integer(_segmentCount2) {}
         For _currentIndex = 1 To _chartParams.obscount
            _currentSubgroup = Math.Abs(_xbarPoints(_currentIndex).Segment)
            If _currentSubgroup > 0 Then
               _currentRow = _xbarPoints(_currentIndex).Row
               If _currentRow > _supportNodes(_currentSubgroup) Then _supportNodes(_currentSubgroup) = _currentRow
               If _currentRow < _restraintCodes(_currentSubgroup) Then _restraintCodes(_currentSubgroup) = _currentRow
            End If
         Next

      End If
#End Region ' Missing segments
      Call ProgressReporter.DoEvents()
      ' Stops with caption 117 when no row was kept or no kept row had a reading. Otherwise
      ' _xbarPoints is trimmed to the kept rows.
      If _chartParams.MaxCount <= 0 Or _chartParams.obscount < 1 Then _errorMessage = _captions(117) : Exit Sub
      ReDim Preserve _xbarPoints(_chartParams.obscount)
      ' Second pass: per segment, the row sums become centre lines and sigma columns 0 to 3.
      For _currentSubgroup = 1 To _segmentCount2
         ' The d2, d3, c4 and F1 factors depend only on MaxCount, so each pass gets the same
         ' values. For individual values a span of 2 is used, since moving ranges compare two
         ' points.
         If _chartParams.MaxCount > 1 Then
            _combinedEstimate = NormalDistribution.GetD2(_chartParams.MaxCount, _lowerBoundBuffer)
            _d3Factor = NormalDistribution.GetD3(_chartParams.MaxCount, _loadVector)
            _countScale = NormalDistribution.GetC4(_chartParams.MaxCount)
            _chartParams.f1mc = NormalDistribution.GetF1(_chartParams.MaxCount, _countScale)
         Else
            _combinedEstimate = NormalDistribution.GetD2(2, _lowerBoundBuffer)
            _d3Factor = NormalDistribution.GetD3(2, _loadVector)
            _countScale = NormalDistribution.GetC4(2.0#)
            _chartParams.f1mc = NormalDistribution.GetF1(2, _countScale)
         End If
         ' Pooled values need more than one degree of freedom in the segment. _scatterValues is
         ' sum of squares over degrees of freedom, and _strainTable(seg, 1) is
         ' √(_scatterZs/_scatterWeights). Rows with SD 4,5,9 and 2,4 give √(16/3) ≈ 2.31.
         If _scatterYs(_currentSubgroup) > 1.0# Then
            _scatterValues(_currentSubgroup) = _scatterXs(_currentSubgroup) / _scatterYs(_currentSubgroup)
            If _bayCount = 1 AndAlso _scatterWeights(_currentSubgroup) > 0 Then
               _strainTable(_currentSubgroup, 1) = Math.Sqrt(_scatterZs(_currentSubgroup) / _scatterWeights(_currentSubgroup))
            End If
         Else
            ' Column 1 is zeroed here for segments with one degree of freedom or less. In the
            ' individuals case it is filled again further down in the same pass.
            _scatterValues(_currentSubgroup) = 0.0
            _strainTable(_currentSubgroup, 1) = 0.0
         End If
         ' With at most one reading per row, the range chart is turned off and each point's Range
         ' is replaced by its moving range.
         If _chartParams.MaxCount = 1 Then
            _chartParams.RangeChart = 0
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(133))
            _iterationCount = 0
            _scaleFactor = 0.0
            _plotMaxX = -1.7E+308
            ' The moving range runs over all points in order, ignoring segment changes, and is
            ' rebuilt the same way on each segment pass. Means 5, 8, 6 give ranges of sentinel, 3
            ' and 2, and an average of 2.5.
            For _currentIndex = 1 To _chartParams.obscount
               If _currentIndex Mod 1000 = 0 Then
                  Call ProgressReporter.DoEvents()
                  NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_currentIndex))
               End If
               _levelValue = _xbarPoints(_currentIndex).xbar
               ' The first point, and any point whose own or previous mean is the sentinel, gets
               ' the sentinel range and is left out of the average.
               If Not (_plotMaxX = -1.7E+308) And Not (_levelValue = -1.7E+308) Then
                  _iterationCount += 1
                  _xbarPoints(_currentIndex).Range = Math.Abs(_plotMaxX - _levelValue)
                  Call MathHelper.WidenRange(_xbarPoints(_currentIndex).Range, _minLower, _maxUpper)
                  _scaleFactor += _xbarPoints(_currentIndex).Range
               Else
                  _xbarPoints(_currentIndex).Range = -1.7E+308
               End If
               ' Only a real mean becomes the previous value, so a sentinel point does not break
               ' the chain.
               If _levelValue <> -1.7E+308 Then
                  _plotMaxX = _levelValue
               End If
            Next
            Call ProgressReporter.DoEvents()
            ' _capacityRatio is the average moving range, or 0 when there was none.
            If _iterationCount > 0 Then
               _capacityRatio = _scaleFactor / _iterationCount
            Else
               _capacityRatio = 0.0
            End If
         End If
         ' The grand mean divides the raw reading total by the number of readings. This has to
         ' happen before _fixedMeanValues(seg, 1) is overwritten by the copy step below.
         If _cellTypes(_currentSubgroup) > 0 Then
            _influenceMatrix(_currentSubgroup, 1) = _fixedMeanValues(_currentSubgroup, 1) / _cellTypes(_currentSubgroup)
            _influenceMatrix(_currentSubgroup, 2) = _influenceMatrix(_currentSubgroup, 1)
            _influenceMatrix(_currentSubgroup, 3) = _influenceMatrix(_currentSubgroup, 1)
         End If
         If _chartParams.Count(_currentSubgroup) > 0 Then
            ' For subgroups, columns 1–3 of _massMatrix hold the average range and columns 2–3 of
            ' _gridDeltas the average SD, both divided by the number of rows. _gridDeltas(seg, 1)
            ' takes the pooled SD.
            If _chartParams.MaxCount > 1 Then
               _massMatrix(_currentSubgroup, 2) = _weights(_currentSubgroup) / _chartParams.Count(_currentSubgroup)
               _massMatrix(_currentSubgroup, 3) = _massMatrix(_currentSubgroup, 2)
               _massMatrix(_currentSubgroup, 1) = _massMatrix(_currentSubgroup, 2)
               _gridDeltas(_currentSubgroup, 3) = _gridPositions(_currentSubgroup) / _chartParams.Count(_currentSubgroup)
               _gridDeltas(_currentSubgroup, 2) = _gridDeltas(_currentSubgroup, 3)
               _gridDeltas(_currentSubgroup, 1) = _strainTable(_currentSubgroup, 1)
            Else
               ' For individuals, the average moving range stands for every range column, and the
               ' SD-based columns are zero.
               _massMatrix(_currentSubgroup, 2) = _capacityRatio
               _massMatrix(_currentSubgroup, 3) = _capacityRatio
               _massMatrix(_currentSubgroup, 1) = _capacityRatio
               _gridDeltas(_currentSubgroup, 3) = 0.0
               _gridDeltas(_currentSubgroup, 2) = 0.0
               ' Sample SD of the segment's individual values: values 2, 4, 6 give a mean of 4 and
               ' a sum of squares of 56, so (56 − 16·3)/2 = 4 and the SD is 2.
               If _plotXValues(_currentSubgroup) > 1 Then
                  _plotZValues(_currentSubgroup) = _plotZValues(_currentSubgroup) / _plotXValues(_currentSubgroup)
                  _gridDeltas(_currentSubgroup, 1) = (_plotYValues(_currentSubgroup) - (_plotZValues(_currentSubgroup) * _plotZValues(_currentSubgroup) * _plotXValues(_currentSubgroup))) / (_plotXValues(_currentSubgroup) - 1.0)
                  ' Rounding can make the difference slightly negative, so it is clamped before
                  ' the square root.
                  If _gridDeltas(_currentSubgroup, 1) < 0.0 Then _gridDeltas(_currentSubgroup, 1) = 0.0
                  _gridDeltas(_currentSubgroup, 1) = Math.Sqrt(_gridDeltas(_currentSubgroup, 1))
                  ' Column 1 sigma is that SD divided by c4 for the segment's own count of
                  ' individual values.
                  _momentX = NormalDistribution.GetC4(_plotXValues(_currentSubgroup))
                  _strainTable(_currentSubgroup, 1) = _gridDeltas(_currentSubgroup, 1) / _momentX
               End If
            End If
         End If
         ' _chartKind picks the sigma column used after the loop: 2 is range-based, 3 SD-based, 1
         ' pooled and 0 the known sigma. Any other _displayMode leaves it as it was.
         Select Case _displayMode
            Case 0
               If _chartParams.RangeChart = 0 Then
                  _chartKind = 2
               Else
                  _chartKind = 3
               End If
            Case 1
               _chartKind = 1
            Case 2, 3
               _chartKind = 0
         End Select
         ' _axialLoad is c4, _baselineEstimate is d2, and d3mc is saved for later limit steps.
         _axialLoad = _countScale
         _chartParams.d3mc = _d3Factor
         _baselineEstimate = _combinedEstimate
         If _bayCount = 1 Then
            ' Column 0 sigma is 0 when there are no load cases, FixedSigma when StageType is 0,
            ' and otherwise the per-segment _storyHeights entry, with the entry at _jointCount
            ' used past the end.
            If _loadCaseCount = 0 Then
               _strainTable(_currentSubgroup, 0) = 0.0#
            ElseIf _chartParams.StageType = 0 Then
               _strainTable(_currentSubgroup, 0) = _chartParams.FixedSigma
            Else
               If _currentSubgroup <= _jointCount Then
                  _strainTable(_currentSubgroup, 0) = _storyHeights(_currentSubgroup)
               Else
                  _strainTable(_currentSubgroup, 0) = _storyHeights(_jointCount)
               End If
            End If
         End If
         ' Column 0 is the known-sigma case: the expected range is sigma times d2. The expected SD
         ' is sigma itself when _groupCount is 1, and sigma times c4 otherwise.
         _massMatrix(_currentSubgroup, 0) = _strainTable(_currentSubgroup, 0) * _baselineEstimate
         If _groupCount = 1 Then
            _gridDeltas(_currentSubgroup, 0) = _strainTable(_currentSubgroup, 0)
         Else
            _gridDeltas(_currentSubgroup, 0) = _strainTable(_currentSubgroup, 0) * _axialLoad
         End If
         ' Column 0 of the centre line is 0 when no fixed mean is set, otherwise fixedxbar or the
         ' per-segment _bayWidths entry, with the _storyCount entry used past the end.
         If _bayCount = 1 Then
            If _chartParams.FixedMeanInt = 0 Then
               _influenceMatrix(_currentSubgroup, 0) = 0.0#
            ElseIf _chartParams.StageType = 0 Then
               _influenceMatrix(_currentSubgroup, 0) = _chartParams.fixedxbar
            Else
               If _currentSubgroup <= _storyCount Then
                  _influenceMatrix(_currentSubgroup, 0) = _bayWidths(_currentSubgroup)
               Else
                  _influenceMatrix(_currentSubgroup, 0) = _bayWidths(_storyCount)
               End If
            End If
         End If
         Call ProgressReporter.DoEvents()
         ' Column 0 of each working table is copied to its twin before the derived columns are
         ' filled.
         _auxiliaryValues(_currentSubgroup, 0) = _strainTable(_currentSubgroup, 0)
         _centerMatrix(_currentSubgroup, 0) = _massMatrix(_currentSubgroup, 0)
         _altCenterMatrix(_currentSubgroup, 0) = _gridDeltas(_currentSubgroup, 0)
         _fixedMeanValues(_currentSubgroup, 0) = _influenceMatrix(_currentSubgroup, 0)
         ' Sigma from the average range is Rbar/d2 (column 2), and from the average SD it is
         ' sbar/c4 (column 3).
         _strainTable(_currentSubgroup, 2) = _massMatrix(_currentSubgroup, 2) / _baselineEstimate
         _strainTable(_currentSubgroup, 3) = _gridDeltas(_currentSubgroup, 3) / _axialLoad
         ' For subgroups, column 1 becomes the pooled SD. For individuals it keeps the
         ' c4-corrected value set above.
         If _chartParams.MaxCount > 1 Then _strainTable(_currentSubgroup, 1) = _gridDeltas(_currentSubgroup, 1)
         ' Columns 1–3 are copied to the twin tables. This replaces the raw reading total in
         ' _fixedMeanValues(seg, 1) with the grand mean.
         For _rawDataIndex = 1 To 3
            _auxiliaryValues(_currentSubgroup, _rawDataIndex) = _strainTable(_currentSubgroup, _rawDataIndex)
            _altCenterMatrix(_currentSubgroup, _rawDataIndex) = _gridDeltas(_currentSubgroup, _rawDataIndex)
            _fixedMeanValues(_currentSubgroup, _rawDataIndex) = _influenceMatrix(_currentSubgroup, _rawDataIndex)
            _centerMatrix(_currentSubgroup, _rawDataIndex) = _massMatrix(_currentSubgroup, _rawDataIndex)
         Next
      Next
      ' Column 0 of _strainTable now becomes the sigma picked by _chartKind, and the centre line
      ' becomes the fixed mean or, when none is set, the computed grand mean.
      If _bayCount = 1 Then
         For _currentSubgroup = 1 To _segmentCount2
            _strainTable(_currentSubgroup, 0) = _auxiliaryValues(_currentSubgroup, _chartKind)
            If _chartParams.FixedMeanInt = 0 Then
               _influenceMatrix(_currentSubgroup, 0) = _fixedMeanValues(_currentSubgroup, 1)
            Else
               _influenceMatrix(_currentSubgroup, 0) = _fixedMeanValues(_currentSubgroup, 0)
            End If
         Next
      End If
      ' Builds _blockText from the point indexes where the signed segment changes. Segments 1, 1,
      ' 2, 2, 2 give stop 2. With one segment, the text is cleared instead.
      If _bayCount = 2 Then
         If _segmentCount2 > 1 Then
            Dim CurSegment As Integer
            CurSegment = _xbarPoints(1).Segment
            For i = 1 To _chartParams.obscount
               If _xbarPoints(i).Segment <> CurSegment Then
                  Dim stop_ As Integer
                  stop_ = i - 1
                  _blockText = _blockText & StringTable.GetString(50054) & stop_.ToString & StringTable.GetString(920824)
                  CurSegment = _xbarPoints(i).Segment
               End If
            Next i
         Else
            _blockText = ""
         End If
      End If

      ' The MA and EWMA min/max trackers restart at opposite extremes for the limit steps that
      ' follow.
      _chartParams.MAmin = 1.7E+308
      _chartParams.MAmax = -1.7E+308
      _chartParams.xewmamin = 1.7E+308
      _chartParams.xewmamax = -1.7E+308
      _chartParams.REWMAmin = 1.7E+308
      _chartParams.REWMAmax = -1.7E+308
      _rulerIndex = 1
      ' ChartType is set to 1 for the sigma-band step and its run check, and then to 0 before the
      ' chart-limit step and the second run check.
      _chartParams.ChartType = 1
      ComputeSigmaBands()
      ProcessRuns()
      _chartParams.ChartType = 0
      ComputeChartLimits()
      ProcessRuns()
      ComputeControlLimits()
      RunAnalysis()
      ComputeCusum()
   End Sub

End Class
End Namespace
