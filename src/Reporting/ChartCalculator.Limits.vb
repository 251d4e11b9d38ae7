' Works out per-row control limits for a chart and the running top and bottom values the plot is
' scaled to, then draws the requested plots. ComputeLimits handles the range or alternate
' dispersion chart, ComputeChartLimits handles the means chart, and ShowPlots builds the lines.
' The limit routines share the Parameters arrays, the row counter LayoutRows and class-level
' extreme fields. Those extremes only ever widen, so their starting values need to be set before
' either limit routine runs.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class ChartCalculator
	''''XBARSUB
	Private Sub ComputeLimits()
		With Me
			For .LayoutRows = 1 To BraceCount
				' RangeChart 0 takes the range branch, which reads CenterTable and widens AngleZ
				' and MinBoundBottom. Any other value uses CenterTableAlt and widens Inertia and
				' MinBoundBottomAlt.
				If Parameters.RangeChart = 0 Then
					'For range init
					D3Multiplier = Parameters.d3mc
                    LowerLimitBase = SampleFactor
                    ' Both factors depend on the row's minimum subgroup count, so they are
                    ' recomputed on every row.
                    DampingRatio = _
                        NormalDistribution.GetD3(Parameters.mincount(LayoutRows), LowerFactorArray)
                    ScaleFactor = _
                        NormalDistribution.GetD2(Parameters.mincount(LayoutRows), LowerBoundCoeffs)
                    'for sigma (interim)
                    Clearance = MathHelper.Max(LowerLimitBase, ScaleFactor)
                    CenterLine = CenterTable(LayoutRows, ColumnIndex)
                    PrimaryOffset = D3Multiplier * SigmaFactorTable(LayoutRows, ColumnIndex)
					SecondaryOffset = DampingRatio * SigmaFactorTable(LayoutRows, ColumnIndex)
                    Settlement = MathHelper.Max(PrimaryOffset, SecondaryOffset)
					' The bound-track pair captures the extremes as they stood before this row's
					' limits widen them.
					BoundTrackBottom = MinBoundBottom
					BoundTrackTop = AngleZ
					'End if chart type (range)
				Else
					PreviousSumA = PreviousSumB
                    F1Multiplier = Parameters.f1mc
                    AdjustedValue = NormalDistribution.DefineC4(Parameters.mincount(LayoutRows))
                    CrackWidth = _
                        NormalDistribution.DefineC5(Parameters.mincount(LayoutRows), AdjustedValue)
                    PlateThickness = MathHelper.Max(PreviousSumA, AdjustedValue)
                    Curvature = MathHelper.Max(F1Multiplier, CrackWidth)
                    CenterLine = CenterTableAlt(LayoutRows, ColumnIndex)
                    PrimaryOffset = F1Multiplier * SigmaFactorTable(LayoutRows, ColumnIndex)
					SecondaryOffset = CrackWidth * SigmaFactorTable(LayoutRows, ColumnIndex)
                    Settlement = MathHelper.Max(PrimaryOffset, SecondaryOffset)
                    BoundTrackBottom = MinBoundBottomAlt
                    BoundTrackTop = Inertia
                End If
                ' Settlement, the larger of the two offsets, is what gets stored as the row's
                ' sigma.
                Parameters.rcenter(LayoutRows) = CenterLine
                Parameters.rsigma(LayoutRows) = Settlement
                ' With center 10, PrimaryMult 3 and PrimaryOffset 2, the limits are 16 and 4. The
                ' top extreme rises to at least 16 and the bottom falls to at most 4. A
                ' PrimaryMult of 0 skips storing limits altogether.
                If Parameters.PrimaryMult <> 0.0 Then
                    StressRange = CenterLine + Parameters.PrimaryMult * PrimaryOffset
                    LowerBarValue = CenterLine - Parameters.PrimaryMult * PrimaryOffset
                    If Parameters.RangeChart = 0 Then
                        If AngleZ < StressRange Then AngleZ = StressRange
                        If MinBoundBottom > LowerBarValue Then MinBoundBottom = LowerBarValue
                        Parameters.rbarLow(LayoutRows) = LowerBarValue
                        Parameters.rbarUp(LayoutRows) = StressRange
                        ' Only the arrays for the active chart type get the limits; the other pair
                        ' is zeroed for this row.
                        Parameters.sbarLow(LayoutRows) = 0.0#
                        Parameters.sbarUp(LayoutRows) = 0.0#
                    Else
                        If Inertia < StressRange Then Inertia = StressRange
                        If MinBoundBottomAlt > LowerBarValue Then MinBoundBottomAlt = LowerBarValue
                        Parameters.rbarLow(LayoutRows) = 0.0#
                        Parameters.rbarUp(LayoutRows) = 0.0#
                        Parameters.sbarLow(LayoutRows) = LowerBarValue
                        Parameters.sbarUp(LayoutRows) = StressRange
                        'End of chart type check(XBAR,unsw,b)
                    End If
                End If
                ' Lets the UI process pending messages between the steps of a long loop.
                ProgressReporter.DoEvents()
                ' Secondary limits use Settlement rather than PrimaryOffset and are not stored.
                ' They only widen the extremes so the secondary lines fit on the plot.
                If Parameters.SecondaryFlag <> 0 Then
                    StressRange = CenterLine + Parameters.SecondaryMult * Settlement
                    LowerBarValue = CenterLine - Parameters.SecondaryMult * Settlement
                    If Parameters.RangeChart = 0 Then
                        If AngleZ < StressRange Then AngleZ = StressRange
                        If MinBoundBottom > LowerBarValue Then MinBoundBottom = LowerBarValue
                    Else
                        If Inertia < StressRange Then Inertia = StressRange
                        If MinBoundBottomAlt > LowerBarValue Then MinBoundBottomAlt = LowerBarValue
                        'End of chart type (range) check
                    End If
                    'End of secondary flag check (display secondary limits, y/n)
                End If
                ControlChartRules.FitSegmentRegression(LayoutRows, Parameters.obscount, Parameters.ChartType, _
                Parameters.RangeChart, Bars, Parameters.arbar(LayoutRows), Parameters.brbar(LayoutRows), Panel)
				ProgressReporter.DoEvents() '9/24/02
				'End of counter loop (row) (statement before 'next' stmt)
            Next
        End With
    End Sub
	''' <summary>
	''' Builds the means-chart limits per row. The stored sigma is divided by the square root of
	''' MaxCount, while the plot extremes use each row's mincount.
	''' </summary>
	Private Sub ComputeChartLimits()
        ' When specs are shown, the spec values are passed to MathHelper.WidenRange together with
        ' CoefficientF and CoefficientE before the row loop runs.
        If Parameters.showspecs = 1 Then
            If Parameters.UpperSpecFlag = -1 Then
                MathHelper.WidenRange(Parameters.UpperSpec, CoefficientF, CoefficientE)
            End If
            If Parameters.LowerSpecFlag <> 0 Then
                MathHelper.WidenRange(Parameters.LowerSpec, CoefficientF, CoefficientE)
            End If
        End If
        DrillDepth = Math.Sqrt(CDbl(Parameters.MaxCount))
        With Me
            For .LayoutRows = 1 To BraceCount
                ' A nonzero FixedMeanInt takes the center from column 0 of StiffnessInverse;
                ' otherwise column 1 is used.
                If Parameters.FixedMeanInt <> 0 Then
                    CenterLine = StiffnessInverse(LayoutRows, 0)
                Else
                    CenterLine = StiffnessInverse(LayoutRows, 1)
                End If
                Parameters.XCenter(LayoutRows) = CenterLine
                ' With sigma 4 and MaxCount 16, XSigma is 1. A PrimaryMult of 3 around center 50
                ' then gives limits 53 and 47.
                Parameters.XSigma(LayoutRows) = SigmaFactorTable(LayoutRows, _
                ColumnIndex) / DrillDepth
                If Parameters.PrimaryMult <> 0.0 Then
                    Parameters.xbarUp(LayoutRows) = CenterLine + Parameters.PrimaryMult * Parameters.XSigma(LayoutRows)
                    Parameters.xbarLow(LayoutRows) = CenterLine - Parameters.PrimaryMult * Parameters.XSigma(LayoutRows)
                    ' The extremes use the row's own count. With mincount 4, the offset is 3*4/2 =
                    ' 6, so CoefficientE reaches at least 56 and CoefficientF at most 44.
                    ResidualNorm = Parameters.PrimaryMult * SigmaFactorTable(LayoutRows, _
                    ColumnIndex) / Math.Sqrt(CDbl(Parameters.mincount(LayoutRows)))
                    If CoefficientE < CenterLine + ResidualNorm Then CoefficientE = CenterLine + ResidualNorm
                    If CoefficientF > CenterLine - ResidualNorm Then CoefficientF = CenterLine - ResidualNorm
                End If
                ' The secondary limits go into ElasticModulus and PlasticModulus, while
                ' CoefficientE and CoefficientF widen by the secondary multiple.
                If Parameters.SecondaryFlag <> 0 Then
                    ElasticModulus = CenterLine + Parameters.SecondaryMult * Parameters.XSigma(LayoutRows)
                    PlasticModulus = CenterLine - Parameters.SecondaryMult * Parameters.XSigma(LayoutRows)
                    ResidualNorm = Parameters.SecondaryMult * SigmaFactorTable(LayoutRows, _
                    ColumnIndex) / Math.Sqrt(CDbl(Parameters.mincount(LayoutRows)))
                    If CoefficientE < CenterLine + ResidualNorm Then CoefficientE = CenterLine + ResidualNorm
                    If CoefficientF > CenterLine - ResidualNorm Then CoefficientF = CenterLine - ResidualNorm
                End If
                ControlChartRules.FitSegmentRegression(LayoutRows, Parameters.obscount, Parameters.ChartType, _
                Parameters.RangeChart, Bars, Parameters.axbar(LayoutRows), Parameters.bxbar(LayoutRows), Panel)
				'End of counter loop (row) (statement before 'next' stmt)
            Next
        End With
    End Sub
	''' <summary>
	''' Writes a note to the panel, then builds the means and range plot lines as flagged.
	''' GirderCount is reset to 1 before each build.
	''' </summary>
	Private Sub ShowPlots()
		'''''XBARSUB
		NoteWriter.AppendText(Panel.RichTextBox_Notes, WarningMessages(46))
		If Parameters.ShowXBARplot <> 0 Then
			GirderCount = 1
			BuildChartLines()
		End If
		If Parameters.ShowRplot <> 0 Then
			GirderCount = 1
			BuildPlotLines()
		End If
	End Sub
End Class
End Namespace
