' Computes per-row control limits for a dispersion chart and a mean chart, and tracks the overall
' plotting extent. ComputeControlLimits picks range factors (GetD3/GetD2) or standard-deviation
' factors (GetC4/GetF1) by RangeChart. It writes center, sigma and limits into the shared
' _parameters arrays and widens Kappa/Lambda or Phi/Mu. ComputeXbarLimits does the same for the
' mean chart, widening Amplitude and Frequency. Both walk rows 1 to Bins through the shared field
' _rowIndex, read sigma from _sigmaTable column Anchor, and end each row with
' FitSegmentRegression.
Namespace Reporting
Friend NotInheritable Partial Class XbarChartCalculator
#Region " Xbar "

    ''' <summary>
    ''' Primary limits use Angle, the sigma scaled by d3mc or f1mc. Rotation is the larger of Angle
    ''' and the same sigma scaled by the factor for this row's mincount, so Rotation is never below
    ''' Angle.
    ''' </summary>
    Private Sub ComputeControlLimits()
        For _rowIndex = 1 To Bins
            ' RangeChart = 0 takes the range branch, which feeds the rbar arrays and Kappa/Lambda.
            ' Otherwise the s branch feeds the sbar arrays and Phi/Mu.
            If (_parameters.RangeChart = 0) Then
                ChartD3Value = _parameters.d3mc
                Factor = FirstStageBase
                MinCountD3 = NormalDistribution.GetD3(_parameters.mincount(_rowIndex), Results)
                Limit = NormalDistribution.GetD2(_parameters.mincount(_rowIndex), Coefficients)
                Capacity = MathHelper.Max(Factor, Limit)
                Stress = ControlLimitTable(_rowIndex, Anchor)
                Angle = ChartD3Value * _sigmaTable(_rowIndex, Anchor)
                Slope = MinCountD3 * _sigmaTable(_rowIndex, Anchor)
                Rotation = MathHelper.Max(Angle, Slope)
                ' Quotient and Baseline copy the running low and high before this row widens them,
                ' so they reflect earlier rows only.
                Quotient = Lambda
                Baseline = Kappa
            Else
                Thickness = SecondStageBase
                Force = _parameters.f1mc
                MinCountC4 = NormalDistribution.GetC4(_parameters.mincount(_rowIndex))
                MinCountF1 = NormalDistribution.GetF1(_parameters.mincount(_rowIndex), MinCountC4)
                Load = MathHelper.Max(Thickness, MinCountC4)
                Weight = MathHelper.Max(Force, MinCountF1)
                Stress = Jacobian(_rowIndex, Anchor)
                Angle = Force * _sigmaTable(_rowIndex, Anchor)
                Slope = MinCountF1 * _sigmaTable(_rowIndex, Anchor)
                Rotation = MathHelper.Max(Angle, Slope)
                Quotient = Mu
                Baseline = Phi
            End If
            ' rsigma stores Rotation, not the Angle used for the primary limits below.
            _parameters.rcenter(_rowIndex) = Stress
            _parameters.rsigma(_rowIndex) = Rotation
            If _parameters.PrimaryMult <> 0 Then
                ' Example: Stress 10, PrimaryMult 3 and Angle 0.5 give limits 11.5 and 8.5, and
                ' Kappa rises to 11.5 only if it was lower. With PrimaryMult 0, this row's limit
                ' arrays are not written.
                Eta = Stress + _parameters.PrimaryMult * Angle
                Gamma = Stress - _parameters.PrimaryMult * Angle
                If (_parameters.RangeChart = 0) Then
                    If Kappa < Eta Then Kappa = Eta
                    If Lambda > Gamma Then Lambda = Gamma
                    _parameters.rbarLow(_rowIndex) = Gamma
                    _parameters.rbarUp(_rowIndex) = Eta
                    ' The other chart's limits are zeroed, so per row only rbar or sbar holds
                    ' nonzero limits.
                    _parameters.sbarLow(_rowIndex) = 0
                    _parameters.sbarUp(_rowIndex) = 0
                Else
                    If Phi < Eta Then Phi = Eta
                    If Mu > Gamma Then Mu = Gamma
                    _parameters.rbarLow(_rowIndex) = 0
                    _parameters.rbarUp(_rowIndex) = 0
                    _parameters.sbarLow(_rowIndex) = Gamma
                    _parameters.sbarUp(_rowIndex) = Eta
                End If
            End If
            ProgressReporter.DoEvents()
            ' Secondary limits use Rotation and only widen the running extent; no secondary limit
            ' arrays are written.
            If _parameters.SecondaryFlag Then
                Eta = Stress + _parameters.SecondaryMult * Rotation
                Gamma = Stress - _parameters.SecondaryMult * Rotation
                If (_parameters.RangeChart = 0) Then
                    If Kappa < Eta Then Kappa = Eta
                    If Lambda > Gamma Then Lambda = Gamma
                Else
                    If Phi < Eta Then Phi = Eta
                    If Mu > Gamma Then Mu = Gamma
                End If
            End If
            ' Runs after this row's center and limits are stored, passing the row's arbar and
            ' brbar entries.
            ControlChartRules.FitSegmentRegression(_rowIndex, _parameters.obscount, _parameters.ChartType, _parameters.RangeChart, XbarPoints, _parameters.arbar(_rowIndex), _parameters.brbar(_rowIndex), _panel)
            ProgressReporter.DoEvents()
        Next
    End Sub

    Private Sub ComputeXbarLimits()
        ' Spec lines go through WidenRange with the extent before any row. Rows below only widen
        ' Amplitude and Frequency further.
        If _parameters.showspecs = 1 Then
            If _parameters.UpperSpecFlag = True Then
                MathHelper.WidenRange(_parameters.UpperSpec, Amplitude, Frequency)
            End If
            If _parameters.LowerSpecFlag Then
                MathHelper.WidenRange(_parameters.LowerSpec, Amplitude, Frequency)
            End If
        End If
        ' XSigma divides by Nu, the square root of MaxCount, giving the spread of a mean over the
        ' largest subgroup.
        Nu = System.Math.Sqrt(_parameters.MaxCount)
        For _rowIndex = 1 To Bins
            ' A nonzero FixedMeanInt takes the center from Correlation column 0; otherwise column
            ' 1 is used.
            If _parameters.FixedMeanInt <> 0 Then
                Stress = Correlation(_rowIndex, 0)
            Else
                Stress = Correlation(_rowIndex, 1)
            End If
            _parameters.XCenter(_rowIndex) = Stress
            _parameters.XSigma(_rowIndex) = _sigmaTable(_rowIndex, Anchor) / Nu
            If _parameters.PrimaryMult <> 0 Then
                _parameters.xbarUp(_rowIndex) = Stress + _parameters.PrimaryMult * _parameters.XSigma(_rowIndex)
                _parameters.xbarLow(_rowIndex) = Stress - _parameters.PrimaryMult * _parameters.XSigma(_rowIndex)
                ' The extent uses this row's mincount instead of MaxCount, so it spans the wider
                ' band of the smallest subgroup. Example: sigma 2, MaxCount 16, mincount 4 and
                ' PrimaryMult 3 store limits of Stress ± 1.5 but widen the extent to Stress ± 3.
                Timestep = _parameters.PrimaryMult * _sigmaTable(_rowIndex, Anchor) / System.Math.Sqrt(_parameters.mincount(_rowIndex))
                If Frequency < Stress + Timestep Then Frequency = Stress + Timestep
                If Amplitude > Stress - Timestep Then Amplitude = Stress - Timestep
            End If
            If _parameters.SecondaryFlag <> 0 Then
                Mean = Stress + _parameters.SecondaryMult * _parameters.XSigma(_rowIndex)
                Variance = Stress - _parameters.SecondaryMult * _parameters.XSigma(_rowIndex)
                ' Same mincount-based widening as the primary pass, scaled by SecondaryMult.
                Timestep = _parameters.SecondaryMult * _sigmaTable(_rowIndex, Anchor) / System.Math.Sqrt(_parameters.mincount(_rowIndex))
                If Frequency < Stress + Timestep Then Frequency = Stress + Timestep
                If Amplitude > Stress - Timestep Then Amplitude = Stress - Timestep
            End If
            ' Passes the mean chart's axbar and bxbar entries for this row.
            ControlChartRules.FitSegmentRegression(_rowIndex, _parameters.obscount, _parameters.ChartType, _parameters.RangeChart, XbarPoints, _parameters.axbar(_rowIndex), _parameters.bxbar(_rowIndex), _panel)
        Next
    End Sub

#End Region
End Class
End Namespace
