' Writes the control-chart section of the report for the current Phase as three titled tables. The
' first holds the phase's centre values and the constants chosen by Cycles. The second holds the
' x-bar limits beside range or standard-deviation limits. The third holds zone values. Before any
' output, Lower and Upper are taken from the rbar or sbar arrays according to RangeChart, and they
' are printed later in the limits table. Each section title is followed by an AddSectionEntry call
' that records it in Sections against ZoneCount.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder2

#Region "QCX Chart Section"
	Private Sub WriteControlChart()
		' RangeChart = 0 selects the range-chart limits and note text; any other value selects the
		' standard-deviation limits. Both are indexed by Phase, so Phase must be a valid index
		' into these arrays.
		If _chartParams.RangeChart = 0 Then
			Notes = StringTable.GetString(373436)
			Lower = _chartParams.rbarLow(Phase)
			Upper = _chartParams.rbarUp(Phase)
		Else
			Notes = StringTable.GetString(352839)
			Lower = _chartParams.sbarLow(Phase)
			Upper = _chartParams.sbarUp(Phase)
		End If

		' Boost lower limit if less than 0.
		If Lower < 0.0# Then
			Lower = 0.0#
		End If

		' Fixes the output width before the title block and tab stops are applied.
		ReportSettings.PageLayout.OutputWidth = 25

		NoteWriter.AppendText(_panel.RichTextBox_Notes, Categories(20))

		HeadingInfo.TitleRuler = _rulers(6)
		ReportPrinter.WriteTitleBlock(HeadingInfo)
		ReportPrinter.ApplyTabStops(_rulers(1), HeadingInfo)

		' Returns control to the progress reporter once the title block is drawn, before the long
		' run of table rows begins.
		ProgressReporter.DoEvents()

		ReportPrinter.ApplyFormatting(HeadingInfo, 1, 1)

		HeadingInfo.FirstSectionTitle = 1

		' Draw section Title
		ReportPrinter.WriteSection(StringTable.GetString(1083066) & _
		 Label, StringTable.GetString(1083066) & _
		  Label, 0, HeadingInfo)

		' The first two sections pass 124 and 20, while the zone section passes 125 and 25.
		ReportPrinter.AddSectionEntry(124, 20, ZoneCount, Sections)

		ReportPrinter.ApplyTabStops(_rulers(2), HeadingInfo)

		ReportPrinter.ApplyFormatting(HeadingInfo, 0, 0)

		' Every numeric cell passes IterationCount after its value, while text cells pass 0 in
		' that position.
		ReportPrinter.WriteCells(StringTable.GetString(1083105), 0, _
		 Ranks(Phase), IterationCount, _
		  HeadingInfo)

		ReportPrinter.WriteBlankLine(HeadingInfo)

		ReportPrinter.ApplyTabStops(_rulers(10), HeadingInfo)

		ReportPrinter.ApplyFormatting(HeadingInfo, 1, 1)
		ReportPrinter.WriteCells(StringTable.GetString(1083150), 0, StringTable.GetString(811864), 0, _
		 HeadingInfo)

		ReportPrinter.ApplyFormatting(HeadingInfo, 0, 0)
		ReportPrinter.WriteCells(StringTable.GetString(920928), 0, GridK(Phase, 1), IterationCount, HeadingInfo)

		' Draw value if fixed mean is specified
		If _chartParams.FixedMeanInt = 1 Then
			ReportPrinter.WriteCells(StringTable.GetString(920975), 0, GridK(Phase, 0), IterationCount, HeadingInfo)
		End If

		' Cycles picks which grid constants follow. With 0, _columnIndex = 2 prints GridA(Phase,1)
		' and otherwise GridD(Phase,3). With 1, the chart type picks GridA(Phase,1) or
		' GridD(Phase,1). Any other value prints GridG(Phase,0) and then GridA or GridD at column
		' 0.
		Select Case Cycles
			Case 0
				If _columnIndex = 2 Then
					ReportPrinter.WriteCells(StringTable.GetString(988174), 0, GridA(Phase, 1), IterationCount, HeadingInfo)
				Else
					ReportPrinter.WriteCells(StringTable.GetString(988185), 0, GridD(Phase, 3), IterationCount, HeadingInfo)
				End If
			Case 1
				If _chartParams.RangeChart = 0 Then
					ReportPrinter.WriteCells(StringTable.GetString(988174), 0, GridA(Phase, 1), IterationCount, HeadingInfo)
				Else
					ReportPrinter.WriteCells(StringTable.GetString(1083173), 0, GridD(Phase, 1), IterationCount, HeadingInfo)
				End If
			Case Else
				ReportPrinter.WriteCells(StringTable.GetString(1083220), 0, GridG(Phase, 0), IterationCount, HeadingInfo)
				If _chartParams.RangeChart = 0 Then
					ReportPrinter.WriteCells(StringTable.GetString(1083279), 0, GridA(Phase, 0), IterationCount, HeadingInfo)
				Else
					ReportPrinter.WriteCells(StringTable.GetString(1083318), 0, GridD(Phase, 0), IterationCount, HeadingInfo)
				End If
		End Select

		ReportPrinter.WriteBlankLine(HeadingInfo)

		ReportPrinter.ApplyFormatting(HeadingInfo, 1, 1)

		HeadingInfo.FirstSectionTitle = 1

		' Draw section Title
		ReportPrinter.WriteSection(StringTable.GetString(1083357) & _
		 Label, StringTable.GetString(1083357) & _
			 Label, 0, HeadingInfo)

		ReportPrinter.AddSectionEntry(124, 20, ZoneCount, Sections)

		ReportPrinter.ApplyTabStops(_rulers(9), HeadingInfo)

		ReportPrinter.ApplyFormatting(HeadingInfo, 0, 0)
		ReportPrinter.ApplyFormatting(HeadingInfo, 1, 1)
		ReportPrinter.WriteBlankLine(HeadingInfo)
		HeadingInfo.Underline = -1
		ReportPrinter.WriteCells("", 0, StringTable.GetString(1083416), 0, HeadingInfo)
		ReportPrinter.WriteCells(StringTable.GetString(1083467), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, HeadingInfo)

		ReportPrinter.ApplyFormatting(HeadingInfo, 0, 0)
		' x-bar limits come first, then the Lower and Upper chosen at the start, which means a
		' negative lower limit appears here as 0.
		ReportPrinter.WriteCells(StringTable.GetString(374329), 0, _chartParams.xbarLow(Phase), IterationCount, _
		  _chartParams.xbarUp(Phase), IterationCount, HeadingInfo)

		ReportPrinter.WriteCells(StringTable.GetString(1083041), 0, Lower, IterationCount, Upper, IterationCount, HeadingInfo)
		ReportPrinter.WriteBlankLine(HeadingInfo)

		ProgressReporter.DoEvents()

		ReportPrinter.ApplyTabStops(_rulers(11), HeadingInfo)

		ReportPrinter.ApplyFormatting(HeadingInfo, 1, 1)

		HeadingInfo.FirstSectionTitle = 1

		ReportPrinter.WriteSection(StringTable.GetString(921032) & Label, StringTable.GetString(921032) & Label, 0, HeadingInfo)

		ReportPrinter.AddSectionEntry(125, 25, ZoneCount, Sections)
		ReportPrinter.WriteBlankLine(HeadingInfo)

		HeadingInfo.Underline = -1

		ReportPrinter.WriteCells(StringTable.GetString(11508), 0, StringTable.GetString(844446), 0, StringTable.GetString(844446), 0, HeadingInfo)
		ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(340963), 0, StringTable.GetString(843224), 0, HeadingInfo)

		ReportPrinter.ApplyFormatting(HeadingInfo, 0, 0)

		' A _columnIndex of 2 adds a suffix to the first zone-row label. FilePath is then reset
		' for _columnIndex = 3 and is reused only in the Cycles 2 or 3 block below.
		If _columnIndex = 2 Then
			FilePath = StringTable.GetString(193246)
		Else
			FilePath = ""
		End If

		ReportPrinter.WriteCells(StringTable.GetString(1083488) & FilePath, 0, _
		   GridA(Phase, 2), IterationCount, _
				 GridG(Phase, 2), IterationCount, HeadingInfo)

		If _columnIndex = 3 Then
			FilePath = StringTable.GetString(193246)
		Else
			FilePath = ""
		End If

		ReportPrinter.WriteBlankLine(HeadingInfo)

		' For Cycles 2 or 3 only, an extra header pair and a row of GridG(Phase,0) and
		' GridA(Phase,0) are printed, with the header carrying the suffix set for _columnIndex =
		' 3.
		If Cycles = 2 Or Cycles = 3 Then
			ReportPrinter.ApplyFormatting(HeadingInfo, 1, 1)
			ReportPrinter.WriteCells(StringTable.GetString(923765), 0, StringTable.GetString(921551), 0, HeadingInfo)
			ReportPrinter.WriteCells(StringTable.GetString(1083531), 0, StringTable.GetString(988174) & FilePath, 0, HeadingInfo)
			ReportPrinter.ApplyFormatting(HeadingInfo, 0, 0)
			ReportPrinter.WriteCells(GridG(Phase, 0), IterationCount, GridA(Phase, 0), IterationCount, HeadingInfo)
			ReportPrinter.WriteBlankLine(HeadingInfo)
		End If
		' This closing row and the two blank lines are written for every Cycles value.
		ReportPrinter.WriteCells(StringTable.GetString(921247), 0, HeadingInfo)
		ReportPrinter.WriteBlankLine(HeadingInfo)

		ReportPrinter.WriteBlankLine(HeadingInfo)

	End Sub
#End Region

End Class
End Namespace
