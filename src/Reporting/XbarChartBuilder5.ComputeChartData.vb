' Builds the per-point and per-segment data for an attribute control chart from defect counts and
' sample sizes. The method first merges the calculation and display row ranges. It then scans
' those rows once, keeping each filtered row that has complete and consistent data as a point
' tagged with its segment, and sums defects, sample sizes and point counts for each segment. A
' second pass turns those sums into a center and a binomial or Poisson sigma per segment, and
' hands each point to XbarLimitCalculator2 for its limits. Row extents, centers and break text are
' then stored in class fields, and any failure stops early with _errorMessage set.
Namespace Reporting

    Partial Friend NotInheritable Class XbarChartBuilder5
#Region "range"
        Private Sub ComputeChartData()
            ' Both row ranges are clipped by the same RowStop. First and Last below become their
            ' union, so the scan covers rows that are only charted as well as rows used for the
            ' estimates.
            ControlChartRules.SetRowRange(_chartParams.RowStop, _chartParams.CalcRows)
            ControlChartRules.SetRowRange(_chartParams.RowStop, _chartParams.ChartRows)
            _chartParams.First = _chartParams.CalcRows.First
            _chartParams.Last = _chartParams.CalcRows.Last
            If _chartParams.ChartRows.Last > _chartParams.Last Then _chartParams.Last = _chartParams.ChartRows.Last
            If _chartParams.ChartRows.First < _chartParams.First Then _chartParams.First = _chartParams.ChartRows.First

            ' This is the segment count of the calculation range. Every per-segment array below is
            ' indexed from 1 to this value, and slot 0 is left unused here.
            _flagOne = _chartParams.CalcRows.NumSegments

            ' An empty or reversed span stops here before any array is resized, so only
            ' _errorMessage reports the failure.
            If _chartParams.Last <= _chartParams.First Then _errorMessage = StringTable.GetString(923376) : Exit Sub
            ReDim _chartParams.dsum(_flagOne)
            ReDim _chartParams.nSum(_flagOne)
            ReDim _chartParams.Count(_flagOne)
            ReDim _chartParams.axbar(_flagOne)
            ReDim _chartParams.bxbar(_flagOne)
            ReDim _matrixValues(_flagOne, 2)
            ReDim _vectorValues(_flagOne)
            ReDim _chartParams.pBarLow(_flagOne)
            ReDim _chartParams.pBarUp(_flagOne)
            ReDim _valuesA(_chartParams.NumVars)
            ' These sentinels sit near the Double limit, so the first real value passed to
            ' WidenRange replaces them.
            _minSampleSize = 1.7E+308
            _maxSampleSize = -1.7E+308
            _minXbar = _minSampleSize
            _maxXbar = _maxSampleSize
            _minDefectCount = 1.7E+308
            _maxDefectCount = -1.7E+308
            Dim Seg, i, hold As Integer
            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(798081))
            End With

            ' A fresh _valuesG is allocated only when _keyIndex is 1, and in that case the loop
            ' near the end fills it with this run's segment centers.
            If _keyIndex = 1 Then ReDim _valuesG(_flagOne)
            ReDim _objectItemsA(_flagSeven)
            _chartParams.obscount = 0
            ' The point arrays are sized by Last and cut back to obscount after the scan; point
            ' index 1 holds the first kept row.
            ReDim _xbarData(_chartParams.Last)
            ReDim _labelsA(_chartParams.Last)
            ReDim _keysB(_chartParams.Last)
            For _dataRow = _chartParams.First To _chartParams.Last
                If _dataRow Mod 100 = 0 Then ProgressReporter.DoEvents()
                If FilterEngine.IsRowAllowed(_dataRow) Then
                    _isReady = HasValidData(_dataRow)
                    If _isReady Then

                        CellWriter.ReadRecord(_dataRow, _flagEight, _valueItems, _objectItemsA, _missingCount)
                        ' _missingCount is tested as a Boolean, so any non-zero count of missing
                        ' fields triggers the label adjustments below.
                        If _missingCount Then
                            If _chartParams.LabelVar > 0 Then
                                ' A missing label or point label does not reject the row: its
                                ' count is taken back off _missingCount.
                                If _valueItems(_cycleIndex).IsMissing Then _missingCount = _missingCount - 1

                            End If

                            If _chartParams.PointLabelVar > 0 Then
                                If _valueItems(_cycleCount).IsMissing Then _missingCount = _missingCount - 1
                            End If
                        End If



                        ' A negative defect count, a negative sample size, or a zero sample size
                        ' outside chart type 2 rejects the row by setting _missingCount to 1. A
                        ' field index of 0 leaves the value at 0, so without a sample-size column
                        ' only chart type 2 accepts rows.
                        If _missingCount = 0 Then
                            _defectCount = 0 : _sampleSize = 0

                            If _dimensionSix > 0 Then _defectCount = CDbl(_objectItemsA(_dimensionSix))
                            If _columnCount > 0 Then _sampleSize = CDbl(_objectItemsA(_columnCount))
                            If _defectCount < 0 Then _missingCount = 1
                            If _sampleSize < 0 OrElse (_sampleSize = 0 AndAlso _chartParams.ChartType <> 2) Then _missingCount = 1


                            ' Chart type 2 has no separate sample size: the defect count is copied
                            ' in and raised to 1 when it is zero. The xbar division below
                            ' therefore gives 1 for non-zero counts and 0 for zero counts instead
                            ' of dividing by zero.
                            If _chartParams.ChartType = 2 Then _sampleSize = _defectCount
                            If _chartParams.ChartType = 2 AndAlso _sampleSize = 0 Then _sampleSize = 1

                            ' Except for chart type 3, defects may not exceed the sample size.
                            ' Type 3 allows rates above 1, such as 7 defects on 5 units giving
                            ' 1.4.
                            If _chartParams.ChartType <> 3 AndAlso _sampleSize < _defectCount Then _missingCount = 1
                        End If
                        If _missingCount = 0 Then
                            _chartParams.obscount = _chartParams.obscount + 1
                            _xbarData(_chartParams.obscount).Row = _dataRow
                            _xbarData(_chartParams.obscount).Segment = -1
                            ' The search keeps the last band whose start is at or before the row.
                            ' Inside that band the point gets +band, past its end it gets -band,
                            ' and before the first band it keeps -1. With band 1 as rows 1-10 and
                            ' band 2 as rows 20-30, row 25 gets 2, row 15 gets -1 and row 35 gets
                            ' -2.
                            For _bandCount = 1 To _chartParams.CalcRows.NumSegments
                                If _chartParams.CalcRows.rFirst(_bandCount) <= _dataRow Then
                                    If _dataRow <= _chartParams.CalcRows.RLast(_bandCount) Then
                                        _xbarData(_chartParams.obscount).Segment = _bandCount
                                    Else
                                        _xbarData(_chartParams.obscount).Segment = -_bandCount
                                    End If
                                End If
                            Next
                            _rowIndex = _xbarData(_chartParams.obscount).Segment
                            ' Range holds the sample size and Ewmaxbar holds the defect count;
                            ' xbar is their ratio.
                            _xbarData(_chartParams.obscount).xbar = _defectCount / _sampleSize
                            _xbarData(_chartParams.obscount).Range = _sampleSize
                            _xbarData(_chartParams.obscount).Ewmaxbar = _defectCount

                            ' Only points with a positive segment feed the sums that set the
                            ' center. Negative-segment points still get limits from segment
                            ' Abs(Segment) in the second pass.
                            If _rowIndex > 0 Then
                                _chartParams.dsum(_rowIndex) = _chartParams.dsum(_rowIndex) + _defectCount
                                _chartParams.nSum(_rowIndex) = _chartParams.nSum(_rowIndex) + _sampleSize
                                _chartParams.Count(_rowIndex) = _chartParams.Count(_rowIndex) + 1
                            End If
                            'compute global stats
                            MathHelper.WidenRange(_sampleSize, _minSampleSize, _maxSampleSize)
                            MathHelper.WidenRange(_xbarData(_chartParams.obscount).xbar, _minXbar, _maxXbar)
                            MathHelper.WidenRange(_defectCount, _minDefectCount, _maxDefectCount)
                            ' get eventual point labels and labels
                            If _chartParams.LabelVar > 0 Then
                                _recordLabel = CStr(_objectItemsA(_chartParams.LabelVar))
                                ' An empty label falls back to the row number as text.
                                If _recordLabel > "" Then _labelsA(_chartParams.obscount) = _recordLabel Else _labelsA(_chartParams.obscount) = Format(_dataRow, "")
                            Else
                                _labelsA(_chartParams.obscount) = Format(_dataRow, "")
                            End If
                            If _chartParams.PointLabelVar > 0 Then
                                _recordLabel = CStr(_objectItemsA(_chartParams.PointLabelVar))
                                If _recordLabel > "" Then _keysB(_chartParams.obscount) = _recordLabel Else _keysB(_chartParams.obscount) = ""
                            Else
                                _keysB(_chartParams.obscount) = ""
                            End If
                        End If

                    End If
                End If
            Next
            ProgressReporter.DoEvents()
            ' This trims the point array to the accepted rows, so from here on obscount is its
            ' upper index.
            ReDim Preserve _xbarData(_chartParams.obscount)
            For _rowIndex = 1 To _flagOne
                ' Each segment needs at least one accepted point and a positive sample-size total;
                ' otherwise the whole computation stops with an error.
                If (_chartParams.nSum(_rowIndex) <= 0 Or _chartParams.Count(_rowIndex) < 1) Then _errorMessage = StringTable.GetString(842168) : Exit Sub

                ' Column 0 holds a fixed center when one is set. StageType 0 gives one value for
                ' all segments; otherwise it is a per-segment value from _valuesF or _valuesG,
                ' chosen by _keyIndex. A value of 0 means no fixed center.
                If _chartParams.FixedMeanInt = 0 Then
                    _matrixValues(_rowIndex, 0) = 0
                Else
                    If _chartParams.StageType = 0 Then
                        _matrixValues(_rowIndex, 0) = _chartParams.fixedxbar
                    Else
                        If _keyIndex = 1 Then _matrixValues(_rowIndex, 0) = _valuesF(_rowIndex) Else _matrixValues(_rowIndex, 0) = _valuesG(_rowIndex)
                    End If
                End If

                ' Columns 1 and 2 hold the estimated center. For types other than 2 it is pooled
                ' defects over pooled sample size: 12 defects over 400 units in 4 points gives
                ' 0.03, with an average sample size of 100 in _vectorValues. For type 2 it is the
                ' mean number of defects per point.
                If _chartParams.ChartType <> 2 Then
                    _matrixValues(_rowIndex, 1) = _chartParams.dsum(_rowIndex) / _chartParams.nSum(_rowIndex)
                    _matrixValues(_rowIndex, 2) = _matrixValues(_rowIndex, 1)
                    _vectorValues(_rowIndex) = _chartParams.nSum(_rowIndex) / _chartParams.Count(_rowIndex)
                Else
                    _matrixValues(_rowIndex, 1) = _chartParams.dsum(_rowIndex) / _chartParams.Count(_rowIndex)
                    _matrixValues(_rowIndex, 2) = _matrixValues(_rowIndex, 1)
                    _vectorValues(_rowIndex) = _matrixValues(_rowIndex, 1)
                End If
                _baselineValue = _matrixValues(_rowIndex, 0)
                ' The fixed center in column 0 is used only when it is valid for the type:
                ' strictly between 0 and 1 for types 0 and 1, and positive otherwise. In every
                ' other case the estimate in column 1 is used, so a baseline of 0 always selects
                ' the estimate.
                If _chartParams.ChartType <= 1 Then
                    If _baselineValue > 0.0# And _baselineValue < 1.0# Then
                        _columnIndex = 0
                    Else
                        _columnIndex = 1
                    End If
                Else
                    If _baselineValue > 0.0# Then
                        _columnIndex = 0
                    Else
                        _columnIndex = 1
                    End If
                End If
                ' This is the sigma for a single unit: sqrt(p(1-p)) for proportion types 0 and 1,
                ' and sqrt(c) for the other types. With p = 0.03 it is about 0.1706.
                If _chartParams.ChartType <= 1 Then
                    _unitSigma = Math.Sqrt(_matrixValues(_rowIndex, _columnIndex) * (1.0# - _matrixValues(_rowIndex, _columnIndex)))
                Else
                    _unitSigma = Math.Sqrt(_matrixValues(_rowIndex, _columnIndex))
                End If
                _lowestLimit = 1.7E+308
                _highestLimit = -1.7E+308
                _chartParams.pBarLow(_rowIndex) = 1.7E+308
                _chartParams.pBarUp(_rowIndex) = -1.7E+308
                ' Each point of this segment gets its plotted value in SSTotal, its own sigma and
                ' its spec limits. This includes negative-segment points that lie past the
                ' segment's end.
                For _xbarIndex = 1 To _chartParams.obscount
                    If _xbarIndex Mod 100 = 0 Then ProgressReporter.DoEvents()
                    If Math.Abs(_xbarData(_xbarIndex).Segment) = _rowIndex Then

                        _sampleSize = _xbarData(_xbarIndex).Range


                        ' The center is reset for every point because type 1 scales it by that
                        ' point's sample size.
                        _segmentCenter = _matrixValues(_rowIndex, _columnIndex)
                        Select Case _chartParams.ChartType
                            ' Type 0 plots the proportion, with sigma shrinking as 1/sqrt(n): p =
                            ' 0.03 and n = 100 give 0.1706 / 10 = 0.01706.
                            Case 0
                                _xbarData(_xbarIndex).SSTotal = CDbl(_xbarData(_xbarIndex).xbar)
                                _pointSigma = _unitSigma / Math.Sqrt(_sampleSize)
                                XbarLimitCalculator2.UpdateControlLimits(_segmentCenter, _pointSigma, _xbarIndex, _rowIndex, _chartParams, _xbarData, _lowestLimit, _highestLimit)
                                _xbarData(_xbarIndex).Rprilimits.Upper = _chartParams.UpperSpec
                                _xbarData(_xbarIndex).Rprilimits.Lower = _chartParams.LowerSpec
                            ' Type 1 plots the raw defect count, so the center, sigma and spec
                            ' limits all scale with n. For example, p = 0.03 and n = 100 give a
                            ' center of 3 and a sigma of 0.1706 * 10 = 1.706.
                            Case 1
                                _segmentCenter = _segmentCenter * _sampleSize
                                _xbarData(_xbarIndex).SSTotal = _xbarData(_xbarIndex).Ewmaxbar
                                _pointSigma = _unitSigma * Math.Sqrt(_sampleSize)
                                XbarLimitCalculator2.UpdateControlLimits(_segmentCenter, _pointSigma, _xbarIndex, _rowIndex, _chartParams, _xbarData, _lowestLimit, _highestLimit)
                                _xbarData(_xbarIndex).Rprilimits.Upper = _chartParams.UpperSpec * _sampleSize
                                _xbarData(_xbarIndex).Rprilimits.Lower = _chartParams.LowerSpec * _sampleSize
                            ' Type 2 plots the count against a constant sigma, the square root of
                            ' the mean count.
                            Case 2
                                _xbarData(_xbarIndex).SSTotal = _xbarData(_xbarIndex).Ewmaxbar
                                _pointSigma = _unitSigma
                                XbarLimitCalculator2.UpdateControlLimits(_segmentCenter, _pointSigma, _xbarIndex, _rowIndex, _chartParams, _xbarData, _lowestLimit, _highestLimit)
                                _xbarData(_xbarIndex).Rprilimits.Upper = _chartParams.UpperSpec
                                _xbarData(_xbarIndex).Rprilimits.Lower = _chartParams.LowerSpec
                            ' Type 3 plots defects per unit and uses the same 1/sqrt(n) scaling as
                            ' type 0, but with the sqrt(c) sigma.
                            Case 3
                                _xbarData(_xbarIndex).SSTotal = _xbarData(_xbarIndex).Ewmaxbar / _xbarData(_xbarIndex).Range
                                _pointSigma = _unitSigma / Math.Sqrt(_sampleSize)
                                XbarLimitCalculator2.UpdateControlLimits(_segmentCenter, _pointSigma, _xbarIndex, _rowIndex, _chartParams, _xbarData, _lowestLimit, _highestLimit)
                                _xbarData(_xbarIndex).Rprilimits.Upper = _chartParams.UpperSpec
                                _xbarData(_xbarIndex).Rprilimits.Lower = _chartParams.LowerSpec
                        End Select
                    End If
                Next
                ProgressReporter.DoEvents()
                ' The segment's stored lower value is floored at 0, since neither proportions nor
                ' counts go below zero.
                If _chartParams.pBarLow(_rowIndex) < 0 Then _chartParams.pBarLow(_rowIndex) = 0
                ' With trend display on, a regression line is fitted for the segment into axbar
                ' and bxbar.
                If _chartParams.showtrend = 1 Then ControlChartRules.FitSegmentRegression(_rowIndex, _chartParams.obscount, 99, _chartParams.RangeChart, _xbarData, _chartParams.axbar(_rowIndex), _chartParams.bxbar(_rowIndex), _panelForm)
            Next

            ' For each segment, _permutation gets the smallest and _ranks the largest data row
            ' among its points, counting negative-segment points too. _permutation starts at Last
            ' and _ranks at 0, so the first row replaces both.
            If _sectionCount Then
                ReDim _permutation(_flagOne)
                For _rowIndex = 1 To _flagOne
                    _permutation(_rowIndex) = _chartParams.Last
                Next
                ReDim _ranks(_flagOne)
                For _xbarIndex = 1 To _chartParams.obscount
                    _rowIndex = System.Math.Abs(_xbarData(_xbarIndex).Segment)
                    If _rowIndex > 0 Then
                        _dataRow = _xbarData(_xbarIndex).Row
                        If _dataRow > _ranks(_rowIndex) Then _ranks(_rowIndex) = _dataRow
                        If _dataRow < _permutation(_rowIndex) Then _permutation(_rowIndex) = _dataRow
                    End If
                Next
            End If
            ' This saves the centers used in this run: the estimate when no fixed center is set,
            ' and the fixed one otherwise. With StageType 0 each segment overwrites fixedxbar, so
            ' the last segment's value remains.
            If _keyIndex = 1 Then
                For _rowIndex = 1 To _flagOne
                    If _chartParams.FixedMeanInt = 0 Then
                        If _chartParams.StageType = 0 Then
                            _chartParams.fixedxbar = _matrixValues(_rowIndex, 1)
                        Else
                            _valuesG(_rowIndex) = _matrixValues(_rowIndex, 1)
                        End If
                    Else
                        If _chartParams.StageType = 0 Then
                            _chartParams.fixedxbar = _matrixValues(_rowIndex, 0)
                        Else
                            _valuesG(_rowIndex) = _matrixValues(_rowIndex, 0)
                        End If
                    End If
                Next
            End If
            ' The points are walked in order, and at each change of Segment a text holding the
            ' index of the last point before the change is appended. A single segment gives empty
            ' text.
            If _keyIndex = 2 Then
                If _flagOne > 1 Then
                    Seg = _xbarData(1).Segment
                    For i = 1 To _chartParams.obscount
                        If _xbarData(i).Segment <> Seg Then
                            hold = i - 1
                            _labelText = _labelText & StringTable.GetString(50054) & hold.ToString & StringTable.GetString(920824)
                            Seg = _xbarData(i).Segment
                        End If
                    Next i
                Else
                    _labelText = ""
                End If
            End If

        End Sub

#End Region
    End Class
End Namespace
