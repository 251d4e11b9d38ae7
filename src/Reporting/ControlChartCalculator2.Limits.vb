' Computes per-subgroup center lines, sigmas and control limits for the two panels of a control
' chart, and keeps running extremes for sizing the plot axes. ComputeChartLimits fills the
' dispersion values and picks one of two ways to estimate sigma from RangeChart. ComputeSigmaBands
' fills the mean values and divides each subgroup's value from _auxiliaryValues by the square root
' of MaxCount. Both loop over subgroups 1 to _segmentCount2 and call FitSegmentRegression once per
' subgroup. The extremes are only ever widened, so whatever they hold when a loop starts acts as
' the starting bound.
Namespace Reporting

Partial Friend NotInheritable Class ControlChartCalculator2

    ''' <summary>
    ''' Class-level fields shared across the partial class; most are per-subgroup scratch that is
    ''' overwritten on each pass.
    ''' </summary>
    Private _momentY As Double
    Private _shearLoad As Double
    Private _countScale As Double
    Private _centerValue As Double
    Private _gammaFactor As Double
    Private _alphaFactor As Double
    Private _combinedEstimate As Double
    Private _pointY As Double
    Private _combinedUpperSigma As Double
    Private _dampingScale As Double
    Private _sampleSigma As Double
    Private _frequencyMin As Double
    Private _frequencyMax As Double
    Private _secondaryDelta As Double
    Private _lowerLimit2 As Double
    Private _tolerancePercent As Double
    ''' <summary>
    ''' Running upper and lower extremes for the RangeChart = 0 case; nothing here resets them
    ''' between calls.
    ''' </summary>
    Private _maxUpper As Double
    Private _minLower As Double
    ''' <summary>
    ''' In the other case, _gridMin ends up holding the largest upper limit and _gridMax the
    ''' smallest lower limit, the reverse of what the names suggest.
    ''' </summary>
    Private _gridMin As Double
    Private _gridMax As Double
    Private _meanDeviation As Double
    Private _secondaryHigh As Double
    Private _ratioValue As Double
    Private _angleValue As Double
    Private _blockScale As Double
    Private _blockOffset As Double
    Private _blockSpacing As Double

    ''' <summary>
    ''' For each subgroup, derives a center and two scaled spreads, stores the center and the larger
    ''' spread, and writes primary limits to either the rbar or the sbar arrays.
    ''' </summary>
    Private Sub ComputeChartLimits()
        For _currentSubgroup = 1 To _segmentCount2

            If _chartParams.RangeChart = 0 Then
                _d3Value = _chartParams.d3mc
                _gammaFactor = _baselineEstimate
                _pointY = NormalDistribution.LookupFactor(_chartParams.mincount(_currentSubgroup), _loadVector)
                _alphaFactor = NormalDistribution.GetD2(_chartParams.mincount(_currentSubgroup), _lowerBoundBuffer)
                _combinedEstimate = MathHelper.Max(_gammaFactor, _alphaFactor)
                _centerValue = _centerMatrix(_currentSubgroup, _chartKind)
                _frequencyMax = _d3Value * _auxiliaryValues(_currentSubgroup, _chartKind)
                _secondaryDelta = _pointY * _auxiliaryValues(_currentSubgroup, _chartKind)
                ' The sigma stored is the larger of the two scaled spreads: with an auxiliary
                ' value of 2, _d3Value 0.5 and _pointY 0.8, the spreads are 1.0 and 1.6, so 1.6 is
                ' kept.
                _frequencyMin = MathHelper.Max(_frequencyMax, _secondaryDelta)
                ' Records the lower and upper extremes as they stood before this subgroup widens
                ' them: _blockSpacing is always the lower one and _blockOffset the upper one.
                _blockSpacing = _minLower
                _blockOffset = _maxUpper
            Else
                _momentY = _axialLoad
                _dampingScale = _chartParams.f1mc
                _shearLoad = NormalDistribution.UnbiasingConstant(_chartParams.mincount(_currentSubgroup))
                _sampleSigma = NormalDistribution.GetF1(_chartParams.mincount(_currentSubgroup), _shearLoad)
                _countScale = MathHelper.Max(_momentY, _shearLoad)
                _combinedUpperSigma = MathHelper.Max(_dampingScale, _sampleSigma)
                _centerValue = _altCenterMatrix(_currentSubgroup, _chartKind)
                _frequencyMax = _dampingScale * _auxiliaryValues(_currentSubgroup, _chartKind)
                _secondaryDelta = _sampleSigma * _auxiliaryValues(_currentSubgroup, _chartKind)
                _frequencyMin = MathHelper.Max(_frequencyMax, _secondaryDelta)
                ' In this branch the lower extreme lives in _gridMax and the upper in _gridMin,
                ' matching the widening code below.
                _blockSpacing = _gridMax
                _blockOffset = _gridMin
            End If

            _chartParams.rcenter(_currentSubgroup) = _centerValue
            _chartParams.rsigma(_currentSubgroup) = _frequencyMin

            ' Primary limits use _frequencyMax, the first scaled spread, not the larger one stored
            ' as sigma. With center 10, PrimaryMult 3 and _frequencyMax 1, the limits are 13 and
            ' 7.
            If _chartParams.PrimaryMult <> 0 Then
                _tolerancePercent = _centerValue + _chartParams.PrimaryMult * _frequencyMax
                _lowerLimit2 = _centerValue - _chartParams.PrimaryMult * _frequencyMax

                If _chartParams.RangeChart = 0 Then
                    If _maxUpper < _tolerancePercent Then
                        _maxUpper = _tolerancePercent
                    End If
                    If _minLower > _lowerLimit2 Then
                        _minLower = _lowerLimit2
                    End If

                    ' Only the arrays for the active case receive limits; the other pair is zeroed
                    ' for this subgroup.
                    _chartParams.rbarLow(_currentSubgroup) = _lowerLimit2
                    _chartParams.rbarUp(_currentSubgroup) = _tolerancePercent

                    _chartParams.sbarLow(_currentSubgroup) = 0
                    _chartParams.sbarUp(_currentSubgroup) = 0
                Else
                    If _gridMin < _tolerancePercent Then
                        _gridMin = _tolerancePercent
                    End If
                    If _gridMax > _lowerLimit2 Then
                        _gridMax = _lowerLimit2
                    End If

                    _chartParams.rbarLow(_currentSubgroup) = 0
                    _chartParams.rbarUp(_currentSubgroup) = 0

                    _chartParams.sbarLow(_currentSubgroup) = _lowerLimit2
                    _chartParams.sbarUp(_currentSubgroup) = _tolerancePercent
                End If

            End If

            ' Lets queued UI events run between the steps of a long loop.
            ProgressReporter.DoEvents()

            ' Secondary limits use the larger spread and only widen the extremes; no array stores
            ' them.
            If _chartParams.SecondaryFlag Then
                _tolerancePercent = _centerValue + _chartParams.SecondaryMult * _frequencyMin
                _lowerLimit2 = _centerValue - _chartParams.SecondaryMult * _frequencyMin

                If _chartParams.RangeChart = 0 Then
                    If _maxUpper < _tolerancePercent Then
                        _maxUpper = _tolerancePercent
                    End If
                    If _minLower > _lowerLimit2 Then
                        _minLower = _lowerLimit2
                    End If
                Else
                    If _gridMin < _tolerancePercent Then
                        _gridMin = _tolerancePercent
                    End If
                    If _gridMax > _lowerLimit2 Then
                        _gridMax = _lowerLimit2
                    End If
                End If
            End If

            ' Passes this subgroup's arbar and brbar entries, which places the dispersion
            ' regression results there.
            ControlChartRules.FitSegmentRegression(_currentSubgroup, _chartParams.obscount, _chartParams.ChartType, _chartParams.RangeChart, _xbarPoints, _chartParams.arbar(_currentSubgroup), _chartParams.brbar(_currentSubgroup), _panelForm)
            ProgressReporter.DoEvents()
        Next _currentSubgroup

    End Sub

    ''' <summary>
    ''' Sets each subgroup's mean center, its sigma and its primary limits, and widens _angleValue
    ''' (lower) and _ratioValue (upper) to cover every band.
    ''' </summary>
    Private Sub ComputeSigmaBands()
        ' Spec limits are passed to WidenRange before any subgroup widens the axis extremes.
        If _chartParams.showspecs = 1 Then
            If _chartParams.UpperSpecFlag = True Then
                MathHelper.WidenRange(_chartParams.UpperSpec, _angleValue, _ratioValue)
            End If
            If _chartParams.LowerSpecFlag Then
                MathHelper.WidenRange(_chartParams.LowerSpec, _angleValue, _ratioValue)
            End If
        End If

        ' One divisor is shared by all subgroups: MaxCount 4 gives 2, so an auxiliary value of 3
        ' yields an XSigma of 1.5.
        _dynamicPeriod = Math.Sqrt(_chartParams.MaxCount)

        For _currentSubgroup = 1 To _segmentCount2
            ' FixedMeanInt chooses column 0 of _fixedMeanValues; otherwise column 1 is used.
            If _chartParams.FixedMeanInt Then
                _centerValue = _fixedMeanValues(_currentSubgroup, 0)
            Else
                _centerValue = _fixedMeanValues(_currentSubgroup, 1)
            End If

            _chartParams.XCenter(_currentSubgroup) = _centerValue
            _chartParams.XSigma(_currentSubgroup) = _auxiliaryValues(_currentSubgroup, _chartKind) / _dynamicPeriod

            If _chartParams.PrimaryMult <> 0 Then
                _chartParams.xbarUp(_currentSubgroup) = _centerValue + _chartParams.PrimaryMult * _chartParams.XSigma(_currentSubgroup)
                _chartParams.xbarLow(_currentSubgroup) = _centerValue - _chartParams.PrimaryMult * _chartParams.XSigma(_currentSubgroup)
                ' The axis extent divides by the subgroup's own mincount rather than MaxCount, so
                ' it can be wider than the stored limits. With multiplier 3, an auxiliary value of
                ' 3 and mincount 1 it is 9, while with MaxCount 4 xbarUp sits 4.5 above center.
                _blockScale = _chartParams.PrimaryMult * _auxiliaryValues(_currentSubgroup, _chartKind) / Math.Sqrt(_chartParams.mincount(_currentSubgroup))
                If _ratioValue < _centerValue + _blockScale Then
                    _ratioValue = _centerValue + _blockScale
                End If
                If _angleValue > _centerValue - _blockScale Then
                    _angleValue = _centerValue - _blockScale
                End If
            End If

            ' Secondary bands widen the axis extremes the same way; the values placed in
            ' _secondaryHigh and _meanDeviation are not written to _chartParams here.
            If _chartParams.SecondaryFlag Then
                _secondaryHigh = _centerValue + _chartParams.SecondaryMult * _chartParams.XSigma(_currentSubgroup)
                _meanDeviation = _centerValue - _chartParams.SecondaryMult * _chartParams.XSigma(_currentSubgroup)
                _blockScale = _chartParams.SecondaryMult * _auxiliaryValues(_currentSubgroup, _chartKind) / Math.Sqrt(_chartParams.mincount(_currentSubgroup))
                If _ratioValue < _centerValue + _blockScale Then
                    _ratioValue = _centerValue + _blockScale
                End If
                If _angleValue > _centerValue - _blockScale Then
                    _angleValue = _centerValue - _blockScale
                End If
            End If

            ' Same regression call as for the dispersion panel, but it passes the axbar and bxbar
            ' entries.
            ControlChartRules.FitSegmentRegression(_currentSubgroup, _chartParams.obscount, _chartParams.ChartType, _chartParams.RangeChart, _xbarPoints, _chartParams.axbar(_currentSubgroup), _chartParams.bxbar(_currentSubgroup), _panelForm)
        Next _currentSubgroup

    End Sub

End Class

End Namespace
