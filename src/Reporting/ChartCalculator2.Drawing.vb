' Builds the control chart for the report from the 1-based Subgroups array, and writes the
' subgroup means back to the worksheet. UpdateNotesAndPlot appends a note and, when ShowXBARplot
' is set, calls DrawXbarChart. DrawXbarChart fills the vArr plot series from Subgroups, LimitTable
' and Parameters, then hands them to DensityPlotTypes.RenderPlot; along the way it also sets the
' shared fields DisplayMode, Code and LastRow. NormalizeSubgroupMeans copies each subgroup mean
' into Matrix, and ApplyReportTitles sets the header text in HeData.
Option Strict Off
Option Explicit On

Namespace Reporting
	Partial Friend NotInheritable Class ChartCalculator2

		Private Sub UpdateNotesAndPlot()
			NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(809633))
			If Parameters.ShowXBARplot <> 0 Then
				MarkerSize = 1
				DrawXbarChart()
			End If
		End Sub

		Private Sub DrawXbarChart()
			' With no observations nothing is plotted and RenderPlot is never reached.
			If Parameters.obscount < 1 Then
				Exit Sub
			End If
			Dim Xdist As Double
			Dim LabelStyle As Integer
			Dim Major As Integer
			Dim Substitutes As ScatterPlots.LabelSubstitutesType
			Dim vArr() As DensityPlotTypes.QCPlotLineDataType
			Dim Xmidlow As Double
			Dim LabelSpec() As Double
			Dim Ytemp() As Double
			Dim Xmidhigh As Double
			Dim Areas As DensityPlotTypes.PlotLineKind
			Dim i As Integer
			Dim i2 As Integer
			Try
				' Series 1 to 5 and 9 are filled directly below, and three consecutive series
				' starting at PlotLineKind.Start hold the zone bands.
				ReDim vArr(9)
				For i = 0 To 9
					vArr(i).Initialize(1)
				Next
				LabelStyle = 44
				Major = 45
				' DisplayMode is a class field used here as the subgroup counter, so after the
				' loop it holds obscount + 1.
				For DisplayMode = 1 To Parameters.obscount
					' ChartType 0 plots xbar and any other type plots SSTotal. With PrimaryFlag
					' set, a point is flagged only when it lies outside XPriLimits; otherwise
					' every point is passed True.
					If Parameters.ChartType = 0 Then
						If Parameters.PrimaryFlag = 0 Then
							DensityPlotTypes.AddXbarPoints(DisplayMode, Subgroups(DisplayMode).xbar, True, vArr(1).Groups(1), Subgroups(DisplayMode).Xruns, Labels(DisplayMode), "", Aliases(DisplayMode))
						Else
							DensityPlotTypes.AddXbarPoints(DisplayMode, Subgroups(DisplayMode).xbar, (Subgroups(DisplayMode).xbar > Subgroups(DisplayMode).XPriLimits.Upper) Or (Subgroups(DisplayMode).xbar < Subgroups(DisplayMode).XPriLimits.Lower), vArr(1).Groups(1), Subgroups(DisplayMode).Xruns, Labels(DisplayMode), "", Aliases(DisplayMode))
						End If
					Else
						If Parameters.PrimaryFlag = 0 Then
							DensityPlotTypes.AddXbarPoints(DisplayMode, Subgroups(DisplayMode).SSTotal, True, vArr(1).Groups(1), Subgroups(DisplayMode).Xruns, Labels(DisplayMode), "", Aliases(DisplayMode))
						Else
							DensityPlotTypes.AddXbarPoints(DisplayMode, Subgroups(DisplayMode).SSTotal, (Subgroups(DisplayMode).SSTotal > Subgroups(DisplayMode).XPriLimits.Upper) Or (Subgroups(DisplayMode).SSTotal < Subgroups(DisplayMode).XPriLimits.Lower), vArr(1).Groups(1), Subgroups(DisplayMode).Xruns, Labels(DisplayMode), "", Aliases(DisplayMode))
						End If
					End If
					'
					If Parameters.ChartType = 0 Then
						' The center line comes from LimitTable for the subgroup's segment and
						' BreakCount under ChartType 0, and from EwmaRbar otherwise.
						DensityPlotTypes.AddPlotPoint(DisplayMode, LimitTable(Subgroups(DisplayMode).Segment, BreakCount), vArr(2).Groups(1))
					Else
						DensityPlotTypes.AddPlotPoint(CDbl(DisplayMode), Subgroups(DisplayMode).EwmaRbar, vArr(2).Groups(1))
					End If
					'
					If Parameters.PrimaryFlag <> 0 Then
						DensityPlotTypes.AddPlotPoint(DisplayMode, Subgroups(DisplayMode).XPriLimits.Lower, Subgroups(DisplayMode).XPriLimits.Upper, vArr(4).Groups(1))
					End If
					If Parameters.SecondaryFlag <> 0 Then
						DensityPlotTypes.AddPlotPoint(DisplayMode, Subgroups(DisplayMode).XSecLimits.Lower, Subgroups(DisplayMode).XSecLimits.Upper, vArr(5).Groups(1))
					End If
					Areas = DensityPlotTypes.PlotLineKind.Start
					' Bands are built for multiples 3, 2 and 1 of Xdist, where Xdist = (upper
					' primary limit − center) / PrimaryMult. For example, center 10, upper 16 and
					' PrimaryMult 3 give Xdist 2 and the bands 4..16, 6..14 and 8..12. If
					' PrimaryMult ≤ 0, every band collapses onto the center.
					For i2 = 3 To 1 Step -1
						If Parameters.ChartType = 0 Then
							If Parameters.PrimaryMult > 0 Then
								Xdist = (Subgroups(DisplayMode).XPriLimits.Upper - LimitTable(Subgroups(DisplayMode).Segment, BreakCount)) / Parameters.PrimaryMult
							Else
								Xdist = 0
							End If
							Xmidhigh = LimitTable(Subgroups(DisplayMode).Segment, BreakCount) + (Xdist * i2)
							Xmidlow = LimitTable(Subgroups(DisplayMode).Segment, BreakCount) + (Xdist * -i2)
						Else
							If Parameters.PrimaryMult > 0 Then
								Xdist = (Subgroups(DisplayMode).XPriLimits.Upper - Subgroups(DisplayMode).EwmaRbar) / Parameters.PrimaryMult
							Else
								Xdist = 0
							End If
							Xmidhigh = Subgroups(DisplayMode).EwmaRbar + (Xdist * i2)
							Xmidlow = Subgroups(DisplayMode).EwmaRbar + (Xdist * -i2)
						End If
						DensityPlotTypes.AddPlotPoint(DisplayMode, Xmidlow, Xmidhigh, vArr(Areas).Groups(1))
						Areas = Areas + 1
					Next
				Next
				'
				If Parameters.CalcRows.Method = 0 Then
					' Methods 0 and 2 span 1..obscount, method 1 takes the ChartRows range, and
					' methods 4 and 5 use the Row of the first and last subgroups. Any other
					' Method value leaves Code and LastRow unchanged.
					Code = 1
					LastRow = Parameters.obscount
				ElseIf Parameters.CalcRows.Method = 1 Then
					Code = Parameters.ChartRows.FirstRow
					LastRow = Parameters.ChartRows.LastRow
				ElseIf Parameters.CalcRows.Method = 2 Then
					Code = 1
					LastRow = Parameters.obscount
				ElseIf Parameters.CalcRows.Method = 3 Then
					' Method 3 starts N - 1 rows before the last row.
					Code = Parameters.ChartRows.Last - Parameters.ChartRows.N + 1
					LastRow = Parameters.ChartRows.Last
				ElseIf Parameters.CalcRows.Method = 4 Then
					Code = Subgroups(1).Row
					LastRow = Subgroups(Parameters.obscount).Row
				ElseIf Parameters.CalcRows.Method = 5 Then
					Code = Subgroups(1).Row
					LastRow = Subgroups(Parameters.obscount).Row
				End If
				ReDim Ytemp(2)
				' The trend line evaluates the segment intercept axbar plus slope bxbar at rows
				' Code and LastRow, and Abs allows negative segment numbers. For example, axbar 5,
				' bxbar 0.1, Code 1 and LastRow 50 give 5.1 and 10.0, plotted at x = 1 and x =
				' obscount.
				Ytemp(1) = Parameters.axbar(Math.Abs(Subgroups(1).Segment)) + Parameters.bxbar(Math.Abs(Subgroups(1).Segment)) * Code
				Ytemp(2) = Parameters.axbar(Math.Abs(Subgroups(Parameters.obscount).Segment)) + Parameters.bxbar(Math.Abs(Subgroups(Parameters.obscount).Segment)) * LastRow
				DensityPlotTypes.AddPlotPoint(1.0, Ytemp(1), vArr(3).Groups(1))
				DensityPlotTypes.AddPlotPoint(CDbl(Parameters.obscount), Ytemp(2), vArr(3).Groups(1))
				'
				ReDim LabelSpec(2)
				' An unset spec limit is given -1.7E+308. The spec pair is drawn as a flat band
				' from x = 1 to x = obscount.
				LabelSpec(1) = If(Parameters.LowerSpecFlag <> 0, Parameters.LowerSpec, -1.7E+308)
				LabelSpec(2) = If(Parameters.UpperSpecFlag <> 0, Parameters.UpperSpec, -1.7E+308)
				DensityPlotTypes.AddPlotPoint(1.0, LabelSpec(1), LabelSpec(2), vArr(9).Groups(1))
				DensityPlotTypes.AddPlotPoint(Parameters.obscount, LabelSpec(1), LabelSpec(2), vArr(9).Groups(1))
				' Only ChartType values 0 to 3 assign the M and Y label texts.
				Select Case Parameters.ChartType
					Case 0
						Substitutes.M = StringTable.GetString(198185)
						Substitutes.Y = StringTable.GetString(220365)
					Case 1
						Substitutes.M = StringTable.GetString(374161)
						Substitutes.Y = StringTable.GetString(923481)
					Case 2
						Substitutes.M = StringTable.GetString(2586)
						Substitutes.Y = StringTable.GetString(923522)
					Case 3
						Substitutes.M = StringTable.GetString(42260)
						Substitutes.Y = StringTable.GetString(911320)
				End Select
				Substitutes.T = Substitutes.M & StringTable.GetString(223631)
				If Parameters.LabelVar > 0 Then
					' When a label variable is set, the X-axis label is taken from Footers at
					' GroupCount.
					Substitutes.X = Footers(GroupCount)
				Else
					Substitutes.X = StringTable.GetString(553675)
				End If
				Substitutes.G = StringTable.GetString(24172)
				Substitutes.XVarDataType = Parameters.LabelVarDataType
				DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.PlotScale, Parameters.obscount, vArr, Substitutes, LabelStyle, Major, PlotRowLimit, ChartNames, LabelCount, ChartTitle, Cells, Panel, 0)
			Catch ex As Exception
				' Any failure while building or rendering sets Caption and is not rethrown, so no
				' chart is drawn.
				Caption = StringTable.GetString(923553)
			End Try
		End Sub

		Private Sub NormalizeSubgroupMeans()
			' When HasNotes is 0, nothing is written.
			If HasNotes = 0 Then
				Exit Sub
			End If
			NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(809692))
			Offsets(1) = 1
			For CurrentRow = 1 To Parameters.obscount
				' The loop calls ProgressReporter every 500 rows and once more after it finishes.
				If CurrentRow Mod 500 = 0 Then
					ProgressReporter.DoEvents()
				End If
				' Each subgroup's xbar goes to its own worksheet Row; Offsets(1) is set to 1
				' before the loop.
				CellWriter.WriteStorageValue(Subgroups(CurrentRow).xbar, 1, 1, Subgroups(CurrentRow).Row, Offsets, Matrix)
			Next
			ProgressReporter.DoEvents()
		End Sub

		Private Sub ApplyReportTitles()
			HeData.Ptt.Title = StringTable.GetString(882352)
			' The subtitle lines are set only for a non-empty ReportSubTitle; otherwise Line1a and
			' Line1b keep their earlier values.
			If Parameters.ReportSubTitle > "" Then
				HeData.Ptt.Line1a = StringTable.GetString(842272)
				HeData.Ptt.Line1b = Parameters.ReportSubTitle
			End If
		End Sub

	End Class
End Namespace
