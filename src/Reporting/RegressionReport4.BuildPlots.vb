' Runs a simple linear regression of one X variable against each selected Y variable, and writes
' the report and its plots into the owning panel. BuildPlots reads the variable choices and
' options from the CellRecord array and checks them. It then takes a snapshot of the regression
' state. For every Y variable it restores that snapshot, fits the model and emits a scatter plot
' plus whichever residual, studentized, row-order, lagged, histogram and probability plots are
' switched on. Validation failures and runtime errors both end at the shared cleanup, which writes
' back the option flags listed in Oh, refreshes the page display and restores the cursor.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend Class RegressionReport4
	
	Friend Sub BuildPlots(ByRef procIndex As Integer, ByRef controlDefs() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
		
		'----------------------------------------------------------------------------
		'DESCRIPTION:
		'   This subroutine calculated the linear regression output.
		
153: 
		' Arrays are references, so RangeDescriptors shares the caller's array. The flag values
		' written back at cleanup are therefore seen by the caller too.
		RangeDescriptors = controlDefs
		OwnerPanel = panel
		
		ReportPrinter.InitializeRuler(_document.TitleRuler)
		
		RegressionMethods.AllocateArrays(_regression)
		RegressionMethods.AllocateArrays(RegressionResult)
		
		' Both the working and the snapshot regression records get fresh arrays before any sheet
		' values are read into them.
		ReDim CurrentRow.Sums(1)
		ReDim _sectionLists(1)
		
		ReDim ColumnHeaders(5)
		ReDim GroupLabels(4)
		ReDim AxisLabels(4)
		
		Dim x As Single = 0
		RandomSource.InitializeSeed(x)
		
		System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
		
		ReportSettings.RulerCounter = 0
		
		' The handler is installed only here. A runtime error in the allocation steps above is not
		' routed to ByeBye and skips the cleanup.
		On Error GoTo ByeBye
		
		ValueTools.LoadProcedureLabels(procIndex, CategoryLabels)
		
		ApplySelectionPreset(_regression, RangeDescriptors)
		
		'Get needed values from sheet
		_regression.NV = 2
		' The same value is reused later as the plot variable-label setting, as the count passed
		' to FormatFactor and as an argument to the probability plot.
		PendingCount = RangeDescriptors(61).Values(0)
		' Vars slots are 1-based. X takes slot 1 and Y takes slot 2. The optional frequency and
		' weight variables take the next free slots, so a 0..4 array holds every combination.
		ReDim _regression.Vars(4)
		'
		'* Read in YVariables
		Call CellWriter.ReadVariables(RangeDescriptors(1).Values(0), 0, 0, _regression.NY, _regression.YVars)
		' No Y variable means there is nothing to regress, so the run stops with a message.
		If _regression.NY < 1 Then
			_regression.FormError = StringTable.GetString(1087731)
			GoTo ShowError
		End If
		'
		'* Read Xvariable
		Call CellWriter.ReadVariables(RangeDescriptors(2).Values(0), 0, 0, DataColumnCount, Factors)
		' Exactly one X variable is accepted. NInV is set to 1 for X, then raised to 2 so slot 2
		' stays reserved for the Y variable copied in per group.
		Select Case DataColumnCount
			Case 0
				_regression.FormError = StringTable.GetString(1087822)
				GoTo ShowError
			Case 1
				_regression.NInV = 1
				_regression.Vars(1) = Factors(1).Clone()
				_regression.XV = Factors(1).Var.VarNo
				_regression.Xp = 1
				_regression.NInV = 2
				_regression.Yp = 2
			Case Else
				_regression.FormError = StringTable.GetString(1087917)
				GoTo ShowError
		End Select
		
		System.Windows.Forms.Application.DoEvents()
		
		'* Read Frequency variable
		Call CellWriter.ReadVariables(RangeDescriptors(3).Values(0), 0, 0, DataColumnCount, Factors)
		' Zero columns simply means no frequency variable. More than one is rejected.
		Select Case DataColumnCount
			Case 0
			Case 1
				_regression.NInV += 1
				' FP records which Vars slot holds the frequency variable: 3 when present, since X
				' and Y hold 1 and 2.
				_regression.FP = _regression.NInV
				_regression.Vars(_regression.NInV) = Factors(1).Clone()
				_regression.F_V = Factors(1).Var.VarNo
			Case Else
				_regression.FormError = StringTable.GetString(952123)
				GoTo ShowError
		End Select
		
		System.Windows.Forms.Application.DoEvents()
		
		'* Read Wvariable
		Call CellWriter.ReadVariables(RangeDescriptors(4).Values(0), 0, 0, DataColumnCount, Factors)
		Select Case DataColumnCount
			Case 0
			Case 1
				_regression.NInV += 1
				' WP follows whatever slot is next. It is 4 with a frequency variable and 3
				' without one.
				_regression.WP = _regression.NInV
				_regression.Vars(_regression.NInV) = Factors(1).Clone()
				_regression.Wv = Factors(1).Var.VarNo
			Case Else
				_regression.FormError = StringTable.GetString(952123)
				GoTo ShowError
		End Select
		
		System.Windows.Forms.Application.DoEvents()
		
		'* Read Intercept parameters
		_regression.NoInt = RangeDescriptors(5).Values(0)
		
		System.Windows.Forms.Application.DoEvents()
		
		'End of reading in spreadsheet parameters
		RegressionMethods.LoadParameters(_regression, RangeDescriptors)
		' In VB string comparison a Nothing string equals "", so only a non-empty message takes
		' this jump.
		If _regression.FormError > "" Then GoTo ShowError
		
		_regression.Nrows = CellWriter.GetCount()
		
		ReportPrinter.ResetDocument(_document)
		
		ReportPrinter.SetStandardRulers(_rulers, 30)
		
		' The snapshot is taken after every sheet parameter is read, so each dependent-variable
		' pass starts from the same settings.
		RegressionResult = _regression.Clone()
		
		'////////////////////////////////////////////////////////
		'// For each dependent variable, do...
		For PlotGroupCount = 1 To _regression.NY
			' Restoring from the snapshot keeps results written during the previous Y variable's
			' pass out of this one.
			_regression = RegressionResult.Clone()
			'
			'*** Intialize variables that were not set in ReadData
			TableColumns = 0
			DegreesOfFreedom = 0
			RegressionMethods.InitializeSettings(_regression, RangeDescriptors, CategoryLabels)
			If VB.Len(_regression.FormError) > 0 Then GoTo ShowError
			'
			'* Print Heading Section
			'* Print Data Section
			_regression.ZWarn = 0
			ReDim _regression.Collab(_regression.NInV)
			_regression.Collab(0) = StringTable.GetString(387269)
			ReDim _regression.Vt(_regression.NInV)
			' The current Y variable fills the reserved slot Yp, which is 2. Its column number is
			' kept in YV for the data-type lookups below.
			_regression.Vars(_regression.Yp) = _regression.YVars(PlotGroupCount).Clone()
			_regression.YV = _regression.YVars(PlotGroupCount).Var.VarNo
			_regression.MaxColUsed = 0
			' Every variable gets a column label and a copy of its definition. MaxColUsed ends as
			' the highest column number among them. For example, with X in column 3, Y in column 7
			' and a weight in column 5, it ends as 7.
			For VariableIndex = 1 To _regression.NInV
				_regression.Collab(VariableIndex) = ColumnWriter.FormatFactor(_regression.Vars(VariableIndex), PendingCount, 0)
				_regression.Vt(VariableIndex) = _regression.Vars(VariableIndex).Var.Clone()
				If _regression.MaxColUsed < _regression.Vars(VariableIndex).Var.VarNo Then _regression.MaxColUsed = _regression.Vars(VariableIndex).Var.VarNo
			Next VariableIndex
			If _regression.Nrows <= 0 Then
				_regression.FormError = StringTable.GetString(952202)
				GoTo ShowError
			End If
			InitializeRegressionData()
			If VB.Len(_regression.FormError) > 0 Then GoTo ShowError
			'
			'*** Check Error Conditions
			_regression.Warning = ""
			' At least two usable observations are required before fitting. Fewer stops the whole
			' run, not just this Y variable.
			If _regression.N < 2 Then
				_regression.FormError = ReportSettings.MessageTexts(447)
				GoTo ShowError
			End If
			'
			'* Calculate Simple Regression
			RegressionMethods.FitLinearRegression(_regression)
			ComputeRegression()
			'
			ProgressReporter.DoEvents()
			
			System.Windows.Forms.Application.DoEvents()
			
			With OwnerPanel
				NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(952299))
			End With
			'
			System.Windows.Forms.Application.DoEvents()
			
			'*** Create Plotting Data File
			SplineParams.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
			' Each plot block below overwrites the shared SplineParams fields it needs. Fields a
			' block does not set keep values from earlier in this pass.
			SplineParams.VariableLabels = RangeDescriptors(61).Values(0)
			SplineParams.Overlay = 0
			SplineParams.NumGroups = 1
			ReDim SplineParams.GroupName(1)
			SplineParams.GroupName(1) = StringTable.GetString(120110)
			SplineParams.Labels.G = StringTable.GetString(120110)
			TextCellSettings.XLabel = _regression.Collab(_regression.Xp)
			TextCellSettings.YLabel = _regression.Collab(_regression.Yp)
			SplineParams.Labels.T1 = ""
			SplineParams.Labels.T2 = ""
			SplineParams.Alpha = _regression.Alpha
			SplineParams.NoInt = _regression.NoInt
			SplineParams.Labels.XVar = TextCellSettings.XLabel
			SplineParams.Labels.YVar = TextCellSettings.YLabel
			' Each plot is switched on by one descriptor flag. Its interactive setting, subtype
			' and display options come from other fixed descriptors.
			If RangeDescriptors(41).Values(0) <> 0 Then
				SplineParams.NumRows = _regression.NRowsEst
				SplineParams.EditInteractive = RangeDescriptors(72).Values(0)
				SplineParams.Labels.X = TextCellSettings.XLabel
				SplineParams.Labels.Y = TextCellSettings.YLabel
				SplineParams.Labels.T = SplineParams.Labels.Y & StringTable.GetString(567973) & SplineParams.Labels.X
				SplineParams.Labels.XVarDataType = CellWriter.GetVariableDataType(_regression.XV)
				SplineParams.Labels.YVarDataType = CellWriter.GetVariableDataType(_regression.YV)
				With RangeDescriptors(71)
					SplineParams.PlotSubType = .PlotSubType
					SplineParams.ShowRadiusPct = .ShowRadiusPct
					SplineParams.ShowAlpha = .ShowAlpha
					SplineParams.ShowNoInt = .ShowNoInt
				End With
				SplineParams.OutMsg = StringTable.GetString(952324)
				'* Trick into calculating Residuals and Predicted Values
				Call PlotWriter2.WritePlot(SplineParams, PlotPoints, DegreesOfFreedom, AxisLabels, RangeDescriptors(71).Values(0), OwnerPanel)
			End If
			'
			'* Prepare for residual plots
			If RangeDescriptors(42).Values(0) <> 0 Then 'Plot Versus X
				SplineParams.EditInteractive = RangeDescriptors(76).Values(0)
				SplineParams.NumRows = _regression.NRowsEst
				SplineParams.Labels.X = TextCellSettings.XLabel
				SplineParams.Labels.Y = StringTable.GetString(567891) & TextCellSettings.YLabel
				SplineParams.Labels.T = SplineParams.Labels.Y & StringTable.GetString(567973) & SplineParams.Labels.X
				SplineParams.Labels.XVarDataType = CellWriter.GetVariableDataType(_regression.XV)
				SplineParams.Labels.YVarDataType = DataTypes.DataKind.Number
				' The array is sized to NumRows and filled from index 1, so index 0 is never used.
				' Cloning each point keeps its X and other fields, and only Y is replaced by the
				' residual.
				Dim residPlot(SplineParams.NumRows) As ScatterPlots.PlotArrayType
				For k As Integer = 1 To SplineParams.NumRows
					residPlot(k) = PlotPoints(k).Clone()
					residPlot(k).Y = PlotPoints(k).Resid
				Next k
				With RangeDescriptors(75)
					SplineParams.PlotSubType = .PlotSubType
					SplineParams.ShowRadiusPct = .ShowRadiusPct
					SplineParams.ShowAlpha = .ShowAlpha
					SplineParams.ShowNoInt = .ShowNoInt
				End With
				SplineParams.OutMsg = StringTable.GetString(906455)
				'* Trick into calculating Residuals and Predicted Values
				Call PlotWriter2.WritePlot(SplineParams, residPlot, TableColumns, GroupLabels, RangeDescriptors(75).Values(0), OwnerPanel)
			End If
			If RangeDescriptors(43).Values(0) <> 0 Then 'Absolute Residual vs X
				SplineParams.EditInteractive = RangeDescriptors(65).Values(0)
				SplineParams.NumRows = _regression.NRowsEst
				SplineParams.Labels.X = TextCellSettings.XLabel
				SplineParams.Labels.Y = StringTable.GetString(952357) & TextCellSettings.YLabel & StringTable.GetString(952380)
				SplineParams.Labels.T = SplineParams.Labels.Y & StringTable.GetString(567973) & SplineParams.Labels.X
				SplineParams.Labels.XVarDataType = CellWriter.GetVariableDataType(_regression.XV)
				SplineParams.Labels.YVarDataType = DataTypes.DataKind.Number
				Dim absResidPlot(SplineParams.NumRows) As ScatterPlots.PlotArrayType
				For k As Integer = 1 To SplineParams.NumRows
					absResidPlot(k) = PlotPoints(k).Clone()
					' Taking the absolute value folds negative residuals onto the positive side.
					' For example, residuals -2.5 and 2.5 both plot at 2.5.
					absResidPlot(k).Y = Math.Abs(PlotPoints(k).Resid)
				Next k
				With RangeDescriptors(64)
					SplineParams.PlotSubType = .PlotSubType
					SplineParams.ShowRadiusPct = .ShowRadiusPct
					SplineParams.ShowAlpha = .ShowAlpha
					SplineParams.ShowNoInt = .ShowNoInt
				End With
				SplineParams.OutMsg = StringTable.GetString(952385)
				'* Trick into calculating Residuals and Predicted Values
				Call PlotWriter2.WritePlot(SplineParams, absResidPlot, TableColumns, GroupLabels, RangeDescriptors(64).Values(0), OwnerPanel)
			End If
			If RangeDescriptors(44).Values(0) <> 0 Then ' Studentized Residuals
				SplineParams.EditInteractive = RangeDescriptors(111).Values(0)
				SplineParams.NumRows = _regression.NRowsEst
				SplineParams.Labels.X = TextCellSettings.XLabel
				SplineParams.Labels.Y = StringTable.GetString(952438) & TextCellSettings.YLabel & StringTable.GetString(36888)
				SplineParams.Labels.T = SplineParams.Labels.Y & StringTable.GetString(567973) & SplineParams.Labels.X
				SplineParams.Labels.XVarDataType = CellWriter.GetVariableDataType(_regression.XV)
				SplineParams.Labels.YVarDataType = DataTypes.DataKind.Number
				Dim studentPlot(SplineParams.NumRows) As ScatterPlots.PlotArrayType
				For k As Integer = 1 To SplineParams.NumRows
					studentPlot(k) = PlotPoints(k).Clone()
					' The studentized value replaces Y. X stays at the point's original X value.
					studentPlot(k).Y = PlotPoints(k).RStudent
				Next k
				With RangeDescriptors(68)
					SplineParams.PlotSubType = .PlotSubType
					SplineParams.ShowRadiusPct = .ShowRadiusPct
					SplineParams.ShowAlpha = .ShowAlpha
					SplineParams.ShowNoInt = .ShowNoInt
				End With
				SplineParams.OutMsg = StringTable.GetString(952457)
				'* Trick into calculating Residuals and Predicted Values
				Call PlotWriter2.WritePlot(SplineParams, studentPlot, TableColumns, GroupLabels, RangeDescriptors(68).Values(0), OwnerPanel)
			End If
			If RangeDescriptors(45).Values(0) <> 0 Then 'Showing Observation # versus Residual
				SplineParams.EditInteractive = RangeDescriptors(115).Values(0)
				SplineParams.NumRows = _regression.NRowsEst
				SplineParams.Labels.X = StringTable.GetString(10248)
				SplineParams.Labels.Y = StringTable.GetString(952504) & TextCellSettings.YLabel & StringTable.GetString(36888)
				SplineParams.Labels.T = SplineParams.Labels.Y & StringTable.GetString(567973) & SplineParams.Labels.X
				SplineParams.Labels.XVarDataType = DataTypes.DataKind.Number
				SplineParams.Labels.YVarDataType = DataTypes.DataKind.Number
				Dim rowPlot(SplineParams.NumRows) As ScatterPlots.PlotArrayType
				For k As Integer = 1 To SplineParams.NumRows
					rowPlot(k) = PlotPoints(k).Clone()
					rowPlot(k).Y = PlotPoints(k).Resid
					' Both axes are replaced. X becomes the stored row number and Y becomes the
					' residual, which gives residuals in row order.
					rowPlot(k).X = PlotPoints(k).Row
				Next k
				With RangeDescriptors(114)
					SplineParams.PlotSubType = .PlotSubType
					SplineParams.ShowRadiusPct = .ShowRadiusPct
					SplineParams.ShowAlpha = .ShowAlpha
					SplineParams.ShowNoInt = .ShowNoInt
				End With
				SplineParams.OutMsg = StringTable.GetString(952525)
				Call PlotWriter2.WritePlot(SplineParams, rowPlot, TableColumns, GroupLabels, RangeDescriptors(114).Values(0), OwnerPanel)
			End If
			If RangeDescriptors(46).Values(0) <> 0 Then 'Showing Residual versus Lagged Residual
				SplineParams.EditInteractive = RangeDescriptors(119).Values(0)
				' One point is lost to pairing neighbours.
				SplineParams.NumRows = _regression.NRowsEst - 1
				SplineParams.Labels.X = StringTable.GetString(952578)
				SplineParams.Labels.Y = StringTable.GetString(952504) & TextCellSettings.YLabel & StringTable.GetString(36888)
				SplineParams.Labels.T = SplineParams.Labels.Y & StringTable.GetString(567973) & SplineParams.Labels.X
				SplineParams.Labels.XVarDataType = DataTypes.DataKind.Number
				SplineParams.Labels.YVarDataType = DataTypes.DataKind.Number
				Dim lagPlot(SplineParams.NumRows) As ScatterPlots.PlotArrayType
				For k As Integer = 1 To SplineParams.NumRows
					' Point k plots residual k against residual k+1. For example, with NRowsEst of
					' 5 there are 4 points: X takes residuals 1 to 4 and Y takes residuals 2 to 5.
					Dim nextRow As Integer = k + 1
					lagPlot(k) = PlotPoints(nextRow).Clone()
					lagPlot(k).Y = PlotPoints(nextRow).Resid
					lagPlot(k).X = PlotPoints(k).Resid
				Next k
				With RangeDescriptors(118)
					SplineParams.PlotSubType = .PlotSubType
					SplineParams.ShowRadiusPct = .ShowRadiusPct
					SplineParams.ShowAlpha = .ShowAlpha
					SplineParams.ShowNoInt = .ShowNoInt
				End With
				SplineParams.OutMsg = StringTable.GetString(952611)
				Call PlotWriter2.WritePlot(SplineParams, lagPlot, TableColumns, GroupLabels, RangeDescriptors(118).Values(0), OwnerPanel)
			End If
			'
			If RangeDescriptors(47).Values(0) <> 0 Then
				' The axis labels are set again here so the histogram uses this group's X and Y
				' labels whichever plots ran before it.
				TextCellSettings.XLabel = _regression.Collab(_regression.Xp)
				TextCellSettings.YLabel = _regression.Collab(_regression.Yp)
				Dim histTitle As String = ""
				With RangeDescriptors(122)
					' The bin count comes from the descriptor next to the histogram's own
					' descriptor.
					Dim binCount As Integer = RangeDescriptors(123).Values(0)
					Dim subType As Integer = .PlotSubType
					Call PlotRenderer.CreateHistogram(histTitle, .Values(0), binCount, subType, TableColumns, GroupLabels, _regression.N, Residuals, StringTable.GetString(39112), StringTable.GetString(952504) & TextCellSettings.YLabel & StringTable.GetString(36888), OwnerPanel)
				End With
			End If
			If RangeDescriptors(48).Values(0) <> 0 Then 'Do the normal-probability plot,case w weights
				Call PlotRenderer.CreateProbPlot(RangeDescriptors(126), RangeDescriptors(127), PendingCount, TableColumns, GroupLabels, _regression.N, Residuals, StringTable.GetString(952504) & TextCellSettings.YLabel & StringTable.GetString(36888), OwnerPanel, 1, 0.0)
			End If
			'**
			FillReportFields()
			'**
			If PlotGroupCount < _regression.NY Then
				ReportSettings.PageLayout.PageBreakFlag = -1
				ReportPrinter.InsertPageBreakIfNeeded(_document)
				ReportSettings.PageLayout.CurrentPage = 0
			End If
			ProgressReporter.DoEvents()
			'////////////////////////////////////////////////////////
		Next
		'
		ReportPrinter.ReserveSectionSlots(EquationTerms, _sectionCount, _sectionLists, CategoryLabels)
		OwnerPanel.WriteProcSettingsReport(1, _document)
		
