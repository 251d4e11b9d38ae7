' Computes per-subgroup center lines, sigmas and control limits for the range-or-S chart and the
' X-bar chart, storing them in the shared `_chartParams` arrays. Both loops also widen running
' extremes (`MaxBarUpper`/`MinBarLower`, `RangeUpperBar`/`RangeLowerBar`,
' `_fatigueValue`/`_minLimit`) that later drawing can use to scale an axis. `RefreshCharts` then
' resets `_currentPass` and triggers the plots that are switched on.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder

    Private Sub ComputeControlLimits()
        ' Each subgroup column from 1 to `SubgroupTotal` is processed independently, but the bar
        ' extremes accumulate across all columns, so they end as the widest values seen.
        For ColumnIndex = 1 To SubgroupTotal
            ' `RangeChart = 0` takes center and factors from `CenterTable` with the `d3mc`,
            ' `GetD3` and `GetD2` values; any other value uses `F1CenterTable` with `f1mc`,
            ' `GetC4` and `GetF1`, both keyed by the column's `mincount`.
            If (_chartParams.RangeChart = 0) Then
                D3Factor = _chartParams.d3mc
                CurrentCenterBase = BaseSpread
                LowerFactor = NormalDistribution.GetD3(_chartParams.mincount(ColumnIndex), LowerLimitValues)
                UpperLimit = NormalDistribution.GetD2(_chartParams.mincount(ColumnIndex), MinCountValues)
                SigmaValue = MathHelper.Max(CurrentCenterBase, UpperLimit)
                CenterValue = CenterTable(ColumnIndex, SubIndex)
                SigmaScaledLow = D3Factor * SigmaMultiplierTable(ColumnIndex, SubIndex)
                SigmaScaledUp = LowerFactor * SigmaMultiplierTable(ColumnIndex, SubIndex)
                ' The stored sigma is the larger of the two scaled candidates.
                CurrentSigma = MathHelper.Max(SigmaScaledLow, SigmaScaledUp)
                LowerBarValue = MinBarLower
                UpperBarValue = MaxBarUpper
            Else
                PreviousCenter = BaseCenter
                F1MinCount = _chartParams.f1mc
                AdjustedMinCount = NormalDistribution.GetC4(_chartParams.mincount(ColumnIndex))
                AdjustedSigma = NormalDistribution.GetF1(_chartParams.mincount(ColumnIndex), AdjustedMinCount)
                CenterUpperValue = MathHelper.Max(PreviousCenter, AdjustedMinCount)
                UpperFactor = MathHelper.Max(F1MinCount, AdjustedSigma)
                CenterValue = F1CenterTable(ColumnIndex, SubIndex)
                SigmaScaledLow = F1MinCount * SigmaMultiplierTable(ColumnIndex, SubIndex)
                SigmaScaledUp = AdjustedSigma * SigmaMultiplierTable(ColumnIndex, SubIndex)
                CurrentSigma = MathHelper.Max(SigmaScaledLow, SigmaScaledUp)
                LowerBarValue = RangeLowerBar
                UpperBarValue = RangeUpperBar
            End If
            ' Center and sigma are saved per column before the limits below reuse `CenterValue`.
            _chartParams.rcenter(ColumnIndex) = CenterValue
            _chartParams.rsigma(ColumnIndex) = CurrentSigma

            'R-chart limits
            If (_chartParams.PrimaryMult <> 0) Then
                ' Primary limits scale `SigmaScaledLow`, not the larger `CurrentSigma`; e.g.
                ' center 10, `PrimaryMult` 3, `SigmaScaledLow` 2 gives 16 and 4, and a
                ' `MaxBarUpper` of 15 grows to 16.
                UpperBarTemp = CenterValue + _chartParams.PrimaryMult * SigmaScaledLow
                UpperBarScratch = CenterValue - _chartParams.PrimaryMult * SigmaScaledLow

                If (_chartParams.RangeChart = 0) Then
                    If (MaxBarUpper < UpperBarTemp) Then MaxBarUpper = UpperBarTemp
                    If (MinBarLower > UpperBarScratch) Then MinBarLower = UpperBarScratch
                    _chartParams.rbarLow(ColumnIndex) = UpperBarScratch 'R graph lower the same
                    _chartParams.rbarUp(ColumnIndex) = UpperBarTemp 'R-graph upper
                    ' Only the array pair for the active chart kind is filled; the other pair is
                    ' zeroed for this column.
                    _chartParams.sbarLow(ColumnIndex) = 0
                    _chartParams.sbarUp(ColumnIndex) = 0
                Else
                    If (RangeUpperBar < UpperBarTemp) Then RangeUpperBar = UpperBarTemp
                    If (RangeLowerBar > UpperBarScratch) Then RangeLowerBar = UpperBarScratch
                    _chartParams.rbarLow(ColumnIndex) = 0
                    _chartParams.rbarUp(ColumnIndex) = 0
                    _chartParams.sbarLow(ColumnIndex) = UpperBarScratch
                    _chartParams.sbarUp(ColumnIndex) = UpperBarTemp
                End If
            End If
            ProgressReporter.DoEvents()

            If (_chartParams.SecondaryFlag <> 0) Then 'R-chart
                ' Secondary limits use `CurrentSigma`, and they only widen the extremes; no
                ' per-column array stores them.
                UpperBarTemp = CenterValue + _chartParams.SecondaryMult * CurrentSigma
                UpperBarScratch = CenterValue - _chartParams.SecondaryMult * CurrentSigma
                If (_chartParams.RangeChart = 0) Then
                    If (MaxBarUpper < UpperBarTemp) Then MaxBarUpper = UpperBarTemp
                    If (MinBarLower > UpperBarScratch) Then MinBarLower = UpperBarScratch
                Else
                    If (RangeUpperBar < UpperBarTemp) Then RangeUpperBar = UpperBarTemp
                    If (RangeLowerBar > UpperBarScratch) Then RangeLowerBar = UpperBarScratch
                End If
            End If

            ' The range-or-S coefficients for this column are written through `arbar` and `brbar`.
            ControlChartRules.FitSegmentRegression(ColumnIndex, _chartParams.obscount, _chartParams.ChartType, _chartParams.RangeChart, ChartTypes, _chartParams.arbar(ColumnIndex), _chartParams.brbar(ColumnIndex), _panelForm)

            ProgressReporter.DoEvents()
        Next
    End Sub
    Private Sub ComputeLimits()
        ' With specs shown, the spec values are passed to `WidenRange` along with the running
        ' extremes before any column is processed.
        If (_chartParams.showspecs = 1) Then
            If (_chartParams.UpperSpecFlag = -1) Then
                MathHelper.WidenRange(_chartParams.UpperSpec, _minLimit, _fatigueValue)
            End If
            If (_chartParams.LowerSpecFlag <> 0) Then
                MathHelper.WidenRange(_chartParams.LowerSpec, _minLimit, _fatigueValue)
            End If
        End If

        ' One divisor from `MaxCount` serves every column's stored `XSigma`.
        _sampleMean = Math.Sqrt(_chartParams.MaxCount)

        For ColumnIndex = 1 To SubgroupTotal
            ' A nonzero `FixedMeanInt` selects column 0 of `_meanTable`; otherwise column 1 is
            ' used.
            If (_chartParams.FixedMeanInt <> 0) Then
                CenterValue = _meanTable(ColumnIndex, 0)
            Else
                CenterValue = _meanTable(ColumnIndex, 1)
            End If
            _chartParams.XCenter(ColumnIndex) = CenterValue
            _chartParams.XSigma(ColumnIndex) = SigmaMultiplierTable(ColumnIndex, SubIndex) / _sampleMean

            If (_chartParams.PrimaryMult <> 0) Then
                _chartParams.xbarUp(ColumnIndex) = CenterValue + _chartParams.PrimaryMult * _chartParams.XSigma(ColumnIndex)
                _chartParams.xbarLow(ColumnIndex) = CenterValue - _chartParams.PrimaryMult * _chartParams.XSigma(ColumnIndex)
                ' The axis margin divides by the column's own `mincount` instead, so it can exceed
                ' the stored limit: sigma 4, `MaxCount` 16, `PrimaryMult` 3 gives limits C±3, but
                ' `mincount` 4 gives `_dofTotal` 6 and widens the axis to C±6.
                _dofTotal = _chartParams.PrimaryMult * SigmaMultiplierTable(ColumnIndex, SubIndex) / Math.Sqrt(_chartParams.mincount(ColumnIndex))
                If (_fatigueValue < CenterValue + _dofTotal) Then _fatigueValue = CenterValue + _dofTotal
                If (_minLimit > CenterValue - _dofTotal) Then _minLimit = CenterValue - _dofTotal

            End If
            If (_chartParams.SecondaryFlag <> 0) Then
                ' These fields are overwritten on every column, so after the loop they hold the
                ' last column's secondary limits.
                _secondaryUpper = CenterValue + _chartParams.SecondaryMult * _chartParams.XSigma(ColumnIndex)
                _secondaryLower = CenterValue - _chartParams.SecondaryMult * _chartParams.XSigma(ColumnIndex)
                _dofTotal = _chartParams.SecondaryMult * SigmaMultiplierTable(ColumnIndex, SubIndex) / Math.Sqrt(_chartParams.mincount(ColumnIndex))
                If (_fatigueValue < CenterValue + _dofTotal) Then _fatigueValue = CenterValue + _dofTotal
                If (_minLimit > CenterValue - _dofTotal) Then _minLimit = CenterValue - _dofTotal
            End If
            ' The X-bar coefficients for this column are written through `axbar` and `bxbar`.
            ControlChartRules.FitSegmentRegression(ColumnIndex, _chartParams.obscount, _chartParams.ChartType, _chartParams.RangeChart, ChartTypes, _chartParams.axbar(ColumnIndex), _chartParams.bxbar(ColumnIndex), _panelForm)

        Next
    End Sub

    Private Sub RefreshCharts()
        ' The note is appended before either plot is produced.
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _noteTexts(46))
        If (_chartParams.ShowXBARplot <> 0) Then
            ' `_currentPass` is reset to 1 before each plot routine runs.
            _currentPass = 1
            BuildPlotData()
        End If
        If (_chartParams.ShowRplot <> 0) Then
            _currentPass = 1
            DrawControlChart()
        End If
    End Sub

End Class
End Namespace
