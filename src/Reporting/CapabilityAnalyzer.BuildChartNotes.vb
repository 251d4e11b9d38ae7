' Writes the chart and report notes for a capability analysis, appending text to the notes box and
' emitting histogram, picture and report sections according to the chart parameters. When
' ItemCount is 2 it gathers raw values from XBars into arrays and draws one histogram overall or
' one per segment, then writes a distribution plot picture when Breaks(1) is positive. It then
' loops over Attempt segments. With ItemCount 1 it runs the ruler, capability and projection
' writers, and with ItemCount 2 it writes a picture section for each column. Name, Unit and
' Iteration are shared class state set here before each writer is called, and slots are reserved
' last.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class CapabilityAnalyzer

	Private Sub BuildChartNotes()
		' The page break flag is reset before any section is written.
		ReportSettings.PageLayout.PageBreakFlag = 0
		Dim ChartTextY As String
		Dim ChartY() As Double
		Dim ChartNDX As Integer
		Dim TempY() As Double
		Dim YIndex As Integer
		Dim QCSelections() As String
		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(809094))
		' Histograms and the overall distribution plot are produced only when ItemCount is 2.
		If ItemCount = 2 Then
			NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(809633))
			If _chartParams.ShowHistogram Then
				Iteration = 2
				ChartTextY = ""
				'If the specification limits are not all missing, then show them on the graph
				If ColumnSpecs(203).Values(0) <> 0 Then
					If _chartParams.LowerSpecFlag Then
						ChartTextY = ChartTextY & StringTable.GetString(50054) & _chartParams.LowerSpec.ToString
					End If
					If _chartParams.TargetFlag Then
						ChartTextY = ChartTextY & StringTable.GetString(50054) & _chartParams.Target.ToString
					End If
					If _chartParams.UpperSpecFlag Then
						ChartTextY = ChartTextY & StringTable.GetString(50054) & _chartParams.UpperSpec.ToString
					End If
				End If

				Select Case _chartParams.CalcRows.NumSegments
					Case 0, 1
						'Only one segment and one qclist
						ReDim ChartY(_chartParams.NumVars * _chartParams.obscount)
						ChartNDX = 0
						' Only observations with a positive Segment contribute. For example, with
						' segments 1, 0, 1 and four raw values each, ChartNDX ends at 8.
						For TableColumns = 1 To _chartParams.obscount
							If XBars(TableColumns).Segment > 0 Then
								For ColumnNumber = 1 To XBars(TableColumns).NumRawData
									ChartNDX = ChartNDX + 1
									ChartY(ChartNDX) = XBars(TableColumns).RawData(ColumnNumber)
								Next
							End If
						Next

						' The array is trimmed so its upper bound equals the count passed to
						' CreateHistogram.
						ReDim Preserve ChartY(ChartNDX)

						PlotRenderer.CreateHistogram(ChartTextY, ColumnSpecs(20).Values(0), ColumnSpecs(21).Values(0), ColumnSpecs(20).YVars, Breaks(2), ColumnLabels, ChartNDX, ChartY, StringTable.GetString(39112), StringTable.GetString(199037), _panel)
					' One histogram is drawn per segment, using only observations whose Segment
					' equals that segment number.
					Case Else
						'Multiple qc lists or segments
						For Columns = 1 To _chartParams.CalcRows.NumSegments
							' TempY is reallocated on each pass, so values from earlier segments
							' do not carry over.
							ReDim TempY(_chartParams.NumVars * _chartParams.obscount)
							' The title suffix is the segment's row range when InputType is 1,
							' with Label appended unless RowKeepMethod is 0. Otherwise it is
							' Label, numbered by segment when StageType is 1.
							If _chartParams.InputType = 1 Then
								If _chartParams.CalcRows.RowKeepMethod = 0 Then
									Name = StringTable.GetString(920663) & Footer & StringTable.GetString(50054) & _chartParams.CalcRows.rFirst(Columns) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(Columns)
								Else
									Name = StringTable.GetString(920663) & Footer & StringTable.GetString(50054) & _chartParams.CalcRows.rFirst(Columns) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(Columns) & Label
								End If
							ElseIf _chartParams.StageType = 1 Then
								Name = Label & StringTable.GetString(920774) & Columns
							Else
								Name = Label
							End If

							YIndex = 0
							For TableColumns = 1 To _chartParams.obscount
								If XBars(TableColumns).Segment = Columns Then
									For ColumnNumber = 1 To XBars(TableColumns).NumRawData
										YIndex = YIndex + 1
										TempY(YIndex) = XBars(TableColumns).RawData(ColumnNumber)
									Next
								End If
							Next
							ReDim Preserve TempY(YIndex)

							PlotRenderer.CreateHistogram(ChartTextY, ColumnSpecs(20).Values(0), ColumnSpecs(21).Values(0), ColumnSpecs(20).YVars, Breaks(2), ColumnLabels, YIndex, TempY, StringTable.GetString(39112) & Name, StringTable.GetString(199037), _panel)

						Next
				End Select
			End If
			Iteration = 1
			' This overall plot uses the ChartRows first and last values rather than per-segment
			' rows.
			If Breaks(1) > 0 Then

				NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(920795))
				HeightKind.PictureSizeFlag = 1
				If _chartParams.InputType = 1 Then
					If _chartParams.CalcRows.RowKeepMethod = 0 Then
						Unit = StringTable.GetString(920663) & Footer & StringTable.GetString(50054) & _chartParams.ChartRows.First & StringTable.GetString(920361) & _chartParams.ChartRows.Last
					Else
						Unit = StringTable.GetString(920663) & Footer & StringTable.GetString(50054) & _chartParams.ChartRows.First & StringTable.GetString(920361) & _chartParams.ChartRows.Last & Label
					End If
				Else
					Unit = Label
				End If
				HeightKind.FirstSectionTitle = 1
				'60   Distribution Plot
				Call ReportPrinter.WritePictureSection(Breaks(1), StringTable.GetString(842591) & Unit, 129, 130, 7, RowLabels, LimitCount, Headers, _rulers, Sections, HeightKind)

			End If
		End If
		' Each pass rebuilds Name for segment Columns before calling the writers that read it.
		For Columns = 1 To Attempt
			If ItemCount = 1 Then
				If _chartParams.InputType = 1 Then
					If _chartParams.CalcRows.RowKeepMethod = 0 Then
						Name = StringTable.GetString(920663) & Footer & StringTable.GetString(50054) & _chartParams.CalcRows.rFirst(Columns) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(Columns)
					Else
						Name = StringTable.GetString(920663) & Footer & StringTable.GetString(50054) & _chartParams.CalcRows.rFirst(Columns) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(Columns) & Label
					End If
				ElseIf _chartParams.StageType = 1 Then
					Name = Label & StringTable.GetString(920774) & Columns
				Else
					Name = Label
				End If
				' Each output part is gated by its own flag, and the parts run in a fixed order:
				' ruler, capability report, projection.
				If Stage <> 0 Then
					'1    Report Output
					ConfigureChartRuler()
				End If
				If _chartParams.showCap <> 0 Then
					'70   Capability Report Output
					WriteSpecReport()
				End If
				If Retries <> 0 Then
					'40   Projection Report Output
					FillReport()
				End If
			End If

			Iteration = 2
			If ItemCount = 2 Then
				If _chartParams.InputType = 1 Then
					If _chartParams.CalcRows.RowKeepMethod = 0 Then
						Name = StringTable.GetString(920663) & Footer & StringTable.GetString(50054) & _chartParams.CalcRows.rFirst(Columns) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(Columns)
					Else
						Name = StringTable.GetString(920663) & Footer & StringTable.GetString(50054) & _chartParams.CalcRows.rFirst(Columns) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(Columns) & Label
					End If
				ElseIf _chartParams.StageType = 1 Then
					Name = Label & StringTable.GetString(920774) & Columns
				Else
					Name = Label
				End If
				If Breaks(2) > 0 Then
					NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(920795))
					'60   Distribution Plot
					HeightKind.PictureSizeFlag = 1

					ReDim QCSelections(1)

					' Only columns up to Breaks(2) get a picture. For example, with Breaks(2) = 2
					' and Attempt = 3, the third pass writes nothing. QCSelections(1) holds just
					' this column's label.
					If Breaks(2) >= Columns Then
						QCSelections(1) = ColumnLabels(Columns)
						HeightKind.FirstSectionTitle = 1
						Call ReportPrinter.WritePictureSection(1, StringTable.GetString(844846) & Name, 131, 132, 7, QCSelections, LimitCount, Headers, _rulers, Sections, HeightKind)
					End If
				End If
			End If
		Next Columns

		' Slots are reserved after all sections for this pass have been written.
		Call ReportPrinter.ReserveSectionSlots(Quota, LimitCount, Sections, Headers)

	End Sub

End Class
End Namespace
