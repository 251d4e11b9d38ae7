' Derives the standard deviations that a multi-stage comparison of two means uses at each stage,
' then finds two boundary probabilities by bisection. ComputeBoundaries reads the settings held in
' _looks(0) and the observed M1/M2 standard deviations of stages 1 to NumStages. It fills
' Sig1K/Sig2K and the Sig1Stg/Sig2Stg rows, and _looks(0) serves as both the settings row and the
' summary row. SolveBounds calls FindDeltaBound repeatedly, halving an interval on (0, 1) until
' f(j) crosses zero, once for each of two components. It reports one minus each root and their
' maximum.
Option Strict Off
Option Explicit On
Imports Reporting
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa
	
	''' <summary>
	''' Must run before anything reads Sig1Stg/Sig2Stg of stages 1 to NumStages, because it
	''' re-creates those arrays with ReDim and drops their earlier contents. Index NumStages of each
	''' stage row is set by SigKType, and lower indexes by SigStgType.
	''' </summary>
	Private Sub ComputeBoundaries()
		
		Dim i As Integer
		Dim j As Integer
		Dim Stage As Integer
		Dim NumStages As Integer
		Dim NumStagesData As Integer
		
		NumStages = _looks(0).NumStages
		NumStagesData = 0
		For i = 1 To NumStages
			' NumStagesData ends as the highest stage where both observed SDs are positive, not
			' the count of such stages. With positive SDs at stages 1 and 3 it is 3. With no such
			' stage it stays 0, and later fallbacks then read _looks(0)'s own SDs.
			If _looks(i).M1.StdDev > 0 And _looks(i).M2.StdDev > 0 Then NumStagesData = i
            ReDim _looks(i).Sig1Stg(NumStages)
            ReDim _looks(i).Sig2Stg(NumStages)
		Next 
		
		For i = 0 To NumStages
			_looks(i).NumStagesData = NumStagesData
		Next 
		' SigKType picks the source for Sig1K(i)/Sig2K(i) and for the last entry of each stage
		' row. 0 uses the planned Sig1K(0)/Sig2K(0) everywhere. 1 uses observed SDs, with stages
		' past NumStagesData reusing the last data stage. 2 uses planned values up to k0, then
		' behaves like 1. 3 uses planned values except at the final stage. 4 reads per-stage input
		' text.
		Select Case _looks(0).SigKType
			Case 0
				For i = 1 To NumStages
					_looks(0).Sig1K(i) = _looks(0).Sig1K(0)
					_looks(0).Sig2K(i) = _looks(0).Sig2K(0)
					_looks(i).Sig1Stg(NumStages) = _looks(0).Sig1K(0)
					_looks(i).Sig2Stg(NumStages) = _looks(0).Sig2K(0)
				Next 
			Case 1
				For i = 1 To NumStages
					If i <= NumStagesData Then
						_looks(0).Sig1K(i) = _looks(i).M1.StdDev
						_looks(0).Sig2K(i) = _looks(i).M2.StdDev
						_looks(i).Sig1Stg(NumStages) = _looks(i).M1.StdDev
						_looks(i).Sig2Stg(NumStages) = _looks(i).M2.StdDev
					Else
						_looks(0).Sig1K(i) = _looks(NumStagesData).M1.StdDev
						_looks(0).Sig2K(i) = _looks(NumStagesData).M2.StdDev
						_looks(i).Sig1Stg(NumStages) = _looks(NumStagesData).M1.StdDev
						_looks(i).Sig2Stg(NumStages) = _looks(NumStagesData).M2.StdDev
					End If
				Next 
			Case 2
				For i = 1 To NumStages
					If i <= _looks(0).k0 Then
						_looks(0).Sig1K(i) = _looks(0).Sig1K(0)
						_looks(0).Sig2K(i) = _looks(0).Sig2K(0)
						_looks(i).Sig1Stg(NumStages) = _looks(0).Sig1K(0)
						_looks(i).Sig2Stg(NumStages) = _looks(0).Sig2K(0)
					ElseIf i <= NumStagesData Then 
						_looks(0).Sig1K(i) = _looks(i).M1.StdDev
						_looks(0).Sig2K(i) = _looks(i).M2.StdDev
						_looks(i).Sig1Stg(NumStages) = _looks(i).M1.StdDev
						_looks(i).Sig2Stg(NumStages) = _looks(i).M2.StdDev
					Else
						_looks(0).Sig1K(i) = _looks(NumStagesData).M1.StdDev
						_looks(0).Sig2K(i) = _looks(NumStagesData).M2.StdDev
						_looks(i).Sig1Stg(NumStages) = _looks(NumStagesData).M1.StdDev
						_looks(i).Sig2Stg(NumStages) = _looks(NumStagesData).M2.StdDev
					End If
				Next 
			Case 3
				For i = 1 To NumStages
					If i <= (NumStages - 1) Then
						_looks(0).Sig1K(i) = _looks(0).Sig1K(0)
						_looks(0).Sig2K(i) = _looks(0).Sig2K(0)
						_looks(i).Sig1Stg(NumStages) = _looks(0).Sig1K(0)
						_looks(i).Sig2Stg(NumStages) = _looks(0).Sig2K(0)
					Else
						' Only i = NumStages reaches here, and it takes the last data stage's SD.
						' With NumStages 4 and NumStagesData 2, stage 2's SD is used.
						_looks(0).Sig1K(i) = _looks(NumStagesData).M1.StdDev
						_looks(0).Sig2K(i) = _looks(NumStagesData).M2.StdDev
						_looks(i).Sig1Stg(NumStages) = _looks(NumStagesData).M1.StdDev
						_looks(i).Sig2Stg(NumStages) = _looks(NumStagesData).M2.StdDev
					End If
				Next 
			Case 4
				For i = 1 To NumStages
					' A numeric entry wins and its sign is dropped, so "-1.5" gives 1.5. Text
					' equal to string-table entry 198185 selects the planned value. Any other text
					' falls back to the observed or carried-forward SD.
					If IsNumeric(_looks(0).Sig1KIn(i)) Then
						_looks(0).Sig1K(i) = System.Math.Abs(MathHelper.CDblq(_looks(0).Sig1KIn(i)))
						_looks(i).Sig1Stg(NumStages) = System.Math.Abs(MathHelper.CDblq(_looks(0).Sig1KIn(i)))
					Else
						Select Case _looks(0).Sig1KIn(i)
							Case StringTable.GetString(198185)
								_looks(0).Sig1K(i) = _looks(0).Sig1K(0)
								_looks(i).Sig1Stg(NumStages) = _looks(0).Sig1K(0)
							Case Else
								If i <= NumStagesData Then
									_looks(0).Sig1K(i) = _looks(i).M1.StdDev
									_looks(i).Sig1Stg(NumStages) = _looks(i).M1.StdDev
								Else
									_looks(0).Sig1K(i) = _looks(NumStagesData).M1.StdDev
									_looks(i).Sig1Stg(NumStages) = _looks(NumStagesData).M1.StdDev
								End If
						End Select
					End If
					
					If IsNumeric(_looks(0).Sig2KIn(i)) Then
						_looks(0).Sig2K(i) = System.Math.Abs(MathHelper.CDblq(_looks(0).Sig2KIn(i)))
						_looks(i).Sig2Stg(NumStages) = System.Math.Abs(MathHelper.CDblq(_looks(0).Sig2KIn(i)))
					Else
						Select Case _looks(0).Sig2KIn(i)
							Case StringTable.GetString(198185)
								_looks(0).Sig2K(i) = _looks(0).Sig2K(0)
								_looks(i).Sig2Stg(NumStages) = _looks(0).Sig2K(0)
							Case Else
								If i <= NumStagesData Then
									_looks(0).Sig2K(i) = _looks(i).M2.StdDev
									_looks(i).Sig2Stg(NumStages) = _looks(i).M2.StdDev
								Else
									_looks(0).Sig2K(i) = _looks(NumStagesData).M2.StdDev
									_looks(i).Sig2Stg(NumStages) = _looks(NumStagesData).M2.StdDev
								End If
						End Select
					End If
				Next 
		End Select
		
        ' Seeds the summary row with the planned SDs, so any entries SigStgType leaves untouched
        ' keep Sig1K(0)/Sig2K(0). In case 0 that includes index NumStages.
        With _looks(0)
            For j = 1 To NumStages
                .Sig1Stg(j) = .Sig1K(0)
                .Sig2Stg(j) = .Sig2K(0)
            Next j
        End With
		Select Case _looks(0).SigStgType
			Case 0
				' Builds the stage rows cumulatively for indexes 1 to NumStages-1, and relies on
				' Stage ascending because each row reads the previous one. A row copies earlier
				' indexes from the previous row, takes its own observed SD at its own index, and
				' carries that value to later indexes. With NumStages 3 the rows are (s1, s1),
				' (s1, s2) and (s1, s2).
				For Stage = 1 To NumStages
					For j = 1 To NumStages - 1
						If j < Stage Then
							_looks(0).Sig1Stg(j) = _looks(j).M1.StdDev
							_looks(0).Sig2Stg(j) = _looks(j).M2.StdDev
							_looks(Stage).Sig1Stg(j) = _looks(Stage - 1).Sig1Stg(j)
							_looks(Stage).Sig2Stg(j) = _looks(Stage - 1).Sig2Stg(j)
						ElseIf j = Stage Then 
							If j <= NumStagesData Then
								_looks(Stage).Sig1Stg(j) = _looks(j).M1.StdDev
								_looks(Stage).Sig2Stg(j) = _looks(j).M2.StdDev
							Else
								_looks(Stage).Sig1Stg(j) = _looks(NumStagesData).M1.StdDev
								_looks(Stage).Sig2Stg(j) = _looks(NumStagesData).M2.StdDev
							End If
						Else
							' The summary row is rewritten on every Stage pass. After the final
							' pass, each j below NumStages has taken the j < Stage branch, so it
							' holds stage j's observed SDs.
							_looks(0).Sig1Stg(j) = _looks(NumStagesData).M1.StdDev
							_looks(0).Sig2Stg(j) = _looks(NumStagesData).M2.StdDev
							_looks(Stage).Sig1Stg(j) = _looks(Stage).Sig1Stg(j - 1)
							_looks(Stage).Sig2Stg(j) = _looks(Stage).Sig2Stg(j - 1)
						End If
					Next 
				Next 
			Case 1
				For i = 1 To NumStages
					' Stages with data always use observed SDs here; the inputs are consulted only
					' for later stages.
					If i <= NumStagesData Then
						_looks(0).Sig1Stg(i) = _looks(i).M1.StdDev
						_looks(0).Sig2Stg(i) = _looks(i).M2.StdDev
					Else
						If IsNumeric(_looks(0).Sig1StgIn(i)) Then
							_looks(0).Sig1Stg(i) = System.Math.Abs(MathHelper.CDblq(_looks(0).Sig1StgIn(i)))
						Else
							Select Case _looks(0).Sig1StgIn(i)
								Case StringTable.GetString(198185)
									_looks(0).Sig1Stg(i) = _looks(0).Sig1K(0)
								Case Else
									_looks(0).Sig1Stg(i) = _looks(NumStagesData).M1.StdDev
							End Select
						End If
						If IsNumeric(_looks(0).Sig2StgIn(i)) Then
							_looks(0).Sig2Stg(i) = System.Math.Abs(MathHelper.CDblq(_looks(0).Sig2StgIn(i)))
						Else
							Select Case _looks(0).Sig2StgIn(i)
								Case StringTable.GetString(198185)
									_looks(0).Sig2Stg(i) = _looks(0).Sig2K(0)
								Case Else
									_looks(0).Sig2Stg(i) = _looks(NumStagesData).M2.StdDev
							End Select
						End If
					End If
				Next 
			Case 2
				' Unlike case 1, an input entry overrides the observed SD at every stage.
				For i = 1 To NumStages
					If IsNumeric(_looks(0).Sig1StgIn(i)) Then
						_looks(0).Sig1Stg(i) = System.Math.Abs(MathHelper.CDblq(_looks(0).Sig1StgIn(i)))
					Else
						Select Case _looks(0).Sig1StgIn(i)
							Case StringTable.GetString(198185)
								_looks(0).Sig1Stg(i) = _looks(0).Sig1K(0)
							Case Else
								If i <= NumStagesData Then
									_looks(0).Sig1Stg(i) = _looks(i).M1.StdDev
								Else
									_looks(0).Sig1Stg(i) = _looks(NumStagesData).M1.StdDev
								End If
						End Select
					End If
					If IsNumeric(_looks(0).Sig2StgIn(i)) Then
						_looks(0).Sig2Stg(i) = System.Math.Abs(MathHelper.CDblq(_looks(0).Sig2StgIn(i)))
					Else
						Select Case _looks(0).Sig2StgIn(i)
							Case StringTable.GetString(198185)
								_looks(0).Sig2Stg(i) = _looks(0).Sig2K(0)
							Case Else
								If i <= NumStagesData Then
									_looks(0).Sig2Stg(i) = _looks(i).M2.StdDev
								Else
									_looks(0).Sig2Stg(i) = _looks(NumStagesData).M2.StdDev
								End If
						End Select
					End If
				Next 
		End Select
    End Sub
	
    ''' <summary>
    ''' Returns 1/(a²/n + b²/m), the reciprocal of the variance of a difference between two
    ''' independent means with SDs a and b and sizes n and m. For example, a=2, b=3, n=4, m=9 gives
    ''' 1/(1+1) = 0.5. A non-positive sum is returned unchanged, so zero SDs yield 0 rather than a
    ''' division error.
    ''' </summary>
    Private Function CombinedInverseVariance(ByVal a As Double, ByVal b As Double, ByVal n As Double, ByVal m As Double) As Double


        Dim v As Double

        v = a * a / n + b * b / m
        If v > 0 Then v = 1 / v

        CombinedInverseVariance = v

    End Function

	''' <summary>
	''' For each j, bisects for the argument in (0, 1) where f(j) from FindDeltaBound changes sign,
	''' and stores one minus it in ProbBeta1 or ProbBeta2. f is the buffer FindDeltaBound fills on
	''' each call; only index j is read.
	''' </summary>
	Private Sub SolveBounds(ByVal Y1() As Double, ByVal Y2() As Double, ByVal Y3() As Double, ByVal dfError As Double, ByRef ProbBeta1 As Double, ByRef ProbBeta2 As Double, ByRef PowerAsND As Double, ByRef frm As PanelFrm)
		
		Dim Half As Double
		Dim small As Double
		Dim i As Integer
		Dim j As Integer
		
		Dim arg As Double
		Dim smallArg As Double
		Dim x As Double
		Dim xx As Double
		Dim fx As Double
        Dim zero As Double = 0.00000000001

        Const NumPts As Integer = 2
        Dim f(NumPts) As Double
        Dim kn0 As Double = 2


        Dim iMax As Integer

		iMax = 80

		For j = 1 To 2
			smallArg = 0.00000000001
			arg = 0.99999999999999
			
			Call FindDeltaBound(arg, _numRepeats, Y1, kn0, Y2, Y3, dfError, f)
			fx = f(j)
			
			
			Call FindDeltaBound(smallArg, _numRepeats, Y1, kn0, Y2, Y3, dfError, f)
			small = f(j)
			
			' x starts at the end taken as having f(j) non-positive, and Half is the signed
			' distance to the other end. Adding Half therefore always steps toward the far end.
			' The search keeps x on the non-positive side and relies on f(j) changing sign between
			' the two ends.
			If small < 0 Then
				x = smallArg
                Half = arg - smallArg
			Else
				x = arg
				Half = smallArg - arg
			End If
			For i = 1 To iMax
                Half /= 2
				xx = x + Half
				With frm
					' Appends a progress note with the iteration number to the frame's notes box
					' on every pass.
					NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1320446) & i.ToString())
				End With
				Call FindDeltaBound(xx, _numRepeats, Y1, kn0, Y2, Y3, dfError, f)
				fx = f(j)
				If (fx <= 0) Then x = xx
                ' Half starts near 1 and halves each pass, so it drops below 1e-11 at pass 37
                ' (2^-37 ≈ 7.3e-12), well before iMax of 80. An exact zero of f(j) stops the
                ' search sooner.
                If (System.Math.Abs(Half) < zero Or fx = 0) Then Exit For
			Next i

			Select Case j
				Case 1
                    ProbBeta1 = 1 - x
                Case 2
                    ProbBeta2 = 1 - x
            End Select
		Next 
		
		
        ' The reported value is the larger of the two complements.
        PowerAsND = MathHelper.Max(ProbBeta1, ProbBeta2)

		
	End Sub
End Class
End Namespace
