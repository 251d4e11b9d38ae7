' Draws one rose plot for each group of a grouped circular data set, provided there are at least
' two groups. For each group that has rows, the group's rows are copied into a buffer and
' relabelled as group 1. The code then builds plot parameters titled with the group's name and
' allocates a new metafile name. Outside batch mode, it can let the user edit the settings in the
' rose plot dialog before LaunchRosePlot renders the plot. Settings accepted in the dialog are
' written back into _inputLists, so later groups start from them.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Reporting
Namespace FENBEFEN
Partial Public NotInheritable Class CircularCorr
	
	''' <summary>
	''' Packs the parameters, data and settings string into the renderer's input, builds rose
	''' parameters from InString, and renders through PlotRose with a new BackgroundWorker.
	''' </summary>
	Private Sub LaunchRosePlot(ByRef SpInParms As ScatterPlots.SpInParmsType, ByRef PlotArray() As ScatterPlots.PlotArrayType, ByRef InString As String)
		Dim RoseIn As ScatterPlots.RosePlotInType
		Dim RosePlotParmsG As ScatterPlots.RosePlotType
		
		
		RoseIn.SPL = SpInParms.Clone
		RoseIn.XYData = PlotArray.Clone
		RoseIn.InString = InString
		RosePlotParmsG.Initialize(InString)
		Dim bw As New System.ComponentModel.BackgroundWorker

		RosePlotRenderer.PlotRose(RoseIn, RosePlotParmsG, bw)
	End Sub
	
	Private Sub ShowPerGroupRosePlots()
		Dim SpInParms As ScatterPlots.SpInParmsType
		
		_maxRowLimit = 10
		' Nothing is drawn unless there are at least two groups.
		If _roseSettings.NumGroups <= 1 Then
			Exit Sub
		End If
		
		_labelSettings.T = StringTable.GetString(939726)
		If _roseSettings.NumGroups > 1 Then
			_labelSettings.T2 = StringTable.GetString(939825)
		Else
			_labelSettings.T2 = ""
		End If
		
		_labelSettings.X = _plotSettings.XVarName
		_labelSettings.XVar = _plotSettings.XVarName
		_labelSettings.Y = _plotSettings.XVarName
		_labelSettings.YVar = _plotSettings.XVarName
		_labelSettings.S = _plotSettings.SheetName
		_labelSettings.G = _plotSettings.GroupVName
		
		Dim PloyMainY() As ScatterPlots.PlotArrayType
		Dim i As Integer
		
		With _panelForm
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(939854))
		End With
		
		' Each pass starts from a fresh clone of the overall settings, narrowed to a single group.
		For _rosePlotIndex = 1 To _roseSettings.NumGroups
			_currentRose = _roseSettings.Clone
			
			' Groups with a zero count are skipped entirely, so no metafile name is allocated for
			' them.
			If _groupStats(_rosePlotIndex).Count > 0 Then
				_currentRose.N = CInt(_groupStats(_rosePlotIndex).Count)
				_currentRose.NumRows = CInt(_groupStats(_rosePlotIndex).Count)
				_currentRose.NumGroups = 1
				' The arrays are 1-based, so ReDim(N) gives N+1 slots and slot 0 stays unused.
				ReDim _currentRoseRows(_currentRose.N)
				
				_groupRowCount = 0
				
				' This scans every row and compacts the matching ones. For example, if rows are
				' tagged 2,1,2 and the index is 2, rows 1 and 3 land in slots 1 and 2. The buffer
				' size comes from the group count, which must equal the number of rows carrying
				' this group.
				For _rowIndex = 1 To _roseSettings.N
					If _roseRows(_rowIndex).Group = _rosePlotIndex Then
						_groupRowCount = _groupRowCount + 1
						_currentRoseRows(_groupRowCount) = _roseRows(_rowIndex).Clone
						_currentRoseRows(_groupRowCount).Group = 1
					End If
				Next _rowIndex
				_scatterPlots(1).PD.NumGroups = 1
				If _currentRose.N > 0 Then
					SpInParms.Labels = _labelSettings.Clone
					SpInParms.NumGroups = _currentRose.NumGroups
					SpInParms.NumRows = _currentRose.N
					ReDim SpInParms.GroupName(1)
					
					If _roseSettings.GroupVar > 0 Then
						_plotSettings.GroupVName = CellWriter.GetVariableName(_groupVarIndex, 0, 0, _scatterPlots(1).PD.GroupVars(1))
					End If
					
					ProgressReporter.ResizeGroups(_scatterPlots(1).PD.NumGroups, _scatterPlots(1).PD.MaxGroupVars, _scatterPlots(1).PD.GroupVars, _scatterPlots(1).PD.NumGroupVars, _sectionInfos)
					_groupVarFlag = 0
					' The group name is set only when a grouping variable exists. It then becomes
					' the main title M.
					If _scatterPlots(1).PD.GroupVars(1) > 0 Then
						_noteRow = _sectionInfos(_rosePlotIndex).VNum(1)
						_groupNameValue = CellWriter.ComputeLabel(_sectionInfos(_rosePlotIndex).LevelValues(1), _factorList(1), _groupCounter, 0, "", _factorValue)
						' Null or empty values give a blank name, strings are kept unchanged, and
						' other values are trimmed after conversion.
						Select Case VarType(_sectionInfos(_rosePlotIndex).LevelValues(1))
							Case VariantType.Null, VariantType.Empty : SpInParms.GroupName(1) = ""
							Case VariantType.String : SpInParms.GroupName(1) = CStr(_groupNameValue)
							Case Else : SpInParms.GroupName(1) = Trim(CStr(_groupNameValue))
						End Select
					End If
					SpInParms.Labels.M = SpInParms.GroupName(1)
					ReDim PloyMainY(_currentRose.N)
					For i = 1 To _currentRose.N
						PloyMainY(i).Group = _currentRoseRows(i).Group
						PloyMainY(i).Y = _currentRoseRows(i).Degree
					Next i
					' _metaCount keeps counting across calls, and ReDim Preserve grows the
					' file-name list by one for each plotted group.
					_metaCount = _metaCount + 1
					ReDim Preserve _rosePlotFileNames(_metaCount)
					_rosePlotFileNames(_metaCount) = FileHelper.BuildFileName(StringTable.GetString(377362), StringTable.GetString(566434))
					SpInParms.MetaFileName = _rosePlotFileNames(_metaCount)
					
					SpInParms.EditInteractive = CInt(_inputLists(_inputGroupIndex).Values(0))
					SpInParms.Formtype = Enums._FormType.RosePlotFrm
					' The dialog appears only when interactive editing is on and the program is
					' not running in batch mode.
					If SpInParms.EditInteractive <> 0 And Not ReportSettings.IsBatchMode Then
						With Reporting.AppContext.ActiveDocument.GetRosePlotForm()
							.RosePlotIn1.SPL = SpInParms.Clone
							.RosePlotIn1.SPL.GraphicsInitType = 2
							.RosePlotIn1.InString = CStr(_inputLists(_inputIndex).Values(0))
							.RosePlotIn1.XYData = PloyMainY.Clone
							Dim DialogAnswer As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.GetRosePlotForm().ShowDialog()
							If Not Reporting.AppContext.ActiveDocument.GetRosePlotForm().Cancelled Then
								' Accepted edits replace the stored settings string. Cancelling
								' keeps the earlier string.
								_inputLists(_inputIndex).Values(0) = .RosePlotIn1.InString
							End If
							Reporting.AppContext.ActiveDocument.GetRosePlotForm().Dispose()
						End With
					End If
					
					' The plot is rendered with whichever settings string is current after the
					' optional dialog.
					LaunchRosePlot(SpInParms, PloyMainY, _inputLists(_inputIndex).Values(0))
					
				End If
			End If
		Next _rosePlotIndex
		
	End Sub
	
End Class
End Namespace
