' Computes per-subgroup control limits for the range or standard-deviation chart and for the X-bar
' chart, then builds the enabled plots. Each limit method loops over subgroups 1 to SubgroupCount,
' writes centre, sigma and limit values into the Parameters arrays, and passes the subgroup's
' coefficient arrays to ControlChartRules.FitSegmentRegression. The methods also share running
' axis bounds: ChartMin/ChartMax or RangeMin/RangeMax for the range or standard-deviation chart,
' and _etaFactor/_kappaFactor for X-bar. These bounds are only ever widened, so whatever values
' they hold on entry act as their starting extent.
Imports FENBEFEN

Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder

    Private Sub ComputeControlLimits()
        ' Each subgroup has its own minimum count, so the factors are looked up again on every
        ' pass.
        For CurrentSubgroup = 1 To SubgroupCount
            ' RangeChart = 0 takes the range-chart branch; any other value takes the
            ' standard-deviation branch.
            If Parameters.RangeChart = 0 Then
                D3Factor = Parameters.d3mc
                LowerBase = BaseValue
                UpperScale = NormalDistribution.GetD3(Parameters.mincount(CurrentSubgroup), LowerBoundBuffer)
                UpperBase = NormalDistribution.GetD2(Parameters.mincount(CurrentSubgroup), LowerLimitBuffer)
                SpreadError = MathHelper.Max(LowerBase, UpperBase)
                CenterLine = CenterFactors(CurrentSubgroup, ColumnIndex)
                ' DeltaLower (fixed factor times scale) sets the primary limits; SigmaUpper, the
                ' larger of DeltaLower and DeltaUpper, sets the secondary limits.
                DeltaLower = D3Factor * Scales(CurrentSubgroup, ColumnIndex)
                DeltaUpper = UpperScale * Scales(CurrentSubgroup, ColumnIndex)
                SigmaUpper = MathHelper.Max(DeltaLower, DeltaUpper)
                ' MinLimit and MaxLimit capture the axis bounds before this subgroup's limits can
                ' widen them.
                MinLimit = ChartMin
                MaxLimit = ChartMax
            Else
                PreviousMean = CurrentMean
                F1Factor = Parameters.f1mc
                AdjustedMean = NormalDistribution.StdevFactor(Parameters.mincount(CurrentSubgroup))
                AdjustedUpperError = NormalDistribution.StdevErrorFactor(Parameters.mincount(CurrentSubgroup), AdjustedMean)
                MeanError = MathHelper.Max(PreviousMean, AdjustedMean)
                UpperMeanError = MathHelper.Max(F1Factor, AdjustedUpperError)
                CenterLine = BottomValues(CurrentSubgroup, ColumnIndex)
                DeltaLower = F1Factor * Scales(CurrentSubgroup, ColumnIndex)
                DeltaUpper = AdjustedUpperError * Scales(CurrentSubgroup, ColumnIndex)
                SigmaUpper = MathHelper.Max(DeltaLower, DeltaUpper)
                MinLimit = RangeMin
                MaxLimit = RangeMax
            End If
            ' Centre and sigma are stored whether or not any limit multiplier is set.
            Parameters.rcenter(CurrentSubgroup) = CenterLine
            Parameters.rsigma(CurrentSubgroup) = SigmaUpper
            If Parameters.PrimaryMult <> 0 Then
                ' For example, centre 10, PrimaryMult 3 and DeltaLower 2 give limits 4 and 16; a
                ' ChartMax of 15 then grows to 16.
                UpperLimit = CenterLine + Parameters.PrimaryMult * DeltaLower
                LowerLimit = CenterLine - Parameters.PrimaryMult * DeltaLower
                If Parameters.RangeChart = 0 Then
                    If ChartMax < UpperLimit Then
                        ChartMax = UpperLimit
                    End If
                    If ChartMin > LowerLimit Then
                        ChartMin = LowerLimit
                    End If
                    ' Only the active chart's limit pair is filled; the other pair is set to 0 for
                    ' this subgroup.
                    Parameters.rbarLow(CurrentSubgroup) = LowerLimit
                    Parameters.rbarUp(CurrentSubgroup) = UpperLimit
                    Parameters.sbarLow(CurrentSubgroup) = 0
                    Parameters.sbarUp(CurrentSubgroup) = 0
                Else
                    If RangeMax < UpperLimit Then
                        RangeMax = UpperLimit
                    End If
                    If RangeMin > LowerLimit Then
                        RangeMin = LowerLimit
                    End If
                    Parameters.rbarLow(CurrentSubgroup) = 0
                    Parameters.rbarUp(CurrentSubgroup) = 0
                    Parameters.sbarLow(CurrentSubgroup) = LowerLimit
                    Parameters.sbarUp(CurrentSubgroup) = UpperLimit
                End If
            End If
            ProgressReporter.DoEvents()
            ' Secondary limits only widen the axis bounds and are not stored per subgroup.
            If Parameters.SecondaryFlag <> 0 Then
                UpperLimit = CenterLine + Parameters.SecondaryMult * SigmaUpper
                LowerLimit = CenterLine - Parameters.SecondaryMult * SigmaUpper
                If Parameters.RangeChart = 0 Then
                    If ChartMax < UpperLimit Then
                        ChartMax = UpperLimit
                    End If
                    If ChartMin > LowerLimit Then
                        ChartMin = LowerLimit
                    End If
                Else
                    If RangeMax < UpperLimit Then
                        RangeMax = UpperLimit
                    End If
                    If RangeMin > LowerLimit Then
                        RangeMin = LowerLimit
                    End If
                End If
            End If
            ' The range-chart coefficient arrays arbar and brbar for this subgroup are passed on.
            ControlChartRules.FitSegmentRegression(CurrentSubgroup, Parameters.obscount, Parameters.ChartType, Parameters.RangeChart, XbarTypes, Parameters.arbar(CurrentSubgroup), Parameters.brbar(CurrentSubgroup), _panel)
            ProgressReporter.DoEvents()
        Next
    End Sub

    Private Sub ComputeXbarLimits()
        ' Specification limits are passed to WidenRange with the X-bar bounds before any
        ' subgroup's limits are added.
        If Parameters.showspecs = 1 Then
            If Parameters.UpperSpecFlag = -1 Then
                MathHelper.WidenRange(Parameters.UpperSpec, _etaFactor, _kappaFactor)
            End If
            If Parameters.LowerSpecFlag <> 0 Then
                MathHelper.WidenRange(Parameters.LowerSpec, _etaFactor, _kappaFactor)
            End If
        End If
        ' Sigma is divided by the square root of the largest count, so every subgroup uses the
        ' same divisor.
        _pileDiameter = Math.Sqrt(Parameters.MaxCount)
        For CurrentSubgroup = 1 To SubgroupCount
            ' Column 0 of _centerLineTable is used when FixedMeanInt is set; otherwise column 1.
            If Parameters.FixedMeanInt <> 0 Then
                CenterLine = _centerLineTable(CurrentSubgroup, 0)
            Else
                CenterLine = _centerLineTable(CurrentSubgroup, 1)
            End If
            Parameters.XCenter(CurrentSubgroup) = CenterLine
            Parameters.XSigma(CurrentSubgroup) = Scales(CurrentSubgroup, ColumnIndex) / _pileDiameter
            If Parameters.PrimaryMult <> 0 Then
                Parameters.xbarUp(CurrentSubgroup) = CenterLine + Parameters.PrimaryMult * Parameters.XSigma(CurrentSubgroup)
                Parameters.xbarLow(CurrentSubgroup) = CenterLine - Parameters.PrimaryMult * Parameters.XSigma(CurrentSubgroup)
                ' The axis bound uses the subgroup's own minimum count, not MaxCount. For example,
                ' a scale of 4, MaxCount 16 and mincount 4 give XSigma 1, so with PrimaryMult 3
                ' the stored limits are centre ± 3, while the bound reaches centre ± 6.
                _residualNorm = Parameters.PrimaryMult * Scales(CurrentSubgroup, ColumnIndex) / Math.Sqrt(Parameters.mincount(CurrentSubgroup))
                ' _kappaFactor keeps the highest upper extent and _etaFactor the lowest lower
                ' extent seen across subgroups.
                If _kappaFactor < CenterLine + _residualNorm Then
                    _kappaFactor = CenterLine + _residualNorm
                End If
                If _etaFactor > CenterLine - _residualNorm Then
                    _etaFactor = CenterLine - _residualNorm
                End If
            End If
            If Parameters.SecondaryFlag <> 0 Then
                ' These fields are overwritten on each pass, so after the loop they hold only the
                ' last subgroup's values.
                _secondaryUpper = CenterLine + Parameters.SecondaryMult * Parameters.XSigma(CurrentSubgroup)
                _secondaryLower = CenterLine - Parameters.SecondaryMult * Parameters.XSigma(CurrentSubgroup)
                _residualNorm = Parameters.SecondaryMult * Scales(CurrentSubgroup, ColumnIndex) / Math.Sqrt(Parameters.mincount(CurrentSubgroup))
                If _kappaFactor < CenterLine + _residualNorm Then
                    _kappaFactor = CenterLine + _residualNorm
                End If
                If _etaFactor > CenterLine - _residualNorm Then
                    _etaFactor = CenterLine - _residualNorm
                End If
            End If
            ' The X-bar coefficient arrays axbar and bxbar are passed here, where the range method
            ' passes arbar and brbar.
            ControlChartRules.FitSegmentRegression(CurrentSubgroup, Parameters.obscount, Parameters.ChartType, Parameters.RangeChart, XbarTypes, Parameters.axbar(CurrentSubgroup), Parameters.bxbar(CurrentSubgroup), _panel)
        Next
    End Sub

    Private Sub ShowPlots()
        ' Caption 46 is appended to the notes before any plot is built.
        NoteWriter.AppendText(_panel.RichTextBox_Notes, Captions(46))
        If Parameters.ShowXBARplot <> 0 Then
            ' _chartWidth is reset to 1 before each builder, so one plot's width setting is not
            ' carried into the other.
            _chartWidth = 1
            BuildPlotLines()
        End If
        If Parameters.ShowRplot <> 0 Then
            _chartWidth = 1
            BuildChartLines()
        End If
    End Sub
End Class
End Namespace
