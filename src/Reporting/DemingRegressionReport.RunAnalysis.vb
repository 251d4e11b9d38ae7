' Turns the settings table passed in as ColData into Deming or orthogonal regression inputs and
' report switches, runs ComputeDemingRegression, then writes each grouping level's chosen sections
' and sends the document to the panel. Settings are read from fixed FormatTable slots into the
' shared Regression, DecimalFormat and Storage objects and class fields before the calculation
' runs, because ComputeDemingRegression and the writers are called without those values as
' arguments. A runtime error jumps to L1 and shows a fatal error. A failed input check puts a
' message in ErrorMessage and jumps to L2, which shows it in a message box.
Imports Microsoft.VisualBasic.CompilerServices
Imports Statistics = Reporting.Regression

Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport

	'Deming Regression and Correlation

	Friend Sub RunAnalysis(ByRef VarNo As Integer, ByRef ColData() As ReportTypes.CellRecord, ByRef TheRow As FENBEFEN.PanelFrm)
		
		Dim VarNos() As Integer
		ReportSettings.RulerCounter = 0
		' Every exit path (L0, L1, L2) puts the cursor back to Default.
		Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		FormatTable = ColData
		Panel = TheRow
				
		' Get Variable Indices
		On Error GoTo L1
		' The error handler is installed just before this line, so a failure here or in any later
		' call reaches L1.
		ValueTools.LoadLabels(VarNo, RowLabels)
		
		'Set up the title ruler
		ReportPrinter.InitializeRuler(Document.TitleRuler)
		
		' set up the rulers that the reports will use
		InitializeRulers()
		
		' Get Y variables
		Regression.Y_InputType = CInt(FormatTable(1).ParagraphValues(0))
		' Slot 1 chooses how Y is given: a single-variable index list comes from slot 3 and a
		' variable list from slot 2; the parsed indices come back 1-based in VarNos.
		Select Case Regression.Y_InputType
		Case Statistics.InputKind.SingleVariable 'One variable
			SpecParser.ParseIndexList(1, FormatTable(3).ParagraphValues(0), ReportSettings.SheetColumnCount, Regression.NumYVars, VarNos, False, "")
			' One variable needs at least one parsed index, while the list form below needs at
			' least two; too few sets the message and aborts through L2.
			If Regression.NumYVars < 1 Then
				ErrorMessage = ResourceStrings.GetText(997236)
				GoTo L2
			End If
			ReDim Regression.YVars(1)
			Regression.YVars(1).Var.VarNo = VarNos(1)
			FactorFormatter.ResolveVariable(Regression.YVars(1))
			Regression.YVars(1).Var.DataType = DataReader.GetDataType(Regression.YVars(1).Var.VarNo)
			
		Case Statistics.InputKind.VariableList 'List of variables
			SpecParser.ParseIndexList(1, FormatTable(2).ParagraphValues(0), ReportSettings.SheetColumnCount, Regression.NumYVars, VarNos, False, "")
			If Regression.NumYVars < 2 Then
				ErrorMessage = ResourceStrings.GetText(997297)
				GoTo L2
			End If
			ReDim Regression.YVars(Regression.NumYVars)
			For X1 As Integer = 1 To Regression.NumYVars
				Regression.YVars(X1).Var.VarNo = VarNos(X1)
				FactorFormatter.ResolveVariable(Regression.YVars(X1))
			Next X1
		End Select
		
		' Get X variables
		Regression.X_InputType = CInt(FormatTable(11).ParagraphValues(0))
		' X follows the same pattern as Y, using slots 11, 13 and 12.
		Select Case Regression.X_InputType
		Case Statistics.InputKind.SingleVariable 'One variable
			SpecParser.ParseIndexList(1, FormatTable(13).ParagraphValues(0), ReportSettings.SheetColumnCount, Regression.NumXVars, VarNos, False, "")
			If Regression.NumXVars < 1 Then
				ErrorMessage = ResourceStrings.GetText(997382)
				GoTo L2
			End If
			ReDim Regression.XVars(1)
			Regression.XVars(1).Var.VarNo = VarNos(1)
			FactorFormatter.ResolveVariable(Regression.XVars(1))
			Regression.XVars(1).Var.DataType = DataReader.GetDataType(Regression.XVars(1).Var.VarNo)
			
		Case Statistics.InputKind.VariableList 'List of variables
			SpecParser.ParseIndexList(1, FormatTable(12).ParagraphValues(0), ReportSettings.SheetColumnCount, Regression.NumXVars, VarNos, False, "")
			If Regression.NumXVars < 2 Then
				ErrorMessage = ResourceStrings.GetText(997445)
				GoTo L2
			End If
			ReDim Regression.XVars(Regression.NumXVars)
			For X1 As Integer = 1 To Regression.NumXVars
				Regression.XVars(X1).Var.VarNo = VarNos(X1)
				FactorFormatter.ResolveVariable(Regression.XVars(X1))
			Next X1
		End Select
		
		' Get Y measurement error
		Regression.Y_MeasErrorInputType = CInt(FormatTable(4).ParagraphValues(0))
		' Slot 4 picks whether the Y error is a standard deviation (slot 5), a variance (slot 6)
		' or a variance ratio (slot 7); any other kind leaves Y_MeasError unset.
		Select Case Regression.Y_MeasErrorInputType
		Case Statistics.MeasErrorInputType.StdDev 'Std Devs
			Regression.Y_MeasError = MathHelper.ReadDouble(FormatTable(5).ParagraphValues(0))
			If Regression.Y_MeasError <= 0 Then
				ErrorMessage = ResourceStrings.GetText(997530)
				GoTo L2
			End If
		Case Statistics.MeasErrorInputType.Variance 'Variances
			Regression.Y_MeasError = MathHelper.ReadDouble(FormatTable(6).ParagraphValues(0))
			If Regression.Y_MeasError <= 0 Then
				ErrorMessage = ResourceStrings.GetText(997595)
				GoTo L2
			End If
		Case Statistics.MeasErrorInputType.VarianceRatio 'Variance Ratio
			Regression.Y_MeasError = MathHelper.ReadDouble(FormatTable(7).ParagraphValues(0))
			' A ratio must lie strictly between 0 and 1, so 0.5 passes while 1 or 0 aborts.
			If Regression.Y_MeasError >= 1 Or Regression.Y_MeasError <= 0 Then
				ErrorMessage = ResourceStrings.GetText(997672)
				GoTo L2
			End If
		End Select
		
		' Get X measurement error
		Regression.X_MeasErrorInputType = CInt(FormatTable(14).ParagraphValues(0))
		' X measurement error uses the same rules, reading slots 14 to 17.
		Select Case Regression.X_MeasErrorInputType
		Case Statistics.MeasErrorInputType.StdDev 'Std Devs
			Regression.X_MeasError = MathHelper.ReadDouble(FormatTable(15).ParagraphValues(0))
			If Regression.X_MeasError <= 0 Then
				ErrorMessage = ResourceStrings.GetText(997771)
				GoTo L2
			End If
		Case Statistics.MeasErrorInputType.Variance 'Variances
			Regression.X_MeasError = MathHelper.ReadDouble(FormatTable(16).ParagraphValues(0))
			If Regression.X_MeasError <= 0 Then
				ErrorMessage = ResourceStrings.GetText(997836)
				GoTo L2
			End If
		Case Statistics.MeasErrorInputType.VarianceRatio 'Variance Ratio
			Regression.X_MeasError = MathHelper.ReadDouble(FormatTable(17).ParagraphValues(0))
			If Regression.X_MeasError >= 1 Or Regression.X_MeasError <= 0 Then
				ErrorMessage = ResourceStrings.GetText(997913)
				GoTo L2
			End If
		End Select
		
		'Get grouping variables
		DataReader.ReadVariables(FormatTable(20).ParagraphValues(0), 0, 0, Regression.NumGroupingVars, Regression.GroupingVars)
		' At most one grouping variable is accepted, and its data type is looked up only when
		' there is one.
		If Regression.NumGroupingVars > 1 Then
			ErrorMessage = ResourceStrings.GetText(943861)
			GoTo L2
		End If
		If Regression.NumGroupingVars > 0 Then
			Regression.GroupingVars(1).Var.DataType = DataReader.GetDataType(Regression.GroupingVars(1).Var.VarNo)
		End If
		
		'Get type (Translation)
		Regression.Reg_Type = CInt(FormatTable(30).ParagraphValues(0))
		Regression.SE_Type = Statistics.StdErrorKind.Ordinary
		'    SE Type is ordinary.  Orthogonal does not yield closed form solution
		Regression.Deming_DF_Type = CInt(FormatTable(32).ParagraphValues(0))
		' The iteration limit and convergence threshold are read only for the Deming type, and
		' Math.Abs turns a negative entry such as -50 into 50.
		If Regression.Reg_Type <> Statistics.RegressionKind.Orthogonal _
		AndAlso Regression.Reg_Type = Statistics.RegressionKind.Deming Then
			Regression.MaxIters = Math.Abs(MathHelper.ReadDouble(FormatTable(34).ParagraphValues(0)))
			Regression.ConvergenceZero = Math.Abs(MathHelper.ReadDouble(FormatTable(35).ParagraphValues(0)))
		End If
		
		' In this method these values, like ScaleFactor, PageWidth, RegressionOrder and PageHeight
		' below, serve only as zero or nonzero switches that pick which writers run in the group
		' loop.
		OutlierCount = CInt(FormatTable(40).ParagraphValues(0))
		HeaderRowCount = CInt(FormatTable(41).ParagraphValues(0))
		MaxFormulaRows = CInt(FormatTable(42).ParagraphValues(0))
		
		'Get Conf level
		Regression.Alpha_CI = 1 - MathHelper.ReadDouble(FormatTable(43).ParagraphValues(0)) / 100
		' The entry is a confidence percent, so 95 gives 1 - 0.95 = 0.05; an entry of 0 gives 1
		' and 150 gives -0.5, and both fall back to 0.05.
		Regression.Alpha_CI = If(Regression.Alpha_CI <= 0 Or Regression.Alpha_CI >= 1, 0.05, Regression.Alpha_CI)
		
		PlotRowCount = CInt(FormatTable(44).ParagraphValues(0))
		
		'Get alpha
		Regression.Alpha_Test = MathHelper.ReadDouble(FormatTable(45).ParagraphValues(0))
		' The test alpha is taken as given, so 0.01 stays 0.01, but values of 0 or less, or 1 or
		' more, become 0.05.
		Regression.Alpha_Test = If(Regression.Alpha_Test <= 0 Or Regression.Alpha_Test >= 1, 0.05, Regression.Alpha_Test)
		
		ScaleFactor = CInt(FormatTable(46).ParagraphValues(0))
		PageWidth = CInt(FormatTable(47).ParagraphValues(0))
		RegressionOrder = CInt(FormatTable(48).ParagraphValues(0))
		
		'Get values to predict
		Dim PredArgs() As Object = {FormatTable(49).ParagraphValues(0)}
		Dim PredCopyBack() As Boolean = {True}
		' The name of the Strings member to call comes from a resource string and is resolved
		' late-bound on the slot 49 text; the copy-back flag writes any change the call makes to
		' its argument back into the table.
		Dim PredText As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), ResourceStrings.GetText(488537), PredArgs, Nothing, Nothing, PredCopyBack)
		If PredCopyBack(0) Then
			FormatTable(49).ParagraphValues(0) = PredArgs(0)
		End If
		' Numbers are parsed from the result within plus or minus 1.7E+308, and the count returned
		' becomes NumXPredVals.
		Regression.NumXPredVals = StringSplitter.ParseNumbers(0, CStr(PredText), Regression.XPredVals, -1.7E+308, 1.7E+308)
		PageHeight = CInt(FormatTable(50).ParagraphValues(0))
		
		'Additional Reports
		ValueIndex = CInt(FormatTable(70).ParagraphValues(0))
		ColumnCount = CInt(FormatTable(71).ParagraphValues(0))
		' RowSpacing stays 0 while the nine number formats are read from slots 80 to 88, and is
		' then set to 1.
		RowSpacing = 0
		
		'Formats
		DecimalFormat.Beta = DecimalFormat.GetFormat(FormatTable(80).ParagraphValues(0), RowSpacing)
		DecimalFormat.SD = DecimalFormat.GetFormat(FormatTable(81).ParagraphValues(0), RowSpacing)
		DecimalFormat.Ratio = DecimalFormat.GetFormat(FormatTable(82).ParagraphValues(0), RowSpacing)
		DecimalFormat.TS = DecimalFormat.GetFormat(FormatTable(83).ParagraphValues(0), RowSpacing)
		DecimalFormat.Prob = DecimalFormat.GetFormat(FormatTable(84).ParagraphValues(0), RowSpacing)
		DecimalFormat.Mean = DecimalFormat.GetFormat(FormatTable(85).ParagraphValues(0), RowSpacing)
		DecimalFormat.Predicted = DecimalFormat.GetFormat(FormatTable(86).ParagraphValues(0), RowSpacing)
		DecimalFormat.Resid = DecimalFormat.GetFormat(FormatTable(87).ParagraphValues(0), RowSpacing)
		DecimalFormat.Prop = DecimalFormat.GetFormat(FormatTable(88).ParagraphValues(0), RowSpacing)
		RowSpacing = 1
		
		'Report Sections
		Section1Flag = CInt(FormatTable(100).ParagraphValues(0))
		RowPadding = CInt(FormatTable(106).ParagraphValues(0))
		Section2Flag = CInt(FormatTable(103).ParagraphValues(0))
		Section3GroupFlag = CInt(FormatTable(107).ParagraphValues(0))
		Section3MeanFlag = CInt(FormatTable(110).ParagraphValues(0))
		Section3DetailFlag = CInt(FormatTable(113).ParagraphValues(0))
		
		GroupLevelCount = 0
		MaxGroupDetail = 0
		
		' GroupEntries is filled from index 1 in slot order, once per nonzero flag in slots 120 to
		' 123. For example, if only slots 120 and 122 are set, entry 1 is None, entry 2 is Second
		' and GroupLevelCount is 2.
		ReDim GroupEntries(4)
		
		If FormatTable(120).ParagraphValues(0) <> 0 Then
			GroupLevelCount += 1
			GroupEntries(GroupLevelCount) = ColumnKind.None
		End If
		
		If FormatTable(121).ParagraphValues(0) <> 0 Then
			GroupLevelCount += 1
			GroupEntries(GroupLevelCount) = ColumnKind.First
		End If
		
		If FormatTable(122).ParagraphValues(0) <> 0 Then
			GroupLevelCount += 1
			GroupEntries(GroupLevelCount) = ColumnKind.Second
		End If
		
		If FormatTable(123).ParagraphValues(0) <> 0 Then
			GroupLevelCount += 1
			GroupEntries(GroupLevelCount) = ColumnKind.Third
		End If
		
		' DetailEntries follows the slot order 124 to 129, not ColumnKind order, so slot 124 adds
		' Second ahead of slot 128's First. MaxGroupDetail ends as the number of nonzero flags, at
		' most 6.
		ReDim DetailEntries(6)
		
		If FormatTable(124).ParagraphValues(0) <> 0 Then
			MaxGroupDetail += 1
			DetailEntries(MaxGroupDetail) = ColumnKind.Second
		End If
		
		If FormatTable(125).ParagraphValues(0) <> 0 Then
			MaxGroupDetail += 1
			DetailEntries(MaxGroupDetail) = ColumnKind.Fifth
		End If
		
		If FormatTable(126).ParagraphValues(0) <> 0 Then
			MaxGroupDetail += 1
			DetailEntries(MaxGroupDetail) = ColumnKind.None
		End If
		
		If FormatTable(127).ParagraphValues(0) <> 0 Then
			MaxGroupDetail += 1
			DetailEntries(MaxGroupDetail) = ColumnKind.Third
		End If
		
		If FormatTable(128).ParagraphValues(0) <> 0 Then
			MaxGroupDetail += 1
			DetailEntries(MaxGroupDetail) = ColumnKind.First
		End If
		
		If FormatTable(129).ParagraphValues(0) <> 0 Then
			MaxGroupDetail += 1
			DetailEntries(MaxGroupDetail) = ColumnKind.Fourth
		End If
		
		'Read in IDCols
		Storage.NumSV = 11
		Storage.FirstCol = 140
		Storage.DesCol = 141
		Storage.IDstr = ResourceStrings.GetText(998012)
		Storage.RtOffset = 0
		ReDim Storage.NCols(Storage.NumSV)
		For X2 As Integer = 1 To Storage.NumSV
			Storage.NCols(X2) = 1
		Next X2
		FactorFormatter.LoadStorageColumns(Storage, New String() {"", ResourceStrings.GetText(998099), ResourceStrings.GetText(871181), ResourceStrings.GetText(998126), ResourceStrings.GetText(998173), ResourceStrings.GetText(998220), ResourceStrings.GetText(998259), ResourceStrings.GetText(998298), ResourceStrings.GetText(998321), ResourceStrings.GetText(998344), ResourceStrings.GetText(715253), ResourceStrings.GetText(684532)}, FormatTable)
		' Any text left in ErrStr by LoadStorageColumns aborts the run through L2.
		If Len(Storage.ErrStr) > 0 Then
			ErrorMessage = Storage.ErrStr
			GoTo L2
		End If
		ReportSettings.PageLayout.PageNumber = 0
		
		' Write the report title
		Document.Ptt.Title = ResourceStrings.GetText(878535)
		Document.Ptt.Line1a = ResourceStrings.GetText(998375)
		' The second title line depends on whether the regression type is Orthogonal.
		Document.Ptt.Line1b = If(Regression.Reg_Type = Statistics.RegressionKind.Orthogonal, ResourceStrings.GetText(733815), ResourceStrings.GetText(998408))
		
		'Run the calculations
		ComputeDemingRegression()
		' ComputeDemingRegression reports failure only through ErrorMessage, so a non-empty
		' message stops before anything is written.
		If Len(ErrorMessage) > 0 Then GoTo L2
		
		ReportPrinter.ResetDocument(Document)
		
		' The grouped plot is produced once, before the per-group loop, and only when the slot 106
		' value is nonzero.
		If RowPadding <> 0 Then
			ShowGroupedPlot()
		End If
		
		' Enter the main line loop
		For GroupNo As Integer = 1 To Regression.NumGroupingLevels
			
			' The group name is put in the title only when there is more than one grouping level.
			If Regression.NumGroupingLevels > 1 Then
				Document.Ptt.Line2a = ResourceStrings.GetText(111410)
				Document.Ptt.Line2b = Regression.GroupingLabels(GroupNo)
			End If
			
			' A group flagged with BetaError gets only its header. Otherwise the three section row
			' counters restart at 0 and the enabled writers run in this fixed order.
			If Not Regression.Group(GroupNo).BetaError Then
				Section1Row = 0
				Section2Row = 0
				Section3Row = 0
				
				If Section1Flag <> 0 Then
					WriteSectionTables(1, GroupNo)
				End If
				
				If OutlierCount <> 0 Then
					WriteRegressionSummary(GroupNo)
				End If
				
				If HeaderRowCount <> 0 Then
					WriteGroupMeans(GroupNo)
				End If
				
				If MaxFormulaRows <> 0 Then
					WriteRegressionCoefficients(GroupNo)
				End If
				
				If PlotRowCount <> 0 Then
					WriteCoefficientTests(GroupNo)
				End If
				
				If ScaleFactor <> 0 Then
					WriteObservations(GroupNo)
				End If
				
				If PageHeight <> 0 Then
					WriteDemingGroupDetail(GroupNo)
				End If
				
				If PageWidth <> 0 Then
					WriteGroupDetails(GroupNo)
				End If
				
				If RegressionOrder <> 0 Then
					WriteXPredictionDetails(GroupNo)
				End If
				
				If Section2Flag <> 0 Then
					WriteSectionTables(2, GroupNo)
				End If
				
				If Section3GroupFlag <> 0 Or Section3MeanFlag <> 0 Or Section3DetailFlag <> 0 Then
					WriteSectionTables(3, GroupNo)
				End If
			Else
				WriteGroupHeader(GroupNo)
			End If
			' Setting the flag to -1 (True) requests a page break after every group, whether or
			' not its results were written.
			ReportSettings.PageLayout.PageBreakFlag = -1
			ReportPrinter.InsertPageBreakIfNeeded(Document)
			' When NumSVC is above zero, storage formats are applied after each group, and the
			' stored values are written once after the last group.
			If Storage.NumSVC > 0 Then
				ApplyFormatsToGroup(GroupNo)
			End If
		Next GroupNo
		
		If Storage.NumSVC > 0 Then
			WriteStoreValues()
		End If
		
		'Send report to viewer
		Panel.WriteProcSettingsReport(1, Document)
' Normal completion and L1 both arrive here, so the page display refreshes and the cursor resets
' before the method exits.
L0:
		ReportPrinter.RefreshPageDisplay(True)
		Cursor.Current = System.Windows.Forms.Cursors.Default
		Exit Sub
L1:
		Cursor.Current = System.Windows.Forms.Cursors.Default
		StringSplitter.ShowFatalError()
		' Resume L0 clears the pending error and continues at the common exit.
		Resume L0
L2:
		' The validation path shows its message and ends without refreshing the page display.
		Cursor.Current = System.Windows.Forms.Cursors.Default
		MsgBox(ErrorMessage)
		
	End Sub

End Class
End Namespace
