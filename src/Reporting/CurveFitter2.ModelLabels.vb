' Builds the text forms of a polynomial fit model in two passes that share the class's fields.
' BuildModelLabels reads ten on/off term switches, records the chosen term numbers in
' FitType.FPT.Model1, sets the power maxima and row labels, and writes two model strings; in one
' of them, Mdl, each chosen term is tagged with a letter from B to K. BuildExpressionText then
' finds those letters in Mdl to decide which coefficients of FitType.FPT.Beta to print, so
' BuildModelLabels must run first. Scratch strings are cleared after each use.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class CurveFitter2
	
	Private Sub BuildModelLabels()
		'C
		'C  Find order of each variable for polynomials
		'C
		
		TermCount = 0
		' Slots 1 to 10 can hold term numbers and the next slot takes a closing 11, so eleven
		' entries (index 0 unused) always fit.
		ReDim FitType.FPT.Model1(11)
		RowLabels(1) = StringTable.GetString(926075)
		ExpressionTop = RowLabels(1)
		
		NegativeText = StringTable.GetString(28070)
		ExpressionLeft = StringTable.GetString(2626)
		UpperText = StringTable.GetString(28070)
		' MaxPower starts at 1, so it stays at least 1 even when no term is chosen, while the
		' other two maxima start at 0.
		FitType.FPT.MaxPower = 1
		MaxModelPower = 0
		MaxDeviation = 0
		For StepIndex = 1 To 10
			' Records 8 to 17 act as switches for terms 1 to 10, and any non-zero first value
			' selects the term.
			ParamIndex = CInt(ParamRecords(StepIndex + 7).ParagraphValues(0))
			If ParamIndex <> 0 Then
				TermCount = TermCount + 1
				' Terms 1 to 5 form the first group with power StepIndex, and terms 6 to 10 form a
				' second group with power StepIndex - 5. For example, choosing terms 2 and 7 gives
				' TermCount 2 and Model1 = 2, 7, 11, and it sets MaxPower, MaxModelPower and
				' MaxDeviation all to 2.
				If StepIndex <= 5 Then
					If StepIndex > FitType.FPT.MaxPower Then FitType.FPT.MaxPower = StepIndex
					If StepIndex > MaxModelPower Then MaxModelPower = StepIndex
					' Chr(65 + StepIndex) tags term n with a letter, B for 1 through K for 10, and
					' Chr(48 + power) appends the power digit.
					ExpressionLeft = ExpressionLeft & StringTable.GetString(433444) & Chr(65 + StepIndex) & StringTable.GetString(352848) & Chr(48 + StepIndex)
					ExpressionTop = ExpressionTop & StringTable.GetString(926080) & CStr(StepIndex) & StringTable.GetString(926085) & Chr(48 + StepIndex)
					' Row 1 holds the first label, so the label of the k-th chosen term goes to
					' row k + 1.
					RowLabels(TermCount + 1) = StringTable.GetString(2626) & CStr(StepIndex)
				Else
					If StepIndex - 5 > FitType.FPT.MaxPower Then FitType.FPT.MaxPower = StepIndex - 5
					If StepIndex - 5 > MaxDeviation Then MaxDeviation = StepIndex - 5
					NegativeText = NegativeText & StringTable.GetString(926090) & CStr(StepIndex - 5) & StringTable.GetString(926085) & Chr(48 + StepIndex - 5)
					RowLabels(TermCount + 1) = StringTable.GetString(2606) & CStr(StepIndex - 5)
					UpperText = UpperText & StringTable.GetString(433444) & Chr(65 + StepIndex) & StringTable.GetString(352848) & Chr(48 + StepIndex - 5)
				End If
				FitType.FPT.Model1(TermCount) = StepIndex
			End If
		Next StepIndex
		
		FitType.FPT.Mdl = StringTable.GetString(37189) & ExpressionLeft & StringTable.GetString(926095) & UpperText & StringTable.GetString(36888)
		UpperText = ""
		ExpressionLeft = ""
		FitType.FPT.Model = StringTable.GetString(37189) & ExpressionTop & StringTable.GetString(924485) & NegativeText & StringTable.GetString(36888)
		NegativeText = ""
		ExpressionTop = ""
		' A closing 11 follows the last chosen term number, and with no terms it lands in slot 1.
		FitType.FPT.Model1(TermCount + 1) = 11
		' The model strings are written before this check, so an empty selection still leaves them
		' set and only adds the error message.
		If (TermCount = 0) Then
			ErrorMessage = StringTable.GetString(926102)
			Exit Sub
		End If
		ProgressReporter.DoEvents()
		
	End Sub
	
	Private Sub BuildExpressionText()
		'
		'  Form the model
		'
		
		If (FormatMode = 2) Then
			ExpressionTop = CStr(CSng(FitType.FPT.Beta(1)))
		Else
			ExpressionTop = CStr(FitType.FPT.Beta(1))
		End If
		NegativeText = StringTable.GetString(28070)
		
		' ParamIndex keeps counting across both loops, so coefficients are read from Beta in the
		' order the terms were chosen: Beta(1) first, then the first group, then the second.
		ParamIndex = 1
		For StepIndex = 1 To 5
			' Letters B to F in Mdl mark first-group terms.
			If InStr(FitType.FPT.Mdl, Chr(65 + StepIndex)) > 0 Then
				ParamIndex = ParamIndex + 1
				' A negative value prints as its magnitude after its own joiner string. When
				' FormatMode is 2, the value is first cut to Single, which prints fewer digits.
				If (FitType.FPT.Beta(ParamIndex) < 0) Then
					If (FormatMode = 2) Then
						NumberText = Trim(CStr(System.Math.Abs(CSng(FitType.FPT.Beta(ParamIndex)))))
					Else
						NumberText = Trim(CStr(System.Math.Abs(FitType.FPT.Beta(ParamIndex))))
					End If
					' The power digit is appended only for powers above 1.
					If (StepIndex = 1) Then
						ExpressionTop = ExpressionTop & StringTable.GetString(924503) & NumberText & StringTable.GetString(926153)
					Else
						ExpressionTop = ExpressionTop & StringTable.GetString(924503) & NumberText & StringTable.GetString(926160) & Chr(48 + StepIndex)
					End If
				Else
					If (FormatMode = 2) Then
						NumberText = Trim(CStr(CSng(FitType.FPT.Beta(ParamIndex))))
					Else
						NumberText = Trim(CStr(FitType.FPT.Beta(ParamIndex)))
					End If
					If (StepIndex = 1) Then
						ExpressionTop = ExpressionTop & StringTable.GetString(924461) & NumberText & StringTable.GetString(926153)
					Else
						ExpressionTop = ExpressionTop & StringTable.GetString(924461) & NumberText & StringTable.GetString(926160) & Chr(48 + StepIndex)
					End If
				End If
			End If
		Next StepIndex
		
		ProgressReporter.DoEvents()
		For StepIndex = 1 To 5
			' Chr(70 + StepIndex) gives G to K, the second-group letters.
			If InStr(FitType.FPT.Mdl, Chr(70 + StepIndex)) > 0 Then
				ParamIndex = ParamIndex + 1
				If (FitType.FPT.Beta(ParamIndex) < 0) Then
					If (FormatMode = 2) Then
						NumberText = Trim(CStr(System.Math.Abs(CSng(FitType.FPT.Beta(ParamIndex)))))
					Else
						NumberText = Trim(CStr(System.Math.Abs(FitType.FPT.Beta(ParamIndex))))
					End If
					If (StepIndex = 1) Then
						NegativeText = NegativeText & StringTable.GetString(924503) & NumberText & StringTable.GetString(926153)
					Else
						NegativeText = NegativeText & StringTable.GetString(924503) & NumberText & StringTable.GetString(926160) & Chr(48 + StepIndex)
					End If
				Else
					If (FormatMode = 2) Then
						NumberText = Trim(CStr(CSng(FitType.FPT.Beta(ParamIndex))))
					Else
						NumberText = Trim(CStr(FitType.FPT.Beta(ParamIndex)))
					End If
					If (StepIndex = 1) Then
						NegativeText = NegativeText & StringTable.GetString(924461) & NumberText & StringTable.GetString(926153)
					Else
						NegativeText = NegativeText & StringTable.GetString(924461) & NumberText & StringTable.GetString(926160) & Chr(48 + StepIndex)
					End If
				End If
			End If
		Next StepIndex
		
		ProgressReporter.DoEvents()
		' NegativeText still equals its start value when no second-group term was found, and in
		' that case the expression is left unwrapped.
		If (NegativeText <> StringTable.GetString(28070)) Then
			ExpressionTop = StringTable.GetString(37189) & ExpressionTop & StringTable.GetString(926095) & NegativeText & StringTable.GetString(36888)
		End If
		NumberText = ""
		NegativeText = ""
		TranslationText = StringTable.GetString(37189) & FitType.FPT.LabTranX & StringTable.GetString(36888)
		ResultText = ValueFormatter.ResolveLabel(0, ExpressionTop, StringTable.GetString(3922), TranslationText)
		TranslationText = ""
		ResultText = StringTable.GetString(37189) & ResultText & StringTable.GetString(36888)
		ValueFormatter.TrimText(ResultText, StringTable.GetString(50054))
		ExpressionTop = ""
		
	End Sub
End Class
End Namespace
