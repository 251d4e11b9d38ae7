' Reads a fixed set of settings cells from the grid array, turns them into the shared Parameters2
' model configuration and class fields, checks the variable lists, and then runs data preparation,
' the search and each output section whose cell is switched on. The settings must be read before
' PrepareData, BuildObservations and RunSearch, because those steps and the writers after them
' read Parameters2 and the fields set here. Failed checks set Parameters2.ErrorMessage and jump to
' TooEarly. Runtime errors go to PROC_ERR, which resumes at CleanUp. Several writers are shared
' between sections and are steered by setting Parameters2.ModelType just before each call.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisReport

	''' <summary>
	''' XX is kept as Grids and Frm as _panelForm, so the writers called later can reach the
	''' settings cells and the notes box through class fields rather than parameters.
	''' </summary>
	Friend Sub BuildReport(ByRef AnalysisRun As Integer,ByRef XX() As ReportTypes.CellRecord,ByRef Frm As FENBEFEN.PanelFrm)

		Grids = XX

		_panelForm = Frm

		ReportPrinter.InitializeRuler(HeTestKind.TitleRuler)

		' UpperBound is the natural log of 10000, about 9.21.
		UpperBound = Math.Log(10000.0#)

		System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

		ReportSettings.RulerCounter = 0

		ValueTools.LoadRowLabels(AnalysisRun,Rows)

		' The handler is armed only here, so errors in the ruler setup and LoadRowLabels above are
		' not routed to PROC_ERR.
		On Error GoTo PROC_ERR

		' A cell value of 0 gives Intercept = 1 and NoInt = 0, while a value of 1 gives Intercept
		' = 0 and NoInt = 1.
		Parameters2.ReportData.Intercept = Math.Abs(Grids(126).ParagraphValues(0) - 1)
		Parameters2.ReportData.NoInt = System.Math.Abs(1 - Parameters2.ReportData.Intercept)
		Parameters2.Parallel = CInt(MathHelper.ReadDouble(Grids(26).ParagraphValues(0)))


		' When cell 8 is 0, the model is (0,0) whatever cell 4 holds. Otherwise cell 4 values 0,
		' 1, 2 and 3 map modelCode/modelSubtype to (1,1), (2,1), (1,0) and (2,0). Any other value
		' leaves modelCode, modelSubtype and Message as they were.
		Select Case Grids(8).ParagraphValues(0)
			Case 0
				Parameters2.modelCode = 0
				Parameters2.modelSubtype = 0
				Message = StringTable.GetString(165885)
			Case Else
				Select Case Grids(4).ParagraphValues(0)
					Case 0
						Parameters2.modelCode = 1
						Parameters2.modelSubtype = 1
						Message = StringTable.GetString(1107727)

					Case 1
						Parameters2.modelCode = 2
						Parameters2.modelSubtype = 1
						Message = StringTable.GetString(1107788)

					Case 2
						Parameters2.modelCode = 1
						Parameters2.modelSubtype = 0
						Message = StringTable.GetString(1107879)

					Case 3
						Parameters2.modelCode = 2
						Parameters2.modelSubtype = 0
						Message = StringTable.GetString(1107914)

				End Select

		End Select
		Parameters2.maxTerms = CInt(MathHelper.ReadDouble(Grids(125).ParagraphValues(0)))
		Parameters2.ExpCount = CInt(MathHelper.ReadDouble(Grids(7).ParagraphValues(0)))


		MathHelper.ParseDouble(Grids(169).ParagraphValues(0),Parameters2.PriorEstimate,PlotIndex)
		MathHelper.ParseDouble(Grids(19).ParagraphValues(0),Parameters2.Alpha,PlotIndex)
		' The cell holds a percentage. For example, 95 gives Alpha = 1 - 0.95 = 0.05, the critical
		' value is the absolute quantile at 0.025, and ConfidenceText formats 100 * (1 - 0.05) =
		' 95.
		Parameters2.Alpha = 1.0# - Parameters2.Alpha / 100.0#
		Parameters2.CriticalValue = Math.Abs(NormalDistribution.ComputeNormalQuantile(Parameters2.Alpha / 2.0#))
		Parameters2.ConfidenceText = Format(100.0# * (1.0# - Parameters2.Alpha),StringTable.GetString(896495))


		' A cell value of 1 becomes alignment 0, and every other value becomes 2. The result is
		' passed to each GetFormat call below.
		Alignment = CInt(Grids(11).ParagraphValues(0))
		If (Alignment = 1) Then
			Alignment = 0
		Else
			Alignment = 2
		End If
		SubtitleText = ValueFormatter.GetFormat(Grids(27).ParagraphValues(0),Alignment)
		XLabel = ValueFormatter.GetFormat(Grids(28).ParagraphValues(0),Alignment)
		NoteText = ValueFormatter.GetFormat(Grids(29).ParagraphValues(0),Alignment)
		FileName = ValueFormatter.GetFormat(Grids(30).ParagraphValues(0),Alignment)
		HeaderText = ValueFormatter.GetFormat(Grids(31).ParagraphValues(0),Alignment)
		FooterText = ValueFormatter.GetFormat(Grids(32).ParagraphValues(0),Alignment)
		YLabel = ValueFormatter.GetFormat(Grids(44).ParagraphValues(0),Alignment)


		MinDepth = CInt(Grids(9).ParagraphValues(0))
		MaxDepth = CInt(Grids(10).ParagraphValues(0))
		' Group is read from the same cell 7 as Parameters2.ExpCount.
		Group = CInt(MathHelper.ReadDouble(Grids(7).ParagraphValues(0)))

		CellWriter.ReadVariables(Grids(3).ParagraphValues(0),0,0,Parameters2.numYVars,Treatments)

		LastRow = CInt(Grids(189).ParagraphValues(0))
		FirstRow = CInt(Grids(190).ParagraphValues(0))

		' The Z variables are parsed using the row bounds from cells 189 and 190. LastRow is then
		' reset to 0 before the covariate list is parsed.
		ModelBuilder2.ParseFactors(Grids(21).ParagraphValues(0),LastRow,FirstRow,Parameters2.numZVars,Factors,False,"")
		Parameters2.ReportData.NumXVars = Parameters2.numYVars + Parameters2.numZVars

		' NumXVars counts the Y and Z variables together, and the run stops if neither list yields
		' any.
		If Parameters2.ReportData.NumXVars < 1 Then
			Parameters2.ErrorMessage = StringTable.GetString(831706)
			GoTo TooEarly
		End If

		Dim ZZStr As String
		Dim VarListx1 As String
		ZZStr = Trim(CStr(Grids(62).ParagraphValues(0)))
		LastRow = 0
		VarListx1 = CStr(Grids(1).ParagraphValues(0))
		' A non-blank cell 62 is appended to the cell 1 list, wrapped between two table strings.
		' Every occurrence of the first of those strings is then replaced by a third before
		' parsing.
		If Len(ZZStr) > 0 Then VarListx1 = VarListx1 & StringTable.GetString(37189) & ZZStr & StringTable.GetString(36888)
		If (VarListx1).Contains(StringTable.GetString(37189)) Then
			VarListx1 = Replace(VarListx1,StringTable.GetString(37189),StringTable.GetString(1107979))
		End If

		ModelBuilder2.ParseFactors(VarListx1,LastRow,0,Rank,Covariates,False,"")
		' Exactly one covariate must parse. Both zero and several stop the run.
		If Rank <> 1 Then
			Parameters2.ErrorMessage = StringTable.GetString(1107984)
			GoTo TooEarly
		End If


		CellWriter.ReadVariables(Grids(2).ParagraphValues(0),0,0,Parameters2.numInteractions,SecondaryFactors)

		' Only the first secondary factor and the first level entry are used, so both counts are
		' capped at one.
		If Parameters2.numInteractions > 0 Then
			Parameters2.numInteractions = 1
			ReportName = ColumnWriter.FormatFactor(SecondaryFactors(1),MinDepth,0)
		End If

		CellWriter.ReadVariables(Grids(6).ParagraphValues(0),0,0,Parameters2.numExtraTerms,Levels)

		If Parameters2.numExtraTerms > 0 Then Parameters2.numExtraTerms = 1

		' Vars is laid out as Y variables, then Z variables, then the target at targetVarIndex,
		' then the optional interaction and extra term. For example, 2 Y, 1 Z and an interaction
		' with no extra term give totalVars = 5, targetVarIndex = 4, paramTotal = 5 and extraOrder
		' = 0. Adding an extra term gives totalVars = 6 and extraOrder = 6, while paramTotal stays
		' 5.
		Parameters2.totalVars = Parameters2.numYVars + Parameters2.numZVars + 1 + Parameters2.numInteractions + Parameters2.numExtraTerms

		Parameters2.targetVarIndex = Parameters2.numYVars + Parameters2.numZVars + 1

		If Parameters2.numExtraTerms > 0 Then
			Parameters2.extraOrder = Parameters2.totalVars
		Else
			Parameters2.extraOrder = 0
		End If

		Parameters2.paramTotal = Parameters2.numYVars + Parameters2.numZVars + 1 + Parameters2.numInteractions

		' The upper bound is totalVars and the loops start at 1. Index 0 is used only by VLab
		' below.
		ReDim Parameters2.ReportData.Vars(Parameters2.totalVars)

		Order = 0
		For ItemIndex = 1 To Parameters2.numYVars
			Order = Order + 1
			' Each entry is cloned before its Fixed role code (1 to 4) is set on it.
			Parameters2.ReportData.Vars(Order) = CType(Treatments(ItemIndex).Clone(),Global.Reporting.Factors.FactorType)
			Parameters2.ReportData.Vars(Order).Fixed = 1
		Next ItemIndex

		For ItemIndex = 1 To Parameters2.numZVars
			Order = Order + 1
			Parameters2.ReportData.Vars(Order) = CType(Factors(ItemIndex).Clone(),Global.Reporting.Factors.FactorType)
			Parameters2.ReportData.Vars(Order).Fixed = 2
		Next ItemIndex
		Order = Order + 1
		Parameters2.ReportData.Vars(Order) = CType(Covariates(1).Clone(),Global.Reporting.Factors.FactorType)
		Parameters2.ReportData.Vars(Order).Fixed = 3


		If Parameters2.numInteractions > 0 Then
			Order = Order + 1
			Parameters2.ReportData.Vars(Order) = CType(SecondaryFactors(1).Clone(),Global.Reporting.Factors.FactorType)
			Parameters2.ReportData.Vars(Order).Fixed = 4
		End If
		If Parameters2.numExtraTerms > 0 Then
			Order = Order + 1
			Parameters2.ReportData.Vars(Order) = CType(Levels(1).Clone(),Global.Reporting.Factors.FactorType)
			Parameters2.ReportData.Vars(Order).Fixed = 4
		End If

		Capacity = Parameters2.ReportData.NumXVars + 1

		' Weight acts as a flag here. It becomes 1 if the target's variable number also appears
		' among the Y or Z variables, and that overlap stops the run.
		Weight = 0
		For Order = 1 To Parameters2.ReportData.NumXVars
			If (Covariates(1).Var.VarNo = Parameters2.ReportData.Vars(Order).Var.VarNo) Then Weight = 1
		Next Order
		If (Weight = 1) Then
			Parameters2.ErrorMessage = StringTable.GetString(1108065)
			GoTo TooEarly
		End If


		ReDim Parameters2.ReportData.VLab(Parameters2.totalVars)
		Parameters2.ReportData.VLab(0) = StringTable.GetString(387269)
		' PrepareFactor is applied only to the target and the Z variables, not to the Y variables
		' or the optional terms.
		CellWriter.PrepareFactor(Parameters2.ReportData.Vars(Parameters2.targetVarIndex))
		For ItemIndex = 1 To Parameters2.numZVars
			CellWriter.PrepareFactor(Parameters2.ReportData.Vars(Parameters2.numYVars + ItemIndex))
		Next ItemIndex

		' Readings holds clones of each variable's value. The target and the Z variables are
		' switched to TextOrNumeric. Flag ends as the largest VarNo among all entries.
		ReDim Readings(Parameters2.totalVars)
		Flag = 0
		For ItemIndex = 1 To Parameters2.totalVars
			Parameters2.ReportData.VLab(ItemIndex) = ColumnWriter.FormatFactor(Parameters2.ReportData.Vars(ItemIndex),MinDepth,0)
			Readings(ItemIndex) = CType(Parameters2.ReportData.Vars(ItemIndex).Var.Clone(),DataTypes.ValueType)
			If ItemIndex = Parameters2.targetVarIndex Then
				Readings(ItemIndex).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
			End If
			' Z variables occupy the index range numYVars + 1 through NumXVars.
			If ItemIndex > Parameters2.numYVars And ItemIndex <= Parameters2.ReportData.NumXVars Then
				Readings(ItemIndex).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
			End If
			If Flag < Parameters2.ReportData.Vars(ItemIndex).Var.VarNo Then
				Flag = Parameters2.ReportData.Vars(ItemIndex).Var.VarNo
			End If
		Next ItemIndex
		' Cell values 0 to 3 map to orders 1 to 4, value 4 maps to 0, and value 5 maps to 5. Any
		' other value keeps the previous MaxOrder.
		Select Case Grids(22).ParagraphValues(0) 'Max Order
			Case 0
				Parameters2.ReportData.MaxOrder = 1
			Case 1
				Parameters2.ReportData.MaxOrder = 2
			Case 2
				Parameters2.ReportData.MaxOrder = 3
			Case 3
				Parameters2.ReportData.MaxOrder = 4
			Case 4
				Parameters2.ReportData.MaxOrder = 0
			Case 5
				Parameters2.ReportData.MaxOrder = 5
		End Select

		' Orders 0 to 4 use the default model. Order 5 instead takes the model text from cell 23
		' and replaces MaxOrder with the number in cell 24.
		Select Case Parameters2.ReportData.MaxOrder
			Case 0,1,2,3,4
				ModelInitializer.BuildDefaultModel(Parameters2.ReportData)
			Case Else

				Parameters2.ReportData.InModel = CStr(Grids(23).ParagraphValues(0))

				Parameters2.ReportData.MaxOrder = CInt(MathHelper.ReadDouble(Grids(24).ParagraphValues(0)))
		End Select

		' The model text is upper-cased, and two table strings are each replaced by a third,
		' before expansion. ExpandModelString reports problems through FormError, which is checked
		' next.
		Parameters2.ReportData.InModel = UCase(Parameters2.ReportData.InModel)
		Parameters2.ReportData.InModel = ValueFormatter.ReplaceText(Parameters2.ReportData.InModel,StringTable.GetString(339021),StringTable.GetString(50054))
		Parameters2.ReportData.InModel = ValueFormatter.ReplaceText(Parameters2.ReportData.InModel,StringTable.GetString(327846),StringTable.GetString(50054))
		LogLinearModelHelpers.ExpandModelString(Parameters2.ReportData)

		If Len(Parameters2.ReportData.FormError) > 0 Then
			Parameters2.ErrorMessage = Parameters2.ReportData.FormError
			GoTo TooEarly
		End If

		' Bucket and SectionCount keep the raw values of cells 12 and 20, which also gate
		' WriteSummaryTable and the first BuildCrossTab below.
		Bucket = Grids(12).ParagraphValues(0)
		SectionCount = Grids(20).ParagraphValues(0)

		' These four settings also trigger CalculateAllSections, WriteRocCurve, WriteSensitivitySpecificityPlot and WriteSensitivityPlusSpecificityPlot
		' later, and the flag is set before data preparation.
		If (CBool((Grids(5).ParagraphValues(0) = 1) Or _
			  (Grids(128).ParagraphValues(0) = 1) Or _
			  (Grids(138).ParagraphValues(0) = 1) Or _
			  (Grids(139).ParagraphValues(0) = 1))) Then
			Parameters2.hasExtraFlag = 1
		Else
			Parameters2.hasExtraFlag = 0
		End If

		Attempts = 0

		If Grids(43).ParagraphValues(0) = 1 Then
			Parameters2.useNotesFlag = 1
		Else
			Parameters2.useNotesFlag = 0
		End If

		Parameters2.trendMode = 0

		ReportPrinter.ResetDocument(HeTestKind)


		' Bins is 1 when either cell 38 or cell 168 is on. Those are the same cells that later
		' select WriteBaseTerms and WriteExtendedTerms.
		If Grids(38).ParagraphValues(0) = 0 And _
			Grids(168).ParagraphValues(0) = 0 Then
			Bins = 0
		Else
			Bins = 1
		End If

		' Errors from PrepareData are not checked on their own. ErrorMessage is first tested after
		' BuildObservations, and again after RunSearch.
		PrepareData()
		BuildObservations()

		If Len(Parameters2.ErrorMessage) > 0 Then GoTo TooEarly

		RunSearch()

		If Len(Parameters2.ErrorMessage) > 0 Then GoTo TooEarly


		' The row labels are sized from the category count of Cat(0), which is available only
		' after the search. Each label is computed against the single target covariate.
		ReDim _rowLabels(Parameters2.ReportData.Cat(0).NumC)

		For ItemIndex = 1 To Parameters2.ReportData.Cat(0).NumC
			_rowLabels(ItemIndex) = CellWriter.ComputeLabel(Parameters2.ReportData.Cat(0).C(ItemIndex),Covariates(1),MaxDepth,0,"",Payload)
		Next ItemIndex


		HeTestKind.Ptt.Title = StringTable.GetString(855140)

		HeTestKind.Ptt.Line1a = StringTable.GetString(1108213)

		' The second title line shows the target's label and its Ref, wrapped in the same two
		' table strings used for the covariate list.
		HeTestKind.Ptt.Line1b = Parameters2.ReportData.VLab(Parameters2.targetVarIndex) & StringTable.GetString(37189) & Parameters2.ReportData.Vars(Parameters2.targetVarIndex).Ref & StringTable.GetString(36888)

		If Parameters2.numInteractions > 0 Then
			HeTestKind.Ptt.Line2a = StringTable.GetString(569377)
			HeTestKind.Ptt.Line2b = ReportName
		End If


		HeTestKind.Ptt.Line3a = StringTable.GetString(924)
		HeTestKind.Ptt.Line3b = StringTable.GetString(924)

		If Grids(36).ParagraphValues(0) = 1 Then FillSummaryTable()
		If Grids(37).ParagraphValues(0) = 1 Then WriteClassificationTable()

		' The summary and detail tables are skipped when modelCode is 0, whatever their cells say.
		If Grids(12).ParagraphValues(0) = 1 And Not (Parameters2.modelCode = 0) Then WriteSummaryTable()

		If Grids(127).ParagraphValues(0) = 1 And Not (Parameters2.modelCode = 0) Then WriteDetailTable()

		' WriteGroupTable can run up to three times, once each for ModelType 1, 2 and 3.
		If Grids(33).ParagraphValues(0) = 1 Then
			Parameters2.ModelType = 1
			WriteGroupTable()
		End If
		If Grids(34).ParagraphValues(0) = 1 Then
			Parameters2.ModelType = 2
			WriteGroupTable()
		End If
		If Grids(35).ParagraphValues(0) = 1 Then
			Parameters2.ModelType = 3
			WriteGroupTable()
		End If

		If Grids(187).ParagraphValues(0) = 1 Then ShowCoefficientLabels()
		If Grids(188).ParagraphValues(0) = 1 Then ShowCoefficientStrings()

		' The base and extended term sections are written only for modelCode 0.
		If Parameters2.modelCode = 0 Then
			If Grids(38).ParagraphValues(0) = 1 Then WriteBaseTerms()
			If Grids(168).ParagraphValues(0) = 1 Then WriteExtendedTerms()
		End If

		If Grids(20).ParagraphValues(0) = 1 Then
			Parameters2.ModelType = 1
			BuildCrossTab()
		End If
		' The second cross-tab also requires extraOrder > 0, which happens only when an extra term
		' was read from cell 6.
		If Grids(166).ParagraphValues(0) = 1 And Parameters2.extraOrder > 0 Then
			Parameters2.ModelType = 2
			BuildCrossTab()
		End If

		If Grids(5).ParagraphValues(0) = 1 Then
			CalculateAllSections()
		End If

		WriteModelOutput()


		' Value 4 writes both type 2 and type 3 diagnostics. Zero and unlisted values write
		' nothing. Cells 39 and 167 below follow the same pattern with types 4 to 6 and 14 to 16.
		Select Case Grids(13).ParagraphValues(0)
			Case 1
				Parameters2.ModelType = 1
				WriteDiagnosticRows()
			Case 2
				Parameters2.ModelType = 2
				WriteDiagnosticRows()
			Case 3
				Parameters2.ModelType = 3
				WriteDiagnosticRows()
			Case 4
				Parameters2.ModelType = 2
				WriteDiagnosticRows()
				Parameters2.ModelType = 3
				WriteDiagnosticRows()
		End Select

		Select Case Grids(39).ParagraphValues(0)
			Case 1
				Parameters2.ModelType = 4
				ProcessSlidingWindows()
			Case 2
				Parameters2.ModelType = 5
				ProcessSlidingWindows()
			Case 3
				Parameters2.ModelType = 6
				ProcessSlidingWindows()
			Case 4
				Parameters2.ModelType = 5
				ProcessSlidingWindows()
				Parameters2.ModelType = 6
				ProcessSlidingWindows()
		End Select

		Select Case Grids(167).ParagraphValues(0)
			Case 1
				Parameters2.ModelType = 14
				ProcessSlidingWindows()
			Case 2
				Parameters2.ModelType = 15
				ProcessSlidingWindows()
			Case 3
				Parameters2.ModelType = 16
				ProcessSlidingWindows()
			Case 4
				Parameters2.ModelType = 15
				ProcessSlidingWindows()
				Parameters2.ModelType = 16
				ProcessSlidingWindows()
		End Select

		' ModelType 7 reuses WriteDiagnosticRows for a separate section.
		If Grids(42).ParagraphValues(0) = 1 Then
			Parameters2.ModelType = 7
			WriteDiagnosticRows()
		End If

		If Grids(43).ParagraphValues(0) = 1 Then
			Parameters2.ModelType = 8
			ProcessActiveXGroups()
		End If

		If Grids(45).ParagraphValues(0) = 1 Then
			Parameters2.ModelType = 9
			ProcessExceptSkippedIndex()
		End If

		If Grids(46).ParagraphValues(0) = 1 Then
			Parameters2.ModelType = 10
			ProcessExceptSkippedIndex()
		End If

		' Attempts is zeroed here, so the check before WritePictureSection sees only what later steps
		' add.
		Attempts = 0


		If Grids(50).ParagraphValues(0) = 1 Then
			' Each scatter-plot group loops over the predictors that are active in _subModel. When
			' the intercept is on, index 1 is skipped.
			For GroupCount = 1 To _subModel.NumActiveXs
				Parameters2.ActiveVar = _subModel.ActiveIndex(GroupCount)
				If Not (((Parameters2.ReportData.Intercept = 1) And (Parameters2.ActiveVar = 1))) Then
					ProgressReporter.DoEvents()
					BuildScatterPlot(Parameters2.ActiveVar,3,104,105,9)
				End If
			Next GroupCount
		End If

		' The notes heading is appended before this group's plots. Parameters2.ModelType is set to
		' 0 here, while the plots themselves receive 0 as their second argument.
		If Grids(47).ParagraphValues(0) = 1 Then
			With _panelForm
				NoteWriter.AppendText(.RichTextBox_Notes,StringTable.GetString(1108240))
			End With
			Parameters2.ModelType = 0
			For GroupCount = 1 To _subModel.NumActiveXs
				Parameters2.ActiveVar = _subModel.ActiveIndex(GroupCount)
				If Not (((Parameters2.ReportData.Intercept = 1) And (Parameters2.ActiveVar = 1))) Then
					ProgressReporter.DoEvents()
					BuildScatterPlot(Parameters2.ActiveVar,0,108,109,9)
				End If
			Next GroupCount
		End If

		If Grids(51).ParagraphValues(0) = 1 Then
			With _panelForm
				NoteWriter.AppendText(.RichTextBox_Notes,StringTable.GetString(1108293))
			End With
			Parameters2.ModelType = 1
			For GroupCount = 1 To _subModel.NumActiveXs
				Parameters2.ActiveVar = _subModel.ActiveIndex(GroupCount)
				If Not (((Parameters2.ReportData.Intercept = 1) And (Parameters2.ActiveVar = 1))) Then
					ProgressReporter.DoEvents()
					BuildScatterPlot(Parameters2.ActiveVar,1,108,109,9)
				End If
			Next GroupCount
		End If

		If Grids(52).ParagraphValues(0) = 1 Then
			Parameters2.ModelType = 2
			With _panelForm
				NoteWriter.AppendText(.RichTextBox_Notes,StringTable.GetString(1108364))
			End With
			For GroupCount = 1 To _subModel.NumActiveXs
				Parameters2.ActiveVar = _subModel.ActiveIndex(GroupCount)
				If Not (((Parameters2.ReportData.Intercept = 1) And (Parameters2.ActiveVar = 1))) Then
					ProgressReporter.DoEvents()
					BuildScatterPlot(Parameters2.ActiveVar,2,108,109,9)
				End If
			Next GroupCount
		End If

		If Grids(128).ParagraphValues(0) = 1 Then WriteRocCurve()
		If Grids(138).ParagraphValues(0) = 1 Then WriteSensitivitySpecificityPlot()
		If Grids(139).ParagraphValues(0) = 1 Then WriteSensitivityPlusSpecificityPlot()

		' FirstSectionTitle is set to 1 just before the accumulated picture section is written.
		If Attempts > 0 Then
			HeTestKind.FirstSectionTitle = 1
			ReportPrinter.WritePictureSection(Attempts,Rows(19),19,19,3,GroupNames,Segment,Rows,_rulers,Sections,HeTestKind)
		End If

		' Slot reservation and the settings report run on every pass that reaches this point,
		' whichever sections were produced.
		ReportPrinter.ReserveSectionSlots(Repetitions,Segment,Sections,Rows)

		_panelForm.WriteProcSettingsReport(1,HeTestKind)


' CleanUp is reached either by falling through or by Resume from PROC_ERR. In both cases it
' refreshes the page display and restores the cursor.
CleanUp:
		ReportPrinter.RefreshPageDisplay(True)
		System.Windows.Forms.Cursor.Current = Cursors.Default

		Exit Sub
' The cursor is reset before the fatal-error display.
PROC_ERR:
		System.Windows.Forms.Cursor.Current = Cursors.Default
		StringSplitter.ShowFatalError()
		Resume CleanUp

' This exit restores the cursor and shows the stored message. It does not pass through CleanUp, so
' RefreshPageDisplay is not called on this path.
TooEarly:
		System.Windows.Forms.Cursor.Current = Cursors.Default
		MsgBox(Parameters2.ErrorMessage)

	End Sub


End Class
End Namespace
