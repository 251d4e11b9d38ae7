' Fills the chart data for each observation, sets the report header lines, computes
' per-observation control limits and flags run-rule exceptions. ComputeSubgroupStatistics writes
' each observation's xbar and either its Range or SD into the storage grid.
' ComputeSigmaMultipleLimits uses each observation's segment to pick rows from the sigma and
' center tables, sets primary and secondary limits for both charts, and feeds every limit to
' MathHelper.WidenRange. DetectRunRules then visits the observations segment by segment, asks
' ControlChartRules which rules fire and records the first one. All three share ChartTypes,
' _chartParams, ColumnIndex and SubIndex.
Imports VB = Microsoft.VisualBasic
Imports System.Math


Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder



	Private Sub ComputeSubgroupStatistics()
		' With a zero _sectionTotal nothing is written and no note is added.
		If _sectionTotal = 0 Then
			Exit Sub
		End If

		NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _noteTexts(49))

		_cellIndices(1) = 1

		For _jointCount = 1 To _chartParams.obscount
			' Every 1000th observation yields to the UI and appends the running count to the
			' notes, for example at 1000 and 2000.
			If _jointCount Mod 1000 = 0 Then
				ProgressReporter.DoEvents()
				NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & _jointCount)
			End If

			CellWriter.WriteStorageValue(ChartTypes(_jointCount).xbar, 1, 1, ChartTypes(_jointCount).Row, _cellIndices, _labelGrid)

			' RangeChart 0 stores the Range in column 2; any other value stores the SD instead.
			If _chartParams.RangeChart = 0 Then
				CellWriter.WriteStorageValue(ChartTypes(_jointCount).Range, 2, 1, ChartTypes(_jointCount).Row, _cellIndices, _labelGrid)
			Else
				CellWriter.WriteStorageValue(ChartTypes(_jointCount).SD, 2, 1, ChartTypes(_jointCount).Row, _cellIndices, _labelGrid)
			End If
		Next
	End Sub

	Private Sub SetReportTitles()
		_heType.Ptt.Title = _noteTexts(1)

		_heType.Ptt.Line1a = _noteTexts(19)
		_heType.Ptt.Line1b = _extraText

		If _chartParams.ReportSubTitle > "" Then
			_heType.Ptt.Line2a = _noteTexts(122)
			_heType.Ptt.Line2b = _chartParams.ReportSubTitle
		End If

		_heType.Ptt.Line3a = ""
		_heType.Ptt.Line3b = ""
	End Sub

	Private Sub ComputeSigmaMultipleLimits()
		' Limits are built only for flags equal to 1; when both flags sum to zero, no limits are
		' computed.
		If _chartParams.PrimaryFlag + _chartParams.SecondaryFlag = 0 Then
			Exit Sub
		End If

		' Each WidenRange pair starts at +1.7E+308 and -1.7E+308, so any finite limit falls inside
		' these starting values.
		_dofScale = -1.7E+308
		_dofWeight = -_dofScale
		_gravityValue = -1.7E+308
		_thresholdValue = -_gravityValue

		For _barCount = 1 To _chartParams.obscount
			If _barCount Mod 1000 = 0 Then
				ProgressReporter.DoEvents()
				NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & _barCount)
			End If

			' The segment's sign is ignored, and its absolute value selects the table row.
			ColumnIndex = Abs(ChartTypes(_barCount).Segment)

			If ChartTypes(_barCount).Count > 0 And ColumnIndex > 0 Then
				' Sigma for the mean shrinks with subgroup size: a multiplier of 2 with Count 4
				' gives 2 / 2 = 1.
				_limitSigma = SigmaMultiplierTable(ColumnIndex, SubIndex) / Sqrt(ChartTypes(_barCount).Count)

				' A FixedMeanInt of 0 takes the center from column 1 of _meanTable; otherwise it
				' comes from column 0.
				If _chartParams.FixedMeanInt = 0 Then
					_chartParams.Mean(ColumnIndex) = _meanTable(ColumnIndex, 1)
				Else
					_chartParams.Mean(ColumnIndex) = _meanTable(ColumnIndex, 0)
				End If

				If _chartParams.PrimaryFlag = 1 Then
					' With mean 10, PrimaryMult 3 and sigma 1, the limits are 13 and 7.
					_limitWidth = _chartParams.PrimaryMult * _limitSigma
					ChartTypes(_barCount).XPriLimits.Upper = _chartParams.Mean(ColumnIndex) + _limitWidth
					ChartTypes(_barCount).XPriLimits.Lower = _chartParams.Mean(ColumnIndex) - _limitWidth
					MathHelper.WidenRange(ChartTypes(_barCount).XPriLimits.Upper, _dofWeight, _dofScale)
					MathHelper.WidenRange(ChartTypes(_barCount).XPriLimits.Lower, _dofWeight, _dofScale)
				End If

				If _chartParams.SecondaryFlag = 1 Then
					_limitWidth = (_chartParams.SecondaryMult * _limitSigma)
					ChartTypes(_barCount).XSecLimits.Upper = _chartParams.Mean(ColumnIndex) + _limitWidth
					ChartTypes(_barCount).XSecLimits.Lower = _chartParams.Mean(ColumnIndex) - _limitWidth
					MathHelper.WidenRange(ChartTypes(_barCount).XSecLimits.Upper, _dofWeight, _dofScale)
					MathHelper.WidenRange(ChartTypes(_barCount).XSecLimits.Lower, _dofWeight, _dofScale)
				End If

				' Mean(ColumnIndex) is overwritten here with the second chart's center, so it no
				' longer holds the xbar center after this step.
				If _chartParams.RangeChart = 0 Then
					_chartParams.Mean(ColumnIndex) = CenterTable(ColumnIndex, SubIndex)

					' A full-size subgroup reuses the precomputed d3mc instead of calling
					' D3Factor.
					If ChartTypes(_barCount).Count = _chartParams.MaxCount Then
						_stressLimit = _chartParams.d3mc
					Else
						_stressLimit = NormalDistribution.D3Factor(ChartTypes(_barCount).Count, LowerLimitValues)
					End If

					_limitSigma = _stressLimit * SigmaMultiplierTable(ColumnIndex, SubIndex)
				Else
					' The SD branch likewise reuses f1mc for full-size subgroups and otherwise
					' derives the factor from GetC4.
					If ChartTypes(_barCount).Count = _chartParams.MaxCount Then
						UpperFactor = _chartParams.f1mc
					Else
						CenterUpperValue = NormalDistribution.GetC4(ChartTypes(_barCount).Count)
						UpperFactor = NormalDistribution.F1Factor(ChartTypes(_barCount).Count, CenterUpperValue)
					End If

					_chartParams.Mean(ColumnIndex) = F1CenterTable(ColumnIndex, SubIndex)
					_limitSigma = UpperFactor * SigmaMultiplierTable(ColumnIndex, SubIndex)
				End If

				If _chartParams.PrimaryFlag = 1 Then
					_limitWidth = _chartParams.PrimaryMult * (_limitSigma)
					ChartTypes(_barCount).Rprilimits.Upper = _chartParams.Mean(ColumnIndex) + _limitWidth

					' A lower limit below zero is clamped to 0: a center of 2 with a width of 3
					' gives 0, not -1.
					If _chartParams.Mean(ColumnIndex) - _limitWidth < 0.0# Then
						ChartTypes(_barCount).Rprilimits.Lower = 0.0#
					Else
						ChartTypes(_barCount).Rprilimits.Lower = _chartParams.Mean(ColumnIndex) - _limitWidth
					End If

					' The second chart's limits use their own tracker pair, separate from the xbar
					' limits.
					MathHelper.WidenRange(ChartTypes(_barCount).Rprilimits.Upper, _thresholdValue, _gravityValue)
					MathHelper.WidenRange(ChartTypes(_barCount).Rprilimits.Lower, _thresholdValue, _gravityValue)
				End If

				If _chartParams.SecondaryFlag = 1 Then
					_limitWidth = _chartParams.SecondaryMult * _limitSigma
					ChartTypes(_barCount).RSecLimits.Upper = _chartParams.Mean(ColumnIndex) + _limitWidth

					If _chartParams.Mean(ColumnIndex) - _limitWidth < 0.0# Then
						ChartTypes(_barCount).RSecLimits.Lower = 0.0#
					Else
						ChartTypes(_barCount).RSecLimits.Lower = _chartParams.Mean(ColumnIndex) - _limitWidth
					End If

					MathHelper.WidenRange(ChartTypes(_barCount).RSecLimits.Upper, _thresholdValue, _gravityValue)
					MathHelper.WidenRange(ChartTypes(_barCount).RSecLimits.Lower, _thresholdValue, _gravityValue)
				End If
			End If
		Next

		ProgressReporter.DoEvents()
	End Sub

	Private Sub DetectRunRules()
		NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _noteTexts(136))

		' The exception count starts at zero on every run.
		_chartParams.NumExceptions = 0

		' A UseRuns of 0 checks only rule flag 1; otherwise flags 1 through 7 are checked.
		If _chartParams.UseRuns = 0 Then
			_rulerIndex = 1
		Else
			_rulerIndex = 7
		End If

		' Each segment scans every observation, so the inner loop runs obscount times per segment.
		For ColumnIndex = 1 To SubgroupTotal
			' The EWMA and moving-average state is reset before each segment's first observation.
			_chartParams.EwmaFirstFlag = 0
			_chartParams.Newma = 0
			_chartParams.NewmaR = 0
			_chartParams.Nma = 0

			For _barCount = 1 To _chartParams.obscount
				If _barCount Mod 1000 = 0 Then
					ProgressReporter.DoEvents()
					NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & _barCount)
				End If

				If ColumnIndex = Abs(ChartTypes(_barCount).Segment) Then
					ControlChartRules.ApplyChartRules(ColumnIndex, _barCount, SubIndex, _chartParams, _meanTable, SigmaMultiplierTable, CenterTable, F1CenterTable, ChartTypes, _axisIndices, _panelForm)

					' The lowest-numbered rule that fired is stored, in Xruns when ChartType is 1
					' and in Rruns otherwise.
					For _panelIndex = 1 To _rulerIndex
						If _axisIndices(_panelIndex) Then
							If _chartParams.ChartType = 1 Then
								ChartTypes(_barCount).Xruns = _panelIndex
							Else
								ChartTypes(_barCount).Rruns = _panelIndex
							End If
							Exit For
						End If
					Next

					' An observation adds one exception if either run field is nonzero.
					If ChartTypes(_barCount).Xruns <> 0 Or ChartTypes(_barCount).Rruns <> 0 Then
						_chartParams.NumExceptions = _chartParams.NumExceptions + 1
					End If
				End If
			Next

			ProgressReporter.DoEvents()
		Next
	End Sub

End Class
End Namespace
