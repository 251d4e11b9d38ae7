' Computes process capability statistics for each of the Bins segments of an X-bar chart. For each
' segment it takes a mean and sigma, gathers every non-blank raw value of that segment's included
' points, and derives from them spec-violation percentages, a seven-bin histogram with sigma-based
' bounds, and Cpk and Cp with confidence intervals, all stored in _parameters arrays indexed by
' segment. Raw values are read through CellWriter, one subgroup or record per chart point, and
' collected into Buffer, which is sorted and passed to Sampler's routines. The loop counters
' _rowIndex, _segmentIndex and _rawIndex, as well as Style, Columns and Buffer, are class fields,
' so their last values remain visible to other code. ProgressReporter.DoEvents is called
' throughout the long loops.
Namespace Reporting
    Friend NotInheritable Partial Class XbarChartCalculator

        Private Sub CalculateCapability()
            Dim Blank As Boolean
            NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(135))
            '
            For _rowIndex = 1 To Bins
                ' A nonzero FixedMeanInt takes the mean from column 0 of Correlation, otherwise
                ' from column 1; sigma always comes from the Anchor column of _sigmaTable.
                If _parameters.FixedMeanInt <> 0 Then
                    _parameters.Mean(_rowIndex) = Correlation(_rowIndex, 0)
                Else
                    _parameters.Mean(_rowIndex) = Correlation(_rowIndex, 1)
                End If
                _parameters.Sigma(_rowIndex) = _sigmaTable(_rowIndex, Anchor)
                _parameters.PrcntUs(_rowIndex) = 0
                _parameters.PrcntLs(_rowIndex) = 0
                ' The 3-sigma limits are written only for positive sigma, so with zero sigma they
                ' keep their earlier values; the 4-sigma limits are always written and collapse
                ' onto the mean when sigma is 0.
                If _parameters.Sigma(_rowIndex) > 0 Then
                    _parameters.cl3Lower(_rowIndex) = _parameters.Mean(_rowIndex) - 3 * _parameters.Sigma(_rowIndex)
                    _parameters.cl3upper(_rowIndex) = _parameters.Mean(_rowIndex) + 3 * _parameters.Sigma(_rowIndex)
                End If
                _parameters.cl4lower(_rowIndex) = _parameters.Mean(_rowIndex) - 4 * _parameters.Sigma(_rowIndex)
                _parameters.cl4upper(_rowIndex) = _parameters.Mean(_rowIndex) + 4 * _parameters.Sigma(_rowIndex)
                _parameters.capcount(_rowIndex) = 0
                ' Style counts the values gathered into Buffer for this segment and restarts at 0
                ' for each segment, while Buffer's capacity held in Columns carries over.
                Style = 0
                '
                For _segmentIndex = 1 To _parameters.obscount
                    ' Every 1000th observation yields to the message loop and logs its index as
                    ' progress.
                    If _segmentIndex Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_segmentIndex))
                    End If
                    If XbarPoints(_segmentIndex).Segment = _rowIndex Then
                        ' When runs are in use, a point with a nonzero Xruns value, or failing
                        ' that a nonzero Rruns value, is left out; a point also needs a positive
                        ' Count to contribute.
                        If _parameters.UseRuns = 0 Then
                            Sequence = 0
                        Else
                            Sequence = XbarPoints(_segmentIndex).Xruns
                            If Sequence = 0 Then Sequence = XbarPoints(_segmentIndex).Rruns
                        End If
                        If XbarPoints(_segmentIndex).Count > 0 And Sequence = 0 Then
                            ' InputType 0 reads a subgroup together with per-cell Enabled flags;
                            ' any other type reads a record whose entries map to variable numbers.
                            If _parameters.InputType = 0 Then
                                ReDim Enabled(_parameters.SubgroupSize)
                                CellWriter.ReadSubgroup(XbarPoints(_segmentIndex).Row, _parameters.SubgroupSize, Grid, Enabled, Options, Nodes)
                            Else
                                CellWriter.ReadRecord(XbarPoints(_segmentIndex).Row, _parameters.NumVars, Entries, Options, Nodes)
                            End If
                            For _rawIndex = 1 To _parameters.NumVars
                                If _parameters.InputType = 0 Then
                                    Scale2 = CDbl(Options(_rawIndex))
                                    Blank = Enabled(_rawIndex)
                                Else
                                    Scale2 = CDbl(Options(Entries(_rawIndex).VarNo))
                                    ' For records, a value at or below -1.7E+308 marks a blank
                                    ' cell.
                                    If Scale2 > -1.7E+308 Then
                                        Blank = False
                                    Else
                                        Blank = True
                                    End If
                                End If
                                If Blank = False Then
                                    ' Upper counts require UpperSpecFlag to be exactly -1, while
                                    ' lower counts need only a nonzero LowerSpecFlag; both stay
                                    ' raw counts until they are converted to percentages after the
                                    ' loop.
                                    If _parameters.UpperSpecFlag = -1 Then
                                        If Scale2 > _parameters.UpperSpec Then _parameters.PrcntUs(_rowIndex) = _parameters.PrcntUs(_rowIndex) + 1
                                    End If
                                    If _parameters.LowerSpecFlag <> 0 Then
                                        If Scale2 < _parameters.LowerSpec Then _parameters.PrcntLs(_rowIndex) = _parameters.PrcntLs(_rowIndex) + 1
                                    End If
                                    Style = Style + 1
                                    ' When Buffer is full it grows by 100 slots, and the values
                                    ' already stored are preserved.
                                    If Style > Columns Then
                                        Columns = Columns + 100
                                        ReDim Preserve Buffer(Columns)
                                    End If
                                    Buffer(Style) = Scale2
                                    _parameters.capcount(_rowIndex) = _parameters.capcount(_rowIndex) + 1
                                    ' Cant is the value's z-score, or 0 when sigma is not
                                    ' positive, which puts the value in the centre class.
                                    If _parameters.Sigma(_rowIndex) > 0 Then Cant = (Scale2 - _parameters.Mean(_rowIndex)) / _parameters.Sigma(_rowIndex) Else Cant = 0
                                    ' Adding 5.5 and flooring maps the z-score to one-sigma-wide
                                    ' classes centred on the mean. For example, z 0 gives 5, z 1.2
                                    ' gives Int(670)\100 = 6, and z -3 gives 2. The clamp folds
                                    ' everything beyond about 2.5 sigma into classes 2 and 8.
                                    Threshold = Int(Cant * 100 + 550) \ 100
                                    If Threshold < 2 Then
                                        Threshold = 2
                                    ElseIf Threshold > 8 Then
                                        Threshold = 8
                                    End If
                                    ' Freq is indexed by segment and class 2 to 8, and this method
                                    ' only increments it.
                                    _parameters.Freq(_rowIndex, Threshold) = _parameters.Freq(_rowIndex, Threshold) + 1
                                End If
                            Next _rawIndex
                        End If
                    End If
                Next _segmentIndex
                '
                If Style > 2 Then
                    ' The first Style values are sorted before ComputeWilkProb, which runs only
                    ' with at least three values; AndersonDarling below needs at least eight.
                    ArraySorter.Sort(Style, Buffer)
                    Sampler.ComputeWilkProb(Style, Buffer, Viscosity, Conductivity, ColumnIndex)
                End If
                '
                If Style >= 8 Then Sampler.AndersonDarling(Style, Buffer, 2, Width, Height, ColumnIndex)
                ProgressReporter.DoEvents()
                ' Find bins and their respective bounds.
                If _parameters.capcount(_rowIndex) > 0 Then
                    ' Counts become percentages of the segment's values: 3 values above the upper
                    ' spec out of 60 gives 5.
                    _parameters.PrcntUs(_rowIndex) = _parameters.PrcntUs(_rowIndex) / _parameters.capcount(_rowIndex) * 100
                    _parameters.PrcntLs(_rowIndex) = _parameters.PrcntLs(_rowIndex) / _parameters.capcount(_rowIndex) * 100
                    '
                    Offset = 0 : Threshold = 2
                    ' Classes 2 to 8 map to bins 1 to 7. The outer bins get only their outer
                    ' bound, 2.5 sigma from the mean, while the middle bins take both bounds from
                    ' Spread at Threshold - 1 and Threshold, scaled by sigma around the mean.
                    Do
                        LineCount = Threshold - 1
                        If Threshold = 2 Then
                            Ceiling = -2.5 * _parameters.Sigma(_rowIndex) + _parameters.Mean(_rowIndex)
                            _parameters.bin(_rowIndex, LineCount).Lower = Ceiling
                        Else
                            If Threshold = 8 Then
                                Ceiling = 2.5 * _parameters.Sigma(_rowIndex) + _parameters.Mean(_rowIndex)
                                _parameters.bin(_rowIndex, LineCount).Upper = Ceiling
                            Else
                                Stagnation = Spread(Threshold - 1)
                                Reynolds = Spread(Threshold)
                                Ceiling = Stagnation * _parameters.Sigma(_rowIndex) + _parameters.Mean(_rowIndex)
                                Bandwidth = Reynolds * _parameters.Sigma(_rowIndex) + _parameters.Mean(_rowIndex)
                                _parameters.bin(_rowIndex, LineCount).Lower = Ceiling : _parameters.bin(_rowIndex, LineCount).Upper = Bandwidth
                            End If
                        End If
                        '
                        Offset = Offset + _parameters.Freq(_rowIndex, Threshold)
                        ' Offset totals the class counts, while bincount copies each class count
                        ' into its bin.
                        _parameters.bincount(_rowIndex, LineCount) = _parameters.Freq(_rowIndex, Threshold)
                        Threshold = Threshold + 1
                    Loop While Threshold <= 8
                    '
                    _parameters.bin(_rowIndex, 1).Upper = _parameters.bin(_rowIndex, 2).Lower
                    _parameters.bin(_rowIndex, 7).Lower = _parameters.bin(_rowIndex, 6).Upper
                End If
                ProgressReporter.DoEvents()
                ' Capability indices need a positive sigma; otherwise the cpk and cp fields keep
                ' whatever they already held for this segment.
                If _parameters.Sigma(_rowIndex) > 0 Then
                    If _parameters.LowerSpecFlag <> 0 Then
                        _parameters.zlower(_rowIndex) = (_parameters.LowerSpec - _parameters.Mean(_rowIndex)) / _parameters.Sigma(_rowIndex)
                        ' cpk1 = (mean - LSL)/(3 sigma) and cpk2 = (USL - mean)/(3 sigma); for
                        ' mean 10, sigma 1, LSL 7 and USL 14 they are 1 and 1.333.
                        _parameters.cpk1(_rowIndex) = (-_parameters.zlower(_rowIndex)) / 3
                    End If
                    If _parameters.UpperSpecFlag <> 0 Then
                        _parameters.zupper(_rowIndex) = (_parameters.UpperSpec - _parameters.Mean(_rowIndex)) / _parameters.Sigma(_rowIndex)
                        _parameters.cpk2(_rowIndex) = (_parameters.zupper(_rowIndex)) / 3
                    End If
                    If _parameters.TargetFlag <> 0 Then
                        _parameters.ztarget(_rowIndex) = (_parameters.Target - _parameters.Mean(_rowIndex)) / _parameters.Sigma(_rowIndex)
                    End If
                    '
                    If _parameters.LowerSpecFlag = -1 Or _parameters.UpperSpecFlag = -1 Then
                        If _parameters.LowerSpecFlag = -1 Then
                            If _parameters.UpperSpecFlag = -1 Then
                                If _parameters.cpk1(_rowIndex) < _parameters.cpk2(_rowIndex) Then
                                    _parameters.cpk(_rowIndex) = _parameters.cpk1(_rowIndex)
                                Else
                                    _parameters.cpk(_rowIndex) = _parameters.cpk2(_rowIndex)
                                End If
                            Else
                                _parameters.cpk(_rowIndex) = _parameters.cpk1(_rowIndex)
                            End If
                        Else
                            _parameters.cpk(_rowIndex) = _parameters.cpk2(_rowIndex)
                        End If
                        'capability
                        If _parameters.capcount(_rowIndex) > 1 And _parameters.capcount(_rowIndex) <> 3 Then
                            Inertia = _parameters.capcount(_rowIndex) - 1
                            ' The variance estimate is cpk^2/(2(v-2))*(1+6/v) plus v/(9(v-2))/n,
                            ' with v = n - 1. For n = 31 and Cpk 1 it is about 0.0214 + 0.0038 =
                            ' 0.0253, whose square root, 0.159, is then scaled by the quantile.
                            Ratio = _parameters.cpk(_rowIndex) * _parameters.cpk(_rowIndex) / (2 * (Inertia - 2)) * (1 + 6 / Inertia)
                            Ratio = Ratio + Inertia / (9 * (Inertia - 2)) / _parameters.capcount(_rowIndex)
                            Area = NormalDistribution.ComputeNormalQuantile(SignificanceLevel / 2)
                            Ratio = Area * Math.Sqrt(Math.Abs(Ratio))
                            ' Ratio carries the sign of Area, so cpkLower falls below cpk only
                            ' when the quantile at SignificanceLevel / 2 is negative.
                            _parameters.cpkLower(_rowIndex) = _parameters.cpk(_rowIndex) + Ratio
                            _parameters.cpkUpper(_rowIndex) = _parameters.cpk(_rowIndex) - Ratio
                        End If
                    End If
                    If _parameters.LowerSpecFlag = -1 And _parameters.UpperSpecFlag = -1 Then
                        ' Cp equals (USL - LSL)/(6 sigma), computed through the z-scores; in the
                        ' example it is (4 - -3)/6 = 1.167.
                        _parameters.CP(_rowIndex) = (_parameters.zupper(_rowIndex) - _parameters.zlower(_rowIndex)) / 6
                        If _parameters.capcount(_rowIndex) > 1 Then
                            Inertia = _parameters.capcount(_rowIndex) - 1       'Inertia = Degrees of freedom
                            ' The interval scales Cp by the square root of each chi-square value,
                            ' taken at SignificanceLevel / 2 and at 1 - SignificanceLevel / 2 with
                            ' n - 1 degrees of freedom and divided by those degrees of freedom.
                            Tolerance = NormalDistribution.ChiSquare(SignificanceLevel / 2, _parameters.capcount(_rowIndex) - 1)
                            Moment = NormalDistribution.ChiSquare(1 - SignificanceLevel / 2, _parameters.capcount(_rowIndex) - 1)
                            _parameters.cpLower(_rowIndex) = _parameters.CP(_rowIndex) * Math.Sqrt(Math.Abs(Tolerance / Inertia))
                            _parameters.cpUpper(_rowIndex) = _parameters.CP(_rowIndex) * Math.Sqrt(Math.Abs(Moment / Inertia))
                        End If
                    End If
                End If
                ProgressReporter.DoEvents()
            Next _rowIndex
        End Sub
    End Class
End Namespace
