' Computes, for each segment of a control chart, the centre line and sigma-based control limits.
' It then scans the chart's points to collect that segment's raw values, counting values outside
' the specs and building a seven-bin histogram in sigma units. The collected values are sorted and
' fed to normality statistics, and the segment's mean and sigma give Cpk and Cp with confidence
' limits. All results land in the _chartParams arrays indexed by segment. Loop counters, the value
' buffer and intermediate results are class fields, so their values remain after the call.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2
#Region " Methods "

	''' <summary>
	''' Relies on _segmentCount2, _xbarPoints, _fixedMeanValues, _auxiliaryValues, _blockHeights and
	''' the spec settings in _chartParams being filled before it runs; all these arrays are read
	''' from index 1.
	''' </summary>
	Private Sub RunAnalysis()

        Dim noval As Boolean
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(135))
        For _currentSubgroup = 1 To _segmentCount2
            ' A FixedMeanInt of zero takes the mean from column 1 of _fixedMeanValues and any
            ' other value takes column 0; sigma comes from _auxiliaryValues in the column for the
            ' current _chartKind.
            If _chartParams.FixedMeanInt = 0 Then _chartParams.Mean(_currentSubgroup) = _fixedMeanValues(_currentSubgroup, 1) Else _chartParams.Mean(_currentSubgroup) = _fixedMeanValues(_currentSubgroup, 0)
            _chartParams.Sigma(_currentSubgroup) = _auxiliaryValues(_currentSubgroup, _chartKind)
            _chartParams.PrcntUs(_currentSubgroup) = 0
            _chartParams.PrcntLs(_currentSubgroup) = 0

            ' The 3-sigma limits are written only when sigma is positive, so with zero sigma they
            ' keep whatever they held, while the 4-sigma limits below collapse onto the mean.
            If _chartParams.Sigma(_currentSubgroup) > 0 Then
                _chartParams.cl3Lower(_currentSubgroup) = _chartParams.Mean(_currentSubgroup) - 3 * _chartParams.Sigma(_currentSubgroup)
                _chartParams.cl3upper(_currentSubgroup) = _chartParams.Mean(_currentSubgroup) + 3 * _chartParams.Sigma(_currentSubgroup)
            End If
            _chartParams.cl4lower(_currentSubgroup) = _chartParams.Mean(_currentSubgroup) - 4 * _chartParams.Sigma(_currentSubgroup)
            _chartParams.cl4upper(_currentSubgroup) = _chartParams.Mean(_currentSubgroup) + 4 * _chartParams.Sigma(_currentSubgroup)

            _chartParams.capcount(_currentSubgroup) = 0
            ' _qcRecordCount counts the values gathered into _blockValues for this segment; it
            ' rises in step with capcount.
            _qcRecordCount = 0
            For _currentIndex = 1 To _chartParams.obscount
                ' On every 1000th point the UI is pumped and the current index is written to the
                ' notes as progress.
                If _currentIndex Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & _currentIndex)
                End If
                If _xbarPoints(_currentIndex).Segment = _currentSubgroup Then
                    ' With runs in use, a point with a nonzero Xruns value, or failing that a
                    ' nonzero Rruns value, gets a nonzero _eigenCount and is left out of the
                    ' capability data.
                    If _chartParams.UseRuns = 0 Then
                        _eigenCount = 0
                    Else
                        _eigenCount = _xbarPoints(_currentIndex).Xruns
                        If _eigenCount = 0 Then _eigenCount = _xbarPoints(_currentIndex).Rruns
                    End If
                    If _xbarPoints(_currentIndex).Count > 0 And _eigenCount = 0 Then
                        ' if userows checked, only obs with at least subgroupsize # of observations are used
                        If _chartParams.InputType = 0 Then
                            ' InputType 0 reads a subgroup row into _blockLabels, with one
                            ' missing-value flag per slot in _flagArray, which is resized to the
                            ' subgroup size first; other input types read a record whose values
                            ' are looked up by VarNo.
                            ReDim _flagArray(_chartParams.SubgroupSize)
                            CellWriter.ReadSubgroup(_xbarPoints(_currentIndex).Row, _chartParams.SubgroupSize, _table, _flagArray, _blockLabels, _envelopeCount)
                        Else
                            'With userows not checked, calc the count data here
                            CellWriter.ReadRecord(_xbarPoints(_currentIndex).Row, _chartParams.NumVars, _primaryValues, _blockLabels, _envelopeCount)
                        End If

                        For _rawDataIndex = 1 To _chartParams.NumVars
                            'get next value from memory for that row
                            If _chartParams.InputType = 0 Then
                                _blockRatio = _blockLabels(_rawDataIndex)
                                noval = _flagArray(_rawDataIndex)
                            Else
                                _blockRatio = _blockLabels(_primaryValues(_rawDataIndex).VarNo)
                                ' In this path, a value at or below -1.7E+308 marks a missing
                                ' entry.
                                If _blockRatio > -1.7E+308 Then noval = False Else noval = True
                            End If
                            If noval = False Then
                                ' The upper count needs UpperSpecFlag to be exactly -1 (True),
                                ' while the lower count runs for any nonzero LowerSpecFlag; both
                                ' stay raw counts until they become percentages after the scan.
                                If _chartParams.UpperSpecFlag = -1 AndAlso _blockRatio > _chartParams.UpperSpec Then _chartParams.PrcntUs(_currentSubgroup) = _chartParams.PrcntUs(_currentSubgroup) + 1
                                If _chartParams.LowerSpecFlag Then
                                    If _blockRatio < _chartParams.LowerSpec Then _chartParams.PrcntLs(_currentSubgroup) = _chartParams.PrcntLs(_currentSubgroup) + 1
                                End If
                                _qcRecordCount = _qcRecordCount + 1
                                ' The buffer grows in steps of 100 slots and keeps its earlier
                                ' values, so a segment of any size fits.
                                If _qcRecordCount > _combinationCount Then
                                    _combinationCount += 100
                                    ReDim Preserve _blockValues(_combinationCount)
                                End If
                                _blockValues(_qcRecordCount) = _blockRatio
                                _chartParams.capcount(_currentSubgroup) = _chartParams.capcount(_currentSubgroup) + 1
                                If _chartParams.Sigma(_currentSubgroup) > 0 Then _blockWidth = (_blockRatio - _chartParams.Mean(_currentSubgroup)) / _chartParams.Sigma(_currentSubgroup) Else _blockWidth = 0
                                ' Maps z to a bin centred on a whole number of sigmas, where index
                                ' k covers z from k-5.5 up to k-4.5. For example, z = 1.2 gives
                                ' Int(670) \ 100 = 6, and z = -0.5 gives 500 \ 100 = 5; zero sigma
                                ' puts every value in bin 5.
                                _blockIndex = CInt(Int(_blockWidth * 100 + 550) \ 100)
                                ' Clamping folds everything below -2.5 sigma into bin 2 and
                                ' everything at or above 2.5 sigma into bin 8.
                                If _blockIndex < 2 Then _blockIndex = 2 Else If _blockIndex > 8 Then _blockIndex = 8
                                _chartParams.Freq(_currentSubgroup, _blockIndex) = _chartParams.Freq(_currentSubgroup, _blockIndex) + 1
                            End If
                        Next _rawDataIndex
                    End If
                End If
            Next _currentIndex
            ' The statistics need a minimum sample. More than two values are sorted in place and
            ' passed to ComputeWilkProb, and AndersonDarling runs only from eight values up, so it
            ' always receives the sorted buffer.
            If _qcRecordCount > 2 Then
                ArraySorter.QuickSort(_qcRecordCount, _blockValues)
                Sampler.ComputeWilkProb(_qcRecordCount, _blockValues, _scatterSigma, _scatterRatio, _plotCount)
            End If
            If _qcRecordCount >= 8 Then
                Sampler.AndersonDarling(_qcRecordCount, _blockValues, 2, _sectionWidthA, _sectionWidthB, _plotCount)
            End If
            ProgressReporter.DoEvents()
            If _chartParams.capcount(_currentSubgroup) > 0 Then
                ' Turns the out-of-spec counts into percentages of the values used; for example, 3
                ' values above spec out of 60 gives 5.
                _chartParams.PrcntUs(_currentSubgroup) = _chartParams.PrcntUs(_currentSubgroup) / _chartParams.capcount(_currentSubgroup) * 100
                _chartParams.PrcntLs(_currentSubgroup) = _chartParams.PrcntLs(_currentSubgroup) / _chartParams.capcount(_currentSubgroup) * 100
                _radiusGyration = 0
                ' Freq bins 2 to 8 become bins 1 to 7 in bin and bincount. The outer edges sit at
                ' mean minus and plus 2.5 sigma, the middle bins take both edges from
                ' _blockHeights in sigma units, and _radiusGyration ends as the total of the seven
                ' counts.
                For _blockIndex = 2 To 8
                    _sectionListCount = _blockIndex - 1
                    If _blockIndex = 2 Then
                        _maxValue = -2.5 * _chartParams.Sigma(_currentSubgroup) + _chartParams.Mean(_currentSubgroup)
                        _chartParams.bin(_currentSubgroup, _sectionListCount).Lower = _maxValue
                    ElseIf _blockIndex = 8 Then
                        _maxValue = 2.5 * _chartParams.Sigma(_currentSubgroup) + _chartParams.Mean(_currentSubgroup)
                        _chartParams.bin(_currentSubgroup, _sectionListCount).Upper = _maxValue
                    Else
                        _blockDepth = _blockHeights(_blockIndex - 1)
                        _blockLength = _blockHeights(_blockIndex)
                        _maxValue = _blockDepth * _chartParams.Sigma(_currentSubgroup) + _chartParams.Mean(_currentSubgroup)
                        _stepValue = _blockLength * _chartParams.Sigma(_currentSubgroup) + _chartParams.Mean(_currentSubgroup)
                        _chartParams.bin(_currentSubgroup, _sectionListCount).Lower = _maxValue
                        _chartParams.bin(_currentSubgroup, _sectionListCount).Upper = _stepValue
                    End If
                    _radiusGyration = _radiusGyration + _chartParams.Freq(_currentSubgroup, _blockIndex)
                    _chartParams.bincount(_currentSubgroup, _sectionListCount) = _chartParams.Freq(_currentSubgroup, _blockIndex)
                Next _blockIndex
                ' This must follow the loop, because it copies the outer bins' inner edges from
                ' bins 2 and 6, which the loop has only just filled.
                _chartParams.bin(_currentSubgroup, 1).Upper = _chartParams.bin(_currentSubgroup, 2).Lower
                _chartParams.bin(_currentSubgroup, 7).Lower = _chartParams.bin(_currentSubgroup, 6).Upper
            End If
            ProgressReporter.DoEvents()
            If _chartParams.Sigma(_currentSubgroup) > 0 Then
                ' In a single-line If, the statement after the colon is conditional too, so cpk1
                ' is set only when the lower spec is in use. cpk1 and cpk2 are the distances from
                ' the mean to the lower and upper spec, each in units of three sigma.
                If _chartParams.LowerSpecFlag Then _chartParams.zlower(_currentSubgroup) = (_chartParams.LowerSpec - _chartParams.Mean(_currentSubgroup)) / _chartParams.Sigma(_currentSubgroup) : _chartParams.cpk1(_currentSubgroup) = -_chartParams.zlower(_currentSubgroup) / 3
                If _chartParams.UpperSpecFlag Then _chartParams.zupper(_currentSubgroup) = (_chartParams.UpperSpec - _chartParams.Mean(_currentSubgroup)) / _chartParams.Sigma(_currentSubgroup) : _chartParams.cpk2(_currentSubgroup) = _chartParams.zupper(_currentSubgroup) / 3
                If _chartParams.TargetFlag Then _chartParams.ztarget(_currentSubgroup) = (_chartParams.Target - _chartParams.Mean(_currentSubgroup)) / _chartParams.Sigma(_currentSubgroup)
                ' Cpk is the smaller one-sided value when both specs are set, and otherwise the
                ' one-sided value for the spec that is set.
                If _chartParams.LowerSpecFlag = -1 Or _chartParams.UpperSpecFlag = -1 Then
                    If _chartParams.LowerSpecFlag = -1 Then
                        If _chartParams.UpperSpecFlag = -1 Then
                            If _chartParams.cpk1(_currentSubgroup) < _chartParams.cpk2(_currentSubgroup) Then
                                _chartParams.cpk(_currentSubgroup) = _chartParams.cpk1(_currentSubgroup)
                            Else
                                _chartParams.cpk(_currentSubgroup) = _chartParams.cpk2(_currentSubgroup)
                            End If
                        Else
                            _chartParams.cpk(_currentSubgroup) = _chartParams.cpk1(_currentSubgroup)
                        End If
                    Else
                        _chartParams.cpk(_currentSubgroup) = _chartParams.cpk2(_currentSubgroup)
                    End If
                    ' A count of 3 is skipped because it makes v = 2, and the terms below would
                    ' then divide by zero.
                    If _chartParams.capcount(_currentSubgroup) > 1 AndAlso _chartParams.capcount(_currentSubgroup) <> 3 Then
                        _inertiaY = _chartParams.capcount(_currentSubgroup) - 1
                        ' Estimates the variance of Cpk from n = capcount and v = n - 1, then
                        ' scales its root by the normal quantile at half of _flangeThickness. With
                        ' Cpk 1.33 and n = 51, the variance is about 0.0229 and its root about
                        ' 0.151; a quantile of -1.96 would give about 1.03 for cpkLower and 1.63
                        ' for cpkUpper.
                        _areaNet = _chartParams.cpk(_currentSubgroup) * _chartParams.cpk(_currentSubgroup) / (2 * (_inertiaY - 2)) * (1 + 6 / _inertiaY)
                        _areaNet += _inertiaY / (9 * (_inertiaY - 2)) / _chartParams.capcount(_currentSubgroup)
                        _inertiaX = NormalDistribution.ComputeNormalQuantile(_flangeThickness / 2)
                        ' Math.Abs keeps the root defined when v is below 2 and the terms turn
                        ' negative.
                        _areaNet = _inertiaX * Math.Sqrt(Math.Abs(_areaNet))
                        _chartParams.cpkLower(_currentSubgroup) = _chartParams.cpk(_currentSubgroup) + _areaNet
                        _chartParams.cpkUpper(_currentSubgroup) = _chartParams.cpk(_currentSubgroup) - _areaNet
                    End If
                End If
                If _chartParams.LowerSpecFlag = -1 And _chartParams.UpperSpecFlag = -1 Then
                    ' Computes Cp = (USL - LSL) / (6 sigma) from the two z values, so both specs
                    ' must be in use for this segment.
                    _chartParams.CP(_currentSubgroup) = (_chartParams.zupper(_currentSubgroup) - _chartParams.zlower(_currentSubgroup)) / 6
                    If _chartParams.capcount(_currentSubgroup) > 1 Then
                        _inertiaY = _chartParams.capcount(_currentSubgroup) - 1
                        ' The confidence limits scale Cp by the square root of the chi-square
                        ' quantiles at half of _flangeThickness and at one minus that, each
                        ' divided by v = n - 1 degrees of freedom.
                        _depthTop = NormalDistribution.ComputeChiSquareQuantile(_flangeThickness / 2, _chartParams.capcount(_currentSubgroup) - 1)
                        _depthBottom = NormalDistribution.ComputeChiSquareQuantile(1 - _flangeThickness / 2, _chartParams.capcount(_currentSubgroup) - 1)
                        _chartParams.cpLower(_currentSubgroup) = _chartParams.CP(_currentSubgroup) * Math.Sqrt(Math.Abs(_depthTop / _inertiaY))
                        _chartParams.cpUpper(_currentSubgroup) = _chartParams.CP(_currentSubgroup) * Math.Sqrt(Math.Abs(_depthBottom / _inertiaY))
                    End If
                End If
            End If
            ProgressReporter.DoEvents()
        Next _currentSubgroup
    End Sub

#End Region

End Class
End Namespace
