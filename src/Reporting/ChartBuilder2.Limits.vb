' Computes per-sample control limits for the range or s chart and for the x-bar chart, then
' redraws the selected plots. Both limit routines loop samples 1 to Anchor and read
' Plane(SampleIndex, Cluster) as the spread source. They store centers, sigmas and bands into
' ChartParams. They also widen running display bounds held in class fields: Margin and Clearance
' or Gain and Bend for the range or s chart, and Sound and Humidity for x-bar. Each sample then
' goes to FitSegmentRegression.
Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder2
#Region "Dimensions"
#End Region
#Region "PlotXBars"
	Private Sub ComputeLimits()
		For SampleIndex = 1 To Anchor
			' RangeChart = 0 takes the range branch with Matrix as center; any other value takes
			' the s branch with Grid as center. Slack and Quake snapshot the matching bounds
			' before this sample widens them.
			If ChartParams.RangeChart = 0 Then
				Modulus = ChartParams.d3mc
				Mass = Density
				Capacity = NormalDistribution.ComputeRangeFactor(ChartParams.mincount(SampleIndex), Weights)
				Temperature = NormalDistribution.GetD2(ChartParams.mincount(SampleIndex), Coordinates)
				Velocity = MathHelper.Max(Mass, Temperature)
				Area = Matrix(SampleIndex, Cluster)
				OffsetY = Modulus * Plane(SampleIndex, Cluster)
				Angle = Capacity * Plane(SampleIndex, Cluster)
				' Sigma is the larger of the two scaled spreads; with Plane 2, Modulus 0.5 and
				' Capacity 0.8 it is max(1, 1.6) = 1.6.
				OffsetX = MathHelper.Max(OffsetY, Angle)
				Slack = Clearance
				Quake = Margin
			Else
				Depth = Load
				ScaleX = ChartParams.f1mc
				Moment = NormalDistribution.ComputeSFactor(ChartParams.mincount(SampleIndex))
				ScaleY = NormalDistribution.ComputeSSpread(ChartParams.mincount(SampleIndex), Moment)
				Shear = MathHelper.Max(Depth, Moment)
				MaxValue = MathHelper.Max(ScaleX, ScaleY)
				Area = Grid(SampleIndex, Cluster)
				OffsetY = ScaleX * Plane(SampleIndex, Cluster)
				Angle = ScaleY * Plane(SampleIndex, Cluster)
				OffsetX = MathHelper.Max(OffsetY, Angle)
				Slack = Bend
				Quake = Gain
			End If
			ChartParams.rcenter(SampleIndex) = Area
			ChartParams.rsigma(SampleIndex) = OffsetX
			' The primary band uses OffsetY, not OffsetX; with Area 10, PrimaryMult 3 and OffsetY
			' 1 it gives 7 to 13. Upper bounds only grow and lower bounds only shrink. The other
			' chart kind's band arrays are zeroed.
			If ChartParams.PrimaryMult <> 0 Then
				Torque = Area + ChartParams.PrimaryMult * OffsetY
				Epsilon = Area - ChartParams.PrimaryMult * OffsetY
				If ChartParams.RangeChart = 0 Then
					If Margin < Torque Then
						Margin = Torque
					End If
					If Clearance > Epsilon Then
						Clearance = Epsilon
					End If
					ChartParams.rbarLow(SampleIndex) = Epsilon
					ChartParams.rbarUp(SampleIndex) = Torque
					ChartParams.sbarLow(SampleIndex) = 0
					ChartParams.sbarUp(SampleIndex) = 0
				Else
					If Gain < Torque Then
						Gain = Torque
					End If
					If Bend > Epsilon Then
						Bend = Epsilon
					End If
					ChartParams.rbarLow(SampleIndex) = 0
					ChartParams.rbarUp(SampleIndex) = 0
					ChartParams.sbarLow(SampleIndex) = Epsilon
					ChartParams.sbarUp(SampleIndex) = Torque
				End If
			End If

			ProgressReporter.DoEvents()
			' The secondary band only widens the display bounds and stores no limits.
			If ChartParams.SecondaryFlag <> 0 Then
				Torque = Area + ChartParams.SecondaryMult * OffsetX
				Epsilon = Area - ChartParams.SecondaryMult * OffsetX
				If ChartParams.RangeChart = 0 Then
					If Margin < Torque Then
						Margin = Torque
					End If
					If Clearance > Epsilon Then
						Clearance = Epsilon
					End If
				Else
					If Gain < Torque Then
						Gain = Torque
					End If
					If Bend > Epsilon Then
						Bend = Epsilon
					End If
				End If
			End If

			ControlChartRules.FitSegmentRegression(SampleIndex, ChartParams.obscount, ChartParams.ChartType, ChartParams.RangeChart, XBars, ChartParams.arbar(SampleIndex), ChartParams.brbar(SampleIndex), Panel)
			ProgressReporter.DoEvents()
		Next
	End Sub
