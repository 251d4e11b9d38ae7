' Writes the notes header and the report sections for an Xbar chart run, with CutoffIndex choosing
' the mode. In mode 2, whole-range charts and a picture section come first. A per-section loop
' then builds a label for each section from row ranges, stage levels or the report title. Mode 1
' passes each section to BuildReport, and mode 2 writes a picture section and exception rows for
' it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder3

	Private Sub RenderReport()
		ReportSettings.PageLayout.PageBreakFlag = 0
		NoteWriter.AppendText(_panelForm.RichTextBox_Notes, LabelTexts(33))
		NoteWriter.AppendText(_panelForm.RichTextBox_Notes, LabelTexts(46))
		' Mode 2 output covering every chart row is written before the per-section loop.
		If (CutoffIndex = 2) Then
			If (_chartParams.ShowXBARplot <> 0) Then
				FirstStage = 1
				RenderChart()
			End If
			If (_chartParams.ShowRplot <> 0) Then
				FirstStage = 1
				DrawXbarChart()
			End If
			FirstStage = 1
			If (DisplayOrder(1) > 0) Then
				NoteWriter.AppendText(_panelForm.RichTextBox_Notes, LabelTexts(138))
				HeInfo.PictureSizeFlag = 1
				If (_chartParams.InputType = 1) Then
					If (_chartParams.CalcRows.RowKeepMethod = 0) Then
						' RString is followed by the first and last chart rows, so rows 1 and 40
						' give RString then "1-40"; a nonzero RowKeepMethod also appends
						' ReportTitle.
						SecondLabel = RString & _chartParams.ChartRows.First & "-" & _chartParams.ChartRows.Last
					Else
						SecondLabel = RString & _chartParams.ChartRows.First & "-" & _chartParams.ChartRows.Last & ReportTitle
					End If
				Else
					SecondLabel = ReportTitle
				End If
				HeInfo.FirstSectionTitle = 1
				ReportPrinter.WritePictureSection(DisplayOrder(1), LabelTexts(129) & SecondLabel, 129, 130, 7, FirstTexts, SectionCount, LabelTexts, _rulers, SectionList, HeInfo)
			End If
		End If

		' If SecondStage is below 1, this runs zero times and only the slot reservation follows.
		For FirstSection = 1 To SecondStage
			' Both mode branches build FirstLabel by the same rules, taking the row range of the
			' current section from CalcRows.
			If (CutoffIndex = 1) Then
				If (_chartParams.InputType = 1) Then
					If (_chartParams.CalcRows.RowKeepMethod = 0) Then
						FirstLabel = RString & _chartParams.CalcRows.rFirst(FirstSection) & "-" & _chartParams.CalcRows.RLast(FirstSection)
					Else
						FirstLabel = RString & _chartParams.CalcRows.rFirst(FirstSection) & "-" & _chartParams.CalcRows.RLast(FirstSection) & ReportTitle
					End If
				ElseIf (_chartParams.StageType = 1) Then
					FirstLabel = ReportTitle & CLevels & FirstSection
				Else
					FirstLabel = ReportTitle
				End If
				If (SecondSection <> 0) Then BuildReport()
			End If
			FirstStage = 2
			If (CutoffIndex = 2) Then
				If (_chartParams.InputType = 1) Then
					If (_chartParams.CalcRows.RowKeepMethod = 0) Then
						FirstLabel = RString & _chartParams.CalcRows.rFirst(FirstSection) & "-" & _chartParams.CalcRows.RLast(FirstSection)
					Else
						FirstLabel = RString & _chartParams.CalcRows.rFirst(FirstSection) & "-" & _chartParams.CalcRows.RLast(FirstSection) & ReportTitle
					End If
				ElseIf (_chartParams.StageType = 1) Then
					FirstLabel = ReportTitle & CLevels & FirstSection
				Else
					FirstLabel = ReportTitle
				End If
				If (DisplayOrder(2) > 0) Then
					NoteWriter.AppendText(_panelForm.RichTextBox_Notes, LabelTexts(138))
					HeInfo.PictureSizeFlag = 1
					Dim VarNames2(1) As String
					' Only the first DisplayOrder(2) sections get a picture, so with
					' DisplayOrder(2) = 3 and SecondStage = 5, sections 4 and 5 are skipped.
					If (DisplayOrder(2) >= FirstSection) Then
						VarNames2(1) = _rowTitles(FirstSection)
						HeInfo.FirstSectionTitle = 1
						ReportPrinter.WritePictureSection(1, LabelTexts(131) & FirstLabel, 131, 132, 7, VarNames2, SectionCount, LabelTexts, _rulers, SectionList, HeInfo)
					End If
				End If
				If (ThirdSection <> 0) Then WriteExceptionRows()
			End If
		Next FirstSection

		' Runs once, after every section has been written.
		ReportPrinter.ReserveSectionSlots(FirstDeltaCount, SectionCount, SectionList, LabelTexts)

	End Sub
End Class
End Namespace
