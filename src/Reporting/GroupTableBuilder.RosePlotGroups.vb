' Draws one rose plot per group. For each group, that group's rows are copied into RoseValues and
' relabelled as group 1, and their Degree values fill plotData. Labels and the group name go into
' parms, and each pass adds one metafile name to Labels. When interactive editing is on, a dialog
' can first change the annotation string. RunRosePlot then hands copies of the parameters and data
' to RosePlotRenderer.
Namespace Reporting
Friend NotInheritable Partial Class GroupTableBuilder

	Dim CachedValue As Object
	Dim Tag As Object
	''' <summary>
	''' Creates the worker here and passes it to PlotRose; nothing in this method starts it or waits
	''' for it.
	''' </summary>
	Public Sub RunRosePlot(ByRef parms As ScatterPlots.SpInParmsType, ByRef xyData() As ScatterPlots.PlotArrayType, ByRef inString As String)

		Dim rosePlotIn As ScatterPlots.RosePlotInType
		Dim worker As System.ComponentModel.BackgroundWorker

		Dim rosePlot As ScatterPlots.RosePlotType
		rosePlotIn.SPL = CType(parms.Clone(), ScatterPlots.SpInParmsType)
		rosePlotIn.XYData = xyData.Clone
		rosePlotIn.InString = inString
		' rosePlot's fixed parameters come from the same annotation string stored in
		' rosePlotIn.InString.
		rosePlot.LoadParms(inString)       'static parms 

		worker = New System.ComponentModel.BackgroundWorker()

		RosePlotRenderer.PlotRose(rosePlotIn, rosePlot, worker)

	End Sub
	Private Sub BuildRoseGroups()

		Dim plotForm As FENBEFEN.RosePlotFrm
		Dim parms As ScatterPlots.SpInParmsType
		Dim plotData() As ScatterPlots.PlotArrayType

		EndColumn = 10
		' With zero or one group nothing is plotted, though EndColumn is still set first.
		If _options.NumGroups <= 1 Then Exit Sub

		LabelSubstitutes.T = StringTable.GetString(939726)
		If _options.NumGroups > 1 Then
			LabelSubstitutes.T2 = StringTable.GetString(939825)
		Else
			LabelSubstitutes.T2 = ("")
		End If
		LabelSubstitutes.X = (TextBlock.VariableLabel)
		LabelSubstitutes.XVar = (TextBlock.VariableLabel)
		LabelSubstitutes.Y = (TextBlock.VariableLabel)
		LabelSubstitutes.YVar = (TextBlock.VariableLabel)
		LabelSubstitutes.S = (TextBlock.SecondaryLabel)
		LabelSubstitutes.G = (TextBlock.GroupLabel)
		NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(939854))

		' RoseInfo is cloned again from _options on every pass, so the per-group N, NumRows and
		' NumGroups below do not carry over to the next group.
		For PageNumber = 1 To _options.NumGroups
			RoseInfo = _options.Clone
			If GroupRows(PageNumber).Count > 0 Then

				RoseInfo.N = GroupRows(PageNumber).Count
				RoseInfo.NumRows = GroupRows(PageNumber).Count
				RoseInfo.NumGroups = 1


				' Indices run from 1, and slot 0 is unused. For example, if group 2 holds 3 of 10
				' rows, scanning all 10 fills RoseValues(1..3) with those rows, each set to group
				' 1.
				ReDim RoseValues(RoseInfo.N)
				LineCount = 0
				For RowHeight = 1 To _options.N
					If RoseSeries(RowHeight).Group = PageNumber Then
						LineCount = LineCount + 1
						RoseValues(LineCount) = CType(RoseSeries(RowHeight).Clone(), PoissonModels.RoseDataType)
						RoseValues(LineCount).Group = 1
					End If
				Next
				ScatterPlots(1).PD.NumGroups = 1
				If RoseInfo.N > 0 Then
					parms.Labels = CType(LabelSubstitutes.Clone(), ScatterPlots.LabelSubstitutesType)

					parms.NumGroups = RoseInfo.NumGroups
					parms.NumRows = RoseInfo.N
					ReDim parms.GroupName(1)

					If _options.GroupVar > 0 Then _
					   TextBlock.GroupLabel = CellWriter.GetVariableName(Columns, 0, 0, ScatterPlots(1).PD.GroupVars(1))

					ProgressReporter.ResizeGroups(ScatterPlots(1).PD.NumGroups, ScatterPlots(1).PD.MaxGroupVars, ScatterPlots(1).PD.GroupVars, ScatterPlots(1).PD.NumGroupVars, _sections)
					LastRow = 0
					' Without a group variable, GroupName(1) stays as ReDim left it, and M gets
					' that value.
					If ScatterPlots(1).PD.GroupVars(1) > 0 Then
						Gap = _sections(PageNumber).VNum(1)
						Tag = CellWriter.ComputeLabel(_sections(PageNumber).LevelValues(1), ActiveFactors(1), Rows, 0, "", CachedValue)

						' Empty or null levels give a blank name, string levels keep the label as
						' computed, and other types are trimmed.
						Select Case VarType(_sections(PageNumber).LevelValues(1))
							Case VariantType.Empty, VariantType.Null
								parms.GroupName(1) = ("")
							Case VariantType.String
								parms.GroupName(1) = Tag
							Case Else
								parms.GroupName(1) = Trim(Tag)
						End Select
					End If
					parms.Labels.M = parms.GroupName(1)
					ReDim plotData(RoseInfo.N)
					For row As Integer = 1 To RoseInfo.N
						With plotData(row)
							.Group = RoseValues(row).Group
							.Y = RoseValues(row).Degree
						End With
					Next
					' Each plotted group appends one metafile name, growing Labels by one while
					' keeping earlier entries.
					Spacing = Spacing + 1
					ReDim Preserve Labels(Spacing)

					Labels(Spacing) = FileHelper.BuildFileName(StringTable.GetString(377362), StringTable.GetString(566434))

					parms.MetaFileName = Labels(Spacing) ' only supply part one on plot call
					parms.EditInteractive = Annotations(DisplayMode).Values(0)
					parms.Formtype = FENBEFEN.Enums._FormType.RosePlotFrm
					' The dialog appears only when editing is enabled outside batch mode. If it is
					' not cancelled, its edited string replaces the annotation that RunRosePlot
					' receives below.
					If CBool(parms.EditInteractive) And Not ReportSettings.IsBatchMode Then
						plotForm = AppContext.ActiveDocument.GetRosePlotForm()  'populat the entry privpar structure
						plotForm.InParms.SPL = CType(parms.Clone(), ScatterPlots.SpInParmsType)
						plotForm.InParms.SPL.GraphicsInitType = 2
						plotForm.InParms.InString = Annotations(SortOrder).Values(0)
						plotForm.InParms.XYData = plotData.Clone
						plotForm.ShowDialog()
						If Not plotForm.Cancelled Then Annotations(SortOrder).Values(0) = plotForm.InParms.InString
						plotForm.Dispose()
					End If
					RunRosePlot(parms, plotData, Annotations(SortOrder).Values(0))

				End If
			End If
		Next

	End Sub

End Class
End Namespace