#End Region
#Region "PlotPbars"
	Private Sub ComputeChartLimits()
		' The upper spec widens the bounds only when its flag is -1, but the lower spec does so
		' for any nonzero flag.
		If ChartParams.showspecs = 1 Then
			If ChartParams.UpperSpecFlag = -1 Then
				MathHelper.WidenRange(ChartParams.UpperSpec, Humidity, Sound)
			End If
			If ChartParams.LowerSpecFlag <> 0 Then
				MathHelper.WidenRange(ChartParams.LowerSpec, Humidity, Sound)
			End If
		End If
		' XSigma divides by the square root of the largest count; Plane 4 with MaxCount 4 gives 2.
		Gust = Math.Sqrt(ChartParams.MaxCount)
		For SampleIndex = 1 To Anchor
			If ChartParams.FixedMeanInt <> 0 Then
				Area = _meanTable(SampleIndex, 0)
			Else
				Area = _meanTable(SampleIndex, 1)
			End If
			ChartParams.XCenter(SampleIndex) = Area
			ChartParams.XSigma(SampleIndex) = Plane(SampleIndex, Cluster) / Gust
			If ChartParams.PrimaryMult <> 0 Then
				ChartParams.xbarUp(SampleIndex) = Area + ChartParams.PrimaryMult * ChartParams.XSigma(SampleIndex)
				ChartParams.xbarLow(SampleIndex) = Area - ChartParams.PrimaryMult * ChartParams.XSigma(SampleIndex)
				' Drop uses this sample's own count, so the bounds can exceed the stored band:
				' Plane 4, mincount 1 and PrimaryMult 3 give Drop 12 against a stored half-width
				' of 6.
				Drop = ChartParams.PrimaryMult * Plane(SampleIndex, Cluster) / Math.Sqrt(ChartParams.mincount(SampleIndex))
				If Sound < Area + Drop Then
					Sound = Area + Drop
				End If
				If Humidity > Area - Drop Then
					Humidity = Area - Drop
				End If
			End If


			If ChartParams.SecondaryFlag <> 0 Then
				Impact = Area + ChartParams.SecondaryMult * ChartParams.XSigma(SampleIndex)
				Wind = Area - ChartParams.SecondaryMult * ChartParams.XSigma(SampleIndex)
				Drop = ChartParams.SecondaryMult * Plane(SampleIndex, Cluster) / Math.Sqrt(ChartParams.mincount(SampleIndex))
				If Sound < Area + Drop Then
					Sound = Area + Drop
				End If
				If Humidity > Area - Drop Then
					Humidity = Area - Drop
				End If
			End If
			ControlChartRules.FitSegmentRegression(SampleIndex, ChartParams.obscount, ChartParams.ChartType, ChartParams.RangeChart, XBars, ChartParams.axbar(SampleIndex), ChartParams.bxbar(SampleIndex), Panel)
		Next
	End Sub
#End Region
#Region "PrintOutput"
	Private Sub RefreshPlots()
        With Panel
			NoteWriter.AppendText(.RichTextBox_Notes, Descriptions(46))
			If ChartParams.ShowXBARplot Then
				' Cursor is reset to 1 before each plot starts drawing.
				Cursor = 1
				PlotChartData()
			End If
			If ChartParams.ShowRplot Then
				Cursor = 1
				BuildPlotLines()
			End If
		End With
	End Sub
#End Region
End Class
End Namespace
