' Builds the observation and group arrays for a grouped model from the data sheet, using two
' passes over the rows. The first pass reads each row through CellWriter and skips filtered rows
' and rows with missing values. For kept rows it sums numeric predictors, tracks their minimum and
' maximum, and collects category levels. After the checks, categories are tabulated and the second
' pass rereads the kept rows into analysis.Rows with category code indices. Rows are then split
' into groups by the BIndex category, and each group's responses are ranked. Any error is stored
' in FormError or ErrorMessage followed by an early return, so later fields stay unbuilt.
Namespace Reporting
Partial Module ModelDataLoader
	''' <summary>
	''' Every result is written into analysis, and progress text goes to the notes box of panel.
	''' </summary>
	Public Sub BuildModelData(ByRef analysis As Analysis3.AnalysisData, ByVal title As String, ByRef panel As FENBEFEN.PanelFrm)
		'***********************************************************************
		'* This function copies data from the data sheet to the x array        *
		'*  X values are handled as follows:                                   *
		'*    If the variable is categorical, the values are                   *
		'*    saved as indexes to the categorical level values.                *
		'***********************************************************************
		Dim obsCount As Double
		Dim catIndex As Integer
		Dim catType As CategoryModels.MLCatType
		Dim i As Integer
		Dim varIndex As Integer
		Dim idx As Integer
		Dim k As Integer
		Dim colNo As Integer
		Dim row As Integer
		Dim u As Integer
		Dim obs As Integer
		Dim maxCount As Integer
		Dim anyMissing As Integer
		Dim xValue As Double
		Dim numCat As Integer
		Dim obsRec As PoissonModels.MLObsType
		Dim template As PoissonModels.MLObsType
		Dim v As Integer
		Dim sumX As Double
		Dim sumSqX As Double
		Dim yValue As Double
		Dim groupY() As Double
		Dim order() As Integer
		Dim respMissing As Integer
		Dim yValues() As Double
		Dim xMissing As Integer
		Dim xVal As Double
		Dim yVarNo As Integer
		Dim yMissing As Integer
		Dim numC As Integer

		NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(798081))

		' The total row count sets the upper bound for every per-row array below, and an empty
		' sheet stops here.
		analysis.MxM.NumRows.Total = CellWriter.GetCount()
		If analysis.MxM.NumRows.Total < 1 Then
			analysis.MxM.FormError = StringTable.GetString(1108433)
			Return
		End If

		' These arrays are sized for all X variables, but only positions 1 to NumNXVars (the
		' numeric ones) are filled.
		ReDim analysis.MxM.Mat.MinHold(analysis.MxM.Mdl.NumXVars)
		ReDim analysis.MxM.Mat.MaxHold(analysis.MxM.Mdl.NumXVars)

		xValue = 0.0
		ReDim analysis.MxM.XObs(analysis.MxM.MaxColUsed)
		obs = 0
		ReDim analysis.MxM.Mdl.Cat(analysis.MxM.NumCXVars)
		' The row arrays are sized for the worst case in which every row is kept, and they are
		' trimmed to the real counts after the first pass.
		ReDim analysis.MxM.A.RowUsed(analysis.MxM.NumRows.Total)
		ReDim analysis.MxM.A.RowNM(analysis.MxM.NumRows.Total)
		ReDim analysis.MxM.A.Row(analysis.MxM.NumRows.Total)
		ReDim analysis.MxM.A.RowNY(analysis.MxM.NumRows.Total)
		ReDim yValues(analysis.MxM.NumRows.Total)

		analysis.MxM.NumRows.Filtered = 0
		analysis.MxM.NumRows.FMissing = 0
		analysis.MxM.NumRows.XMissing = 0
		analysis.MxM.NumRows.YMissing = 0
		analysis.MxM.NumRows.Used = 0

		For row = 1 To analysis.MxM.NumRows.Total
			' Every 100 rows the loop yields to the UI and appends the current row number to the
			' notes.
			If (row Mod 100) = 0 Then
				Call ProgressReporter.DoEvents()
				NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(920181) & row)
			End If
			If FilterEngine.IsRowAllowed(row) Then
				Call CellWriter.ReadRecord(row, analysis.MxM.NumVars, analysis.MxM.Vt, analysis.MxM.XObs, anyMissing)
				' With no response variable (VarNo 0), the row number itself stands in as the
				' response value.
				If analysis.ResponseVar.Var.VarNo > 0 Then
					analysis.ResponseVar.Var.Row = row
					yValue = CellWriter.GetVariableValue(analysis.ResponseVar.Var)
				Else
					yValue = row
				End If
				' The value -1.7E+308 is the missing-value marker returned for the response.
				If yValue = -1.7E+308 Then
					respMissing = 1
				Else
					respMissing = 0
				End If
				xMissing = 0
				yMissing = 0
				' The per-variable flags are checked only when ReadRecord reports a missing value.
				' The Y position is checked only when no X variable is missing.
				If anyMissing <> 0 Then
					For v = 1 To analysis.MxM.Mdl.NumXVars
						If analysis.MxM.Vt(v).IsMissing Then
							xMissing = 1
							Exit For
						End If
					Next v
					If xMissing = 0 Then
						If analysis.MxM.Vt(analysis.MxM.YPos).IsMissing Then yMissing = 1
					End If
				End If

				' A row is kept only if all three flags are clear. A row excluded for any missing
				' reason, including a missing response, is counted in XMissing.
				If (xMissing = 0 And yMissing = 0 And respMissing = 0) Then
					obs = obs + 1
					yValues(obs) = yValue
					'''''''''''''''''''''''''''''''''''''''''
					' Save the Y & X Values in the Array
					'''''''''''''''''''''''''''''''''''''''''
					obsRec = template.Clone()
					obsRec.Row = row
					obsRec.YMissing = yMissing
					ReDim obsRec.CI(analysis.MxM.NumCXVars)
					ReDim obsRec.X(analysis.MxM.NumNXVars)

					' obs and NumRows.Used rise together in this loop, so RowUsed, RowNM and Row
					' hold the same row numbers.
					analysis.MxM.NumRows.Used = analysis.MxM.NumRows.Used + 1
					analysis.MxM.A.RowUsed(obs) = row
					analysis.MxM.A.RowNM(analysis.MxM.NumRows.Used) = row
					analysis.MxM.A.Row(analysis.MxM.NumRows.Used) = row
					If analysis.MxM.NumNXVars > 0 Then
						For k = 1 To analysis.MxM.NumNXVars
							xVal = analysis.MxM.XObs(analysis.MxM.Mdl.Vars(k).Var.VarNo)
							analysis.MxM.Mdl.Vars(k).Mean += xVal
							analysis.MxM.Mdl.Vars(k).MeanCnt += 1.0
							obsRec.X(k) = xVal
							' The first kept observation seeds both bounds, and later ones only
							' widen them. For example, values 3, 1, 5 give a minimum of 1 and a
							' maximum of 5.
							If obs > 1 Then
								If xVal < analysis.MxM.Mat.MinHold(k) Then
									analysis.MxM.Mat.MinHold(k) = xVal
								End If
								If xVal > analysis.MxM.Mat.MaxHold(k) Then
									analysis.MxM.Mat.MaxHold(k) = xVal
								End If
							Else
								analysis.MxM.Mat.MinHold(k) = xVal
								analysis.MxM.Mat.MaxHold(k) = xVal
							End If
						Next k
					End If
					If analysis.MxM.NumCXVars > 0 Then
						For k = 1 To analysis.MxM.NumCXVars
							varIndex = k + analysis.MxM.NumNXVars
							' When SubjectType is 1, each observation becomes its own level, whose
							' value equals its count, so after n rows C holds 1 to n.
							If analysis.MxM.Mdl.Vars(varIndex).SubjectType = 1 Then
								analysis.MxM.Mdl.Cat(k).NumC += 1
								numC = analysis.MxM.Mdl.Cat(k).NumC
								ReDim Preserve analysis.MxM.Mdl.Cat(k).C(numC)
								analysis.MxM.Mdl.Cat(k).C(numC) = numC
							Else
								colNo = analysis.MxM.Mdl.Vars(varIndex).Var.VarNo
								' Otherwise the raw cell value is passed to AddUniqueObject with
								' the level list C and its count NumC, and a level index is
								' written into obsRec.CI(k).
								LogLinearModelHelpers.AddUniqueObject(analysis.MxM.XObs(colNo), analysis.MxM.Mdl.Vars(varIndex).Var.DataType, analysis.MxM.Mdl.Cat(k).NumC, analysis.MxM.Mdl.Cat(k).C, obsRec.CI(k))
							End If
						Next k
					End If
				Else
					analysis.MxM.NumRows.XMissing = analysis.MxM.NumRows.XMissing + 1
				End If
			Else
				analysis.MxM.NumRows.Filtered = analysis.MxM.NumRows.Filtered + 1
			End If
		Next row
		' At least two usable rows are required.
		If analysis.MxM.NumRows.Used < 2 Then
			analysis.MxM.FormError = StringTable.GetString(1143962)
			Return
		End If
		' Mean turns from a running sum into an average. A numeric predictor whose minimum equals
		' its maximum is constant, and it aborts with a message that names its label.
		For i = 1 To analysis.MxM.NumNXVars
			If analysis.MxM.Mdl.Vars(i).MeanCnt > 0.0 Then
				analysis.MxM.Mdl.Vars(i).Mean = analysis.MxM.Mdl.Vars(i).Mean / analysis.MxM.Mdl.Vars(i).MeanCnt
			End If
			If analysis.MxM.Mat.MinHold(i) = analysis.MxM.Mat.MaxHold(i) Then
				analysis.MxM.FormError = StringTable.GetString(1108614) & analysis.MxM.Mdl.VLab(i) & StringTable.GetString(1108691)
				Return
			End If
		Next i
		analysis.MxM.Nobs = obs
		ReDim Preserve yValues(obs)

		' The distinct response values of the kept rows fill NumUnique and UniqueValues, which are
		' used later for the size check and for SortIndex.
		ProgressReporter.GetUniqueValues(obs, yValues, analysis.NumUnique, analysis.UniqueValues)
		ReDim Preserve analysis.MxM.A.RowUsed(obs)
		ReDim Preserve analysis.MxM.A.RowNM(analysis.MxM.NumRows.Used)
		ReDim Preserve analysis.MxM.A.Row(analysis.MxM.NumRows.Used)
		ReDim Preserve analysis.MxM.A.RowNY(analysis.MxM.NumRows.YMissing)
		'''''''''''''''''''''''''''''''''''''''''''''''''''
		' Add variables for the categorical independent factors
		' Get lengths of variables
		''''''''''''''''''''''''''''''''''''''''''''''''''''
		For i = 1 To analysis.MxM.NumCXVars
			idx = i + analysis.MxM.NumNXVars
			' Each categorical predictor's level list is tabulated, and its level count is copied
			' into NumLevels.
			ColumnWriter.TabulateCategories(analysis.MxM.Mdl.Cat(i).NumC, analysis.MxM.Mdl.Cat(i).C, analysis.MxM.Mdl.Cat(i).CI, analysis.MxM.Mdl.Cat(i).CIS, analysis.MxM.Mdl.Vars(idx).Var)
			analysis.MxM.Mdl.Vars(idx).NumLevels = analysis.MxM.Mdl.Cat(i).NumC
		Next i
		RegressionSolver.SetCategoryLevels(1, analysis.MxM.NumNXVars, analysis.MxM.NumCXVars, analysis.MxM.YPos, catType, analysis.MxM.Mdl)
		' Any form errors?
		If Len(analysis.MxM.FormError) > 0 Then
			analysis.MxM.Mdl.FormError = analysis.MxM.FormError
			Return
		End If

		ReDim analysis.Rows(analysis.MxM.NumRows.Used)

		' X(0) of each row holds the column of the first Y variable, and its sum and sum of
		' squares feed S_Square.
		yVarNo = analysis.MxM.YVars(1).Var.VarNo
		sumX = 0.0
		sumSqX = 0.0
		obsCount = 0.0

		' The second pass rereads only the kept rows through RowNM, so the sheet must return the
		' same data as in the first pass.
		For obs = 1 To analysis.MxM.NumRows.Used
			row = analysis.MxM.A.RowNM(obs)
			CellWriter.ReadRecord(row, analysis.MxM.NumVars, analysis.MxM.Vt, analysis.MxM.XObs, anyMissing)
			If analysis.ResponseVar.Var.VarNo > 0 Then
				analysis.ResponseVar.Var.Row = row
				yValue = CellWriter.GetVariableValue(analysis.ResponseVar.Var)
			Else
				yValue = row
			End If
			With analysis.Rows(obs)
				ReDim .CodeIndex(analysis.MxM.NumCXVars)
				ReDim .X(analysis.MxM.NumNXVars)
				' Slot 0 of CodeIndex holds the sheet row, and slots 1 to NumCXVars hold the level
				' codes.
				.CodeIndex(0) = row
				.Row = row
				.X(0) = analysis.MxM.XObs(yVarNo)
				.Y = yValue
				obsCount = obsCount + 1.0
				sumX = sumX + .X(0)
				sumSqX = sumSqX + .X(0) * .X(0)
				For k = 1 To analysis.MxM.NumNXVars
					.X(k) = analysis.MxM.XObs(analysis.MxM.Mdl.Vars(k).Var.VarNo)
				Next k
				For k = 1 To analysis.MxM.NumCXVars
					varIndex = k + analysis.MxM.NumNXVars
					If analysis.MxM.Mdl.Vars(varIndex).SubjectType <> 1 Then
						colNo = analysis.MxM.Mdl.Vars(varIndex).Var.VarNo
						' Numeric-looking values are converted with MathHelper.ReadDouble before
						' AddUniqueObject returns their level index in catIndex.
						If IsNumeric(analysis.MxM.XObs(colNo)) Then
							analysis.MxM.XObs(colNo) = MathHelper.ReadDouble(analysis.MxM.XObs(colNo))
						End If
						LogLinearModelHelpers.AddUniqueObject(analysis.MxM.XObs(colNo), analysis.MxM.Mdl.Vars(varIndex).Var.DataType, analysis.MxM.Mdl.Cat(k).NumC, analysis.MxM.Mdl.Cat(k).C, catIndex)
						.CodeIndex(k) = catIndex
					Else
						' For SubjectType 1 the code is the observation position, which matches
						' the first pass, where level i has value i.
						.CodeIndex(k) = obs
					End If
				Next k
			End With
		Next obs
		' S_Square is the population variance: sum of squares minus n times the squared mean,
		' divided by n. For example, 1, 2, 3 give (14 - 12) / 3 = 2/3. A non-positive result, or n
		' of 1 or less, falls back to 1.0.
		If obsCount > 1.0 Then
			sumX = sumX / obsCount
			sumSqX = sumSqX - obsCount * sumX * sumX
			If sumSqX > 0.0 Then
				analysis.S_Square = sumSqX / obsCount
			Else
				analysis.S_Square = 1.0
			End If
		Else
			analysis.S_Square = 1.0
		End If

		' The number of groups is the level count of the BIndex category, and each row's
		' CodeIndex(BIndex) picks its group.
		analysis.NumGroups = analysis.MxM.Mdl.Cat(analysis.BIndex).NumC
		' Only class slot 1 is filled, and a ClassVars value of 0 means a single level.
		For row = 1 To 1
			If analysis.ClassVars(row) > 0 Then
				analysis.ClassLevels(row) = analysis.MxM.Mdl.Cat(analysis.ClassVars(row)).NumC
			Else
				analysis.ClassLevels(row) = 1
			End If
		Next row
		' * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * *
		'  Compute number of values in the design matrix in this block for each
		'  Response variable and every class variable.
		ReDim analysis.Groups(analysis.NumGroups)
		' Each group collects the positions of its rows within analysis.Rows, in row order,
		' growing ObsNum by one each time.
		For row = 1 To analysis.MxM.NumRows.Used
			k = analysis.Rows(row).CodeIndex(analysis.BIndex)
			analysis.Groups(k).NumObs = analysis.Groups(k).NumObs + 1
			ReDim Preserve analysis.Groups(k).ObsNum(analysis.Groups(k).NumObs)
			analysis.Groups(k).ObsNum(analysis.Groups(k).NumObs) = row
		Next row
		' With no response variable, the unique values become 1 up to the largest group size, and
		' each observation's Y later becomes its position in its group. For example, group sizes 3
		' and 5 give the values 1 to 5.
		If analysis.ResponseVar.Var.VarNo = 0 Then
			maxCount = 0
			For i = 1 To analysis.NumGroups
				If maxCount < analysis.Groups(i).NumObs Then maxCount = analysis.Groups(i).NumObs
			Next i
			analysis.NumUnique = maxCount
			ReDim analysis.UniqueValues(maxCount)
			For i = 1 To maxCount
				analysis.UniqueValues(i) = i
			Next i
		End If

		' ================================================================================ *
		'  Loops for response variables
		For i = 1 To analysis.NumGroups
			With analysis.Groups(i)
				ReDim .SortedObs(.NumObs)
				ReDim .Y(.NumObs)
				ReDim groupY(.NumObs)
				For idx = 1 To .NumObs
					row = .ObsNum(idx)
					If analysis.ResponseVar.Var.VarNo > 0 Then
						groupY(idx) = analysis.Rows(row).Y
					Else
						groupY(idx) = idx
						analysis.Rows(row).Y = idx
					End If
					' ClassIndex and SubIndex come from the group's first observation. Only case 1
					' takes the class code of that row, and every other case gives 0.
					If idx = 1 Then
						Select Case analysis.ClassLevels(0)
							Case 0
								.ClassIndex = 0
								.SubIndex = 0
							Case 1
								.ClassIndex = analysis.Rows(row).CodeIndex(analysis.ClassVars(1))
								.SubIndex = 0
							Case Else
								.ClassIndex = 0
								.SubIndex = 0
						End Select
					End If
				Next idx
				' A group with more observations than there are distinct values aborts, and this
				' check writes ErrorMessage rather than FormError.
				If .NumObs > analysis.NumUnique Then
					analysis.ErrorMessage = StringTable.GetString(1144067)
					Return
				End If
				' RankIndices fills order with group positions ranked by groupY, so SortedObs and
				' Y come out in ranked order.
				Call ArraySorter.RankIndices(.NumObs, groupY, order)

				ReDim .SortIndex(.NumObs)
				For idx = 1 To .NumObs
					k = order(idx)
					.SortedObs(idx) = .ObsNum(k)
					.Y(idx) = groupY(k)
					' SortIndex holds the 1-based position of each sorted Y in UniqueValues, found
					' by linear search, and a value that is not found stays 0.
					For u = 1 To analysis.NumUnique
						If .Y(idx) = analysis.UniqueValues(u) Then
							.SortIndex(idx) = u
							Exit For
						End If
					Next u
				Next idx
			End With
		Next i

		' Each categorical predictor's levels are copied into Class_Item, and BaseId is set to the
		' last level matching Base, compared without regard to case.
		For k = 1 To analysis.MxM.NumCXVars
			With analysis.MxM.Mdl.Vars(k + analysis.MxM.NumNXVars)
				numCat = analysis.MxM.Mdl.Cat(k).NumC
				.MxM.Class_Item.NumCat = numCat
				ReDim .MxM.Class_Item.Cat(numCat)
				For colNo = 1 To numCat
					.MxM.Class_Item.Cat(colNo) = analysis.MxM.Mdl.Cat(k).C(colNo)
					If (UCase(.MxM.Class_Item.Cat(colNo)) = UCase(.MxM.Class_Item.Base)) Then
						.MxM.Class_Item.BaseId = colNo
					End If
				Next colNo

				' C_Type can override the matched BaseId: types 0 to 3 pick a fixed position, type
				' 4 keeps the match or else 1, and types 5 to 7 store negative codes. Any other
				' type keeps the match.
				Select Case .MxM.Class_Item.C_Type
					Case 0
						.MxM.Class_Item.BaseId = 1
					Case 1
						.MxM.Class_Item.BaseId = 2
					Case 2
						.MxM.Class_Item.BaseId = 3
					Case 3
						.MxM.Class_Item.BaseId = .MxM.Class_Item.NumCat
					Case 4
						If .MxM.Class_Item.BaseId = 0 Then
							.MxM.Class_Item.BaseId = 1
						End If
					Case 5
						.MxM.Class_Item.BaseId = -1
					Case 6
						.MxM.Class_Item.BaseId = -2
					Case 7
						.MxM.Class_Item.BaseId = -3
				End Select

				' BaseId is capped at the level count, so C_Type 2 with two levels gives 3, which
				' becomes 2, while negative codes are left as they are.
				If .MxM.Class_Item.BaseId > .MxM.Class_Item.NumCat Then
					.MxM.Class_Item.BaseId = .MxM.Class_Item.NumCat
				End If
			End With
		Next k
	End Sub
End Module
End Namespace
