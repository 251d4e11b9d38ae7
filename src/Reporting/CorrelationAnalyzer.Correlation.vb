' Measures how two numeric columns vary together across the rows that pass the filter, using only
' rows where both values are present. ComputeCorrelation collects these pairs, their sums, their X
' minus Y differences and the sum of cross-products of deviations from the means. RunAnalysis must
' run after it: it trims and sorts those arrays, finishes the mean difference, runs the moment,
' hypothesis and normality steps, and draws whichever plots are enabled. Both methods share class
' fields; GroupOne, GroupTwo and PooledStats hold the X, Y and difference statistics, and
' GroupOne.N is the pair count for all three.
#Region "Imports"

Imports System.Math

#End Region

Namespace Reporting

	Partial Friend NotInheritable Class CorrelationAnalyzer

		''' <summary>
		''' Pairs are stored from index 1 upward and index 0 is left unused, so the number of
		''' accepted rows must not exceed LastRow, the bound the arrays are sized to.
		''' </summary>
		Private Sub ComputeCorrelation()

			NoteWriter.AppendText(_panelForm.RichTextBox_Notes, ColumnHeaders(3))

			'-----------------------------------------------------------------------------------

			XVariable.VarNo = XColumns(ItemIndex)
			DiffVariable.VarNo = YColumns(ItemIndex)

			XVariable.InternalType = FENBEFEN.Enums._InternalType.Numeric
			DiffVariable.InternalType = FENBEFEN.Enums._InternalType.Numeric

			XStatisticsText = CellWriter.GetVariableName(RunningCount, 0, 0, XColumns(ItemIndex))
			YStatisticsText = CellWriter.GetVariableName(RunningCount, 0, 0, YColumns(ItemIndex))

			ReDim XSorted(LastRow)
			ReDim YSorted(LastRow)

			ReDim XRawValues(LastRow)
			ReDim YRawValues(LastRow)
			ReDim Deviations(LastRow)

			HypothesisTests.ResetMeanStats(GroupOne)
			HypothesisTests.ResetMeanStats(GroupTwo)
			HypothesisTests.ResetMeanStats(PooledStats)
			HypothesisTests.ResetHypothesisResult(ResultsStore)

			For CurrentRow = StartRow To EndRow
				' Every 1000 rows the UI gets a chance to process events, and the current row
				' number is added to the notes as progress.
				If CurrentRow Mod 1000 = 0 Then
					ProgressReporter.DoEvents()
					NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & CurrentRow)
				End If
				If FilterEngine.IsRowAllowed(CurrentRow) Then

					XVariable.Row = CurrentRow
					DiffVariable.Row = CurrentRow

					XCurrent = CellWriter.DataRetrieve(XVariable)
					YCurrent = CellWriter.DataRetrieve(DiffVariable)

					' A row is used only when both values are present, so X, Y and the difference
					' always share one count and one index.
					If Not XVariable.IsMissing And Not DiffVariable.IsMissing Then
						GroupOne.N = GroupOne.N + 1
						XSorted(CInt(GroupOne.N)) = CDbl(XCurrent)
						YSorted(CInt(GroupOne.N)) = CDbl(YCurrent)
						XRawValues(CInt(GroupOne.N)) = XCurrent
						YRawValues(CInt(GroupOne.N)) = YCurrent
						' During this loop the Mean fields hold running sums; they are divided
						' into means only after the loop, and PooledStats only later in
						' RunAnalysis.
						GroupOne.Mean = CDbl(GroupOne.Mean + XCurrent)
						GroupTwo.Mean = CDbl(GroupTwo.Mean + YCurrent)
						' Each difference is X minus Y, computed by adding the negated Y value.
						Deviations(CInt(GroupOne.N)) = MathHelper.AddValues(XSorted(CInt(GroupOne.N)), -YSorted(CInt(GroupOne.N)))
						PooledStats.Mean = PooledStats.Mean + Deviations(CInt(GroupOne.N))
					End If
				End If
			Next
			ProgressReporter.DoEvents()

			GroupTwo.N = GroupOne.N
			PooledStats.N = GroupOne.N
			SumProducts = 0

			' Worked example: pairs (2,1) and (4,5) give means 3 and 3, and cross-products
			' (2-3)(1-3) + (4-3)(5-3) = 2 + 2 = 4. With no pairs, this block is skipped and the
			' sums are never divided.
			If GroupOne.N > 0 Then

				GroupOne.Mean = GroupOne.Mean / GroupOne.N
				GroupTwo.Mean = GroupTwo.Mean / GroupTwo.N

				For CurrentPairIndex = 1 To CInt(GroupOne.N)
					' The raw arrays are used here because RunAnalysis later sorts the other
					' arrays, which would break the pairing.
					Difference = CDbl(XRawValues(CurrentPairIndex) - GroupOne.Mean)
					YDifference = CDbl(YRawValues(CurrentPairIndex) - GroupTwo.Mean)
					SumProducts += Difference * YDifference
				Next

			End If

		End Sub

		Private Sub RunAnalysis()

			Dim wilkFlag, scatterOption As Integer

			NoteWriter.AppendText(_panelForm.RichTextBox_Notes, ColumnHeaders(80))

			PlotTitle = ""
			Formula = ""
			OutputFile = ""

			'-----------------------------------------------------------------------------------

			If GroupOne.N > 0 Then

				' ReDim Preserve trims each array to indexes 0 to N and keeps the stored values.
				ReDim Preserve XSorted(CInt(GroupOne.N))
				ReDim Preserve XRawValues(CInt(GroupOne.N))
				ReDim Preserve YRawValues(CInt(GroupOne.N))

				' Only the copies are sorted. XRawValues and YRawValues stay in row order, so each
				' X stays matched with its Y for the scatter plot.
				ArraySorter.Sort(CInt(GroupOne.N), XSorted)

				ReDim Preserve YSorted(CInt(GroupTwo.N))

				ProgressReporter.DoEvents()
				ArraySorter.Sort(CInt(GroupTwo.N), YSorted)
				ProgressReporter.DoEvents()

				' This turns the summed differences into the mean difference. The enclosing N > 0
				' check prevents division by zero.
				PooledStats.Mean = PooledStats.Mean / PooledStats.N
				ReDim Preserve Deviations(CInt(PooledStats.N))

				ArraySorter.Sort(CInt(PooledStats.N), Deviations)
				ProgressReporter.DoEvents()

			End If

			'-----------------------------------------------------------------------------------

			GroupOne.Alpha = Threshold
			GroupTwo.Alpha = GroupOne.Alpha
			PooledStats.Alpha = GroupOne.Alpha

			ResultsStore.Upper = Upper
			ResultsStore.Threshold = Threshold

			NonparametricTests.Initialize(NormalityOne)
			NonparametricTests.Initialize(NormalityTwo)
			NonparametricTests.Initialize(NormalityDiff)

			Charting.ResetContext(WilcoxonTest)
			WilcoxonTest.HypoProb = Lower

			' This test runs before the no-pairs exit below, so it can run with a count of zero.
			If [Step] <> 0 Then
				Outputs.ComputeT2(TwoSampleTest, PooledStats.N, ResultsStore.Upper, Deviations, _panelForm)
			End If

			If GroupOne.N <= 0 Then
				Exit Sub
			End If

			'-----------------------------------------------------------------------------------

			HypothesisTests.ComputeRankMoments(GroupOne.N, XSorted, GroupOne.Mean, NormalityOne.MaxMoments, XValues, ValuesOne, _panelForm)
			HypothesisTests.ComputeRankMoments(GroupTwo.N, YSorted, GroupTwo.Mean, NormalityTwo.MaxMoments, YValues, ValuesTwo, _panelForm)
			HypothesisTests.ComputeRankMoments(PooledStats.N, Deviations, PooledStats.Mean, NormalityDiff.MaxMoments, Residuals, Differences, _panelForm)

			' Element 2 of each moments array is taken as the sum of squares for its group.
			GroupOne.SumSquares = XValues(2)
			GroupTwo.SumSquares = YValues(2)
			PooledStats.SumSquares = Residuals(2)

			' The ratio is computed only when both sums exceed Alpha; otherwise Tag keeps its
			' earlier value. Example: cross-product sum 4, X sum 2 and Y sum 8 give 4 / 1.414 /
			' 2.828 = 1.
			If XValues(2) > Alpha And YValues(2) > Alpha Then Tag = SumProducts / Sqrt(XValues(2)) / Sqrt(YValues(2))

			'-----------------------------------------------------------------------------------

			HypothesisTests.ComputeMeanLimits(GroupOne)
			HypothesisTests.ComputeMeanLimits(GroupTwo)

			Charting.ComputeHypothesis(PooledStats, ResultsStore, Precision, MinValue, 1, 1)

			NonparametricTests.Release(PooledStats.N, Residuals, Differences, NormalityDiff)

			wilkFlag = 0
			Sampler.ComputeWilkProb(PooledStats.N, Deviations, XNormSum, YNormSum, wilkFlag)

			' The record receives the pooled statistics and a copy of the sorted differences, at
			' indexes 1 to N, before the bootstrap limits are run.
			If Records(0).RunOptions.Active <> 0 Then

				Records(0).GroupOne = PooledStats
				ReDim Records(0).XSorted(CInt(GroupOne.N))

				For CurrentPairIndex = 1 To CInt(GroupOne.N)
					Records(0).XSorted(CurrentPairIndex) = Deviations(CurrentPairIndex)
				Next

				HypothesisTests.RunBootstrapAlphaLimits(Records(0), _panelForm)

			End If

			Charting.RunTests(CInt(PooledStats.N), Deviations, Upper, WilcoxonTest, _panelForm)

			Formula = ""
			OutputFile = ""

			PlotBuilder.NumRows = CInt(GroupOne.N)

			PlotBuilder.NumGroups = 1
			PlotBuilder.RadiusActive = 0

			PlotBuilder.GroupsActive = 0
			PlotBuilder.RowLabelsActive = 0

			PlotBuilder.XVarNo = XVariable.VarNo
			PlotBuilder.YVarNo = DiffVariable.VarNo

			Rank = 0
			' Each plot is drawn only when its own field is nonzero. The histogram and the
			' probability plot both use the sorted differences.
			If Rows <> 0 Then

				PlotRenderer.CreateHistogram("", ReportSections(24).ParagraphValues(0), CInt(ReportSections(25).ParagraphValues(0)), ReportSections(24).Decimals, Rank, XLabels, CInt(PooledStats.N), Deviations, StringTable.GetString(39112), StringTable.GetString(808044), _panelForm)
				ProgressReporter.DoEvents()

			End If

			If Gap <> 0 Then

				YVariable = XVariable
				PlotRenderer.CreateProbPlot(ReportSections(28), ReportSections(29), RunningCount, Rank, XLabels, PooledStats.N, Deviations, StringTable.GetString(808044), _panelForm, 1, 0)
				ProgressReporter.DoEvents()

			End If

			If BinCount <> 0 Then

				scatterOption = CInt(ReportSections(36).ParagraphValues(0))
				' Raw values are passed in row order so that each point plots a true (X, Y) pair.
				IndexHelper.CreateScatterPlot(PlotBuilder, Rank, XLabels, ReportSections(35), scatterOption, YRawValues, XRawValues, Deviations, RowIndexes, SectionNames, YStatisticsText, XStatisticsText, "", VariableNames, _panelForm)
				ProgressReporter.DoEvents()

			End If

			If Width <> 0 Then
				BuildPlot()
				ProgressReporter.DoEvents()
			End If

		End Sub

	End Class

End Namespace
