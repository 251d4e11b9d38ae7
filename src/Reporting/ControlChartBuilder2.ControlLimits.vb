' Computes per-phase control limits for the dispersion chart and the X-bar chart of a
' control-chart builder, and then hands the results to the note and plot writers. Both limit
' routines loop phases 1 to Capacity and write centres and limits into per-phase arrays of
' _chartParams. They also widen running plot bounds (Shift/Scale or Abscissa/Ordinate for the
' dispersion chart, Fall/Rise for the X-bar chart) so that every limit drawn fits on the axis.
' Each phase ends with a segment regression fit into that chart's own a/b arrays.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder2

#Region "Variables"
#End Region

#Region "New Sub"

    ''' <summary>
    ''' RangeChart selects the range branch (0) or the sigma branch. The centre and two spreads both
    ''' come from GridG scaled by different factors, and Force keeps the larger spread.
    ''' </summary>
    Private Sub ComputeControlLimits()
        For Phase = 1 To Capacity
            If _chartParams.RangeChart = 0 Then
                Epsilon = _chartParams.d3mc
                Alpha = Beta
                Sigma = NormalDistribution.RangeDeviation(_chartParams.mincount(Phase), YValues)
                Gamma = NormalDistribution.RangeMeanFactor(_chartParams.mincount(Phase), XValues)
                Delta = MathHelper.Max(Alpha, Gamma)
                Stress = GridA(Phase, _columnIndex)
                Torque = Epsilon * GridG(Phase, _columnIndex)
                Weight = Sigma * GridG(Phase, _columnIndex)
                Force = MathHelper.Max(Torque, Weight)
                Reach = Shift
                Extent = Scale
            Else
                Thickness = Area
                Velocity = _chartParams.f1mc
                Inertia = NormalDistribution.GetC4(_chartParams.mincount(Phase))
                Mass = NormalDistribution.SigmaDeviation(_chartParams.mincount(Phase), Inertia)
                Moment = MathHelper.Max(Thickness, Inertia)
                Density = MathHelper.Max(Velocity, Mass)
                Stress = GridD(Phase, _columnIndex)
                Torque = Velocity * GridG(Phase, _columnIndex)
                Weight = Mass * GridG(Phase, _columnIndex)
                Force = MathHelper.Max(Torque, Weight)
                Reach = Abscissa
                Extent = Ordinate
            End If
            ' Force, the larger spread, is stored as the phase sigma, but the primary limits below
            ' use Torque only.
            _chartParams.rcenter(Phase) = Stress
            _chartParams.rsigma(Phase) = Force
            ' Example: Stress 10, PrimaryMult 3, Torque 2 gives Skew 16 and Cross 4. If Scale was
            ' 12, it becomes 16. Only the array pair for the active chart type gets the limits,
            ' and the other pair is set to zero.
            If _chartParams.PrimaryMult <> 0 Then
                Skew = Stress + _chartParams.PrimaryMult * Torque
                Cross = Stress - _chartParams.PrimaryMult * Torque
                If _chartParams.RangeChart = 0 Then
                    If Scale < Skew Then
                        Scale = Skew
                    End If
                    If Shift > Cross Then
                        Shift = Cross
                    End If
                    _chartParams.rbarLow(Phase) = Cross
                    _chartParams.rbarUp(Phase) = Skew
                    _chartParams.sbarLow(Phase) = 0
                    _chartParams.sbarUp(Phase) = 0
                Else
                    If Ordinate < Skew Then
                        Ordinate = Skew
                    End If
                    If Abscissa > Cross Then
                        Abscissa = Cross
                    End If
                    _chartParams.rbarLow(Phase) = 0
                    _chartParams.rbarUp(Phase) = 0
                    _chartParams.sbarLow(Phase) = Cross
                    _chartParams.sbarUp(Phase) = Skew
                End If
            End If
            ProgressReporter.DoEvents()

            ' Start of Secondary Sigma chart
            If _chartParams.SecondaryFlag <> 0 Then
                Skew = Stress + _chartParams.SecondaryMult * Force
                Cross = Stress - _chartParams.SecondaryMult * Force

                If _chartParams.RangeChart = 0 Then
                    If Scale < Skew Then
                        Scale = Skew
                    End If
                    If Shift > Cross Then
                        Shift = Cross
                    End If

                Else
                    If Ordinate < Skew Then
                        Ordinate = Skew
                    End If
                    If Abscissa > Cross Then
                        Abscissa = Cross
                    End If
                End If
            End If 'SecondaryFlag <> 0 Then

            ' Runs after the bounds are updated, and fills arbar/brbar for this phase.
            ControlChartRules.FitSegmentRegression(Phase, _chartParams.obscount, _chartParams.ChartType, _chartParams.RangeChart, XbarTypes, _chartParams.arbar(Phase), _chartParams.brbar(Phase), _panel)
            ProgressReporter.DoEvents()
        Next

    End Sub

    ''' <summary>
    ''' Calculates the limits of the chart
    ''' </summary>
    Private Sub ComputeXbarLimits()
        ' UpperSpecFlag must equal -1 (True in VB), while any nonzero LowerSpecFlag counts. Each
        ' spec value that is plotted also widens Fall/Rise so it stays visible.
        If _chartParams.showspecs = 1 Then
            If _chartParams.UpperSpecFlag = -1 Then
                ' Plot Upper Spec Limit
                MathHelper.WidenRange(_chartParams.UpperSpec, Fall, Rise)
            End If

            If _chartParams.LowerSpecFlag <> 0 Then
                ' Plot Lower Spec Limit
                MathHelper.WidenRange(_chartParams.LowerSpec, Fall, Rise)
            End If
        End If

        ' The stored XSigma divides by the square root of the largest count, the same for all
        ' phases.
        Fraction = Math.Sqrt(CDbl(_chartParams.MaxCount))

        For Phase = 1 To Capacity
            ' A nonzero FixedMeanInt takes the centre from GridK column 0, otherwise from column
            ' 1.
            If _chartParams.FixedMeanInt <> 0 Then
                Stress = GridK(Phase, 0)
            Else
                Stress = GridK(Phase, 1)
            End If
            _chartParams.XCenter(Phase) = Stress
            _chartParams.XSigma(Phase) = GridG(Phase, _columnIndex) / Fraction
            '' Plot upper and lower sigma limits
            If _chartParams.PrimaryMult <> 0 Then
                _chartParams.xbarUp(Phase) = Stress + _chartParams.PrimaryMult * _chartParams.XSigma(Phase)
                _chartParams.xbarLow(Phase) = Stress - _chartParams.PrimaryMult * _chartParams.XSigma(Phase)

                ' Need xhighlimit here for hi/low scale max use
                Gain = _chartParams.PrimaryMult * GridG(Phase, _columnIndex) / Math.Sqrt(CDbl(_chartParams.mincount(Phase)))
                If Rise < Stress + Gain Then
                    Rise = Stress + Gain
                End If
                If Fall > Stress - Gain Then
                    Fall = Stress - Gain
                End If
            End If
            ' Start of Secondary Sigma chart
            If _chartParams.SecondaryFlag <> 0 Then
                Compliance = Stress + _chartParams.SecondaryMult * _chartParams.XSigma(Phase)
                Stiffness = Stress - _chartParams.SecondaryMult * _chartParams.XSigma(Phase)

                '' Find sigma limits
                Gain = _chartParams.SecondaryMult * GridG(Phase, _columnIndex) / Math.Sqrt(CDbl(_chartParams.mincount(Phase)))
                If Rise < Stress + Gain Then
                    Rise = Stress + Gain
                End If
                If Fall > Stress - Gain Then
                    Fall = Stress - Gain
                End If

            End If ''End If SecondaryFlag <> 0

            ' Fills axbar/bxbar for this phase after its limits are set.
            ControlChartRules.FitSegmentRegression(Phase, _chartParams.obscount, _chartParams.ChartType, _chartParams.RangeChart, XbarTypes, _chartParams.axbar(Phase), _chartParams.bxbar(Phase), _panel)
        Next

    End Sub

    ''' <summary>
    ''' Writes note entry 46 to the notes box, then builds each plot only when its show flag is
    ''' nonzero.
    ''' </summary>
    Private Sub UpdateNotesAndPlots()
        NoteWriter.AppendText(_panel.RichTextBox_Notes, Categories(46))

        If _chartParams.ShowXBARplot <> 0 Then
            ' Quota is reset to 1 before each builder call, so neither plot inherits a value left
            ' by the other.
            Quota = 1
            BuildPlotData()
        End If

        'End of X-chart
        ' R chart
        If _chartParams.ShowRplot <> 0 Then
            Quota = 1
            BuildControlLines()
        End If

        'End of R chart
    End Sub

#End Region

End Class
End Namespace
