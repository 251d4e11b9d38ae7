' Turns the selected worksheet rows into per-subgroup statistics and per-segment summaries for a
' control chart, then passes them to the limit calculations. BuildChartData first sets the row
' span from CalcRows and ChartRows and sizes every per-segment array by CalcRows.NumSegments. It
' then reads records either from the subgroup grid (InputType 0) or row by row through the
' filters, and stores each kept record in Subgroups with its mean, range and SD. The per-segment
' sums gathered while reading become averages and pooled values in columns 0 to 3 of CenterMatrix,
' MeanMatrix, ScaleMatrix and MeanStdMatrix. All state lives in instance fields, and _buildPass 1
' must run before _buildPass 2, which reuses what pass 1 left in _sectionGridB and _transformA.
Namespace Reporting
Partial Friend NotInheritable Class ChartLimitCalculator

    ''' <summary>
    ''' Failure shows only through _errorMessage. An empty row span returns before any array is
    ''' allocated. A read that keeps no usable subgroup returns before Subgroups is trimmed and
    ''' before any limits are computed. Callers must check _errorMessage before using the results.
    ''' </summary>
    Private Sub BuildChartData()
        ' Both row sets are set up against the same RowStop before their First and Last are read
        ' below.
        Call ControlChartRules.SetRowRange(Parameters.RowStop, Parameters.CalcRows)
        Call ControlChartRules.SetRowRange(Parameters.RowStop, Parameters.ChartRows)
        ' First and Last become the union of both spans. Example: CalcRows 10 to 50 and ChartRows
        ' 1 to 40 give First 1 and Last 50, which is exactly the span the record branch reads.
        Parameters.First = Parameters.CalcRows.First
        Parameters.Last = Parameters.CalcRows.Last

        'obtain beginning and ending rows for chart data
        If Parameters.ChartRows.Last > Parameters.Last Then Parameters.Last = Parameters.ChartRows.Last
        If Parameters.ChartRows.First < Parameters.First Then Parameters.First = Parameters.ChartRows.First
        ' A span of one row or less is rejected, with the message text taken from _labels.
        If Parameters.Last <= Parameters.First Then
            _errorMessage = _labels(116)
            Return
        End If

        ' For grid input the subgroups are built first. NumVars is set to SubgroupSize so the
        ' value loops below walk exactly the columns of one subgroup.
        If Parameters.InputType = 0 Then
            Call ComputeSubgroups()
            Call BuildSubgroupGrid()
            Parameters.NumVars = Parameters.SubgroupSize
        End If

        'init variables, arrays, object, ...
        SubgroupCount = Parameters.CalcRows.NumSegments
        ReDim _residuals(SubgroupCount), _rawData(SubgroupCount), _smoothedData(SubgroupCount)
        ReDim _rankOrder(SubgroupCount), _coefficients(SubgroupCount)
        ' The two-dimensional matrices use columns 0 to 3. Column 0 holds entered or chosen
        ' values, columns 1 to 3 hold values computed from the data, and Column later picks one of
        ' them.
        ReDim CenterMatrix(SubgroupCount, 3), _matrixB(SubgroupCount, 3), _matrixC(SubgroupCount, 3)
        ReDim _tickValues(SubgroupCount), MeanMatrix(SubgroupCount, 3), _offsetGrid(SubgroupCount, 3)
        ReDim _rotationGrid(SubgroupCount, 3), ScaleMatrix(SubgroupCount, 3), _sectionGridC(SubgroupCount, 3)
        ReDim _pooledVariance(SubgroupCount), _pooledSquareSum(SubgroupCount), _pooledDf(SubgroupCount)
        ' _sectionGridB and _transformA are allocated only on pass 1. On pass 2 they keep what
        ' pass 1 stored, including the chosen scale and mean in column 0.
        If _buildPass = 1 Then
            ReDim _sectionGridB(SubgroupCount, 3), _transformA(SubgroupCount, 3)
        End If
        ReDim _pooledSdDf(SubgroupCount), _pooledSdSquareSum(SubgroupCount)
        ReDim MeanStdMatrix(SubgroupCount, 3), _transformC(SubgroupCount, 3)
        ' _extraValuesB holds the current record's values by variable position, so it is sized by
        ' NumVars. For grid input NumVars was just set to SubgroupSize.
        ReDim _optionValues(SubgroupCount), _optionOffsets(SubgroupCount), _extraValuesB(Parameters.NumVars)

        ' Of the Parameters arrays, this method fills only mincount, Count and the per-segment
        ' values. The Cp/Cpk, bin, frequency and limit arrays are only sized and zeroed here.
        ReDim Parameters.mincount(SubgroupCount)
        ReDim Parameters.XCenter(SubgroupCount), Parameters.XSigma(SubgroupCount)
        ReDim Parameters.arbar(SubgroupCount), Parameters.axbar(SubgroupCount)
        ReDim Parameters.brbar(SubgroupCount), Parameters.bxbar(SubgroupCount)
        ReDim Parameters.rcenter(SubgroupCount), Parameters.rsigma(SubgroupCount)
        ReDim Parameters.Mean(SubgroupCount), Parameters.Sigma(SubgroupCount)
        ReDim Parameters.capcount(SubgroupCount)
        '---Cp, Cpk Arrays
        ReDim Parameters.cl3Lower(SubgroupCount), Parameters.cl3upper(SubgroupCount), Parameters.cl4lower(SubgroupCount), Parameters.cl4upper(SubgroupCount)
        ReDim Parameters.PrcntUs(SubgroupCount), Parameters.PrcntLs(SubgroupCount)

        ReDim Parameters.bin(SubgroupCount, 7)
        ReDim Parameters.bincount(SubgroupCount, 7)
        ReDim Parameters.cpk1(SubgroupCount), Parameters.cpk2(SubgroupCount), Parameters.cpk(SubgroupCount), Parameters.CP(SubgroupCount), Parameters.ztarget(SubgroupCount)
        ReDim Parameters.zlower(SubgroupCount), Parameters.zupper(SubgroupCount)
        ReDim Parameters.cpLower(SubgroupCount), Parameters.cpUpper(SubgroupCount)
        ReDim Parameters.cpkLower(SubgroupCount), Parameters.cpkUpper(SubgroupCount)

        ReDim Parameters.Freq(SubgroupCount, 10)

        ReDim Parameters.xbarLow(SubgroupCount), Parameters.xbarUp(SubgroupCount)
        ReDim Parameters.sbarLow(SubgroupCount), Parameters.sbarUp(SubgroupCount)
        ReDim Parameters.rbarLow(SubgroupCount), Parameters.rbarUp(SubgroupCount)

        ReDim Parameters.Count(SubgroupCount)
        ReDim _largestSubgroupSize(SubgroupCount)

        ReDim _groupSizes(SubgroupCount), _groupOffsets(SubgroupCount)

        ' _transformVector gets a fixed 1000 slots, whatever the data size.
        _columnsPerPage = 1000
        _segmentCount = 0
        ReDim _transformVector(_columnsPerPage)
        '---set min/max Ts, etc. to large/small values
        MinLowerRange = 1.7E+308
        MaxUpperRange = -1.7E+308
        _plotMin = MinLowerRange
        _plotMax = MaxUpperRange
        _skewAngle = 1.7E+308
        _rotationAngle = -1.7E+308

        ' prevSegment, k and endRow serve only the pass-2 segment note at the end; i drives the
        ' grid loop.
        Dim prevSegment, k, endRow, i As Integer
        ' mincount starts at NumVars and can only fall as smaller subgroups arrive. A segment that
        ' receives no subgroup keeps NumVars.
        For Row = 1 To SubgroupCount
            Parameters.mincount(Row) = Parameters.NumVars
        Next
        Parameters.MaxCount = 0
        ' _intercept and _slope go to WidenRange with every present value, in the same low/high
        ' order as _transformLimit and _transformStep, whose difference becomes the subgroup
        ' range. So they end as the lowest and highest value over all kept records.
        _slope = -1.7E+308
        _intercept = 1.7E+308

        With _panel
            Call NoteWriter.AppendText(.RichTextBox_Notes, _labels(34))
        End With

        ' Grid input reads records 1 to _qcLevel. Subgroups, _headerNames and _footerNames get one
        ' slot per record and are trimmed after reading.
        If Parameters.InputType = 0 Then
            ReDim _transformExtras(Parameters.SubgroupSize)
            Parameters.obscount = 0
            ReDim Subgroups(_qcLevel), _headerNames(_qcLevel), _footerNames(_qcLevel)

            '---Read data into matrix
            For i = 1 To _qcLevel
                ' Reallocating _flagArray for each record clears the flags left by the previous
                ' record.
                ReDim _flagArray(Parameters.SubgroupSize)
                ' Every 1000th record calls DoEvents and writes the count to the notes, so
                ' progress shows on long sheets.
                If i Mod 1000 = 0 Then
                    Call ProgressReporter.DoEvents()
                    With _panel
                        Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(987197) & CStr(i))
                    End With
                End If
                ' ReadGridRecord fills _gridValues, _flagArray, _transformExtras and _firstRow.
                ' _firstRow is stored as the subgroup's Missing count, and a record is kept only
                ' while it stays below SubgroupSize.
                Call CellWriter.ReadGridRecord(i, Parameters.SubgroupSize, _gridValues, _flagArray, _transformExtras, _firstRow)
                ' A missing label entry lowers _firstRow by one, so a missing label does not count
                ' against the data values in the test that follows.
                If _firstRow <> 0 AndAlso Parameters.LabelVar > 0 AndAlso _valueEntries(_labelIndex).IsMissing Then
                    _firstRow = _firstRow - 1
                End If
                If _firstRow < Parameters.SubgroupSize Then
                    Parameters.obscount = Parameters.obscount + 1
                    SubgroupIndex = Parameters.obscount
                    Subgroups(Parameters.obscount).Row = i
                    Subgroups(Parameters.obscount).Segment = -1
                    ' Segments are checked in order, and a later match overrides an earlier one.
                    ' Segment ends as the last segment whose first row is at or before the record:
                    ' positive inside it, negative past its end, and -1 before every segment.
                    ' Example: with segments 5 to 10 and 21 to 30, record 3 gives -1, 15 gives -1,
                    ' 25 gives 2 and 35 gives -2.
                    For _seriesCount = 1 To Parameters.CalcRows.NumSegments
                        If Parameters.CalcRows.rFirst(_seriesCount) <= i Then
                            If i <= Parameters.CalcRows.RLast(_seriesCount) Then
                                Subgroups(Parameters.obscount).Segment = _seriesCount
                            Else
                                Subgroups(Parameters.obscount).Segment = -_seriesCount
                            End If
                        End If
                    Next
                    ' Only a positive Row adds to the per-segment sums below. Subgroups outside
                    ' every segment are still stored and still count toward MaxCount and the
                    ' overall extremes.
                    Row = Subgroups(Parameters.obscount).Segment
                    Subgroups(Parameters.obscount).Missing = _firstRow
                    ' The header is the label text when a label variable is set and the text is
                    ' non-empty, otherwise the record number. Grid labels come from the two
                    ' columns just after the subgroup's values.
                    If Parameters.LabelVar > 0 Then
                        _title = CStr(_gridValues(i, Parameters.SubgroupSize + 1))
                        If _title > "" Then
                            _headerNames(Parameters.obscount) = _title
                        Else
                            _headerNames(Parameters.obscount) = Format(i)
                        End If
                    Else
                        _headerNames(Parameters.obscount) = Format(i)
                    End If
                    ' The footer is the point-label text, or an empty string when there is none.
                    If Parameters.PointLabelVar > 0 Then
                        _title = CStr(_gridValues(i, Parameters.SubgroupSize + 2))
                        If _title > "" Then
                            _footerNames(Parameters.obscount) = _title
                        Else
                            _footerNames(Parameters.obscount) = ""
                        End If
                    Else
                        _footerNames(Parameters.obscount) = ""
                    End If
                    ' Per-subgroup accumulators are reset. _subgroupMean holds a running total
                    ' until it is divided further down.
                    _subgroupValueCount = 0
                    _subgroupMean = 0
                    _transformLimit = 1.7E+308
                    _transformStep = -1.7E+308
                    ' RawData is first sized for every variable and filled compactly with present
                    ' values only, then shrunk to the present count. RawData(1) to RawData(count)
                    ' therefore hold the present values in variable order.
                    ReDim Preserve Subgroups(SubgroupIndex).RawData(Parameters.NumVars)
                    For _seriesCount = 1 To Parameters.NumVars
                        If Not _flagArray(_seriesCount) Then
                            _currentValue = CDbl(_transformExtras(_seriesCount))
                            _extraValuesB(_seriesCount) = _currentValue
                            'obtain min and max of y-axis variable(s)
                            Call MathHelper.WidenRange(_currentValue, _intercept, _slope)
                            Call MathHelper.WidenRange(_currentValue, _transformLimit, _transformStep)
                            _subgroupMean += _extraValuesB(_seriesCount)
                            _subgroupValueCount = _subgroupValueCount + 1
                            Subgroups(SubgroupIndex).RawData(_subgroupValueCount) = _currentValue
                        End If
                    Next
                    Subgroups(SubgroupIndex).NumRawData = _subgroupValueCount
                    ReDim Preserve Subgroups(SubgroupIndex).RawData(_subgroupValueCount)
                    '---Compute range of this subgroup and update arrays
                    Subgroups(SubgroupIndex).Range = _transformStep - _transformLimit
                    ' These sums are taken before _subgroupMean is divided. MeanStdMatrix(Row, 1)
                    ' collects the raw total of values and _rankOrder their count, and dividing
                    ' the two later gives the grand mean over values, not over subgroups. Example:
                    ' subgroups {1, 2, 3} and {4, 5} give 15 / 5 = 3.
                    If Row > 0 Then
                        Parameters.Count(Row) += 1
                        _rankOrder(Row) += _subgroupValueCount
                        MeanStdMatrix(Row, 1) += _subgroupMean
                        _coefficients(Row) += Subgroups(SubgroupIndex).Range
                    End If
                    Subgroups(SubgroupIndex).Count = _subgroupValueCount
                    '---Compute mean of this subgroup
                    _subgroupMean /= _subgroupValueCount
                    Subgroups(SubgroupIndex).xbar = _subgroupMean
                    ' Moving-average and EWMA fields start at the negative marker. ShowMA and
                    ' ShowEwmaXbar set the same fields.
                    If Parameters.ShowMA = 1 Then
                        Subgroups(SubgroupIndex).Ewmaxbar = -1.7E+308
                        Subgroups(SubgroupIndex).ExLimits.Upper = -1.7E+308
                        Subgroups(SubgroupIndex).ExLimits.Lower = -1.7E+308
                    End If
                    If Parameters.ShowEwmaXbar = 1 Then
                        Subgroups(SubgroupIndex).Ewmaxbar = -1.7E+308
                        Subgroups(SubgroupIndex).ExLimits.Upper = -1.7E+308
                        Subgroups(SubgroupIndex).ExLimits.Lower = -1.7E+308
                    End If
                    If Parameters.ShowEwmaR = 1 Then
                        Subgroups(SubgroupIndex).EwmaRbar = -1.7E+308
                        Subgroups(SubgroupIndex).ErLimits.Upper = -1.7E+308
                        Subgroups(SubgroupIndex).ErLimits.Lower = -1.7E+308
                    End If
                    ' The overall low and high of subgroup ranges and of subgroup means are
                    ' tracked across all kept records.
                    Call MathHelper.WidenRange(Subgroups(SubgroupIndex).Range, MinLowerRange, MaxUpperRange)
                    Call MathHelper.WidenRange(Subgroups(SubgroupIndex).xbar, _plotMin, _plotMax)
                    ' mincount and _largestSubgroupSize hold the smallest nonzero and the largest
                    ' subgroup size per segment. MaxCount is the largest size over all records, in
                    ' or out of segments. Example: sizes 5, 3 and 5 in one segment give mincount 3
                    ' and largest 5.
                    If _subgroupValueCount > 0 And Row > 0 Then
                        If _subgroupValueCount < Parameters.mincount(Row) Then
                            Parameters.mincount(Row) = _subgroupValueCount
                        End If
                    End If
                    If _subgroupValueCount > Parameters.MaxCount Then
                        Parameters.MaxCount = _subgroupValueCount
                    End If
                    If Row > 0 AndAlso _subgroupValueCount > _largestSubgroupSize(Row) Then
                        _largestSubgroupSize(Row) = _subgroupValueCount
                    End If
                    ' _optionOffsets counts the subgroups of each segment, and _optionValues
                    ' counts those with more than one value.
                    If Row > 0 Then
                        _optionOffsets(Row) = _optionOffsets(Row) + 1
                    End If
                    If _subgroupValueCount > 1 Then
                        If Row > 0 Then
                            _optionValues(Row) = _optionValues(Row) + 1
                        End If
                        ' The _pastFirstValue flag skips the first present value, so _pooledDf grows by
                        ' n - 1 per subgroup. _pooledSquareSum over _pooledDf is then the pooled variance.
                        ' Example: subgroups of 3 and 4 values add 2 + 3 = 5 degrees of freedom.
                        _pastFirstValue = 0
                        ' SD first collects the sum of squared deviations from the subgroup mean.
                        ' It becomes the sample SD only when that sum is positive. The same
                        ' squares also go into SSTotal and into the segment's _pooledSquareSum.
                        Subgroups(SubgroupIndex).SD = 0
                        For _seriesCount = 1 To Parameters.NumVars
                            If Not _flagArray(_seriesCount) Then
                                _deviation = (_extraValuesB(_seriesCount) - _subgroupMean)
                                _deviation = _deviation * _deviation
                                Subgroups(SubgroupIndex).SSTotal += _deviation
                                If Row > 0 Then
                                    _pooledSquareSum(Row) += _deviation
                                End If
                                Subgroups(SubgroupIndex).SD += _deviation
                                If _pastFirstValue = 1 Then
                                    Subgroups(SubgroupIndex).SsTotalCount += 1
                                    If Row > 0 Then
                                        _pooledDf(Row) += 1.0
                                    End If
                                End If
                                _pastFirstValue = 1
                            End If
                        Next
                        ' Only subgroups with spread reach the block below, but every subgroup adds
                        ' its degrees of freedom to _pooledSdDf, so the pooled SD at 480 counts
                        ' constant subgroups too.
                        If Row > 0 Then _pooledSdDf(Row) += _subgroupValueCount - 1
                        ' A constant subgroup keeps SD 0 and adds nothing to _pooledSdSquareSum,
                        ' _tickValues or the SD extremes. Example: values 2, 4, 6 have mean 4,
                        ' squared deviations 4 + 0 + 4 = 8, and SD = Sqrt(8 / 2) = 2.
                        If Subgroups(SubgroupIndex).SD > 0.0 Then
                            Subgroups(SubgroupIndex).SD = Math.Sqrt(Subgroups(SubgroupIndex).SD / (_subgroupValueCount - 1))
                            ' Multiplying SD squared by n - 1 restores the sum of squares, 8 in
                            ' the example above.
                            If Row > 0 Then _pooledSdSquareSum(Row) += Subgroups(SubgroupIndex).SD * Subgroups(SubgroupIndex).SD * (_subgroupValueCount - 1)
                            Call MathHelper.WidenRange(Subgroups(SubgroupIndex).SD, _skewAngle, _rotationAngle)
                            If Row > 0 Then
                                _tickValues(Row) += Subgroups(SubgroupIndex).SD
                            End If
                        End If
                    ElseIf Not _flagArray(1) Then
                        If Row > 0 Then
                            _rawData(Row) += 1.0
                            _residuals(Row) += _extraValuesB(1)
                            _smoothedData(Row) += _extraValuesB(1) * _extraValuesB(1)
                        End If
                    End If
                End If
            Next
        Else
            ' Record input reads rows First to Last one at a time, so Subgroups is sized by Last
            ' and trimmed after reading. _transformExtras is indexed by variable number, hence its
            ' size _largestVariableNumber.
            ReDim _transformExtras(_largestVariableNumber)
            Parameters.obscount = 0
            ReDim Subgroups(Parameters.Last), _headerNames(Parameters.Last), _footerNames(Parameters.Last)
            For _batchSize = Parameters.First To Parameters.Last
                If _batchSize Mod 1000 = 0 Then
                    Call ProgressReporter.DoEvents()
                    With _panel
                        Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_batchSize))
                    End With
                End If
                ' A row is read only when it passes both FilterEngine.IsRowAllowed and
                ' IsRowIncluded.
                If FilterEngine.IsRowAllowed(_batchSize) Then

                    _isEnabled = IsRowIncluded(_batchSize)

                    If _isEnabled Then
                        Call CellWriter.ReadRecord(_batchSize, _labelIndex, _valueEntries, _transformExtras, _firstRow)
                        ' A missing label entry and a missing point-label entry each lower
                        ' _firstRow by one. Only missing data variables then count against NumVars
                        ' in the test below.
                        If _firstRow <> 0 Then
                            If Parameters.LabelVar > 0 Then
                                If _valueEntries(_extraIndex).IsMissing Then
                                    _firstRow = _firstRow - 1
                                End If
                            End If
                            If Parameters.PointLabelVar > 0 Then
                                If _valueEntries(_extraSlot).IsMissing Then
                                    _firstRow = _firstRow - 1
                                End If
                            End If
                        End If

                        ' Each kept row goes through the same steps as a grid record. The
                        ' difference is that values, labels and missing flags come from
                        ' _valueEntries and _transformExtras.
                        If _firstRow < Parameters.NumVars Then
                            Parameters.obscount = Parameters.obscount + 1
                            SubgroupIndex = Parameters.obscount
                            Subgroups(Parameters.obscount).Row = _batchSize
                            Subgroups(Parameters.obscount).Segment = -1
                            For _seriesCount = 1 To Parameters.CalcRows.NumSegments
                                If Parameters.CalcRows.rFirst(_seriesCount) <= _batchSize Then
                                    If _batchSize <= Parameters.CalcRows.RLast(_seriesCount) Then
                                        Subgroups(Parameters.obscount).Segment = _seriesCount
                                    Else
                                        Subgroups(Parameters.obscount).Segment = -_seriesCount
                                    End If
                                End If
                            Next
                            Row = Subgroups(Parameters.obscount).Segment
                            Subgroups(Parameters.obscount).Missing = _firstRow

                            If Parameters.LabelVar > 0 Then
                                ' Labels are read by variable number from _transformExtras.
                                _title = CStr(_transformExtras(Parameters.LabelVar))
                                If _title > "" Then
                                    _headerNames(Parameters.obscount) = _title
                                Else
                                    _headerNames(Parameters.obscount) = Format(_batchSize)
                                End If
                            Else
                                _headerNames(Parameters.obscount) = Format(_batchSize)
                            End If

                            If Parameters.PointLabelVar > 0 Then
                                _title = CStr(_transformExtras(Parameters.PointLabelVar))
                                If _title > "" Then
                                    _footerNames(Parameters.obscount) = _title
                                Else
                                    _footerNames(Parameters.obscount) = ""
                                End If
                            Else
                                _footerNames(Parameters.obscount) = ""
                            End If

                            _subgroupValueCount = 0
                            _subgroupMean = 0
                            _transformLimit = 1.7E+308
                            _transformStep = -1.7E+308
                            ReDim Preserve Subgroups(SubgroupIndex).RawData(Parameters.NumVars)
                            For _seriesCount = 1 To Parameters.NumVars
                                If Not _valueEntries(_seriesCount).IsMissing Then
                                    ' VarNo maps the value position within the subgroup to its
                                    ' variable number in the record.
                                    _currentValue = CDbl(_transformExtras(_valueEntries(_seriesCount).VarNo))
                                    _extraValuesB(_seriesCount) = _currentValue

                                    'obtain min and max of y-axis variable(s)
                                    Call MathHelper.WidenRange(_currentValue, _intercept, _slope)
                                    Call MathHelper.WidenRange(_currentValue, _transformLimit, _transformStep)

                                    _subgroupMean += _extraValuesB(_seriesCount)
                                    _subgroupValueCount = _subgroupValueCount + 1
                                    Subgroups(SubgroupIndex).RawData(_subgroupValueCount) = _currentValue
                                End If
                            Next
                            Subgroups(SubgroupIndex).NumRawData = _subgroupValueCount
                            ReDim Preserve Subgroups(SubgroupIndex).RawData(_subgroupValueCount)
                            '---Compute range of this subgroup and update arrays
                            Subgroups(SubgroupIndex).Range = _transformStep - _transformLimit
                            If Row > 0 Then
                                Parameters.Count(Row) += 1
                                _rankOrder(Row) += _subgroupValueCount
                                MeanStdMatrix(Row, 1) += _subgroupMean
                                _coefficients(Row) += Subgroups(SubgroupIndex).Range
                            End If
                            Subgroups(SubgroupIndex).Count = _subgroupValueCount
                            '---Compute mean of this subgroup
                            _subgroupMean /= _subgroupValueCount
                            Subgroups(SubgroupIndex).xbar = _subgroupMean
                            If Parameters.ShowMA = 1 Then
                                Subgroups(SubgroupIndex).Ewmaxbar = -1.7E+308
                                Subgroups(SubgroupIndex).ExLimits.Upper = -1.7E+308
                                Subgroups(SubgroupIndex).ExLimits.Lower = -1.7E+308
                            End If
                            If Parameters.ShowEwmaXbar = 1 Then
                                Subgroups(SubgroupIndex).Ewmaxbar = -1.7E+308
                                Subgroups(SubgroupIndex).ExLimits.Upper = -1.7E+308
                                Subgroups(SubgroupIndex).ExLimits.Lower = -1.7E+308
                            End If
                            If Parameters.ShowEwmaR = 1 Then
                                Subgroups(SubgroupIndex).EwmaRbar = -1.7E+308
                                Subgroups(SubgroupIndex).ErLimits.Upper = -1.7E+308
                                Subgroups(SubgroupIndex).ErLimits.Lower = -1.7E+308
                            End If
                            Call MathHelper.WidenRange(Subgroups(SubgroupIndex).Range, MinLowerRange, MaxUpperRange)
                            Call MathHelper.WidenRange(Subgroups(SubgroupIndex).xbar, _plotMin, _plotMax)

                            If _subgroupValueCount > 0 And Row > 0 Then
                                If _subgroupValueCount < Parameters.mincount(Row) Then
                                    Parameters.mincount(Row) = _subgroupValueCount
                                End If
                            End If
                            If _subgroupValueCount > Parameters.MaxCount Then
                                Parameters.MaxCount = _subgroupValueCount
                            End If
                            If Row > 0 AndAlso _subgroupValueCount > _largestSubgroupSize(Row) Then
                                _largestSubgroupSize(Row) = _subgroupValueCount
                            End If
                            If Row > 0 Then
                                _optionOffsets(Row) = _optionOffsets(Row) + 1
                            End If
                            If _subgroupValueCount > 1 Then
                                If Row > 0 Then
                                    _optionValues(Row) = _optionValues(Row) + 1
                                End If
                                _pastFirstValue = 0
                                Subgroups(SubgroupIndex).SD = 0
                                For _seriesCount = 1 To Parameters.NumVars
                                    If Not _valueEntries(_seriesCount).IsMissing Then

                                        _deviation = (_extraValuesB(_seriesCount) - _subgroupMean)
                                        _deviation = _deviation * _deviation
                                        Subgroups(SubgroupIndex).SSTotal += _deviation
                                        If Row > 0 Then
                                            _pooledSquareSum(Row) += _deviation
                                        End If
                                        Subgroups(SubgroupIndex).SD += _deviation
                                        If _pastFirstValue = 1 Then
                                            Subgroups(SubgroupIndex).SsTotalCount += 1
                                            If Row > 0 Then
                                                _pooledDf(Row) += 1.0
                                            End If
                                        End If
                                        _pastFirstValue = 1
                                    End If
                                Next
                                If Row > 0 Then _pooledSdDf(Row) += _subgroupValueCount - 1
                                If Subgroups(SubgroupIndex).SD > 0.0 Then
                                    Subgroups(SubgroupIndex).SD = Math.Sqrt(Subgroups(SubgroupIndex).SD / (_subgroupValueCount - 1))
                                    If Row > 0 Then _pooledSdSquareSum(Row) += Subgroups(SubgroupIndex).SD * Subgroups(SubgroupIndex).SD * (_subgroupValueCount - 1)
                                    Call MathHelper.WidenRange(Subgroups(SubgroupIndex).SD, _skewAngle, _rotationAngle)
                                    If Row > 0 Then
                                        _tickValues(Row) += Subgroups(SubgroupIndex).SD
                                    End If
                                End If
                            ElseIf Not _valueEntries(1).IsMissing Then
                                ' The same individual-value sums as the grid branch, taken only
                                ' when the first value entry is present.
                                If Row > 0 Then
                                    _rawData(Row) += 1.0
                                    _residuals(Row) += _extraValuesB(1)
                                    _smoothedData(Row) += _extraValuesB(1) * _extraValuesB(1)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If

        ' Per segment, _hiddenIndices ends as the lowest and _highlightIndices as the highest
        ' record row among its subgroups. Math.Abs makes rows past a segment's end count for that
        ' segment, and -1 counts for segment 1. Example: rows 21, 24 and 30 in segment 2 give 21
        ' and 30.
        If _secondPassMarker <> 0 Then
            ReDim _hiddenIndices(SubgroupCount)

            For Row = 1 To SubgroupCount
                ' Starting at Last lets any record row lower the value. A segment with no subgroup
                ' keeps Last here, and its high entry keeps 0.
                _hiddenIndices(Row) = Parameters.Last
            Next

            ReDim _highlightIndices(SubgroupCount)
            For SubgroupIndex = 1 To Parameters.obscount
                Row = Math.Abs(Subgroups(SubgroupIndex).Segment)
                If Row > 0 Then
                    _batchSize = Subgroups(SubgroupIndex).Row
                    If _batchSize > _highlightIndices(Row) Then _highlightIndices(Row) = _batchSize
                    If _batchSize < _hiddenIndices(Row) Then _hiddenIndices(Row) = _batchSize
                End If
            Next

        End If

        Call ProgressReporter.DoEvents()

        ' If no subgroup was kept, or only empty ones, the method stops here with a message from
        ' _labels before any limits are computed.
        If Parameters.MaxCount <= 0 Or Parameters.obscount < 1 Then
            _errorMessage = _labels(117)
            Return
        End If

        '---Trim subgroup array
        ReDim Preserve Subgroups(Parameters.obscount)

        ' Per segment, the sums gathered above become averages and fill columns 0 to 3 of the
        ' result matrices.
        For Row = 1 To SubgroupCount

            ' The NormalDistribution factors depend only on MaxCount, so every segment gets the
            ' same ones. With single values they are taken for size 2, the size of the moving
            ' ranges built below.
            If Parameters.MaxCount > 1 Then
                RangeSigmaEstimate = NormalDistribution.RangeBiasFactor(Parameters.MaxCount, MinCountWeights)
                DistributionMean = NormalDistribution.RangeSpreadFactor(Parameters.MaxCount, MinCountScale)
                AdjustedMeanRatio = NormalDistribution.SdBiasFactor(Parameters.MaxCount)
                Parameters.f1mc = NormalDistribution.SdSpreadFactor(Parameters.MaxCount, AdjustedMeanRatio)
            Else
                RangeSigmaEstimate = NormalDistribution.RangeBiasFactor(2, MinCountWeights)
                DistributionMean = NormalDistribution.RangeSpreadFactor(2, MinCountScale)
                AdjustedMeanRatio = NormalDistribution.SdBiasFactor(2.0)
                Parameters.f1mc = NormalDistribution.SdSpreadFactor(2, AdjustedMeanRatio)
            End If

            ' Pooling needs more than one degree of freedom. On pass 1 the pooled SD is
            ' Sqrt(_pooledSdSquareSum / _pooledSdDf). Example: subgroups {2, 4, 6} and {1, 3} give
            ' squares 8 and 2 over 2 + 1 degrees of freedom, so variance 10 / 3 and SD about 1.83.
            If _pooledDf(Row) > 1.0 Then
                _pooledVariance(Row) = _pooledSquareSum(Row) / _pooledDf(Row)
                If _buildPass = 1 Then
                    _sectionGridB(Row, 1) = If(_pooledSdDf(Row) > 0, Math.Sqrt(_pooledSdSquareSum(Row) / _pooledSdDf(Row)), 0.0)
                End If
            Else
                ' This zeroes _sectionGridB(Row, 1) on either pass.
                _pooledVariance(Row) = 0.0
                _sectionGridB(Row, 1) = 0.0
            End If

            '---Compute average moving range
            If Parameters.MaxCount = 1 Then
                ' Forcing RangeChart to 0 makes chart mode 0 pick Column 2, which holds the
                ' moving-range based value.
                Parameters.RangeChart = 0
                With _panel
                    Call NoteWriter.AppendText(.RichTextBox_Notes, _labels(133))
                End With
                _movingRangeCount = 0
                _movingRangeSum = 0.0
                _previousMean = -1.7E+308
                ' Each present xbar is compared with the previous present one, and the first gets
                ' the -1.7E+308 marker instead of a range. Example: 5, 7, 4 give ranges 2 and 3,
                ' mean 2.5. The loop covers all subgroups regardless of segment, so every segment
                ' gets the same _meanMovingRange.
                For SubgroupIndex = 1 To Parameters.obscount
                    If SubgroupIndex Mod 1000 = 0 Then
                        Call ProgressReporter.DoEvents()
                        With _panel
                            Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & CStr(SubgroupIndex))
                        End With
                    End If

                    _currentMean = Subgroups(SubgroupIndex).xbar
                    If _previousMean <> -1.7E+308 And _currentMean <> -1.7E+308 Then
                        _movingRangeCount = _movingRangeCount + 1
                        Subgroups(SubgroupIndex).Range = Math.Abs(_previousMean - _currentMean)
                        Call MathHelper.WidenRange(Subgroups(SubgroupIndex).Range, MinLowerRange, MaxUpperRange)
                        _movingRangeSum += Subgroups(SubgroupIndex).Range
                    Else
                        Subgroups(SubgroupIndex).Range = -1.7E+308
                    End If

                    If _currentMean <> -1.7E+308 Then
                        _previousMean = _currentMean
                    End If
                Next
                Call ProgressReporter.DoEvents()
                If _movingRangeCount > 0 Then
                    _meanMovingRange = _movingRangeSum / _movingRangeCount
                Else
                    _meanMovingRange = 0.0
                End If
            End If

            ' The grand mean of all values in the segment is copied to columns 1 to 3. A segment
            ' with no values keeps zeros.
            If _rankOrder(Row) > 0 Then
                _transformA(Row, 1) = MeanStdMatrix(Row, 1) / _rankOrder(Row)
                _transformA(Row, 2) = _transformA(Row, 1)
                _transformA(Row, 3) = _transformA(Row, 1)
            End If

            ' Segments with no subgroup keep all zeros in these columns.
            If Parameters.Count(Row) > 0 Then
                ' For subgrouped data, the average range goes to columns 1 to 3 of _matrixB, the
                ' average SD to columns 2 and 3 of _offsetGrid, and the pooled SD to column 1. The
                ' SD average divides by every subgroup in the segment, including constant and
                ' single-value ones whose SD added nothing. Example: ranges 4 and 2 average to 3.
                If Parameters.MaxCount > 1 Then
                    _matrixB(Row, 2) = _coefficients(Row) / Parameters.Count(Row)
                    _matrixB(Row, 3) = _matrixB(Row, 2)
                    _matrixB(Row, 1) = _matrixB(Row, 2)
                    _offsetGrid(Row, 3) = _tickValues(Row) / Parameters.Count(Row)
                    _offsetGrid(Row, 2) = _offsetGrid(Row, 3)
                    _offsetGrid(Row, 1) = _sectionGridB(Row, 1)
                Else
                    ' For individual values, every range column gets the shared average moving
                    ' range.
                    _matrixB(Row, 2) = _meanMovingRange
                    _matrixB(Row, 3) = _meanMovingRange
                    _matrixB(Row, 1) = _meanMovingRange
                    _offsetGrid(Row, 3) = 0.0
                    _offsetGrid(Row, 2) = 0.0
                    ' The individuals SD comes from (sum of squares - n * mean squared) / (n - 1).
                    ' Example: values 2, 4, 6 give (56 - 3 * 16) / 2 = 4, so SD 2. The
                    ' non-negative test also catches NaN and small negative results from rounding.
                    If _rawData(Row) > 1.0 Then
                        _residuals(Row) = _residuals(Row) / _rawData(Row)
                        _offsetGrid(Row, 1) = (_smoothedData(Row) - _residuals(Row) * _residuals(Row) * _rawData(Row)) / (_rawData(Row) - 1.0)
                        If Not (_offsetGrid(Row, 1) >= 0.0) Then _offsetGrid(Row, 1) = 0.0
                        _offsetGrid(Row, 1) = Math.Sqrt(_offsetGrid(Row, 1))
                        _sigmaLow = NormalDistribution.SdBiasFactor(_rawData(Row))
                        ' Dividing by SdBiasFactor for the number of values gives column 1 of the
                        ' scale for individuals.
                        _sectionGridB(Row, 1) = _offsetGrid(Row, 1) / _sigmaLow
                    End If
                End If
            End If

            ' Column picks which scale column becomes column 0 on pass 1. Mode 0 uses 2 or 3
            ' depending on RangeChart, mode 1 uses 1, and modes 2 and 3 use the entered column 0.
            ' Any other mode leaves Column unchanged.
            Select Case _chartMode
                Case 0
                    If Parameters.RangeChart = 0 Then
                        Column = 2
                    Else
                        Column = 3
                    End If
                Case 1
                    Column = 1
                Case 2, 3
                    Column = 0
            End Select

            ' The factors computed above are copied to fields. LastCenter and PrevRangeValue scale
            ' column 0 below.
            LastCenter = AdjustedMeanRatio
            Parameters.d3mc = DistributionMean
            PrevRangeValue = RangeSigmaEstimate

            ' Column 0 sigma: _sortOrder 0 gives none and StageType 0 gives one value for all
            ' segments. Otherwise it comes per segment from _weightValues, and segments past
            ' _endIndex reuse the entry at _endIndex, the last sigma entered.
            If _buildPass = 1 Then
                If _sortOrder = 0 Then
                    _sectionGridB(Row, 0) = 0.0
                ElseIf Parameters.StageType = 0 Then
                    _sectionGridB(Row, 0) = Parameters.FixedSigma
                ElseIf Row <= _endIndex Then
                    _sectionGridB(Row, 0) = _weightValues(Row)
                Else
                    _sectionGridB(Row, 0) = _weightValues(_endIndex)
                End If
            End If

            ' Column 0 turns the entered value into a range by PrevRangeValue and into an SD by
            ' LastCenter. When _totalCount is 1, the SD column takes the value unchanged. On pass
            ' 2, _sectionGridB(Row, 0) is the Column choice stored by pass 1.
            _matrixB(Row, 0) = _sectionGridB(Row, 0) * PrevRangeValue
            If _totalCount = 1 Then
                _offsetGrid(Row, 0) = _sectionGridB(Row, 0)
            Else
                _offsetGrid(Row, 0) = _sectionGridB(Row, 0) * LastCenter
            End If

            ' The column 0 mean is 0 without a fixed mean and fixedxbar for StageType 0. Otherwise
            ' it comes per segment from _sampleValues, and segments past _startIndex reuse that
            ' entry.
            If _buildPass = 1 Then
                If Parameters.FixedMeanInt = 0 Then
                    _transformA(Row, 0) = 0.0
                ElseIf Parameters.StageType = 0 Then
                    _transformA(Row, 0) = Parameters.fixedxbar
                ElseIf Row <= _startIndex Then
                    _transformA(Row, 0) = _sampleValues(Row)
                Else
                    _transformA(Row, 0) = _sampleValues(_startIndex)
                End If
            End If
            Call ProgressReporter.DoEvents()

            ' ScaleMatrix gets scale values by column: 0 entered, 1 pooled or individuals SD, 2
            ' average range over PrevRangeValue, 3 average SD over LastCenter. CenterMatrix gets
            ' the range-scale values, MeanMatrix the SD-scale values and MeanStdMatrix the means.
            ScaleMatrix(Row, 0) = _sectionGridB(Row, 0)
            CenterMatrix(Row, 0) = _matrixB(Row, 0)
            MeanMatrix(Row, 0) = _offsetGrid(Row, 0)
            MeanStdMatrix(Row, 0) = _transformA(Row, 0)
            _sectionGridB(Row, 2) = _matrixB(Row, 2) / PrevRangeValue
            _sectionGridB(Row, 3) = _offsetGrid(Row, 3) / LastCenter
            ' With subgroups, column 1 takes the pooled SD. On pass 2 this is the value pass 1
            ' stored.
            If Parameters.MaxCount > 1 Then _sectionGridB(Row, 1) = _offsetGrid(Row, 1)
            For _seriesCount = 1 To 3
                ScaleMatrix(Row, _seriesCount) = _sectionGridB(Row, _seriesCount)
                MeanMatrix(Row, _seriesCount) = _offsetGrid(Row, _seriesCount)
                MeanStdMatrix(Row, _seriesCount) = _transformA(Row, _seriesCount)
                CenterMatrix(Row, _seriesCount) = _matrixB(Row, _seriesCount)
            Next
        Next

        ' Pass 1 stores the chosen Column's scale into column 0, and also the grand mean unless a
        ' fixed mean is set. Pass 2 computes its column-0 values from these.
        If _buildPass = 1 Then
            For Row = 1 To SubgroupCount
                _sectionGridB(Row, 0) = ScaleMatrix(Row, Column)
                If Parameters.FixedMeanInt = 0 Then
                    _transformA(Row, 0) = MeanStdMatrix(Row, 1)
                Else
                    _transformA(Row, 0) = MeanStdMatrix(Row, 0)
                End If
            Next
        End If

        ' Pass 2 with several segments appends one note per segment change, in Subgroups order,
        ' naming the last subgroup index before the change. Example: segments 1, 1, 1, 2, 2 add
        ' one note with 3. In this case _extraNote is appended to, not reset.
        If _buildPass = 2 Then
            If SubgroupCount > 1 Then
                prevSegment = Subgroups(1).Segment
                For k = 1 To Parameters.obscount
                    If Subgroups(k).Segment <> prevSegment Then
                        endRow = k - 1
                        _extraNote = _extraNote & StringTable.GetString(50054) & endRow.ToString() & StringTable.GetString(920824)
                        prevSegment = Subgroups(k).Segment
                    End If
                Next
            Else
                _extraNote = ""
            End If
        End If


        ' The moving-average and EWMA extremes start at opposite limits before the limit routines
        ' run.
        Const SlimSq As Double = 1.7E+308
        Const SlimSq1 As Double = -SlimSq
        Parameters.MAmin = SlimSq
        Parameters.MAmax = SlimSq1
        Parameters.xewmamin = SlimSq
        Parameters.xewmamax = SlimSq1
        Parameters.REWMAmin = SlimSq
        Parameters.REWMAmax = SlimSq1
        _rulerCount = 1
        ' ChartType is 1 for the first limit computation and its run count, and 0 for the range
        ' and xbar computations. This call order and the ChartType settings must change together.
        Parameters.ChartType = 1
        Call ComputeControlLimits()
        Call CountRunExceptions()
        Parameters.ChartType = 0
        Call ComputeRangeLimits()
        Call CountRunExceptions()
        Call ComputeXbarLimits()

    End Sub

End Class
End Namespace
