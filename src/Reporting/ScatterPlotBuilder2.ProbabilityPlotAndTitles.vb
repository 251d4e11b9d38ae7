' Builds a probability plot of the fitted response against stress, with one curve per requested
' percentile, and fills title and section-header fields on the shared report table.
' BuildProbabilityPlot takes plot options from Plots and the fitted model from CensorSettings. It
' turns each percentile into a quantile of the fitted distribution, evaluates the model over an
' even stress grid, and passes the points to PlotWriter2.WritePlot. AddSectionHeaders and
' SetPlotTitles only write into _reportTable.
Option Strict Off
Option Explicit On

Namespace Reporting
	Partial Friend NotInheritable Class ScatterPlotBuilder2

		Private Sub BuildProbabilityPlot()
			Dim NS As ScatterPlots.SpInParmsType
			Dim xtable() As ScatterPlots.PlotArrayType

			' No plot is built when SeedValue is below 1.
			If SeedValue < 1 Then Exit Sub

			Counter = 134

			'  # points in stress horizontal axis

			Iterations = CInt(Plots(17).Values(0))
			' At least two stress points are needed, because the step below divides by Iterations
			' - 1.
			If Iterations < 2 Then Iterations = 2

			NS.NumGroups = CensorSettings.NumPercentiles
			' Groups are capped at 100. For example, 50 stress points times 20 percentiles gives
			' 1000 rows, but a total above 60000 skips the plot.
			If NS.NumGroups > 100 Then NS.NumGroups = 100

			NS.NumRows = Iterations * NS.NumGroups
			If NS.NumRows > 60000 Then Return

			NS.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
			NS.VariableLabels = LeftPad
			NS.EditInteractive = CInt(Plots(135).Values(0))
			NS.Overlay = 0
			ReDim NS.GroupName(NS.NumGroups)

			For RowIndex = 1 To NS.NumGroups
				' Each group name is the percentile as a percent, so 0.1 becomes "10".
				NS.GroupName(RowIndex) = Trim(CensorSettings.Percentiles(RowIndex) * 100)
			Next RowIndex

			NS.Labels.XVar = _variableNames(2)
			NS.Labels.YVar = _variableNames(1)
			NS.Labels.X = NS.Labels.XVar
			NS.Labels.Y = NS.Labels.YVar
			NS.Labels.T = NS.Labels.Y & StringTable.GetString(567973) & NS.Labels.X
			NS.Labels.T1 = ""
			NS.Labels.T2 = ""
			NS.Labels.G = StringTable.GetString(95729)
			NS.OutMsg = StringTable.GetString(1172263) & LastIndex.ToString

			NS.Labels.XVarDataType = DataTypes.DataKind.Number
			NS.Labels.YVarDataType = DataTypes.DataKind.Number

			NS.PlotSubType = Plots(Counter).PlotSubType

			NS.ShowRadiusPct = Plots(Counter).ShowRadiusPct
			NS.ShowAlpha = Plots(Counter).ShowAlpha
			NS.ShowNoInt = Plots(Counter).ShowNoInt
			ReDim xtable(NS.NumRows)

			'Transform Percentile to Std Normal

			ReDim Quantiles(CensorSettings.NumPercentiles)
			' The distribution code picks the quantile family: 4, 5 and 8 use extreme value, 1 to
			' 3 use normal, and 6 and 7 use logistic. Any other code leaves the quantile at 0.
			For RowIndex = 1 To CensorSettings.NumPercentiles
				Select Case CensorSettings.distribution
					Case 4, 5, 8
						Quantiles(RowIndex) = NormalDistribution.ExtremeValueQuantile(CensorSettings.Percentiles(RowIndex))
					Case 1, 2, 3
						Quantiles(RowIndex) = NormalDistribution.ComputeNormalQuantile(CensorSettings.Percentiles(RowIndex))
					Case 6, 7
						Quantiles(RowIndex) = NormalDistribution.LogisticQuantile(CensorSettings.Percentiles(RowIndex))
				End Select
			Next RowIndex

			' With MinStress 100, MaxStress 200 and 5 points, Ratio is 25. Tolerance starts one
			' step below so that X runs 100, 125, 150, 175, 200.
			Ratio = (CensorSettings.MaxStress - CensorSettings.MinStress) / (Iterations - 1)
			_pointIndex = 0
			For RowIndex = 1 To NS.NumGroups
				Tolerance = CensorSettings.MinStress - Ratio
				For LastIndex = 1 To Iterations
					Tolerance = Tolerance + Ratio
					Offset = LikelihoodCalculator.ComputeTransformedValue(Tolerance, CensorSettings.StressA, CensorSettings.StressB, CensorSettings.LogFlag)
					' The linear predictor is intercept plus slope times transformed stress plus
					' quantile times scale. Coefficients from 3 up to Nx1 add the other covariates
					' held at their averages.
					Offset = CensorSettings.B(1) + CensorSettings.B(2) * Offset + Quantiles(RowIndex) * CensorSettings.S
					For LayerCount = 3 To CensorSettings.Nx1
						Offset += CensorSettings.B(LayerCount) * CensorSettings.Ave(LayerCount - 1)
					Next LayerCount

					' This maps back to the response scale. Codes 4, 6 and 8 use exp and give 0
					' when |Offset| is 300 or more. Code 1 uses base 10 and code 2 uses exp, but
					' both leave such out-of-range values untransformed. Codes 3, 5 and 7 stay
					' linear.
					Select Case CensorSettings.distribution
						Case 4, 6, 8
							If Math.Abs(Offset) < 300 Then
								Offset = Math.Exp(Offset)
							Else
								Offset = 0.0
							End If
						Case 1
							If Math.Abs(Offset) < 300 Then
								Offset = 10.0 ^ Offset
							End If
						Case 2
							If Math.Abs(Offset) < 300 Then
								Offset = Math.Exp(Offset)
							End If
					End Select

					_pointIndex += 1
					With xtable(_pointIndex)
						.Text = _pointIndex.ToString
						.W = 1
						.F = 1
						.Group = RowIndex
						.Y = Offset
						.X = Tolerance
					End With
				Next LastIndex 'stress
			Next RowIndex 'percentile

			Call ProgressReporter.DoEvents()

			If _pointIndex > 0 Then
				' NumRows is set to the number of points actually stored.
				NS.NumRows = _pointIndex
				Call PlotWriter2.WritePlot(NS, xtable, EndColumn, Categories, Plots(Counter).Values(0),
					_panel)
			End If
		End Sub

		Private Sub AddSectionHeaders()
			' The Categories section gets PictureSizeFlag 1, and the GroupNames section gets 0.
			If EndColumn > 0 Then
				_reportTable.PictureSizeFlag = 1
				_reportTable.FirstSectionTitle = 1
				Call ReportPrinter.WritePictureSection(EndColumn, Labels2(36), 36, 84, 3, Categories,
					StartRow, Labels2, Rulers, Sections, _reportTable)
			End If
			If StartColumn > 0 Then
				_reportTable.PictureSizeFlag = 0
				_reportTable.FirstSectionTitle = 1
				Call ReportPrinter.WritePictureSection(StartColumn, Labels2(36), 36, 84, 3, GroupNames,
					StartRow, Labels2, Rulers, Sections, _reportTable)
			End If
		End Sub

		Private Sub SetPlotTitles()
			Select Case CensorSettings.distribution
				Case 1
					_reportTable.Ptt.Title = Labels2(22)
				Case 2
					_reportTable.Ptt.Title = Labels2(23)
				Case 3
					_reportTable.Ptt.Title = Labels2(24)
				Case 4
					_reportTable.Ptt.Title = Labels2(25)
				Case 5
					_reportTable.Ptt.Title = Labels2(26)
				Case 6
					_reportTable.Ptt.Title = Labels2(27)
				Case 7
					_reportTable.Ptt.Title = Labels2(28)
				Case 8
					_reportTable.Ptt.Title = Labels2(1)
			End Select
			_reportTable.Ptt.Line1a = Labels2(57)
			' The response label is wrapped in prefix and suffix strings for codes 1, 2, 4, 6 and
			' 8, and code 1 uses a different prefix.
			Select Case CensorSettings.distribution
				Case 3, 5, 7
					_reportTable.Ptt.Line1b = _variableNames(1)
				Case 2, 4, 6, 8
					_reportTable.Ptt.Line1b = StringTable.GetString(1069072) & _variableNames(1) & StringTable.GetString(36888)
				Case 1
					_reportTable.Ptt.Line1b = StringTable.GetString(1172336) & _variableNames(1) & StringTable.GetString(36888)
				Case Else
					_reportTable.Ptt.Line1b = _variableNames(1)
			End Select

			' The grouping line is set only when SplitCount is positive, and the sub-title line
			' only when its text is non-empty.
			If SplitCount > 0 Then
				_reportTable.Ptt.Line2a = Labels2(56)
				_reportTable.Ptt.Line2b = _variableNames(BinCount)
			End If

			If LinePlotParams.ReportSubTitle > "" Then
				_reportTable.Ptt.Line4a = Labels2(55)
				_reportTable.Ptt.Line4b = LinePlotParams.ReportSubTitle
			End If
		End Sub
	End Class
End Namespace
