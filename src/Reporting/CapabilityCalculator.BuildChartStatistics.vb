' Reads each allowed row in the chart span into a subgroup record, then works out centre and
' spread estimates for each segment for the control and capability charts. The first pass fills
' SubgroupRows with each row's mean, range, standard deviation and segment. It also adds up
' per-segment totals, but only for rows with a positive segment. The segment loop turns those
' totals into columns of estimates in Hessian (means), Covariance (ranges), Transform (standard
' deviations) and Plane (sigmas), with column 0 holding the fixed values. It can refine them by
' repeatedly dropping out-of-limit rows, then copies them into CorrelationMatrix, Matrix, Grid and
' Surface before the series, limits, capability and cusum steps run.
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class CapabilityCalculator

	Private Sub BuildChartStatistics()

		'Exclude supressions
		ControlChartRules.SetRowRange(QcParams.RowStop, QcParams.CalcRows)
		''alter rows
		''clear 1 row breaks
		ControlChartRules.SetRowRange(QcParams.RowStop, QcParams.ChartRows)
		' The span that gets read is the union of the calculation rows and the chart rows, so rows
		' outside the calculation segments can still be graphed.
		QcParams.First = QcParams.CalcRows.First
		QcParams.Last = QcParams.CalcRows.Last
		''       If there are additional rows on last this allows them to be graphed
		If QcParams.ChartRows.Last > QcParams.Last Then _
		   QcParams.Last = QcParams.ChartRows.Last
		'       If there are additional rows on first this allows them to be graphed
		If QcParams.ChartRows.First < QcParams.First Then _
		QcParams.First = QcParams.ChartRows.First

		' Each per-segment array below is indexed 1 To Attempts by segment number; index 0 of the
		' two-dimensional arrays is used only as the fixed-value column.
		Attempts = QcParams.CalcRows.NumSegments
		''set up arrays
		If QcParams.Last <= QcParams.First Then
			' An empty or inverted span leaves nothing to chart, so the caption is set and no
			' arrays are built.
			Caption = Tokens(116)
			Return
		End If

		ReDim Zs(Attempts)
		ReDim Xs(Attempts)
		ReDim Ys(Attempts)
		ReDim Sizes(Attempts)
		ReDim Coordinates(Attempts)
		ReDim Matrix(Attempts, 3)
		ReDim Covariance(Attempts, 3)
		ReDim Jacobian(Attempts, 3)
		ReDim Buffer(Attempts)

		ReDim Grid(Attempts, 3)
		ReDim Transform(Attempts, 3)
		ReDim Kernel(Attempts, 3)
		ReDim Surface(Attempts, 3)
		ReDim Plane(Attempts, 3)
		ReDim Volume(Attempts, 3)

		ReDim Phases(Attempts)
		ReDim Coefs(Attempts)
		ReDim Forces(Attempts)
		ReDim Hessian(Attempts, 3)
		ReDim CorrelationMatrix(Attempts, 3)
		ReDim Projection(Attempts, 3)
		ReDim Ordering(Attempts)

		ReDim Targets(QcParams.NumVars)
		ReDim QcParams.mincount(Attempts)
		ReDim QcParams.XCenter(Attempts)
		ReDim QcParams.XSigma(Attempts)
		ReDim QcParams.arbar(Attempts)
		ReDim QcParams.axbar(Attempts)
		ReDim QcParams.brbar(Attempts)
		ReDim QcParams.bxbar(Attempts)
		ReDim QcParams.rcenter(Attempts)
		ReDim QcParams.rsigma(Attempts)
		ReDim QcParams.Mean(Attempts)
		ReDim QcParams.Sigma(Attempts)
		ReDim QcParams.capcount(Attempts)
		ReDim QcParams.cl3Lower(Attempts)
		ReDim QcParams.cl3upper(Attempts)
		ReDim QcParams.cl4lower(Attempts)
		ReDim QcParams.cl4upper(Attempts)

		ReDim QcParams.PrcntUs(Attempts)
		ReDim QcParams.PrcntLs(Attempts)

		ReDim QcParams.bin(Attempts, 7)
		ReDim QcParams.bincount(Attempts, 7)
		ReDim QcParams.cpk1(Attempts)
		ReDim QcParams.cpk2(Attempts)
		ReDim QcParams.cpk(Attempts)
		ReDim QcParams.CP(Attempts)
		ReDim QcParams.ztarget(Attempts)
		ReDim QcParams.zlower(Attempts)
		ReDim QcParams.zupper(Attempts)
		ReDim QcParams.cpLower(Attempts)
		ReDim QcParams.cpUpper(Attempts)
		ReDim QcParams.cpkLower(Attempts)
		ReDim QcParams.cpkUpper(Attempts)
		ReDim QcParams.Freq(Attempts, 10)
		ReDim QcParams.xbarLow(Attempts)
		ReDim QcParams.xbarUp(Attempts)
		ReDim QcParams.sbarLow(Attempts)
		ReDim QcParams.sbarUp(Attempts)
		ReDim QcParams.rbarLow(Attempts)
		ReDim QcParams.rbarUp(Attempts)
		ReDim QcParams.Count(Attempts)

		Size = 1000
		Capacity = 0
		ReDim SigmaValues(Size)

		' Paired trackers start at opposite extremes so the first value given to WidenRange sets
		' both ends: Exponent/Multiplier for row ranges, Loss/Gain for row means,
		' Friction/Momentum for row standard deviations, Lambda/Bias for individual values.
		Exponent = 1.7E+308
		Multiplier = -1.7E+308

		Loss = Exponent
		Gain = Multiplier

		Friction = 1.7E+308
		Momentum = -1.7E+308

		For Layer = 1 To Attempts
			' Starting at NumVars means any smaller non-empty subgroup lowers the per-segment
			' minimum count.
			QcParams.mincount(Layer) = QcParams.NumVars
		Next
		QcParams.MaxCount = 0

		Bias = -1.7E+308
		Lambda = 1.7E+308

		NoteWriter.AppendText(Panel.RichTextBox_Notes, Tokens(34))

		ReDim Records(Kind)

		'reset observation counter for this new rundo
		QcParams.obscount = 0
		' Last is an upper bound on kept rows, so these arrays cannot overflow; SubgroupRows is
		' trimmed to obscount after the pass.
		ReDim SubgroupRows(QcParams.Last)
		ReDim Names(QcParams.Last)

		For Trials = QcParams.First To QcParams.Last
			' Every 1000 rows the UI is pumped and a progress note is written, which keeps long
			' reads responsive.
			If Trials Mod 1000 = 0 Then
				ProgressReporter.DoEvents()
				NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(Trials))
			End If

			''filter and suppression
			If FilterEngine.IsRowAllowed(Trials) = True Then

				''   correct data based on formulas
				CellWriter.ReadRecord(Trials, LabelVarIndex, Entries, Records, Start)
				''See if observation is missing for this row
				If Start <> 0 AndAlso QcParams.LabelVar > 0 Then _
				If Entries(LabelVarIndex).IsMissing = True Then Start = Start - 1
				' Start is stored as the row's missing count, and a missing label is not counted
				' against the row, so a row is kept only when at least one analysed variable is
				' present.
				If Start < QcParams.NumVars Then
					QcParams.obscount = QcParams.obscount + 1
					CurrentRow = QcParams.obscount
					' The row's segment is taken from the last segment whose start is at or before
					' the row. It is positive inside that segment, negative past its end, and -1
					' before every segment. For example, with segments 10-20 and 30-40, row 25
					' gets -1, row 35 gets 2 and row 5 stays -1.
					SubgroupRows(QcParams.obscount).Row = Trials
					SubgroupRows(QcParams.obscount).Segment = -1
					For Level = 1 To QcParams.CalcRows.NumSegments
						If QcParams.CalcRows.rFirst(Level) <= Trials Then
							If Trials <= QcParams.CalcRows.RLast(Level) Then
								SubgroupRows(QcParams.obscount).Segment = Level
							Else
								SubgroupRows(QcParams.obscount).Segment = -Level
							End If
						End If
					Next
					Layer = SubgroupRows(QcParams.obscount).Segment
					SubgroupRows(QcParams.obscount).Missing = Start
					' The label value names the row when present and non-empty; otherwise the row
					' number is formatted as its name.
					If QcParams.LabelVar > 0 Then
						Title = CStr(Records(QcParams.LabelVar))
						If Title > "" Then
							Names(QcParams.obscount) = Title
						Else
							Names(QcParams.obscount) = Format(Trials, "")
						End If
					Else
						Names(QcParams.obscount) = Format(Trials, "")
					End If

					ColumnCount = 0
					ChiSquare = 0.0#
					' Range is the spread between Entropy and Divergence after every present value
					' has passed through WidenRange.
					Divergence = 1.7E+308
					Entropy = -1.7E+308

					'Compute Means of the variables choosen
					ReDim Preserve SubgroupRows(CurrentRow).RawData(QcParams.NumVars)
					' Present values are packed into RawData from index 1 in the order they are
					' met, then the array is cut to ColumnCount, so gaps from missing variables
					' never appear.
					For Level = 1 To QcParams.NumVars
						If Not Entries(Level).IsMissing Then
							Skew = CDbl(Records(Entries(Level).VarNo))
							Targets(Level) = Skew
							MathHelper.WidenRange(Skew, Lambda, Bias)
							MathHelper.WidenRange(Skew, Divergence, Entropy)
							ChiSquare = ChiSquare + Targets(Level)

							ColumnCount = ColumnCount + 1
							SubgroupRows(CurrentRow).RawData(ColumnCount) = Skew

						End If
					Next
					SubgroupRows(CurrentRow).NumRawData = ColumnCount

					ReDim Preserve SubgroupRows(CurrentRow).RawData(ColumnCount)
					SubgroupRows(CurrentRow).Range = Entropy - Divergence

					' Only rows inside a segment feed the segment totals: the count of rows, count
					' of values, sum of values and sum of ranges.
					If Layer > 0 Then
						QcParams.Count(Layer) += 1
						Sizes(Layer) += ColumnCount
						CorrelationMatrix(Layer, 1) += ChiSquare
						Coordinates(Layer) += SubgroupRows(CurrentRow).Range
					End If

					SubgroupRows(CurrentRow).Count = ColumnCount
					' Row mean is the value sum over the present count. For example, values 4, 6,
					' 8 give sum 18, mean 6 and range 8 - 4 = 4.
					ChiSquare = ChiSquare / ColumnCount
					SubgroupRows(CurrentRow).xbar = ChiSquare
					' These fields start at the sentinel so later series code can tell which rows
					' have no moving-average or EWMA value yet.
					If QcParams.ShowMA = 1 Then
						SubgroupRows(CurrentRow).Ewmaxbar = -1.7E+308
						SubgroupRows(CurrentRow).ExLimits.Upper = -1.7E+308
						SubgroupRows(CurrentRow).ExLimits.Lower = -1.7E+308
					End If

					If QcParams.ShowEwmaXbar = 1 Then
						SubgroupRows(CurrentRow).Ewmaxbar = -1.7E+308
						SubgroupRows(CurrentRow).ExLimits.Upper = -1.7E+308
						SubgroupRows(CurrentRow).ExLimits.Lower = -1.7E+308
					End If

					If QcParams.ShowEwmaR = 1 Then
						SubgroupRows(CurrentRow).EwmaRbar = -1.7E+308
						SubgroupRows(CurrentRow).ErLimits.Upper = -1.7E+308
						SubgroupRows(CurrentRow).ErLimits.Lower = -1.7E+308
					End If

					' compute min and max ranges and subgroup means.

					MathHelper.WidenRange(SubgroupRows(CurrentRow).Range, Exponent, Multiplier)
					MathHelper.WidenRange(SubgroupRows(CurrentRow).xbar, Loss, Gain)

					If ColumnCount > 0 And Layer > 0 Then
						If ColumnCount < QcParams.mincount(Layer) Then _
						QcParams.mincount(Layer) = ColumnCount
					End If

					If ColumnCount > QcParams.MaxCount Then _
					QcParams.MaxCount = ColumnCount
					' Rows with two or more values get a sample standard deviation; single-value
					' rows instead feed Xs, Zs and Ys at 268 for the individuals estimate.
					If ColumnCount > 1 Then
						If Layer > 0 Then
							Ordering(Layer) = Ordering(Layer) + 1
						End If
						''HAVE multiple values
						Iterations = 0
						SubgroupRows(CurrentRow).SD = 0.0#
						For Level = 1 To QcParams.NumVars
							If Not Entries(Level).IsMissing Then
								Shift = Targets(Level) - ChiSquare
								Shift = Shift * Shift
								SubgroupRows(CurrentRow).SSTotal += Shift
								If Layer > 0 Then _
								Coefs(Layer) = Coefs(Layer) + Shift
								SubgroupRows(CurrentRow).SD += Shift
								' Iterations skips the first present value, so SsTotalCount and
								' Forces grow by n - 1 per row. This is the degrees of freedom for
								' the pooled sigma at 309.
								If Iterations = 1 Then
									SubgroupRows(CurrentRow).SsTotalCount += 1
									If Layer > 0 Then Forces(Layer) += 1
								End If
								Iterations = 1
							End If
						Next


						If SubgroupRows(CurrentRow).SD > 0.0# Then
							' Dividing by n - 1 gives the sample standard deviation. For 4, 6, 8
							' the squared deviations sum to 8, 8 / 2 = 4, and the square root is
							' 2.
							SubgroupRows(CurrentRow).SD = Math.Sqrt(SubgroupRows(CurrentRow).SD / (ColumnCount - 1))
							MathHelper.WidenRange(SubgroupRows(CurrentRow).SD, Friction, Momentum)
							If Layer > 0 Then _
							Buffer(Layer) = Buffer(Layer) + SubgroupRows(CurrentRow).SD
						End If

					Else
						' Xs counts single values, Zs sums them and Ys sums their squares, which
						' is enough for a one-pass variance later.
						If Not Entries(1).IsMissing Then
							If Layer > 0 Then
								Xs(Layer) = Xs(Layer) + 1
								Zs(Layer) = Zs(Layer) + Targets(1)
								Ys(Layer) = Ys(Layer) + Targets(1) * Targets(1)
							End If
						End If
					End If

				End If
			End If
		Next

		' Groups and Ranks record the lowest and highest row number per segment. Math.Abs assigns
		' rows past a segment's end to that segment, and Groups starts at Last so any row lowers
		' it.
		If Frame <> 0 Then
			ReDim Groups(Attempts)
			For Layer = 1 To Attempts
				Groups(Layer) = QcParams.Last
			Next
			ReDim Ranks(Attempts)
			For CurrentRow = 1 To QcParams.obscount
				Layer = Math.Abs(SubgroupRows(CurrentRow).Segment)
				If Layer > 0 Then
					Trials = SubgroupRows(CurrentRow).Row
					If Trials > Ranks(Layer) Then
						Ranks(Layer) = Trials
					End If
					If Trials < Groups(Layer) Then
						Groups(Layer) = Trials
					End If
				End If
			Next
		End If
		ProgressReporter.DoEvents()
		' No kept rows, or rows that all lack values, stop the calculation with a caption before
		' any division by row counts.
		If QcParams.MaxCount <= 0 Or QcParams.obscount < 1 Then
			Caption = Tokens(117)
			Exit Sub
		End If

		ReDim Preserve SubgroupRows(QcParams.obscount)
		For Layer = 1 To Attempts
			' Pooled sigma is the square root of total squared deviations over total degrees of
			' freedom. For example, rows with SS 8 and 2, each of three values, give 10 / 4 = 2.5
			' and a sigma of about 1.58.
			If Forces(Layer) > 1.0# Then
				Phases(Layer) = Coefs(Layer) / Forces(Layer)
				Plane(Layer, 1) = Math.Sqrt(Phases(Layer))
			Else
				Phases(Layer) = 0.0#
				Plane(Layer, 1) = 0.0#
			End If
			' With only individual values there are no subgroup ranges, so consecutive row means
			' form moving ranges instead; the first row, or a row after a sentinel mean, gets the
			' sentinel range.
			If QcParams.MaxCount = 1 Then
				QcParams.RangeChart = 0
				NoteWriter.AppendText(Panel.RichTextBox_Notes, Tokens(133))
				Revision = 0
				Noise = 0
				Angle = -1.7E+308
				For CurrentRow = 1 To QcParams.obscount
					If CurrentRow Mod 1000 = 0 Then
						ProgressReporter.DoEvents()
						NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(CurrentRow))
					End If
					Confidence = SubgroupRows(CurrentRow).xbar
					If Angle <> -1.7E+308 And Confidence <> -1.7E+308 Then
						Revision = Revision + 1
						SubgroupRows(CurrentRow).Range = Math.Abs(Angle - Confidence)
						MathHelper.WidenRange(SubgroupRows(CurrentRow).Range, Exponent, Multiplier)
						Noise = Noise + SubgroupRows(CurrentRow).Range
					Else
						SubgroupRows(CurrentRow).Range = -1.7E+308
					End If
					If Confidence <> -1.7E+308 Then _
					Angle = Confidence
				Next

				ProgressReporter.DoEvents()
				If Revision > 0 Then
					' For means 5, 7, 4 the moving ranges are 2 and 3, so Coefficient is 5 / 2 =
					' 2.5; it stands in for the average range at 362.
					Coefficient = Noise / Revision
				Else
					Coefficient = 0.0#
				End If
			End If

			If Sizes(Layer) > 0 Then
				' The grand mean is weighted by values rather than rows. For example, row sums 18
				' (three values) and 10 (two values) give 28 / 5 = 5.6.
				Hessian(Layer, 1) = CorrelationMatrix(Layer, 1) / Sizes(Layer)
				Hessian(Layer, 2) = Hessian(Layer, 1)
				Hessian(Layer, 3) = Hessian(Layer, 1)
			End If

			If QcParams.Count(Layer) > 0 Then
				If QcParams.MaxCount > 1 Then
					' Average range and average standard deviation per row fill all three columns;
					' the refinement pass may later replace them.
					Covariance(Layer, 2) = Coordinates(Layer) / QcParams.Count(Layer)
					Covariance(Layer, 3) = Covariance(Layer, 2)
					Covariance(Layer, 1) = Covariance(Layer, 2)
					Transform(Layer, 3) = Buffer(Layer) / QcParams.Count(Layer)
					Transform(Layer, 2) = Transform(Layer, 3)
					Transform(Layer, 1) = Transform(Layer, 3)
				Else
					Covariance(Layer, 2) = Coefficient
					Covariance(Layer, 3) = Coefficient
					Covariance(Layer, 1) = Coefficient
					Transform(Layer, 3) = 0
					Transform(Layer, 2) = 0
					If Xs(Layer) > 0.0# Then
						Zs(Layer) = Zs(Layer) / Xs(Layer)
						' One-pass sample variance: (sum of squares - n * mean squared) / (n - 1).
						' For 2, 4, 6 this is (56 - 48) / 2 = 4, giving a standard deviation of 2.
						Transform(Layer, 1) = (Ys(Layer) - Zs(Layer) * Zs(Layer) * Xs(Layer)) / (Xs(Layer) - 1)
						' Not (x >= 0) also catches NaN, which a single value gives as 0 / 0, so
						' the square root always gets a non-negative number.
						If Not (Transform(Layer, 1) >= 0) Then _
						Transform(Layer, 1) = 0
						Transform(Layer, 1) = Math.Sqrt(Transform(Layer, 1))
						'get constant from arrays 1-25
						MinValue = NormalDistribution.SdFactor(Xs(Layer))
						Plane(Layer, 1) = Transform(Layer, 1) / MinValue
					End If
				End If
			End If

			' Mode 2 uses column 0, the fixed sigma, which is zero when DecimalPlaces is 0, so the
			' run stops with a caption instead.
			If Retries = 2 And DecimalPlaces = 0 Then
				Caption = Tokens(118)
				Exit Sub
			End If

			' Occurrences picks the sigma column that sets the limits: 2 (from ranges) or 3 (from
			' standard deviations) by chart type, 1 for pooled, 0 for fixed.
			Select Case Retries
				Case 0
					If QcParams.RangeChart = 0 Then
						Occurrences = 2
					Else
						Occurrences = 3
					End If
				Case 1
					Occurrences = 1
				Case 2
					Occurrences = 0
			End Select

			' Individual-value data uses factors for size 2 because each moving range spans two
			' consecutive values.
			If QcParams.MaxCount > 1 Then
				Delta = NormalDistribution.RangeFactor(QcParams.MaxCount, Samples)
				Factor = NormalDistribution.RangeSpreadFactor(QcParams.MaxCount, Residuals)
				Tolerance = NormalDistribution.SdFactor(QcParams.MaxCount)
				QcParams.f1mc = NormalDistribution.SdSpreadFactor(QcParams.MaxCount, Tolerance)
			Else
				Delta = NormalDistribution.RangeFactor(2, Samples)
				Factor = NormalDistribution.RangeSpreadFactor(2, Residuals)
				Tolerance = NormalDistribution.SdFactor(2)
				QcParams.f1mc = NormalDistribution.SdSpreadFactor(2, Tolerance)
			End If
			Scale = Tolerance
			QcParams.d3mc = Factor

			Beta = Delta
			' Column 0 is the fixed column: sigma is FixedSigma or zero, and the expected range
			' and standard deviation are that sigma times the range and SD factors.
			If DecimalPlaces = 0 Then
				Plane(Layer, 0) = 0.0#
			Else
				Plane(Layer, 0) = QcParams.FixedSigma
			End If


			Covariance(Layer, 0) = Plane(Layer, 0) * Beta
			Transform(Layer, 0) = Plane(Layer, 0) * Scale

			If QcParams.FixedMeanInt = 0 Then
				Hessian(Layer, 0) = 0.0#
			Else
				Hessian(Layer, 0) = QcParams.fixedxbar
			End If

			ProgressReporter.DoEvents()
			Surface(Layer, 0) = Plane(Layer, 0)
			Matrix(Layer, 0) = Covariance(Layer, 0)
			Grid(Layer, 0) = Transform(Layer, 0)
			CorrelationMatrix(Layer, 0) = Hessian(Layer, 0)

			' Column 2 and 3 sigmas come from dividing the average range and average SD by their
			' factors.
			Plane(Layer, 2) = Covariance(Layer, 2) / Beta
			Plane(Layer, 3) = Transform(Layer, 3) / Scale

			ReDim Volume(Layer, 3)
			ReDim Projection(Layer, 3)
			ReDim Jacobian(Layer, 3)
			ReDim Kernel(Layer, 3)


			If Generation = 1 Then

				NoteWriter.AppendText(Panel.RichTextBox_Notes, Tokens(134))

				For Level = 0 To 3
					Volume(Layer, Level) = Plane(Layer, Level)
					Projection(Layer, Level) = Hessian(Layer, Level)
				Next

				Epsilon = QcParams.d3mc

				' Each of the Phase passes keeps only rows of this segment whose mean lies within
				' mean ± Norm * sigma / sqrt(MaxCount), and for subgroups only rows whose range or
				' SD is within Baseline. For example, mean 10, Norm 3, sigma 2 and MaxCount 4 give
				' 7 to 13. The kept rows then supply the next pass's mean and sigmas.
				For Repeat = 1 To Phase
					If QcParams.MaxCount > 1 Then
						If QcParams.RangeChart = 0 Then

							Baseline = Volume(Layer, Occurrences) * (Beta + Norm * QcParams.d3mc)
						Else
							Baseline = Volume(Layer, Occurrences) * (Scale + Norm * QcParams.f1mc)
						End If
					Else
						Baseline = Volume(Layer, Occurrences) * (Beta + Norm * QcParams.d3mc)

					End If

					Limit = 0
					Determinant = 0.0#
					Inertia = 0.0#
					Torque = 0.0#
					Load = 0.0#
					Density = Math.Sqrt(QcParams.MaxCount)
					Quality = Projection(Layer, 1) + Norm * Volume(Layer, Occurrences) / Density
					Distance = Projection(Layer, 1) - Norm * Volume(Layer, Occurrences) / Density
					Seed = 0
					Padding = 0.0#
					Mean = 0.0#

					If QcParams.MaxCount = 1 Then
						'        observations are individual values so treat them different if subgroup variance is present
						Angle = -1.7E+308

						For CurrentRow = 1 To QcParams.obscount
							If CurrentRow Mod 1000 = 0 Then
								ProgressReporter.DoEvents()
								NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(CurrentRow))
							End If

							' An exact match on Segment excludes rows past a segment's end, whose
							' segment is negative.
							If Layer = SubgroupRows(CurrentRow).Segment Then
								Confidence = SubgroupRows(CurrentRow).xbar
								' A row outside the limits also breaks the moving-range chain, so
								' the next kept row starts a fresh pair.
								If SubgroupRows(CurrentRow).xbar >= Distance And SubgroupRows(CurrentRow).xbar <= Quality Then
									Seed = Seed + 1
									Padding = Padding + SubgroupRows(CurrentRow).xbar * SubgroupRows(CurrentRow).Count
									Mean = Mean + SubgroupRows(CurrentRow).Count
									If Angle <> -1.7E+308 And Confidence <> -1.7E+308 Then
										Limit = Limit + 1
										Determinant = Determinant + Math.Abs(Angle - Confidence)
										If SubgroupRows(CurrentRow).SD > 0.0# Then Inertia = Inertia + SubgroupRows(CurrentRow).SD
										Load = Load + SubgroupRows(CurrentRow).SSTotal
										Torque = Torque + SubgroupRows(CurrentRow).SsTotalCount
									End If
								Else
									Confidence = -1.7E+308
								End If
								If Confidence <> -1.7E+308 Then _
								Angle = Confidence
							End If
						Next

					Else
						For CurrentRow = 1 To QcParams.obscount
							If CurrentRow Mod 1000 = 0 Then
								ProgressReporter.DoEvents()
								NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(CurrentRow))
							End If

							If Layer = SubgroupRows(CurrentRow).Segment Then
								If QcParams.RangeChart = 0 Then
									Area = SubgroupRows(CurrentRow).Range
								Else
									Area = SubgroupRows(CurrentRow).SD
								End If
								If Area > -1.7E+308 AndAlso Area <= Baseline Then
									If SubgroupRows(CurrentRow).xbar >= Distance And SubgroupRows(CurrentRow).xbar <= Quality Then
										Limit = Limit + 1
										Determinant = Determinant + SubgroupRows(CurrentRow).Range
										If SubgroupRows(CurrentRow).SD > 0.0# Then Inertia = Inertia + SubgroupRows(CurrentRow).SD
										Load = Load + SubgroupRows(CurrentRow).SSTotal
										Torque = Torque + SubgroupRows(CurrentRow).SsTotalCount
										Seed = Seed + 1
										Padding = Padding + SubgroupRows(CurrentRow).xbar * SubgroupRows(CurrentRow).Count
										Mean = Mean + SubgroupRows(CurrentRow).Count
									End If
								End If
							End If
						Next
					End If

					' The refined mean is weighted by each row's value count, matching the grand
					' mean at 348.
					If Mean > 0.0# Then _
					Padding = Padding / Mean

					For Level = 1 To 3
						Projection(Layer, Level) = Padding
					Next

					ProgressReporter.DoEvents()

					If Limit > 0 Then
						Inertia = Inertia / Limit
						Determinant = Determinant / Limit
					Else
						Inertia = 0.0#
						Determinant = 0.0#
					End If

					For Level = 1 To 3
						Jacobian(Layer, Level) = Determinant
						Kernel(Layer, Level) = Inertia
					Next

					' Pooled sigma needs more than one degree of freedom among kept rows;
					' otherwise column 1 is zeroed.
					If Torque > 1.0# Then
						Amplitude = Load / Torque
						Volume(Layer, 1) = Math.Sqrt(Amplitude)
					Else
						Amplitude = 0.0#
						Volume(Layer, 1) = 0.0#
					End If

					ProgressReporter.DoEvents()

					Volume(Layer, 3) = Inertia / Scale
					Volume(Layer, 2) = Determinant / Beta
				Next

				ProgressReporter.DoEvents()
				For Level = 1 To 3
					Projection(Layer, Level) = Padding
				Next

				ProgressReporter.DoEvents()
				If QcParams.MaxCount = 1 Then
					Heat = Plane(Layer, 1)
					Conductance = Hessian(Layer, 1)

					' For individual values the trim is redone on raw first-variable values reread
					' from the data, centred on the pooled mean and sigma. Each pass recomputes
					' mean and sigma from values within mean ± Norm * sigma.
					For Repeat = 1 To Phase
						Quality = Conductance + Norm * Heat
						Distance = Conductance - Norm * Heat
						Ys(Layer) = 0.0#
						Zs(Layer) = 0.0#
						Xs(Layer) = 0.0#
						For CurrentRow = 1 To QcParams.obscount
							If CurrentRow Mod 1000 = 0 Then
								ProgressReporter.DoEvents()
								NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(CurrentRow))
							End If
							If SubgroupRows(CurrentRow).Segment = Layer Then
								CellWriter.ReadRecord(SubgroupRows(CurrentRow).Row, QcParams.NumVars, Entries, Records, Start)
								If Not Entries(1).IsMissing Then
									Skew = CDbl(Records(Entries(1).VarNo))
									If Skew >= Distance And Skew <= Quality Then
										Xs(Layer) = Xs(Layer) + 1
										Zs(Layer) = Zs(Layer) + Skew
										Ys(Layer) = Ys(Layer) + Skew * Skew
									End If
								End If
							End If
						Next
						ProgressReporter.DoEvents()
						If Xs(Layer) > 0.0# Then
							Zs(Layer) = Zs(Layer) / Xs(Layer)
							Deviation = (Ys(Layer) - Zs(Layer) * Zs(Layer) * Xs(Layer)) / (Xs(Layer) - 1)
							If Not (Deviation >= 0) Then Deviation = 0
							Deviation = Math.Sqrt(Deviation)
							' The sample standard deviation is divided by the factor for the kept
							' count to give the sigma for the next pass.
							MinValue = NormalDistribution.SdFactor(Xs(Layer))
							Heat = Deviation / MinValue
							Conductance = Zs(Layer)
							Projection(Layer, 1) = Conductance
							Volume(Layer, 1) = Heat
							Kernel(Layer, 1) = Deviation
						Else
							Projection(Layer, 1) = 0.0#
							Volume(Layer, 1) = 0.0#
							Kernel(Layer, 1) = 0.0#
						End If
					Next
				End If


				' The refined estimates become the output arrays used downstream, while column 0
				' keeps the fixed values.
				Surface(Layer, 0) = Plane(Layer, 0)
				Grid(Layer, 0) = Transform(Layer, 0)
				CorrelationMatrix(Layer, 0) = Hessian(Layer, 0)
				Matrix(Layer, 0) = Covariance(Layer, 0)

				For Level = 1 To 3

					Surface(Layer, Level) = Volume(Layer, Level)
					Grid(Layer, Level) = Kernel(Layer, Level)
					CorrelationMatrix(Layer, Level) = Projection(Layer, Level)
					Matrix(Layer, Level) = Jacobian(Layer, Level)
				Next
				ProgressReporter.DoEvents()

			Else
				' Without refinement the first-pass estimates are copied straight to the outputs.
				For Level = 1 To 3
					Surface(Layer, Level) = Plane(Layer, Level)
					Grid(Layer, Level) = Transform(Layer, Level)
					CorrelationMatrix(Layer, Level) = Hessian(Layer, Level)
					Matrix(Layer, Level) = Covariance(Layer, Level)
				Next
			End If
		Next


		' Minimum and maximum trackers for the moving-average and EWMA series start at opposite
		' extremes before the series builders run.
		QcParams.MAmin = 1.7E+308
		QcParams.MAmax = -1.7E+308
		QcParams.xewmamin = 1.7E+308
		QcParams.xewmamax = -1.7E+308
		QcParams.REWMAmin = 1.7E+308
		QcParams.REWMAmax = -1.7E+308

		Sequence = 1
		' ChartType is 1 only while the mean series is built and charted, then reset to 0 for the
		' range or SD series.
		QcParams.ChartType = 1
		BuildXbarSeries()
		UpdateChartRange()
		QcParams.ChartType = 0

		''r and s
		BuildRangeSeries()
		UpdateChartRange()

		' Limits, capability and cusum run last, after every segment's output arrays are filled.
		ComputeLimits()
		ComputeCapability()
		Call ComputeCusum()

	End Sub

End Class
End Namespace
