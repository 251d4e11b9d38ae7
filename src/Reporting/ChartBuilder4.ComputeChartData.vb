' Builds the data for a ratio-style control chart, pooled by segment. It first merges the
' calculation and chart row ranges. A single pass over filtered, valid rows keeps each acceptable
' numerator/denominator pair in XbarItems and adds it to its segment's sums. A second pass turns
' each segment's sums into a center line and a per-point spread, and hands them to
' XbarLimitCalculator2. Later steps record the row span of each segment, save the centers when
' ItemIndex is 1 for a following pass, and build segment-break text when ItemIndex is 2.
Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder4

	Private Sub ComputeChartData()
		ControlChartRules.SetRowRange(QcParams.RowStop, QcParams.CalcRows)
		ControlChartRules.SetRowRange(QcParams.RowStop, QcParams.ChartRows)
		QcParams.First = QcParams.CalcRows.First
		QcParams.Last = QcParams.CalcRows.Last
		' First and Last become the union of both ranges, so rows shown only on the chart are
		' still read.
		If QcParams.ChartRows.Last > QcParams.Last Then QcParams.Last = QcParams.ChartRows.Last
		If QcParams.ChartRows.First < QcParams.First Then QcParams.First = QcParams.ChartRows.First
		PointCountX = QcParams.CalcRows.NumSegments
		' With an empty or one-row span nothing can be pooled, so an error text is set and nothing
		' is allocated.
		If QcParams.Last <= QcParams.First Then
			FormatText = StringTable.GetString(923376)
			Exit Sub
		End If
		ReDim QcParams.dsum(PointCountX)
		ReDim QcParams.nSum(PointCountX)
		ReDim QcParams.Count(PointCountX)
		ReDim QcParams.axbar(PointCountX)
		ReDim QcParams.bxbar(PointCountX)
		ReDim GridValues(PointCountX, 2)
		ReDim CoordinateValues(PointCountX)
		ReDim QcParams.pBarLow(PointCountX)
		ReDim QcParams.pBarUp(PointCountX)
		ReDim ValueMeans(QcParams.NumVars)
		' These are min/max trackers seeded at opposite extremes: AngleZ/AngleY for denominators,
		' AngleX/DepthRatio for ratios, WidthRatio/HeightRatio for numerators.
		AngleZ = 1.7E+308
		AngleY = -1.7E+308
		AngleX = AngleZ
		DepthRatio = AngleY
		WidthRatio = 1.7E+308
		HeightRatio = -1.7E+308
		Dim currentSegment As Integer
		Dim obsIndex As Integer
		Dim segmentEnd As Integer
		With ParentPanel
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(798081))
		End With
		If ItemIndex = 1 Then
			ReDim ExtraValues(PointCountX)
		End If
		ReDim PlotValues(SeriesCount)
		QcParams.obscount = 0
		ReDim XbarItems(QcParams.Last)
		ReDim ColumnNames(QcParams.Last)
		ReDim FooterLabels(QcParams.Last)
		For LastIndex = QcParams.First To QcParams.Last
			If LastIndex Mod 100 = 0 Then
				ProgressReporter.DoEvents()
			End If
			If FilterEngine.IsRowAllowed(LastIndex) Then
				IsEnabled = IsRowValid(LastIndex)
				If IsEnabled Then
					CellWriter.ReadRecord(LastIndex, HighlightIndex, ValueItems, PlotValues, FirstIndex)
					' A nonzero FirstIndex marks a rejected record. A missing label or point-label
					' value is subtracted back out, so a missing label alone does not drop the
					' point.
					If FirstIndex <> 0 Then
						If QcParams.LabelVar > 0 Then
							If ValueItems(ExtraCount).IsMissing Then
								FirstIndex -= 1
							End If
						End If
						If QcParams.PointLabelVar > 0 Then
							If ValueItems(ExtraIndex).IsMissing Then
								FirstIndex -= 1
							End If
						End If
					End If
					' ScaleY is the numerator and ScaleX the denominator. Points with a negative
					' value, a zero denominator (except type 2), or a numerator larger than the
					' denominator (except type 3) are rejected.
					If FirstIndex = 0 Then
						ScaleY = 0.0R
						ScaleX = 0.0R
						If ClipIndex > 0 Then
							ScaleY = CDbl(PlotValues(ClipIndex))
						End If
						If StartRow > 0 Then
							ScaleX = CDbl(PlotValues(StartRow))
						End If
						If ScaleY < 0.0R Then
							FirstIndex = 1
						End If
						If ScaleX < 0.0R OrElse (ScaleX = 0.0R AndAlso QcParams.ChartType <> 2) Then
							FirstIndex = 1
						End If
						' Type 2 has no denominator, so the count divides by itself, giving a
						' ratio of 1. A zero count uses 1 to avoid dividing by zero.
						If QcParams.ChartType = 2 Then
							ScaleX = ScaleY
							If ScaleX = 0.0R Then
								ScaleX = 1.0R
							End If
						End If
						If QcParams.ChartType <> 3 AndAlso ScaleX < ScaleY Then
							FirstIndex = 1
						End If
					End If
					If FirstIndex = 0 Then
						QcParams.obscount += 1
						XbarItems(QcParams.obscount).Row = LastIndex
						XbarItems(QcParams.obscount).Segment = -1
						' The last segment starting at or before the row wins. Inside it the row
						' gets +k, and past its end it gets -k. For example, with segments 1-10
						' and 11-20, row 15 is 2 and row 25 is -2. Rows before every segment keep
						' -1.
						For StyleIndex = 1 To QcParams.CalcRows.NumSegments
							If QcParams.CalcRows.rFirst(StyleIndex) <= LastIndex Then
								If LastIndex <= QcParams.CalcRows.RLast(StyleIndex) Then
									XbarItems(QcParams.obscount).Segment = StyleIndex
								Else
									XbarItems(QcParams.obscount).Segment = -StyleIndex
								End If
							End If
						Next
						BinCount = XbarItems(QcParams.obscount).Segment
						XbarItems(QcParams.obscount).xbar = ScaleY / ScaleX
						XbarItems(QcParams.obscount).Range = ScaleX
						XbarItems(QcParams.obscount).Ewmaxbar = ScaleY
						' Only rows inside a segment feed the pooled sums. Rows that fall in a gap
						' are plotted but do not shape the center line.
						If BinCount > 0 Then
							QcParams.dsum(BinCount) = QcParams.dsum(BinCount) + ScaleY
							QcParams.nSum(BinCount) = QcParams.nSum(BinCount) + ScaleX
							QcParams.Count(BinCount) = QcParams.Count(BinCount) + 1
						End If

						MathHelper.WidenRange(ScaleX, AngleZ, AngleY)
						MathHelper.WidenRange(XbarItems(QcParams.obscount).xbar, AngleX, DepthRatio)
						MathHelper.WidenRange(ScaleY, WidthRatio, HeightRatio)
						If QcParams.LabelVar > 0 Then
							NoteText = CStr(PlotValues(QcParams.LabelVar))
							' A blank label falls back to the row number, while a blank point
							' label stays empty.
							If NoteText > "" Then
								ColumnNames(QcParams.obscount) = NoteText
							Else
								ColumnNames(QcParams.obscount) = Format(LastIndex, "")
							End If
						Else
							ColumnNames(QcParams.obscount) = Format(LastIndex, "")
						End If
						If QcParams.PointLabelVar > 0 Then
							NoteText = CStr(PlotValues(QcParams.PointLabelVar))
							If NoteText > "" Then
								FooterLabels(QcParams.obscount) = NoteText
							Else
								FooterLabels(QcParams.obscount) = ""
							End If
						Else
							FooterLabels(QcParams.obscount) = ""
						End If
					End If
				End If
			End If
		Next
		ProgressReporter.DoEvents()
		' The array is trimmed to the accepted points, so later loops can run to obscount.
		ReDim Preserve XbarItems(QcParams.obscount)
		For BinCount = 1 To PointCountX
			' A segment with no accepted rows, or a zero total denominator, has no center line, so
			' the whole build stops with an error text.
			If QcParams.nSum(BinCount) <= 0.0R Or QcParams.Count(BinCount) < 1 Then
				FormatText = StringTable.GetString(842168)
				Exit Sub
			End If
			If QcParams.FixedMeanInt = 0 Then
				GridValues(BinCount, 0) = 0
			Else
				If QcParams.StageType = 0 Then
					GridValues(BinCount, 0) = QcParams.fixedxbar
				Else
					If ItemIndex = 1 Then
						GridValues(BinCount, 0) = BlockValues(BinCount)
					Else
						GridValues(BinCount, 0) = ExtraValues(BinCount)
					End If
				End If
			End If
			' For types other than 2 the center is the pooled ratio. For example, 12 over 200
			' gives 0.06. For type 2 the center is the mean count per point.
			If QcParams.ChartType <> 2 Then
				GridValues(BinCount, 1) = QcParams.dsum(BinCount) / QcParams.nSum(BinCount)
				GridValues(BinCount, 2) = GridValues(BinCount, 1)
				CoordinateValues(BinCount) = QcParams.nSum(BinCount) / QcParams.Count(BinCount)
			Else
				GridValues(BinCount, 1) = QcParams.dsum(BinCount) / QcParams.Count(BinCount)
				GridValues(BinCount, 2) = GridValues(BinCount, 1)
				CoordinateValues(BinCount) = GridValues(BinCount, 1)
			End If
			' DecimalPlaces here selects a GridValues column: 0 for the fixed center when it is
			' usable, 1 for the computed one. For types 0 and 1 the fixed center must lie strictly
			' between 0 and 1. For other types it only needs to be positive.
			Weight = GridValues(BinCount, 0)
			If QcParams.ChartType <= 1 Then
				If Weight > 0.0R And Weight < 1.0R Then
					DecimalPlaces = 0
				Else
					DecimalPlaces = 1
				End If
			Else
				If Weight > 0.0R Then
					DecimalPlaces = 0
				Else
					DecimalPlaces = 1
				End If
			End If
			' This gives the spread for one unit. With p = 0.06, sqrt(0.06 * 0.94) is about
			' 0.2375. For count types it is the square root of the mean.
			If QcParams.ChartType <= 1 Then
				Threshold = System.Math.Sqrt(GridValues(BinCount, DecimalPlaces) * (1.0R - GridValues(BinCount, DecimalPlaces)))
			Else
				Threshold = System.Math.Sqrt(GridValues(BinCount, DecimalPlaces))
			End If
			MaxValue = 1.7E+308
			MinValue = -1.7E+308
			QcParams.pBarLow(BinCount) = 1.7E+308
			QcParams.pBarUp(BinCount) = -1.7E+308
			For LabelCount = 1 To QcParams.obscount
				If LabelCount Mod 100 = 0 Then
					ProgressReporter.DoEvents()
				End If
				' The absolute value pairs points past a segment's end with that segment, and the
				' -1 marker with segment 1.
				If System.Math.Abs(XbarItems(LabelCount).Segment) = BinCount Then
					ScaleX = XbarItems(LabelCount).Range
					OffsetY = GridValues(BinCount, DecimalPlaces)
					Select Case QcParams.ChartType
						' Proportion limits shrink with the sample size. With n = 50, the offset
						' is 0.2375 / sqrt(50), about 0.0336, around 0.06.
						Case 0
							XbarItems(LabelCount).SSTotal = XbarItems(LabelCount).xbar
							OffsetX = Threshold / System.Math.Sqrt(ScaleX)
							XbarLimitCalculator2.UpdateControlLimits(OffsetY, OffsetX, LabelCount, BinCount, QcParams, XbarItems, MaxValue, MinValue)
							XbarItems(LabelCount).Rprilimits.Upper = QcParams.UpperSpec
							XbarItems(LabelCount).Rprilimits.Lower = QcParams.LowerSpec
						' Limits are given in counts, so the center and spec limits are scaled by
						' n. With n = 50, the center is 3 and the offset is 0.2375 * sqrt(50),
						' about 1.68.
						Case 1
							OffsetY = OffsetY * ScaleX
							XbarItems(LabelCount).SSTotal = XbarItems(LabelCount).Ewmaxbar
							OffsetX = Threshold * System.Math.Sqrt(ScaleX)
							XbarLimitCalculator2.UpdateControlLimits(OffsetY, OffsetX, LabelCount, BinCount, QcParams, XbarItems, MaxValue, MinValue)
							XbarItems(LabelCount).Rprilimits.Upper = QcParams.UpperSpec * ScaleX
							XbarItems(LabelCount).Rprilimits.Lower = QcParams.LowerSpec * ScaleX
						Case 2
							XbarItems(LabelCount).SSTotal = XbarItems(LabelCount).Ewmaxbar
							OffsetX = Threshold
							XbarLimitCalculator2.UpdateControlLimits(OffsetY, OffsetX, LabelCount, BinCount, QcParams, XbarItems, MaxValue, MinValue)
							XbarItems(LabelCount).Rprilimits.Upper = QcParams.UpperSpec
							XbarItems(LabelCount).Rprilimits.Lower = QcParams.LowerSpec
						' The plotted value is the count per unit, and its spread narrows with the
						' unit size.
						Case 3
							XbarItems(LabelCount).SSTotal = XbarItems(LabelCount).Ewmaxbar / XbarItems(LabelCount).Range
							OffsetX = Threshold / System.Math.Sqrt(ScaleX)
							XbarLimitCalculator2.UpdateControlLimits(OffsetY, OffsetX, LabelCount, BinCount, QcParams, XbarItems, MaxValue, MinValue)
							XbarItems(LabelCount).Rprilimits.Upper = QcParams.UpperSpec
							XbarItems(LabelCount).Rprilimits.Lower = QcParams.LowerSpec
					End Select
				End If
			Next
			ProgressReporter.DoEvents()
			' A ratio or count cannot be negative, so a negative lower bar is raised to zero.
			If QcParams.pBarLow(BinCount) < 0.0R Then QcParams.pBarLow(BinCount) = 0.0R
			If QcParams.showtrend = 1 Then
				ControlChartRules.FitSegmentRegression(BinCount, QcParams.obscount, 99, QcParams.RangeChart, XbarItems, QcParams.axbar(BinCount), QcParams.bxbar(BinCount), ParentPanel)
			End If
		Next
		' ResultCounts starts at Last and falls to the lowest row in each segment. ResultIndexes
		' starts at zero and rises to the highest row.
		If PanelIndex <> 0 Then
			ReDim ResultCounts(PointCountX)
			For BinCount = 1 To PointCountX
				ResultCounts(BinCount) = QcParams.Last
			Next
			ReDim ResultIndexes(PointCountX)
			For LabelCount = 1 To QcParams.obscount
				BinCount = System.Math.Abs(XbarItems(LabelCount).Segment)
				If BinCount > 0 Then
					LastIndex = XbarItems(LabelCount).Row
					If LastIndex > ResultIndexes(BinCount) Then ResultIndexes(BinCount) = LastIndex
					If LastIndex < ResultCounts(BinCount) Then ResultCounts(BinCount) = LastIndex
				End If
			Next
		End If
		If ItemIndex = 1 Then
			For BinCount = 1 To PointCountX
				' Each segment overwrites fixedxbar, so with StageType 0 only the last segment's
				' center remains.
				If QcParams.FixedMeanInt = 0 Then
					If QcParams.StageType = 0 Then
						QcParams.fixedxbar = GridValues(BinCount, 1)
					Else
						ExtraValues(BinCount) = GridValues(BinCount, 1)
					End If
				Else
					If QcParams.StageType = 0 Then
						QcParams.fixedxbar = GridValues(BinCount, 0)
					Else
						ExtraValues(BinCount) = GridValues(BinCount, 0)
					End If
				End If
			Next
		End If
		' For each change of segment value, the index of the previous segment's last point is
		' added to StatusText. Negative and positive values of the same segment count as a change
		' here.
		If ItemIndex = 2 Then
			If PointCountX > 1 Then
				currentSegment = XbarItems(1).Segment
				For obsIndex = 1 To QcParams.obscount
					If XbarItems(obsIndex).Segment <> currentSegment Then
						segmentEnd = obsIndex - 1
						StatusText = StatusText & StringTable.GetString(50054) & segmentEnd.ToString & StringTable.GetString(920824)
						currentSegment = XbarItems(obsIndex).Segment
					End If
				Next
			Else
				StatusText = ""
			End If
		End If
	End Sub

End Class
End Namespace
