' Builds the output for a set of computed scores: a scatter plot of two score columns, the
' per-case score cells, the page title lines, an optional error header and a probability value
' shown on the page. PlotScatterResults and FillDataCells call ComputeScores on demand when
' IsPrepared is 0, and stop if it leaves ErrorMessage non-empty. Both read ScoreMatrix row by
' case, keeping only cases whose SelectionFlags entry is 1. The first NumCols columns of
' ScoreMatrix form one block and the columns after NumCols form a second block. ComputeAxisScales
' may set ErrorNote, which PrintPageHeader prints only if it is already set when called.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class FactorAnalysisReport
#Region "Dimensioning Procedures"
	Private Sub PlotScatterResults()

		' Scores are computed lazily here, so this routine works whether or not ComputeScores has
		' run already.
		If IsPrepared = 0 Then
			Call ComputeScores()
			If Len(ErrorMessage) > 0 Then Exit Sub
		End If

		If SelectedCount < 1 Then Exit Sub

		' Modes 0 and 1 pass straight through, and any other PictureMode becomes size flag 9.
		Select Case PictureMode
			Case 0
				Document.PictureSizeFlag = 0
			Case 1
				Document.PictureSizeFlag = 1
			Case Else
				Document.PictureSizeFlag = 9
		End Select

		Dim SC As ScatterPlots.SpInParmsType
		With SC
			.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
			.VariableLabels = FactorOptions

			.EditInteractive = CInt(PlotSettings(SectionIndex).Arg(0))

			.Overlay = 0
			.NumGroups = 1
			' ReDim gives slots 0 to 1, and only slot 1 is filled because all points go into the
			' single group 1.
			ReDim .GroupName(.NumGroups)
			.GroupName(1) = StringTable.GetString(120110)
			.Labels.XVar = XLabelPrefix & Format(XVarIndex, "")
			.Labels.YVar = LabelPrefix & Format(YVarIndex, "")

			.DataLabelVar = 0
			.Labels.X = .Labels.XVar
			.Labels.Y = .Labels.YVar
			.Labels.T = StringTable.GetString(920309) & .Labels.Y & StringTable.GetString(560752) & .Labels.X
			.Labels.T1 = ""
			.Labels.T2 = ""
			.Labels.G = StringTable.GetString(111410)
			.OutMsg = StringTable.GetString(567933) & .Labels.Y & StringTable.GetString(560752) & .Labels.X

			.PlotSubType = PlotSettings(CurrentSection).PlotSubType
			.ShowRadiusPct = PlotSettings(CurrentSection).ShowRadiusPct
			.ShowAlpha = PlotSettings(CurrentSection).ShowAlpha
			.ShowNoInt = PlotSettings(CurrentSection).ShowNoInt

			'count number of valid rows
			.NumRows = NumCases

			' Sized for every case at 1-based positions, although only selected cases are stored,
			' packed from index 1 by PairIndex.
			Dim BKS(.NumRows) As ScatterPlots.PlotArrayType
			PairIndex = 0

			ProgressReporter.DoEvents()
			For ObsIndex = 1 To NumCases
				If SelectionFlags(ObsIndex) = 1 Then
					PairIndex += 1
					BKS(PairIndex).Text = ObsIndex.ToString
					BKS(PairIndex).W = 1
					BKS(PairIndex).F = 1
					BKS(PairIndex).Group = 1
					' X comes from the second block and Y from the first. For example, with
					' NumCols 3 and XVarIndex 2, X is read from column 5.
					BKS(PairIndex).X = ScoreMatrix(ObsIndex, NumCols + XVarIndex)
					BKS(PairIndex).Y = ScoreMatrix(ObsIndex, YVarIndex)
				End If
			Next ObsIndex
			ProgressReporter.DoEvents()

			' With no selected cases nothing is written. Otherwise NumRows shrinks from NumCases
			' to the count of filled entries.
			If PairIndex > 0 Then
				.NumRows = PairIndex
				Call PlotWriter2.WritePlot(SC, BKS, PlotSequence, Captions, PlotSettings(CurrentSection).Arg(0), _
				Panel)
			End If
			ProgressReporter.DoEvents()

		End With
	End Sub

	Private Sub FillDataCells()
		' Nothing to write when both widths sum to zero or less.
		If LabelWidth + GroupWidth <= 0 Then Exit Sub
		If IsPrepared = 0 Then
			Call ComputeScores()
			If Len(ErrorMessage) > 0 Then Exit Sub
		End If
		With Panel
			Call NoteWriter.AppendText(.RichTextBox_Notes, Messages(4))
		End With
		ProgressReporter.DoEvents()
		' ColIndex walks cases, which are the rows of ScoreMatrix.
		For ColIndex = 1 To NumCases
			For ItemIndex = 1 To GroupWidth
				' Items past NumCols are skipped. An unselected case still gets an empty text
				' cell, so every case row is written.
				If (ItemIndex <= NumCols) Then
					If SelectionFlags(ColIndex) = 1 Then
						Call CellWriter.WriteNumber(ScoreMatrix(ColIndex, ItemIndex), ColIndex, FactorsFull(ItemIndex).Var.VarNo)
					Else
						Call CellWriter.AddText("", ColIndex, FactorsFull(ItemIndex).Var.VarNo)
					End If
				End If
			Next ItemIndex
			For ItemIndex = 1 To LabelWidth
				If (ItemIndex <= NumCols) Then
					If SelectionFlags(ColIndex) = 1 Then
						' The second block is offset by NumCols and uses FactorsAux for the target
						' variable numbers.
						Call CellWriter.WriteNumber(ScoreMatrix(ColIndex, ItemIndex + NumCols), ColIndex, FactorsAux(ItemIndex).Var.VarNo)
					Else
						Call CellWriter.AddText("", ColIndex, FactorsAux(ItemIndex).Var.VarNo)
					End If
				End If
			Next ItemIndex
		Next ColIndex
		ProgressReporter.DoEvents()
	End Sub

	Private Sub BuildPageTitle()
		ReportSettings.PageLayout.CurrentPage = 0
		Document.Ptt.Title = Messages(1)
		Document.Ptt.Line1a = LabelPrefix & StringTable.GetString(920340)
		' Up to five names are joined with a separator. With more, only the first and last are
		' shown around a range marker, e.g. NumFactors 7 shows Factors(1) and Factors(7).
		If (NumFactors <= 5) Then
			For VarIndex = 1 To NumFactors
				CellText = ColumnWriter.FormatFactor(Factors(VarIndex), FactorOptions, 0)
				Document.Ptt.Line1b = Document.Ptt.Line1b & CellText
				If VarIndex < NumFactors Then
					Document.Ptt.Line1b = Document.Ptt.Line1b & StringTable.GetString(191313)
				End If
			Next VarIndex
			CellText = ""
		Else
			Line1PartA = ColumnWriter.FormatFactor(Factors(1), FactorOptions, 0)
			Line1PartB = ColumnWriter.FormatFactor(Factors(NumFactors), FactorOptions, 0)
			Document.Ptt.Line1b = Line1PartA & StringTable.GetString(920361) & Line1PartB
			Line1PartA = ""
			Line1PartB = ""
		End If
		Document.Ptt.Line2a = XLabelPrefix & StringTable.GetString(920340)
		ProgressReporter.DoEvents()
		If (NumObservations <= 5) Then
			' Factors holds three consecutive ranges: 1 to NumFactors, then the next
			' NumObservations entries, then the rest up to NumVariables.
			For VarIndex = NumFactors + 1 To NumFactors + NumObservations
				CellText = ColumnWriter.FormatFactor(Factors(VarIndex), FactorOptions, 0)
				Document.Ptt.Line2b = Document.Ptt.Line2b & CellText
				If VarIndex < NumFactors + NumObservations Then
					Document.Ptt.Line2b = Document.Ptt.Line2b & StringTable.GetString(191313)
				End If
			Next VarIndex
			CellText = ""
		Else
			Line1PartA = ColumnWriter.FormatFactor(Factors(NumFactors + 1), FactorOptions, 0)
			Line1PartB = ColumnWriter.FormatFactor(Factors(NumObservations + NumFactors), FactorOptions, 0)
			Document.Ptt.Line2b = Line1PartA & StringTable.GetString(920361) & Line1PartB
			Line1PartA = ""
			Line1PartB = ""
		End If
		ProgressReporter.DoEvents()
		If (NumSelectedVars > 0) Then
			Document.Ptt.Line3a = StringTable.GetString(920370)
			If (NumSelectedVars <= 5) Then
				' Third range, printed only when NumSelectedVars is positive.
				For VarIndex = NumObservations + NumFactors + 1 To NumVariables
					CellText = ColumnWriter.FormatFactor(Factors(VarIndex), FactorOptions, 0)
					Document.Ptt.Line3b = Document.Ptt.Line3b & CellText
					If VarIndex < NumVariables Then
						Document.Ptt.Line3b = Document.Ptt.Line3b & StringTable.GetString(191313)
					End If
				Next VarIndex
				CellText = ""
			Else
				Line1PartA = ColumnWriter.FormatFactor(Factors(NumObservations + NumFactors + 1), FactorOptions, 0)
				Line1PartB = ColumnWriter.FormatFactor(Factors(NumVariables), FactorOptions, 0)
				' The range text here wraps Messages(24) in another separator instead of the
				' marker used in the other two lines.
				Document.Ptt.Line3b = Line1PartA & StringTable.GetString(50054) & Messages(24) & StringTable.GetString(50054) & Line1PartB
				Line1PartA = ""
				Line1PartB = ""
			End If
		End If
	End Sub

	Private Sub PrintPageHeader()
		' Only prints when an error note exists, followed by a blank line.
		If Len(ErrorNote) > 0 Then
			Call ReportPrinter.WriteCells(StringTable.GetString(920393), 0, Document)
			Call ReportPrinter.WriteCells(ErrorNote, 0, Document)

			Call ReportPrinter.WriteBlankLine(Document)
		End If
	End Sub

	Private Sub ComputeAxisScales()
		ProgressReporter.DoEvents()
		Scale1 = PctDiff * RemainingCount
		' Subtracts the smaller of NumFactors and NumObservations. For example, CaseCount 50,
		' NumSelectedVars 2, NumFactors 3 and NumObservations 4 give 50 - 2 - 3 - 1 = 44.
		If (NumFactors < NumObservations) Then
			Tolerance = CaseCount - NumSelectedVars - NumFactors - 1.0
		Else
			Tolerance = CaseCount - NumSelectedVars - NumObservations - 1.0
		End If
		LowerBound = (Math.Abs(PctDiff - RemainingCount) - 1.0) / 2.0
		UpperBound = (Tolerance - PctDiff - 1) / 2
		If (PctDiff < RemainingCount) Then
			AverageDiff = PctDiff : SampleMean = RemainingCount
		Else
			AverageDiff = RemainingCount : SampleMean = PctDiff
		End If

		MeanValue = (Scale1 - 2.0) / 4.0
		TotalWeight = Tolerance - (PctDiff - RemainingCount + 1.0) / 2.0
		Threshold = PctDiff * PctDiff + RemainingCount * RemainingCount - 5.0
		' A non-positive denominator falls back to Threshold 1 instead of taking a square root.
		If (Threshold > 0.0) Then
			Threshold = Math.Sqrt((Scale1 * Scale1 - 4.0) / Threshold)
		Else
			Threshold = 1.0
		End If
		MinLimit = Scale1
		MaxLimit = TotalWeight * Threshold - 2.0 * MeanValue
		If (Threshold > 0.0) Then
			' For a positive CurrentValue, r = CurrentValue^(1/Threshold) and the cutoff is (1 -
			' r)/r scaled by MaxLimit/MinLimit. For example, 0.25 with Threshold 2 gives r 0.5 and
			' a ratio of 1. A negative CurrentValue sets ErrorNote and a zero cutoff.
			If (CurrentValue > 0.0) Then
				CutoffLower = CurrentValue ^ (1.0 / Threshold)
				CutoffLower = (1.0 - CutoffLower) / CutoffLower * (MaxLimit / MinLimit)
			ElseIf (CurrentValue = 0.0) Then
				CutoffLower = 0.0
			Else
				CutoffLower = 0.0
				ErrorNote = StringTable.GetString(920498)
			End If
		Else
			CutoffLower = 0.0
		End If
		' Clamping keeps every value passed to FCdf at zero or above.
		If (CutoffLower < 0.0) Then CutoffLower = 0.0
		If (MinLimit < 0.0) Then MinLimit = 0.0
		If (MaxLimit < 0.0) Then MaxLimit = 0.0
		ResidualSum = MinLimit
		TotalVariance = MaxLimit
		' The result is the complement of FCdf at the cutoff, with MinLimit and MaxLimit as its
		' two parameters.
		DisplayScale = 1.0 - NormalDistribution.FCdf(CutoffLower, ResidualSum, TotalVariance)
	End Sub
#End Region
End Class
End Namespace
