' Builds a range or standard-deviation control chart from the subgroups in BarTypes, writes each
' subgroup's statistics into DeltaGrid, and fills the report header. DrawXbarChart fills ten
' plot-line buffers with points, limit lines, zone bands, a center line and a straight a + b·x
' line, then passes them all to RenderPlot in one call. FillStatistics writes xbar and Range or SD
' per subgroup row and logs progress to the notes box. SetTitles fills the header text. All three
' read the shared _chartParams and class-level arrays, and write to class fields rather than
' returning values.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder3

	Private Sub DrawXbarChart()

		Dim xaxisy, xaxist As Integer

		' With no observations nothing is drawn; this also keeps the BarTypes(obscount) lookups
		' below in range.
		If Not (_chartParams.obscount >= 1) Then Exit Sub

		Try
			Dim pPage() As DensityPlotTypes.QCPlotLineDataType
			' Indices 0 to 9 give ten buffers: 1 holds points, 2 the center line, 3 the a + b·x
			' line, 4 primary limits, 5 secondary limits, and the zone bands fill consecutive
			' buffers from PlotLineKind.Start.
			ReDim pPage(9)

			Dim low, lowp2 As Integer

			Dim J As Integer
			For J = 0 To 9
				pPage(J).Initialize(1)
			Next J

			xaxisy = 80
			xaxist = 81


			' lowp2 is the first subgroup plotted and low is passed to RenderPlot; for example,
			' MaxCount 1 with Method 1 and FirstRow 1 gives lowp2 = 2, so subgroup 1 gets no
			' points.
			If _chartParams.MaxCount > 1 Then
				low = 0
				lowp2 = 1
			ElseIf _chartParams.CalcRows.Method = 1 Then
				If _chartParams.CalcRows.FirstRow = 1 Then
					low = 1
					lowp2 = 2
				Else
					lowp2 = 1
					low = 0
				End If
			ElseIf _chartParams.CalcRows.Method = 3 Then
				If _chartParams.CalcRows.N >= _chartParams.ChartRows.Last Then
					low = 1
					lowp2 = 2
				Else
					lowp2 = 1
					low = 0
				End If
			Else
				low = 1
				lowp2 = 2
			End If

			' The loop counter is the class field _subgroupIndex, so its value is shared with the
			' rest of the class.
			For _subgroupIndex = lowp2 To _chartParams.obscount


				'points, flagged when outside the limits
				If _chartParams.RangeChart = 0 Then
					' With PrimaryFlag 0 the flag argument is always True; otherwise it is true
					' only when the value lies outside Rprilimits.
					If _chartParams.PrimaryFlag = 0 Then
						DensityPlotTypes.AddXbarPoints(CDbl(_subgroupIndex), BarTypes(_subgroupIndex).Range, -1.7E+308, -1.7E+308, True, pPage(1).Groups(1), BarTypes(_subgroupIndex).Rruns, FirstNames(_subgroupIndex), SecondNames(_subgroupIndex))
					Else
						DensityPlotTypes.AddXbarPoints(CDbl(_subgroupIndex), BarTypes(_subgroupIndex).Range, -1.7E+308, -1.7E+308, BarTypes(_subgroupIndex).Range > BarTypes(_subgroupIndex).Rprilimits.Upper Or BarTypes(_subgroupIndex).Range < BarTypes(_subgroupIndex).Rprilimits.Lower, pPage(1).Groups(1), BarTypes(_subgroupIndex).Rruns, FirstNames(_subgroupIndex), SecondNames(_subgroupIndex))
					End If
				Else
					If _chartParams.PrimaryFlag = 0 Then
						DensityPlotTypes.AddXbarPoints(CDbl(_subgroupIndex), BarTypes(_subgroupIndex).SD, -1.7E+308, -1.7E+308, True, pPage(1).Groups(1), BarTypes(_subgroupIndex).Rruns, FirstNames(_subgroupIndex), SecondNames(_subgroupIndex))
					Else
						DensityPlotTypes.AddXbarPoints(CDbl(_subgroupIndex), BarTypes(_subgroupIndex).SD, -1.7E+308, -1.7E+308, BarTypes(_subgroupIndex).SD > BarTypes(_subgroupIndex).Rprilimits.Upper Or BarTypes(_subgroupIndex).SD < BarTypes(_subgroupIndex).Rprilimits.Lower, pPage(1).Groups(1), BarTypes(_subgroupIndex).Rruns, FirstNames(_subgroupIndex), SecondNames(_subgroupIndex))
					End If
				End If

				'lcl and ucl for range
				If _chartParams.PrimaryFlag <> 0 Then
					' Limits are added per subgroup, so the lines can step where Segment changes.
					DensityPlotTypes.AddPlotPoint(_subgroupIndex, BarTypes(_subgroupIndex).Rprilimits.Lower, BarTypes(_subgroupIndex).Rprilimits.Upper, pPage(4).Groups(1))
				End If

				'lsl and usl for range
				If _chartParams.SecondaryFlag <> 0 Then
					DensityPlotTypes.AddPlotPoint(_subgroupIndex, BarTypes(_subgroupIndex).RSecLimits.Lower, BarTypes(_subgroupIndex).RSecLimits.Upper, pPage(5).Groups(1))
				End If

				'zones around the center line
				Dim plotnum As DensityPlotTypes.PlotLineKind = DensityPlotTypes.PlotLineKind.Start
				Dim K As Integer
				For K = 3 To 1 Step -1
					Dim upper As Double
					Dim lower As Double
					Dim dk1 As Double
					If _chartParams.PrimaryMult > 0 Then
						' dk1 is one band width, (upper limit − center) / PrimaryMult. With upper
						' 9, center 6 and multiplier 3, dk1 = 1, so K = 3, 2, 1 gives bands 3–9,
						' 4–8 and 5–7. When PrimaryMult is not positive, all three bands collapse
						' onto the center.
						dk1 = (BarTypes(_subgroupIndex).Rprilimits.Upper - _chartParams.rcenter(Math.Abs(BarTypes(_subgroupIndex).Segment))) / _chartParams.PrimaryMult
					Else
						dk1 = 0.0#
					End If

					' Both edges are clamped at zero, so a band never goes below the axis.
					upper = MathHelper.Max(_chartParams.rcenter(Math.Abs(BarTypes(_subgroupIndex).Segment)) + (dk1 * K), 0.0#)
					lower = MathHelper.Max(_chartParams.rcenter(Math.Abs(BarTypes(_subgroupIndex).Segment)) + (dk1 * (-K)), 0.0#)
					DensityPlotTypes.AddPlotPoint(_subgroupIndex, lower, upper, pPage(plotnum).Groups(1))
					' Each K writes to the next PlotLineKind buffer, three in all.
					plotnum = CType(CInt(plotnum) + 1, DensityPlotTypes.PlotLineKind)
				Next K

				'center line
				DensityPlotTypes.AddPlotPoint(_subgroupIndex, _chartParams.rcenter(Math.Abs(BarTypes(_subgroupIndex).Segment)), pPage(2).Groups(1))
			Next

			' FirstCount and ColorIndex are the row positions where the a + b·x line is evaluated.
			' For method 3 with Last 50 and N 20, they are 31 and 50.
			Select Case _chartParams.CalcRows.Method
				Case 0
					'all points on the chart
					FirstCount = 1
					ColorIndex = _chartParams.obscount

				Case 1
					'given segment
					FirstCount = _chartParams.ChartRows.FirstRow
					ColorIndex = _chartParams.ChartRows.LastRow

				Case 2
					'current segment
					FirstCount = 1
					ColorIndex = _chartParams.obscount

				Case 3
					'last n points
					FirstCount = _chartParams.ChartRows.Last - _chartParams.ChartRows.N + 1
					ColorIndex = _chartParams.ChartRows.Last

				Case 4
					'given subtitle
					FirstCount = BarTypes(1).Row
					ColorIndex = BarTypes(_chartParams.obscount).Row

				Case 5
					'current subtitle
					FirstCount = BarTypes(1).Row
					ColorIndex = BarTypes(_chartParams.obscount).Row
			End Select

			Dim xscl(2) As Double
			' Each end uses the arbar and brbar of its own segment, but the points are placed at
			' positions lowp2 and obscount.
			xscl(1) = _chartParams.arbar(Math.Abs(BarTypes(lowp2).Segment)) + (_chartParams.brbar(Math.Abs(BarTypes(lowp2).Segment)) * FirstCount)
			xscl(2) = _chartParams.arbar(Math.Abs(BarTypes(_chartParams.obscount).Segment)) + (_chartParams.brbar(Math.Abs(BarTypes(_chartParams.obscount).Segment)) * ColorIndex)
			DensityPlotTypes.AddPlotPoint(lowp2, xscl(1), pPage(3).Groups(1))
			DensityPlotTypes.AddPlotPoint(_chartParams.obscount, xscl(2), pPage(3).Groups(1))

			'x-axis labels
			Dim XAxisPtt As ScatterPlots.LabelSubstitutesType

			If _chartParams.RangeChart = 0 Then
				XAxisPtt.Y = StringTable.GetString(987577)
			Else
				XAxisPtt.Y = StringTable.GetString(987602)
			End If

			' With a label variable, the x-axis is titled from FirstNameList; otherwise it uses a
			' fixed string.
			If _chartParams.LabelVar > 0 Then
				XAxisPtt.X = FirstNameList(SecondSpan)
			Else
				XAxisPtt.X = StringTable.GetString(83639)
			End If

			XAxisPtt.T = XAxisPtt.Y & StringTable.GetString(223631)
			XAxisPtt.G = StringTable.GetString(24172)
			XAxisPtt.XVarDataType = _chartParams.LabelVarDataType


			Dim gcX As DensityPlotTypes.PlotLineStyles = DensityPlotTypes.PlotLineStyles.Empty2
			DensityPlotTypes.RenderPlot(gcX, _chartParams.obscount, pPage, XAxisPtt, xaxisy, xaxist, DisplayOrder(FirstStage), FirstTexts, LimitCount, LimitName, RulerInfos, _panelForm, low)

		Catch ex As Exception
			' Any failure while building or rendering leaves only this message in _errorMessage.
			_errorMessage = StringTable.GetString(987661)
		End Try

	End Sub


	Private Sub FillStatistics()

		' When FirstDeltaCount is zero, no notes or grid values are written.
		If FirstDeltaCount = 0 Then Exit Sub


		Dim dtnotes As System.Windows.Forms.RichTextBox
		' The notes box is read, appended to and assigned back, the same pattern used in the loop
		' below.
		dtnotes = _panelForm.RichTextBox_Notes
		NoteWriter.AppendText(dtnotes, LabelTexts(49))
		_panelForm.RichTextBox_Notes = dtnotes

		' ItemLevels(1) must be set before WriteStorageValue reads it.
		ItemLevels(1) = 1

		'Logical check for data set
		For LineCount = 1 To _chartParams.obscount
			' At rows 1000, 2000 and so on, pending UI events are processed and a progress line is
			' appended.
			If LineCount Mod 1000 = 0 Then
				ProgressReporter.DoEvents()
				dtnotes = _panelForm.RichTextBox_Notes
				NoteWriter.AppendText(dtnotes, StringTable.GetString(570922) & CStr(LineCount))
				_panelForm.RichTextBox_Notes = dtnotes
			End If
			' xbar goes in column 1 and Range or SD in column 2 of the subgroup's own Row, not the
			' loop position.
			CellWriter.WriteStorageValue(BarTypes(LineCount).xbar, 1, 1, BarTypes(LineCount).Row, ItemLevels, DeltaGrid)
			If _chartParams.RangeChart = 0 Then
				CellWriter.WriteStorageValue(BarTypes(LineCount).Range, 2, 1, BarTypes(LineCount).Row, ItemLevels, DeltaGrid)
			Else
				CellWriter.WriteStorageValue(BarTypes(LineCount).SD, 2, 1, BarTypes(LineCount).Row, ItemLevels, DeltaGrid)
			End If
		Next LineCount

	End Sub


	Private Sub SetTitles()


		HeInfo.Ptt.Title = LabelTexts(1)
		HeInfo.Ptt.Line1a = LabelTexts(19)
		HeInfo.Ptt.Line1b = SourceName
		' The subtitle lines are set only for a non-empty subtitle, while the third line is
		' cleared every time.
		If _chartParams.ReportSubTitle > "" Then
			HeInfo.Ptt.Line2a = LabelTexts(122)
			HeInfo.Ptt.Line2b = _chartParams.ReportSubTitle
		End If
		HeInfo.Ptt.Line3a = ""
		HeInfo.Ptt.Line3b = ""
	End Sub

End Class
End Namespace
