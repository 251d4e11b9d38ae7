' Builds the chart output for the capability report from the per-subgroup statistics in XBars. It
' draws histograms of the raw observations and writes each subgroup's mean and range or SD into
' CellGrid. It also fills the report title lines and computes upper and lower control limits for
' the X chart and its companion range or SD chart. Each routine walks XBars from 1 to obscount,
' uses a subgroup's Segment to select that segment's statistics, and appends progress text to the
' panel's notes box. ComputeControlLimits leaves its bounds in four shared fields and overwrites
' _chartParams.Mean for each segment it visits.
Namespace Reporting
Partial Friend NotInheritable Class CapabilityAnalyzer
#Region " Methods "
	Private Sub BuildChartData
		Dim arrange As Double()
		Dim acount As Integer
		Dim segdata As Double()
		Dim iy As Integer

		With _panel
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(809633))
		End With
		If _chartParams.ShowHistogram
			Iteration = 2
			' With zero or one segment, every subgroup's raw values are pooled into a single
			' histogram; otherwise one histogram is drawn per segment.
			Select Case _chartParams.CalcRows.NumSegments
				Case 0, 1
					' The buffer has room for NumVars values per subgroup and is filled from index
					' 1, so no subgroup may hold more than NumVars raw values.
					ReDim arrange(_chartParams.NumVars * _chartParams.obscount)
					acount = 0
					For TableColumns = 1 To _chartParams.obscount
						' Subgroups with a zero or negative Segment are left out of the histogram,
						' though ComputeControlLimits still gives negative-segment subgroups
						' limits through Math.Abs.
						If XBars(TableColumns).Segment > 0 Then
							For ColumnNumber = 1 To XBars(TableColumns).NumRawData
								acount = acount + 1
								arrange(acount) = XBars(TableColumns).RawData(ColumnNumber)
							Next ColumnNumber
						End If
					Next TableColumns

					' Trimming makes the array end at the last value stored, so acount and the
					' array agree when passed on.
					ReDim Preserve arrange(acount)
					Call PlotRenderer.CreateHistogram("", ColumnSpecs(20).Data(0), ColumnSpecs(21).Data(0), ColumnSpecs(20).Book, Breaks(Iteration), RowLabels, acount, arrange, StringTable.GetString(39112), StringTable.GetString(199037), _panel)
				Case Else
					For Columns = 1 To _chartParams.CalcRows.NumSegments
						' Reallocated for each segment because the previous pass trimmed it to
						' that segment's count.
						ReDim segdata(_chartParams.NumVars * _chartParams.obscount)
						' The histogram title suffix shows the segment's first and last row for
						' InputType 1, a segment number for StageType 1, and otherwise just Label.
						If _chartParams.InputType = 1 Then
							Name = StringTable.GetString(920663) & Footer & StringTable.GetString(50054) & _chartParams.CalcRows.rFirst(Columns) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(Columns) & Label
						ElseIf _chartParams.StageType = 1 Then
							Name = Label & StringTable.GetString(920774) & Columns
						Else
							Name = Label
						End If

						iy = 0
						For TableColumns = 1 To _chartParams.obscount
							If XBars(TableColumns).Segment = Columns Then
								For ColumnNumber = 1 To XBars(TableColumns).NumRawData
									iy = iy + 1
									segdata(iy) = XBars(TableColumns).RawData(ColumnNumber)
								Next ColumnNumber
							End If
						Next TableColumns

						ReDim Preserve segdata(iy)
						Call PlotRenderer.CreateHistogram("", ColumnSpecs(20).Data(0), ColumnSpecs(21).Data(0), ColumnSpecs(20).Book, Breaks(Iteration), RowLabels, iy, segdata, StringTable.GetString(39112) & Name, StringTable.GetString(199037), _panel)
					Next Columns
			End Select
		End If
	End Sub

	Private Sub ComputeXbarValues
		' A zero Quota skips writing the subgroup values entirely.
		If Quota = 0 Then Exit Sub

		With _panel
			NoteWriter.AppendText(.RichTextBox_Notes, Headers(49))
		End With

		Lengths(1) = 1
		For FirstIndex = 1 To _chartParams.obscount
			' Every 1000th subgroup yields to the UI and reports how far the loop has got.
			If (FirstIndex Mod 1000) = 0 Then
				Call ProgressReporter.DoEvents()
				With _panel
					NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & FirstIndex)
				End With
			End If
			CellWriter.WriteStorageValue(XBars(FirstIndex).xbar, 1, 1, XBars(FirstIndex).Row, Lengths, CellGrid)
			If _chartParams.RangeChart = 0 Then
				' Column 2 holds the subgroup range when RangeChart is 0 and the subgroup SD
				' otherwise.
				CellWriter.WriteStorageValue(XBars(FirstIndex).Range, 2, 1, XBars(FirstIndex).Row, Lengths, CellGrid)
			Else
				CellWriter.WriteStorageValue(XBars(FirstIndex).SD, 2, 1, XBars(FirstIndex).Row, Lengths, CellGrid)
			End If
		Next FirstIndex
	End Sub

	Private Sub SetReportTitles
		HeightKind.Ptt.Title = Headers(1)
		HeightKind.Ptt.Line1a = Headers(19)
		HeightKind.Ptt.Line1b = Summary
		' Line2 is only assigned when a subtitle exists, so without one it keeps whatever it held
		' before.
		If _chartParams.ReportSubTitle > "" Then
			HeightKind.Ptt.Line2a = Headers(122)
			HeightKind.Ptt.Line2b = _chartParams.ReportSubTitle
		End If
		HeightKind.Ptt.Line3a = ""
		HeightKind.Ptt.Line3b = ""
	End Sub

	Private Sub ComputeControlLimits
		If (_chartParams.PrimaryFlag + _chartParams.SecondaryFlag) = 0 Then Exit Sub

		' Amplitude and Wavelength start at opposite ends of the Double range as bounds for the X
		' chart limits; Efficiency and [Error] do the same for the range or SD chart.
		Amplitude = -1.7E+308
		Wavelength = - Amplitude
		Efficiency = -1.7E+308
		[Error] = - Efficiency
		For TableColumns = 1 To _chartParams.obscount
			If (TableColumns Mod 1000) = 0 Then
				Call ProgressReporter.DoEvents()
				With _panel
					NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & TableColumns)
				End With
			End If

			Columns = Math.Abs(XBars(TableColumns).Segment)
			' A zero Count would divide by zero below, and Segment 0 has no per-segment
			' statistics, so both are skipped.
			If XBars(TableColumns).Count > 0 And Columns > 0 Then
				' Standard error of the subgroup mean; for example, a segment value of 2 with
				' Count 4 gives 1, and PrimaryMult 3 around a mean of 10 yields limits 13 and 7.
				Deviation = _decimals(Columns, Cells) / Math.Sqrt(XBars(TableColumns).Count)
				If _chartParams.FixedMeanInt = 0 Then
					_chartParams.Mean(Columns) = Transfer(Columns, 1)
				Else
					_chartParams.Mean(Columns) = Transfer(Columns, 0)
				End If
				If _chartParams.PrimaryFlag = 1 Then
					Conductivity = _chartParams.PrimaryMult * Deviation
					XBars(TableColumns).XPriLimits.Upper = _chartParams.Mean(Columns) + Conductivity
					XBars(TableColumns).XPriLimits.Lower = _chartParams.Mean(Columns) - Conductivity
					'Graph limit lines.
					MathHelper.WidenRange(XBars(TableColumns).XPriLimits.Upper, Wavelength, Amplitude)
					MathHelper.WidenRange(XBars(TableColumns).XPriLimits.Lower, Wavelength, Amplitude)
				End If
				If _chartParams.SecondaryFlag = 1 Then
					Conductivity = _chartParams.SecondaryMult * Deviation
					XBars(TableColumns).XSecLimits.Upper = _chartParams.Mean(Columns) + Conductivity
					XBars(TableColumns).XSecLimits.Lower = _chartParams.Mean(Columns) - Conductivity
					'Graph limit lines.
					MathHelper.WidenRange(XBars(TableColumns).XSecLimits.Upper, Wavelength, Amplitude)
					MathHelper.WidenRange(XBars(TableColumns).XSecLimits.Lower, Wavelength, Amplitude)
				End If

				If _chartParams.RangeChart = 0 Then
					' From here Mean(Columns) holds the range or SD centre line, so after the loop
					' it no longer holds the X chart centre.
					_chartParams.Mean(Columns) = Matrix(Columns, Cells)
					' A full subgroup reuses the factor precomputed for MaxCount; smaller
					' subgroups compute theirs from Count.
					If XBars(TableColumns).Count = _chartParams.MaxCount Then
						Damping = _chartParams.d3mc
					Else
						Damping = NormalDistribution.GetD3(XBars(TableColumns).Count, Forces)
					End If
					Deviation = Damping * _decimals(Columns, Cells)
				Else
					If XBars(TableColumns).Count = _chartParams.MaxCount Then
						Spacing = _chartParams.f1mc
					Else
						YieldStress = NormalDistribution.CorrectionFactor(XBars(TableColumns).Count)
						Spacing = NormalDistribution.GetF1(XBars(TableColumns).Count, YieldStress)
					End If
					_chartParams.Mean(Columns) = InfluenceLine(Columns, Cells)
					Deviation = Spacing * _decimals(Columns, Cells)
				End If
				If _chartParams.PrimaryFlag = 1 Then
					Conductivity = _chartParams.PrimaryMult * Deviation
					XBars(TableColumns).Rprilimits.Upper = _chartParams.Mean(Columns) + Conductivity
					' A range or SD cannot be negative, so the lower limit is floored at 0 before
					' it is passed to WidenRange.
					If _chartParams.Mean(Columns) - Conductivity < 0 Then 'Effectively zero.
						XBars(TableColumns).Rprilimits.Lower = 0
					Else
						XBars(TableColumns).Rprilimits.Lower = _chartParams.Mean(Columns) - Conductivity
					End If
					MathHelper.WidenRange(XBars(TableColumns).Rprilimits.Upper, [Error], Efficiency)
					MathHelper.WidenRange(XBars(TableColumns).Rprilimits.Lower, [Error], Efficiency)
				End If
				If _chartParams.SecondaryFlag = 1 Then
					Conductivity = _chartParams.SecondaryMult * Deviation
					XBars(TableColumns).RSecLimits.Upper = _chartParams.Mean(Columns) + Conductivity
					If _chartParams.Mean(Columns) - Conductivity < 0 Then 'Effectively zero.
						XBars(TableColumns).RSecLimits.Lower = 0
					Else
						XBars(TableColumns).RSecLimits.Lower = _chartParams.Mean(Columns) - Conductivity
					End If
					MathHelper.WidenRange(XBars(TableColumns).RSecLimits.Upper, [Error], Efficiency)
					MathHelper.WidenRange(XBars(TableColumns).RSecLimits.Lower, [Error], Efficiency)
				End If
			End If
		Next TableColumns
		Call ProgressReporter.DoEvents()
	End Sub

#End Region
End Class
End Namespace
