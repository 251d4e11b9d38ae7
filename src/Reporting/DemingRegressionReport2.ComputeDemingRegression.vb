' Reads every row that passes the filter and splits rows by an optional single grouping variable.
' For each group it fits a robust line of Y on X from a shifted median of all pairwise slopes, and
' adds descriptive statistics and a Kendall rank correlation. When a grouping variable is set, a
' first pass over the rows collects its distinct levels into _regression.GroupingLevels. A second
' pass appends each complete row's X, Y and Y−X into _regression.Group(j) and keeps running sums
' and extremes. The last loop turns these into means, quartiles, deviations, slope and intercept
' with confidence limits. A failure sets _errorMessage and leaves early, and -1.7E+308 marks a
' statistic that could not be computed.
Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport2

#Region " Procedure "


	Private Sub ComputeDemingRegression()

		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(799803))

		' Both passes walk every row from 1 to CellWriter.GetCount(), and each group's arrays are
		' sized by _endRow so that one group could hold every row.
		_startRow = 1
		_totalRows = CellWriter.GetCount()
		_endRow = _totalRows

		' These arrays are 1-based and only element 1 is filled. TotalVars becomes the largest
		' variable number in use because the value arrays are read by VarNo, as in
		' MetaY(MetaYStats(1).VarNo).
		Dim MetaYStats(_regression.NumYVars) As DataTypes.ValueType
		Dim MetaXStats(_regression.NumXVars) As DataTypes.ValueType
		Dim MetaGStats(_regression.NumGroupingVars) As DataTypes.ValueType
		Dim MetaG(0) As Object
		Dim MetaX(0) As Object
		Dim MetaY(0) As Object
		Dim TotalVars As Integer = 0

		If _regression.Y_InputType = Regression.InputKind.SingleVariable Then
			MetaYStats(1).VarNo = _regression.YVars(1).Var.VarNo
			MetaYStats(1).InternalType = FENBEFEN.Enums._InternalType.Numeric
			MetaYStats(1).DataType = _regression.YVars(1).Var.DataType
			Me._xColumnName = ColumnWriter.FormatFactor(_regression.YVars(1), _groupIndex, 0)
			TotalVars = MathHelper.Max(TotalVars, MetaYStats(1).VarNo)
		End If
		If _regression.X_InputType = Regression.InputKind.SingleVariable Then
			MetaXStats(1).VarNo = _regression.XVars(1).Var.VarNo
			MetaXStats(1).InternalType = FENBEFEN.Enums._InternalType.Numeric
			MetaXStats(1).DataType = _regression.XVars(1).Var.DataType
			Me._yColumnName = ColumnWriter.FormatFactor(_regression.XVars(1), _groupIndex, 0)
			TotalVars = MathHelper.Max(TotalVars, MetaXStats(1).VarNo)
		End If

		If _regression.NumGroupingVars = 1 Then
			MetaGStats(1).VarNo = _regression.GroupingVars(1).Var.VarNo
			MetaGStats(1).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
			MetaGStats(1).DataType = _regression.GroupingVars(1).Var.DataType
			Me._groupColumnName = ColumnWriter.FormatFactor(_regression.GroupingVars(1), _groupIndex, 0)
			TotalVars = MathHelper.Max(TotalVars, MetaGStats(1).VarNo)
		End If

		' The value buffers are resized only now, once TotalVars is known, so that index VarNo
		' exists.
		ReDim MetaY(TotalVars)
		ReDim MetaX(TotalVars)

		'Grouping Variables


		Dim G_Count As Integer
		Dim i As Integer
		Dim Row As Integer
		Dim rc As Integer
		Dim rcY As Integer
		Dim rcX As Integer
		Dim j As Integer
		Dim k As Integer

		If _regression.NumGroupingVars = 1 Then
			ReDim MetaG(TotalVars)
			Dim GroupingMatrix(,) As Object

			' GroupingMatrix has room for 20 levels of the single grouping variable, and
			' TableBuilder.UpdateVariableValues works within that bound.
			Dim MaxNoOfGroupLevels As Integer = 20

			ReDim GroupingMatrix(_regression.NumGroupingVars, MaxNoOfGroupLevels)

			Dim CountArray(1) As Integer

			Dim TempGroupingArray(,) As Object
			ReDim TempGroupingArray(0, 0)

			' The first pass reads only the grouping value, using MetaX as a scratch buffer, and
			' rc = 0 marks a readable value. The counters it bumps are reset before the main pass.
			For i = _startRow To _endRow

				' Every 100 rows the UI gets a chance to refresh and the current row number is
				' posted to the notes.
				If (i Mod 100) = 0 Then
					ProgressReporter.DoEvents()
					NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(998425) & i)
				End If

				If FilterEngine.IsRowAllowed(i) = True Then

					_regression.NumRowsProcessed = _regression.NumRowsProcessed + 1
					CellWriter.ReadRecord(i, 1, MetaGStats, MetaX, rc)

					If rc = 0 Then
						Call TableBuilder.UpdateVariableValues(1, MaxNoOfGroupLevels, _regression.GroupingVars, CountArray, MetaX, GroupingMatrix)
					Else
						_regression.MissingCount = _regression.MissingCount + 1
					End If
				End If
			Next

			' CountArray(1) now holds the number of distinct grouping values that
			' UpdateVariableValues collected.
			_regression.NumGroupingLevels = CountArray(1)


			' GroupingMatrix becomes the final level values and labels, after which the working
			' matrices are shrunk to release memory.
			LevelBuilder.BuildLevels(_regression.NumGroupingLevels, _regression.GroupingVars(1), _groupIndex, GroupingMatrix, _regression.GroupingLevels, _regression.GroupingLabels, TempGroupingArray)

			ReDim GroupingMatrix(0, 0)
			ReDim TempGroupingArray(0, 0)


		Else
			'There are no grouping variables selected.

			_regression.NumGroupingLevels = 1
			' Without grouping there is one level with a fixed label, so every later per-group
			' loop runs exactly once.
			ReDim _regression.GroupingLevels(_regression.NumGroupingLevels)
			ReDim _regression.GroupingLabels(_regression.NumGroupingLevels)

			_regression.GroupingLevels(1) = StringTable.GetString(28070)
			_regression.GroupingLabels(1) = StringTable.GetString(28070)

		End If

		' Each group gets storage for up to _endRow points, which Initialize sizes from the Y and
		' X counts.
		ReDim _regression.Group(_regression.NumGroupingLevels)

		For G_Count = 1 To _regression.NumGroupingLevels
			_regression.Group(G_Count).Initialize(_endRow, _regression.NumYVars, _regression.NumXVars)
		Next

		' These are reset so the reported counts come only from the main pass, since the first
		' pass also incremented them.
		_regression.NumRowsProcessed = 0
		_regression.MissingCount = 0

		'Main Processing


		For Row = _startRow To _endRow

			If (Row Mod 100) = 0 Then
				ProgressReporter.DoEvents()
				NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(998472) & Row)
			End If

			If FilterEngine.IsRowAllowed(Row) = True Then

				' Counted after the filter test, so only allowed rows are counted.
				_regression.NumRowsProcessed = _regression.NumRowsProcessed + 1

				'Grouping
				CellWriter.ReadRecord(Row, _regression.NumGroupingVars, MetaGStats, MetaG, rc)

				'Response
				CellWriter.ReadRecord(Row, _regression.NumYVars, MetaYStats, MetaY, rcY)

				'Predictors
				CellWriter.ReadRecord(Row, _regression.NumXVars, MetaXStats, MetaX, rcX)


				' With one Y and one X variable, the two tests pass only when rcY and rcX are
				' below 1. A row is therefore kept only if its grouping, response and predictor
				' all read cleanly.
				Dim GoodData As Boolean = (rcY < _regression.NumYVars) And (rcX < _regression.NumXVars) And (rc = 0)

				If GoodData = True Then

					'If either Y or X are not zero (not equal to zero), then increment the Missing Counter
					If (rcY > 0) Or (rcX > 0) Then
						_regression.MissingCount = _regression.MissingCount + 1
					End If

					If _regression.NumGroupingLevels > 1 Then
						' AddUniqueObject sets j to the position of this row's grouping value
						' within GroupingLevels.
						LogLinearModelHelpers.AddUniqueObject(MetaG(_regression.GroupingVars(1).Var.VarNo), _
															  _regression.GroupingVars(1).Var.DataType, _
															  _regression.NumGroupingLevels, _regression.GroupingLevels, j)
					Else
						j = 1
					End If


					' Each kept row is appended at index N. Weights are always 1, so SumWeights
					' equals N, and Diff holds Y − X.
					With _regression.Group(j)
						'Define the number of rows of data.
						.N += 1
						.Weights(.N) = 1
						.SumWeights += .Weights(.N)

						.Row(.N) = Row

						.YData(.N) = CDbl(MetaY(MetaYStats(1).VarNo))
						.SumY += .YData(.N)

						.XData(.N) = CDbl(MetaX(MetaXStats(1).VarNo))
						.SumX += .XData(.N)

						.Diff(.N) = .YData(.N) - .XData(.N)
						.SumD += .Diff(.N)

						' The first point seeds all six extremes and later points only widen them.
						If .N = 1 Then
							.XMin = .XData(.N)
							.YMin = .YData(.N)
							.DMinimum = .Diff(.N)
							.XMax = .XData(.N)
							.YMax = .YData(.N)
							.DMaximum = .Diff(.N)
						Else
							If .XMin > .XData(.N) Then .XMin = .XData(.N)
							If .YMin > .YData(.N) Then .YMin = .YData(.N)
							If .DMinimum > .Diff(.N) Then .DMinimum = .Diff(.N)
							If .XMax < .XData(.N) Then .XMax = .XData(.N)
							If .YMax < .YData(.N) Then .YMax = .YData(.N)
							If .DMaximum < .Diff(.N) Then .DMaximum = .Diff(.N)
						End If

					End With
				Else
					_regression.MissingCount = _regression.MissingCount + 1
				End If

			End If
		Next

		' This error means no row passed the filter, or no grouping level was found.
		If _regression.NumRowsProcessed = 0 Or _regression.NumGroupingLevels = 0 Then
			_errorMessage = StringTable.GetString(998875)
			Exit Sub
		End If

		' With a single group, having no complete rows at all is reported as a separate error.
		If _regression.NumGroupingLevels <= 1 Then
			If _regression.Group(1).N = 0 Then
				_errorMessage = StringTable.GetString(999007)
				Exit Sub
			End If
		End If

		Dim s As String
		s = StringTable.GetString(1178165)

		NoteWriter.AppendText(_panel.RichTextBox_Notes, s)

		For k = 1 To _regression.NumGroupingLevels
			If _regression.NumGroupingLevels > 1 Then
				s &= StringTable.GetString(999224) & k
				NoteWriter.AppendText(_panel.RichTextBox_Notes, s)
			End If

			With _regression.Group(k)
				' A group needs more than 3 points and non-constant X and Y. Otherwise only
				' BetaError is set and the group's other statistics are left as Initialize made
				' them.
				If (.N > 3) And (.XMin <> .XMax) And (.YMin <> .YMax) Then

					Dim sum_d_mean_x(.N) As Double
					Dim sum_d_mean_y(.N) As Double
					Dim DiffArray(.N) As Double
					Dim dxx As Double
					Dim dyy As Double
					Dim ddiff As Double

					.YMean = .SumY / .N
					.XMean = .SumX / .N

					.DMean = .SumD / .N

					'Compute the variance of each variable.
					Dim x2 As Double
					Dim y2 As Double
					Dim d As Double

					Dim VarianceX As Double
					Dim VarianceY As Double
					Dim VarianceD As Double

					VarianceX = 0
					VarianceY = 0
					VarianceD = 0

					' The data are copied into separate arrays because those copies get sorted for
					' quantiles, while XData and YData must stay paired by row for the pairwise
					' slopes.
					For Row = 1 To .N

						'Store the X, Y, and Diffs in an array
						sum_d_mean_x(Row) = .XData(Row)
						sum_d_mean_y(Row) = .YData(Row)
						DiffArray(Row) = .Diff(Row)

						'Accumulate across rows to compute the variances
						dxx = .XData(Row) - .XMean
						dyy = .YData(Row) - .YMean
						ddiff = .Diff(Row) - .DMean

						x2 = dxx * dxx
						y2 = dyy * dyy
						d = ddiff * ddiff
						VarianceX = VarianceX + x2
						VarianceY = VarianceY + y2
						VarianceD = VarianceD + d

					Next

					' Tau is computed from the copies before they are sorted at the next step,
					' which would break the X-Y pairing.
					RegressionMethods.ComputeKendallTau(.N, sum_d_mean_x, sum_d_mean_y, .Tau, .TauZ)

					RegressionMethods.ComputeFixedVarianceZInterval(.N, .Tau, _regression.Alpha_CI, .TauLCL, .TauUCL)

					RegressionMethods.ComputeTwoTailedPValue(0, .TauZ, .TauPVal)

					Call ArraySorter.Sort(.N, sum_d_mean_x)
					Call ArraySorter.Sort(.N, sum_d_mean_y)
					Call ArraySorter.Sort(.N, DiffArray)

					.XMedian = Medians.PercentileValue(1, 0.5, .N, sum_d_mean_x)
					.YMedian = Medians.PercentileValue(1, 0.5, .N, sum_d_mean_y)
					.DMedian = Medians.PercentileValue(1, 0.5, .N, DiffArray)

					.XQ1 = Medians.PercentileValue(1, 0.25, .N, sum_d_mean_x)
					.YQ1 = Medians.PercentileValue(1, 0.25, .N, sum_d_mean_y)
					.DQ1 = Medians.PercentileValue(1, 0.25, .N, DiffArray)

					.XQ3 = Medians.PercentileValue(1, 0.75, .N, sum_d_mean_x)
					.YQ3 = Medians.PercentileValue(1, 0.75, .N, sum_d_mean_y)
					.DQ3 = Medians.PercentileValue(1, 0.75, .N, DiffArray)

					If .N > 1 Then

						' These are sample deviations with divisor N − 1, and each standard error
						' is SD/√N, so SD 2 with N 4 gives 1.
						.SDY = Math.Sqrt(Math.Abs(VarianceY / (.N - 1)))
						.SDX = Math.Sqrt(Math.Abs(VarianceX / (.N - 1)))
						.SDD = Math.Sqrt(Math.Abs(VarianceD / (.N - 1)))

						Dim sqrtN As Double = Math.Sqrt(.N)

						.StdErrX = .SDX / sqrtN
						.StdErrY = .SDY / sqrtN
						.StdErrD = .SDD / sqrtN

						' The coefficient of variation is SD/mean. A mean within 1e-10 of zero
						' gets the -1.7E+308 marker instead of a huge ratio.
						If Math.Abs(.XMean) > 0.0000000001 Then
							.COVX = .SDX / .XMean
						Else
							.COVX = -1.7E+308
						End If

						If Math.Abs(.YMean) > 0.0000000001 Then
							.COVY = .SDY / .YMean
						Else
							.COVY = -1.7E+308
						End If

						If Math.Abs(.DMean) > 0.0000000001 Then
							.COVD = .SDD / .DMean
						Else
							.COVD = -1.7E+308
						End If

					End If

					Dim NIntervals As Double
					' There is one slope per pair of points, N(N−1)/2, so N = 100 gives 4950. The
					' 5,000,000 cap allows N up to 3162, and larger groups skip the slope fit.
					NIntervals = (.N * (.N - 1)) / 2
					If NIntervals <= 5000000 Then
						Dim ColSlope(CInt(NIntervals)) As Double

						Dim NObs As Integer
						Dim Neg As Integer
						Dim Pos As Integer
						Dim m As Integer
						Dim nx As Integer
						Dim ny As Integer
						Dim Zeros As Integer

						Dim xi As Integer
						Dim xj As Integer
						Dim xDiff As Double
						Dim yDiff As Double

						Dim x1 As Double
						Dim y1 As Double
						Dim x3 As Double
						Dim y3 As Double

						NObs = 0
						Neg = 0
						Pos = 0
						nx = 0
						ny = 0
						Zeros = 0
						m = 0
						' Y is negated when Tau < 0 so the slopes describe a rising relation, and
						' the sign is restored after the limits are found. Identical points only
						' add to Zeros and are left out of ColSlope. Equal Y gives a slope of 0,
						' equal X gives ±infinity, and Neg and Pos count slopes below and above
						' zero.
						For xi = 1 To .N - 1
							For xj = xi + 1 To .N

								x1 = .XData(xi)
								y1 = .YData(xi)

								x3 = .XData(xj)
								y3 = .YData(xj)

								'Negate the Y values if Tau < 0
								If .Tau < 0 Then
									y1 = -y1
									y3 = -y3
								End If

								xDiff = x1 - x3
								yDiff = y1 - y3

								If (xDiff = 0) And (yDiff = 0) Then
									Zeros = Zeros + 1

								ElseIf (yDiff = 0) And (xDiff < 0) Then
									'The X value is lower than the X in jX
									'since the xDiff is less than zero
									NObs = NObs + 1
									ColSlope(NObs) = 0
									nx = nx + 1
									Neg = Neg + 1

								ElseIf (yDiff = 0) And (xDiff > 0) Then
									'yDiff is zero so the y values are the same
									'xDiff > 0, so the x value is lower in jX
									NObs = NObs + 1
									ColSlope(NObs) = 0
									nx = nx + 1
									Pos = Pos + 1

								ElseIf (xDiff = 0) And (yDiff < 0) Then
									'xDiff = 0,so x-values are the same
									'yDiff < 0, so the y-value in jX is higher
									NObs = NObs + 1
									ColSlope(NObs) = Double.NegativeInfinity
									ny = ny + 1
									Neg = Neg + 1

								ElseIf (xDiff = 0) And (yDiff > 0) Then
									'xDiff = 0 x-values are the same
									'yDiff > 0 y-values in jX is lower
									NObs = NObs + 1
									ColSlope(NObs) = Double.PositiveInfinity
									ny = ny + 1
									Pos = Pos + 1

								Else
									'All different values of x and y.
									NObs = NObs + 1
									ColSlope(NObs) = yDiff / xDiff
									m = m + 1
									If ColSlope(NObs) < 0 Then Neg = Neg + 1
									If ColSlope(NObs) > 0 Then Pos = Pos + 1
								End If

							Next

						Next

						' NIntervals now counts only the slopes actually stored, which excludes
						' identical pairs.
						NIntervals = NObs

						ReDim .Beta(1)
						ReDim .BetaLCL(1)
						ReDim .BetaUCL(1)

						' With fewer than 6 usable slopes, every coefficient, limit and Cusum
						' value gets the marker.
						If NIntervals < 6 Then
							.Beta(0) = -1.7E+308
							.BetaUCL(0) = -1.7E+308
							.BetaLCL(0) = -1.7E+308
							.Beta(1) = -1.7E+308
							.BetaUCL(1) = -1.7E+308
							.BetaLCL(1) = -1.7E+308
							.CusumZ = -1.7E+308
							.CusumPValue = -1.7E+308

						Else
							Dim SDNumerator As Double
							Call ArraySorter.Sort(NIntervals, ColSlope)

							' Row is reused as the shift floor(Neg/2) added to the median index.
							' For example, 7 slopes with Neg = 3 give shift 1 and index (7+1)/2+1
							' = 5, clamped to 1..7.
							Row = CInt(Math.Floor(Neg / 2))

							If (MathHelper.IsOdd(NIntervals)) Then
								'NIntervals is odd

								SDNumerator = ((NIntervals + 1) / 2) + Row
								SDNumerator = Math.Max(1, SDNumerator)
								SDNumerator = Math.Min(NIntervals, SDNumerator)

								.Beta(1) = ColSlope(CInt(SDNumerator))
							Else
								'NIntervals is even.

								SDNumerator = CInt(((NIntervals) / 2)) + Row
								SDNumerator = Math.Max(1, SDNumerator)
								SDNumerator = Math.Min(NIntervals, SDNumerator)

								Dim SDNum1 As Integer
								SDNum1 = (SDNumerator + 1)
								SDNum1 = Math.Min(NIntervals, SDNum1)

								Dim Slope1 As Double
								Dim Slope2 As Double
								Slope1 = ColSlope(CInt(SDNumerator))
								Slope2 = ColSlope(SDNum1)
								'Compute the median.

								If Double.IsInfinity(Slope1) = True Then
									.Beta(1) = -1.7E+308

								ElseIf Double.IsInfinity(Slope2) = True Then
									.Beta(1) = -1.7E+308
								Else
									Dim Prod As Double = Slope1 * Slope2
									If Prod >= 0 Then
										'If the slopes are both 0, then the result is 0.
										.Beta(1) = Math.Sqrt(Prod)
									Else
										.Beta(1) = (Slope1 + Slope2) / 2
									End If
								End If
							End If

							If .Beta(1) <> -1.7E+308 Then

								Dim dz As Double
								' The width is z(1−α/2)·√(N(N−1)(2N+5)/18). For N = 10 and α =
								' 0.05 that is about 1.96·11.18 ≈ 21.9, so with 45 slopes ma ≈
								' (45−21.9)/2 and ka = 45 − ma + 1, both shifted by Row and
								' clamped to the stored range.
								dz = NormalDistribution.ComputeNormalQuantile(1 - (_regression.Alpha_CI / 2))
								dz = dz * Math.Sqrt(((.N) * (.N - 1) * (2 * .N + 5)) / 18)

								'Compute M(alpha/2)
								Dim ma As Integer
								Dim ka As Integer
								ma = MathHelper.Max(MathHelper.ToInt((NIntervals - dz) / 2), 1)
								ka = CInt(MathHelper.Min((NIntervals - ma) + 1, NIntervals))

								.BetaLCL(1) = ColSlope(MathHelper.Max(ma + Row, 1))
								.BetaUCL(1) = ColSlope(CInt(MathHelper.Min(ka + Row, NIntervals)))

								If .Tau < 0 Then
									.Beta(1) = -.Beta(1)
									.BetaLCL(1) = -.BetaLCL(1)
									.BetaUCL(1) = -.BetaUCL(1)
								End If

								'Begin beta0 computations
								Dim yDm(.N) As Double
								Dim ydh(.N) As Double
								Dim yDL(.N) As Double
								Dim ytemp As Double
								For i = 1 To .N
									ytemp = .YData(i)
									yDm(i) = ytemp - (.Beta(1) * .XData(i))
									ydh(i) = ytemp - (.BetaLCL(1) * .XData(i))
									yDL(i) = ytemp - (.BetaUCL(1) * .XData(i))
								Next

								Call ArraySorter.Sort(.N, yDm)
								Call ArraySorter.Sort(.N, ydh)
								Call ArraySorter.Sort(.N, yDL)

								' An odd N takes the middle sorted value, and an even N averages
								' the two middle values.
								If MathHelper.IsOdd(.N) <> 0 Then
									'N is odd
									Dim Nodd As Integer
									Nodd = CInt(((.N + 1) / 2))
									.Beta(0) = yDm(Nodd)
									.BetaUCL(0) = ydh(Nodd)
									.BetaLCL(0) = yDL(Nodd)
								Else
									Dim Neven As Integer
									Neven = CInt((.N / 2))
									.Beta(0) = (yDm(Neven) + yDm(Neven + 1)) / 2
									.BetaUCL(0) = (ydh(Neven) + ydh(Neven + 1)) / 2
									.BetaLCL(0) = (yDL(Neven) + yDL(Neven + 1)) / 2
								End If
							Else
								' If the slope could not be formed, the intercept and all limits
								' get the marker and Beta(1) keeps it.
								.Beta(0) = -1.7E+308
								.BetaUCL(0) = -1.7E+308
								.BetaLCL(0) = -1.7E+308
								.BetaUCL(1) = -1.7E+308
								.BetaLCL(1) = -1.7E+308
							End If
						End If


					End If

				Else
					' BetaError marks a group that had too few points or a constant X or Y.
					.BetaError = True
				End If

			End With

		Next

	End Sub

#End Region


End Class
End Namespace
