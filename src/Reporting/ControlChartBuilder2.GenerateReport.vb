' Builds a control-chart report by appending note text and writing picture sections. When
' Precision is 2, it first prepares plot data and control lines as the chart flags request, then
' writes one combined chart section if Ordinals(1) is positive. It then loops over each phase,
' labelling it by its row range or stage number. Precision 1 writes the control chart for each
' phase, and Precision 2 writes a per-phase picture with its footer and exception rows. Section
' slots are reserved last.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder2

	Private Sub GenerateReport()

		ReportSettings.PageLayout.PageBreakFlag = 0
		Dim TempItem() As String

		Call NoteWriter.AppendText(_panel.RichTextBox_Notes, Categories(33))

		Call NoteWriter.AppendText(_panel.RichTextBox_Notes, Categories(46))
		If Precision = 2 Then

			If _chartParams.ShowXBARplot Then
				' Quota is set to 1 before each build step and again after them, so later steps
				' see 1 even when no build ran.
				Quota = 1
				Call BuildPlotData()
			End If

			If _chartParams.ShowRplot Then
				Quota = 1
				Call BuildControlLines()
			End If

			Quota = 1

			'Charts

			If Ordinals(1) > 0 Then

				Call NoteWriter.AppendText(_panel.RichTextBox_Notes, Categories(138))
				HeadingInfo.PictureSizeFlag = 1

				If _chartParams.InputType = 1 Then
					If _chartParams.CalcRows.RowKeepMethod = 0 Then
						' Caption follows the row range only when RowKeepMethod is nonzero.
						Suffix = StringTable.GetString(1082875) & _chartParams.ChartRows.First & StringTable.GetString(920361) & _chartParams.ChartRows.Last
					Else
						Suffix = StringTable.GetString(1082875) & _chartParams.ChartRows.First & StringTable.GetString(920361) & _chartParams.ChartRows.Last & Caption
					End If
				Else : Suffix = Caption
				End If

				HeadingInfo.FirstSectionTitle = 1
				Call ReportPrinter.WritePictureSection(Ordinals(1), Categories(129) & Suffix, 129, 130, 7, Headers, ZoneCount, Categories, _rulers, Sections, HeadingInfo)

			End If
		End If

		For Phase = 1 To Capacity

			If Precision = 1 Then
				If _chartParams.InputType = 1 Then
					If _chartParams.CalcRows.RowKeepMethod = 0 Then
						Label = StringTable.GetString(1082875) & _chartParams.CalcRows.rFirst(Phase) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(Phase)
					Else
						Label = StringTable.GetString(1082875) & _chartParams.CalcRows.rFirst(Phase) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(Phase) & Caption
					End If
				ElseIf _chartParams.StageType = 1 Then
					' Stage input tags the caption with the phase number, so phase 3 gives
					' Caption, the separator text, then 3.
					Label = Caption & StringTable.GetString(920774) & Phase
				Else : Label = Caption
				End If

				If Turn Then
					Call WriteControlChart()
				End If
			End If

			' Quota becomes 2 on every phase, including Precision 1 phases.
			Quota = 2
			If Precision = 2 Then
				If _chartParams.InputType = 1 Then
					If _chartParams.CalcRows.RowKeepMethod = 0 Then
						Label = StringTable.GetString(1082875) & _chartParams.CalcRows.rFirst(Phase) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(Phase)
					Else
						Label = StringTable.GetString(1082875) & _chartParams.CalcRows.rFirst(Phase) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(Phase) & Caption
					End If
				ElseIf _chartParams.StageType = 1 Then
					Label = Caption & StringTable.GetString(920774) & Phase
				Else : Label = Caption
				End If

				If Ordinals(2) > 0 Then

					Call NoteWriter.AppendText(_panel.RichTextBox_Notes, Categories(138))
					HeadingInfo.PictureSizeFlag = 1

					' Only index 1 is filled, with this phase's footer.
					ReDim TempItem(1)
					' With Ordinals(2) = 2 and Capacity = 4, only phases 1 and 2 get a picture.
					If (Ordinals(2) >= Phase) Then
						TempItem(1) = Footers(Phase)
						HeadingInfo.FirstSectionTitle = 1
						Call ReportPrinter.WritePictureSection(1, Categories(131) & Label, 131, 132, 7, TempItem, ZoneCount, Categories, _rulers, Sections, HeadingInfo)

					End If
				End If

				If Generation Then
					Call WriteExceptionRows()
				End If

			End If
		Next Phase

		' Runs after every phase so all written sections are counted.
		Call ReportPrinter.ReserveSectionSlots(LayerCount, ZoneCount, Sections, Categories)

	End Sub

End Class
End Namespace
