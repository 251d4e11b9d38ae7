' Computes per-point tabular CUSUM sums and per-point control limits for a mean chart and its
' companion range or SD chart, writes subgroup means and spreads out through CellWriter, and fills
' the report title block. Every method works on the shared _xbarPoints array, indexed 1 to
' _chartParams.obscount, where each point belongs to the subgroup given by the absolute value of
' its Segment. Class fields such as _currentIndex and _currentSubgroup serve as loop counters, so
' each call changes them for the rest of the class. ComputeControlLimits overwrites
' _chartParams.Mean for each subgroup it processes. Long loops post progress every 1000 points and
' call ProgressReporter.DoEvents.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2

#Region "Fields"
    ''' <summary>
    ''' Start at +CusumH and -CusumH in ComputeCusum, and are passed with every upper and negated
    ''' lower sum to MathHelper.WidenRange.
    ''' </summary>
    Dim _shearAreaY As Double
    Dim _lowerCusumBound As Double
    Dim _d3Factor As Double
    Dim _plotGridCount As Integer
    Dim _groupIndices As Integer()
    Dim _eigenValueMin As Double
    Dim _eigenValueMax As Double
    Dim _scatterScale As Double
    ''' <summary>
    ''' Passed with _groupIndices to CellWriter.WriteStorageValue for every point in
    ''' RecomputeSubgroupStats.
    ''' </summary>
    Dim _scatterIndexTable As Integer(,)
    Dim _scatterTop As Double
    ''' <summary>
    ''' Running lower CUSUM, kept as a non-negative number and stored on each point with its sign
    ''' flipped.
    ''' </summary>
    Dim _lowerCusumSum As Double
    Dim _limitWidth As Double
    ''' <summary>
    ''' _blockMin and _blockMax start at -1.7E+308 and +1.7E+308 and go to MathHelper.WidenRange
    ''' with each mean-chart limit. _eigenValueMin and _eigenValueMax play the same part for the
    ''' range or SD limits.
    ''' </summary>
    Dim _blockMin As Double
    Dim _blockMax As Double
    Dim _blockCaption As String
    ''' <summary>
    ''' Standardized deviation of the current point's mean from its subgroup center.
    ''' </summary>
    Dim _blockArea As Double
