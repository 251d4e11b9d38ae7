' Builds the line plots for a Weibull report and sets up the report's picture section.
' BuildLinePlots picks label offsets for the chart state and fills two lines for each group from
' the data set and the class's stored tables: a CDF or percent line, and a survival line. It then
' adds group labels and axis and title text, and passes both lines to PlotWriter.DrawLinePlot.
' ConfigureRulers writes the picture section only when there are events.
Namespace Reporting
Partial Friend NotInheritable Class WeibullReportBuilder

	Private Sub BuildLinePlots(ByVal pw As PlotWriter.ChartState)
		' With no rows, the offsets and line structures are left untouched.
		If _dataSet.RowCount < 1 Then
			Exit Sub
		End If

		'Grab some variables
		Dim GC As Integer     'The current grouping
		Dim Subst As ScatterPlots.LabelSubstitutesType
		Dim LP(2) As ScatterPlots.LinePlotLineDataType 'Holder of reports, 0 unused, 1 CDF, 2 SF
		Dim Plot As Integer    'Loop variable thru plot count

		'Initialize index variable
		Select Case pw
			' The offsets stay in fields and are passed to DrawLinePlot below; a chart state not
			' listed here keeps their earlier values.
			Case PlotWriter.ChartState.Difference
				_labelOffsetA = 134
				_labelOffsetB = 135
			Case PlotWriter.ChartState.Breslow
				_labelOffsetA = 138
				_labelOffsetB = 139
			Case PlotWriter.ChartState.Percent
				_labelOffsetA = 74
				_labelOffsetB = 75
		End Select

		'Size up the 2 line plot parms structures
		For Plot = 1 To 2
			LP(Plot).NumGroups = _dataSet.GroupCount
			' Groups are used from index 1 like LP, so ReDim to GroupCount gives GroupCount+1
			' slots; with 3 groups, slots 1 to 3 are filled and 0 stays empty.
			ReDim LP(Plot).Groups(_dataSet.GroupCount)
		Next Plot

		For GC = 1 To _dataSet.GroupCount
			' Each state fills LP(1) and LP(2) the same way and differs only in the tables
			' supplied.
			Select Case pw
				Case PlotWriter.ChartState.Difference
					ColumnIndexer.FillCdfLine(pw, GC, _dataSet, _weibullRows, LP(1).Groups(GC))
					ColumnIndexer.FillSurvivalLine(pw, GC, _linePlotParms.NumSurvivors, _
					 _dataSet, _survivalCurveTable, LP(2).Groups(GC))
				Case PlotWriter.ChartState.Breslow
					ColumnIndexer.FillCdfLine(pw, GC, _dataSet, _weibullRows, LP(1).Groups(GC))
					ColumnIndexer.FillSurvivalLine(pw, GC, _linePlotParms.NumSurvivors, _
					 _dataSet, _lowerBoundTable, LP(2).Groups(GC))
				Case PlotWriter.ChartState.Percent
					ColumnIndexer.FillPercentLine(GC, _linePlotParms.NumSurvivors, _
					 _dataSet, _tableA, _covarianceMatrix, _confidenceMatrix, LP(1).Groups(GC))
					ColumnIndexer.FillSurvivalLine(pw, GC, _linePlotParms.NumSurvivors, _
					 _dataSet, _survivorsByGroupB, LP(2).Groups(GC))
			End Select

			LP(1).Groups(GC).Label = _groupLabels(GC)
			LP(2).Groups(GC).Label = _groupLabels(GC)


		Next GC

		Select Case pw
			Case PlotWriter.ChartState.Difference
				Subst.Y = _distTitleMain.Label
			Case PlotWriter.ChartState.Breslow
				Subst.Y = _distTitleLeft.Label
			Case PlotWriter.ChartState.Percent
				Subst.Y = _distTitleBottom.Label
		End Select
		Subst.D = WeibullCalculations.GetDistributionName(_dataSet.DistributionIndex)
		Subst.Distribution = Subst.D

		' The title is built as distribution name, fixed text, Y label, then closing text.
		Subst.T = Subst.D & StringTable.GetString(50054) & Subst.Y & StringTable.GetString(223644)
		Subst.X = _unitNames(1)
		Subst.G = _unitNames(_dataSet.GroupVariableIndex)

		' Each nonzero flag draws the same plot once, so with both set it is drawn twice.
		If _outputFlags <> 0 Then
			PlotWriter.DrawLinePlot(pw, _dataSet.RowCount, LP, Subst, _labelOffsetA, _labelOffsetB, _
			 _eventCount, _covariateNames, _plotSpecs, _panelForm)
		End If

		If _sectionIndex <> 0 Then
			PlotWriter.DrawLinePlot(pw, _dataSet.RowCount, LP, Subst, _labelOffsetA, _labelOffsetB, _
			 _eventCount, _covariateNames, _plotSpecs, _panelForm)
		End If
	End Sub

	Private Sub ConfigureRulers()
		If _eventCount > 0 Then
			If _dataSet.AxisScale = 0 Then
				' The size flag depends only on the axis scale and is set before the section is
				' written.
				_heSection.PictureSizeFlag = 12
			Else
				_heSection.PictureSizeFlag = 0
			End If

			_heSection.FirstSectionTitle = 1


			ReportPrinter.WritePictureSection(_eventCount, _labels(36), 36, 84, 3, _covariateNames, _sectionCount, _
			 _labels, _rulers, _sectionList, _heSection)
		End If
	End Sub

End Class
End Namespace
