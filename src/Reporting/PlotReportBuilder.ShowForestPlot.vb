' Builds a forest plot for the current column (_columnIndex) of the section rows and hands it to
' StartForestPlot. When the layout mode is 1 or more, _forestRows and _groupLabels are rebuilt in
' one of two ways. Either every row goes into two fixed groups split at _dataSet.Mode, or rows are
' grouped by their Code per channel and a summary row is added at the end. The rows are then
' copied into the fData labels, the XY points and the error keys, and scatter-plot parameters are
' set. A new metafile name is recorded, and the plot definition string may be edited in a dialog
' before plotting.
Namespace Reporting
Partial Friend NotInheritable Class PlotReportBuilder


	Private Sub ShowForestPlot()
		ConfigurePlotLayout()
		Dim fData As ForestPlot.ForestDataStructure
		Dim plotIn As ForestPlot.ForestPlotInStructure
		Dim errorKey As Integer()
		Dim spInParms As ScatterPlots.SpInParmsType
		Dim randomValues As Double()
		Dim rowIndex As Integer
		Dim groupIndex As Integer
		Dim nameIndex As Integer
		Dim altNameIndex As Integer
		Dim pointIndex As Integer
		Dim layoutMode As Integer = _layoutMode

		' Each layout mode (1 to 4, cells 9, 10, 14, 15) rebuilds the rows.
		If layoutMode >= 1 Then
			' Unsorted case: _dataSet.Start becomes _dataSet.Order, and rows up to _dataSet.Mode
			' go to group 1 while later rows go to group 2.
			If Not _isSortedByGroup Then
				_dataSet.Start = _dataSet.Order
				ReDim _forestRows(_dataSet.Start)
				ReDim _groupLabels(_forestBuilder.NumGroups)
				_groupLabels(1) = StringTable.GetString(802525)
				_groupLabels(2) = StringTable.GetString(622460)
				For _groupRow = 1 To _dataSet.Start
					With _forestRows(_groupRow)
						If _groupRow <= _dataSet.Mode Then
							.Probe = 1
						Else
							.Probe = 2
						End If
						.Sequence = _sectionRows(_groupRow).Sequence
						' Tolerance counts down from the top, so row 1 gets Start and the last row
						' gets 1; for example, with Start = 5, row 2 gets 4.
						.Tolerance = _dataSet.Start - _groupRow + 1
						.High = _sectionRows(_groupRow).UpperLimits(_columnIndex).Value
						.Mean = _sectionRows(_groupRow).UpperLimits(_columnIndex).Lower
						.Low = _sectionRows(_groupRow).UpperLimits(_columnIndex).Upper
						.Deviation = _sectionRows(_groupRow).Deviation
						.Quality = 1
					End With
				Next
				_forestBuilder.NumRows = _dataSet.Start
			Else
				' Sorted case: one row for each of the first Mode section rows, plus one summary
				' row. This count holds only if each of those rows has a Code between 1 and
				' Channels.
				_dataSet.Start = _dataSet.Mode + 1
				ReDim _forestRows(_dataSet.Start)
				ReDim _groupLabels(_forestBuilder.NumGroups)
				_groupLabels(_forestBuilder.NumGroups) = StringTable.GetString(622460)
				_groupSectionRow = 0
				' Channels form the outer loop, so rows are ordered by Code and keep their
				' original order within a code; for example, codes 2,1,2 place row 2 first, then
				' rows 1 and 3, with the summary in slot 4.
				For _sectionIndex = 1 To _dataSet.Channels
					For _groupRow = 1 To _dataSet.Mode
						If _sectionRows(_groupRow).Code = _sectionIndex Then
							_groupSectionRow = _groupSectionRow + 1
							With _forestRows(_groupSectionRow)
								.Probe = _sectionIndex
								' The group label comes from the section row's Probe; when several
								' rows share a code, the last one wins.
								_groupLabels(.Probe) = _sectionRows(_groupRow).Probe
								.Sequence = _sectionRows(_groupRow).Sequence
								.Tolerance = _dataSet.Start - _groupSectionRow + 1
								.High = _sectionRows(_groupRow).UpperLimits(_columnIndex).Value
								.Mean = _sectionRows(_groupRow).UpperLimits(_columnIndex).Lower
								.Low = _sectionRows(_groupRow).UpperLimits(_columnIndex).Upper
								.Deviation = _sectionRows(_groupRow).Deviation
								.Quality = _sectionIndex + 1
							End With
						End If
					Next
				Next
				' The summary row always takes the slot after the grouped rows and is given its
				' own group number, Channels + 1.
				_groupSectionRow = _groupSectionRow + 1
				With _forestRows(_groupSectionRow)
					.Probe = _dataSet.Channels + 1
					.Sequence = StringTable.GetString(553682)
					.Tolerance = _dataSet.Start - _groupSectionRow + 1
					' Summary values are read beyond the grouped rows, at Mode + Channels + 1; for
					' example, Mode = 3 and Channels = 2 read section row 6.
					.High = _sectionRows(_dataSet.Mode + _dataSet.Channels + 1).UpperLimits(_columnIndex).Value
					.Mean = _sectionRows(_dataSet.Mode + _dataSet.Channels + 1).UpperLimits(_columnIndex).Lower
					.Low = _sectionRows(_dataSet.Mode + _dataSet.Channels + 1).UpperLimits(_columnIndex).Upper
					.Deviation = _sectionRows(_dataSet.Mode + _dataSet.Channels + 1).Deviation
					.Quality = 1
				End With
				_forestBuilder.NumRows = _dataSet.Start
			End If
		End If

		' All arrays here are 1-based, with one slot per row, and index 0 is left unused.
		ReDim errorKey(_dataSet.Start)
		plotIn.SPL.NumRows = _dataSet.Start
		spInParms.NumRows = _dataSet.Start
		fData.NumRows = _dataSet.Start
		ReDim fData.RowNo(fData.NumRows)
		ReDim fData.RowInd(fData.NumRows)
		ReDim fData.RowLabIn(fData.NumRows)
		ReDim fData.RowLabOut(fData.NumRows)
		ReDim fData.F(fData.NumRows)
		ReDim randomValues(fData.NumRows)
		For rowIndex = 1 To fData.NumRows
			fData.RowNo(rowIndex) = rowIndex
			fData.RowLabIn(rowIndex) = StringTable.GetString(148305) & CStr(rowIndex)
			randomValues(rowIndex) = CDbl(AxisUtil.RandomValue(0.0, 1.0, False))
		Next

		ReDim plotIn.XYData(plotIn.SPL.NumRows)
		ReDim plotIn.SPL.GroupName(_dataSet.Channels)
		For groupIndex = 1 To _dataSet.Channels
			plotIn.SPL.GroupName(groupIndex) = _groupLabels(groupIndex)
		Next
		ReDim plotIn.SPL.Grp1Name(_dataSet.Channels + 1)
		' Both branches give Grp1Name the same prefixed-number pattern and finish with the same
		' extra name at index Channels + 1.
		If plotIn.SPL.NumGrp2s = 1 Then
			For nameIndex = 1 To _dataSet.Channels
				plotIn.SPL.Grp1Name(nameIndex) = StringTable.GetString(1127261) & nameIndex.ToString()
			Next
			plotIn.SPL.Grp1Name(_dataSet.Channels + 1) = StringTable.GetString(180489)
		Else
			For altNameIndex = 1 To _dataSet.Channels
				plotIn.SPL.Grp1Name(altNameIndex) = StringTable.GetString(60665) & altNameIndex.ToString()
			Next
			plotIn.SPL.Grp1Name(_dataSet.Channels + 1) = StringTable.GetString(180489)
		End If

		' Any forest subtype not listed here falls through to the default Y label.
		Select Case _forestSubType
			Case FENBEFEN.Enums._ForestSubType.Means
				spInParms.Labels.Y = StringTable.GetString(8916)
			Case FENBEFEN.Enums._ForestSubType.HazardRatios
				spInParms.Labels.Y = StringTable.GetString(1127272)
			Case FENBEFEN.Enums._ForestSubType.PropsOR
				spInParms.Labels.Y = StringTable.GetString(237591)
			Case FENBEFEN.Enums._ForestSubType.PropsRD
				spInParms.Labels.Y = StringTable.GetString(1124498)
			Case Else
				spInParms.Labels.Y = StringTable.GetString(1124477)
		End Select
		spInParms.Labels.G = StringTable.GetString(111410)
		spInParms.Labels.X = StringTable.GetString(1127261)

		ReDim plotIn.XYData(plotIn.SPL.NumRows)
		ReDim errorKey(plotIn.SPL.NumRows)
		' Every row except the last becomes a point at X = 1, where Z is the span from High to
		' Low; for example, High 0.8 and Low 1.2 give Z = 0.4.
		For pointIndex = 1 To _dataSet.Start - 1
			With plotIn.XYData(pointIndex)
				.Grp1 = _forestRows(pointIndex).Probe
				.Grp2 = 1
				.Group = pointIndex
				.Y = _forestRows(pointIndex).High
				.X = 1
				.Z = _forestRows(pointIndex).Low - _forestRows(pointIndex).High
				.YLow = _forestRows(pointIndex).Mean
				.YHigh = _forestRows(pointIndex).Low
				.Text = _forestRows(pointIndex).Sequence
			End With
			' CInt rounds Deviation to the nearest integer (ties to even) to form the error key
			' for the point.
			errorKey(pointIndex) = CInt(_forestRows(pointIndex).Deviation)
		Next
		' The last row is placed in group Channels + 1 at X = Start and, unlike the other points,
		' carries no text.
		With plotIn.XYData(_dataSet.Start)
			.Grp1 = _dataSet.Channels + 1
			.Grp2 = 1
			.Group = _dataSet.Start
			.Y = _forestRows(_dataSet.Start).High
			.X = _dataSet.Start
			.Z = _forestRows(_dataSet.Start).Low - _forestRows(_dataSet.Start).High
			.YLow = _forestRows(_dataSet.Start).Mean
			.YHigh = _forestRows(_dataSet.Start).Low
		End With
		errorKey(_dataSet.Start) = CInt(_forestRows(_dataSet.Start).Deviation)

		' At least one Grp1 group is used even when NumGroups is 0.
		spInParms.NumGrp1s = MathHelper.Max(_forestBuilder.NumGroups, 1)
		spInParms.NumGrp2s = MathHelper.Max(1, 1)
		spInParms.NumGroups = spInParms.NumGrp1s

		' Group names are read from _groupLabels, which is sized to NumGroups only when the layout
		' branch above has run.
		ReDim spInParms.GroupName(spInParms.NumGroups)
		For _svRowIndex = 1 To spInParms.NumGroups
			spInParms.GroupName(_svRowIndex) = _groupLabels(_svRowIndex)
		Next

		ReDim spInParms.Grp1Name(spInParms.NumGroups)
		For _svRowIndex = 1 To spInParms.NumGroups
			spInParms.Grp1Name(_svRowIndex) = _groupLabels(_svRowIndex)
		Next

		ReDim spInParms.Grp2Name(1)
		spInParms.Grp2Name(1) = StringTable.GetString(1127297)

		' The count is raised first, so ReDim Preserve keeps the earlier names and adds a slot for
		' the new one.
		_metaFileCount = _metaFileCount + 1
		ReDim Preserve _metaFileNames(_metaFileCount)
		_metaFileNames(_metaFileCount) = FileHelper.BuildFileName(StringTable.GetString(1127304), StringTable.GetString(566434))
		spInParms.MetaFileName = _metaFileNames(_metaFileCount)
		spInParms.EditInteractive = CInt(_plotDefinitions(_forestOutputIndex).Values(0))
		spInParms.Formtype = FENBEFEN.Enums._FormType.ForestPlotFrm

		Dim plotForm As FENBEFEN.ForestPlotFrm
		' The dialog appears only when EditInteractive is nonzero and the report is not in batch
		' mode.
		If Not (spInParms.EditInteractive = 0) And Not ReportSettings.IsBatchMode Then
			AppContext.ActiveDocument.GetForestPlotForm().Plot.PlotSubType = _forestSubType
			plotForm = AppContext.ActiveDocument.GetForestPlotForm()
			' The form receives clones of the parameters, points, fData and error keys rather than
			' the local variables themselves.
			plotForm.InParms.SPL = CType(spInParms.Clone(), ScatterPlots.SpInParmsType)
			plotForm.InParms.SPL.GraphicsInitType = 2
			plotForm.InParms.InString = CStr(_plotDefinitions(_selectedIndex).Values(0))
			plotForm.InParms.XYData = CType(plotIn.XYData.Clone(), ForestPlot.ForestPlotArrayType())
			AppContext.ActiveDocument.GetForestPlotForm().FData = CType(fData.Clone(), ForestPlot.ForestDataStructure)
			AppContext.ActiveDocument.GetForestPlotForm().ErrorKey = CType(errorKey.Clone(), Integer())
			AppContext.ActiveDocument.GetForestPlotForm().ShowDialog()
			' The edited definition string is saved only when the dialog was not cancelled, so the
			' StartForestPlot call below uses it.
			If Not AppContext.ActiveDocument.GetForestPlotForm().OutPutCancelled Then
				_plotDefinitions(_selectedIndex).Values(0) = plotForm.InParms.InString
			End If
			AppContext.ActiveDocument.GetForestPlotForm().Dispose()
		End If

		' Runs in every case, with or without the dialog, using the current definition string of
		' the selected plot.
		StartForestPlot(_forestSubType, spInParms, plotIn.XYData, _plotDefinitions(_selectedIndex).Values(0), fData, errorKey)
	End Sub

End Class
End Namespace
