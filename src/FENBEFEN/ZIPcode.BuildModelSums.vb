' Scans the filtered records once and builds two aligned case lists: Rows for sub-model 0 and
' Rows2 for sub-model 1. It also builds the frequency-weighted sums each sub-model needs, then
' finishes category coding, terms and contrasts before passing both lists to BuildDesignMatrices.
' A record enters both lists or neither, because it is dropped when any X variable of either
' sub-model is missing. Only rows with a positive frequency and a non-negative response feed the
' sums, and sub-model 0's sums also give the null and saturated log-likelihoods. Failures set
' myb0.FormError and return early.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ZIPcode
	''' <summary>
	''' myb0 holds both sub-models in Mdl(0) and Mdl(1) and receives the likelihood totals. myb1
	''' receives only the active column count, the log-factorial total and an identity index map.
	''' </summary>
	Private Sub BuildModelSums(ByRef myb0 As ZIPRegSumType, ByRef myb1 As ZIPSubModelType)

		Dim i As Integer
		Dim k As Integer
		Dim j As Integer
		Dim xo As Integer
		Dim adj As Integer
		Dim m As Integer
		Dim p As Integer
		Dim v1 As Integer
		Dim z As Double
		Dim yo As Integer
		Dim kx As Integer
		Dim s5 As Integer
		Dim s4 As String = ""

		p = 0
		Do

			' Slots 1..NumNXVars hold the numeric X variables; NumNXVars+1 holds the response, +2
			' the frequency and +3 the exposure. Slot 0 is unused. Mean collects a
			' frequency-weighted total here and is not divided in this method.
			myb0.Mdl(p).Mean = New Double(myb0.Mdl(p).NumNXVars + 3) {}
			myb0.Mdl(p).MinHold = New Double(myb0.Mdl(p).NumNXVars + 3) {}
			myb0.Mdl(p).MaxHold = New Double(myb0.Mdl(p).NumNXVars + 3) {}
			' The extreme start values let the first accepted value replace both min and max; a
			' slot that gets no data keeps them.
			For j = 1 To myb0.Mdl(p).NumNXVars + 3
				myb0.Mdl(p).MinHold(j) = 1.7000000000000001E+308
				myb0.Mdl(p).MaxHold(j) = -1.7000000000000001E+308
			Next j
			myb0.Mdl(p).XObs = New Object(myb0.Mdl(p).MaxColumnUsed) {}
			' Xi maps the i-th model variable to its column in XObs.
			myb0.Mdl(p).Xi = New Integer(myb0.Mdl(p).NumVars) {}
			For i = 1 To myb0.Mdl(p).NumVars
				myb0.Mdl(p).Xi(i) = myb0.Mdl(p).Vars(i).Var.VarNo
			Next i
			myb0.Mdl(p).Cat = New CategoryModels.MLCatType(myb0.Mdl(p).NumCXVars) {}
			myb0.Mdl(p).NumRows.Total = 0
			myb0.Mdl(p).N = 0
			myb0.Mdl(p).SumWeights = 0.0#
			p += 1
		Loop Until p > 1

		' Both lists have room for every record, with index 0 unused, and are trimmed after the
		' scan to the number kept.
		Rows = New CaseRow(RecordCount) {}
		Rows2 = New CaseRow(RecordCount) {}

		myb0.PcntZero = 0.0#
		For xo = 1 To RecordCount

			' Every 20th record pumps UI events and appends the record number to the notes panel.
			If xo Mod 20 = 0 Then


				ProgressReporter.DoEvents()
				NoteWriter.AppendText(NotesPanel.RichTextBox_Notes, StringTable.GetString(920181) & xo)

			End If

			If FilterEngine.IsRowAllowed(xo) Then
				p = 0
				Do

					myb0.Mdl(p).NumMissing = 0
					myb0.Mdl(p).XMissing = 0
					' ReadRecord fills XObs by column and counts missing cells in NumMissing, so
					' the X scan below runs only when that count is nonzero.
					CellWriter.ReadRecord(xo, myb0.Mdl(p).NumVars, myb0.Mdl(p).Vt, myb0.Mdl(p).XObs, myb0.Mdl(p).NumMissing)
					' Only the first NumXVars variables are checked: a numeric cell equal to the
					' -1.7E+308 marker or an empty text cell marks X as missing, and one hit ends
					' the scan.
					If myb0.Mdl(p).NumMissing > 0 Then
						For i = 1 To myb0.Mdl(p).NumXVars
							If IsNumeric(myb0.Mdl(p).XObs(myb0.Mdl(p).Xi(i))) = True Then
								If myb0.Mdl(p).XObs(myb0.Mdl(p).Xi(i)) = -1.7000000000000001E+308 Then
									myb0.Mdl(p).XMissing = 1
									Exit For
								End If
							ElseIf myb0.Mdl(p).XObs(myb0.Mdl(p).Xi(i)) = "" Then
								myb0.Mdl(p).XMissing = 1
								Exit For
							End If
						Next i
					End If
					p += 1
				Loop Until p > 1
				' Requiring both sub-models to be complete keeps the n-th entries of Rows and
				' Rows2 on the same record. Response, frequency and exposure cells are judged
				' later by the Flags, Rank and Steps checks.
				If myb0.Mdl(0).XMissing = 0 And myb0.Mdl(1).XMissing = 0 Then

					m = 0
					myb0.Mdl(m).NumRows.Total += 1
					With Rows(myb0.Mdl(m).NumRows.Total)

						.Index = xo
						' With Intercept = 1, Values(1) is the constant 1 and numeric X j goes to
						' slot j + 1, so two numeric X give (unused, 1, x1, x2).
						.Values = New Double(myb0.Mdl(m).NumNXVars + myb0.Mdl(m).Intercept) {}
						.Ids = New Integer(myb0.Mdl(m).NumCXVars) {}
						If myb0.Mdl(m).Intercept <> 0 Then .Values(1) = 1.0#
						If myb0.Mdl(m).NumNXVars > 0 Then
							For j = 1 To myb0.Mdl(m).NumNXVars
								kx = j + myb0.Mdl(m).Intercept
								.Values(kx) = CDbl(myb0.Mdl(m).XObs(myb0.Mdl(m).Xi(j)))
							Next j
						End If

						If myb0.Mdl(m).NumCXVars > 0 Then
							For k = 1 To myb0.Mdl(m).NumCXVars
								yo = k + myb0.Mdl(m).NumNXVars
								' The row's category index for variable k comes back in Ids(k) and
								' is remapped through CIS after the scan.
								LogLinearModelHelpers.AddUniqueObject(myb0.Mdl(m).XObs(myb0.Mdl(m).Vars(yo).Var.VarNo), myb0.Mdl(m).Vars(yo).Var.DataType, myb0.Mdl(m).Cat(k).NumC, myb0.Mdl(m).Cat(k).C, Rows(myb0.Mdl(m).NumRows.Total).Ids(k))
							Next k
						End If

						.Rank = 0

						' A nonpositive frequency sets Rank = 1 and Gamma = 0, which keeps the row
						' in the list but out of every sum. Without a frequency variable, each row
						' counts once.
						If myb0.Mdl(m).FVarNo > 0 Then

							.Gamma = CDbl(myb0.Mdl(m).XObs(myb0.Mdl(m).FVarNo))
							If .Gamma <= 0.0# Then
								.Rank = 1
								.Gamma = 0.0#
							End If
						Else
							.Gamma = 1.0#
						End If


						.Steps = 0
						' A nonpositive exposure sets Steps = 1 and falls back to 1.0; such a row
						' still enters the sums, using exposure 1 and a zero offset.
						If myb0.Mdl(m).TPos > 0 Then
							.Weight = CDbl(myb0.Mdl(m).XObs(myb0.Mdl(m).TVarNo))
							If .Weight <= 0.0# Then
								.Steps = 1
								.Weight = 1.0#
							End If
						Else
							.Weight = 1.0#
						End If

						' Residual holds the log-exposure offset: exposure 4 gives about 1.386,
						' while exposure 1 or a rejected exposure gives 0.
						If .Steps = 0 Then .Residual = Math.Log(Math.Abs(.Weight)) Else .Residual = 0.0#

						' A negative response sets Flags = 1 and excludes the row from the sums.
						' Otherwise Deviance holds LogGamma(y + 1), which is ln(y!) for whole y;
						' for example, y = 3 gives ln 6 ≈ 1.792.
						.Scale = CDbl(myb0.Mdl(m).XObs(myb0.Mdl(m).YVarNo))
						If .Scale < 0.0# Then
							.Flags = 1
							.Scale = -1.7000000000000001E+308
						Else
							' PcntZero is a frequency-weighted count of zero responses, kept for
							' sub-model 0 only and not divided here.
							If .Scale = 0.0# Then myb0.PcntZero += .Gamma
							.Flags = 0
							.Deviance = MathHelper.LogGamma(.Scale + 1)
						End If
						If .Rank = 0 And .Flags = 0 Then

							myb0.Mdl(m).N += 1
							myb0.Mdl(m).SumWeights += .Gamma
							myb0.Mdl(m).SumLogGammaY1 += .Deviance * .Gamma
							' Zero responses skip this term, which treats y ln y as 0 and avoids
							' Log(0).
							If .Scale > 0.0# Then myb0.Mdl(m).SumYLnY += .Scale * Math.Log(.Scale) * .Gamma
							myb0.Mdl(m).SumT += .Weight * .Gamma
							myb0.Mdl(m).SumYLnT += .Scale * Math.Log(.Weight) * .Gamma
							myb0.Mdl(m).SumY += .Scale * .Gamma
							' These min, max and mean values read XObs through Vt(v1).VarNo, while
							' Values above used Xi(j).
							For v1 = 1 To myb0.Mdl(m).NumNXVars
								z = CDbl(myb0.Mdl(m).XObs(myb0.Mdl(m).Vt(v1).VarNo))
								If z < myb0.Mdl(m).MinHold(v1) Then myb0.Mdl(m).MinHold(v1) = z
								If z > myb0.Mdl(m).MaxHold(v1) Then myb0.Mdl(m).MaxHold(v1) = z
								myb0.Mdl(m).Mean(v1) += z * .Gamma
							Next v1
							' After the numeric X come the response, always; the frequency, only
							' when NumFreqs > 0; and the exposure, only when NumTVars > 0.
							adj = myb0.Mdl(m).NumNXVars + 1
							myb0.Mdl(m).Mean(adj) += .Scale * .Gamma
							If .Scale < myb0.Mdl(m).MinHold(adj) Then myb0.Mdl(m).MinHold(adj) = .Scale
							If .Scale > myb0.Mdl(m).MaxHold(adj) Then myb0.Mdl(m).MaxHold(adj) = .Scale
							If myb0.Mdl(m).NumFreqs > 0 Then
								adj = myb0.Mdl(m).NumNXVars + 2
								myb0.Mdl(m).Mean(adj) += .Gamma
								If .Gamma < myb0.Mdl(m).MinHold(adj) Then myb0.Mdl(m).MinHold(adj) = .Gamma
								If .Gamma > myb0.Mdl(m).MaxHold(adj) Then myb0.Mdl(m).MaxHold(adj) = .Gamma
							End If
							If myb0.Mdl(m).NumTVars > 0 Then

								adj = myb0.Mdl(m).NumNXVars + 3
								myb0.Mdl(m).Mean(adj) += .Weight * .Gamma
								If .Weight < myb0.Mdl(m).MinHold(adj) Then myb0.Mdl(m).MinHold(adj) = .Weight
								If .Weight > myb0.Mdl(m).MaxHold(adj) Then myb0.Mdl(m).MaxHold(adj) = .Weight
							End If
						End If
					End With

					' Sub-model 1 repeats the same row building and sums into Rows2, except that
					' PcntZero is left alone.
					m = 1
					myb0.Mdl(m).NumRows.Total += 1
					With Rows2(myb0.Mdl(m).NumRows.Total)

						.Index = xo
						.Values = New Double(myb0.Mdl(m).NumNXVars + myb0.Mdl(m).Intercept) {}
						.Ids = New Integer(myb0.Mdl(m).NumCXVars) {}
						If myb0.Mdl(m).Intercept <> 0 Then .Values(1) = 1.0#
						If myb0.Mdl(m).NumNXVars > 0 Then
							For j = 1 To myb0.Mdl(m).NumNXVars
								kx = j + myb0.Mdl(m).Intercept
								.Values(kx) = CDbl(myb0.Mdl(m).XObs(myb0.Mdl(m).Xi(j)))
							Next j
						End If

						If myb0.Mdl(m).NumCXVars > 0 Then
							For k = 1 To myb0.Mdl(m).NumCXVars
								yo = k + myb0.Mdl(m).NumNXVars
								LogLinearModelHelpers.AddUniqueObject(myb0.Mdl(m).XObs(myb0.Mdl(m).Vars(yo).Var.VarNo), myb0.Mdl(m).Vars(yo).Var.DataType, myb0.Mdl(m).Cat(k).NumC, myb0.Mdl(m).Cat(k).C, Rows2(myb0.Mdl(m).NumRows.Total).Ids(k))
							Next k
						End If

						.Rank = 0

						If myb0.Mdl(m).FVarNo > 0 Then

							.Gamma = CDbl(myb0.Mdl(m).XObs(myb0.Mdl(m).FVarNo))
							If .Gamma <= 0.0# Then
								.Rank = 1
								.Gamma = 0.0#
							End If
						Else
							.Gamma = 1.0#
						End If


						.Steps = 0
						If myb0.Mdl(m).TPos > 0 Then
							.Weight = CDbl(myb0.Mdl(m).XObs(myb0.Mdl(m).TVarNo))
							If .Weight <= 0.0# Then
								.Steps = 1
								.Weight = 1.0#
							End If
						Else
							.Weight = 1.0#
						End If

						If .Steps = 0 Then .Residual = Math.Log(Math.Abs(.Weight)) Else .Residual = 0.0#

						.Scale = CDbl(myb0.Mdl(m).XObs(myb0.Mdl(m).YVarNo))
						If .Scale < 0.0# Then
							.Flags = 1
							.Scale = -1.7000000000000001E+308
						Else
							.Flags = 0
							.Deviance = MathHelper.LogGamma(.Scale + 1)
						End If
						If .Rank = 0 And .Flags = 0 Then

							myb0.Mdl(m).N += 1
							myb0.Mdl(m).SumWeights += .Gamma
							myb0.Mdl(m).SumLogGammaY1 += .Deviance * .Gamma
							If .Scale > 0.0# Then myb0.Mdl(m).SumYLnY += .Scale * Math.Log(.Scale) * .Gamma
							myb0.Mdl(m).SumT += .Weight * .Gamma
							myb0.Mdl(m).SumYLnT += .Scale * Math.Log(.Weight) * .Gamma
							myb0.Mdl(m).SumY += .Scale * .Gamma
							For v1 = 1 To myb0.Mdl(m).NumNXVars
								z = CDbl(myb0.Mdl(m).XObs(myb0.Mdl(m).Vt(v1).VarNo))
								If z < myb0.Mdl(m).MinHold(v1) Then myb0.Mdl(m).MinHold(v1) = z
								If z > myb0.Mdl(m).MaxHold(v1) Then myb0.Mdl(m).MaxHold(v1) = z
								myb0.Mdl(m).Mean(v1) += z * .Gamma
							Next v1
							adj = myb0.Mdl(m).NumNXVars + 1
							myb0.Mdl(m).Mean(adj) += .Scale * .Gamma
							If .Scale < myb0.Mdl(m).MinHold(adj) Then myb0.Mdl(m).MinHold(adj) = .Scale
							If .Scale > myb0.Mdl(m).MaxHold(adj) Then myb0.Mdl(m).MaxHold(adj) = .Scale
							If myb0.Mdl(m).NumFreqs > 0 Then
								adj = myb0.Mdl(m).NumNXVars + 2
								myb0.Mdl(m).Mean(adj) += .Gamma
								If .Gamma < myb0.Mdl(m).MinHold(adj) Then myb0.Mdl(m).MinHold(adj) = .Gamma
								If .Gamma > myb0.Mdl(m).MaxHold(adj) Then myb0.Mdl(m).MaxHold(adj) = .Gamma
							End If
							If myb0.Mdl(m).NumTVars > 0 Then

								adj = myb0.Mdl(m).NumNXVars + 3
								myb0.Mdl(m).Mean(adj) += .Weight * .Gamma
								If .Weight < myb0.Mdl(m).MinHold(adj) Then myb0.Mdl(m).MinHold(adj) = .Weight
								If .Weight > myb0.Mdl(m).MaxHold(adj) Then myb0.Mdl(m).MaxHold(adj) = .Weight
							End If
						End If

					End With

				End If

			End If
		Next xo


		ProgressReporter.DoEvents()

		' Each sub-model needs at least one kept row and a positive total frequency. Otherwise the
		' message is set and Rows and Rows2 stay untrimmed.
		If myb0.Mdl(0).NumRows.Total <= 0 Or myb0.Mdl(0).SumWeights <= 0.0# Then
			myb0.FormError = StringTable.GetString(1342806)
			Return
		End If
		If myb0.Mdl(1).NumRows.Total <= 0 Or myb0.Mdl(1).SumWeights <= 0.0# Then
			myb0.FormError = StringTable.GetString(1341477)
			Return
		End If

		' MuBar is total response over total exposure; responses 2 and 0 with exposures 4 and 1
		' give 2 / 5 = 0.4. SumT is positive here, because summed rows carry a positive frequency
		' and an exposure above 0.
		myb0.Mdl(0).MuBar = myb0.Mdl(0).SumY / myb0.Mdl(0).SumT
		myb0.Mdl(1).MuBar = myb0.Mdl(1).SumY / myb0.Mdl(1).SumT
		' This is the weighted Poisson log-likelihood with each mean set to MuBar times exposure:
		' the sum of y ln t + y ln MuBar − MuBar t − ln y!. With the example above it is 2 ln 4 +
		' 2 ln 0.4 − 2 − ln 2 ≈ −1.753.
		myb0.LogLike0 = myb0.Mdl(0).SumYLnT + Math.Log(Math.Abs(myb0.Mdl(0).MuBar)) * myb0.Mdl(0).SumY - myb0.Mdl(0).MuBar * myb0.Mdl(0).SumT - myb0.Mdl(0).SumLogGammaY1
		' In the saturated value, each mean equals its own y, so the exposure terms cancel and
		' each row gives y ln y − y − ln y!. Both likelihoods use sub-model 0 only.
		myb0.LogLikeMax = myb0.Mdl(0).SumYLnY - myb0.Mdl(0).SumY - myb0.Mdl(0).SumLogGammaY1

		ReDim Preserve Rows(myb0.Mdl(0).NumRows.Total)

		If myb0.Mdl(0).NumCXVars > 0 Then

			p = 0
			For k = 1 To myb0.Mdl(0).NumCXVars
				yo = k + myb0.Mdl(0).NumNXVars
				' CI and CIS are filled by SortCategories from the variable's reference settings
				' and then passed to TabulateCategories; the list length becomes the level count.
				ColumnWriter.SortCategories(myb0.Mdl(p).Cat(k).NumC, myb0.Mdl(p).Cat(k).C, myb0.Mdl(p).Vars(yo).RefFlag, myb0.Mdl(p).Vars(yo).Ref, myb0.Mdl(p).Cat(k).CI, myb0.Mdl(p).Cat(k).CIS)
				ColumnWriter.TabulateCategories(myb0.Mdl(p).Cat(k).NumC, myb0.Mdl(p).Cat(k).C, myb0.Mdl(p).Cat(k).CI, myb0.Mdl(p).Cat(k).CIS, myb0.Mdl(p).Vars(yo).Var)
				myb0.Mdl(p).Vars(yo).NumLevels = myb0.Mdl(p).Cat(k).NumC
			Next k

			' Row ids are translated through CIS, so this must follow SortCategories and come
			' before SetCategoryCoding and BuildDesignMatrices read Ids.
			For m = 1 To myb0.Mdl(0).NumRows.Total
				For k = 1 To myb0.Mdl(0).NumCXVars
					Rows(m).Ids(k) = myb0.Mdl(0).Cat(k).CIS(Rows(m).Ids(k))
				Next k
			Next m

			s5 = 1
			ModelBuilder2.SetCategoryCoding(s5, myb0.Mdl(0).NumNXVars, myb0.Mdl(0).NumCXVars, myb0.Mdl(0).YPos, CategoryType, myb0.Mdl(0))

		End If

		' A sub-model's own FormError is copied to myb0.FormError before returning.
		If Len(myb0.Mdl(0).FormError) > 0 Then myb0.FormError = myb0.Mdl(0).FormError : Return

		' Sub-model 1 goes through the same trim, sort, remap and coding on Rows2.
		ReDim Preserve Rows2(myb0.Mdl(1).NumRows.Total)

		If myb0.Mdl(1).NumCXVars > 0 Then

			p = 1
			For k = 1 To myb0.Mdl(1).NumCXVars
				yo = k + myb0.Mdl(1).NumNXVars
				ColumnWriter.SortCategories(myb0.Mdl(p).Cat(k).NumC, myb0.Mdl(p).Cat(k).C, myb0.Mdl(p).Vars(yo).RefFlag, myb0.Mdl(p).Vars(yo).Ref, myb0.Mdl(p).Cat(k).CI, myb0.Mdl(p).Cat(k).CIS)
				ColumnWriter.TabulateCategories(myb0.Mdl(p).Cat(k).NumC, myb0.Mdl(p).Cat(k).C, myb0.Mdl(p).Cat(k).CI, myb0.Mdl(p).Cat(k).CIS, myb0.Mdl(p).Vars(yo).Var)
				myb0.Mdl(p).Vars(yo).NumLevels = myb0.Mdl(p).Cat(k).NumC
			Next k

			For m = 1 To myb0.Mdl(1).NumRows.Total
				For k = 1 To myb0.Mdl(1).NumCXVars
					Rows2(m).Ids(k) = myb0.Mdl(1).Cat(k).CIS(Rows2(m).Ids(k))
				Next k
			Next m

			s5 = 1
			ModelBuilder2.SetCategoryCoding(s5, myb0.Mdl(1).NumNXVars, myb0.Mdl(1).NumCXVars, myb0.Mdl(1).YPos, CategoryType, myb0.Mdl(1))

		End If

		If Len(myb0.Mdl(1).FormError) > 0 Then myb0.FormError = myb0.Mdl(1).FormError : Return

		' Each BuildTerms is checked for an error before BuildContrasts runs on that sub-model.
		LogLinearModelHelpers.BuildTerms(myb0.Mdl(0))
		If Len(myb0.Mdl(0).FormError) > 0 Then myb0.FormError = myb0.Mdl(0).FormError : Return

		ModelBuilder2.BuildContrasts(myb0.Mdl(0).NumNXVars, myb0.Mdl(0).NumCXVars, myb0.Mdl(0))

		LogLinearModelHelpers.BuildTerms(myb0.Mdl(1))
		If Len(myb0.Mdl(1).FormError) > 0 Then myb0.FormError = myb0.Mdl(1).FormError : Return

		ModelBuilder2.BuildContrasts(myb0.Mdl(1).NumNXVars, myb0.Mdl(1).NumCXVars, myb0.Mdl(1))

		' NX counts the columns of both sub-models and is set before BuildDesignMatrices reads
		' myb0.
		myb0.NX = myb0.Mdl(0).NumXs + myb0.Mdl(1).NumXs

		BuildDesignMatrices(myb0, Rows, Rows2)

		myb1.NumActiveXs = myb0.Mdl(0).NumXs + myb0.Mdl(1).NumXs
		' This log-factorial total comes from sub-model 0, the same constant used in LogLike0 and
		' LogLikeMax.
		myb1.SumLogFactorialY = myb0.Mdl(0).SumLogGammaY1

		' IXD starts as the identity map 1..NumActiveXs, which marks every column of both
		' sub-models active; index 0 is unused.
		myb1.IXD = New Integer(myb1.NumActiveXs) {}
		For k = 1 To myb1.NumActiveXs
			myb1.IXD(k) = k
		Next k

		If Len(myb0.FormError) > 0 Then Return

	End Sub

End Class
End Namespace
