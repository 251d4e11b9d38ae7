' Builds the range or standard-deviation control chart and its report heading. BuildControlLines
' fills plot-line buffers with each subgroup's value, limit bands, three zone bands, a center line
' and a two-point trend line, then passes them to RenderPlot with axis labels. RecalculateXbar
' writes each subgroup's mean and dispersion back through DataReader. All three methods share
' _chartParams, and the first two also need XbarTypes filled for entries 1 through obscount.
Imports PlotDrawing = Reporting.DensityPlotTypes
Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder2

	Private Sub BuildControlLines()

		' No subgroups means nothing to draw; the trend line below also reads XbarTypes(obscount).
		If _chartParams.obscount < 1 Then Exit Sub
		Try
			Dim d As Double
			Dim p1, p2 As Int32
			Dim ls As New ScatterPlots.LabelSubstitutesType
			Dim y As Int32, e As Int32, i As Int32
			Dim hi As Double, lo As Double, k As Int32
			Dim lk As PlotDrawing.PlotLineKind
			' Buffer 1 holds the plotted values, 2 the center line, 3 the trend line, 4 the
			' primary limits and 5 the secondary limits; three zone bands go into consecutive
			' buffers starting at PlotLineKind.Start.
			Dim jl(9) As PlotDrawing.QCPlotLineDataType
			For y = 0 To 9
				jl(y).Initialize(1)
			Next y
			p1 = 80
			p2 = 81
			' e is the first subgroup plotted and i is passed to RenderPlot. Subgroups of several
			' values start at subgroup 1. Single-value subgroups skip subgroup 1 (e = 2), unless
			' Method 1 starts past row 1 or Method 3 has CalcRows.N below ChartRows.Last.
			If _chartParams.MaxCount > 1 Then
				i = 0
				e = 1
			Else
				If _chartParams.CalcRows.Method = 1 Then
					If _chartParams.CalcRows.FirstRow = 1 Then
						i = 1
						e = 2
					Else
						e = 1
						i = 0
					End If
				Else
					If _chartParams.CalcRows.Method = 3 Then
						If _chartParams.CalcRows.N >= _chartParams.ChartRows.Last Then
							i = 1
							e = 2
						Else
							e = 1
							i = 0
						End If
					Else
						i = 1
						e = 2
					End If
				End If
			End If
			For TrialCount = e To _chartParams.obscount
				If _chartParams.RangeChart = 0 Then
					' Without primary limits every point is passed with the flag set; otherwise
					' the flag marks values outside Rprilimits.
					If _chartParams.PrimaryFlag = 0 Then
						PlotDrawing.AddXbarPoints(TrialCount, XbarTypes(TrialCount).Range, -1.7E+308, -1.7E+308, True, jl(1).Groups(1), XbarTypes(TrialCount).Rruns, Names(TrialCount), _pointNotes(TrialCount))
					Else
						PlotDrawing.AddXbarPoints(TrialCount, XbarTypes(TrialCount).Range, -1.7E+308, -1.7E+308, ((XbarTypes(TrialCount).Range > XbarTypes(TrialCount).Rprilimits.Upper) Or (XbarTypes(TrialCount).Range < XbarTypes(TrialCount).Rprilimits.Lower)), jl(1).Groups(1), XbarTypes(TrialCount).Rruns, Names(TrialCount), _pointNotes(TrialCount))
					End If
				Else
					If _chartParams.PrimaryFlag = 0 Then
						PlotDrawing.AddXbarPoints(TrialCount, XbarTypes(TrialCount).SD, -1.7E+308, -1.7E+308, True, jl(1).Groups(1), XbarTypes(TrialCount).Rruns, Names(TrialCount), _pointNotes(TrialCount))
					Else
						PlotDrawing.AddXbarPoints(TrialCount, XbarTypes(TrialCount).SD, -1.7E+308, -1.7E+308, ((XbarTypes(TrialCount).SD > XbarTypes(TrialCount).Rprilimits.Upper) Or (XbarTypes(TrialCount).SD < XbarTypes(TrialCount).Rprilimits.Lower)), jl(1).Groups(1), XbarTypes(TrialCount).Rruns, Names(TrialCount), _pointNotes(TrialCount))
					End If
				End If
				If _chartParams.PrimaryFlag <> 0 Then
					PlotDrawing.AddPlotPoint(TrialCount, XbarTypes(TrialCount).Rprilimits.Lower, XbarTypes(TrialCount).Rprilimits.Upper, jl(4).Groups(1))
				End If
				If _chartParams.SecondaryFlag <> 0 Then
					PlotDrawing.AddPlotPoint(TrialCount, XbarTypes(TrialCount).RSecLimits.Lower, XbarTypes(TrialCount).RSecLimits.Upper, jl(5).Groups(1))
				End If
				lk = PlotDrawing.PlotLineKind.Start
				With XbarTypes(TrialCount)
					' d is the width of one multiplier step, (Upper - center) / PrimaryMult, and
					' is zero when PrimaryMult is not positive. Bands center ± k·d are clipped at
					' zero. For example, center 4, Upper 10 and multiplier 3 give d = 2 and bands
					' 0–10, 0–8 and 2–6.
					For k = 3 To 1 Step -1
						If _chartParams.PrimaryMult > 0.0 Then
							d = (.Rprilimits.Upper - _chartParams.rcenter(.Segment)) / _chartParams.PrimaryMult
						Else
							d = 0.0
						End If
						hi = MathHelper.Max(_chartParams.rcenter(.Segment) + d * k, 0.0)
						lo = MathHelper.Max(_chartParams.rcenter(.Segment) + d * (-k), 0.0)
						PlotDrawing.AddPlotPoint(TrialCount, lo, hi, jl(lk).Groups(1))
						lk += 1
					Next k
				End With
				' The center line is indexed by the absolute segment number.
				PlotDrawing.AddPlotPoint(TrialCount, _chartParams.rcenter(Math.Abs(XbarTypes(TrialCount).Segment)), jl(2).Groups(1))
			Next TrialCount
			' Sets the row span for the trend line. Methods 0 and 2 cover all subgroups, Method 3
			' covers the last N rows (Last 50 and N 20 give 31–50), and Methods 4 and 5 use the
			' rows of the first and last subgroups.
			Select Case _chartParams.CalcRows.Method
				Case 0
					_firstRow = 1
					_lastRow = _chartParams.obscount
				Case 1
					_firstRow = _chartParams.ChartRows.FirstRow
					_lastRow = _chartParams.ChartRows.LastRow
				Case 2
					_firstRow = 1
					_lastRow = _chartParams.obscount
				Case 3
					_firstRow = _chartParams.ChartRows.Last - _chartParams.ChartRows.N + 1
					_lastRow = _chartParams.ChartRows.Last
				Case 4
					_firstRow = XbarTypes(1).Row
					_lastRow = XbarTypes(_chartParams.obscount).Row
				Case 5
					_firstRow = XbarTypes(1).Row
					_lastRow = XbarTypes(_chartParams.obscount).Row
			End Select
			' The trend value is arbar + brbar·row, computed at both ends with each end's segment.
			' For example, arbar 2, brbar 0.1 and row 31 give 5.1.
			Dim h(2) As Double
			h(1) = _chartParams.arbar(Math.Abs(XbarTypes(e).Segment)) + _chartParams.brbar(Math.Abs(XbarTypes(e).Segment)) * _firstRow
			h(2) = _chartParams.arbar(Math.Abs(XbarTypes(_chartParams.obscount).Segment)) + _chartParams.brbar(Math.Abs(XbarTypes(_chartParams.obscount).Segment)) * _lastRow
			PlotDrawing.AddPlotPoint(e, h(1), jl(3).Groups(1))
			PlotDrawing.AddPlotPoint(_chartParams.obscount, h(2), jl(3).Groups(1))
			If _chartParams.RangeChart = 0 Then
				ls.Y = ResourceStrings.GetText(1083041)
			Else
				ls.Y = ResourceStrings.GetText(987602)
			End If
			If _chartParams.LabelVar > 0 Then
				ls.X = Keys(_labelVarIndex)
			Else
				ls.X = ResourceStrings.GetText(842862)
			End If
			ls.T = ls.Y & ResourceStrings.GetText(223631)
			ls.G = ResourceStrings.GetText(24172)
			ls.XVarDataType = _chartParams.LabelVarDataType
			PlotDrawing.RenderPlot(PlotDrawing.PlotLineStyles.Empty2, _chartParams.obscount, jl, ls, p1, p2, Ordinals(Quota), Headers, Tag, Comment, Items, _panel, i)

		Catch ex As Exception
			' On any failure only this message is set, and the partly filled buffers are never
			' rendered.
			_errorMessage = ResourceStrings.GetText(987661)
		End Try

	End Sub




	Private Sub RecalculateXbar()

		' Every 1000 subgroups it yields to the UI and logs progress. Column 1 receives the mean,
		' and column 2 receives the range or SD at the subgroup's row.
		If LayerCount = 0 Then Exit Sub
		RichTextHelper.AppendNote(_panel.RichTextBox_Notes, Categories(49))
		Groups(1) = 1
		For ReplicateCount = 1 To _chartParams.obscount
			If ReplicateCount Mod 1000 = 0 Then
				ProgressReporter.DoEvents()
				RichTextHelper.AppendNote(_panel.RichTextBox_Notes, ResourceStrings.GetText(570922) & ReplicateCount)
			End If
			DataReader.StoreValue(XbarTypes(ReplicateCount).xbar, 1, 1, XbarTypes(ReplicateCount).Row, Groups, IndexGrid)
			If _chartParams.RangeChart = 0 Then
				DataReader.StoreValue(XbarTypes(ReplicateCount).Range, 2, 1, XbarTypes(ReplicateCount).Row, Groups, IndexGrid)
			Else
				DataReader.StoreValue(XbarTypes(ReplicateCount).SD, 2, 1, XbarTypes(ReplicateCount).Row, Groups, IndexGrid)
			End If
		Next ReplicateCount
	End Sub

	Private Sub FillReportHeader()
		HeadingInfo.Ptt.Title = Categories(1)
		HeadingInfo.Ptt.Line1a = Categories(19)
		HeadingInfo.Ptt.Line1b = Sheet
		If _chartParams.ReportSubTitle > "" Then
			HeadingInfo.Ptt.Line2a = Categories(122)
			HeadingInfo.Ptt.Line2b = _chartParams.ReportSubTitle
		End If
		HeadingInfo.Ptt.Line3a = ""
		HeadingInfo.Ptt.Line3b = ""
	End Sub

End Class
End Namespace