CleanUp: 
		' An option not yet noted (a run stopped before ApplySelectionPreset noted them) is 0 and
		' has nothing to restore.
		For VariableIndex = 1 To _regression.NOh
			' The sign of each entry chooses the value written back. A negative entry -k sets
			' option k to 0, and a positive entry k sets option k to 1.
			InnerIndex = _regression.Oh(VariableIndex)
			If InnerIndex < 0 Then
				RangeDescriptors(Math.Abs(InnerIndex)).Values(0) = 0
			ElseIf InnerIndex > 0 Then
				RangeDescriptors(InnerIndex).Values(0) = 1
			End If
		Next VariableIndex
		' This refresh also runs after an error, so whatever part of the document was built is
		' still shown.
		ReportPrinter.RefreshPageDisplay(True)

		System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
		Exit Sub
ByeBye: 
		System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
		
		StringSplitter.ShowFatalError()
		' Resume clears the active error state and continues at the flag restore.
		Resume CleanUp
' Validation failures end here. Like the runtime-error path, this then goes to CleanUp, so the
' Oh flag restore and page refresh still run.
ShowError: 
		
		System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
		' The message is whichever FormError text the failing check set before jumping here.
		MsgBox(_regression.FormError, MsgBoxStyle.OkOnly)
		GoTo CleanUp
	End Sub
End Class
End Namespace
