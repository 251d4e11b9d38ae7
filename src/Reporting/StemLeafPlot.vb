' Builds text stem-and-leaf displays from a sorted sample: a single plot, and a back-to-back plot
' whose leaves are split by a parallel group array. It also forwards up to nine values to the
' report printer. Both builders follow the same path. Hinges and fences separate outliers, an
' interval count and a 1-2-5 step choose the line size, values are rescaled to leaf units, and
' each line then gets a count, a depth, a stem label and its leaves. Every result lands in the
' PlotState passed by reference: rows from index 1, low outliers in slot 0 and high outliers in
' slot 1. Settings such as LineWidth, FenceMultiplier, IntervalCount, ScaleIndex, StemStyle and
' ReverseOrder are read from it.
Namespace Reporting
Module StemLeafPlot

	''' <summary>
	''' Fills plot from values(1) to values(count), which are expected in ascending order, since
	''' hinges, fences and line membership all work by position. With fewer than three values it
	''' returns with RowCount 0 after allocating the empty buffers.
	''' </summary>
	Public Sub BuildStemLeafPlot(ByRef count As Integer, ByRef values() As Double, ByRef plot As Factors.PlotState)

		' Two slots each: index 0 for values below the lower fence, index 1 for values above the
		' upper fence.
		plot.OutlierSymbols = New String(1) {}
		plot.OutlierValues = New String(1) {}
		plot.OutlierCounts = New Integer(1) {}

		Dim text As String
		Dim breakpoint, tolerance As Double
		Dim negativeZero, k, scaleIndex, roundedPos, idx, lineNo, writeRemaining, dataIndex, lastIndex, firstIndex, pos As Integer
		Dim prevStem, stemStart As Double
		Dim trimCount As Integer
		Dim magnitude, width As Double
		Dim widthText As String
		Dim upperValue As Double
		Dim upperText As String
		Dim maxValue As Double
		Dim pastMedian As Integer
		Dim minValue As Double

		Dim separator As String = DataTypes.InteractionSymbol & StringTable.GetString(50054)

		Dim negativeStart As Integer
		Dim mantissas() As Integer
		Dim rawInterval, interval As Double

		Dim dataCount As Integer = count

		plot.RowCount = 0
		' Rows are filled from index 1 upward, at most up to index 2000, and the closing ReDim
		' Preserve trims the buffer to RowCount.
		plot.Rows = New Factors.FactorRow(2000) {}

		If dataCount < 3 Then Exit Sub

		Dim intervals, lineCount, stemCount, leafCount, exponent As Integer
		Dim quartilePos As Single
		Dim cumulative As Integer
		Dim mantissa As Double
		Dim stemWidth As Integer
		Dim stemValue As Double
		Dim depthText As String
		Dim maxLeaves, reserved As Integer
		Dim stepSize, power As Double
		Dim lowFormat, highFormat As String
		Dim rounded, roundedLow, roundedHigh As Double
		Dim data() As Double
		Dim centerIndex As Integer
		Dim highValue, upperQuartile, upperFence, lowValue, lowerQuartile, lowerFence As Double
		Dim copyIndex, searchIndex, backIndex As Integer
		Dim rangeCount As Double
		Dim roundIndex, padIndex, lowIndex, found As Integer
		Dim stemNumber As Double
		Dim highIndex As Integer
		Dim copyRows() As Factors.FactorRow
		Dim work As Double


		' Step multipliers 1, 2, 5 and 10 sit at indexes 1 to 4, and the automatic search starts
		' at 1. The chosen index later decides how many lines share one stem.
		mantissas = New Integer() {0, 1, 2, 5, 10}
		' The three slots after the data, dataCount + 1 to + 3, later tally values that scale to
		' zero from the negative side, values that are exactly zero, and values that scale to zero
		' from the positive side. Index 0 is unused.
		ReDim data(dataCount + 3)
		tolerance = 0.000001

		' Don't trim for now.
		trimCount = 0
		reserved = trimCount + 11
		' Twelve columns are held back for depth and stem. With LineWidth 80 this gives 68, and
		' the leaf loop stops each line at 67 leaves.
		maxLeaves = plot.LineWidth - reserved - 1

		' Select the middle 50%
		For copyIndex = 1 To dataCount
			data(copyIndex) = values(copyIndex)
		Next copyIndex

		' Hinge depth is half the truncated median depth. For n = 10, Int(6.5) / 2 = 3, so both
		' hinges are single values, data(3) and data(8). A half-depth such as 3.5 makes each hinge
		' the mean of two neighbours.
		quartilePos = Int((dataCount + 1) / 2.0F + 1.0F) / 2.0F
		pos = CInt(Int(quartilePos))
		lowerQuartile = (data(CInt(Int(quartilePos))) + data(CInt(Int(quartilePos + 0.5)))) / 2
		roundedPos = CInt(Int(quartilePos + 0.5))

		upperQuartile = data(dataCount - pos + 1)
		' When the depth rounds up, the upper hinge is also the mean of two neighbours.
		' Example: for n = 11, 3.5 becomes 4, giving (data(9) + data(8)) / 2.
		If pos <> roundedPos Then upperQuartile = (upperQuartile + data(dataCount - pos)) / 2
		' Fences sit FenceMultiplier hinge spreads outside the hinges, and values beyond them are
		' listed as outliers instead of leaves. Hinges 10 and 20 with multiplier 1.5 give fences
		' -5 and 35.
		lowerFence = lowerQuartile - plot.FenceMultiplier * (upperQuartile - lowerQuartile)
		upperFence = upperQuartile + plot.FenceMultiplier * (upperQuartile - lowerQuartile)

		' Find the first data point inside the lower fence
		firstIndex = pos
		' Only positions up to the lower hinge are scanned. If none reaches the fence, firstIndex
		' stays at pos, so at most pos - 1 values become low outliers.
		For searchIndex = 1 To pos
			If lowerFence <= data(searchIndex) Then
				firstIndex = searchIndex
				Exit For
			End If
		Next

		' Find the last data point inside the upper fence
		lastIndex = dataCount - pos + 1
		' Mirrors the low scan from the top down to the upper hinge position; values after
		' lastIndex become high outliers.
		For backIndex = dataCount To dataCount - pos + 1 Step -1
			If upperFence >= data(backIndex) Then
				lastIndex = backIndex
				Exit For
			End If
		Next

		lowValue = data(firstIndex)
		highValue = data(lastIndex)
		' If the in-fence values are all equal, the fences are dropped and every value is plotted.
		' A zero range therefore survives only when the whole sample is constant.
		If lowValue = highValue Then
			lastIndex = dataCount
			firstIndex = 1
			lowValue = data(firstIndex)
			highValue = data(lastIndex)
		End If

		' Determine the number of intervals
		Select Case plot.IntervalCount
			Case 0
				' The automatic count is ten times the common log of the number of in-fence
				' values. For example, 20 values give about 13.01 before TruncateWithTolerance
				' makes it whole.
				rangeCount = (lastIndex - firstIndex) + 1
				' The tolerance is added only when the value is exactly zero, so CommonLog never
				' receives 0.
				work = Math.Abs(rangeCount) + (1 - Math.Abs(Math.Sign(rangeCount))) * tolerance
				rangeCount = 10 * MathHelper.CommonLog(work)
				intervals = CInt(DistributionEstimators.TruncateWithTolerance(rangeCount, tolerance))
			Case Else
				intervals = plot.IntervalCount
		End Select

		' Determine the minimum and maximum
		minValue = lowValue
		maxValue = highValue


		' Calculate raw interval size which is scaled in 1, 2, 5 form.
		rawInterval = (maxValue - minValue) / intervals
		' A zero range would give a zero step and then a log of zero, so a unit range is used
		' instead.
		If rawInterval <= 0 Then
			maxValue = minValue + 1
			rawInterval = (maxValue - minValue) / intervals
		End If

		' First, find the magnitude of the interval.
		work = Math.Abs(rawInterval) + (1 - Math.Abs(Math.Sign(rawInterval))) * tolerance
		magnitude = MathHelper.CommonLog(work)
		' The exponent is the floor of log10 of the raw step, which leaves the mantissa roughly
		' between 1 and 10. A raw step of 0.37 gives log -0.43, exponent -1, power 0.1 and
		' mantissa 3.7.
		exponent = CInt(Int(magnitude + tolerance))

		' Next, calculate the power of ten and the mantissa
		power = System.Math.Pow(10, exponent)
		mantissa = rawInterval / power

		' Find the first mantissa that fits
		' Scale up and down
		scaleIndex = 4
		Select Case plot.ScaleIndex
			Case 0
				scaleIndex = 4
				' Takes the smallest of 1, 2, 5 and 10 that is not below the mantissa; for 3.7
				' this is index 3, step 5. A nonzero ScaleIndex skips the search.
				For idx = 1 To 4
					If mantissa <= mantissas(idx) Then
						scaleIndex = idx
						Exit For
					End If
				Next idx
			Case Else
				scaleIndex = plot.ScaleIndex
		End Select

		' Starting above intervals forces at least one pass. Each pass counts the lines the
		' current step needs from the truncated quotients of max and min. Automatic scaling widens
		' the step until that count fits. A fixed ScaleIndex instead raises intervals by one per
		' pass until it reaches the count.
		stemCount = intervals + 1
		While stemCount > intervals
			mantissa = mantissas(scaleIndex)
			interval = mantissa * power
			rounded = maxValue / interval
			roundedLow = minValue / interval

			rounded = DistributionEstimators.TruncateWithTolerance(rounded, tolerance)
			roundedLow = DistributionEstimators.TruncateWithTolerance(roundedLow, tolerance)

			stemCount = CInt(rounded - roundedLow + 1)

			' Max and min values can lie on a breakpoint.
			If (maxValue = 0 Or maxValue * (minValue / power) < 0) AndAlso intervals <> 1 Then
				' A range that touches or crosses zero needs both a negative-zero line and a
				' positive-zero line, so one more line is counted. A single-interval plot is
				' exempt.
				stemCount = stemCount + 1
			End If

			Select Case plot.ScaleIndex
				Case 0
					If stemCount > intervals Then
						' Going past index 4 wraps to index 1 and multiplies power by 10, so the
						' steps climb 1, 2, 5, 10 and then continue from 1 at the next power of
						' ten.
						scaleIndex = scaleIndex + 1
						If scaleIndex > 4 Then
							scaleIndex = 1
							power = power * 10
							exponent = exponent + 1
						End If
					End If
				Case Else
					intervals = intervals + 1
			End Select
		End While

		' Count the values that round to zero, by sign.
		data(dataCount + 1) = 0
		data(dataCount + 2) = 0
		data(dataCount + 3) = 0
		' centerIndex - 1, centerIndex and centerIndex + 1 hold the negative, exact-zero and
		' positive tallies. They are addressed by Math.Sign of the unscaled value, which is read
		' before it is overwritten.
		centerIndex = dataCount + 2
		For roundIndex = 1 To dataCount
			' Dividing by power converts each value to leaf units, after which its last digit is
			' the leaf and the rest is the stem. With power 10, the value 537 scales to 53, which
			' is stem 5 and leaf 3.
			work = data(roundIndex) / power
			rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
			If rounded = 0 Then data(centerIndex + Math.Sign(data(roundIndex))) += 1
			data(roundIndex) = rounded
		Next

		' Set the variables back
		minValue = data(firstIndex)
		maxValue = data(lastIndex)

		' Calculate the label value at the under-run and the Delta.
		stepSize = mantissa
		plot.LeafUnit = power.ToString()
		plot.StemUnit = (10 * power).ToString()
		' Create the nice format strings.
		If power >= 1 Then
			work = 53 * power
			rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
			lowFormat = CStr(rounded)
			work = 56 * power
			roundedHigh = DistributionEstimators.TruncateWithTolerance(work, tolerance)
			highFormat = CStr(roundedHigh)
		ElseIf power = 0.1 Then
			lowFormat = StringTable.GetString(1310070)
			highFormat = StringTable.GetString(1310079)
		Else
			lowFormat = StringTable.GetString(1310088)
			highFormat = StringTable.GetString(1310088)
			If Math.Abs(exponent) > 2 Then
				For padIndex = 1 To Math.Abs(exponent) - 2
					lowFormat = lowFormat & StringTable.GetString(5586)
					highFormat = highFormat & StringTable.GetString(5586)
				Next
			End If
			lowFormat = lowFormat & StringTable.GetString(107237)
			highFormat = highFormat & StringTable.GetString(106612)
		End If

		plot.ScaleDescription = StringTable.GetString(1310095) & plot.UnitName & StringTable.GetString(1310102) & lowFormat & StringTable.GetString(489786) & highFormat & StringTable.GetString(198807)

		' Next, write the labels.
		' What is the closest breakpoint <= min?
		depthText = ""
		cumulative = firstIndex - 1
		' The floor of min over the step, nudged by the tolerance, times the step gives the
		' nearest breakpoint at or below min. For example, min 23 with step 5 gives Int(4.6) = 4
		' and breakpoint 20.
		stemStart = Int((1 + tolerance) * minValue / stepSize + tolerance)
		breakpoint = stemStart * stepSize

		negativeStart = 1
		stemValue = breakpoint
		' For nonnegative data the stem counter starts one step back, so the first increment lands
		' it on the breakpoint. In the 23 example the first line has stemValue 20 and takes values
		' 20 to 24. Negative data keeps negativeStart at 1 and is not backed off.
		If minValue >= 0 Then
			negativeStart = 0
			stemValue = breakpoint - stepSize
		End If

		pastMedian = 0
		pos = firstIndex
		dataIndex = pos
		' Stem width is the longer formatted form of the first stem number plus one or plus
		' eleven, plus two, and never less than 4. A starting stemValue of 15 gives 2 and 12, so
		' the width is 2 + 2 = 4.
		work = stemValue / 10
		rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
		width = rounded + 1
		upperValue = width + 10
		widthText = Format(width)
		width = Len(Format(width))
		upperText = Format(upperValue)
		If Len(upperText) > width Then width = Len(upperText)
		stemWidth = CInt(width + 2)
		If stemWidth < 4 Then stemWidth = 4

		' Write the low outliers
		If cumulative <> 0 Then

			' Low outliers are the first firstIndex - 1 entries, listed with their unscaled values
			' and one OutlierSymbol each.
			plot.OutlierSymbols(0) = ""
			plot.OutlierCounts(0) = cumulative
			For lowIndex = 1 To cumulative
				plot.OutlierValues(0) &= ValueFormatter.FormatValue(values(lowIndex), plot.ValueFormat)
				' The separator goes between values only, never after the last one.
				If lowIndex <> cumulative Then plot.OutlierValues(0) &= separator
				plot.OutlierSymbols(0) &= plot.OutlierSymbol
			Next lowIndex

		End If

		negativeZero = 0
		prevStem = -1.7E+308
		writeRemaining = 1

		' dataIndex marks the first value not yet placed. Each pass ends with pos at the first
		' value that belongs to a later line, so pos - dataIndex is this line's count.
		For lineNo = 1 To stemCount
			plot.RowCount = plot.RowCount + 1

			' Get the next breakpoint
			depthText = ""
			breakpoint = breakpoint + stepSize

			' Find out how many data values are below this new breakpoint
			If stemValue = 0 Then
				' At the zero stem the counter stands still for one pass while negativeStart drops
				' to 0. Zero therefore gets two lines, one for the negative side and one for the
				' positive side.
				If negativeStart <> 0 Then
					negativeStart = 0
				Else
					stemValue = stemValue + stepSize
				End If
			Else
				stemValue = stemValue + stepSize
			End If
			leafCount = 0
			lineCount = 0
			found = 0
			' With a nonnegative breakpoint the scan stops at the first value equal to or above
			' it, so the line excludes its upper end. With a negative breakpoint only larger
			' values stop it, so values equal to the breakpoint stay on this line. If nothing
			' stops the scan, found stays 0 and the line takes every remaining in-fence value.
			For pos = firstIndex To lastIndex
				If data(pos) > breakpoint Then found = 1 : Exit For
				If breakpoint >= 0 Then
					If data(pos) = breakpoint Then found = 1 : Exit For
				End If
			Next
			' Use the boxplot scoop
			Select Case found
				Case 1
					' All values on the zero boundary scale to 0, so the tallies decide the split.
					' If no data lies above zero, every remaining value goes here. Otherwise this
					' line takes the values scaled to zero from below plus half the exact zeros;
					' two such negatives and three exact zeros advance pos by 2 + 1.
					If breakpoint = 0 Then
						If maxValue <= 0 Then
							pos = lastIndex + 1
						Else
							work = data(centerIndex) / 2
							rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
							pos = CInt(pos + data(centerIndex - 1) + rounded)
						End If
					End If
				Case 0
					pos = lastIndex + 1
			End Select
			' cumulative started at firstIndex - 1, so the depths include the low outliers.
			lineCount = pos - dataIndex
			cumulative = cumulative + lineCount

			' Record the count for this line
			plot.Rows(plot.RowCount).Count = lineCount

			' Depth
			If pastMedian <> 0 Then
				plot.Rows(plot.RowCount).Depth = Format(dataCount - (cumulative - lineCount))
				text = StringTable.GetString(50054) & Format(dataCount - (cumulative - lineCount))
				depthText = depthText & text
			ElseIf cumulative = dataCount / 2 Then
				pastMedian = 1
				plot.Rows(plot.RowCount).Depth = Format(cumulative)
				text = CStr(cumulative)
				depthText = depthText & text
			ElseIf cumulative >= (dataCount + 1) / 2 Then
				plot.Rows(plot.RowCount).Depth = StringTable.GetString(37189) & Format(lineCount) & StringTable.GetString(36888)
				depthText = depthText & StringTable.GetString(37189) & Format(lineCount) & StringTable.GetString(36888)
				pastMedian = 1
			Else
				plot.Rows(plot.RowCount).Depth = Format(cumulative)
				text = CStr(cumulative)
			End If
			If Len(depthText) < 7 Then depthText = depthText & Space(7 - Len(depthText))

			' Stem label
			work = stemValue / 10
			stemNumber = DistributionEstimators.TruncateWithTolerance(work, tolerance)
			' lowerQuartile is reused here as the leaf digit where this line starts, |stemValue -
			' 10 * stem|. For stemValue 25 that digit is 5, and it picks the suffix below.
			lowerQuartile = Math.Abs(stemValue - stemNumber * 10)
			text = Format(stemNumber)
			If negativeStart = 0 Then text = StringTable.GetString(50054) & text
			' Step 5 (index 3) splits each stem into two lines by that digit, step 2 (index 2)
			' into five, and steps 1 and 10 add no suffix. StemStyle 1 to 3 chooses among
			' string-table suffix sets, and any other StemStyle adds none.
			Select Case scaleIndex
				Case 3
					If negativeStart = 1 Then negativeZero = 1
					If lowerQuartile < 5 Then
						' A zero stem reached while negativeStart is still 1 gets entry 341362 in
						' front, which sets the negative zero line apart from the positive one.
						If stemNumber = 0 And negativeStart = 1 Then text = StringTable.GetString(341362) & text
						Select Case plot.StemStyle
							Case 1
								text = text & StringTable.GetString(1310157)
							Case 2
								text = text & StringTable.GetString(1310170)
							Case 3
								text = text & StringTable.GetString(1082579)
						End Select
						prevStem = stemNumber
					Else
						If stemNumber = 0 And negativeStart = 1 Then text = StringTable.GetString(341362) & text
						Select Case plot.StemStyle
							Case 1
								text = text & StringTable.GetString(1310175)
							Case 2
								text = text & StringTable.GetString(1310188)
							Case 3
								text = text & StringTable.GetString(1310193)
						End Select
						prevStem = stemNumber
					End If
				Case 2
					text = Trim(text)
					If negativeStart = 1 And stemNumber = 0 Then text = StringTable.GetString(341362) & text
					work = lowerQuartile / 2
					rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
					' trunc(digit / 2) + 1 maps the starting digits 0, 2, 4, 6 and 8 to cases 1 to
					' 5.
					Select Case CInt(rounded + 1)
						Case 1
							Select Case plot.StemStyle
								Case 1
									text = text & StringTable.GetString(1310198)
								Case 2
									text = text & StringTable.GetString(1310170)
								Case 3
									text = text & StringTable.GetString(1082579)
							End Select
							prevStem = stemNumber
						Case 2
							Select Case plot.StemStyle
								Case 1
									text = text & StringTable.GetString(1310211)
								Case 2
									text = text & StringTable.GetString(1310224)
								Case 3
									text = text & StringTable.GetString(1310229)
							End Select
							prevStem = stemNumber
						Case 3
							Select Case plot.StemStyle
								Case 1
									text = text & StringTable.GetString(1310234)
								Case 2
									text = text & StringTable.GetString(1310188)
								Case 3
									text = text & StringTable.GetString(1310247)
							End Select
							prevStem = stemNumber
						Case 4
							Select Case plot.StemStyle
								Case 1
									text = text & StringTable.GetString(1310252)
								Case 2
									text = text & StringTable.GetString(1310265)
								Case 3
									text = text & StringTable.GetString(1310270)
							End Select
							prevStem = stemNumber
						Case 5
							Select Case plot.StemStyle
								Case 1
									text = text & StringTable.GetString(1310275)
								Case 2
									text = text & StringTable.GetString(1310288)
								Case 3
									text = text & StringTable.GetString(1310193)
							End Select
							prevStem = stemNumber
					End Select
				Case Else
					' For steps 1 and 10, the whole label of the negative zero stem is replaced by
					' entry 1310293.
					If stemNumber = 0 And negativeStart = 1 Then text = StringTable.GetString(1310293)
			End Select

			' Labels are right-aligned to stemWidth, and longer labels are kept whole.
			If Len(text) < stemWidth Then text = Space(stemWidth - Len(text)) & text
			plot.Rows(plot.RowCount).Stem = text

			' Assumes that data is sorted and no values are missing
			If dataIndex <> pos Then
				Do
					work = data(dataIndex) / 10
					rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
					text = Format(Math.Abs(data(dataIndex) - rounded * 10))
					plot.Rows(plot.RowCount).Leaves &= text
					leafCount += 1
					' Once a line holds maxLeaves - 1 leaves, dataIndex jumps to pos. The rest of
					' the line's values still count in its depth but are drawn as no leaves.
					If leafCount >= maxLeaves - 1 Then
						dataIndex = pos
					Else
						dataIndex += 1
					End If
					' Exit For here leaves the whole line loop, not just this row, and
					' writeRemaining = 0 then suppresses the high-outlier listing.
					If dataIndex > dataCount Then writeRemaining = 0 : Exit For
				Loop Until dataIndex >= pos
			End If

		Next lineNo

		' Write remaining data values
		If writeRemaining = 1 AndAlso pos <= dataCount Then

			plot.OutlierSymbols(1) = ""
			plot.OutlierCounts(1) = 0
			For highIndex = pos To dataCount

				plot.OutlierValues(1) &= ValueFormatter.FormatValue(values(highIndex), plot.ValueFormat)
				If highIndex < dataCount Then plot.OutlierValues(1) &= separator
				plot.OutlierSymbols(1) &= plot.OutlierSymbol
				plot.OutlierCounts(1) += 1
			Next highIndex

		End If

		' Keeps RowCount + 1 entries, and index 0 stays unused.
		ReDim Preserve plot.Rows(plot.RowCount)
		' ReverseOrder 1 lists the highest stem first. The copy is taken first because writing
		' reversed rows straight into plot.Rows would overwrite entries not yet read.
		If plot.ReverseOrder = 1 Then
			' Reverse the order
			ReDim copyRows(plot.RowCount)
			For k = 1 To plot.RowCount
				copyRows(k) = plot.Rows(k)
			Next
			idx = plot.RowCount + 1
			For k = 1 To plot.RowCount
				idx = idx - 1
				plot.Rows(k) = copyRows(idx)
			Next
		End If

		' Clear memory
		System.Array.Clear(data, 0, data.Length)

	End Sub

	''' <summary>
	''' Builds the same plot over one pooled, sorted sample, with groups(i) tagging values(i): group
	''' 1 feeds the left side and group 2 the right. Fences, step and depths come from the pooled
	''' data, so both sides share stems. Leaves and outliers are additionally split into the Left
	''' and Right fields.
	''' </summary>
	Public Sub BuildBackToBackPlot(ByRef count As Integer, ByRef values() As Double, ByRef groups() As Integer, ByRef plot As Factors.PlotState)

		Dim text As String
		Dim breakpoint, tolerance As Double
		Dim negativeZero, k, scaleIndex, roundedPos, idx, lineNo, writeRemaining, dataIndex, lastIndex, firstIndex, pos As Integer
		Dim prevStem, stemStart As Double
		Dim trimCount As Integer
		Dim magnitude, width As Double
		Dim widthText As String
		Dim upperValue As Double
		Dim upperText As String
		Dim maxValue As Double
		Dim pastMedian As Integer
		Dim minValue As Double

		Dim separator As String = DataTypes.InteractionSymbol & StringTable.GetString(50054)
		' The shared outlier arrays are allocated but left unfilled; only the Left and Right
		' arrays receive outliers below.
		plot.OutlierSymbols = New String(1) {}
		plot.OutlierValues = New String(1) {}
		plot.OutlierCounts = New Integer(1) {}
		plot.LeftOutlierSymbols = New String(1) {}
		plot.LeftOutlierValues = New String(1) {}
		plot.LeftOutlierCounts = New Integer(1) {}
		plot.RightOutlierSymbols = New String(1) {}
		plot.RightOutlierValues = New String(1) {}
		plot.RightOutlierCounts = New Integer(1) {}

		Dim negativeStart As Integer
		Dim mantissas() As Integer
		Dim rawInterval, interval As Double

		Dim dataCount As Integer = count
		plot.RowCount = 0
		plot.Rows = New Factors.FactorRow(2000) {}
		If dataCount < 3 Then
			Exit Sub
		End If

		Dim intervals, lineCount, stemCount, leafCount, exponent As Integer
		Dim quartilePos As Single
		Dim cumulative As Integer
		Dim mantissa As Double
		Dim stemWidth As Integer
		Dim stemValue As Double
		Dim depthText As String
		Dim maxLeaves, reserved As Integer
		Dim stepSize, power As Double
		Dim lowFormat, highFormat As String
		Dim rounded, roundedLow, roundedHigh As Double
		Dim data() As Double
		Dim centerIndex As Integer
		Dim highValue, upperQuartile, upperFence, lowValue, lowerQuartile, lowerFence As Double
		Dim copyIndex, searchIndex, backIndex As Integer
		Dim rangeCount As Double
		Dim roundIndex, padIndex, clearIndex, lowIndex, found As Integer
		Dim stemNumber As Double
		Dim highIndex As Integer
		Dim copyRows() As Factors.FactorRow
		Dim work As Double

		mantissas = New Integer() {0, 1, 2, 5, 10}
		ReDim data(dataCount + 3)

		tolerance = 0.000001

		' Don't trim for now.
		trimCount = 0
		reserved = trimCount + 11
		maxLeaves = plot.LineWidth - reserved - 1

		' Select the middle 50%
		For copyIndex = 1 To dataCount
			data(copyIndex) = values(copyIndex)
		Next copyIndex

		' For n = 7, Int(4 + 1) / 2 = 2.5. The lower hinge is then (data(2) + data(3)) / 2 and the
		' upper hinge is (data(6) + data(5)) / 2.
		quartilePos = Int((dataCount + 1) / 2.0F + 1.0F) / 2.0F
		pos = CInt(Int(quartilePos))
		lowerQuartile = (data(CInt(Int(quartilePos))) + data(CInt(Int(quartilePos + 0.5)))) / 2
		roundedPos = CInt(Int(quartilePos + 0.5))

		upperQuartile = data(dataCount - pos + 1)
		If pos <> roundedPos Then upperQuartile = (upperQuartile + data(dataCount - pos)) / 2
		lowerFence = lowerQuartile - plot.FenceMultiplier * (upperQuartile - lowerQuartile)
		upperFence = upperQuartile + plot.FenceMultiplier * (upperQuartile - lowerQuartile)

		' Find the first data point inside the lower fence
		firstIndex = pos
		For searchIndex = 1 To pos
			If lowerFence <= data(searchIndex) Then
				firstIndex = searchIndex
				Exit For
			End If
		Next

		' Find the last data point inside the upper fence
		lastIndex = dataCount - pos + 1
		For backIndex = dataCount To dataCount - pos + 1 Step -1
			If upperFence >= data(backIndex) Then
				lastIndex = backIndex
				Exit For
			End If
		Next

		lowValue = data(firstIndex)
		highValue = data(lastIndex)
		If lowValue = highValue Then
			lastIndex = dataCount
			firstIndex = 1
			lowValue = data(firstIndex)
			highValue = data(lastIndex)
		End If

		' Determine the number of intervals
		Select Case plot.IntervalCount
			Case 0
				rangeCount = (lastIndex - firstIndex) + 1
				work = Math.Abs(rangeCount) + (1 - Math.Abs(Math.Sign(rangeCount))) * tolerance
				rangeCount = 10 * MathHelper.CommonLog(work)
				intervals = CInt(DistributionEstimators.TruncateWithTolerance(rangeCount, tolerance))
			Case Else
				intervals = plot.IntervalCount
		End Select

		' Determine the minimum and maximum
		minValue = lowValue
		maxValue = highValue


		' Calculate raw interval size which is scaled in 1, 2, 5 form.
		rawInterval = (maxValue - minValue) / intervals
		If rawInterval <= 0 Then
			maxValue = minValue + 1
			rawInterval = (maxValue - minValue) / intervals
		End If

		' First, find the magnitude of the interval.
		work = Math.Abs(rawInterval) + (1 - Math.Abs(Math.Sign(rawInterval))) * tolerance
		magnitude = MathHelper.CommonLog(work)
		exponent = CInt(Int(magnitude + tolerance))

		' Next, calculate the power of ten and the mantissa
		power = System.Math.Pow(10, exponent)
		mantissa = rawInterval / power

		' Find the first mantissa that fits
		' Scale up and down
		scaleIndex = 4
		Select Case plot.ScaleIndex
			Case 0
				scaleIndex = 4
				For idx = 1 To 4
					If mantissa <= mantissas(idx) Then
						scaleIndex = idx
						Exit For
					End If
				Next idx
			Case Else
				scaleIndex = plot.ScaleIndex
		End Select

		' Example: min 3, max 40 and 5 intervals give a raw step of 7.4, step 10, and 4 - 0 + 1 =
		' 5 lines, which fits on the first pass.
		stemCount = intervals + 1
		While stemCount > intervals
			mantissa = mantissas(scaleIndex)
			interval = mantissa * power
			rounded = maxValue / interval
			roundedLow = minValue / interval

			rounded = DistributionEstimators.TruncateWithTolerance(rounded, tolerance)
			roundedLow = DistributionEstimators.TruncateWithTolerance(roundedLow, tolerance)

			stemCount = CInt(rounded - roundedLow + 1)

			' Max and min values can lie on a breakpoint.
			If (maxValue = 0 Or maxValue * (minValue / power) < 0) AndAlso intervals <> 1 Then
				stemCount = stemCount + 1
			End If

			Select Case plot.ScaleIndex
				Case 0
					If stemCount > intervals Then
						scaleIndex = scaleIndex + 1
						If scaleIndex > 4 Then
							scaleIndex = 1
							power = power * 10
							exponent = exponent + 1
						End If
					End If
				Case Else
					intervals = intervals + 1
			End Select
		End While


		' Count the values that round to zero, by sign.
		data(dataCount + 1) = 0
		data(dataCount + 2) = 0
		data(dataCount + 3) = 0
		centerIndex = dataCount + 2
		For roundIndex = 1 To dataCount
			work = data(roundIndex) / power
			rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
			If rounded = 0 Then data(centerIndex + Math.Sign(data(roundIndex))) += 1
			data(roundIndex) = rounded
		Next

		' Set the variables back
		minValue = data(firstIndex)
		maxValue = data(lastIndex)

		' Calculate the label value at the under-run and the Delta.
		stepSize = mantissa
		plot.LeafUnit = power.ToString()
		plot.StemUnit = (10 * power).ToString()
		' Create the nice format strings.
		If power >= 1 Then
			work = 53 * power
			rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
			lowFormat = CStr(rounded)
			work = 56 * power
			roundedHigh = DistributionEstimators.TruncateWithTolerance(work, tolerance)
			highFormat = CStr(roundedHigh)
		ElseIf power = 0.1 Then
			lowFormat = StringTable.GetString(1310070)
			highFormat = StringTable.GetString(1310079)
		Else
			lowFormat = StringTable.GetString(1310088)
			highFormat = StringTable.GetString(1310088)
			If Math.Abs(exponent) > 2 Then
				For padIndex = 1 To Math.Abs(exponent) - 2
					lowFormat = lowFormat & StringTable.GetString(5586)
					highFormat = highFormat & StringTable.GetString(5586)
				Next
			End If
			lowFormat = lowFormat & StringTable.GetString(107237)
			highFormat = highFormat & StringTable.GetString(106612)
		End If

		plot.ScaleDescription = StringTable.GetString(1310095) & plot.UnitName & StringTable.GetString(1310102) & lowFormat & StringTable.GetString(489786) & highFormat & StringTable.GetString(198807)

		' Next, write the labels.
		' What is the closest breakpoint <= min?
		depthText = ""
		cumulative = firstIndex - 1
		stemStart = Int((1 + tolerance) * minValue / stepSize + tolerance)
		breakpoint = stemStart * stepSize

		negativeStart = 1
		stemValue = breakpoint
		If minValue >= 0 Then
			negativeStart = 0
			stemValue = breakpoint - stepSize
		End If

		pastMedian = 0
		pos = firstIndex
		dataIndex = pos
		work = stemValue / 10
		rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
		width = rounded + 1
		upperValue = width + 10
		widthText = Format(width)
		width = Len(Format(width))
		upperText = Format(upperValue)
		If Len(upperText) > width Then width = Len(upperText)
		stemWidth = CInt(width + 2)
		If stemWidth < 4 Then stemWidth = 4

		' Both sides start with zero counts and empty text, so the += and &= below accumulate from
		' a known state.
		For clearIndex = 0 To 1
			plot.LeftOutlierCounts(clearIndex) = 0
			plot.LeftOutlierValues(clearIndex) = ""
			plot.LeftOutlierSymbols(clearIndex) = ""
			plot.RightOutlierCounts(clearIndex) = 0
			plot.RightOutlierValues(clearIndex) = ""
			plot.RightOutlierSymbols(clearIndex) = ""
		Next

		' Write the low outliers
		If cumulative <> 0 Then
			For lowIndex = 1 To cumulative
				' Low outliers go left for group 1 and right for any other group. A value outside
				' groups 1 and 2 is therefore listed on the right here, while its leaf appears on
				' neither side.
				If groups(lowIndex) = 1 Then

					plot.LeftOutlierCounts(0) += 1
					plot.LeftOutlierValues(0) &= ValueFormatter.FormatValue(values(lowIndex), plot.ValueFormat)
					If lowIndex <> cumulative Then plot.LeftOutlierValues(0) &= separator
					plot.LeftOutlierSymbols(0) &= plot.OutlierSymbol

				Else

					plot.RightOutlierCounts(0) += 1
					plot.RightOutlierValues(0) &= ValueFormatter.FormatValue(values(lowIndex), plot.ValueFormat)
					If lowIndex <> cumulative Then plot.RightOutlierValues(0) &= separator
					plot.RightOutlierSymbols(0) &= plot.OutlierSymbol

				End If
			Next lowIndex

			' The separator test uses the position of the last low outlier overall, not per side,
			' so a side's list can end with a separator. Each list is then passed through
			' ValueFormatter.TrimSeparator.
			plot.LeftOutlierValues(0) = ValueFormatter.TrimSeparator(separator, plot.LeftOutlierValues(0))
			plot.RightOutlierValues(0) = ValueFormatter.TrimSeparator(separator, plot.RightOutlierValues(0))
		End If

		negativeZero = 0
		prevStem = -1.7E+308
		writeRemaining = 1

		For lineNo = 1 To stemCount
			plot.RowCount = plot.RowCount + 1

			' Get the next breakpoint
			depthText = ""
			breakpoint = breakpoint + stepSize

			' Find out how many data values are below this new breakpoint
			If stemValue = 0 Then
				If negativeStart <> 0 Then
					negativeStart = 0
				Else
					stemValue = stemValue + stepSize
				End If
			Else
				stemValue = stemValue + stepSize
			End If
			leafCount = 0
			lineCount = 0
			found = 0
			For pos = firstIndex To lastIndex
				If data(pos) > breakpoint Then found = 1 : Exit For
				If breakpoint >= 0 Then
					If data(pos) = breakpoint Then found = 1 : Exit For
				End If
			Next
			' Use the boxplot scoop
			Select Case found
				Case 1
					If breakpoint = 0 Then
						If maxValue <= 0 Then
							pos = lastIndex + 1
						Else
							work = data(centerIndex) / 2
							rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
							pos = CInt(pos + data(centerIndex - 1) + rounded)
						End If
					End If
				Case 0
					pos = lastIndex + 1
			End Select
			lineCount = pos - dataIndex
			cumulative = cumulative + lineCount

			' Per-side leaf text and lengths are reset for every row, including rows that receive
			' no values.
			With plot.Rows(plot.RowCount)
				.LeftLength = 0
				.RightLength = 0
				.LeftLeaves = ""
				.RightLeaves = ""
			End With

			' Record the count for this line
			plot.Rows(plot.RowCount).Count = lineCount

			' Depth
			If pastMedian <> 0 Then
				plot.Rows(plot.RowCount).Depth = Format(dataCount - (cumulative - lineCount))
				text = StringTable.GetString(50054) & Format(dataCount - (cumulative - lineCount))
				depthText = depthText & text
			ElseIf cumulative = dataCount / 2 Then
				pastMedian = 1
				plot.Rows(plot.RowCount).Depth = Format(cumulative)
				text = CStr(cumulative)
				depthText = depthText & text
			ElseIf cumulative >= (dataCount + 1) / 2 Then
				plot.Rows(plot.RowCount).Depth = StringTable.GetString(37189) & Format(lineCount) & StringTable.GetString(36888)
				depthText = depthText & StringTable.GetString(37189) & Format(lineCount) & StringTable.GetString(36888)
				pastMedian = 1
			Else
				plot.Rows(plot.RowCount).Depth = Format(cumulative)
				text = CStr(cumulative)
			End If
			If Len(depthText) < 7 Then depthText = depthText & Space(7 - Len(depthText))

			' Stem label
			work = stemValue / 10
			stemNumber = DistributionEstimators.TruncateWithTolerance(work, tolerance)
			lowerQuartile = Math.Abs(stemValue - stemNumber * 10)
			text = Format(stemNumber)
			If negativeStart = 0 Then text = StringTable.GetString(50054) & text
			Select Case scaleIndex
				Case 3
					If negativeStart = 1 Then negativeZero = 1
					If lowerQuartile < 5 Then
						If stemNumber = 0 And negativeStart = 1 Then text = StringTable.GetString(341362) & text
						Select Case plot.StemStyle
							Case 1
								text = text & StringTable.GetString(1310157)
							Case 2
								text = text & StringTable.GetString(1310170)
							Case 3
								text = text & StringTable.GetString(1082579)
						End Select

						prevStem = stemNumber
					Else
						If stemNumber = 0 And negativeStart = 1 Then text = StringTable.GetString(341362) & text
						Select Case plot.StemStyle
							Case 1
								text = text & StringTable.GetString(1310175)
							Case 2
								text = text & StringTable.GetString(1310188)
							Case 3
								text = text & StringTable.GetString(1310193)
						End Select

						prevStem = stemNumber
					End If
				Case 2
					text = Trim(text)
					If negativeStart = 1 And stemNumber = 0 Then text = StringTable.GetString(341362) & text
					work = lowerQuartile / 2
					rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
					Select Case CInt(rounded + 1)
						Case 1

							Select Case plot.StemStyle
								Case 1
									text = text & StringTable.GetString(1310198)
								Case 2
									text = text & StringTable.GetString(1310170)
								Case 3
									text = text & StringTable.GetString(1082579)
							End Select


							prevStem = stemNumber
						Case 2
							Select Case plot.StemStyle
								Case 1
									text = text & StringTable.GetString(1310211)
								Case 2
									text = text & StringTable.GetString(1310224)
								Case 3
									text = text & StringTable.GetString(1310229)
							End Select

							prevStem = stemNumber
						Case 3
							Select Case plot.StemStyle
								Case 1
									text = text & StringTable.GetString(1310234)
								Case 2
									text = text & StringTable.GetString(1310188)
								Case 3
									text = text & StringTable.GetString(1310247)
							End Select

							prevStem = stemNumber
						Case 4
							Select Case plot.StemStyle
								Case 1
									text = text & StringTable.GetString(1310252)
								Case 2
									text = text & StringTable.GetString(1310265)
								Case 3
									text = text & StringTable.GetString(1310270)
							End Select

							prevStem = stemNumber
						Case 5
							Select Case plot.StemStyle
								Case 1
									text = text & StringTable.GetString(1310275)
								Case 2
									text = text & StringTable.GetString(1310288)
								Case 3
									text = text & StringTable.GetString(1310193)
							End Select

							prevStem = stemNumber
					End Select
				Case Else
					If stemNumber = 0 And negativeStart = 1 Then text = StringTable.GetString(1310293)
			End Select

			If Len(text) < stemWidth Then text = Space(stemWidth - Len(text)) & text
			plot.Rows(plot.RowCount).Stem = text

			' Assumes that data is sorted and no values are missing
			If dataIndex <> pos Then
				With plot.Rows(plot.RowCount)
					.LeftLength = 0
					.RightLength = 0
				End With
				Do
					work = data(dataIndex) / 10
					rounded = DistributionEstimators.TruncateWithTolerance(work, tolerance)
					text = Format(Math.Abs(data(dataIndex) - rounded * 10))
					With plot.Rows(plot.RowCount)
						.Leaves &= text
						' Every leaf goes into the combined Leaves. Only groups 1 and 2 also go to
						' LeftLeaves or RightLeaves, in pooled sorted order.
						If groups(dataIndex) = 1 Then
							.LeftLeaves &= text
						ElseIf groups(dataIndex) = 2 Then
							.RightLeaves &= text
						End If
					End With

					leafCount += 1
					If leafCount >= maxLeaves - 1 Then
						dataIndex = pos
					Else
						dataIndex += 1
					End If
					' The side lengths are stored before leaving the line loop early, because Exit
					' For skips the per-row update that follows.
					If dataIndex > dataCount Then
						writeRemaining = 0
						With plot.Rows(plot.RowCount)
							.LeftLength = Len(.LeftLeaves)
							.RightLength = Len(.RightLeaves)
						End With
						Exit For
					End If
				Loop Until dataIndex >= pos
			End If

			' Get the max length for each
			With plot.Rows(plot.RowCount)
				' Each side length is the length of that side's leaf string, one character per
				' leaf digit.
				.LeftLength = Len(.LeftLeaves)
				.RightLength = Len(.RightLeaves)
			End With
		Next lineNo

		' Write remaining data values
		If writeRemaining = 1 AndAlso pos <= dataCount Then

			For highIndex = pos To dataCount

				' High outliers are split by group the same way the low ones are.
				If groups(highIndex) = 1 Then

					plot.LeftOutlierCounts(1) += 1
					plot.LeftOutlierValues(1) &= ValueFormatter.FormatValue(values(highIndex), plot.ValueFormat)
					If highIndex <> cumulative Then plot.LeftOutlierValues(1) &= separator
					plot.LeftOutlierSymbols(1) &= plot.OutlierSymbol

				Else

					plot.RightOutlierCounts(1) += 1
					plot.RightOutlierValues(1) &= ValueFormatter.FormatValue(values(highIndex), plot.ValueFormat)
					If highIndex <> cumulative Then plot.RightOutlierValues(1) &= separator
					plot.RightOutlierSymbols(1) &= plot.OutlierSymbol
				End If

			Next highIndex

			' Both high lists also pass through TrimSeparator, for the same per-side separator
			' reason as the low lists.
			plot.LeftOutlierValues(1) = ValueFormatter.TrimSeparator(separator, plot.LeftOutlierValues(1))
			plot.RightOutlierValues(1) = ValueFormatter.TrimSeparator(separator, plot.RightOutlierValues(1))
		End If

		' Trimming and optional reversal match the single plot, and LeftLeaves and RightLeaves
		' move with their rows.
		ReDim Preserve plot.Rows(plot.RowCount)
		If plot.ReverseOrder = 1 Then
			' Reverse the order
			ReDim copyRows(plot.RowCount)
			For k = 1 To plot.RowCount
				copyRows(k) = plot.Rows(k)
			Next
			idx = plot.RowCount + 1
			For k = 1 To plot.RowCount
				idx = idx - 1
				plot.Rows(k) = copyRows(idx)
			Next
		End If
		' Clear memory
		System.Array.Clear(data, 0, data.Length)
	End Sub

	''' <summary>
	''' Forwards args(1) to args(count) to the report printer with a 0 after each value. Counts 1 to
	''' 4 call WriteCells, counts 5 to 9 call WriteRow, and any other count writes nothing. args is
	''' read from index 1, so it needs at least count + 1 entries.
	''' </summary>
	Public Sub WriteFormattedArguments(ByVal count As Integer, ByVal args() As Object, ByRef header As ReportTypes.HeType)
		Select Case count
			Case 1
				ReportPrinter.WriteCells(args(1), 0, header)
			Case 2
				ReportPrinter.WriteCells(args(1), 0, args(2), 0, header)
			Case 3
				ReportPrinter.WriteCells(args(1), 0, args(2), 0, args(3), 0, header)
			Case 4
				ReportPrinter.WriteCells(args(1), 0, args(2), 0, args(3), 0, args(4), 0, header)
			Case 5
				ReportPrinter.WriteRow(args(1), 0, args(2), 0, args(3), 0, args(4), 0, args(5), 0, header)
			Case 6
				ReportPrinter.WriteRow(args(1), 0, args(2), 0, args(3), 0, args(4), 0, args(5), 0, args(6), 0, header)
			Case 7
				ReportPrinter.WriteRow(args(1), 0, args(2), 0, args(3), 0, args(4), 0, args(5), 0, args(6), 0, args(7), 0, header)
			Case 8
				ReportPrinter.WriteRow(args(1), 0, args(2), 0, args(3), 0, args(4), 0, args(5), 0, args(6), 0, args(7), 0, args(8), 0, header)
			Case 9
				ReportPrinter.WriteRow(args(1), 0, args(2), 0, args(3), 0, args(4), 0, args(5), 0, args(6), 0, args(7), 0, args(8), 0, args(9), 0, header)
		End Select
	End Sub
End Module
End Namespace
