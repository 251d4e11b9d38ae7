' Reads paired values of two numeric variables and a text subject variable, groups the pairs by
' subject, and derives repeated-measures agreement statistics for the differences and for each
' method. Control runs from a row scan that fills per-subject arrays in _subjects, through
' per-subject and pooled means, into a within/between sum-of-squares split, and then into several
' interval constructions for the bias and the limits of agreement. Many aggregates in _analysis
' are running sums, so they are reset just before the pass that adds into them. Results are copied
' into _analysis.Agr by MeanDiffType and LoaCiType, and the replicate plot is built only when
' _frameHeight is nonzero.
Imports Microsoft.VisualBasic.CompilerServices
Imports FENBEFEN
Imports FENBEFEN.Enums

Namespace Reporting
Partial Friend NotInheritable Class BlandAltmanAnalysis

	''' <summary>
	''' NumSubjects and NumMeasurements are only incremented here, never reset, so the scan expects
	''' them at zero on entry; _subjects must already have room for every subject number the scan
	''' assigns.
	''' </summary>
	Private Sub ComputeAgreement()

		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim l As Integer
		Dim SubjectName As Object
		Dim SubjectNo As Integer
		Dim dx As Double
		Dim dy As Double
		Dim dMeanSqDev As Double
		Dim dMeanSqDev2 As Double

		Dim X As Double
		Dim Y As Double
		Dim D As Double

		Dim F2 As Double
		Dim F3 As Double

		' The subject is read as text from the first highlighted variable, and X and Y as numbers
		' from the first entries of their variable lists; all these lists are used 1-based.
		_subjectValue.VarNo = _highlightIndices(1)
		_subjectValue.InternalType = _InternalType.Text
		_xValue.VarNo = _xVarNumbers(1)
		_yValue.VarNo = _yVarNumbers(1)
		_xValue.InternalType = _InternalType.Numeric
		_yValue.InternalType = _InternalType.Numeric

		_analysis.VarName1 = CellWriter.GetVariableName(_variableLabels, 0, 0, _xVarNumbers(1))
		_analysis.VarName2 = CellWriter.GetVariableName(_variableLabels, 0, 0, _yVarNumbers(1))

		' Sized by NumRows so that every allowed row could be a new subject; index 0 is never
		' filled.
		Dim strSubjectNames(_analysis.NumRows) As String
		_analysis.D.Nobs = 0

		For _selectedIndex = 1 To _analysis.NumRows
			'Are We at a 1000 ?
			If ((_selectedIndex Mod 1000) = 0) Then
				' Every 1000th row yields to the UI and appends the row number to the notes as
				' progress.
				ProgressReporter.DoEvents()
				NoteWriter.AppendText(_panel.RichTextBox_Notes, _
				 StringTable.GetString(570922) & _selectedIndex)
			End If

			'Check For Excluding Rows
			If FilterEngine.IsRowAllowed(_selectedIndex) Then

				'Set Variable Row Positions
				_xValue.Row = _selectedIndex
				_yValue.Row = _selectedIndex
				_subjectValue.Row = _selectedIndex
				_pendingValue = CellWriter.GetValue(_xValue)
				_lastSelection = CellWriter.GetValue(_yValue)

				' The subject cell is passed through a member of Strings chosen by name at run
				' time, and the result becomes the key that groups rows into subjects.
				SubjectName = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {CellWriter.GetValue(_subjectValue)}, Nothing, Nothing, Nothing)
				'Reset SubjectNumber to zero
				SubjectNo = 0

				' A row counts only when both measurements and the subject are present; otherwise
				' it adds nothing to any count or sum.
				If Not _xValue.IsMissing And Not _yValue.IsMissing And Not _subjectValue.IsMissing Then
					'Find Subject Number
					If _analysis.NumSubjects = 0 Then
						_analysis.NumSubjects = 1
						strSubjectNames(_analysis.NumSubjects) = SubjectName
						SubjectNo = 1
					Else
						' Linear search over the names seen so far, so subject numbers follow
						' first appearance.
						For i = 1 To _analysis.NumSubjects
							If strSubjectNames(i) = SubjectName Then
								'Found It
								SubjectNo = i
								Exit For
							End If
						Next i


						' Example: subjects A, B, A in three rows give A=1 and B=2, and the third
						' row joins subject 1.
						If (SubjectNo = 0) Then
							'New Subject Name
							_analysis.NumSubjects = _analysis.NumSubjects + 1
							strSubjectNames(_analysis.NumSubjects) = SubjectName
							SubjectNo = _analysis.NumSubjects
						End If

					End If

					' Each pair is appended at index mi of the subject's X1, X2 and Diff arrays,
					' which grow by one with ReDim Preserve. The three counts always rise
					' together, so X.mi, Y.mi and D.mi stay equal. Diff is x minus y: x=10, y=7
					' stores 3.
					With _subjects(SubjectNo)
						' Counts two per pair, so the arrays sized from it below hold twice the
						' pair count until they are trimmed after the flattening loop.
						_analysis.NumMeasurements = _analysis.NumMeasurements + 2 '2 more measurements
						.SubjectNo = SubjectNo
						.Subject = SubjectName
						' Sums restart at zero when a subject receives its first pair.
						If .X.mi = 0 Then
							.X.Sum = 0
							.Y.Sum = 0
							.D.Sum = 0
						End If
						.X.mi = .X.mi + 1
						.Y.mi = .Y.mi + 1
						.D.mi = .D.mi + 1
						ReDim Preserve .X1(.X.mi)
						ReDim Preserve .X2(.Y.mi)
						ReDim Preserve .Diff(.D.mi)
						.X1(.X.mi) = _pendingValue
						.X2(.Y.mi) = _lastSelection
						.Diff(.D.mi) = MathHelper.AddMath(_pendingValue, -_lastSelection)
						.X.Sum = MathHelper.AddMath(.X.Sum, .X1(.X.mi))
						.Y.Sum = MathHelper.AddMath(.Y.Sum, .X2(.Y.mi))
						.D.Sum = MathHelper.AddMath(.D.Sum, .Diff(.D.mi))
					End With
				End If
			End If
		Next _selectedIndex
		' Trims _subjects to index 0 plus one slot per subject found.
		ReDim Preserve _subjects(_analysis.NumSubjects)
		_repeatCount = _analysis.NumSubjects

		_analysis.D.MeanOfMeans = 0
		_analysis.X.MeanOfMeans = 0
		_analysis.Y.MeanOfMeans = 0

		' MeanOfMeans adds unweighted subject means, while GrandMean adds raw sums that are later
		' divided by the pair count. Example: diffs {2,4} and {6} give MeanOfMeans (3+6)/2 = 4.5
		' but GrandMean 12/3 = 4.
		For j = 1 To _analysis.NumSubjects
			With _subjects(j)
				If .X.mi > 0 Then .X.Mean = .X.Sum / .X.mi
				If .Y.mi > 0 Then .Y.Mean = .Y.Sum / .Y.mi
				If .D.mi > 0 Then .D.Mean = .D.Sum / .D.mi
				_analysis.D.MeanOfMeans = _analysis.D.MeanOfMeans + .D.Mean
				_analysis.X.MeanOfMeans = _analysis.X.MeanOfMeans + .X.Mean
				_analysis.Y.MeanOfMeans = _analysis.Y.MeanOfMeans + .Y.Mean
				_analysis.D.GrandCount = _analysis.D.GrandCount + .D.mi
				_analysis.D.Nobs = _analysis.D.Nobs + .D.mi
				_analysis.D.GrandMean = _analysis.D.GrandMean + .D.Sum
				_analysis.X.GrandCount = _analysis.X.GrandCount + .X.mi
				_analysis.X.Nobs = _analysis.X.Nobs + .D.mi
				_analysis.X.GrandMean = _analysis.X.GrandMean + .X.Sum
				_analysis.Y.GrandCount = _analysis.Y.GrandCount + .Y.mi
				_analysis.Y.Nobs = _analysis.Y.Nobs + .D.mi
				_analysis.Y.GrandMean = _analysis.Y.GrandMean + .Y.Sum
			End With
		Next
		' With no subjects the means of means stay zero and no division happens.
		If _analysis.NumSubjects > 0 Then
			_analysis.D.MeanOfMeans = _analysis.D.MeanOfMeans / _analysis.NumSubjects
			_analysis.X.MeanOfMeans = _analysis.X.MeanOfMeans / _analysis.NumSubjects
			_analysis.Y.MeanOfMeans = _analysis.Y.MeanOfMeans / _analysis.NumSubjects
		End If
		If _analysis.D.GrandCount > 0 Then
			_analysis.D.GrandMean = _analysis.D.GrandMean / _analysis.D.GrandCount
		Else
			_analysis.D.GrandMean = 0
		End If
		If _analysis.X.GrandCount > 0 Then
			_analysis.X.GrandMean = _analysis.X.GrandMean / _analysis.X.GrandCount
		Else
			_analysis.X.GrandMean = 0
		End If
		If _analysis.Y.GrandCount > 0 Then
			_analysis.Y.GrandMean = _analysis.Y.GrandMean / _analysis.Y.GrandCount
		Else
			_analysis.Y.GrandMean = 0
		End If


		' Sized by NumMeasurements, which is twice the number of pairs.
		ReDim _residuals(_analysis.NumMeasurements)
		ReDim _percentiles(_analysis.NumMeasurements)
		ReDim _tableCells(_analysis.NumMeasurements)
		ReDim _bufferedRows(_analysis.NumMeasurements)
		ReDim _differences(_analysis.NumMeasurements)
		ReDim _sampleIndices(_analysis.NumMeasurements)
		ReDim _labels(_analysis.NumMeasurements)
		' M1, M2 and Diff are reset here because their SumSquares accumulate in the flattening
		' loop.
		HypothesisTests.ResetMeanStats(_analysis.M1)
		HypothesisTests.ResetMeanStats(_analysis.M2)
		HypothesisTests.ResetMeanStats(_analysis.Diff)

		' Sum, Count, SSR, DFE and the mi sums are added to by the next loop, so they must start
		' at zero.
		With _analysis.D
			.Sum = 0
			.Count = 0
			.SSR = 0
			.MSSR = 0
			.DFE = 0
			.SSI = 0
			.MSSI = 0
			.Sum_mi = 0
			.Sum_mi2 = 0
			.Sum_miInv = 0
		End With

		With _analysis.X
			.Sum = 0
			.Count = 0
			.SSR = 0
			.MSSR = 0
			.DFE = 0
			.SSI = 0
			.MSSI = 0
			.Sum_mi = 0
			.Sum_mi2 = 0
			.Sum_miInv = 0
		End With

		With _analysis.Y
			.Sum = 0
			.Count = 0
			.SSR = 0
			.MSSR = 0
			.DFE = 0
			.SSI = 0
			.MSSI = 0
			.Sum_mi = 0
			.Sum_mi2 = 0
			.Sum_miInv = 0
		End With

		X = 0
		Y = 0
		D = 0

		' The second pass pools within-subject scatter: each value is measured against its own
		' subject mean, SSR sums the subjects' SSE, and DFE adds mi-1 per subject. A subject with
		' one pair adds nothing to DFE. The inner loop bound .X.mi also serves Y and D because the
		' counts are equal.
		For k = 1 To _analysis.NumSubjects
			With _subjects(k)
				.D.SSE = 0 'SS error
				.X.SSE = 0 'SS error
				.Y.SSE = 0 'SS error
				For l = 1 To .X.mi
					'Statistics
					_analysis.D.Sum = _analysis.D.Sum + .Diff(l)
					_analysis.D.Count = _analysis.D.Count + 1
					.D.SSE = .D.SSE + WeightedSquaredDiff(1, .Diff(l), .D.Mean)

					'Statistics
					_analysis.X.Sum = _analysis.X.Sum + .X1(l)
					_analysis.X.Count = _analysis.X.Count + 1
					.X.SSE = .X.SSE + WeightedSquaredDiff(1, .X1(l), .X.Mean)

					'Statistics
					_analysis.Y.Sum = _analysis.Y.Sum + .X2(l)
					_analysis.Y.Count = _analysis.Y.Count + 1
					.Y.SSE = .Y.SSE + WeightedSquaredDiff(1, .X2(l), .Y.Mean)
				Next l
				_analysis.D.SSR = _analysis.D.SSR _
				+ .D.SSE
				_analysis.X.SSR = _analysis.X.SSR _
				+ .X.SSE
				_analysis.Y.SSR = _analysis.Y.SSR _
				+ .Y.SSE
				_analysis.D.DFE = _analysis.D.DFE + (.D.mi - 1)
				_analysis.X.DFE = _analysis.X.DFE + (.X.mi - 1)
				_analysis.Y.DFE = _analysis.Y.DFE + (.Y.mi - 1)
				' Example: subjects with mi 2 and 1 give Sum_mi 3, Sum_mi2 5 and Sum_miInv 1.5.
				_analysis.D.Sum_mi = _analysis.D.Sum_mi _
				 + .D.mi
				_analysis.D.Sum_mi2 = _analysis.D.Sum_mi2 _
				 + (.D.mi * .D.mi)
				If .D.mi > 0 Then _analysis.D.Sum_miInv = _analysis.D.Sum_miInv + (1 / .D.mi)


				'Unconditional
				_analysis.X.Sum_mi = _analysis.X.Sum_mi _
				+ .X.mi
				_analysis.X.Sum_mi2 = _analysis.X.Sum_mi2 _
				 + (.X.mi * .X.mi)
				If .X.mi > 0 Then _analysis.X.Sum_miInv = _analysis.X.Sum_miInv + (1 / .X.mi)
				'Unconditional
				_analysis.Y.Sum_mi = _analysis.Y.Sum_mi _
				+ .Y.mi
				_analysis.Y.Sum_mi2 = _analysis.Y.Sum_mi2 _
				 + (.Y.mi * .Y.mi)
				If .Y.mi > 0 Then _analysis.Y.Sum_miInv = _analysis.Y.Sum_miInv + (1 / .Y.mi)

				'Unconditional
				dx = .X.Mean - _analysis.X.MeanOfMeans
				dy = .Y.Mean - _analysis.Y.MeanOfMeans
				X = X + (dx * dx)
				Y = Y + (dy * dy)
				D = D + (dx * dy)
			End With
		Next k

		' Corr is set only when both sums exceed _lowerLimit; otherwise it keeps whatever value it
		' had.
		If ((X > _lowerLimit) And (Y > _lowerLimit)) Then
			_analysis.Corr = D / Math.Sqrt(X * Y)
		End If


		' MSSR is the within-subject mean square; it is zero when every subject has only one pair.
		If _analysis.D.DFE > 0 Then
			_analysis.D.MSSR = _
				_analysis.D.SSR / _analysis.D.DFE
		Else
			_analysis.D.MSSR = 0
		End If


		' Lambda is (N²-Σmi²)/((n-1)N). Example: mi 2 and 1 give N=3 and (9-5)/(1·3) = 4/3; with m
		' pairs for every subject it equals m. It falls back to 1 with one subject or no pairs.
		dMeanSqDev2 = _analysis.D.Nobs * _analysis.D.Nobs - _analysis.D.Sum_mi2
		dMeanSqDev = (_analysis.NumSubjects - 1) _
		* _analysis.D.Nobs
		If dMeanSqDev > 0 Then
			_analysis.D.Lambda = dMeanSqDev2 / dMeanSqDev
		Else
			_analysis.D.Lambda = 1
		End If
		' Lambdaa is the mean of 1/mi: mi 2 and 1 give (0.5+1)/2 = 0.75.
		_analysis.D.Lambdaa = _analysis.D.Sum_miInv / _analysis.NumSubjects

		If _analysis.X.DFE > 0 Then
			_analysis.X.MSSR = _
				_analysis.X.SSR / _analysis.X.DFE
		Else
			_analysis.X.MSSR = 0
		End If


		' X and Y repeat the difference calculation; their Nobs were summed from D.mi, which
		' equals their own counts.
		dMeanSqDev2 = _analysis.X.Nobs * _analysis.X.Nobs - _analysis.X.Sum_mi2
		dMeanSqDev = (_analysis.NumSubjects - 1) _
		* _analysis.X.Nobs
		If dMeanSqDev > 0 Then
			_analysis.X.Lambda = dMeanSqDev2 / dMeanSqDev
		Else
			_analysis.X.Lambda = 1
		End If
		_analysis.X.Lambdaa = _analysis.X.Sum_miInv / _analysis.NumSubjects

		If _analysis.Y.DFE > 0 Then
			_analysis.Y.MSSR = _
				_analysis.Y.SSR / _analysis.Y.DFE
		Else
			_analysis.Y.MSSR = 0
		End If


		dMeanSqDev2 = _analysis.Y.Nobs * _analysis.Y.Nobs - _analysis.Y.Sum_mi2
		dMeanSqDev = (_analysis.NumSubjects - 1) _
		* _analysis.Y.Nobs
		If dMeanSqDev > 0 Then
			_analysis.Y.Lambda = dMeanSqDev2 / dMeanSqDev
		Else
			_analysis.Y.Lambda = 1
		End If
		_analysis.Y.Lambdaa = _analysis.Y.Sum_miInv / _analysis.NumSubjects


		' SSI weights each subject-mean deviation from GrandMean by its count, while SSIa gives
		' every subject weight 1 around MeanOfMeans.
		_analysis.D.SSI = 0
		_analysis.X.SSI = 0
		_analysis.Y.SSI = 0
		_analysis.D.SSIa = 0
		_analysis.X.SSIa = 0
		_analysis.Y.SSIa = 0
		For k = 1 To _analysis.NumSubjects
			With _subjects(k)
				_analysis.D.SSI = _analysis.D.SSI + WeightedSquaredDiff(.D.mi, .D.Mean, _analysis.D.GrandMean)
				_analysis.D.SSIa = _analysis.D.SSIa + WeightedSquaredDiff(1, .D.Mean, _analysis.D.MeanOfMeans)
				_analysis.X.SSI = _analysis.X.SSI + WeightedSquaredDiff(.X.mi, .X.Mean, _analysis.X.GrandMean)
				_analysis.X.SSIa = _analysis.X.SSIa + WeightedSquaredDiff(1, .X.Mean, _analysis.X.MeanOfMeans)
				_analysis.Y.SSI = _analysis.Y.SSI + WeightedSquaredDiff(.Y.mi, .Y.Mean, _analysis.Y.GrandMean)
				_analysis.Y.SSIa = _analysis.Y.SSIa + WeightedSquaredDiff(1, .Y.Mean, _analysis.Y.MeanOfMeans)
			End With
		Next k

		' Both mean squares use n-1 between-subject degrees of freedom; with one subject they are
		' not assigned here.
		If _analysis.NumSubjects > 1 Then
			'Conditional
			F2 = _analysis.NumSubjects - 1
			_analysis.D.MSSI = _analysis.D.SSI / F2
			'Conditional
			_analysis.X.MSSI = _analysis.X.SSI / F2
			_analysis.Y.MSSI = _analysis.Y.SSI / F2
			_analysis.D.MSSIa = _analysis.D.SSIa / F2
			_analysis.X.MSSIa = _analysis.X.SSIa / F2
			_analysis.Y.MSSIa = _analysis.Y.SSIa / F2
		End If

		'Original Bland and Altman
		'-------------------------
		'For Differences
		_analysis.D.Sigma2_dw = _analysis.D.MSSR
		' The between-subject component is (MSSI-MSSR)/Lambda, floored at zero. Example: MSSI 5,
		' MSSR 2, Lambda 1.5 give 2, so Sigma2_d = 4.
		_analysis.D.BC.Value = _analysis.D.GrandMean
		If _analysis.D.Lambda > 0 Then
			_analysis.D.Sigma2_dI = (_analysis.D.MSSI - _analysis.D.Sigma2_dw) / _analysis.D.Lambda
			If _analysis.D.Sigma2_dI < 0 Then
				_analysis.D.Sigma2_dI = 0
			End If
		Else
			_analysis.D.Sigma2_dI = 0
		End If
		_analysis.D.Sigma2_d = _analysis.D.Sigma2_dw + _analysis.D.Sigma2_dI
		With _analysis.D
			' VarB is the bias variance (σw² + σI²·Σmi²/N)/N.
			.VarB = (.Sigma2_dw + .Sigma2_dI * .Sum_mi2 / .Nobs) / .Nobs
		End With
		' F2 and F3 are reused as scratch for the within and between terms that feed Var_Sigma2_d,
		' with N-n and n-1 degrees of freedom.
		F2 = 1 - 1 / _analysis.D.Lambda
		F2 = F2 * _analysis.D.Sigma2_dw

		F3 = _analysis.D.MSSI / _analysis.D.Lambda

		'Liu Chen Smith Zelterman
		'------------------------
		With _analysis.D
			.Var_Sigma2_d = 2 * (F2 * F2 / (.Nobs - _analysis.NumSubjects) _
			+ F3 * F3 / (_analysis.NumSubjects - 1))
			' The variance of σ² is converted to a variance of σ by dividing by 4σ².
			.Var_Sigma_d = .Var_Sigma2_d / (4 * .Sigma2_d)
			.Var_LoA = .VarB _
			+ .ZMult * .ZMult * .Var_Sigma_d

			.Sigma_d = Math.Sqrt(.Sigma2_d)
			.BC.SD = Math.Sqrt(.VarB)
			' The limits are bias ± ZMult·σ, and both limits share one SD. Example: bias 1, σ 2,
			' ZMult 1.96 give -2.92 and 4.92.
			.BC.LCL = .BC.Value - .BC.SD * .ZCIAlpha
			.BC.UCL = .BC.Value + .BC.SD * .ZCIAlpha
			.LoA_Lower.SD = Math.Sqrt(.Var_LoA)
			.LoA_Upper.SD = .LoA_Lower.SD

			.LoA_Lower.Value = .BC.Value - .ZMult * .Sigma_d
			.LoA_Upper.Value = .BC.Value + .ZMult * .Sigma_d
			.LoA_Lower.LCL = .LoA_Lower.Value - .ZCIAlpha * .LoA_Lower.SD
			.LoA_Lower.UCL = .LoA_Lower.Value + .ZCIAlpha * .LoA_Lower.SD
			.LoA_Upper.LCL = .LoA_Upper.Value - .ZCIAlpha * .LoA_Lower.SD
			.LoA_Upper.UCL = .LoA_Upper.Value + .ZCIAlpha * .LoA_Lower.SD
		End With


		'Alternative Bland and Altman described by Lam
		'---------------------------------------------
		With _analysis.D
			' This path is centred on the unweighted MeanOfMeans and uses Lambdaa in place of
			' Lambda.
			.BCa.Value = .MeanOfMeans

			.Sigma2_dwa = .MSSR
			.Sigma2_dIa = .MSSIa - .Lambdaa * .Sigma2_dwa
			.Sigma2_da = .Sigma2_dwa + .Sigma2_dIa
			If .Sigma2_dI < 0 Then
				.Sigma2_dI = 0
			End If

			' The bias variance here is the unweighted between-subject mean square over n.
			.VarBa = .MSSIa / _analysis.NumSubjects
			F2 = 1 - _analysis.D.Lambdaa
			F2 = F2 * _analysis.D.MSSR

			F3 = _analysis.D.MSSIa
			.Var_Sigma2_da = 2 * (F2 * F2 / (.Nobs - _analysis.NumSubjects) _
			 + F3 * F3 / (_analysis.NumSubjects - 1))
			.Var_Sigma_da = .Var_Sigma2_da / (4 * .Sigma2_da)
			.Var_LoAa = .VarBa _
			+ .ZMult * .ZMult * .Var_Sigma_da

			ComputeMeanInterval( _
				_analysis.CIAlpha, _
				_analysis.NumSubjects, _
				.MeanOfMeans, _
				.Sigma2_da, _
				.Sigma_da, _
		 .BCa.LCL, .BCa.UCL)


			.Sigma_da = Math.Sqrt(.Sigma2_da)
			.BCa.SD = Math.Sqrt(.VarBa)
			' The bias interval is a normal one built from the square root of VarBa.
			.BCa.LCL = .BCa.Value - .BCa.SD * .ZCIAlpha
			.BCa.UCL = .BCa.Value + .BCa.SD * .ZCIAlpha
			.LoAa_Lower.SD = Math.Sqrt(.Var_LoAa)
			.LoAa_Upper.SD = .LoAa_Lower.SD
			.LoAa_Lower.Value = .BCa.Value - .ZMult * .Sigma_da
			.LoAa_Upper.Value = .BCa.Value + .ZMult * .Sigma_da
			.LoAa_Lower.LCL = .LoAa_Lower.Value - .ZCIAlpha * .LoAa_Lower.SD
			.LoAa_Lower.UCL = .LoAa_Lower.Value + .ZCIAlpha * .LoAa_Lower.SD
			.LoAa_Upper.LCL = .LoAa_Upper.Value - .ZCIAlpha * .LoAa_Lower.SD
			.LoAa_Upper.UCL = .LoAa_Upper.Value + .ZCIAlpha * .LoAa_Lower.SD
		End With


		'Zou,Donner Finney Variance Estimates
		'------------------------------------
		'Zou,Donner Equation B.1, B.2 (Boonstra)
		With _analysis.D.B
			' F equals Lambda's formula, and the chi-square quantiles are taken at α/2 and 1-α/2.
			' Each degree-of-freedom case that is zero uses 1 in place of the quantiles.
			.n = _analysis.NumSubjects
			.Nobs = _analysis.D.Nobs
			.Sum_mi2 = _analysis.D.Sum_mi2
			.B = _analysis.D.GrandMean
			.MSSI = _analysis.D.MSSI
			.MSSR = _analysis.D.MSSR
			If .n - 1 > 0 Then
				.F = (.Nobs * .Nobs - .Sum_mi2) _
				 / (.Nobs * (.n - 1))
				.Chi2n1a = NormalDistribution.InvChiStat(_analysis.CIAlpha / 2, .n - 1)
				.Chi2n1a1 = NormalDistribution.InvChiStat(1 - _analysis.CIAlpha / 2, .n - 1)
			Else
				.F = 1
				.Chi2n1a = 1
				.Chi2n1a1 = 1
			End If
			If .Nobs - .n > 0 Then
				.Chi2Nna = NormalDistribution.InvChiStat(_analysis.CIAlpha / 2, .Nobs - .n)
				.Chi2Nna1 = NormalDistribution.InvChiStat(1 - _analysis.CIAlpha / 2, .Nobs - .n)
			Else
				.Chi2Nna = 1
				.Chi2Nna1 = 1
			End If
			.S2dw = .MSSR
			' S2di is the between-subject variance, and VB is the bias variance, built from the
			' same terms as VarB.
			.S2di = (.MSSI - .S2dw) / .F
			.VB = .S2dw / .Nobs + .S2di * .Sum_mi2 / (.Nobs * .Nobs)
			.Za = Math.Abs(NormalDistribution.ComputeNormalQuantile(_analysis.CIAlpha / 2))
			.Zb = _analysis.D.ZMult
			'Zou,Donner confidence limit
			.H1 = .MSSI / .F
			.L1 = (.n - 1) * .MSSI / .Chi2n1a1 / .F
			.U1 = (.n - 1) * .MSSI / .Chi2n1a / .F
			.H2 = (1 - 1 / .F) * .MSSR
			.L2 = .H2 * (.Nobs - .n) / .Chi2Nna1
			.U2 = .H2 * (.Nobs - .n) / .Chi2Nna
			.H3 = .H1 + .H2
			.L3 = .H3 - Math.Pow((Math.Pow(.H1 - .L1, 2) + Math.Pow(.H2 - .L2, 2)) _
					, 0.5)
			.U3 = .H3 + Math.Pow((Math.Pow(.H1 - .U1, 2) + Math.Pow(.H2 - .U2, 2)) _
					, 0.5)
			.H4 = .B 'sbeta ()
			.L4 = .H4 - .Za * Math.Sqrt(Math.Abs(.VB))
			.U4 = .H4 + .Za * Math.Sqrt(Math.Abs(.VB))
			.H5 = .Zb * Math.Sqrt(.H3)
			.L5 = .Zb * Math.Sqrt(.L3)
			.U5 = .Zb * Math.Sqrt(.U3)
			' H6 subtracts H5, so H5's upper limit sets H6's lower margin. H7's limits mirror H6's
			' margins: H6 -3, L6 -4, U6 -2.5 and H7 5 give L7 4.5 and U7 6.
			.H6 = .H4 - .H5 'sbeta(2)-sbeta(1)
			.L6 = .H6 - Math.Pow((Math.Pow(.H4 - .L4, 2) + Math.Pow(.H5 - .U5, 2)) _
					, 0.5)
			.U6 = .H6 + Math.Pow((Math.Pow(.H4 - .U4, 2) + Math.Pow(.H5 - .L5, 2)) _
					, 0.5)
			.H7 = .H4 + .H5 'sbeta(2)
			.L7 = .H7 + .H6 - .U6
			.U7 = .H7 + .H6 - .L6
		End With

		'Modified Zou,Donner Variance Estimates
		'--------------------------------------
		'Modified (Smeeth,Bartlett,Bankart)
		'Zou,Donner Equation B.1, B.2
		With _analysis.D.Ba
			' This block centres on MeanOfMeans and MSSIa, and F is n over Σ(1/mi): mi 2 and 1
			' give 2/1.5 ≈ 1.33.
			.n = _analysis.NumSubjects
			.Nobs = _analysis.D.Nobs
			.Sum_miInv = _analysis.D.Sum_miInv
			.B = _analysis.D.MeanOfMeans
			.MSSI = _analysis.D.MSSIa
			.MSSR = _analysis.D.MSSR
			If .Sum_miInv > 0 Then
				.F = .n / .Sum_miInv
			Else
				.F = 1
			End If
			' One subject leaves no between-subject degrees of freedom, and 1 avoids an invalid
			' quantile.
			If .n - 1 > 0 Then
				.Chi2n1a = NormalDistribution.InvChiStat(_analysis.CIAlpha / 2, .n - 1)
				.Chi2n1a1 = NormalDistribution.InvChiStat(1 - _analysis.CIAlpha / 2, .n - 1)
			Else
				.Chi2n1a = 1
				.Chi2n1a1 = 1
			End If
			If .Nobs - .n > 0 Then
				.Chi2Nna = NormalDistribution.InvChiStat(_analysis.CIAlpha / 2, .Nobs - .n)
				.Chi2Nna1 = NormalDistribution.InvChiStat(1 - _analysis.CIAlpha / 2, .Nobs - .n)
			Else
				.Chi2Nna = 1
				.Chi2Nna1 = 1
			End If
			.S2dw = .MSSR
			' The between term subtracts MSSR times the mean of 1/mi. VB adds S2dw·Σ(1/mi)/n² and
			' S2di/n.
			.S2di = .MSSI - .MSSR * .Sum_miInv / .n
			.VB = .S2dw * (.Sum_miInv / Math.Pow(.n, 2)) + .S2di / .n
			.Za = Math.Abs(NormalDistribution.ComputeNormalQuantile(_analysis.CIAlpha / 2))
			.Zb = _analysis.D.ZMult
			'Zou,Donner confidence limit
			.H1 = .MSSI
			.L1 = (.n - 1) * .MSSI / .Chi2n1a1
			.U1 = (.n - 1) * .MSSI / .Chi2n1a
			.H2 = (1 - 1 / .F) * .MSSR
			.L2 = .H2 * (.Nobs - .n) / .Chi2Nna1
			.U2 = .H2 * (.Nobs - .n) / .Chi2Nna
			.H3 = .H1 + .H2
			.L3 = .H3 - Math.Pow((Math.Pow(.H1 - .L1, 2) + Math.Pow(.H2 - .L2, 2)) _
					, 0.5)
			.U3 = .H3 + Math.Pow((Math.Pow(.H1 - .U1, 2) + Math.Pow(.H2 - .U2, 2)) _
					, 0.5)
			.H4 = .B 'sbeta ()
			.L4 = .H4 - .Za * Math.Sqrt(Math.Abs(.VB))
			.U4 = .H4 + .Za * Math.Sqrt(Math.Abs(.VB))
			.H5 = .Zb * Math.Sqrt(.H3)
			.L5 = .Zb * Math.Sqrt(.L3)
			.U5 = .Zb * Math.Sqrt(.U3)
			.H6 = .H4 - .H5 'sbeta(2)-sbeta(1)
			.L6 = .H6 - Math.Pow((Math.Pow(.H4 - .L4, 2) + Math.Pow(.H5 - .U5, 2)) _
					, 0.5)
			.U6 = .H6 + Math.Pow((Math.Pow(.H4 - .U4, 2) + Math.Pow(.H5 - .L5, 2)) _
					, 0.5)
			.H7 = .H4 + .H5 'sbeta(2)
			.L7 = .H7 + .H6 - .U6
			.U7 = .H7 + .H6 - .L6
		End With

		'For X
		'----------
		_analysis.X.Sigma2_dw = _analysis.X.MSSR
		' X uses the same variance split, and ComputeMeanInterval fills its bias limits from the
		' pair-weighted grand mean.
		If _analysis.X.Lambda > 0 Then
			_analysis.X.Sigma2_dI = (_analysis.X.MSSI - _analysis.X.Sigma2_dw) / _analysis.X.Lambda
			If _analysis.X.Sigma2_dI < 0 Then
				_analysis.X.Sigma2_dI = 0
			End If
		Else
			_analysis.X.Sigma2_dI = 0
		End If
		_analysis.X.Sigma2_d = _analysis.X.Sigma2_dw + _analysis.X.Sigma2_dI
		ComputeMeanInterval( _
		 _analysis.CIAlpha, _
		 _analysis.NumSubjects, _
		 _analysis.X.GrandMean, _
		 _analysis.X.Sigma2_d, _
		 _analysis.X.Sigma_d, _
		 _analysis.X.BC.LCL, _analysis.X.BC.UCL)

		'Alternative Method
		_analysis.X.Sigma2_dwa = _analysis.X.MSSR
		_analysis.X.Sigma2_dIa = _analysis.X.MSSIa - _analysis.X.Lambdaa * _analysis.X.Sigma2_dwa
		_analysis.X.Sigma2_da = _analysis.X.Sigma2_dwa + _analysis.X.Sigma2_dIa
		If _analysis.X.Sigma2_dI < 0 Then
			_analysis.X.Sigma2_dI = 0
		End If
		ComputeMeanInterval( _
		 _analysis.CIAlpha, _
		 _analysis.NumSubjects, _
		 _analysis.X.MeanOfMeans, _
		 _analysis.X.Sigma2_da, _
		 _analysis.X.Sigma_da, _
		 _analysis.X.BCa.LCL, _analysis.X.BCa.UCL)


		'For Y
		'----------
		_analysis.Y.Sigma2_dw = _analysis.Y.MSSR
		' Y follows the X steps exactly.
		If _analysis.Y.Lambda > 0 Then
			_analysis.Y.Sigma2_dI = (_analysis.Y.MSSI - _analysis.Y.Sigma2_dw) / _analysis.Y.Lambda
			If _analysis.Y.Sigma2_dI < 0 Then
				_analysis.Y.Sigma2_dI = 0
			End If
		Else
			_analysis.Y.Sigma2_dI = 0
		End If
		_analysis.Y.Sigma2_d = _analysis.Y.Sigma2_dw + _analysis.Y.Sigma2_dI
		ComputeMeanInterval( _
		 _analysis.CIAlpha, _
		 _analysis.NumSubjects, _
		 _analysis.Y.GrandMean, _
		 _analysis.Y.Sigma2_d, _
		 _analysis.Y.Sigma_d, _
		 _analysis.Y.BC.LCL, _analysis.Y.BC.UCL)

		'Alternative Method
		_analysis.Y.Sigma2_dwa = _analysis.Y.MSSR
		_analysis.Y.Sigma2_dIa = _analysis.Y.MSSIa - _analysis.Y.Lambdaa * _analysis.Y.Sigma2_dwa
		_analysis.Y.Sigma2_da = _analysis.Y.Sigma2_dwa + _analysis.Y.Sigma2_dIa
		If _analysis.Y.Sigma2_dI < 0 Then
			_analysis.Y.Sigma2_dI = 0
		End If
		ComputeMeanInterval( _
		 _analysis.CIAlpha, _
		 _analysis.NumSubjects, _
		 _analysis.Y.MeanOfMeans, _
		 _analysis.Y.Sigma2_da, _
		 _analysis.Y.Sigma_da, _
		 _analysis.Y.BCa.LCL, _analysis.Y.BCa.UCL)


		' Flattens the pairs into 1-based arrays in subject order, so i ends at the pair count.
		' The sums of squares are taken around the pooled grand means.
		i = 0
		For j = 1 To _analysis.NumSubjects
			With _subjects(j)
				For k = 1 To .X.mi
					i = i + 1
					_residuals(i) = .X1(k)
					_percentiles(i) = .X2(k)
					_tableCells(i) = .X1(k)
					_bufferedRows(i) = .X2(k)
					_differences(i) = .Diff(k)
					_sampleIndices(i) = .SubjectNo
					_labels(i) = .Subject
					_analysis.M1.SumSquares = _analysis.M1.SumSquares + WeightedSquaredDiff(1, .X1(k), _analysis.X.GrandMean)
					_analysis.M2.SumSquares = _analysis.M2.SumSquares + WeightedSquaredDiff(1, .X2(k), _analysis.Y.GrandMean)
					_analysis.Diff.SumSquares = _analysis.Diff.SumSquares + WeightedSquaredDiff(1, .Diff(k), _analysis.D.GrandMean)
				Next k
			End With
		Next j
		_repeatCount = _analysis.NumSubjects
		' Every pair feeds the two methods' summaries and the differences', about the pooled means.
		_analysis.M1.N = i
		_analysis.M2.N = i
		_analysis.Diff.N = i
		_analysis.M1.Mean = _analysis.X.GrandMean
		_analysis.M2.Mean = _analysis.Y.GrandMean
		_analysis.Diff.Mean = _analysis.D.GrandMean


		' Adds the stock legend at index 80 to the notes.
		NoteWriter.AppendText(_panel.RichTextBox_Notes, _legends(80))

		_chartTitle = ""
		_dataFile = ""
		_exportPath = ""
		' Trims the arrays from twice the pair count down to the pair count. Only _residuals,
		' _percentiles and _differences are sorted. _tableCells, _bufferedRows, _sampleIndices and
		' _labels stay in subject order, so after sorting they no longer line up with the sorted
		' arrays.
		If _analysis.M1.N > 0 Then
			ReDim Preserve _residuals(CInt(_analysis.M1.N))
			ReDim Preserve _tableCells(CInt(_analysis.M1.N))
			ReDim Preserve _bufferedRows(CInt(_analysis.M1.N))
			ArraySorter.SortArray(CInt(_analysis.M1.N), _residuals)

			ReDim Preserve _percentiles(CInt(_analysis.M2.N))
			ProgressReporter.DoEvents()
			ArraySorter.SortArray(CInt(_analysis.M2.N), _percentiles)
			ProgressReporter.DoEvents()
			ReDim Preserve _differences(CInt(_analysis.Diff.N))
			ArraySorter.SortArray(CInt(_analysis.Diff.N), _differences)
			ProgressReporter.DoEvents()
		End If

		' Alpha must be set before the limits are computed.
		_analysis.M1.Alpha = _analysis.CIAlpha
		_analysis.M2.Alpha = _analysis.CIAlpha
		_analysis.Diff.Alpha = _analysis.CIAlpha
		HypothesisTests.ComputeMeanLimits(_analysis.M1)
		HypothesisTests.ComputeMeanLimits(_analysis.M2)
		HypothesisTests.ComputeMeanLimits(_analysis.Diff)

		'Difference Methods
		AgreementCalculator.DifferenceMethods( _
		 _analysis.M1, _
		 _analysis.M2, _
		 _analysis.Diff, _
		 _analysis.Eq, _
		 _analysis.Agr)


		' MeanDiffType picks the bias source, and LoaCiType picks where the limit intervals come
		' from. Any other value leaves these Agr fields as DifferenceMethods left them.
		Select Case _analysis.MeanDiffType
			Case eBAEvalStatType.e_BCa
				With _analysis.Agr
					.DiffMean = _analysis.D.BCa.Value
					.DiffMeanLCL = _analysis.D.BCa.LCL
					.DiffMeanUCL = _analysis.D.BCa.UCL
					Select Case _analysis.LoaCiType
						' e_Smeeth takes its limit intervals from the Ba triples 6 and 7, while
						' e_BCa uses the normal intervals around the unweighted limits.
						Case eLoaCIType.e_Smeeth
							.LowLimit = _analysis.D.LoAa_Lower.Value
							.LowLimitLCL = _analysis.D.Ba.L6
							.LowLimitUCL = _analysis.D.Ba.U6
							.UpLimit = _analysis.D.LoAa_Upper.Value
							.UpLimitLCL = _analysis.D.Ba.L7
							.UpLimitUCL = _analysis.D.Ba.U7
						Case eLoaCIType.e_BCa
							.LowLimit = _analysis.D.LoAa_Lower.Value
							.LowLimitLCL = _analysis.D.LoAa_Lower.LCL
							.LowLimitUCL = _analysis.D.LoAa_Lower.UCL
							.UpLimit = _analysis.D.LoAa_Upper.Value
							.UpLimitLCL = _analysis.D.LoAa_Upper.LCL
							.UpLimitUCL = _analysis.D.LoAa_Upper.UCL
					End Select

				End With
			' e_BC pairs with the pair-weighted results and the B triples.
			Case eBAEvalStatType.e_BC
				With _analysis.Agr
					.DiffMean = _analysis.D.BC.Value
					.DiffMeanLCL = _analysis.D.BC.LCL
					.DiffMeanUCL = _analysis.D.BC.UCL
					Select Case _analysis.LoaCiType
						Case eLoaCIType.e_Smeeth
							.LowLimit = _analysis.D.LoA_Lower.Value
							.LowLimitLCL = _analysis.D.B.L6
							.LowLimitUCL = _analysis.D.B.U6
							.UpLimit = _analysis.D.LoA_Upper.Value
							.UpLimitLCL = _analysis.D.B.L7
							.UpLimitUCL = _analysis.D.B.U7
						Case eLoaCIType.e_BCa
							.LowLimit = _analysis.D.LoA_Lower.Value
							.LowLimitLCL = _analysis.D.LoA_Lower.LCL
							.LowLimitUCL = _analysis.D.LoA_Lower.UCL
							.UpLimit = _analysis.D.LoA_Upper.Value
							.UpLimitLCL = _analysis.D.LoA_Upper.LCL
							.UpLimitUCL = _analysis.D.LoA_Upper.UCL
					End Select
				End With
		End Select

		' Marks the agreement results as filled.
		_analysis.Agr.DataFlag = 1

		' The plot is built only when a frame height is set.
		If _frameHeight <> 0 Then
			BuildReplicatePlot()
			ProgressReporter.DoEvents()
		End If
	End Sub

End Class
End Namespace
