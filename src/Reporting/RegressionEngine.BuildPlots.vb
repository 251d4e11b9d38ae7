' Fits a regression model from the settings grid and writes its report and plots, all inside
' BuildPlots. BuildPlots copies grid cells into fields shared across this partial class and checks
' the damping and shrink limits. It parses the dependent and independent term texts into one
' SignPattern table, then calls the observation, least-squares, iterative-fit and report helpers
' in a fixed order, since each one reads fields filled by the steps before it. Optional
' probability and scatter plots come last and are gathered into a picture section. Validation
' failures go to Label_109 and runtime errors to Label_105, and both then leave through Label_26.
Namespace Reporting
Partial Friend NotInheritable Class RegressionEngine

	Friend Sub BuildPlots(ByRef procNumber As Integer, ByRef cells As ReportTypes.CellRecord(), ByRef panel As FENBEFEN.PanelFrm)
		' Get the parameters that will be plotted.

		GridRuleSet = cells
		' These fields hold the grid and panel so the helper methods called later can read them
		' without parameters.
		NotesPanel = panel
		ReportPrinter.InitializeRuler(Report.TitleRuler)
		PlotRoutines.InitPlotParams(PlotParms)
		System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
		ReportSettings.RulerCounter = 0
		PlotParms.rt1 = 52
		Dim scanner As StringScanner
		Dim firstColumn, secondColumn As Integer
		FitArrayHelper.Initialize(2, ScatterPlots)
		Sigma2 = 1.192093E-07
		RawCells = New Object(ReportSettings.SheetColumnCount) {}
		ValueTypes = New DataTypes.ValueType(ReportSettings.SheetColumnCount) {}
		' Labels is indexed 1 to 7 by a transform number, which is a grid cell value plus one (see
		' YTransNo and Xtransnos).
		Labels(1) = StringTable.GetString(924253)
		Labels(2) = StringTable.GetString(924268)
		Labels(3) = StringTable.GetString(924275)
		Labels(4) = StringTable.GetString(924294)
		Labels(5) = StringTable.GetString(924305)
		Labels(6) = StringTable.GetString(3922)
		Labels(7) = StringTable.GetString(924320)

		'**** Error Trapping
		On Error GoTo Label_105
		'********* Check for probable error conditions.
		ValueTools.LoadMessages(procNumber, Messages)

		'YRoll
		DecimalPlaces = GridRuleSet(53).Values(0)
		' A cell value of 1 gives 0 decimal places, and any other value gives 2.
		If DecimalPlaces = 1 Then
			DecimalPlaces = 0
		Else
			DecimalPlaces = 2
		End If

		'Xtras
		MaxIter = SpecParser.ReadFirstValue(1, GridRuleSet(1).Values(0))
		Stride = GridRuleSet(52).Values(0)
		PlotParms.LabY = CellWriter.GetVariableName(Stride, 0, 0, MaxIter)
		' The cell is zero-based, so a cell value of 0 picks Labels(1).
		PlotParms.YTransNo = GridRuleSet(2).Values(0) + 1
		PlotParms.LabTranY = ValueFormatter.ResolveLabel(0, Labels(PlotParms.YTransNo), StringTable.GetString(3922), PlotParms.LabY)

		ObsCount = 0
		' This replaces the ValueTypes array allocated earlier from SheetColumnCount.
		ReDim ValueTypes(5)
		For LoopIndex = 1 To 5
			' Each pass reads a two-character slice of a table string as a grid row number, so
			' pass 3 reads characters 5 and 6. Only slots with a positive variable number are
			' counted, so ObsIndices and ValueTypes are packed from index 1 while PlotParms stays
			' indexed by slot.
			ActiveFlags(LoopIndex) = SpecParser.ReadFirstValue(0, GridRuleSet(Val(Mid(StringTable.GetString(924327), LoopIndex * 2 - 1, 2))).Values(0))
			If ActiveFlags(LoopIndex) > 0 Then
				ObsCount = ObsCount + 1
				ObsIndices(ObsCount) = ActiveFlags(LoopIndex)
				ValueTypes(ObsCount).VarNo = ActiveFlags(LoopIndex)
				PlotParms.Xtransnos(LoopIndex) = GridRuleSet(Val(Mid(StringTable.GetString(924348), LoopIndex * 2 - 1, 2))).Values(0) + 1
				PlotParms.LabXs(LoopIndex) = CellWriter.GetVariableName(Stride, 0, 0, ActiveFlags(LoopIndex))
				PlotParms.LabTranXs(LoopIndex) = ValueFormatter.ResolveLabel(0, Labels(PlotParms.Xtransnos(LoopIndex)), StringTable.GetString(3922), PlotParms.LabXs(LoopIndex))
			End If
		Next LoopIndex

		' Only element (1,1) of each array is filled here. It holds the raw term text that the
		' scanner parses later.
		Names2D = New String(3, 1) {}
		TermGrid = New String(3, 1) {}
		Names2D(1, 1) = GridRuleSet(13).Values(0)
		TermGrid(1, 1) = GridRuleSet(14).Values(0)

		RowCount = GridRuleSet(11).Values(0)
		PlotParms.Azero = MathHelper.ReadDouble(GridRuleSet(15).Values(0))
		PlotParms.Alpha = MathHelper.ReadDouble(GridRuleSet(54).Values(0))  'Alpha Level
		' An alpha outside the open interval (0, 1) falls back to 0.05, for example 1.5 or 0.
		If PlotParms.Alpha >= 1 Then PlotParms.Alpha = 0.05
		If PlotParms.Alpha <= 0 Then PlotParms.Alpha = 0.05
		Damping = MathHelper.ReadDouble(GridRuleSet(46).Values(0))
		DampDivisor = MathHelper.ReadDouble(GridRuleSet(47).Values(0))
		DampNumerator = MathHelper.ReadDouble(GridRuleSet(48).Values(0))
		Shrink = MathHelper.ReadDouble(GridRuleSet(49).Values(0))
		' Each damping setting must lie between 1E-09 and 1000. Shrink must lie between 0 and 100.
		' The first failing check sets ErrorMessage and skips the rest of the run.
		If Damping < 0.000000001 Or Damping > 1000 Then
			ErrorMessage = ReportSettings.MessageTexts(578)
			GoTo Label_109
		End If
		If DampNumerator < 0.000000001 Or DampNumerator > 1000 Then
			ErrorMessage = ReportSettings.MessageTexts(579)
			GoTo Label_109
		End If
		If DampDivisor < 0.000000001 Or DampDivisor > 1000 Then
			ErrorMessage = ReportSettings.MessageTexts(580)
			GoTo Label_109
		End If
		If Shrink < 0 Or Shrink > 100 Then
			ErrorMessage = ReportSettings.MessageTexts(581)
			GoTo Label_109
		End If
		' CInt rounds the value to the nearest integer, so a cell holding 4.6 gives 5.
		MaxStagnation = CInt(MathHelper.ReadDouble(GridRuleSet(50).Values(0)))
		VerboseFlag = GridRuleSet(56).Values(0)
		Group = GridRuleSet(57).Values(0)
		Height = GridRuleSet(58).Values(0)

		ProgressReporter.DoEvents()

		Level = SpecParser.ReadFirstValue(0, GridRuleSet(83).Values(0))
		Group2 = SpecParser.ReadFirstValue(0, GridRuleSet(84).Values(0))
		Slot = SpecParser.ReadFirstValue(0, GridRuleSet(85).Values(0))
		Bucket = SpecParser.ReadFirstValue(0, GridRuleSet(86).Values(0))
		' The sum of these four values is used as the section count passed to ReserveSectionSlots
		' near the end.
		Alt2 = Level + Group2 + Slot + Bucket

		Page = GridRuleSet(89).Values(0)
		Width = GridRuleSet(90).Values(0)
		Column = GridRuleSet(87).Values(0)
		Row = GridRuleSet(88).Values(0)
		PlotParms.NumFpts = CInt(MathHelper.ReadDouble(GridRuleSet(55).Values(0)))
		' A Y transform number of 6 (cell value 5) turns off the transformed-Y probability plot
		' and the transformed scatter plots.
		If PlotParms.YTransNo = 6 Then
			Width = 0
			Row = 0
			Kind = 0
		End If

		'**** Get Parameters
		ProgressReporter.DoEvents()

		' The dataset length is limited
		Seed = 75
		' A new scanner is made for each ReadTerms call. The first call returns the dependent term
		' count in PhaseIndex with ExponentMatrix, and the second returns the independent count in
		' Unit with SignMatrix.
		scanner = New StringScanner

		' Get the dependent variables
		Call scanner.ReadTerms(Seed, 1, 1, ActiveFlags, Names2D, StringTable.GetString(813089), PhaseIndex, ExponentMatrix, ErrorMessage)
		' Comparing with "" is true for any non-empty message.
		If ErrorMessage > "" Then GoTo Label_109

		' Get the independent variables (even if they are not numeric)
		scanner = New StringScanner
		Call scanner.ReadTerms(Seed, 1, 1, ActiveFlags, TermGrid, StringTable.GetString(813089), Unit, SignMatrix, ErrorMessage)
		If ErrorMessage > "" Then GoTo Label_109
		' With Seed at 75, 40 dependent terms plus 40 independent terms gives 80, which is
		' rejected.
		LastParm = PhaseIndex + Unit
		If LastParm > Seed Then
			ErrorMessage = StringTable.GetString(924369) & CStr(Seed)
			GoTo Label_109
		End If

		' Columns 1 to PhaseIndex copy the exponents. The next Unit columns hold the negated
		' signs, and row 0 is set to -1 to mark them. For example, with PhaseIndex 2 and Unit 3,
		' columns 3 to 5 are marked.
		ReDim SignPattern(4, LastParm)
		For LoopIndex = 1 To 4
			For ParmIndex = 1 To PhaseIndex
				SignPattern(LoopIndex, ParmIndex) = ExponentMatrix(LoopIndex, ParmIndex)
			Next ParmIndex
		Next LoopIndex
		For LoopIndex = 1 To 4
			For ParmIndex = 1 To Unit
				PrevParm = ParmIndex + PhaseIndex
				SignPattern(LoopIndex, PrevParm) = -SignMatrix(LoopIndex, ParmIndex)
				SignPattern(0, PrevParm) = -1
			Next ParmIndex
		Next LoopIndex
		' Both matrices are released because their contents now live in SignPattern.
		SignMatrix = Nothing
		ExponentMatrix = Nothing
		' One more than the term count, so the parameter arrays below have room for the extra
		' slot.
		PlotParms.NumParms = LastParm + 1
		CountObservations()
		If Len(ErrorMessage) > 0 Then GoTo Label_109

		'**** Calculate the statistics
		ProgressReporter.DoEvents()

		ReDim Solution(PlotParms.NumParms)
		ReDim SavedParms(PlotParms.NumParms)
		ReDim ParmStatus(PlotParms.NumParms)
		ReDim MaxBound(PlotParms.NumParms)
		ReDim UpperBound(PlotParms.NumParms)
		ReDim ParmNames(PlotParms.NumParms)
		ReDim TermsA(PlotParms.NumParms)
		ReDim XValues(PlotParms.NumObs)
		ReDim YValues(PlotParms.NumObs)
		PrepareObservations()
		If Len(ErrorMessage) > 0 Then GoTo Label_109

		ProgressReporter.DoEvents()
		SolveLeastSquares()
		If Len(ErrorMessage) > 0 Then GoTo Label_109
		'**** COMPUTE ADDITIONAL STATISTICS
		ProgressReporter.DoEvents()

		BuildParameterLabels()
		ProgressReporter.DoEvents()
		' Shifts each estimate up one index, starting at the top so that no value is overwritten
		' before it is copied. Estimates from marked columns are negated. With NumParms 6,
		' Solution(6) takes the old Solution(5), negated if SignPattern(0, 5) is nonzero.
		For LoopIndex = PlotParms.NumParms To 1 Step -1
			Solution(LoopIndex) = Solution(LoopIndex - 1)
			If SignPattern(0, LoopIndex - 1) Then
				Solution(LoopIndex) = -Solution(LoopIndex)
			End If
		Next LoopIndex
		' Slot 0 is cleared because its old value has already moved to slot 1.
		Solution(0) = 0

		'**** PRINT THE OUTPUT
		ReportPrinter.ResetDocument(Report)
		InitializeRulers()
		ReportSettings.PageLayout.PageBreakFlag = -1
		Report.Ptt.Title = Messages(1)
		Report.Ptt.Line1a = Messages(16)
		Report.Ptt.Line1b = ReportSettings.Columns(MaxIter)

		IterationCount = 0
		' Pass is NumParms capped at 3.
		If PlotParms.NumParms < 3 Then
			Pass = PlotParms.NumParms
		Else
			Pass = 3
		End If
		Report.FirstSectionTitle = 1
		BuildHeaderPage()
		InitialStep = 0

		ApplyParameterBounds()

		RunIterativeFit()

		If Len(ErrorMessage) > 0 Then GoTo Label_109

		ProgressReporter.DoEvents()

		' Runs after RunIterativeFit, so the statistics come from the fitted parameters.
		CurveFitRoutines.ComputeStatisticsFromMatrix(PlotParms, SymMatrix, Jacobian, Mean, DeltaVector, ParmStatus, InformationMatrix, Direction)

		BuildPlotLabels()
		ProgressReporter.DoEvents()

		WriteReport()
		ProgressReporter.DoEvents()

		BuildMatrixPage()
		ProgressReporter.DoEvents()

		WriteObservationReport()
		ProgressReporter.DoEvents()

		WriteObservations()
		ProgressReporter.DoEvents()

		'**** Plot first variable
		If Page Then
			If PlotParms.NumObs > 0 Then
				Dim titleY As String = StringTable.GetString(567891) & PlotParms.LabY
				Dim orderY(PlotParms.NumObs) As Integer
				' Values are copied in the order that orderY gives. Entries equal to -1.7E+308 are
				' left out, so countY can be less than NumObs.
				ArraySorter.RankIndices(PlotParms.NumObs, YValues, orderY)
				Dim countY As Integer = 0
				Dim valuesY(PlotParms.NumObs) As Double
				Dim obsY, posY As Integer
				For posY = 1 To PlotParms.NumObs
					obsY = orderY(posY)
					If YValues(obsY) <> -1.7E+308 Then
						countY = countY + 1
						valuesY(countY) = YValues(obsY)
					End If
				Next posY
				' Only the first countY entries of valuesY are filled, and countY is passed with
				' the array.
				Call PlotRenderer.CreateProbPlot(GridRuleSet(73), GridRuleSet(74), Stride, PlotParms.NumPlots, Headers, countY, valuesY, titleY, NotesPanel, 1, 0)
			End If
		End If

		ProgressReporter.DoEvents()
		If Width Then
			If PlotParms.NumObs > 0 Then
				Dim titleX As String = StringTable.GetString(567891) & PlotParms.LabTranY
				Dim orderX(PlotParms.NumObs) As Integer
				ArraySorter.RankIndices(PlotParms.NumObs, XValues, orderX)
				Dim countX As Integer = 0
				Dim valuesX(PlotParms.NumObs) As Double
				Dim obsX, posX As Integer
				For posX = 1 To PlotParms.NumObs
					obsX = orderX(posX)
					If XValues(obsX) <> -1.7E+308 Then
						countX = countX + 1
						valuesX(countX) = XValues(obsX)
					End If
				Next posX
				Call PlotRenderer.CreateProbPlot(GridRuleSet(105), GridRuleSet(106), Stride, PlotParms.NumPlots, Headers, countX, valuesX, titleX, NotesPanel, 1, 0)
			End If
		End If

		'plot grand mean raw data
		ProgressReporter.DoEvents()
		If Column Then
			' Columns 71 and 72 with DataType 1 are used for the raw-data plots. The transformed
			' pass below uses 101, 102 and DataType 2.
			firstColumn = 71 : secondColumn = 72
			PlotParms.DataType = 1
			PlotParms.InSp.Offset = 90
			PlotParms.LabY = PlotParms.LabXs(5)
			For Tick = 1 To 4
				' YVar is saved in Tries and set to MaxIter for this plot, then put back after
				' each slot.
				Tries = PlotParms.YVar
				PlotParms.YVar = MaxIter
				If ActiveFlags(Tick) > 0 Then
					PlotParms.XVar = ActiveFlags(Tick)
					PlotParms.LabX = PlotParms.LabXs(Tick)
					' Each slot passes its own pair of arrays. Slots whose flag is not positive
					' are skipped.
					Select Case (Tick)
						Case 1
							Call PlotRoutines.BuildScatterPlot(2, firstColumn, secondColumn, Stride, PlotParms.NumPlots, Lower, OpenX, YValues, XValues, Headers, PlotParms, GridRuleSet, NotesPanel)
						Case 2
							Call PlotRoutines.BuildScatterPlot(2, firstColumn, secondColumn, Stride, PlotParms.NumPlots, YWeights, Cov2, YValues, XValues, Headers, PlotParms, GridRuleSet, NotesPanel)
						Case 3
							Call PlotRoutines.BuildScatterPlot(2, firstColumn, secondColumn, Stride, PlotParms.NumPlots, Gamma, GammaB, YValues, XValues, Headers, PlotParms, GridRuleSet, NotesPanel)
						Case 4
							Call PlotRoutines.BuildScatterPlot(2, firstColumn, secondColumn, Stride, PlotParms.NumPlots, Delta2, Theta, YValues, XValues, Headers, PlotParms, GridRuleSet, NotesPanel)
					End Select
				End If
				PlotParms.YVar = Tries
			Next Tick
		End If

		ProgressReporter.DoEvents()
		If Row Then
			firstColumn = 101 : secondColumn = 102
			PlotParms.DataType = 2
			PlotParms.InSp.Offset = 90
			PlotParms.LabTranY = PlotParms.LabTranXs(5)
			For Tick = 1 To 4
				If ActiveFlags(Tick) > 0 Then
					PlotParms.XVar = ActiveFlags(Tick)
					PlotParms.LabTranX = PlotParms.LabTranXs(Tick)
					Select Case (Tick)
						Case 1
							Call PlotRoutines.BuildScatterPlot(2, firstColumn, secondColumn, Stride, PlotParms.NumPlots, Lower, OpenX, YValues, XValues, Headers, PlotParms, GridRuleSet, NotesPanel)
						Case 2
							Call PlotRoutines.BuildScatterPlot(2, firstColumn, secondColumn, Stride, PlotParms.NumPlots, YWeights, Cov2, YValues, XValues, Headers, PlotParms, GridRuleSet, NotesPanel)
						Case 3
							Call PlotRoutines.BuildScatterPlot(2, firstColumn, secondColumn, Stride, PlotParms.NumPlots, Gamma, GammaB, YValues, XValues, Headers, PlotParms, GridRuleSet, NotesPanel)
						Case 4
							Call PlotRoutines.BuildScatterPlot(2, firstColumn, secondColumn, Stride, PlotParms.NumPlots, Delta2, Theta, YValues, XValues, Headers, PlotParms, GridRuleSet, NotesPanel)
					End Select
				End If
			Next Tick
		End If

		'**** PUT THE GRAPHS TOGETHER
		ProgressReporter.DoEvents()
		' The picture section is written only when NumPlots is positive.
		If PlotParms.NumPlots > 0 Then
			Report.FirstSectionTitle = 1
			ReportPrinter.WritePictureSection(PlotParms.NumPlots, Messages(17), 17, 18, 8, Headers, SectionCount, Messages, Rulers, Sections, Report)
		End If

		ProgressReporter.DoEvents()

		ReportPrinter.ReserveSectionSlots(Alt2, SectionCount, Sections, Messages)
		NotesPanel.WriteProcSettingsReport(1, Report)
' This is the shared exit. Every path restores the default cursor and refreshes the page display
' here.
Label_26:
		ReportPrinter.RefreshPageDisplay(True)
		System.Windows.Forms.Cursor.Current = Cursors.Default
		Exit Sub
Label_105: 'Error
		System.Windows.Forms.Cursor.Current = Cursors.Default
		StringSplitter.ShowFatalError()
		' Resume clears the active error before going to the shared exit.
		Resume Label_26

Label_109: 'Error
		System.Windows.Forms.Cursor.Current = Cursors.Default
		MsgBox(ErrorMessage)
		' A plain GoTo is used here because this path raises no runtime error and so there is
		' nothing to resume.
		GoTo Label_26
	End Sub
End Class
End Namespace