#End Region

    ''' <summary>
    ''' Runs one full pass over all observations for each subgroup, so a point's sums only build on
    ''' earlier points in the same subgroup.
    ''' </summary>
    Private Sub ComputeCusum()
        Dim firstPoint As Integer

        _shearAreaY = _chartParams.CusumH
        _lowerCusumBound = -_chartParams.CusumH

        For _currentSubgroup = 1 To _segmentCount2
            firstPoint = 1
            ' Subgroups with XSigma of zero or less are skipped, which keeps the division by
            ' XSigma below from ever seeing zero. VB's And evaluates both conditions.
            If (_chartParams.showCusum = 1 And _chartParams.XSigma(_currentSubgroup) > 0) Then 'if cusum =1
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(120)) 'Print the C-chart title
                'set sums to 0
                _scatterTop = 0
                _lowerCusumSum = 0
                For _currentIndex = 1 To _chartParams.obscount
                    If (_currentIndex Mod 1000 = 0) Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & _currentIndex)
                    End If
                    If (Math.Abs(_xbarPoints(_currentIndex).Segment) = _currentSubgroup) Then
                        If (_xbarPoints(_currentIndex).Count = 0) Then
                            ' Empty points get -1.7E+308 in both sums and do not change the
                            ' running sums.
                            _xbarPoints(_currentIndex).Cusum.Upper = -1.7E+308
                            _xbarPoints(_currentIndex).Cusum.Lower = -1.7E+308
                        Else
                            ' firstPoint clears only at the first non-empty point, so the head
                            ' start of CusumH/2 is applied there even when empty points come
                            ' before it.
                            If (firstPoint = 1) Then
                                If (_chartParams.CuSumStart <> 0) Then
                                    _scatterTop = _chartParams.CusumH / 2 'head start for tabular CUSUM
                                    _lowerCusumSum = _chartParams.CusumH / 2 'head start for tabular CUSUM
                                End If
                                firstPoint = 0
                            End If

                            ' Example: xbar 11, center 10, sigma 0.5 gives 2. With K 0.5 and
                            ' previous sums 0, the upper sum becomes 1.5 and the lower sum max(0,
                            ' -2.5) = 0.
                            _blockArea = (_xbarPoints(_currentIndex).xbar - _chartParams.XCenter(_currentSubgroup)) / _chartParams.XSigma(_currentSubgroup)
                            _scatterTop = MathHelper.Max(0, _blockArea - _chartParams.CuSumK + _scatterTop) 'cusum for bar
                            _lowerCusumSum = MathHelper.Max(0, -_blockArea - _chartParams.CuSumK + _lowerCusumSum) 'cusum for bar
                            _xbarPoints(_currentIndex).Cusum.Upper = _scatterTop             'fill cusum
                            _xbarPoints(_currentIndex).Cusum.Lower = -_lowerCusumSum             'fill cusum
                            MathHelper.WidenRange(_scatterTop, _lowerCusumBound, _shearAreaY)
                            MathHelper.WidenRange(-_lowerCusumSum, _lowerCusumBound, _shearAreaY)
                            ' The value stored above is the one past CusumH. Only the sum carried
                            ' to the next point is reset: to 0 when CuSumRestart is 0, to CusumH/2
                            ' when it is 1, and left unchanged for any other value.
                            If (_scatterTop > _chartParams.CusumH) Then  'does the cusum exceed the control limit(cusum > MaxH) 
                                If (_chartParams.CuSumRestart = 0) Then    'Reset Cusum
                                    _scatterTop = 0
                                Else
                                    If (_chartParams.CuSumRestart = 1) Then
                                        _scatterTop = _chartParams.CusumH / 2  'head start restart if exceeded
                                    End If

                                End If
                            End If

                            If (_lowerCusumSum > _chartParams.CusumH) Then
                                If (_chartParams.CuSumRestart = 0) Then
                                    _lowerCusumSum = 0             'restart,not a head start
                                Else
                                    If (_chartParams.CuSumRestart = 1) Then
                                        _lowerCusumSum = _chartParams.CusumH / 2  'head start restart if exceeded
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                ProgressReporter.DoEvents()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Skipped entirely when _scatterIndex is 0. Otherwise it writes each point's mean, and either
    ''' its range or its SD, by the point's Row.
    ''' </summary>
    Private Sub RecomputeSubgroupStats()
        If (_scatterIndex = 0) Then
            Return
        End If

        'Start of computing adjusted means, ranges, SDs
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(49))
        ' Uses the _plotGridCount field as its loop counter, so its value after the loop is
        ' obscount + 1.
        _groupIndices(1) = 1
        For _plotGridCount = 1 To _chartParams.obscount
            If (_plotGridCount Mod 1000 = 0) Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & _plotGridCount)
            End If
            CellWriter.WriteStorageValue(_xbarPoints(_plotGridCount).xbar, 1, 1, _xbarPoints(_plotGridCount).Row, _groupIndices, _scatterIndexTable)
            ' RangeChart 0 sends the range, and any other value sends the SD. This matches the
            ' branch in ComputeControlLimits.
            If (_chartParams.RangeChart = 0) Then
                CellWriter.WriteStorageValue(_xbarPoints(_plotGridCount).Range, 2, 1, _xbarPoints(_plotGridCount).Row, _groupIndices, _scatterIndexTable) ' Branched on XbarS Jul 2017
            Else
                CellWriter.WriteStorageValue(_xbarPoints(_plotGridCount).SD, 2, 1, _xbarPoints(_plotGridCount).Row, _groupIndices, _scatterIndexTable)
            End If
        Next
    End Sub

    Private Sub FillTitleBlock()
        _heightData.Ptt.Title = _captions(1)
        _heightData.Ptt.Line1a = _captions(19)
        _heightData.Ptt.Line1b = _blockCaption
        ' A VB string compare in which Nothing counts as "". When there is no subtitle, Line2a and
        ' Line2b keep whatever they held before. Line3 is always cleared.
        If (_chartParams.ReportSubTitle > "") Then
            _heightData.Ptt.Line2a = _captions(122)
            _heightData.Ptt.Line2b = _chartParams.ReportSubTitle
        End If
        _heightData.Ptt.Line3a = ""
        _heightData.Ptt.Line3b = ""
    End Sub

    Private Sub ComputeControlLimits()
        ' With both flags 0 nothing is computed, and the point limits and range fields keep their
        ' earlier values.
        If (_chartParams.PrimaryFlag + _chartParams.SecondaryFlag = 0) Then
            Return
        End If

        _blockMin = -1.7E+308
        _blockMax = -_blockMin
        _eigenValueMin = -1.7E+308
        _eigenValueMax = -_eigenValueMin
        For _currentIndex = 1 To _chartParams.obscount
            If (_currentIndex Mod 1000 = 0) Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & _currentIndex)
            End If

            _currentSubgroup = Math.Abs(_xbarPoints(_currentIndex).Segment)
            ' Points with no observations or with Segment 0 get no limits.
            If ((_xbarPoints(_currentIndex).Count > 0) And (_currentSubgroup > 0)) Then
                ' Standard error of the mean. Example: a value of 2 with Count 4 gives 1, so
                ' PrimaryMult 3 puts the limits at Mean ± 3.
                _scatterScale = _auxiliaryValues(_currentSubgroup, _chartKind) / Math.Sqrt(_xbarPoints(_currentIndex).Count)
                ' FixedMeanInt 0 takes column 1 of _fixedMeanValues, and any other value takes
                ' column 0.
                If (_chartParams.FixedMeanInt = 0) Then
                    _chartParams.Mean(_currentSubgroup) = _fixedMeanValues(_currentSubgroup, 1)
                Else
                    _chartParams.Mean(_currentSubgroup) = _fixedMeanValues(_currentSubgroup, 0)
                End If

                If (_chartParams.PrimaryFlag = 1) Then
                    _limitWidth = _chartParams.PrimaryMult * _scatterScale
                    _xbarPoints(_currentIndex).XPriLimits.Upper = _chartParams.Mean(_currentSubgroup) + _limitWidth
                    _xbarPoints(_currentIndex).XPriLimits.Lower = _chartParams.Mean(_currentSubgroup) - _limitWidth
                    MathHelper.WidenRange(_xbarPoints(_currentIndex).XPriLimits.Upper, _blockMax, _blockMin)
                    MathHelper.WidenRange(_xbarPoints(_currentIndex).XPriLimits.Lower, _blockMax, _blockMin)
                End If

                If (_chartParams.SecondaryFlag = 1) Then
                    _limitWidth = _chartParams.SecondaryMult * _scatterScale
                    _xbarPoints(_currentIndex).XSecLimits.Upper = _chartParams.Mean(_currentSubgroup) + _limitWidth
                    _xbarPoints(_currentIndex).XSecLimits.Lower = _chartParams.Mean(_currentSubgroup) - _limitWidth
                    MathHelper.WidenRange(_xbarPoints(_currentIndex).XSecLimits.Upper, _blockMax, _blockMin)
                    MathHelper.WidenRange(_xbarPoints(_currentIndex).XSecLimits.Lower, _blockMax, _blockMin)
                End If


                ' The mean-chart limits above must be computed first, because this branch replaces
                ' _chartParams.Mean with the range or SD center.
                If (_chartParams.RangeChart = 0) Then 'Branch RANGEorSD
                    _chartParams.Mean(_currentSubgroup) = _centerMatrix(_currentSubgroup, _chartKind) ' Branch on ef and E2 Oct 2011
                    ' A point at MaxCount reuses the stored d3mc or f1mc. Other counts compute the
                    ' factor from their own count.
                    If (_xbarPoints(_currentIndex).Count = _chartParams.MaxCount) Then
                        _d3Factor = _chartParams.d3mc
                    Else
                        _d3Factor = NormalDistribution.GetD3Factor(_xbarPoints(_currentIndex).Count, _loadVector)
                    End If
                    _scatterScale = _d3Factor * _auxiliaryValues(_currentSubgroup, _chartKind)
                Else
                    If (_xbarPoints(_currentIndex).Count = _chartParams.MaxCount) Then
                        _combinedUpperSigma = _chartParams.f1mc
                    Else
                        _countScale = NormalDistribution.GetScaleFactor(_xbarPoints(_currentIndex).Count)
                        _combinedUpperSigma = NormalDistribution.GetF1(_xbarPoints(_currentIndex).Count, _countScale)
                    End If

                    _chartParams.Mean(_currentSubgroup) = _altCenterMatrix(_currentSubgroup, _chartKind)
                    _scatterScale = _combinedUpperSigma * _auxiliaryValues(_currentSubgroup, _chartKind)

                End If
                'Branch RANGEorSD

                If (_chartParams.PrimaryFlag = 1) Then
                    _limitWidth = _chartParams.PrimaryMult * _scatterScale
                    _xbarPoints(_currentIndex).Rprilimits.Upper = _chartParams.Mean(_currentSubgroup) + _limitWidth
                    ' A limit below zero is clamped to 0. Example: center 4, scale 1.5 and
                    ' multiplier 3 give an upper limit of 8.5 and a lower limit of 0 in place of
                    ' -0.5.
                    If ((_chartParams.Mean(_currentSubgroup) - _limitWidth) < 0) Then
                        _xbarPoints(_currentIndex).Rprilimits.Lower = 0 'R or S are always positive
                    Else
                        _xbarPoints(_currentIndex).Rprilimits.Lower = _chartParams.Mean(_currentSubgroup) - _limitWidth
                    End If
                    MathHelper.WidenRange(_xbarPoints(_currentIndex).Rprilimits.Upper, _eigenValueMax, _eigenValueMin)
                    MathHelper.WidenRange(_xbarPoints(_currentIndex).Rprilimits.Lower, _eigenValueMax, _eigenValueMin)
                End If

                If (_chartParams.SecondaryFlag = 1) Then
                    _limitWidth = _chartParams.SecondaryMult * _scatterScale
                    _xbarPoints(_currentIndex).RSecLimits.Upper = _chartParams.Mean(_currentSubgroup) + _limitWidth
                    If ((_chartParams.Mean(_currentSubgroup) - _limitWidth) < 0) Then
                        _xbarPoints(_currentIndex).RSecLimits.Lower = 0
                    Else
                        _xbarPoints(_currentIndex).RSecLimits.Lower = _chartParams.Mean(_currentSubgroup) - _limitWidth
                    End If
                    MathHelper.WidenRange(_xbarPoints(_currentIndex).RSecLimits.Upper, _eigenValueMax, _eigenValueMin)
                    MathHelper.WidenRange(_xbarPoints(_currentIndex).RSecLimits.Lower, _eigenValueMax, _eigenValueMin)
                End If

            End If

        Next
        ProgressReporter.DoEvents()

    End Sub

End Class
End Namespace
