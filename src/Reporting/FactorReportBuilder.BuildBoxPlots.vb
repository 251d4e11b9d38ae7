' Computes the two-group comparison statistics for a factor report and then draws its plots, all
' through state shared on the partial class. Each nonempty group's accumulated mean is finished
' and its data trimmed to N entries. That data is copied in its original order, sorted, and used
' for the median and its confidence limits. Test settings and result records are reset next, and
' the routine stops there unless both groups have data. Otherwise the sorted groups are packed
' into a two-row matrix for the variance, Mann-Whitney, moment, t and bootstrap routines.
' Histograms, probability plots and a box plot follow, each behind its own nonzero switch field.
Option Strict Off
Option Explicit On

Namespace Reporting
	Partial Friend NotInheritable Class FactorReportBuilder
		Private Sub BuildBoxPlots()

			Dim Dummy1 As Integer
			Dim row As Integer
			Dim i As Integer

			NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, ReportStrings(88))

			'COMPUTE MEAN AND MEDIAN
			If FirstGroupStats.N > 0 Then
				' Mean holds a running sum on entry and becomes the average here, so a sum of 30
				' over N = 4 gives 7.5; the N > 0 guard avoids dividing by zero.
				FirstGroupStats.Mean = FirstGroupStats.Mean / FirstGroupStats.N
				' Data is 1-based, so trimming to N keeps slots 0..N and drops unused capacity
				' before sorting.
				ReDim Preserve FirstGroupData(CInt(FirstGroupStats.N))
				ReDim Preserve FirstGroupNames(CInt(FirstGroupStats.N))
				' The copy keeps the unsorted order, which the box plot later pairs with the names
				' in FirstGroupNames.
				ThirdGroupData = CType(FirstGroupData.Clone(), Double())
				ArraySorter.SortValues(CInt(FirstGroupStats.N), FirstGroupData)
				FirstGroupStats.Median = Medians.PercentileValue(1, 1 / 2, CInt(FirstGroupStats.N), FirstGroupData)
				' MedianConfidence leaves ThirdMedian and SecondMedian as positions into the
				' sorted data; both are shared with the second group, whose call overwrites them.
				NormalDistribution.MedianConfidence((FirstGroupStats.N), 1 / 2, MinValue, ThirdMedian, SecondMedian, PooledVariance)
				If ThirdMedian > 0 And SecondMedian > 0 Then
					FirstGroupStats.LCLMedian = FirstGroupData(CInt(ThirdMedian))
					FirstGroupStats.UCLMedian = FirstGroupData(CInt(SecondMedian))
				Else
					' -1.7E+308 is stored for both limits whenever either position is not
					' positive.
					FirstGroupStats.LCLMedian = -1.7E+308
					FirstGroupStats.UCLMedian = -1.7E+308
				End If
			End If
			If SecondGroupStats.N > 0 Then
				SecondGroupStats.Mean = SecondGroupStats.Mean / SecondGroupStats.N
				ReDim Preserve SecondGroupData(CInt(SecondGroupStats.N))
				ReDim Preserve SecondGroupNames(CInt(SecondGroupStats.N))
				FourthGroupData = CType(SecondGroupData.Clone(), Double())
				ArraySorter.SortValues(CInt(SecondGroupStats.N), SecondGroupData)
				SecondGroupStats.Median = Medians.PercentileValue(1, 1 / 2, CInt(SecondGroupStats.N), SecondGroupData)
				NormalDistribution.MedianConfidence((SecondGroupStats.N), 1 / 2, MinValue, ThirdMedian, SecondMedian, PooledVariance)
				If ThirdMedian > 0 And SecondMedian > 0 Then
					SecondGroupStats.LCLMedian = SecondGroupData(CInt(ThirdMedian))
					SecondGroupStats.UCLMedian = SecondGroupData(CInt(SecondMedian))
				Else
					SecondGroupStats.LCLMedian = -1.7E+308
					SecondGroupStats.UCLMedian = -1.7E+308
				End If
			End If
			' Alpha and hypothesis values are set before the empty-group exit, so the result
			' records carry them even when no test runs.
			FirstGroupStats.Alpha = MinValue
			SecondGroupStats.Alpha = MinValue
			TwoSampleTTest.Equal.HypoValue = FirstMedian
			TwoSampleTTest.Equal.Alpha = LowerBound
			TwoSampleTTest.Unequal.HypoValue = FirstMedian
			TwoSampleTTest.Unequal.Alpha = LowerBound
			TwoSampleTTest.Z.HypoValue = FirstMedian
			TwoSampleTTest.Z.Alpha = LowerBound
			NonparametricTests.Initialize(FirstNormTest)
			NonparametricTests.Initialize(SecondNormTest)
			' These preset normality values stay in place if the routine exits early below.
			FirstNormTest.MaxMoments = 4
			SecondNormTest.MaxMoments = 4
			FirstNormTest.Sb1z = 0
			FirstNormTest.B2prob = 1
			SecondNormTest.Sb1z = 0
			SecondNormTest.B2prob = 1
			HypothesisTests.CreateMannWhitneyResult(MannWhitneyData)
			HypothesisTests.ResetEqualVarianceResult(VarianceType)
			' Both groups must be nonempty, since the matrix and the tests below index element 1
			' and element N of each group.
			If FirstGroupStats.N <= 0 Or SecondGroupStats.N <= 0 Then
				Exit Sub
			End If
			MannWhitneyData.VarName(1) = FirstFactorSummary
			MannWhitneyData.VarName(2) = SecondFactorSummary
			' The matrix width is the larger N, so with N1 = 5 and N2 = 8 it gets columns 0..8;
			' row 1 fills columns 1..5 and leaves the rest at zero.
			If FirstGroupStats.N < SecondGroupStats.N Then
				SampleCount = CInt(SecondGroupStats.N)
			Else
				SampleCount = CInt(FirstGroupStats.N)
			End If
			ReDim RankIndices(2)
			RankIndices(1) = CInt(FirstGroupStats.N)
			RankIndices(2) = CInt(SecondGroupStats.N)
			ReDim CorrelationMatrix(2, SampleCount)
			' After sorting, this takes the smaller of the two groups' first values, and the next
			' test takes the larger of their last values.
			If FirstGroupData(1) < SecondGroupData(1) Then
				StdDeviation = FirstGroupData(1)
			Else
				StdDeviation = SecondGroupData(1)
			End If
			If FirstGroupData(RankIndices(1)) > SecondGroupData(RankIndices(2)) Then
				MeanDifference = FirstGroupData(RankIndices(1))
			Else
				MeanDifference = SecondGroupData(RankIndices(2))
			End If
			For DecimalPlaces = 1 To RankIndices(1)
				CorrelationMatrix(1, DecimalPlaces) = FirstGroupData(DecimalPlaces)
			Next DecimalPlaces
			For DecimalPlaces = 1 To RankIndices(2)
				CorrelationMatrix(2, DecimalPlaces) = SecondGroupData(DecimalPlaces)
			Next DecimalPlaces
			' AxisTickCount, BottomMargin, TopMargin, RightMargin, PlotHeight and ColumnEnd act
			' here only as on/off switches, where any nonzero value runs the step.
			If AxisTickCount <> 0 Then
				HypothesisTests.ComputeT2Statistics(T2Data, FirstGroupStats.N, SecondGroupStats.N, TwoSampleTTest.Equal.HypoValue, FirstGroupData, SecondGroupData, OwnerPanel)
			End If
			VarianceType.Alpha = LowerBound
			HypothesisTests.TestBrownForsytheVariance(2, CorrelationMatrix, RankIndices, VarianceType)
			If BottomMargin <> 0 Or TopMargin <> 0 Then
				MannWhitneyData.Diff0 = FirstMedian
				HypothesisTests.RunMannWhitneyTest(1, 2, CorrelationMatrix, RankIndices, MannWhitneyData)
			End If
			' ComputeRankMoments fills XValues and YValues, and their element 2 must be read into
			' SumSquares before ComputeTTest2TwoMeans runs.
			HypothesisTests.ComputeRankMoments(FirstGroupStats.N, FirstGroupData, FirstGroupStats.Mean, FirstNormTest.MaxMoments, XValues, FirstGroupValues, OwnerPanel)
			ProgressReporter.DoEvents()
			HypothesisTests.ComputeRankMoments(SecondGroupStats.N, SecondGroupData, SecondGroupStats.Mean, SecondNormTest.MaxMoments, YValues, SecondGroupValues, OwnerPanel)
			ProgressReporter.DoEvents()
			FirstGroupStats.SumSquares = XValues(2)
			SecondGroupStats.SumSquares = YValues(2)
			HypothesisTests.ComputeTTest2TwoMeans(FirstGroupStats, SecondGroupStats, TwoSampleTTest, ColumnIndex, MinValue, XMin, XMax)
			' Release runs only after the t-test has used the moment arrays.
			NonparametricTests.Release(FirstGroupStats.N, XValues, FirstGroupValues, FirstNormTest)
			NonparametricTests.Release(SecondGroupStats.N, YValues, SecondGroupValues, SecondNormTest)
			' Dummy1 only receives an output that nothing reads.
			Sampler.ComputeWilkProb(RankIndices(1), FirstGroupData, YMin, Slope, Dummy1)
			Sampler.ComputeWilkProb(RankIndices(2), SecondGroupData, YMax, Intercept, Dummy1)

			' The bootstrap gets its own copy of the stats and of sorted values 1..N, leaving slot
			' 0 at its default.
			If CorrelationItems(0).Options.Active <> 0 Then
				CorrelationItems(0).FirstGroupStats = FirstGroupStats
				ReDim CorrelationItems(0).FirstGroupData(CInt(FirstGroupStats.N))
				For Precision = 1 To CInt(FirstGroupStats.N)
					CorrelationItems(0).FirstGroupData(Precision) = FirstGroupData(Precision)
				Next Precision
				CorrelationItems(0).SecondGroupStats = SecondGroupStats
				ReDim CorrelationItems(0).SecondGroupData(CInt(SecondGroupStats.N))
				For Precision = 1 To CInt(SecondGroupStats.N)
					CorrelationItems(0).SecondGroupData(Precision) = SecondGroupData(Precision)
				Next Precision
				HypothesisTests.RunBootstrapAlternate(CorrelationItems(0), OwnerPanel)
			End If
			' CountC is reset to zero before it is passed to every plot call that follows.
			CountC = 0

			If RightMargin <> 0 Then
				PlotRenderer.CreateHistogram("", RulerList(24).Values(0), CInt(RulerList(25).Values(0)), RulerList(24).Mode, CountC, FirstLabels, RankIndices(1), FirstGroupData, StringTable.GetString(917920) + FirstReportLine, FirstReportLine, OwnerPanel)
				ProgressReporter.DoEvents()
				PlotRenderer.CreateHistogram("", RulerList(24).Values(0), CInt(RulerList(25).Values(0)), RulerList(24).Mode, CountC, FirstLabels, RankIndices(2), SecondGroupData, StringTable.GetString(917920) + SecondReportLine, SecondReportLine, OwnerPanel)
				ProgressReporter.DoEvents()
			End If

			If PlotHeight <> 0 Then
				ProgressReporter.DoEvents()
				ProgressReporter.DoEvents()
				SecondVariable = FirstVariable
				' Each probability plot gets one group's sorted data, with its length taken from
				' RankIndices.
				PlotRenderer.CreateProbPlot(RulerList(28), RulerList(29), SecondDimension, CountC, FirstLabels, RankIndices(1), FirstGroupData, FirstReportLine, OwnerPanel, 1, 0)
				ProgressReporter.DoEvents()
				If ThirdVariable.VarNo > 0 Then
					FourthVariable = ThirdVariable
					PlotRenderer.CreateProbPlot(RulerList(28), RulerList(29), SecondDimension, CountC, FirstLabels, RankIndices(2), SecondGroupData, SecondReportLine, OwnerPanel, 1, 0)
				Else
					FourthVariable = ThirdVariable
					PlotRenderer.CreateProbPlot(RulerList(28), RulerList(29), SecondDimension, CountC, FirstLabels, RankIndices(2), SecondGroupData, SecondReportLine, OwnerPanel, 1, 0)
				End If
				ProgressReporter.DoEvents()
			End If

			If ColumnEnd <> 0 And FirstGroupStats.N > 0 And SecondGroupStats.N > 0 Then
				With BoxPlot
					.SPL.GraphicsInitType = 2
					' One box-plot row per observation: with N1 = 3 and N2 = 2, rows 1..3 are
					' group 1 and rows 4..5 are group 2.
					.SPL.NumRows = CInt(FirstGroupStats.N + SecondGroupStats.N)
					.SPL.Formtype = FENBEFEN.Enums._FormType.BoxPlotFrm1
					.SPL.EditInteractive = CInt(RulerList(36).Values(0))
					.SPL.VariableLabels = SecondDimension
					.SPL.NumGroups = 2
					.SPL.NumGrp1s = 2
					.SPL.NumGrp2s = 1
					ReDim .SPL.GroupName(2)
					ReDim .SPL.Grp1Name(2)
					ReDim .SPL.Grp2Name(2)
					' With no break variables the groups are labelled by report line; otherwise
					' they are labelled by factor summary, and the Y label is the formatted
					' factor.
					If BreakParm.NumVars = 0 Then
						.SPL.Labels.Y = StringTable.GetString(808356)
						.SPL.Labels.X = StringTable.GetString(143841)
						.SPL.GroupName(1) = FirstReportLine
						.SPL.GroupName(2) = SecondReportLine
						.SPL.Grp1Name(1) = FirstReportLine
						.SPL.Grp1Name(2) = SecondReportLine
					Else
						.SPL.Labels.Y = ColumnWriter.FormatFactor(AllFactors(FactorIndex), SecondDimension, 0)
						.SPL.Labels.X = StringTable.GetString(26420)
						.SPL.GroupName(1) = FirstFactorSummary
						.SPL.GroupName(2) = SecondFactorSummary
						.SPL.Grp1Name(1) = FirstFactorSummary
						.SPL.Grp1Name(2) = SecondFactorSummary
					End If
					.SPL.Labels.YVar = .SPL.Labels.Y
					.SPL.Labels.XVar = .SPL.Labels.X
					' The title joins the Y label, a separator string and the X label.
					.SPL.Labels.T = .SPL.Labels.Y + StringTable.GetString(560752) + .SPL.Labels.X
					.SPL.OutMsg = StringTable.GetString(894395)
					ReDim .XYData(.SPL.NumRows)
					' row runs across both loops, so group 2 starts right after the last group 1
					' row.
					row = 0
					For i = 1 To CInt(FirstGroupStats.N)
						row = row + 1
						With .XYData(row)
							.Group = 1
							.Grp1 = 1
							.Grp2 = 1
							.F = 1
							.W = 1
							.Text = FirstGroupNames(i)
							' Y gets the value in original order and X the sorted value at the
							' same position.
							.Y = ThirdGroupData(i)
							.X = FirstGroupData(i)
						End With
					Next i
					For i = 1 To CInt(SecondGroupStats.N)
						row = row + 1
						With .XYData(row)
							.Group = 2
							.Grp1 = 2
							.Grp2 = 1
							.F = 1
							.W = 1
							.Text = SecondGroupNames(i)
							.Y = FourthGroupData(i)
							.X = SecondGroupData(i)
						End With
					Next i
					BoxPlotRendering.RunBoxPlotDialog(RulerList(35), BoxPlot, CountC, FirstLabels, OwnerPanel)
				End With
				ProgressReporter.DoEvents()
			End If
		End Sub

	End Class
End Namespace
