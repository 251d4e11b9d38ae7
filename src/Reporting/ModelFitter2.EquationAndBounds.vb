' Builds the text of a fitted model's equation, prepares observation counts before a fit, and pins
' bound-flagged parameters to their limits. BuildEquationText reads the Beta, Inn, Mult and Add
' arrays of FitParameters.FPT and passes the joined equation to ValueFormatter.TrimText through
' FinalReport. InitializeVariables fills ValueTypes and NumObs, and sets ErrorMessage when fewer
' than two observations are found. ApplyParameterBounds rewrites the FixedBound codes and copies
' each parameter's resulting Beta into StartBeta. The class-level fields CurrentTerm and
' ParamIndex serve as the loop counters in these methods.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class ModelFitter2

	Private Sub BuildEquationText()

		' The equation starts from the fitted intercept Beta(1), rounded to single precision under
		' option 2.
		If (OutputMode = 2) Then
			ModelText = CStr(CSng(FitParameters.FPT.Beta(1)))
		Else
			ModelText = CStr(FitParameters.FPT.Beta(1))
		End If

		SecondaryTermText = StringTable.GetString(28070)
		' Beta(1) is the intercept, so coefficients are numbered without gaps from 2 upward across
		' active slots only. For example, if Inn(1)=0 and Inn(2)=3, slot 2 uses Beta(2).
		ParamIndex = 1
		For CurrentTerm = 1 To 10
			' A positive Inn marks the slot as used and also selects its entry in InputLabels.
			If (FitParameters.FPT.Inn(CurrentTerm) > 0) Then
				ParamIndex = ParamIndex + 1
				TermBuffer = FitParameters.FPT.LabTranX
				If (FitParameters.FPT.Mult(CurrentTerm) <> 1.0!) Then
					TermBuffer = CStr(FitParameters.FPT.Mult(CurrentTerm)) + StringTable.GetString(193246) + FitParameters.FPT.LabTranX
				End If
				If (FitParameters.FPT.Add(CurrentTerm) <> 0.0!) Then
					TermBuffer = TermBuffer + StringTable.GetString(433444) & CStr(FitParameters.FPT.Add(CurrentTerm))
				End If
				If (TermBuffer <> FitParameters.FPT.LabTranX) Then
					TermBuffer = StringTable.GetString(37189) + TermBuffer + StringTable.GetString(36888)
				End If
				TermText = ValueFormatter.ResolveLabel(0, InputLabels(FitParameters.FPT.Inn(CurrentTerm)), StringTable.GetString(3922), TermBuffer)
				' Slots 1 to 5 build ModelText, and slots 6 to 10 build SecondaryTermText.
				If (CurrentTerm <= 5) Then
					' The sign comes from the joining string and the number from Abs, so a
					' negative coefficient is never printed with a second sign.
					If (FitParameters.FPT.Beta(ParamIndex) < 0) Then
						If (OutputMode = 2) Then
							ModelText = ModelText & StringTable.GetString(924503) & Trim(CStr(Abs(CSng(FitParameters.FPT.Beta(ParamIndex))))) & StringTable.GetString(924466) & TermText
						Else
							ModelText = ModelText & StringTable.GetString(924503) & Trim(CStr(Abs(FitParameters.FPT.Beta(ParamIndex)))) & StringTable.GetString(924466) & TermText
						End If
					Else
						If (OutputMode = 2) Then
							ModelText = ModelText & StringTable.GetString(924461) & Trim(CStr(Abs(CSng(FitParameters.FPT.Beta(ParamIndex))))) & StringTable.GetString(924466) & TermText
						Else
							ModelText = ModelText & StringTable.GetString(924461) & Trim(CStr(Abs(FitParameters.FPT.Beta(ParamIndex)))) & StringTable.GetString(924466) & TermText
						End If
					End If
				Else
					If (FitParameters.FPT.Beta(ParamIndex) < 0) Then
						If (OutputMode = 2) Then
							SecondaryTermText = SecondaryTermText & StringTable.GetString(924503) & Trim(CStr(Abs(CSng(FitParameters.FPT.Beta(ParamIndex))))) & StringTable.GetString(924466) & TermText
						Else
							SecondaryTermText = SecondaryTermText & StringTable.GetString(924503) & Trim(CStr(Abs(FitParameters.FPT.Beta(ParamIndex)))) & StringTable.GetString(924466) & TermText
						End If
					Else
						If (OutputMode = 2) Then
							SecondaryTermText = SecondaryTermText & StringTable.GetString(924461) & Trim(CStr(Abs(CSng(FitParameters.FPT.Beta(ParamIndex))))) & StringTable.GetString(924466) & TermText
						Else
							SecondaryTermText = SecondaryTermText & StringTable.GetString(924461) & Trim(CStr(Abs(FitParameters.FPT.Beta(ParamIndex)))) & StringTable.GetString(924466) & TermText
						End If
					End If
				End If
			End If
		Next CurrentTerm
		' The two halves are combined only when at least one secondary term was added.
		If (SecondaryTermText <> StringTable.GetString(28070)) Then
			ModelText = StringTable.GetString(37189) & ModelText & StringTable.GetString(926095) & SecondaryTermText & StringTable.GetString(36888)
		End If
		FinalReport = StringTable.GetString(37189) + ModelText + StringTable.GetString(36888)
		ValueFormatter.TrimText(FinalReport, StringTable.GetString(50054))
		ModelText = ""

	End Sub
	Private Sub ClearState()

	End Sub
	Private Sub InitializeVariables()

		' ValueTypes holds two variables, ParamRowCount and ModelIndex, and element 0 is left
		' unused.
		CountB = 2
		ReDim ValueTypes(CountB)
		ValueTypes(1).VarNo = ParamRowCount
		ValueTypes(2).VarNo = ModelIndex
		PrecisionDigits = CellWriter.GetCount()

		' IterationLimit ends as the largest count found. For counts of 10 for ModelIndex and 12
		' for ParamRowCount, it becomes 12.
		IterationLimit = CellWriter.CountObservations(ModelIndex, PrecisionDigits)
		For CurrentTerm = 1 To CountB
			SubBlock = CellWriter.CountObservations(ValueTypes(CurrentTerm).VarNo, PrecisionDigits)
			If (SubBlock > IterationLimit) Then IterationLimit = SubBlock
		Next CurrentTerm

		CountA = 1
		ReDim IndexList(CountA)
		CountA = 0
		IndexList(1) = ParamRowCount
		ParamRowCount = IndexList(1)
		FitParameters.FPT.LabX = ReportSettings.Columns(ParamRowCount)
		FitParameters.FPT.NumObs = IterationLimit
		' The fit needs at least two observations. Exit Sub leaves NumObs and LabX already set.
		If (FitParameters.FPT.NumObs < 2) Then
			ErrorMessage = StringTable.GetString(924684) : Exit Sub
		End If

	End Sub
	Private Sub ApplyParameterBounds()

		FitParameters.FPT.NumParmsNotMasked = FitParameters.FPT.NumParms
		For ParamIndex = 1 To FitParameters.FPT.NumParms
			' Any nonzero flag is first set to 1. It can then become -2 (pinned at the lower
			' bound), -1 (pinned at the upper bound) or 0 (released).
			If (FitParameters.FPT.FixedBound(ParamIndex) <> 0.0!) Then
				FitParameters.FPT.FixedBound(ParamIndex) = 1.0!
				FitParameters.FPT.NumParmsNotMasked = FitParameters.FPT.NumParmsNotMasked - 1
				If (FitParameters.FPT.Beta(ParamIndex) <= _lowerBounds(ParamIndex)) Then
					If (VerboseLevel = 1) Then ReportPrinter.WriteCells(TermLabels(ParamIndex) + StringTable.GetString(924721) & CStr(CSng(FitParameters.FPT.Beta(ParamIndex))) & StringTable.GetString(920361) & CStr(CSng(_lowerBounds(ParamIndex))), 0, ReportWriter)
					FitParameters.FPT.Beta(ParamIndex) = _lowerBounds(ParamIndex)
					FitParameters.FPT.FixedBound(ParamIndex) = -2.0!
				End If
				If (FitParameters.FPT.Beta(ParamIndex) >= UpperBounds(ParamIndex)) Then
					If (VerboseLevel = 1) Then ReportPrinter.WriteCells(TermLabels(ParamIndex) + StringTable.GetString(924721) & CStr(CSng(FitParameters.FPT.Beta(ParamIndex))) & StringTable.GetString(920361) & CStr(CSng(UpperBounds(ParamIndex))), 0, ReportWriter)
					' A parameter already pinned low that also meets the upper bound is released.
					' For example, with lower 5, upper 3 and Beta 4, Beta is raised to 5 with flag
					' -2, and since 5 >= 3 the flag becomes 0 and the count goes back up, while
					' Beta stays 5.
					If (FitParameters.FPT.FixedBound(ParamIndex) > -2.0!) Then
						FitParameters.FPT.Beta(ParamIndex) = UpperBounds(ParamIndex)
						FitParameters.FPT.FixedBound(ParamIndex) = -1.0!
					Else
						FitParameters.FPT.FixedBound(ParamIndex) = 0.0!
						FitParameters.FPT.NumParmsNotMasked = FitParameters.FPT.NumParmsNotMasked + 1
						If (VerboseLevel = 1) Then ReportPrinter.WriteCells(StringTable.GetString(924746) & TermLabels(ParamIndex) & StringTable.GetString(924779) & CStr(CSng(UpperBounds(ParamIndex))), 0, ReportWriter)
					End If
				End If
			End If
			' Every parameter, flagged or not, records its value after clamping.
			StartBeta(ParamIndex) = FitParameters.FPT.Beta(ParamIndex)
		Next ParamIndex

	End Sub
End Class
End Namespace
