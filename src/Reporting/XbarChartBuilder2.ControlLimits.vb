' Computes control limits for an x-bar chart and its companion range or standard-deviation chart:
' limits for each point in CalculateXbarLimits, and limits for each segment row in
' CalculateRangeLimits. In both methods the RangeChart setting picks one of two paths: MeanTable
' with a D3 factor, or AlternateMeanTable with an F1 factor derived from C4. Both read
' SigmaFactorTable at the shared ColumnIndex. They write results into ChartStatistics and
' ChartParameters and keep running extreme values in fields. Long loops call
' ProgressReporter.DoEvents so the interface keeps responding.
Namespace Reporting
Friend NotInheritable Partial Class XbarChartBuilder2

	Private Sub CalculateXbarLimits()
		' Nothing is computed when the two flags sum to zero, and the extreme-value fields below
		' then keep their earlier values.
		If ChartParameters.PrimaryFlag + ChartParameters.SecondaryFlag = 0 Then Exit Sub
		
		' Seeded near the Double limits (about ±1.7E+308) so any finite limit falls between them.
		' The pair goes to WidenRange for the mean limits only.
		XLimitTemp = -1.7E+308
		
		' XLimitSign starts at the top of the range and XLimitTemp at the bottom, and they are
		' passed to WidenRange in that order.
		XLimitSign = -XLimitTemp
		
		' A separate pair with the same seeding serves the companion-chart limits, so the two
		' charts get independent extents.
		PrimaryLimitMax = -1.7E+308
		
		PrimaryLimitMin = -PrimaryLimitMax
		
		
		For PointIndex = 1 To ChartParameters.obscount
			' Every 1000th point yields to the message loop and appends the point index to the
			' notes box as progress.
			If PointIndex Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
				NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(PointIndex))
			End If
			
			' Segment may be negative, and its absolute value selects the table row. Points with a
			' zero count or segment 0 are skipped and keep their old limits.
			ChartIndex = Math.Abs(ChartStatistics(PointIndex).Segment)
			
			If ChartStatistics(PointIndex).Count > 0 And ChartIndex > 0 Then
				' This is the standard error of the subgroup mean. For example, a sigma factor of
				' 2 and a count of 4 give 2/√4 = 1, so a multiplier of 3 around a mean of 10 gives
				' limits of 13 and 7.
				SubgroupSigma = SigmaFactorTable(ChartIndex, ColumnIndex) / Math.Sqrt(ChartStatistics(PointIndex).Count)
				
				' The center comes from MeanAdjustTable column 1 unless a fixed mean is set, in
				' which case column 0 is used. Mean(ChartIndex) is overwritten below with the
				' companion-chart center, so after the loop it holds that value.
				If ChartParameters.FixedMeanInt = 0 Then
					ChartParameters.Mean(ChartIndex) = MeanAdjustTable(ChartIndex, 1)
				Else
					ChartParameters.Mean(ChartIndex) = MeanAdjustTable(ChartIndex, 0)
				End If
				
				If ChartParameters.PrimaryFlag = 1 Then
					LimitWidth = ChartParameters.PrimaryMult * SubgroupSigma
					
					ChartStatistics(PointIndex).XPriLimits.Upper = ChartParameters.Mean(ChartIndex) + LimitWidth
					ChartStatistics(PointIndex).XPriLimits.Lower = ChartParameters.Mean(ChartIndex) - LimitWidth
					
                    MathHelper.WidenRange(ChartStatistics(PointIndex).XPriLimits.Upper, XLimitSign, XLimitTemp)
                    MathHelper.WidenRange(ChartStatistics(PointIndex).XPriLimits.Lower, XLimitSign, XLimitTemp)
				End If
				If ChartParameters.SecondaryFlag = 1 Then
					LimitWidth = ChartParameters.SecondaryMult * SubgroupSigma
					ChartStatistics(PointIndex).XSecLimits.Upper = ChartParameters.Mean(ChartIndex) + LimitWidth
					ChartStatistics(PointIndex).XSecLimits.Lower = ChartParameters.Mean(ChartIndex) - LimitWidth
					
                    MathHelper.WidenRange(ChartStatistics(PointIndex).XSecLimits.Upper, XLimitSign, XLimitTemp)
                    MathHelper.WidenRange(ChartStatistics(PointIndex).XSecLimits.Lower, XLimitSign, XLimitTemp)
				End If
				
				' Subgroups of exactly MaxCount reuse the precomputed d3mc or f1mc instead of
				' computing a factor from the count.
				If ChartParameters.RangeChart = 0 Then
					ChartParameters.Mean(ChartIndex) = MeanTable(ChartIndex, ColumnIndex)
					
					If ChartStatistics(PointIndex).Count = ChartParameters.MaxCount Then
						D3Estimate = ChartParameters.d3mc
					Else
                        D3Estimate = NormalDistribution.D3Factor(ChartStatistics(PointIndex).Count, CountTable)
					End If
					
					SubgroupSigma = D3Estimate * SigmaFactorTable(ChartIndex, ColumnIndex)
				Else
					If ChartStatistics(PointIndex).Count = ChartParameters.MaxCount Then
						F1Estimate = ChartParameters.f1mc
					Else
						CountEstimate = NormalDistribution.GetC4(ChartStatistics(PointIndex).Count)
                        F1Estimate = NormalDistribution.F1Factor(ChartStatistics(PointIndex).Count, CountEstimate)
					End If
					ChartParameters.Mean(ChartIndex) = AlternateMeanTable(ChartIndex, ColumnIndex)
					
					SubgroupSigma = F1Estimate * SigmaFactorTable(ChartIndex, ColumnIndex)
				End If
				If ChartParameters.PrimaryFlag = 1 Then
					LimitWidth = ChartParameters.PrimaryMult * SubgroupSigma
					
					ChartStatistics(PointIndex).Rprilimits.Upper = ChartParameters.Mean(ChartIndex) + LimitWidth
					
					' The lower limit is clamped at zero. For example, a mean of 2 with a width of
					' 3 gives 0, not −1.
					If ChartParameters.Mean(ChartIndex) - LimitWidth < 0 Then
						ChartStatistics(PointIndex).Rprilimits.Lower = 0
					Else
						ChartStatistics(PointIndex).Rprilimits.Lower = ChartParameters.Mean(ChartIndex) - LimitWidth
					End If
					
                    ' Primary and secondary companion limits both widen the same
                    ' PrimaryLimitMin/PrimaryLimitMax pair.
                    MathHelper.WidenRange(ChartStatistics(PointIndex).Rprilimits.Upper, PrimaryLimitMin, PrimaryLimitMax)
                    MathHelper.WidenRange(ChartStatistics(PointIndex).Rprilimits.Lower, PrimaryLimitMin, PrimaryLimitMax)
				End If
				
				If ChartParameters.SecondaryFlag = 1 Then
					LimitWidth = ChartParameters.SecondaryMult * SubgroupSigma
					
					ChartStatistics(PointIndex).RSecLimits.Upper = ChartParameters.Mean(ChartIndex) + LimitWidth
					
					If ChartParameters.Mean(ChartIndex) - LimitWidth < 0 Then
						ChartStatistics(PointIndex).RSecLimits.Lower = 0
					Else
						ChartStatistics(PointIndex).RSecLimits.Lower = ChartParameters.Mean(ChartIndex) - LimitWidth
					End If
					
                    MathHelper.WidenRange(ChartStatistics(PointIndex).RSecLimits.Upper, PrimaryLimitMin, PrimaryLimitMax)
                    MathHelper.WidenRange(ChartStatistics(PointIndex).RSecLimits.Lower, PrimaryLimitMin, PrimaryLimitMax)
				End If
			End If
		Next PointIndex
        ProgressReporter.DoEvents()


	End Sub

	''' <summary>
	''' The running bar bounds are not reset here, so they accumulate across rows and keep whatever
	''' value they held before the call.
	''' </summary>
	Private Sub CalculateRangeLimits()
		
		' The loop variable is the ChartIndex field, so after the loop it is left at RowCount + 1.
		For Me.ChartIndex = 1 To Me.RowCount
			If ChartParameters.RangeChart = 0 Then
				Me.D3Constant = ChartParameters.d3mc
				Me.RangeSpreadPrevious = Me.RangeSpreadBase
                Me.MincountFactor = NormalDistribution.D3Factor(ChartParameters.mincount(Me.ChartIndex), Me.CountTable)
                Me.SigmaLowerBound = NormalDistribution.GetD2(ChartParameters.mincount(Me.ChartIndex), Me.CountWeights)
                Me.SigmaValue = MathHelper.Max(Me.RangeSpreadPrevious, Me.SigmaLowerBound)
				
				Me.CenterValue = Me.MeanTable(Me.ChartIndex, Me.ColumnIndex)
				
				' PrimaryDeviation uses the factor for the maximum subgroup size,
				' SecondaryDeviation uses the factor for the row's smallest count, and
				' SigmaEstimate keeps the larger. For example, a sigma factor of 2, d3mc of 0.8
				' and a mincount factor of 0.9 give 1.6 and 1.8, so SigmaEstimate is 1.8.
				Me.PrimaryDeviation = Me.D3Constant * Me.SigmaFactorTable(Me.ChartIndex, Me.ColumnIndex)
				Me.SecondaryDeviation = Me.MincountFactor * Me.SigmaFactorTable(Me.ChartIndex, Me.ColumnIndex)
                Me.SigmaEstimate = MathHelper.Max(Me.PrimaryDeviation, Me.SecondaryDeviation)
				
				' These bounds copy the running bar bounds before this row updates them, so they
				' reflect earlier rows only.
				Me.SbarUpperMin = Me.LowerBarMin
				Me.SbarLowerMax = Me.UpperBarMax
			Else
				Me.PreviousCenter = Me.CenterBase
				
				Me.F1Constant = ChartParameters.f1mc
                Me.MeanCountAdjusted = NormalDistribution.GetC4(ChartParameters.mincount(Me.ChartIndex))
                Me.MincountEstimate = NormalDistribution.F1Factor(ChartParameters.mincount(Me.ChartIndex), Me.MeanCountAdjusted)
				
                Me.CountEstimate = MathHelper.Max(Me.PreviousCenter, Me.MeanCountAdjusted)
                Me.F1Estimate = MathHelper.Max(Me.F1Constant, Me.MincountEstimate)
				
				Me.CenterValue = Me.AlternateMeanTable(Me.ChartIndex, Me.ColumnIndex)
				
				Me.PrimaryDeviation = Me.F1Constant * Me.SigmaFactorTable(Me.ChartIndex, Me.ColumnIndex)
				Me.SecondaryDeviation = Me.MincountEstimate * Me.SigmaFactorTable(Me.ChartIndex, Me.ColumnIndex)
                Me.SigmaEstimate = MathHelper.Max(Me.PrimaryDeviation, Me.SecondaryDeviation)
				
				Me.SbarUpperMin = Me.LowerBarMinAlt
				Me.SbarLowerMax = Me.UpperBarMaxAlt
			End If
			ChartParameters.rcenter(Me.ChartIndex) = Me.CenterValue
			ChartParameters.rsigma(Me.ChartIndex) = Me.SigmaEstimate

            ' Primary limits use PrimaryDeviation and are gated on a nonzero multiplier rather
            ' than on PrimaryFlag. Only the active chart's arrays receive them, and the other pair
            ' is set to 0.
            If ChartParameters.PrimaryMult <> 0 Then

                Me.UpperBarCandidate = Me.CenterValue + ChartParameters.PrimaryMult * Me.PrimaryDeviation
                Me.LowerBarCandidate = Me.CenterValue - ChartParameters.PrimaryMult * Me.PrimaryDeviation
                If ChartParameters.RangeChart = 0 Then
                    If Me.UpperBarMax < Me.UpperBarCandidate Then Me.UpperBarMax = Me.UpperBarCandidate
                    If Me.LowerBarMin > Me.LowerBarCandidate Then Me.LowerBarMin = Me.LowerBarCandidate
                    ChartParameters.rbarLow(Me.ChartIndex) = Me.LowerBarCandidate
                    ChartParameters.rbarUp(Me.ChartIndex) = Me.UpperBarCandidate
                    ChartParameters.sbarLow(Me.ChartIndex) = 0
                    ChartParameters.sbarUp(Me.ChartIndex) = 0
                Else
                    If Me.UpperBarMaxAlt < Me.UpperBarCandidate Then Me.UpperBarMaxAlt = Me.UpperBarCandidate
                    If Me.LowerBarMinAlt > Me.LowerBarCandidate Then Me.LowerBarMinAlt = Me.LowerBarCandidate
                    ChartParameters.rbarLow(Me.ChartIndex) = 0
                    ChartParameters.rbarUp(Me.ChartIndex) = 0
                    ChartParameters.sbarLow(Me.ChartIndex) = Me.LowerBarCandidate
                    ChartParameters.sbarUp(Me.ChartIndex) = Me.UpperBarCandidate
                End If
            End If

                ProgressReporter.DoEvents()


            If ChartParameters.SecondaryFlag <> 0 Then

                ' Secondary limits use the larger SigmaEstimate and only widen the running bounds,
                ' with nothing stored per row. For example, a center of 5, a multiplier of 2 and a
                ' SigmaEstimate of 1.8 give 8.6 and 1.4.
                Me.UpperBarCandidate = Me.CenterValue + ChartParameters.SecondaryMult * Me.SigmaEstimate
                Me.LowerBarCandidate = Me.CenterValue - ChartParameters.SecondaryMult * Me.SigmaEstimate

                If ChartParameters.RangeChart = 0 Then
                    If Me.UpperBarMax < Me.UpperBarCandidate Then Me.UpperBarMax = Me.UpperBarCandidate
                    If Me.LowerBarMin > Me.LowerBarCandidate Then Me.LowerBarMin = Me.LowerBarCandidate
                Else
                    If Me.UpperBarMaxAlt < Me.UpperBarCandidate Then Me.UpperBarMaxAlt = Me.UpperBarCandidate
                    If Me.LowerBarMinAlt > Me.LowerBarCandidate Then Me.LowerBarMinAlt = Me.LowerBarCandidate
                End If
            End If
                ' This row's arbar and brbar entries go to FitSegmentRegression together with the
                ' point statistics, after the row's center, sigma and primary limits have been
                ' stored.
                ControlChartRules.FitSegmentRegression(Me.ChartIndex, ChartParameters.obscount, ChartParameters.ChartType, ChartParameters.RangeChart, ChartStatistics, ChartParameters.arbar(Me.ChartIndex), ChartParameters.brbar(Me.ChartIndex), Me.ChartPanel)
            ProgressReporter.DoEvents()
		Next Me.ChartIndex


	End Sub
End Class
End Namespace
