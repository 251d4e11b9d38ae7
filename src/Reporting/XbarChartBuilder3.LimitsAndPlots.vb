' Computes per-section control limits for the range or sigma chart and for the mean chart, then
' shows the selected plots. Both limit routines loop over sections 1 to SecondStage. They read
' spread values from FirstMatrix at the current ColumnCursor, write per-section centers, sigmas
' and limits into _chartParams, and push class-level running extremes outward so the plot axes
' cover every limit. Each section ends with a segment regression fit. ShowPlots only draws, so the
' limit routines are expected to have run first.
Namespace Reporting
    Partial Friend NotInheritable Class XbarChartBuilder3

        Private Sub ComputeLimits()
            ' Each pass picks one statistic family from RangeChart. A value of 0 takes the
            ' CenterTable and d3mc branch; any other value takes the MeanTable and f1mc branch.
            For FirstSection = 1 To SecondStage
                If _chartParams.RangeChart = 0 Then
                    D3Multiplier = _chartParams.d3mc
                    GapValue = SigmaBase
                    InterceptValue = NormalDistribution.GetSpreadFactor(_chartParams.mincount(FirstSection), SpreadTable)
                    CenterValue = NormalDistribution.GetD2(_chartParams.mincount(FirstSection), SampleValues)
                    SigmaCombined = MathHelper.Max(GapValue, CenterValue)
                    CenterValue2 = CenterTable(FirstSection, ColumnCursor)
                    ' Both deltas scale the same FirstMatrix cell. BiasValue keeps the larger one
                    ' and is stored as rsigma.
                    LimitDeltaPrimary = D3Multiplier * FirstMatrix(FirstSection, ColumnCursor)
                    LimitDeltaSecondary = InterceptValue * FirstMatrix(FirstSection, ColumnCursor)
                    BiasValue = MathHelper.Max(LimitDeltaPrimary, LimitDeltaSecondary)
                    ' This copies the running extremes as they stood before this section updates
                    ' them.
                    SavedMinLower = FourthAmount
                    SavedMaxUpper = MaxUpperLimit
                Else
                    DeviationValue = BaseCenter
                    DriftValue = _chartParams.f1mc
                    RoundedSigma = NormalDistribution.GetC4Factor(_chartParams.mincount(FirstSection))
                    NoiseValue = NormalDistribution.GetC4Spread(_chartParams.mincount(FirstSection), RoundedSigma)
                    CenterSpreadA = MathHelper.Max(DeviationValue, RoundedSigma)
                    ShiftValue = MathHelper.Max(DriftValue, NoiseValue)
                    CenterValue2 = MeanTable(FirstSection, ColumnCursor)
                    LimitDeltaPrimary = DriftValue * FirstMatrix(FirstSection, ColumnCursor)
                    LimitDeltaSecondary = NoiseValue * FirstMatrix(FirstSection, ColumnCursor)
                    BiasValue = MathHelper.Max(LimitDeltaPrimary, LimitDeltaSecondary)
                    SavedMinLower = MinSecondaryLower
                    SavedMaxUpper = FirstPeak
                End If
                _chartParams.rcenter(FirstSection) = CenterValue2
                _chartParams.rsigma(FirstSection) = BiasValue
                ' Primary limits are center plus or minus PrimaryMult times the primary delta. For
                ' example, center 10, PrimaryMult 3 and delta 2 give limits 16 and 4.
                If _chartParams.PrimaryMult <> 0 Then
                    FourthRatio = CenterValue2 + _chartParams.PrimaryMult * LimitDeltaPrimary
                    LowerLimit = CenterValue2 - _chartParams.PrimaryMult * LimitDeltaPrimary
                    ' Only the active family's limit arrays get values; the other family's pair is
                    ' set to 0 for this section. The running extremes only ever move outward, so
                    ' their values on entry act as the starting bounds.
                    If _chartParams.RangeChart = 0 Then
                        If MaxUpperLimit < FourthRatio Then
                            MaxUpperLimit = FourthRatio
                        End If
                        If FourthAmount > LowerLimit Then
                            FourthAmount = LowerLimit
                        End If
                        _chartParams.rbarLow(FirstSection) = LowerLimit
                        _chartParams.rbarUp(FirstSection) = FourthRatio
                        _chartParams.sbarLow(FirstSection) = 0
                        _chartParams.sbarUp(FirstSection) = 0
                    Else
                        If FirstPeak < FourthRatio Then
                            FirstPeak = FourthRatio
                        End If
                        If MinSecondaryLower > LowerLimit Then
                            MinSecondaryLower = LowerLimit
                        End If
                        _chartParams.rbarLow(FirstSection) = 0
                        _chartParams.rbarUp(FirstSection) = 0
                        _chartParams.sbarLow(FirstSection) = LowerLimit
                        _chartParams.sbarUp(FirstSection) = FourthRatio
                    End If
                End If
                ProgressReporter.DoEvents()
                ' Secondary limits use the larger BiasValue and are not stored per section. They
                ' only widen the running extremes, which keeps both limit sets on the plot.
                If _chartParams.SecondaryFlag <> 0 Then
                    FourthRatio = CenterValue2 + _chartParams.SecondaryMult * BiasValue
                    LowerLimit = CenterValue2 - _chartParams.SecondaryMult * BiasValue
                    If _chartParams.RangeChart = 0 Then
                        If MaxUpperLimit < FourthRatio Then
                            MaxUpperLimit = FourthRatio
                        End If
                        If FourthAmount > LowerLimit Then
                            FourthAmount = LowerLimit
                        End If
                    Else
                        If FirstPeak < FourthRatio Then
                            FirstPeak = FourthRatio
                        End If
                        If MinSecondaryLower > LowerLimit Then
                            MinSecondaryLower = LowerLimit
                        End If
                    End If
                End If
                ' The fit runs whether or not any limits were computed, and writes its results
                ' through the arbar and brbar entries for this section.
                ControlChartRules.FitSegmentRegression(FirstSection, _chartParams.obscount, _chartParams.ChartType, _chartParams.RangeChart, BarTypes, _chartParams.arbar(FirstSection), _chartParams.brbar(FirstSection), _panelForm)
                ProgressReporter.DoEvents()
            Next
        End Sub

        Private Sub ComputeChartLimits()
            ' The upper spec is passed only when UpperSpecFlag is exactly -1, while any nonzero
            ' LowerSpecFlag passes the lower spec. Both go in with the current low and high axis
            ' bounds.
            If _chartParams.showspecs = 1 Then
                If _chartParams.UpperSpecFlag = -1 Then
                    MathHelper.WidenRange(_chartParams.UpperSpec, SixthSpread, FifthSpread)
                End If
                If _chartParams.LowerSpecFlag <> 0 Then
                    MathHelper.WidenRange(_chartParams.LowerSpec, SixthSpread, FifthSpread)
                End If
            End If
            ' One divisor from MaxCount serves all sections, so MaxCount must be positive. For
            ' example, FirstMatrix 4 and MaxCount 16 give XSigma 1.
            StressValue = Math.Sqrt(_chartParams.MaxCount)
            For FirstSection = 1 To SecondStage
                ' A nonzero FixedMeanInt takes the center from column 0 of SecondTable; otherwise
                ' it comes from column 1.
                If _chartParams.FixedMeanInt <> 0 Then
                    CenterValue2 = SecondTable(FirstSection, 0)
                Else
                    CenterValue2 = SecondTable(FirstSection, 1)
                End If
                _chartParams.XCenter(FirstSection) = CenterValue2
                _chartParams.XSigma(FirstSection) = FirstMatrix(FirstSection, ColumnCursor) / StressValue
                If _chartParams.PrimaryMult <> 0 Then
                    _chartParams.xbarUp(FirstSection) = CenterValue2 + _chartParams.PrimaryMult * _chartParams.XSigma(FirstSection)
                    _chartParams.xbarLow(FirstSection) = CenterValue2 - _chartParams.PrimaryMult * _chartParams.XSigma(FirstSection)
                    ' Axis growth divides by the section's own mincount rather than MaxCount. In
                    ' the example above, mincount 4 and PrimaryMult 3 give an offset of 3 × 4 / 2
                    ' = 6, against limits of ±3. Smaller subgroups therefore get wider axis room
                    ' than the stored limits.
                    TableOffset = _chartParams.PrimaryMult * FirstMatrix(FirstSection, ColumnCursor) / Math.Sqrt(_chartParams.mincount(FirstSection))
                    If FifthSpread < CenterValue2 + TableOffset Then
                        FifthSpread = CenterValue2 + TableOffset
                    End If
                    If SixthSpread > CenterValue2 - TableOffset Then
                        SixthSpread = CenterValue2 - TableOffset
                    End If
                End If
                If _chartParams.SecondaryFlag <> 0 Then
                    ' SeventhPeak and SixthPeak are overwritten in each section, so only the last
                    ' section's secondary values remain after the loop.
                    SeventhPeak = CenterValue2 + _chartParams.SecondaryMult * _chartParams.XSigma(FirstSection)
                    SixthPeak = CenterValue2 - _chartParams.SecondaryMult * _chartParams.XSigma(FirstSection)
                    TableOffset = _chartParams.SecondaryMult * FirstMatrix(FirstSection, ColumnCursor) / Math.Sqrt(_chartParams.mincount(FirstSection))
                    If FifthSpread < CenterValue2 + TableOffset Then
                        FifthSpread = CenterValue2 + TableOffset
                    End If
                    If SixthSpread > CenterValue2 - TableOffset Then
                        SixthSpread = CenterValue2 - TableOffset
                    End If
                End If
                ControlChartRules.FitSegmentRegression(FirstSection, _chartParams.obscount, _chartParams.ChartType, _chartParams.RangeChart, BarTypes, _chartParams.axbar(FirstSection), _chartParams.bxbar(FirstSection), _panelForm)
            Next
        End Sub

        Private Sub ShowPlots()
            ' The note text is appended before any drawing starts.
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, LabelTexts(46))
            If _chartParams.ShowXBARplot <> 0 Then
                ' FirstStage is reset to 1 before each drawing call, so the second plot starts
                ' from the same stage value as the first.
                FirstStage = 1
                RenderChart()
            End If
            If _chartParams.ShowRplot <> 0 Then
                FirstStage = 1
                DrawXbarChart()
            End If
        End Sub
    End Class
End Namespace
