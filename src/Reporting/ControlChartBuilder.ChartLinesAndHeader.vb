' Builds the dispersion chart, which plots subgroup range or standard deviation according to
' Parameters.RangeChart, with its limit, band, centre and trend lines. It also writes subgroup
' means and dispersion values to the output grid and sets the report header. BuildChartLines
' collects points into a ten-slot line array and passes it to RenderPlot. FillXbarValues writes
' one grid row per subgroup. All three read shared state from Parameters and from XbarTypes, which
' is indexed 1 to obscount.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder

	Private Sub BuildChartLines()
		If Parameters.obscount < 1 Then Exit Sub
		Dim i As Integer
		Dim Ydat() As DensityPlotTypes.QCPlotLineDataType
		Dim index1 As Integer
		Dim YLabels As ScatterPlots.LabelSubstitutesType
		Dim fs() As Double
		Dim Divisor As Double
		Dim i1 As Integer
		Dim pt As Integer
		Dim tt As Integer
		Dim upperLine As Double
		Dim lowerLine As Double
		Dim lineKind As DensityPlotTypes.PlotLineKind

		Try
			' Slot 1 holds the plotted points, 2 the centre line, 3 the trend line, 4 the primary
			' limits and 5 the secondary limits, and the slots from PlotLineKind.Start onward hold
			' the three band pairs.
			ReDim Ydat(9)
			For i = 0 To 9   'zero out A new entry 
				Ydat(i).Initialize(1)
			Next
			pt = 80
			tt = 81
			' index1 is the first subgroup plotted and i1 goes to RenderPlot. For example, Method
			' 3 with N=20 and Last=15 meets N >= Last, so plotting starts at subgroup 2.
			If Parameters.MaxCount > 1 Then
				i1 = 0
				index1 = 1
			Else
				If Parameters.CalcRows.Method = 1 Then
					If Parameters.CalcRows.FirstRow = 1 Then
						i1 = 1
						index1 = 2
					Else
						index1 = 1
						i1 = 0
					End If
				ElseIf Parameters.CalcRows.Method = 3 Then
					If Parameters.CalcRows.N >= Parameters.ChartRows.Last Then
						i1 = 1
						index1 = 2
					Else
						index1 = 1
						i1 = 0
					End If
				Else
					i1 = 1
					index1 = 2
				End If
			End If
			'*--------------------------------------------------*
			For _chartIndex = index1 To Parameters.obscount
				If Parameters.RangeChart = 0 Then
					' With no primary limits every point is passed True; otherwise the flag is
					' true only when the value lies outside the primary limits.
					If Parameters.PrimaryFlag = 0 Then
						DensityPlotTypes.AddXbarPoints(_chartIndex, XbarTypes(_chartIndex).Range, -1.7E+308, -1.7E+308, True, Ydat(1).Groups(1), XbarTypes(_chartIndex).Rruns, _headerNames(_chartIndex), _footerNames(_chartIndex))
					Else
						DensityPlotTypes.AddXbarPoints(_chartIndex, XbarTypes(_chartIndex).Range, -1.7E+308, -1.7E+308, XbarTypes(_chartIndex).Range > XbarTypes(_chartIndex).Rprilimits.Upper Or XbarTypes(_chartIndex).Range < XbarTypes(_chartIndex).Rprilimits.Lower, Ydat(1).Groups(1), XbarTypes(_chartIndex).Rruns, _headerNames(_chartIndex), _footerNames(_chartIndex))
					End If
				Else
					If Parameters.PrimaryFlag = 0 Then
						DensityPlotTypes.AddXbarPoints(_chartIndex, XbarTypes(_chartIndex).SD, -1.7E+308, -1.7E+308, True, Ydat(1).Groups(1), XbarTypes(_chartIndex).Rruns, _headerNames(_chartIndex), _footerNames(_chartIndex))
					Else
						DensityPlotTypes.AddXbarPoints(_chartIndex, XbarTypes(_chartIndex).SD, -1.7E+308, -1.7E+308, XbarTypes(_chartIndex).SD > XbarTypes(_chartIndex).Rprilimits.Upper Or XbarTypes(_chartIndex).SD < XbarTypes(_chartIndex).Rprilimits.Lower, Ydat(1).Groups(1), XbarTypes(_chartIndex).Rruns, _headerNames(_chartIndex), _footerNames(_chartIndex))
					End If
				End If
				If Parameters.PrimaryFlag <> 0 Then
					DensityPlotTypes.AddPlotPoint(_chartIndex, XbarTypes(_chartIndex).Rprilimits.Lower, XbarTypes(_chartIndex).Rprilimits.Upper, Ydat(4).Groups(1))
				End If
				If Parameters.SecondaryFlag <> 0 Then
					DensityPlotTypes.AddPlotPoint(_chartIndex, XbarTypes(_chartIndex).RSecLimits.Lower, XbarTypes(_chartIndex).RSecLimits.Upper, Ydat(5).Groups(1))
				End If
				' Each band width is the distance from the primary upper limit to the segment
				' centre, divided by PrimaryMult. i=3,2,1 fills consecutive slots, and both lines
				' are clipped at 0. With centre 4, upper 10 and multiplier 3 the width is 2,
				' giving pairs 0/10, 0/8 and 2/6.
				lineKind = DensityPlotTypes.PlotLineKind.Start
				For i = 3 To 1 Step -1
					If Parameters.PrimaryMult > 0 Then
						Divisor = (XbarTypes(_chartIndex).Rprilimits.Upper - Parameters.rcenter(Math.Abs(XbarTypes(_chartIndex).Segment))) / Parameters.PrimaryMult
					Else
						Divisor = 0
					End If
					upperLine = MathHelper.Max(Parameters.rcenter(Math.Abs(XbarTypes(_chartIndex).Segment)) + Divisor * i, 0)
					lowerLine = MathHelper.Max(Parameters.rcenter(Math.Abs(XbarTypes(_chartIndex).Segment)) + Divisor * -i, 0)
					DensityPlotTypes.AddPlotPoint(_chartIndex, lowerLine, upperLine, Ydat(lineKind).Groups(1))
					lineKind = lineKind + 1
				Next
				DensityPlotTypes.AddPlotPoint(_chartIndex, Parameters.rcenter(Math.Abs(XbarTypes(_chartIndex).Segment)), Ydat(2).Groups(1))
			Next
			' _firstRow and _lastRow are the x values at which the trend line is evaluated.
			Select Case Parameters.CalcRows.Method
				Case NowMethod.allrows
					_firstRow = 1
					_lastRow = Parameters.obscount
				Case NowMethod.rowrange
					_firstRow = Parameters.ChartRows.FirstRow
					_lastRow = Parameters.ChartRows.LastRow
				Case NowMethod.markedrows
					_firstRow = 1
					_lastRow = Parameters.obscount
				Case NowMethod.lastsetofn
					_firstRow = Parameters.ChartRows.Last - Parameters.ChartRows.N + 1
					_lastRow = Parameters.ChartRows.Last
				Case NowMethod.FirstNrows
					_firstRow = XbarTypes(1).Row
					_lastRow = XbarTypes(Parameters.obscount).Row
				Case NowMethod.LastNRows
					_firstRow = XbarTypes(1).Row
					_lastRow = XbarTypes(Parameters.obscount).Row
			End Select
			ReDim fs(2)
			' Each trend end is arbar + brbar * row for its subgroup's segment. With arbar 2,
			' brbar 0.5 and row 1 it gives 2.5, drawn at the first and last plotted subgroups.
			fs(1) = Parameters.arbar(Math.Abs(XbarTypes(index1).Segment)) + Parameters.brbar(Math.Abs(XbarTypes(index1).Segment)) * _firstRow
			fs(2) = Parameters.arbar(Math.Abs(XbarTypes(Parameters.obscount).Segment)) + Parameters.brbar(Math.Abs(XbarTypes(Parameters.obscount).Segment)) * _lastRow
			DensityPlotTypes.AddPlotPoint(index1, fs(1), Ydat(3).Groups(1))
			DensityPlotTypes.AddPlotPoint(Parameters.obscount, fs(2), Ydat(3).Groups(1))
			' The axis and title texts follow the same range/SD choice as the plotted points.
			If Parameters.RangeChart = 0 Then
				YLabels.Y = StringTable.GetString(987577)
			Else
				YLabels.Y = StringTable.GetString(987602)
			End If
			If Parameters.LabelVar > 0 Then
				YLabels.X = _axisLabels(_labelVarIndex)
			Else
				YLabels.X = StringTable.GetString(83639)
			End If
			YLabels.T = YLabels.Y & StringTable.GetString(223631)
			YLabels.G = StringTable.GetString(24172)
			YLabels.XVarDataType = Parameters.LabelVarDataType
			DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Empty2, Parameters.obscount, Ydat, YLabels, pt, tt, _labelPositions(_chartWidth), _labelTexts, _outputCount, _description, _annotations, _panel, i1)
		Catch exc As System.Exception
			' Any exception, including one from RenderPlot, is replaced by this message and is not
			' rethrown.
			_errorMessage = StringTable.GetString(987661)
		End Try
	End Sub

	Private Sub FillXbarValues()
		' An empty grid means there is nowhere to write values.
		If _gridRowCount = 0 Then Exit Sub
		NoteWriter.AppendText(_panel.RichTextBox_Notes, Captions(49))
		_cellIndices(1) = 1
		For _tableRow = 1 To Parameters.obscount
			' Every 1000 subgroups the UI is pumped and the row count is noted, so long runs show
			' progress.
			If _tableRow Mod 1000 = 0 Then
				ProgressReporter.DoEvents()
				NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_tableRow))
			End If
			' Column 1 gets the mean and column 2 the range or SD, written at the subgroup's
			' source Row rather than at its loop index.
			CellWriter.WriteStorageValue(XbarTypes(_tableRow).xbar, 1, 1, XbarTypes(_tableRow).Row, _cellIndices, _gridIndices)
			If Parameters.RangeChart = 0 Then
				CellWriter.WriteStorageValue(XbarTypes(_tableRow).Range, 2, 1, XbarTypes(_tableRow).Row, _cellIndices, _gridIndices)
			Else
				CellWriter.WriteStorageValue(XbarTypes(_tableRow).SD, 2, 1, XbarTypes(_tableRow).Row, _cellIndices, _gridIndices)
			End If
		Next
	End Sub

	Private Sub SetReportHeader()
		Document.Ptt.Title = Captions(1)
		Document.Ptt.Line1a = Captions(19)
		Document.Ptt.Line1b = _statusMessage
		If Parameters.ReportSubTitle > "" Then
			Document.Ptt.Line2a = Captions(122)
			Document.Ptt.Line2b = Parameters.ReportSubTitle
		End If
		Document.Ptt.Line3a = ""
		Document.Ptt.Line3b = ""
	End Sub
End Class
End Namespace
