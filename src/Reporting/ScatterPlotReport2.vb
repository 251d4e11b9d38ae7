' Loads study rows into result records, derives per-study effect measures with confidence limits,
' pools them into group and overall summary rows, and draws the estimates as a chart saved to an
' image file. LoadStudyTable fills the results array and settings, one of the Compute routines
' then writes each study's UpperLimits (natural scale) and LowerLimits (log scale for ratios, the
' same values otherwise), and BuildSummaryTables pools the LowerLimits through
' ComputeHeterogeneity, PoolEffectSizes and PoolEstimates. Every array is walked from index 1, and
' -1.7E+308 marks a missing value throughout. BuildForestPlot and DrawStudyPoints also write
' shared ReportSettings values.
Namespace Reporting
Module ScatterPlotReport2
	''' <summary>
	''' Returns the saved image's file name, or an empty string when there are no rows; plot, s2 and
	''' several other locals are handed down by reference to the drawing helpers.
	''' </summary>
	Public Function BuildForestPlot(ByRef plotIn As ReportTypes.ScatPlotInType, ByRef plotMake As ReportTypes.ScatPlotMakeType, ByRef plot As ScatterPlots.ScatterPlotType, ByRef variables() As ReportTypes.CellRecord, ByRef points() As ModelTypes2.ProbeRecord, ByRef yTitle As String, ByRef xTitle As String, ByRef title As String, ByRef groupNames() As String) As String
		Dim s, s2 As String
		Dim xx, imageHandle, scaleValue, w1 As Integer
		Dim font As ScatterPlots.FontType
		Dim plots() As ScatterPlots.ScatterPlotType = Nothing
		Dim subs As ScatterPlots.SPSubsType

		BuildForestPlot = ""
		If plotMake.NumRows = 0 Then Return BuildForestPlot

		'set up page
		Dim stage As Integer = 1
		' Only plots(1) is used after this allocation.
		FitArrayHelper.AllocatePlots(stage, plots)
		' These globals stay changed after the call and affect later drawing elsewhere.
		ReportSettings.TextDefaults.Size = 10
		ReportSettings.PageMargins.Bottom = 10000
		ReportSettings.PageMargins.RightEdge = 12000

		Dim axisSettings As ReportTypes.AxisSettingsType
		axisSettings.XAxisTitle = xTitle
		axisSettings.YAxisTitle = yTitle
		axisSettings.PlotTitle = title
		stage = 1
		PlotBuilder.SetupPlot(stage, plots, plotIn, variables, axisSettings)

		If plotMake.Title2 > "" Then plots(1).Labs.Title2(2).Text = plotMake.Title2
		If plotMake.VDecimalActive <> 0 Then
			plots(1).Axis(0).Ref.DecimalsIn = plotMake.VdecimalValue
			plots(1).Axis(1).Ref.DecimalsIn = plots(1).Axis(0).Ref.DecimalsIn
		End If
		ProgressReporter.DoEvents()
		stage = 1
		PlotBuilder.SetupPlot(stage, plots, plotIn, variables, axisSettings)
		' The axis types and minor grids are assigned after the second SetupPlot call, so these
		' values are the ones in place when drawing starts.
		plots(1).Axis(0).Ref.Type = 1
		plots(1).Axis(1).Ref.Type = 1
		plots(1).Axis(0).GridMinor.Active = 0
		plots(1).Axis(1).GridMinor.Active = 0

		'get max and min for x and y
		Dim xmin As Double = 1.0E+308
		Dim xmax As Double = -1.0E+308
		Dim ymin As Double = 0.0
		Dim ymax As Double = plotMake.NumRows
		plots(1).ConnLine.Active = plotMake.ConnectPoints
		If plotMake.GroupsActive <> 0 Then
			plots(1).PD.NumGroupVars = plotMake.NumGroups
			plots(1).PD.NumGroups = plotMake.NumGroups
			plots(1).Legend.NumGroups = plotMake.NumGroups
		End If

		' Only rows with positive Probe and Quality widen the range: xmin follows Mean and xmax
		' follows Low, e.g. rows (Mean 0.5, Low 2.0) and (Mean 0.2, Low 1.5) give xmin 0.2 and
		' xmax 2.0.
		For ix As Integer = 1 To plotMake.NumRows
			With points(ix)
				If .Probe > 0 And .Quality > 0 Then
					If .Mean < xmin Then xmin = .Mean
					If .Low > xmax Then xmax = .Low
				End If
			End With
		Next

		ProgressReporter.DoEvents()
		plots(1).PD.N = plotMake.NumRows 'set number of points
		' At least one group is forced so the symbol array and the loop below always have an
		' entry.
		If plots(1).PD.NumGroups = 0 Then plots(1).PD.NumGroups = 1
		' Sym runs 0..NumGroups with slot 0 unused; groupNames must reach index NumGroups as well,
		' including index 1 when groups are off.
		Dim Sym(plots(1).PD.NumGroups) As ScatterPlots.SymType
		For kbw As Integer = 1 To plots(1).PD.NumGroups
			w1 = kbw
			Do While w1 > 15
				w1 -= 15
			Loop
			Sym(kbw).Text = groupNames(kbw)
			AxisDrawer.AssignGroupSymbol(plots(1))
		Next

		ProgressReporter.DoEvents()
		AxisDrawer.LoadSymbols(plots(1), Sym)
		' Axis(0) goes back to type 0 after being set to 1 above; X is rescaled from the data
		' range only when Axis(3) has type 0, and ScaleAxis writes PD.XMin and PD.XMax through its
		' reference arguments.
		plots(1).Axis(0).Ref.Type = 0
		If plots(1).Axis(3).Ref.Type = 0 Then
			IndexHelper.ScaleAxis(xmin, xmax, plots(1).PD.XMin, plots(1).PD.XMax, plots(1).PD.LogScale(plots(1).PD.iX))
		End If
		plots(1).PD.YMin = 0.0
		plots(1).PD.YMax = ymax
		' CreateCanvas yields the drawing handle xx that every later drawing call receives, so it
		' must run first.
		AxisDrawer.CreateCanvas(xx, plots(1), Sym, font, scaleValue, s2)
		AxisDrawer.SetMargins(plots(1), subs)
		AxisDrawer.DrawFrame(xx, plots(1))
		AxisDrawer.DrawAxes(xx, plots(1))
		AxisDrawer.DrawTitles(plots(1), Sym, scaleValue)

		' DrawStudyPoints replaces PD's bounds with the axis minimum and maximum before it plots
		' anything.
		DrawStudyPoints(xx, points, plots(1), Sym)

		If plots(1).Meta.ShowLegend Then LegendDrawer.DrawLegend(xx, plots(1), Sym)

		'save the plot to an image file
		stage = 2
		' Stage 2 completes the image and returns its handle, which is saved under the built file
		' name and then released; that name is the return value.
		AxisDrawer.FinishImage(stage, xx, imageHandle, plots(1).Meta.RightEdge, plots(1).Meta.Bottom, s2)
		s = FileHelper.BuildFileName(StringTable.GetString(1129249), StringTable.GetString(568059))
		AxisDrawer.SaveImage(imageHandle, s, plotIn.PictureSizeFlag)
		AxisDrawer.ReleaseImage(imageHandle)
		BuildForestPlot = s

	End Function

	'SUMMARY:  This routine loads the results and graphs them
	Public Sub DrawStudyPoints(ByRef irsp As Integer, ByRef points() As ModelTypes2.ProbeRecord, ByRef plot As ScatterPlots.ScatterPlotType, ByRef Sym() As ScatterPlots.SymType)
		Dim nd1, NumSeg, j As Integer
		Dim xx, xLow, xHigh, xLabel, yLabel As Integer
		Dim DU, X1, X2, Y1 As Double
		Dim labelFont As Integer
		Dim SymLeg As Integer
		Dim Segments() As ScatterPlots.LineType
		Dim bl(), bl2() As ScatterPlots.SymType
		Dim Lin1(), Lin2(), Lin3() As Integer

		'load min and max on axes
		plot.PD.XMin = plot.Axis(3).Ref.Minimum
		plot.PD.XMax = plot.Axis(3).Ref.Maximum
		plot.PD.YMin = plot.Axis(0).Ref.Minimum
		plot.PD.YMax = plot.Axis(0).Ref.Maximum

		'get scale factors for x and y axis
		plot.Xfactor = ((1.0 / (plot.PD.XMax - plot.PD.XMin)) * (plot.Meta.AxisLoc(1) - plot.Meta.AxisLoc(0)))
		plot.Yfactor = ((1.0 / (plot.PD.YMax - plot.PD.YMin)) * (plot.Meta.AxisLoc(2) - plot.Meta.AxisLoc(3)))

		' One symbol set is used when there are no group variables and no overlay.
		If (plot.PD.NumGroupVars > 0) Or (plot.PD.Overlay > 0) Then
			SymLeg = plot.Legend.NumGroups
		Else
			SymLeg = 1
		End If
		' labelFont stays 0 unless data labels are switched on, and it is still handed to DrawText
		' below in that case.
		If plot.PD.DataLabelVar Then
			plot.Labs.DataPoint.Font.Size = plot.Axis(0).Ref.Label.Font.Size
			AxisDrawer.CreateFont(plot.Labs.DataPoint.Font, labelFont)
		End If

		'draw in segments if necessary
		ReDim Segments(1)
		Dim SegmentsII(1), SegmentsIII(1), SegmentsIV(1), SegmentsV(1) As ScatterPlots.LineType
		ReportSettings.LineIndex = 0
		PlotMath.InitSegments(plot.ConnLine, Segments, SymLeg, plot, Sym)
		ReportSettings.LineIndex = 0
		PlotMath.InitSegments(plot.DataLine(0), SegmentsII, SymLeg, plot, Sym)
		PlotMath.InitSegments(plot.DataLine(2), SegmentsV, SymLeg, plot, Sym)
		If plot.ConnLine.Active Then
			For j = 1 To SymLeg
				' Each connecting-line entry gets -1 for X0 and Y0 before any point is drawn.
				Segments(j).X0 = -1
				Segments(j).Y0 = -1
			Next j
		End If

		'set up segment pattern lines
		ReDim bl2(1)
		ReDim bl(1)
		Dim ByVal0Flag As Boolean = False
		If (plot.Axis(3).Ref.Type = 0) Or (plot.Axis(0).Ref.Type = 0) Then
			ReDim Lin1(SymLeg)
			ReDim Lin2(SymLeg)
			ReDim Lin3(SymLeg)
			ByVal0Flag = True
		End If


		' Clipping is set before the loop so marks are kept inside the plot area.
		AxisDrawer.SetClip(irsp, plot)
		For i As Integer = 1 To plot.PD.N
			' Rows with Quality 0 or less are skipped entirely, label included; LoadStudyTable
			' leaves Quality at 0 for rows whose group name matched nothing.
			If points(i).Quality > 0 Then
				' Axis(3) scale 1 uses the raw values; any other scale takes CommonLog of absolute
				' values, so negative values fold onto the positive side. High gives the symbol's
				' x position, Mean the left end of the line and Low its right end.
				If plot.Axis(3).Scale = 1 Then
					X1 = points(i).High
					X2 = points(i).Mean
					Y1 = points(i).Low
				Else
					X1 = MathHelper.CommonLog(Math.Abs(points(i).High))
					X2 = MathHelper.CommonLog(Math.Abs(points(i).Mean))
					Y1 = MathHelper.CommonLog(Math.Abs(points(i).Low))
				End If
				DU = points(i).Tolerance
				' A row is drawn only when its symbol x and its Tolerance y both fall inside the
				' bounds; the line ends are then pulled in, e.g. with bounds 0..4, a left end of
				' -1 becomes 0 and a right end of 6 becomes 4.
				If (plot.PD.XMin <= X1 And X1 <= plot.PD.XMax) AndAlso (plot.PD.YMin <= DU And DU <= plot.PD.YMax) Then
					' Assigning the Double result to an Integer rounds it to the nearest device
					' unit.
					xx = (X1 - plot.PD.XMin) * plot.Xfactor + plot.Meta.AxisLoc(0)
					NumSeg = (DU - plot.PD.YMin) * plot.Yfactor + plot.Meta.AxisLoc(3)
					If X2 < plot.PD.XMin Then X2 = plot.PD.XMin
					If Y1 > plot.PD.XMax Then Y1 = plot.PD.XMax
					xHigh = (Y1 - plot.PD.XMin) * plot.Xfactor + plot.Meta.AxisLoc(0)
					xLow = (X2 - plot.PD.XMin) * plot.Xfactor + plot.Meta.AxisLoc(0)
					nd1 = points(i).Deviation
					' Probe indexes Sym, so it must lie within 1..NumGroups; a Probe of 0 or less
					' draws no line or symbol, though the label is still written.
					If points(i).Probe > 0 Then
						AxisDrawer.DrawLine(irsp, (xLow), (NumSeg), (xHigh), (NumSeg), Sym(points(i).Probe).PN.Pen, Sym(points(i).Probe).PN.Color)
						PlotMath.DrawSymbol(irsp, xx, NumSeg, Sym(points(i).Probe), nd1)
					End If
				End If
				' The y position is computed again here so the label gets one even when the range
				' test above failed.
				NumSeg = (DU - plot.PD.YMin) * plot.Yfactor + plot.Meta.AxisLoc(3)

				'get location for data label
				xLabel = plot.Meta.AxisLoc(0) - plot.Labs.DataPoint.Font.Size * 42.0 * 2.0
				yLabel = NumSeg - plot.Labs.DataPoint.Font.Size / 2.0 * 42.0
				AxisUtil.DrawText(irsp, points(i).Sequence, xLabel, yLabel, plot.Labs.DataPoint.Color, labelFont, 0, 0)
			End If
		Next i

		ProgressReporter.DoEvents()
		' Array.Clear resets every element to its default value.
		Array.Clear(Segments, 0, Segments.Length)
		Array.Clear(SegmentsV, 0, SegmentsV.Length)
		Array.Clear(SegmentsII, 0, SegmentsII.Length)

	End Sub

	'SUMMARY:  This routine stores the data in the data base on disk
	Public Sub InitStorage(ByRef mode As Integer, ByRef storage As SectionVariable.StorageType, ByRef names() As String, ByRef variables() As ReportTypes.CellRecord)

		'get storage values
		If mode = 0 Then
			' Mode 0 lays out 17 stored variables and any other mode 5, each with its own
			' identifier string.
			storage.NumSV = 17
			storage.IDstr = StringTable.GetString(1129258) 'do not change
		Else
			storage.NumSV = 5
			storage.IDstr = StringTable.GetString(1129396) 'do not change
		End If
		storage.RtOffset = 9
		storage.FirstCol = 89
		storage.DesCol = 88

		' NCols is indexed 1..NumSV, one column per stored variable, and ColumnWriter reads this
		' layout when it stores names and variables.
		ReDim storage.NCols(storage.NumSV)
		For j As Integer = 1 To storage.NumSV
			storage.NCols(j) = 1
		Next

		'store values
		ColumnWriter.StoreColumns(storage, names, variables)
		Return
	End Sub

	'SUMMARY:  Calculate the table totals and proportions for each matched study
	Public Sub ComputeRiskRatios(ByRef settings As ModelTypes2.ExperimentSettings, ByRef results() As ModelTypes2.ChipResult)
		' Mode holds the number of accepted rows once LoadStudyTable has run.
		For row As Integer = 1 To settings.Mode
			results(row).Attempts = 1
			With results(row)
				.Calibration.CriticalValue = settings.Tolerance
				.Calibration.Options.Alpha = settings.Threshold
				' These are the margins of the 2x2 table: with A 10, B 5, C 3, D 2, the rows total
				' 15 and 5, the columns 13 and 7, and Count is 20.
				.Calibration.RowTotal1 = .Calibration.CellA + .Calibration.CellB
				.Calibration.RowTotal2 = .Calibration.CellC + .Calibration.CellD
				.Calibration.ColTotal1 = .Calibration.CellA + .Calibration.CellC
				.Calibration.ColTotal2 = .Calibration.CellB + .Calibration.CellD
				.Calibration.Count = .Calibration.CellA + .Calibration.CellB + .Calibration.CellC + .Calibration.CellD
				.Calibration.Count1 = .Calibration.RowTotal1 : .Calibration.Count2 = .Calibration.Count : .Calibration.Count3 = .Calibration.ColTotal1 : .Calibration.Count4 = .Calibration.Count
				' Proportion1 = 15 / 20 = 0.75 and Proportion2 = 13 / 20 = 0.65 for that table; a
				' zero margin gives 0 and also keeps an all-empty table from dividing 0 by 0.
				If .Calibration.RowTotal1 > 0.0 Then
					.Calibration.Proportion1 = .Calibration.RowTotal1 / .Calibration.Count
				Else
					.Calibration.Proportion1 = 0.0
				End If
				If .Calibration.ColTotal1 > 0.0 Then
					.Calibration.Proportion2 = .Calibration.ColTotal1 / .Calibration.Count
				Else
					.Calibration.Proportion2 = 0.0
				End If
			End With
			' Tolerance serves as the confidence multiplier for the per-row limits.
			ComputeOddsRatioLimits(settings.Tolerance, results(row))
		Next row
	End Sub

	'SUMMARY:  Calculate the difference of the means and its confidence limits for each study
	Public Sub ComputeRatioLimits(ByRef settings As ModelTypes2.ExperimentSettings, ByRef results() As ModelTypes2.ChipResult)
		For row As Integer = 1 To settings.Mode
			results(row).Attempts = 1
			With results(row)
				' Background holds the pooled degrees of freedom, n1 + n2 - 2.
				.Fit.Background = .Fit.Input.Count + .Fit.Output.Count - 2.0
				.Fit.Span = .Fit.Output.Mean - .Fit.Input.Mean
				' Every count and the degrees of freedom must be at least 1; otherwise the limits
				' are marked missing while Value still carries the difference.
				If .Fit.Output.Count >= 1.0 And .Fit.Input.Count >= 1.0 And .Fit.Background >= 1.0 Then
					' InverseT is asked for the Threshold / 2 point, and Abs keeps the multiplier
					' positive whichever tail comes back.
					.Fit.Robustness = Math.Abs(NormalDistribution.InverseT(settings.Threshold / 2.0, .Fit.Background))
					' Pooled variance, then the standard error of the difference: n 10 with sd 2
					' and n 12 with sd 3 give (36 + 99) / 20 = 6.75, times (1/10 + 1/12) is
					' 1.2375, and the square root is about 1.112.
					.Fit.Bandwidth = (.Fit.Output.Count - 1.0) * .Fit.Output.StdDev ^ 2 + (.Fit.Input.Count - 1.0) * .Fit.Input.StdDev ^ 2
					.Fit.Bandwidth = .Fit.Bandwidth / .Fit.Background
					.Fit.Bandwidth = .Fit.Bandwidth * (1.0 / .Fit.Output.Count + 1.0 / .Fit.Input.Count)
					.Fit.Bandwidth = Math.Sqrt(Math.Abs(.Fit.Bandwidth))
					results(row).UpperLimits(1).SE = .Fit.Bandwidth
					results(row).UpperLimits(1).Value = .Fit.Span
					results(row).UpperLimits(1).Lower = .Fit.Span - .Fit.Robustness * .Fit.Bandwidth
					results(row).UpperLimits(1).Upper = .Fit.Span + .Fit.Robustness * .Fit.Bandwidth
				Else
					.Fit.Background = 0.0
					.Fit.Bandwidth = -1.7E+308
					results(row).UpperLimits(1).SE = -1.7E+308
					results(row).UpperLimits(1).Value = .Fit.Span
					results(row).UpperLimits(1).Lower = -1.7E+308
					results(row).UpperLimits(1).Upper = -1.7E+308
				End If
			End With
			' A difference is not log-transformed, so the pooling scale is a plain copy;
			' BuildSummaryTables pools from LowerLimits.
			results(row).LowerLimits(1) = results(row).UpperLimits(1).Clone
		Next row
	End Sub

	'SUMMARY:  Calculate the table totals and proportions for each study
	Public Sub ComputeRelativeRisks(ByRef settings As ModelTypes2.ExperimentSettings, ByRef results() As ModelTypes2.ChipResult)
		For row As Integer = 1 To settings.Mode
			results(row).Attempts = 1
			With results(row)
				.Calibration.CriticalValue = settings.Tolerance
				.Calibration.Options.Alpha = settings.Threshold
				.Calibration.RowTotal1 = .Calibration.CellA + .Calibration.CellB
				.Calibration.RowTotal2 = .Calibration.CellC + .Calibration.CellD
				.Calibration.ColTotal1 = .Calibration.CellA + .Calibration.CellC
				.Calibration.ColTotal2 = .Calibration.CellB + .Calibration.CellD
				' FirstLow/FirstHigh and SecondLow/SecondHigh keep the event count and row total
				' of each row.
				.Calibration.Count = .Calibration.RowTotal1 + .Calibration.RowTotal2
				.Calibration.FirstLow = .Calibration.CellA : .Calibration.FirstHigh = .Calibration.RowTotal1 : .Calibration.SecondLow = .Calibration.CellC : .Calibration.SecondHigh = .Calibration.RowTotal2
				' Row risks: A 10, B 40, C 5, D 45 give Proportion1 0.2 and Proportion2 0.1, and
				' an empty row gives 0.
				If .Calibration.RowTotal1 > 0.0 Then
					.Calibration.Proportion1 = .Calibration.CellA / .Calibration.RowTotal1
				Else
					.Calibration.Proportion1 = 0.0
				End If
				If .Calibration.RowTotal2 > 0.0 Then
					.Calibration.Proportion2 = .Calibration.CellC / .Calibration.RowTotal2
				Else
					.Calibration.Proportion2 = 0.0
				End If
				' Pooled risk over both rows, here 15 / 100 = 0.15.
				If .Calibration.RowTotal1 + .Calibration.RowTotal2 > 0.0 Then
					.Calibration.PooledProportion = (.Calibration.CellA + .Calibration.CellC) / (.Calibration.RowTotal1 + .Calibration.RowTotal2)
				Else
					.Calibration.PooledProportion = 0.0
				End If
			End With
			ComputeRelativeRiskLimits(settings.Tolerance, results(row))
		Next row
	End Sub

	'SUMMARY:  Load the study rows from the spreadsheet
	Public Sub LoadStudyTable(ByRef settings As ModelTypes2.ExperimentSettings, ByRef results() As ModelTypes2.ChipResult)
		Dim found As Integer
		Dim groupName As String
		Dim j, m, readStatus, count As Integer
		Dim rowValues(ReportSettings.SheetColumnCount) As Object

		' Mode first holds every sheet row and is cut to the accepted count at the end.
		settings.Mode = CellWriter.GetRowCount()
		' With no rows only Prefix is set, and results and Names are left as they were.
		If settings.Mode < 1 Then
			settings.Prefix = StringTable.GetString(1129437)
			Return
		End If
		' results is sized for every sheet row; accepted rows are packed from index 1, so
		' results(count) need not match sheet row m, which is kept in Status.
		ReDim results(settings.Mode)
		AllocateResultArrays(0, settings.Mode, results)
		' Names is sized for the worst case in which every row has its own group.
		ReDim settings.Names(settings.Mode)
		settings.Channels = 0
		count = 0
		settings.Cutoff = 0.0
		For m = 1 To settings.Mode
			If FilterEngine.IsRowAllowed(m) Then
				CellWriter.ReadRow(m, settings.[End], settings.Factors, rowValues, readStatus)
				' A readStatus of 0 means the row was read; any other value drops the row without
				' using a slot.
				If readStatus = 0 Then
					count = count + 1
					' A positive Retries is the factor index of the grouping column. Each distinct
					' non-blank name is added once, in first-seen order, through a linear search;
					' blank names are not collected.
					If settings.Retries > 0 Then
						groupName = Trim(CStr(rowValues(settings.Factors(settings.Retries).Var.VarNo)))
						If Len(groupName) > 0 Then
							found = 0
							For j = 1 To settings.Channels
								If groupName = settings.Names(j) Then
									found = j
									Exit For
								End If
							Next j
							If found = 0 Then
								settings.Channels = settings.Channels + 1
								settings.Names(settings.Channels) = groupName
							End If
						End If
					Else
						groupName = ""
					End If
					With results(count)
						.Probe = groupName
						' Replicates picks the row layout: 0 is four table cells, 1 is count, mean
						' and sd for two arms, 2 is an estimate with its standard error.
						Select Case settings.Replicates
							Case 0
								.Calibration.Correction = settings.Scale
								.Calibration.CellA = CDbl(rowValues(settings.Factors(1).Var.VarNo))
								.Calibration.CellB = CDbl(rowValues(settings.Factors(2).Var.VarNo))
								.Calibration.CellC = CDbl(rowValues(settings.Factors(3).Var.VarNo))
								.Calibration.CellD = CDbl(rowValues(settings.Factors(4).Var.VarNo))
								.Deviation = .Calibration.CellA + .Calibration.CellB + .Calibration.CellC + .Calibration.CellD
							Case 1
								.Fit.Output.Count = CDbl(rowValues(settings.Factors(1).Var.VarNo))
								.Fit.Output.Mean = CDbl(rowValues(settings.Factors(2).Var.VarNo))
								.Fit.Output.StdDev = CDbl(rowValues(settings.Factors(3).Var.VarNo))
								.Fit.Input.Count = CDbl(rowValues(settings.Factors(4).Var.VarNo))
								.Fit.Input.Mean = CDbl(rowValues(settings.Factors(5).Var.VarNo))
								.Fit.Input.StdDev = CDbl(rowValues(settings.Factors(6).Var.VarNo))
								.Deviation = .Fit.Input.Count + .Fit.Output.Count
							Case 2
								.Position.Estimate = CDbl(rowValues(settings.Factors(1).Var.VarNo))
								.Position.StdError = CDbl(rowValues(settings.Factors(2).Var.VarNo))
								If .Position.StdError <> -1.7E+308 Then
									' Deviation becomes 4 / SE², e.g. SE 0.5 gives 16; a missing
									' SE leaves Deviation at its default.
									.Deviation = 4.0 / (.Position.StdError * .Position.StdError)
									.Position.Variance = .Position.StdError ^ 2
								End If
						End Select
						' Cutoff ends as the largest Deviation among the accepted rows.
						If .Deviation > settings.Cutoff Then settings.Cutoff = .Deviation
						' The row label comes from the Precision factor column when one is set and
						' non-empty; otherwise it is the sheet row number.
						If settings.Precision > 0 Then
							.Sequence = CStr(rowValues(settings.Factors(settings.Precision).Var.VarNo))
							If Len(.Sequence) = 0 Then
								.Sequence = CStr(m)
							End If
						Else
							.Sequence = CStr(m)
						End If
						.Status = m
					End With
				End If
			End If
		Next m
		settings.Mode = count
		' At least one channel is reported even when no group names were found.
		If settings.Channels = 0 Then settings.Channels = 1
		' The names are reordered before codes are assigned, so each Code follows the final order
		' of Names.
		If settings.Retries > 0 Then
			ColumnWriter.OrderGroupNames(settings.Factors(settings.Retries).Var.VarNo, settings.Channels, settings.Names)
		End If
		' Code is the group's position in Names and Quality is one more than that; a row with a
		' blank group matches nothing and keeps 0 in both. Without grouping, every row gets Code 1
		' and Quality is not touched here.
		For m = 1 To settings.Mode
			If settings.Retries > 0 Then
				With results(m)
					For j = 1 To settings.Channels
						If settings.Names(j) = .Probe Then
							.Code = j
							.Quality = j + 1
							Exit For
						End If
					Next j
				End With
			Else
				results(m).Code = 1
			End If
		Next m
	End Sub

	'SUMMARY:  Computes the heterogeneity statistic of the study estimates, its degrees of freedom and p value.
	Public Sub ComputeHeterogeneity(ByRef nStudies As Integer, ByRef limits() As ConfidenceLimits.ConLimType, ByRef stats As ModelTypes2.SpotEntry)
		Dim i As Integer
		Dim sumwjyj, tk, sij As Double
		Dim sumwij, dj, s2 As Double

		' wj is allocated before the early return; with one study or none, stats keeps its earlier
		' contents.
		Dim wj(nStudies) As Double
		If nStudies <= 1 Then Return

		sumwjyj = 0.0
		sumwij = 0.0
		For i = 1 To nStudies
			' Inverse-variance weights: a zero SE gets weight 1, and the missing marker -1.7E+308
			' squares to +Infinity, so that study's weight becomes 0.
			wj(i) = limits(i).SE * limits(i).SE
			If wj(i) > 0 Then
				wj(i) = 1.0 / wj(i)
			Else
				wj(i) = 1.0
			End If
			'sum of wj
			sumwij = sumwij + wj(i)
			'sum of wj*yj
			sumwjyj = sumwjyj + wj(i) * limits(i).Value
		Next i

		' Defaults: statistic missing, p 0.5, degrees of freedom n - 1.
		stats.Intensity = -1.7E+308
		stats.Index = nStudies
		stats.Background = nStudies - 1
		stats.Noise = 0.5
		If sumwij > 0.0 Then
			sij = sumwij / nStudies
			dj = sumwjyj / sumwij      'weighted dataSet mean

			s2 = 0.0
			For i = 1 To nStudies
				tk = wj(i) - sij
				s2 = s2 + tk * tk
			Next i
			s2 = s2 / (nStudies - 1)

			'calculate ss_within
			stats.Intensity = 0.0
			' Weighted sum of squared deviations from the weighted mean: values 0 and 1 with SE 1
			' each give mean 0.5 and 0.25 + 0.25 = 0.5 on 1 degree of freedom.
			For i = 1 To nStudies
				stats.Intensity = stats.Intensity + wj(i) * (limits(i).Value - dj) ^ 2
			Next i

			'calculate p value
			stats.Noise = 1.0 - NormalDistribution.ChiSquareCdf(stats.Intensity, stats.Background)
		End If

	End Sub

	'SUMMARY: Calculate the odds ratio, risk ratio and risk difference with their confidence limits
	Public Sub ComputeRelativeRiskLimits(ByRef tcl As Double, ByRef result As ModelTypes2.ChipResult)
		Dim oddstreated, oddscontrol, ratetreated, ratecontrol As Double

		' A positive Correction is added to every cell; without one, 0.5 is added to all four
		' cells only when any of them is zero, e.g. 0, 10, 5, 5 becomes 0.5, 10.5, 5.5, 5.5.
		If result.Calibration.Correction > 0.0 Then
			oddstreated = result.Calibration.CellA + result.Calibration.Correction
			oddscontrol = result.Calibration.CellB + result.Calibration.Correction
			ratetreated = result.Calibration.CellC + result.Calibration.Correction
			ratecontrol = result.Calibration.CellD + result.Calibration.Correction
		Else
			oddstreated = result.Calibration.CellA
			oddscontrol = result.Calibration.CellB
			ratetreated = result.Calibration.CellC
			ratecontrol = result.Calibration.CellD
			If oddstreated = 0.0 Or oddscontrol = 0.0 Or ratetreated = 0.0 Or ratecontrol = 0.0 Then
				oddstreated = oddstreated + 0.5
				oddscontrol = oddscontrol + 0.5
				ratetreated = ratetreated + 0.5
				ratecontrol = ratecontrol + 0.5
			End If
		End If
		Dim tottreated As Double
		Dim tottcontrol As Double

		tottreated = oddstreated + oddscontrol
		tottcontrol = ratetreated + ratecontrol
		Dim p1 As Double = oddstreated / tottreated
		Dim p2 As Double = ratetreated / tottcontrol


		'odds ratio
		result.UpperLimits(1).Value = (oddstreated / oddscontrol) / (ratetreated / ratecontrol)
		With result.LowerLimits(1)
			.Value = Math.Log(result.UpperLimits(1).Value)
			.SE = Math.Sqrt(1.0 / oddstreated + 1.0 / oddscontrol + 1.0 / ratetreated + 1.0 / ratecontrol)
			.Lower = .Value - tcl * .SE
			.Upper = .Value + tcl * .SE
		End With
		result.UpperLimits(1).Lower = Math.Exp(result.LowerLimits(1).Lower)
		result.UpperLimits(1).Upper = Math.Exp(result.LowerLimits(1).Upper)

		'risk ratio
		result.UpperLimits(2).Value = p1 / p2
		With result.LowerLimits(2)
			.Value = Math.Log(result.UpperLimits(2).Value)
			.SE = Math.Sqrt(Math.Abs(1.0 / oddstreated - 1.0 / tottreated + 1.0 / ratetreated - 1.0 / tottcontrol))
			.Lower = .Value - tcl * .SE
			.Upper = .Value + tcl * .SE
		End With
		result.UpperLimits(2).Lower = Math.Exp(result.LowerLimits(2).Lower)
		result.UpperLimits(2).Upper = Math.Exp(result.LowerLimits(2).Upper)

		'risk difference
		result.UpperLimits(3).Value = p1 - p2
		With result.UpperLimits(3)
			.SE = Math.Sqrt(Math.Abs(p1 * (1 - p1) / tottreated + p2 * (1 - p2) / tottcontrol))
			.Lower = .Value - tcl * .SE
			If .Lower < -1.0 Then .Lower = -1.0
			.Upper = .Value + tcl * .SE
			If .Upper > 1.0 Then .Upper = 1.0
		End With
		' The difference is pooled on its own scale, which is why BuildSummaryTables does not
		' exponentiate measure 3.
		result.LowerLimits(3) = result.UpperLimits(3).Clone

	End Sub


	'SUMMARY:  This routine finds the pooled confidence limits using the weighted mean (method 0)
	'or the weighted mean with an estimated between study variance component.
	Public Sub PoolEstimates(ByRef method As Integer, ByRef tcl As Double, ByRef nStudies As Integer, ByRef limits() As ConfidenceLimits.ConLimType, ByRef pooled As ConfidenceLimits.ConLimType, ByRef wj() As Double)

		' wj is returned to the caller as the final weights; it is reallocated on every call, and
		' for one study or none it stays all zero.
		ReDim wj(nStudies)


		Dim s2, wij, wijd, xjbar, sij, dj, tk As Double
		Dim ss As Double
		Dim sumwj As Double
		Dim i As Integer


		' One study copies its limits unchanged; zero studies leave pooled as it was.
		If nStudies <= 1 Then
			If nStudies = 1 Then
				pooled.SE = limits(1).SE
				pooled.Value = limits(1).Value
				pooled.Lower = limits(1).Lower
				pooled.Upper = limits(1).Upper
				Return
			End If
		Else
			' Method 0 uses fixed inverse-variance weights: values 0 and 1 with SE 1 and 0.5 weigh
			' 1 and 4, giving 0.8 with SE sqrt(1/5) ≈ 0.447. When every weight is 0, pooled is
			' marked missing.
			If method = 0 Then
				'Calculate the weighted mean.
				xjbar = 0.0
				sumwj = 0.0
				For i = 1 To nStudies
					wj(i) = limits(i).SE * limits(i).SE
					If wj(i) > 0 Then
						wj(i) = 1.0 / wj(i)
					Else
						wj(i) = 1.0
					End If
					xjbar = xjbar + wj(i) * limits(i).Value
					sumwj = sumwj + wj(i)
				Next i

				If sumwj > 0 Then
					pooled.SE = Math.Sqrt(1.0 / sumwj)
					pooled.Value = (xjbar / sumwj)
					pooled.Lower = pooled.Value - tcl * pooled.SE
					pooled.Upper = pooled.Value + tcl * pooled.SE
				Else
					pooled.Value = -1.7E+308
					pooled.Lower = -1.7E+308
					pooled.Upper = -1.7E+308
					pooled.SE = -1.7E+308
				End If
			Else
				'Calculate the weighted mean with a between study variance component.
				xjbar = 0.0
				sumwj = 0.0
				For i = 1 To nStudies
					wj(i) = limits(i).SE * limits(i).SE
					If wj(i) > 0 Then
						wj(i) = 1.0 / wj(i)
					Else
						wj(i) = 1.0
					End If
					sumwj = sumwj + wj(i)
					xjbar = xjbar + wj(i) * limits(i).Value
				Next i

				If sumwj > 0.0 Then
					' sij is the mean weight and s2 their sample variance; the expression below
					' works out to the sum of weights minus the sum of squared weights over the
					' sum of weights.
					sij = sumwj / nStudies
					dj = xjbar / sumwj      'weighted dataSet mean

					s2 = 0.0
					For i = 1 To nStudies
						tk = wj(i) - sij
						s2 = s2 + tk * tk
					Next i
					s2 = s2 / (nStudies - 1)

					wijd = (nStudies - 1) * (sij - s2 / (nStudies * sij)) 'est the divisor portion of s2hat.
					' A zero divisor leaves pooled unwritten by this branch.
					If wijd <> 0.0 Then
						'calculate ss_within
						ss = 0.0
						For i = 1 To nStudies
							ss = ss + wj(i) * (limits(i).Value - dj) ^ 2
						Next i

						' The between-study component is clipped at 0 when the statistic does not
						' exceed n - 1. For values 0 and 3 with SE 1 it is 4.5, the divisor is 1,
						' and the component is 3.5.
						If ss <= nStudies - 1 Then
							wij = 0.0
						Else
							wij = (ss - (nStudies - 1)) / wijd
						End If

						'adjust the weights
						sumwj = 0.0
						xjbar = 0.0
						' Each weight becomes 1 / (1 / w + component); a first-pass weight of 0 is
						' treated as variance 1 plus the component. In the example both weights
						' become 1/4.5, so the value stays 1.5 and the SE becomes 1.5.
						For i = 1 To nStudies
							If wj(i) > 0.0 Then
								wj(i) = 1.0 / wj(i) + wij
							Else
								wj(i) = 1.0 + wij
							End If
							If wj(i) <> 0.0 Then
								wj(i) = 1.0 / wj(i)
							Else
								wj(i) = 1.0
							End If
							xjbar = xjbar + wj(i) * limits(i).Value
							sumwj = sumwj + wj(i)
						Next i
						'Finally Recalculate the weighted mean.
						If sumwj > 0 Then
							pooled.SE = Math.Sqrt(1.0 / sumwj)
							pooled.Value = (xjbar / sumwj)
							pooled.Lower = pooled.Value - tcl * pooled.SE
							pooled.Upper = pooled.Value + tcl * pooled.SE
						Else
							pooled.Value = -1.7E+308
							pooled.Lower = -1.7E+308
							pooled.Upper = -1.7E+308
							pooled.SE = -1.7E+308
						End If
					End If
				End If
			End If
		End If
	End Sub

	'SUMMARY:  Calculate the sum of squares, degrees of freedom and p value of a variance component
	Public Sub PoolEffectSizes(ByRef component As Integer, ByRef nStudies As Integer, ByRef limits() As ConfidenceLimits.ConLimType, ByRef stats As ModelTypes2.SpotEntry)
		'component=0 between variance component otherwise 
		'component=1 within variance component Sum of squares for other methods.

		Dim i As Integer
		Dim sumwj, xjbar As Double
		Dim wj(nStudies) As Double

		' Defaults: statistic missing, p 0.5, count n.
		stats.Intensity = -1.7E+308
		stats.Index = nStudies
		stats.Noise = 0.5

		' Component 0 is the weighted sum of squared values on n degrees of freedom, e.g. values 1
		' and 2 with SE 1 give 5 on 2.
		If component = 0 Then 'calculate df and ss for between experiment variance estimate
			stats.Background = nStudies
			If nStudies > 1 Then
				sumwj = 0.0
				For i = 1 To nStudies
					wj(i) = limits(i).SE * limits(i).SE
					If wj(i) > 0 Then
						wj(i) = 1.0 / wj(i)
					Else
						wj(i) = 1.0
					End If
					sumwj = sumwj + wj(i) * limits(i).Value * limits(i).Value
				Next i
				stats.Intensity = sumwj
				stats.Noise = 1.0 - NormalDistribution.ChiSquareCdf(stats.Intensity, stats.Background)
			End If
		Else 'calculate df and ss for other components
			' Component 1 is (Σwy)² / Σw on 1 degree of freedom, 4.5 for the same values; 5 minus
			' 4.5 equals ComputeHeterogeneity's 0.5. If every weight is 0 the division yields NaN.
			stats.Background = 1.0
			If nStudies > 0 Then
				xjbar = 0.0
				sumwj = 0.0
				For i = 1 To nStudies
					wj(i) = limits(i).SE * limits(i).SE
					If wj(i) > 0 Then
						wj(i) = 1.0 / wj(i)
					Else
						wj(i) = 1.0
					End If
					sumwj = sumwj + wj(i)
					xjbar = xjbar + wj(i) * limits(i).Value
				Next i
				stats.Intensity = (xjbar / sumwj) * xjbar
				stats.Noise = 1.0 - NormalDistribution.ChiSquareCdf(stats.Intensity, stats.Background)
			End If
		End If
	End Sub

	'SUMMARY:  Add the combined results of each group and of all studies to the Results
	Public Sub BuildSummaryTables(ByRef settings As ModelTypes2.ExperimentSettings, ByRef results() As ModelTypes2.ChipResult)
		Dim ni, uz, j As Integer
		' Rows 1..Mode hold the studies, Mode+1..Mode+Channels the groups, and the overall row
		' follows. With a single channel the overall row is Mode+1; Preserve keeps the study rows.
		ReDim Preserve results(settings.Mode + settings.Channels + 1 + 1) 'studies + groups + 1 for the combined result
		Dim p1() As ConfidenceLimits.ConLimType
		Dim pooledCI As ConfidenceLimits.ConLimType
		Dim firstRow As Integer = settings.Mode + 1
		Dim lastRow As Integer = settings.Mode + settings.Channels + 1
		AllocateResultArrays(firstRow, lastRow, results)
		uz = settings.Mode
		Dim groupName As String
		Dim vi As Integer
		Dim Xarray() As Double = Nothing
		'consensus stuff at end of result array
		If settings.Channels > 1 Then
			For j = 1 To settings.Channels
				uz = uz + 1
				' Group is the number of measures pooled, at most 3 given the array sizes.
				For k As Integer = 1 To settings.Group
					ni = 0
					' The group's studies are packed into p1(1..ni) from their pooling-scale
					' limits; groupName ends as the last matching row's name.
					ReDim p1(settings.Mode)
					For i As Integer = 1 To settings.Mode
						If results(i).Code = j Then
							groupName = results(i).Probe
							ni = ni + 1
							p1(ni) = results(i).LowerLimits(k).Clone
						End If
					Next i
					ComputeHeterogeneity(ni, p1, results(uz).Spots(k))
					vi = 0
					PoolEffectSizes(vi, ni, p1, results(uz).Controls(k))
					vi = 1
					PoolEffectSizes(vi, ni, p1, results(uz).Negatives(k))
					' The weights returned in Xarray are not used for group rows.
					PoolEstimates(settings.Index, settings.Tolerance, ni, p1, pooledCI, Xarray)
					' Attempts marks the row kind: 1 for a study, 2 for a group, 3 for the overall
					' row.
					results(uz).Attempts = 2
					results(uz).Quality = 1
					results(uz).Deviation = settings.Minimum
					results(uz).Code = j
					results(uz).Probe = groupName
					results(uz).Sequence = groupName
					Select Case settings.Replicates
						Case 0
							' For table data, measures 1 and 2 were pooled as logs and are turned
							' back with Exp unless missing, e.g. 0.693 becomes 2.0; measure 3 and
							' the other layouts are stored as pooled.
							If k <> 3 Then  'not proportion
								results(uz).LowerLimits(k) = pooledCI.Clone
								If results(uz).LowerLimits(k).Value <> -1.7E+308 Then
									results(uz).UpperLimits(k).Value = Math.Exp(results(uz).LowerLimits(k).Value)
								Else
									results(uz).UpperLimits(k).Value = -1.7E+308
								End If
								If results(uz).LowerLimits(k).Lower <> -1.7E+308 Then
									results(uz).UpperLimits(k).Lower = Math.Exp(results(uz).LowerLimits(k).Lower)
								Else
									results(uz).UpperLimits(k).Lower = -1.7E+308
								End If
								If results(uz).LowerLimits(k).Upper <> -1.7E+308 Then
									results(uz).UpperLimits(k).Upper = Math.Exp(results(uz).LowerLimits(k).Upper)
								Else
									results(uz).UpperLimits(k).Upper = -1.7E+308
								End If
							Else
								results(uz).UpperLimits(k) = pooledCI.Clone
							End If
						Case 1
							results(uz).UpperLimits(k) = pooledCI.Clone
						Case 2
							results(uz).UpperLimits(k) = pooledCI.Clone
						Case Else
							results(uz).UpperLimits(k) = pooledCI.Clone
					End Select
				Next k
			Next j
		End If
		uz = uz + 1
		ReDim p1(settings.Mode)

		'add the combined result of all studies
		For k As Integer = 1 To settings.Group
			' Every study goes into the overall row, whatever its group code.
			For i As Integer = 1 To settings.Mode
				p1(i) = results(i).LowerLimits(k).Clone
			Next i
			ComputeHeterogeneity(settings.Mode, p1, results(uz).Spots(k))
			vi = 0
			PoolEffectSizes(vi, settings.Mode, p1, results(uz).Controls(k))
			vi = 1
			PoolEffectSizes(vi, settings.Mode, p1, results(uz).Negatives(k))
			PoolEstimates(settings.Index, settings.Tolerance, settings.Mode, p1, pooledCI, Xarray)

			' Values(k) holds each study's percentage share of the final weights: weights 1 and 4
			' give 20 and 80. When all weights are zero, as with one study, Values is left
			' untouched.
			Dim itog As Double = 0.0
			For vmo As Integer = 1 To settings.Mode
				itog = itog + Xarray(vmo)
			Next vmo
			If itog > 0.0 Then
				For vmo As Integer = 1 To settings.Mode
					results(vmo).Values(k) = (Xarray(vmo) / itog) * 100.0
				Next vmo
			End If
			results(uz).Attempts = 3
			results(uz).Quality = 1
			results(uz).Deviation = settings.Minimum
			' j and groupName keep what the group loop left: Channels + 1 and the last name found
			' when it ran, their initial values otherwise.
			results(uz).Code = j
			results(uz).Probe = groupName
			With results(uz)
				.Sequence = StringTable.GetString(622460)
			End With
			Select Case settings.Replicates
				Case 0
					If k <> 3 Then  'not proportion
						results(uz).LowerLimits(k) = pooledCI.Clone
						If results(uz).LowerLimits(k).Value <> -1.7E+308 Then
							results(uz).UpperLimits(k).Value = Math.Exp(results(uz).LowerLimits(k).Value)
						Else
							results(uz).UpperLimits(k).Value = -1.7E+308
						End If
						If results(uz).LowerLimits(k).Lower <> -1.7E+308 Then
							results(uz).UpperLimits(k).Lower = Math.Exp(results(uz).LowerLimits(k).Lower)
						Else
							results(uz).UpperLimits(k).Lower = -1.7E+308
						End If
						If results(uz).LowerLimits(k).Upper <> -1.7E+308 Then
							results(uz).UpperLimits(k).Upper = Math.Exp(results(uz).LowerLimits(k).Upper)
						Else
							results(uz).UpperLimits(k).Upper = -1.7E+308
						End If
					Else
						results(uz).UpperLimits(k) = pooledCI.Clone
					End If
				Case 1
					results(uz).UpperLimits(k) = pooledCI.Clone
				Case 2
					results(uz).UpperLimits(k) = pooledCI.Clone
				Case Else
					results(uz).UpperLimits(k) = pooledCI.Clone
			End Select
		Next k
		' Order records the index of the last row filled.
		settings.Order = uz
	End Sub

	'SUMMARY: Calculate the difference and proportion measures for matched pairs
	Public Sub ComputeOddsRatioLimits(ByRef tcl As Double, ByRef result As ModelTypes2.ChipResult)
		Dim oddstreated, oddscontrol, ratetreated, ratecontrol As Double
		' The cells receive the same continuity correction as in ComputeRelativeRiskLimits.
		If result.Calibration.Correction > 0.0 Then
			oddstreated = result.Calibration.CellA + result.Calibration.Correction
			oddscontrol = result.Calibration.CellB + result.Calibration.Correction
			ratetreated = result.Calibration.CellC + result.Calibration.Correction
			ratecontrol = result.Calibration.CellD + result.Calibration.Correction
		Else
			oddstreated = result.Calibration.CellA
			oddscontrol = result.Calibration.CellB
			ratetreated = result.Calibration.CellC
			ratecontrol = result.Calibration.CellD
			If oddstreated = 0.0 Or oddscontrol = 0.0 Or ratetreated = 0.0 Or ratecontrol = 0.0 Then
				oddstreated = oddstreated + 0.5
				oddscontrol = oddscontrol + 0.5
				ratetreated = ratetreated + 0.5
				ratecontrol = ratecontrol + 0.5
			End If
		End If


		Dim total As Double
		Dim tottreated As Double
		Dim tottcontrol As Double
		' p1 is the first row's share and p2 the first column's share of all pairs: cells 10, 15,
		' 5, 20 give 25/50 = 0.5 and 15/50 = 0.3.
		total = oddstreated + oddscontrol + ratetreated + ratecontrol
		tottreated = oddstreated + oddscontrol
		tottcontrol = oddstreated + ratetreated


		Dim p1 As Double = tottreated / total
		Dim p2 As Double = tottcontrol / total


		'odds ratio of the discordant pairs
		result.UpperLimits(1).Value = (oddscontrol / ratetreated)
		With result.LowerLimits(1)
			.Value = Math.Log(result.UpperLimits(1).Value)
			.SE = Math.Sqrt(1.0 / oddscontrol + 1.0 / ratetreated)
			.Lower = .Value - tcl * .SE
			.Upper = .Value + tcl * .SE
		End With
		result.UpperLimits(1).Lower = Math.Exp(result.LowerLimits(1).Lower)
		result.UpperLimits(1).Upper = Math.Exp(result.LowerLimits(1).Upper)

		'ratio of the proportions

		result.UpperLimits(2).Value = p1 / p2
		With result.LowerLimits(2)
			.Value = Math.Log(result.UpperLimits(2).Value)
			.SE = Math.Sqrt(Math.Abs((oddscontrol + ratetreated) / tottreated / tottcontrol))
			.Lower = .Value - tcl * .SE
			.Upper = .Value + tcl * .SE
		End With
		result.UpperLimits(2).Lower = Math.Exp(result.LowerLimits(2).Lower)
		result.UpperLimits(2).Upper = Math.Exp(result.LowerLimits(2).Upper)

		'difference of the proportions
		result.UpperLimits(3).Value = (oddscontrol - ratetreated) / total
		With result.UpperLimits(3)
			.SE = Math.Sqrt(Math.Abs((total * (oddscontrol + ratetreated) - (oddscontrol - ratetreated) * (oddscontrol - ratetreated)) / total / total / total))
			.Lower = .Value - tcl * .SE
			If .Lower < -1.0 Then .Lower = -1.0
			.Upper = .Value + tcl * .SE
			If .Upper > 1.0 Then .Upper = 1.0
		End With
		result.LowerLimits(3) = result.UpperLimits(3).Clone
	End Sub

	'SUMMARY:  Calculate the confidence limits from the estimates and standard errors
	Public Sub ComputeStudyEstimates(ByRef settings As ModelTypes2.ExperimentSettings, ByRef results() As ModelTypes2.ChipResult)
		For uz As Integer = 1 To settings.Mode
			results(uz).Attempts = 1
			' Both the estimate and its SE must be present; otherwise only Value is kept and the
			' limits are marked missing. Estimate 0.4 with SE 0.1 and Tolerance 1.96 gives 0.204
			' to 0.596.
			If results(uz).Position.StdError <> -1.7E+308 And results(uz).Position.Estimate <> -1.7E+308 Then
				results(uz).UpperLimits(1).SE = results(uz).Position.StdError
				results(uz).UpperLimits(1).Value = results(uz).Position.Estimate
				results(uz).UpperLimits(1).Lower = results(uz).Position.Estimate - settings.Tolerance * results(uz).Position.StdError
				results(uz).UpperLimits(1).Upper = results(uz).Position.Estimate + settings.Tolerance * results(uz).Position.StdError
			Else
				results(uz).UpperLimits(1).SE = -1.7E+308
				results(uz).UpperLimits(1).Value = results(uz).Position.Estimate
				results(uz).UpperLimits(1).Lower = -1.7E+308
				results(uz).UpperLimits(1).Upper = -1.7E+308
			End If
			results(uz).LowerLimits(1) = results(uz).UpperLimits(1).Clone
		Next uz
	End Sub

	'SUMMARY:  Allocate memory for Consensus structure
	Public Sub AllocateResultArrays(ByRef firstRow As Integer, ByRef lastRow As Integer, ByRef results() As ModelTypes2.ChipResult)
		' Each array gets indices 0..3, with callers using 1..3; this must run before any routine
		' writes limits or statistics into these rows.
		For i As Integer = firstRow To lastRow
			ReDim results(i).Spots(3)
			ReDim results(i).Controls(3)
			ReDim results(i).Negatives(3)
			ReDim results(i).LowerLimits(3)
			ReDim results(i).UpperLimits(3)
			ReDim results(i).Values(3)
		Next i
	End Sub

	'SUMMARY:  Allocate the hypothesis test result structures
	Public Sub AllocateSummaryArrays(ByRef settings As ModelTypes2.ExperimentSettings)
		' Fixed sizes for the label, size, tag and index arrays held in settings.
		ReDim settings.Labels(3)
		ReDim settings.Sizes(10)
		ReDim settings.Tags(3)
		ReDim settings.Indices(4)
	End Sub

End Module
End Namespace
