' Writes the per-group detail tables of a Deming regression report. One table lists each
' observation's X with its predicted Y, standard error and confidence limits; the other lists the
' same figures for each requested X prediction value. Each table method sets the output width and
' first-section title, writes a heading block, then writes one row per item. It repeats the
' heading whenever the current page passes the page limit, and ends with a footnote giving the t
' value and degrees of freedom. The shared RowValues array holds the formatted cells of one row at
' a time, starting at index 1.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Text
Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport

	''' <summary>
	''' Holds one row's cells from index 1 upward. Each table method re-dimensions it to 6 or 5
	''' slots, which discards any earlier contents.
	''' </summary>
	Private RowValues As Object()

	''' <summary>
	''' Writes a title block and three column-heading rows for a seven-column observations table
	''' using ruler 5. The seventh heading is filled only when the regression kind is Deming;
	''' otherwise it is left empty. The group label is added to the section title only when there is
	''' more than one grouping level.
	''' </summary>
	Private Sub WriteObservationsHeader(ByVal GrpNum As Integer)
		Document.TitleRuler = Rulers(1)
		ReportPrinter.WriteTitleBlock(Document)
		ReportPrinter.ApplyTabStops(Rulers(5), Document)
		ReportPrinter.ApplyFormatting(Document, 1, 1)
		ReportPrinter.WriteSectionHeader(StringTable.GetString(714341) & If(Regression.NumGroupingLevels > 1, StringTable.GetString(920663) & GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(GrpNum), False), ""), "", 0, Document)
		ReportPrinter.ApplyTabStops(Rulers(5), Document)
		ReportPrinter.ApplyFormatting(Document, 1, 0)
		ReportPrinter.WriteRow(StringTable.GetString(198178), 0, StringTable.GetString(50054), 0, StringTable.GetString(50054), 0, StringTable.GetString(1000221), 0, StringTable.GetString(1000221), 0, StringTable.GetString(340985), 0, "", 0, Document)
		ReportPrinter.WriteRow(StringTable.GetString(198178), 0, StringTable.GetString(50054), 0, StringTable.GetString(50054), 0, StringTable.GetString(1000766), 0, StringTable.GetString(1000785), 0, StringTable.GetString(644428), 0, "", 0, Document)
		ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(352848), 0, StringTable.GetString(352851), 0, StringTable.GetString(1000804), 0, StringTable.GetString(1000823), 0, StringTable.GetString(1000842), 0, If(Regression.Reg_Type = Global.Reporting.Regression.RegressionKind.Deming, StringTable.GetString(809229), ""), 0, Document)
		ReportPrinter.ApplyFormatting(Document, 0, 0)
	End Sub

	Private Sub WriteGroupDetails(ByVal GrpNum As Integer)
		Dim RowCnt As Integer
		With Regression.Group(GrpNum)
			' Groups with more rows than the maximum are skipped entirely, so nothing is written
			' for them, not even the heading.
			If .N > ReportSettings.MaxRows Then Exit Sub
			ReportSettings.PageLayout.OutputWidth = 10
			Document.FirstSectionTitle = 1
			WriteGroupSectionHeader(GrpNum)
			'Write Data Results
			ReDim RowValues(6)
			' Rows are numbered from 1 to N, so the group's data arrays are read from index 1. If
			' N is zero, only the heading and footnote are written.
			For RowCnt = 1 To .N
				' The check runs before each row. When the page counter has passed the page limit,
				' the heading is written again so the continued table has its column titles.
				If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
					WriteGroupSectionHeader(GrpNum)
				End If
				'write data
				RowValues(1) = .Row(RowCnt)
				RowValues(2) = ValueFormatter.FormatValue(.XData(RowCnt), DecimalFormat.Mean)
				RowValues(3) = ValueFormatter.FormatValue(.YPred_Data(RowCnt), DecimalFormat.Predicted)
				' The standard error uses the SD decimal format, while the prediction and both
				' limits use the Predicted format.
				RowValues(4) = ValueFormatter.FormatValue(.YPredSE_Data(RowCnt), DecimalFormat.SD)
				RowValues(5) = ValueFormatter.FormatValue(.YPredLCL_Data(RowCnt), DecimalFormat.Predicted)
				RowValues(6) = ValueFormatter.FormatValue(.YPredUCL_Data(RowCnt), DecimalFormat.Predicted)
				ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), 0, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, Document)
			Next RowCnt
			ReportPrinter.WriteBlankLine(Document)
			' The footnote combines the t value used for the intervals, a degrees-of-freedom
			' method text chosen by whether the Deming df type is Classic, and the group's df
			' value.
			ReportPrinter.WriteCells(StringTable.GetString(1000043) & ValueFormatter.FormatValue(.TValue_CI, DecimalFormat.TS) & StringTable.GetString(1000156) & If(Regression.Deming_DF_Type = Global.Reporting.Regression.DfKind.Classic, StringTable.GetString(999585), StringTable.GetString(999578)) & StringTable.GetString(567839) & .DF & StringTable.GetString(1000171), 0, Document)
			ReportPrinter.WriteBlankLine(Document)
			ReportPrinter.WriteBlankLine(Document)
		End With
	End Sub

	''' <summary>
	''' Writes the heading for the per-observation table. Ruler 6 tab stops are applied both before
	''' and after the section header. The formatting flags go from (1,1) for the section title to
	''' (1,0) for the column headings, and back to (0,0) before the data rows.
	''' </summary>
	Private Sub WriteGroupSectionHeader(ByVal GrpNum As Integer)
		Document.TitleRuler = Rulers(1)
		ReportPrinter.WriteTitleBlock(Document)
		'Print Titles
		ReportPrinter.ApplyTabStops(Rulers(6), Document)
		ReportPrinter.ApplyFormatting(Document, 1, 1)
		ReportPrinter.WriteSectionHeader(StringTable.GetString(714360) & If(Regression.NumGroupingLevels > 1, StringTable.GetString(920663) & GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(GrpNum), False), ""), "", 0, Document)
		ReportPrinter.ApplyTabStops(Rulers(6), Document)
		ReportPrinter.ApplyFormatting(Document, 1, 0)
		ReportPrinter.WriteRow(StringTable.GetString(198178), 0, StringTable.GetString(50054), 0, StringTable.GetString(340985), 0, StringTable.GetString(1000865), 0, StringTable.GetString(340985), 0, StringTable.GetString(340985), 0, Document)
		' The limit headings embed the confidence level as 100*(1-Alpha_CI), so an Alpha_CI of
		' 0.05 prints 95.
		ReportPrinter.WriteRow(StringTable.GetString(198178), 0, StringTable.GetString(50054), 0, StringTable.GetString(340985), 0, StringTable.GetString(914646), 0, StringTable.GetString(416322) & 100 * (1 - Regression.Alpha_CI) & StringTable.GetString(29085), 0, StringTable.GetString(416393) & 100 * (1 - Regression.Alpha_CI) & StringTable.GetString(29085), 0, Document)
		ReportPrinter.WriteRow(StringTable.GetString(198178), 0, StringTable.GetString(50054), 0, StringTable.GetString(644428), 0, StringTable.GetString(1000886), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, Document)
		ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(352848), 0, StringTable.GetString(1000842), 0, StringTable.GetString(1000907), 0, StringTable.GetString(1000928), 0, StringTable.GetString(1000928), 0, Document)
		ReportPrinter.ApplyFormatting(Document, 0, 0)
	End Sub

	Private Sub WriteXPredictionDetails(ByVal GrpNum As Integer)
		Dim RowCnt As Integer
		With Regression.Group(GrpNum)
			' This guard checks the count of X prediction values, which is shared by all groups,
			' rather than this group's N.
			If Regression.NumXPredVals > ReportSettings.MaxRows Then Exit Sub
			ReportSettings.PageLayout.OutputWidth = 10
			Document.FirstSectionTitle = 1
			WriteDemingSummary(GrpNum)
			'Write Data Results
			ReDim RowValues(5)
			' Each X value comes from the regression-wide XPredVals, while the prediction,
			' standard error and limits come from this group's arrays at the same index.
			For RowCnt = 1 To Regression.NumXPredVals
				If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
					WriteDemingSummary(GrpNum)
				End If
				'write data
				RowValues(1) = ValueFormatter.FormatValue(Regression.XPredVals(RowCnt), DecimalFormat.Mean)
				RowValues(2) = ValueFormatter.FormatValue(.YPred_X(RowCnt), DecimalFormat.Predicted)
				RowValues(3) = ValueFormatter.FormatValue(.YPredSE_X(RowCnt), DecimalFormat.SD)
				RowValues(4) = ValueFormatter.FormatValue(.YPredLCL_X(RowCnt), DecimalFormat.Predicted)
				RowValues(5) = ValueFormatter.FormatValue(.YPredUCL_X(RowCnt), DecimalFormat.Predicted)
				ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), 0, RowValues(4), 0, RowValues(5), 0, Document)
			Next RowCnt
			ReportPrinter.WriteBlankLine(Document)
			ReportPrinter.WriteCells(StringTable.GetString(1000043) & ValueFormatter.FormatValue(.TValue_CI, DecimalFormat.TS) & StringTable.GetString(1000156) & If(Regression.Deming_DF_Type = Global.Reporting.Regression.DfKind.Classic, StringTable.GetString(999585), StringTable.GetString(999578)) & StringTable.GetString(567839) & .DF & StringTable.GetString(1000171), 0, Document)
			ReportPrinter.WriteBlankLine(Document)
			ReportPrinter.WriteBlankLine(Document)
		End With
	End Sub

End Class
End Namespace
