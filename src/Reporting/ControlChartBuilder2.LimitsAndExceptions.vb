' Computes per-observation control limits for a mean chart and a dispersion chart, then counts
' observations that break the chart rules. ComputeLimits fills the XPri/XSec and Rpri/RSec limit
' pairs for each observation from the per-phase Grid arrays. CountExceptions walks the
' observations phase by phase, calls ControlChartRules.ApplyChartRules and records the first
' triggered rule. Both share the class fields TrialCount and Phase, and both yield to the UI every
' 1000 observations.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder2
	
	
	Private Sub ComputeLimits()

		'if no charts are selected, no limits are generated as this section takes a great deal of time
		If _chartParams.PrimaryFlag + _chartParams.SecondaryFlag = 0 Then Exit Sub

		' Each bounds pair starts at opposite extremes of Double, so any finite limit passed to
		' WidenRange falls between them. The mean-chart limits use Clearance and Reserve, and the
		' dispersion-chart limits use UpperLimit and Floor.
		Reserve = - 1.7E+308
		Clearance = - Reserve
		Floor = - 1.7E+308
		UpperLimit = - Floor

		For TrialCount = 1 To _chartParams.obscount
			If TrialCount Mod 1000 = 0 Then
				
				ProgressReporter.DoEvents()
				With _panel
					NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & TrialCount)
				End With
			End If

			' The phase is the absolute value of Segment, so a negative segment counts toward the
			' same phase. A segment of 0, or an empty subgroup, gets no limits.
			Phase = Math.Abs(XbarTypes(TrialCount).Segment)
			If XbarTypes(TrialCount).Count > 0 And Phase > 0 Then
				' This gives the standard error of the subgroup mean. For example, GridG = 2 and
				' Count = 4 give 2/√4 = 1; with PrimaryMult 3 and centre 10, the limits are 13 and
				' 7.
				Kurtosis = GridG(Phase, _columnIndex) / System.Math.Sqrt(CDbl(XbarTypes(TrialCount).Count))

				'' Here are the centerlines
				If _chartParams.FixedMeanInt = 0 Then
					_chartParams.Mean(Phase) = GridK(Phase, 1)
				Else
					_chartParams.Mean(Phase) = GridK(Phase, 0)
				End If

				If _chartParams.PrimaryFlag = 1 Then
					'' Here are the control limits.
					Pulse = _chartParams.PrimaryMult * Kurtosis
					XbarTypes(TrialCount).XPriLimits.Upper = _chartParams.Mean(Phase) + Pulse
					XbarTypes(TrialCount).XPriLimits.Lower = _chartParams.Mean(Phase) - Pulse
					MathHelper.WidenRange(XbarTypes(TrialCount).XPriLimits.Upper, Clearance, Reserve)
					MathHelper.WidenRange(XbarTypes(TrialCount).XPriLimits.Lower, Clearance, Reserve)
				End If
				If _chartParams.SecondaryFlag = 1 Then
					Pulse = _chartParams.SecondaryMult * Kurtosis
					XbarTypes(TrialCount).XSecLimits.Upper = _chartParams.Mean(Phase) + Pulse
					XbarTypes(TrialCount).XSecLimits.Lower = _chartParams.Mean(Phase) - Pulse
					MathHelper.WidenRange(XbarTypes(TrialCount).XSecLimits.Upper, Clearance, Reserve)
					MathHelper.WidenRange(XbarTypes(TrialCount).XSecLimits.Lower, Clearance, Reserve)
				End If

				' Mean(Phase) is overwritten here, so after each observation it holds the
				' dispersion-chart centre, not the mean-chart centre.
				If _chartParams.RangeChart = 0 Then ''Xbar-S
					_chartParams.Mean(Phase) = GridA(Phase, _columnIndex)
					' Subgroups of the maximum size reuse the precomputed constant instead of
					' recomputing the factor.
					If XbarTypes(TrialCount).Count = _chartParams.MaxCount Then
						Lambda = _chartParams.d3mc
					Else
						Lambda = NormalDistribution.GetD3(XbarTypes(TrialCount).Count, YValues)
					End If
					Kurtosis = Lambda * GridG(Phase, _columnIndex)
					
				Else 'Xbar-R
					
					If XbarTypes(TrialCount).Count = _chartParams.MaxCount Then
						Density = _chartParams.f1mc
					Else
						Moment = NormalDistribution.GetC4(XbarTypes(TrialCount).Count)
						Density = NormalDistribution.GetF1(XbarTypes(TrialCount).Count, Moment)
					End If

					_chartParams.Mean(Phase) = GridD(Phase, _columnIndex)
					Kurtosis = Density * GridG(Phase, _columnIndex)
				End If
				If _chartParams.PrimaryFlag = 1 Then
					'' Here are the control limits.
					Pulse = _chartParams.PrimaryMult * Kurtosis
					XbarTypes(TrialCount).Rprilimits.Upper = _chartParams.Mean(Phase) + Pulse
					' A spread can't be negative, so the lower limit is clamped. For example,
					' centre 1 and Pulse 3 give 0, not -2.
					If _chartParams.Mean(Phase) - Pulse < 0.0# Then
						XbarTypes(TrialCount).Rprilimits.Lower = 0.0#
					Else
						XbarTypes(TrialCount).Rprilimits.Lower = _chartParams.Mean(Phase) - Pulse
					End If
					MathHelper.WidenRange(XbarTypes(TrialCount).Rprilimits.Upper, UpperLimit, Floor)
					MathHelper.WidenRange(XbarTypes(TrialCount).Rprilimits.Lower, UpperLimit, Floor)
				End If
				If _chartParams.SecondaryFlag = 1 Then
					Pulse = _chartParams.SecondaryMult * Kurtosis
					XbarTypes(TrialCount).RSecLimits.Upper = _chartParams.Mean(Phase) + Pulse
					If _chartParams.Mean(Phase) - Pulse < 0.0# Then
						XbarTypes(TrialCount).RSecLimits.Lower = 0.0#
					Else
						XbarTypes(TrialCount).RSecLimits.Lower = _chartParams.Mean(Phase) - Pulse
					End If
					MathHelper.WidenRange(XbarTypes(TrialCount).RSecLimits.Upper, UpperLimit, Floor)
					MathHelper.WidenRange(XbarTypes(TrialCount).RSecLimits.Lower, UpperLimit, Floor)
				End If
			End If
		Next TrialCount
		ProgressReporter.DoEvents()
		
	End Sub
	
	Private Sub CountExceptions()
		With _panel
			NoteWriter.AppendText(.RichTextBox_Notes, Categories(136))
		End With
	
		_chartParams.NumExceptions = 0
		' Digits is the number of rule slots in Periods to inspect. Only rule 1 is checked when
		' runs rules are off, and all 7 are checked when they are on.
		If _chartParams.UseRuns = 0 Then
			Digits = 1
		Else
			Digits = 7
		End If
	
		For Phase = 1 To Capacity
			' The moving-average state is reset for each phase, so smoothing never carries across
			' phases.
			_chartParams.EwmaFirstFlag = 0
			_chartParams.Newma = 0
			_chartParams.NewmaR = 0
			_chartParams.Nma = 0
			For TrialCount = 1 To _chartParams.obscount
				If TrialCount Mod 1000 = 0 Then
					ProgressReporter.DoEvents()
					With _panel
						NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & TrialCount)
					End With
				End If
				If Phase = Math.Abs(XbarTypes(TrialCount).Segment) Then
					ControlChartRules.ApplyChartRules(Phase, TrialCount, _columnIndex, _chartParams, GridK, GridG, GridA, GridD, XbarTypes, Periods, _panel)
					' Only the first nonzero slot is recorded. For example, if Periods(1) is 0 and
					' Periods(3) is nonzero, run 3 is stored.
					For PageNumber = 1 To Digits
						If Periods(PageNumber) <> 0 Then
							If _chartParams.ChartType = 1 Then
								XbarTypes(TrialCount).Xruns = PageNumber
							Else
								XbarTypes(TrialCount).Rruns = PageNumber
							End If
							Exit For
						End If
					Next PageNumber
					' An observation counts once no matter how many rules fired. The mean-chart
					' result (ChartType 1) and the dispersion-chart result are tallied together.
					If XbarTypes(TrialCount).Xruns <> 0 Or XbarTypes(TrialCount).Rruns <> 0 Then
						_chartParams.NumExceptions = _chartParams.NumExceptions + 1
					End If
				End If
			Next TrialCount
			ProgressReporter.DoEvents()
			
		Next Phase
		
	End Sub
	
End Class
End Namespace
