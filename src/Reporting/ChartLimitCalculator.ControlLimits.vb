' Computes per-segment limits for a range or sigma chart and for a mean chart, then counts
' subgroups that trip the chart rules. Each routine loops over segments 1 to SubgroupCount and
' writes center, sigma and band values into Parameters arrays indexed by segment. Along the way it
' widens shared extents (the MaxUpperRange/MinLowerRange pairs and _plotMin/_plotMax) so the axes
' cover every band. Both limit routines call FitSegmentRegression once per segment.
' CountRunExceptions passes the same Parameters and matrices to ApplyChartRules and tallies the
' rule hits it reports.
Namespace Reporting
    Partial Friend NotInheritable Class ChartLimitCalculator

        Private Sub ComputeRangeLimits()
            For Row = 1 To SubgroupCount
                ' RangeChart = 0 takes the range branch, built on d3mc and the GetD3 factor. Any
                ' other value takes the sigma branch, built on f1mc and GetF1.
                If Parameters.RangeChart = 0 Then
                    ChartSigma = Parameters.d3mc
                    PrevSigma = PrevRangeValue
                    MinCountMean = NormalDistribution.GetD3(Parameters.mincount(Row), MinCountScale)
                    PrevRangeSigma = NormalDistribution.GetD2(Parameters.mincount(Row), MinCountWeights)
                    RangeSigmaEstimate = MathHelper.Max(PrevSigma, PrevRangeSigma)
                    CenterLine = CenterMatrix(Row, Column)
                    ' The primary band uses only SigmaSpan, while the secondary band uses
                    ' SigmaLine, the larger of the two spans. For example, with a scale of 2, d3mc
                    ' 0.8 and a GetD3 result of 0.9, SigmaSpan is 1.6 and SigmaLine is 1.8.
                    SigmaSpan = ChartSigma * ScaleMatrix(Row, Column)
                    SigmaSpanSecond = MinCountMean * ScaleMatrix(Row, Column)
                    SigmaLine = MathHelper.Max(SigmaSpan, SigmaSpanSecond)
                    ' These take the running extents before this segment's bands widen them below.
                    SecondaryCenterAlt = MinLowerRange
                    SecondaryRangeAlt = MaxUpperRange
                Else
                    PreviousCenter = LastCenter
                    F1Center = Parameters.f1mc
                    AdjustedFactor = NormalDistribution.AdjustmentFactor(Parameters.mincount(Row))
                    F1Scale = NormalDistribution.GetF1(Parameters.mincount(Row), AdjustedFactor)
                    AdjustedMeanRatio = MathHelper.Max(PreviousCenter, AdjustedFactor)
                    F1Mean = MathHelper.Max(F1Center, F1Scale)
                    CenterLine = MeanMatrix(Row, Column)
                    SigmaSpan = F1Center * ScaleMatrix(Row, Column)
                    SigmaSpanSecond = F1Scale * ScaleMatrix(Row, Column)
                    SigmaLine = MathHelper.Max(SigmaSpan, SigmaSpanSecond)
                    SecondaryCenterAlt = MinLowerRangeAlt
                    SecondaryRangeAlt = MaxUpperRangeAlt
                End If
                ' SigmaLine, not SigmaSpan, is the sigma stored for the segment.
                Parameters.rcenter(Row) = CenterLine
                Parameters.rsigma(Row) = SigmaLine
                '
                'set up the limit defaults
                '
                If Parameters.PrimaryMult <> 0 Then
                    ' For example, CenterLine 10, PrimaryMult 3 and SigmaSpan 1.6 give bands of
                    ' 14.8 and 5.2.
                    UpperBand = CenterLine + Parameters.PrimaryMult * SigmaSpan
                    LowerBand = CenterLine - Parameters.PrimaryMult * SigmaSpan
                    ' Only one pair of bar arrays is filled per segment. The pair for the other
                    ' chart kind is set to zero.
                    If Parameters.RangeChart = 0 Then
                        If MaxUpperRange < UpperBand Then MaxUpperRange = UpperBand
                        If MinLowerRange > LowerBand Then MinLowerRange = LowerBand
                        Parameters.rbarLow(Row) = LowerBand
                        Parameters.rbarUp(Row) = UpperBand
                        Parameters.sbarLow(Row) = 0
                        Parameters.sbarUp(Row) = 0
                    Else
                        If MaxUpperRangeAlt < UpperBand Then MaxUpperRangeAlt = UpperBand
                        If MinLowerRangeAlt > LowerBand Then MinLowerRangeAlt = LowerBand
                        Parameters.rbarLow(Row) = 0
                        Parameters.rbarUp(Row) = 0
                        Parameters.sbarLow(Row) = LowerBand
                        Parameters.sbarUp(Row) = UpperBand
                    End If
                End If
                ProgressReporter.DoEvents()
                ' Secondary bands only widen the running extents; they are not stored per segment.
                If Parameters.SecondaryFlag <> 0 Then
                    UpperBand = CenterLine + Parameters.SecondaryMult * SigmaLine
                    LowerBand = CenterLine - Parameters.SecondaryMult * SigmaLine

                    If Parameters.RangeChart = 0 Then
                        If MaxUpperRange < UpperBand Then MaxUpperRange = UpperBand
                        If MinLowerRange > LowerBand Then MinLowerRange = LowerBand
                    Else
                        If MaxUpperRangeAlt < UpperBand Then MaxUpperRangeAlt = UpperBand
                        If MinLowerRangeAlt > LowerBand Then MinLowerRangeAlt = LowerBand
                    End If
                End If
                ' Passes this segment's arbar and brbar entries, after the bands above are set.
                ControlChartRules.FitSegmentRegression(Row, Parameters.obscount, Parameters.ChartType, Parameters.RangeChart, Subgroups, Parameters.arbar(Row), Parameters.brbar(Row), _panel)
                ProgressReporter.DoEvents()
            Next Row

        End Sub

        ''' <summary>
        ''' Spec lines widen the plot extents first, so the axis range includes them before any
        ''' limit is considered. The upper spec counts only when its flag is -1; the lower spec
        ''' counts for any nonzero flag.
        ''' </summary>
        Private Sub ComputeControlLimits()
            '
            'add the specs
            '
            If Parameters.showspecs = 1 Then
                If Parameters.UpperSpecFlag = -1 Then
                    MathHelper.WidenRange(Parameters.UpperSpec, _plotMin, _plotMax)
                End If
                If Parameters.LowerSpecFlag <> 0 Then
                    MathHelper.WidenRange(Parameters.LowerSpec, _plotMin, _plotMax)
                End If
            End If

            ' XSigma divides by the square root of the largest count, but the plot extent below
            ' divides by this segment's mincount. For example, with a scale of 4, MaxCount 16 and
            ' mincount 4 at multiplier 3, the stored limits sit 3 from center while the extent
            ' grows by 6.
            _momentum = Math.Sqrt(Parameters.MaxCount)

            For Row = 1 To SubgroupCount
                ' A nonzero FixedMeanInt takes the center from column 0; otherwise it comes from
                ' column 1.
                If Parameters.FixedMeanInt <> 0 Then
                    CenterLine = MeanStdMatrix(Row, 0)
                Else
                    CenterLine = MeanStdMatrix(Row, 1)
                End If
                Parameters.XCenter(Row) = CenterLine
                Parameters.XSigma(Row) = ScaleMatrix(Row, Column) / _momentum

                If Parameters.PrimaryMult <> 0 Then
                    Parameters.xbarUp(Row) = CenterLine + Parameters.PrimaryMult * Parameters.XSigma(Row)
                    Parameters.xbarLow(Row) = CenterLine - Parameters.PrimaryMult * Parameters.XSigma(Row)
                    _limitDelta = Parameters.PrimaryMult * ScaleMatrix(Row, Column) / Math.Sqrt(Parameters.mincount(Row))
                    If _plotMax < CenterLine + _limitDelta Then
                        _plotMax = CenterLine + _limitDelta
                    End If
                    If _plotMin > CenterLine - _limitDelta Then
                        _plotMin = CenterLine - _limitDelta
                    End If
                End If

                If Parameters.SecondaryFlag <> 0 Then
                    ' Secondary limits go only into these fields, not into Parameters; they also
                    ' widen the plot extent.
                    _centerOffset = CenterLine + Parameters.SecondaryMult * Parameters.XSigma(Row)
                    _secondaryLower = CenterLine - Parameters.SecondaryMult * Parameters.XSigma(Row)
                    _limitDelta = Parameters.SecondaryMult * ScaleMatrix(Row, Column) / Math.Sqrt(Parameters.mincount(Row))
                    If _plotMax < CenterLine + _limitDelta Then
                        _plotMax = CenterLine + _limitDelta
                    End If
                    If _plotMin > CenterLine - _limitDelta Then
                        _plotMin = CenterLine - _limitDelta
                    End If

                End If
                ' Passes this segment's axbar and bxbar entries.
                ControlChartRules.FitSegmentRegression(Row, Parameters.obscount, Parameters.ChartType, Parameters.RangeChart, Subgroups, Parameters.axbar(Row), Parameters.bxbar(Row), _panel)
            Next Row

        End Sub

        ''' <summary>
        ''' Starts NumExceptions at zero and scans every subgroup once per segment. Only the first
        ''' _tickCount rule bins are examined: 1 when runs are off, 7 when they are on.
        ''' </summary>
        Private Sub CountRunExceptions()
            NoteWriter.AppendText(_panel.RichTextBox_Notes, _labels(136))
            Parameters.NumExceptions = 0
            If Parameters.UseRuns = 0 Then
                _tickCount = 1
            Else
                _tickCount = 7
            End If
            For Row = 1 To SubgroupCount
                ' The moving-average and EWMA state is reset at the start of each segment, so
                ' state from the previous segment is not carried into this one's rule checks.
                Parameters.EwmaFirstFlag = 0
                Parameters.Newma = 0
                Parameters.NewmaR = 0
                Parameters.Nma = 0
                For SubgroupIndex = 1 To Parameters.obscount
                    ' Every 1000th subgroup yields to the UI and appends a progress note.
                    If SubgroupIndex Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & SubgroupIndex)
                    End If

                    ' A subgroup belongs to a segment by the absolute value of Segment, so
                    ' negative segment numbers match too.
                    If Row = Math.Abs(Subgroups(SubgroupIndex).Segment) Then

                        ControlChartRules.ApplyChartRules(Row, SubgroupIndex, Column, Parameters, MeanStdMatrix, ScaleMatrix, CenterMatrix, MeanMatrix, Subgroups, _plotBins, _panel)
                        ' The first nonzero bin wins. For example, if bins 3 and 5 are set, the
                        ' run number becomes 3. ChartType 1 records it in Xruns; any other type
                        ' records it in Rruns.
                        For _seriesCount = 1 To _tickCount
                            If _plotBins(_seriesCount) <> 0 Then
                                If (Parameters.ChartType = 1) Then
                                    Subgroups(SubgroupIndex).Xruns = _seriesCount
                                    Exit For
                                Else
                                    Subgroups(SubgroupIndex).Rruns = _seriesCount
                                    Exit For
                                End If
                            End If
                        Next _seriesCount
                        ' Neither run field is cleared here, so a value set before this call also
                        ' counts as an exception.
                        If Subgroups(SubgroupIndex).Xruns <> 0 Or Subgroups(SubgroupIndex).Rruns <> 0 Then
                            Parameters.NumExceptions += 1
                        End If
                    End If
                Next SubgroupIndex

                ProgressReporter.DoEvents()

            Next Row
        End Sub
    End Class
End Namespace
