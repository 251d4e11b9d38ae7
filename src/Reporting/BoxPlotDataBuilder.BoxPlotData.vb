' Splits the data rows into groups by the category of the first model variable, stores each row's
' second-variable value and row entry per group, and runs four variance tests on those groups. It
' then turns the same groups into box plot points and opens the plot dialog. LoadData must run
' before BuildBoxPlotData, because the latter reads the GroupCount, IndexMap, VarianceMatrix and
' CovarianceInverse that LoadData fills.
Option Strict Off
Option Explicit On

Namespace Reporting
	Partial Friend NotInheritable Class BoxPlotDataBuilder

		Public Sub LoadData()

			Dim I As Integer

			GroupCount = _options.Mdl.Cat(1).NumC

			' Each group gets room for every row, because group sizes are not known until the loop
			' ends.
			ReDim CorrelationMatrix(GroupCount, _options.NumRows.Used)
			ReDim CovarianceInverse(GroupCount, _options.NumRows.Used)
			ReDim IndexMap(GroupCount)

			MinIndex = 0
			For I = 1 To _options.NumRows.Used
				Call CellWriter.ReadRecord(_options.A.Row(I), _options.NumVars, _options.Vt, _options.XObs, 0)
				' PlotSize is then used as the group index for this row.
				Call LogLinearModelHelpers.AddUniqueObject(_options.XObs(_options.Mdl.Vars(1).Var.VarNo), _options.Mdl.Vars(1).Var.DataType, GroupCount, _options.Mdl.Cat(1).C, PlotSize)

				' IndexMap holds each group's running count, so the new count is this row's slot.
				IndexMap(PlotSize) = IndexMap(PlotSize) + 1
				' MinIndex ends as the largest group size: groups of 3 and 5 rows give 5.
				MinIndex = MathHelper.Max(IndexMap(PlotSize), MinIndex)
				CorrelationMatrix(PlotSize, IndexMap(PlotSize)) = _options.XObs(_options.Mdl.Vars(2).Var.VarNo)
				CovarianceInverse(PlotSize, IndexMap(PlotSize)) = _options.A.Row(I)
			Next

			' Preserve may only resize the last dimension, so each row keeps its group and slot.
			ReDim Preserve CorrelationMatrix(GroupCount, MinIndex)
			ReDim Preserve CovarianceInverse(GroupCount, MinIndex)

			' The copy is taken before CorrelationMatrix is passed on, so VarianceMatrix keeps the
			' loop's order, which matches CovarianceInverse.
			VarianceMatrix = CorrelationMatrix.Clone()

			Call MatrixPrinter.SortRowValues(GroupCount, IndexMap, CorrelationMatrix)

			If MaxCount <> 0 Then

				PooledVariance.Alpha = _options.AlphaAssumptions
				HypothesisTests.TestBrownForsytheVariance(GroupCount, CorrelationMatrix, IndexMap, PooledVariance)
				SeparateVariance.Alpha = _options.AlphaAssumptions
				HypothesisTests.TestWeightedVariance(GroupCount, CorrelationMatrix, IndexMap, SeparateVariance)
				WelchVariance.Alpha = _options.AlphaAssumptions
				HypothesisTests.RunRankedVarianceTest(GroupCount, CorrelationMatrix, IndexMap, WelchVariance)
				LeveneVariance.Alpha = _options.AlphaAssumptions
				HypothesisTests.RunEqualVarianceTest(GroupCount, CorrelationMatrix, IndexMap, LeveneVariance)

			End If

		End Sub

		Private Sub BuildBoxPlotData()

			Dim BoxStruc As BoxPlotRendering.BoxPlotInStructure
			Dim I As Integer
			Dim J, JJ As Integer

			BoxStruc.SPL.GraphicsInitType = 2
			BoxStruc.SPL.Formtype = FENBEFEN.Enums._FormType.BoxPlotFrm1
			BoxStruc.SPL.EditInteractive = Parameters(274).ParagraphValues(0)

			BoxStruc.SPL.VariableLabels = LeftMargin
			BoxStruc.SPL.NumGroups = GroupCount
			BoxStruc.SPL.NumGrp1s = GroupCount
			BoxStruc.SPL.NumGrp2s = 1

			ReDim BoxStruc.SPL.GroupName(BoxStruc.SPL.NumGroups)
			ReDim BoxStruc.SPL.Grp1Name(BoxStruc.SPL.NumGroups)
			ReDim BoxStruc.SPL.Grp2Name(1)

			BoxStruc.SPL.Labels.Y = _options.Mdl.VLab(_options.YPos)

			BoxStruc.SPL.Labels.X = _sections2(0).Ptr(2).Macro

			For I = 1 To GroupCount
				BoxStruc.SPL.GroupName(I) = _sections2(0).Ptr(2).Items(I).Entry.Label
				BoxStruc.SPL.Grp1Name(I) = BoxStruc.SPL.GroupName(I)
			Next

			BoxStruc.SPL.Labels.T = BoxStruc.SPL.Labels.Y & StringTable.GetString(560752) & BoxStruc.SPL.Labels.X
			BoxStruc.SPL.Labels.YVar = BoxStruc.SPL.Labels.Y
			BoxStruc.SPL.Labels.XVar = BoxStruc.SPL.Labels.X

			BoxStruc.SPL.OutMsg = StringTable.GetString(894395)
			BoxStruc.SPL.NumRows = 0

			For I = 1 To GroupCount

				' NumRows is the total of all group counts: 3 and 5 give 8.
				BoxStruc.SPL.NumRows = BoxStruc.SPL.NumRows + IndexMap(I)

			Next

			ReDim BoxStruc.XYData(BoxStruc.SPL.NumRows)

			J = 0
			' J numbers the points from 1, group by group in order.
			For I = 1 To GroupCount
				For JJ = 1 To IndexMap(I)
					J = J + 1
					With BoxStruc.XYData(J)

						.Group = I
						.Grp1 = I
						.Grp2 = 1
						.F = 1.0#
						.W = 1.0#

						.Text = CovarianceInverse(I, JJ)

						.Y = VarianceMatrix(I, JJ)
						.X = .Y

					End With
				Next
			Next

			Call BoxPlotRendering.RunBoxPlotDialog(Parameters(273), BoxStruc, Degrees, LabelNames, _panel)
			' Frees the point array once the dialog returns.
			ReDim BoxStruc.XYData(0)

			Call ProgressReporter.DoEvents()

		End Sub

	End Class
End Namespace
