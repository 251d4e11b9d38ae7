' Parses variable and column specifications into factor arrays and builds a categorical regression
' model from them. It also reads and classifies the data rows, derives category coding, design
' columns, labels and contrast matrices, and computes the fit's summary statistics. The SetupModel
' routines fill an MRType through ParseFactors (which relies on ParseTermSpec) and
' CellWriter.ReadVariables, then expand the model string. ReadObservations works on an MRType
' whose variables are already set, and calls SetCategoryCoding before BuildTerms, which enumerates
' design columns with ComputeDesignDimension and AdvanceLevelCounter. ReportSettings supplies
' shared state: SheetColumnCount, LevelNames, OutputStyle and Epsilon.
Option Strict Off
Option Explicit On
Namespace Reporting
	Module ModelBuilder2
		' Converts a column string denoting model variable(s) into the Factors array.
		Public Sub ParseFactors(ByRef c As Object, ByRef cVarsFound As Integer, ByRef errCol As Integer, ByRef V As Integer, ByRef F As Factors.FactorType(), Optional ByVal LeaveOverlap As Boolean = False, Optional ByRef ErrorStr As String = "")
			Dim xtype As Integer
			Dim lev() As Integer
			Dim r, iMax, ic, Lin As Integer
			Dim xvalue As String
			Dim xref() As Object
			Dim c2 As String
			Dim ind(0) As String
			Dim cx(0) As String
			ReDim xref(0)
			ReDim lev(0)
			Dim cInterval, lcol, rcol As Integer
			Dim varNos(0) As Integer
			' CStr and Trim run first, so an all-blank cell returns V = 0 and leaves F as the
			' caller had it.
			c2 = Trim(CStr(c))
			If ButtonMetrics.IsBlank(c2) Then
				V = 0
				Exit Sub
			End If
			' Each ReplaceText rewrites one alternative token into a canonical one. Several
			' sources share a target, so after this block only the canonical forms remain for the
			' splitting steps below.
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(119935), StringTable.GetString(50054))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(49370), StringTable.GetString(37189))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(525174), StringTable.GetString(233986))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(476397), StringTable.GetString(233986))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(525179), StringTable.GetString(341362))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(525184), StringTable.GetString(341362))
			' ParseFactorsAlt has no counterpart of this ReplaceWithin call; it is the only
			' difference between the two routines.
			c2 = StringSplitter.ReplaceWithin(c2, StringTable.GetString(50054), StringTable.GetString(37189), StringTable.GetString(36888))
			' The four ReplaceTokens calls turn each interaction or separator token into the
			' 525189 placeholder, with the 37189/36888 pair that ParseTermSpec treats as opening
			' and closing marks passed along. The placeholder becomes TermSeparator only after the
			' remaining 37148 and 76846 tokens have been turned into InteractionSymbol.
			c2 = StringSplitter.ReplaceTokens(c2, StringTable.GetString(37148), StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
			c2 = StringSplitter.ReplaceTokens(c2, StringTable.GetString(76846), StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
			c2 = StringSplitter.ReplaceTokens(c2, DataTypes.TermSeparator, StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
			c2 = StringSplitter.ReplaceTokens(c2, DataTypes.InteractionSymbol, StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(37148), DataTypes.InteractionSymbol)
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(76846), DataTypes.InteractionSymbol)
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(525189), DataTypes.TermSeparator)
			' The substitutions can leave nothing behind; that case also yields V = 0 without
			' touching F.
			If Len(c2) < 1 Then
				V = 0
			Else
				ReDim ind(1)
				ReDim cx(1)
				' Work arrays are 1-based with index 0 unused. They start with 100 slots and grow
				' by 100 with ReDim Preserve whenever V passes iMax, so any number of columns
				' fits.
				iMax = 100
				ReDim varNos(iMax)
				ReDim xref(iMax)
				ReDim lev(iMax)
				xvalue = ""
				' If the interaction symbol occurs anywhere, terms are split only on it and blanks
				' inside a term are kept; otherwise each blank-separated word is a term. ic
				' receives the term count and ind holds the terms from index 1.
				If InStr(c2, DataTypes.InteractionSymbol) > 0 Then
					ic = StringSplitter.Split(c2, DataTypes.InteractionSymbol, ind)
				Else
					ic = StringSplitter.SplitBlanks(c2, ind)
				End If
				V = 0
				' A SheetColumnCount of 0 is treated as 256 and written back to ReportSettings, so the
				' value persists for later calls. It caps the column numbers accepted.
				If ReportSettings.SheetColumnCount = 0 Then ReportSettings.SheetColumnCount = 256
				' Each term becomes a column range lcol..rcol plus a coding type and a reference
				' value. A range expands into one entry per column, all sharing those settings: a
				' term resolving to 5 and 3 is swapped to 3..5 and adds three entries, for columns
				' 3, 4 and 5.
				For r = 1 To ic
					ParseTermSpec(ind(r), lcol, rcol, xvalue, xtype, cVarsFound, errCol)
					' ParseTermSpec returns lcol 0 for a term it cannot resolve to a column. That
					' case is an error, unlike an out-of-range column, which is only dropped.
					If lcol > 0 Then
						If lcol > rcol Then MathHelper.Swap(lcol, rcol)
						' Items whose columns fall outside 1..SheetColumnCount are dropped without an
						' error.
						If 0 < lcol And rcol <= ReportSettings.SheetColumnCount And lcol <= ReportSettings.SheetColumnCount And rcol > 0 Then
							For cInterval = lcol To rcol
								V = V + 1
								If V > iMax Then
									iMax = iMax + 100
									ReDim Preserve varNos(iMax)
									ReDim Preserve xref(iMax)
									ReDim Preserve lev(iMax)
								End If
								varNos(V) = cInterval
								' When ParseTermSpec yields a value, both the coding type and the
								' reference are recorded; numeric text is stored as a Double,
								' anything else as the string. Otherwise lev and xref keep their
								' defaults, 0 and Nothing.
								If Len(xvalue) > 0 Then
									lev(V) = xtype
									If IsNumeric(xvalue) Then
										xref(V) = MathHelper.ReadDouble(xvalue)
									Else
										xref(V) = xvalue
									End If
								End If
							Next cInterval
						End If
					Else
						' ErrorStr gets the quoted term followed by a fixed message. On the early
						' return, entries added for earlier terms stay counted in V.
						ErrorStr = ValueFormatter.Quote(ind(r), False) & StringTable.GetString(1169587)
						If LeaveOverlap Then Exit Sub
						Err.Description = ErrorStr
						Err.Raise(33000)
					End If
				Next r
				ReDim ind(0)
				ReDim cx(0)
				c2 = ""
			End If
			' F is reallocated only when at least one column was accepted and LeaveOverlap is
			' False; otherwise the caller's F is untouched even when V > 0.
			If V <= 0 Or LeaveOverlap Then Exit Sub
			ReDim F(V)
			For Lin = 1 To V
				F(Lin).Var.VarNo = varNos(Lin)
				' Name and label are looked up by column number alone, so a column listed twice
				' produces two factors with identical names.
				F(Lin).VarName = CellWriter.GetVariableName(0, 0.0#, 0, F(Lin).Var.VarNo)
				F(Lin).VarLabel = CellWriter.VariableLabel(F(Lin).Var.VarNo)
				F(Lin).C_Type = lev(Lin)
				' Len of Nothing or of an empty string is 0, giving RefFlag 0; any stored value, a
				' Double included, gives RefFlag 1. SetCategoryCoding searches the categories for
				' Ref only when RefFlag is 1.
				If Len(xref(Lin)) = 0 Then
					F(Lin).RefFlag = 0
					F(Lin).Ref = ""
				Else
					F(Lin).RefFlag = 1
					' Numeric references are stored as Double through ReadDouble; others keep
					' their text.
					If IsNumeric(xref(Lin)) = False Then
						F(Lin).Ref = xref(Lin)
					Else
						F(Lin).Ref = MathHelper.ReadDouble(xref(Lin))
					End If
				End If
			Next Lin
		End Sub
		''' <summary>
		''' Identical to ParseFactors except that it skips the ReplaceWithin call before the
		''' ReplaceTokens steps. Every other rule of ParseFactors, including LeaveOverlap and error
		''' 33000, holds here unchanged.
		''' </summary>
		Public Sub ParseFactorsAlt(ByRef c As Object, ByRef cVarsFound As Integer, ByRef errCol As Integer, ByRef V As Integer, ByRef F As Factors.FactorType(), Optional ByVal LeaveOverlap As Boolean = False, Optional ByRef ErrorStr As String = "")
			Dim xtype As Integer
			Dim lev() As Integer
			Dim r, iMax, ic, Lin As Integer
			Dim xvalue As String
			Dim xref() As Object
			Dim c2 As String
			Dim ind(0) As String
			Dim cx(0) As String
			ReDim xref(0)
			ReDim lev(0)
			Dim cInterval, lcol, rcol As Integer
			Dim varNos(0) As Integer
			c2 = Trim(CStr(c))
			If ButtonMetrics.IsBlank(c2) Then
				V = 0
				Exit Sub
			End If
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(119935), StringTable.GetString(50054))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(49370), StringTable.GetString(37189))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(525174), StringTable.GetString(233986))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(476397), StringTable.GetString(233986))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(525179), StringTable.GetString(341362))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(525184), StringTable.GetString(341362))
			c2 = StringSplitter.ReplaceTokens(c2, StringTable.GetString(37148), StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
			c2 = StringSplitter.ReplaceTokens(c2, StringTable.GetString(76846), StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
			c2 = StringSplitter.ReplaceTokens(c2, DataTypes.TermSeparator, StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
			c2 = StringSplitter.ReplaceTokens(c2, DataTypes.InteractionSymbol, StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(37148), DataTypes.InteractionSymbol)
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(76846), DataTypes.InteractionSymbol)
			c2 = ValueFormatter.ReplaceText(c2, StringTable.GetString(525189), DataTypes.TermSeparator)
			If Len(c2) < 1 Then
				V = 0
			Else
				ReDim ind(1)
				ReDim cx(1)
				iMax = 100
				ReDim varNos(iMax)
				ReDim xref(iMax)
				ReDim lev(iMax)
				xvalue = ""
				If InStr(c2, DataTypes.InteractionSymbol) > 0 Then
					ic = StringSplitter.Split(c2, DataTypes.InteractionSymbol, ind)
				Else
					ic = StringSplitter.SplitBlanks(c2, ind)
				End If
				V = 0
				' SheetColumnCount is written back here as in ParseFactors, so whichever parser
				' runs first fixes it at 256.
				If ReportSettings.SheetColumnCount = 0 Then ReportSettings.SheetColumnCount = 256
				For r = 1 To ic
					ParseTermSpec(ind(r), lcol, rcol, xvalue, xtype, cVarsFound, errCol)
					If lcol > 0 Then
						If lcol > rcol Then MathHelper.Swap(lcol, rcol)
						If 0 < lcol And rcol <= ReportSettings.SheetColumnCount And lcol <= ReportSettings.SheetColumnCount And rcol > 0 Then
							For cInterval = lcol To rcol
								V = V + 1
								If V > iMax Then
									iMax = iMax + 100
									ReDim Preserve varNos(iMax)
									ReDim Preserve xref(iMax)
									ReDim Preserve lev(iMax)
								End If
								varNos(V) = cInterval
								If Len(xvalue) > 0 Then
									lev(V) = xtype
									If IsNumeric(xvalue) Then
										xref(V) = MathHelper.ReadDouble(xvalue)
									Else
										xref(V) = xvalue
									End If
								End If
							Next cInterval
						End If
					Else
						ErrorStr = ValueFormatter.Quote(ind(r), False) & StringTable.GetString(1169587)
						If LeaveOverlap Then Exit Sub
						Err.Description = ErrorStr
						Err.Raise(33000)
					End If
				Next r
				ReDim ind(0)
				ReDim cx(0)
				c2 = ""
			End If
			If V <= 0 Or LeaveOverlap Then Exit Sub
			ReDim F(V)
			For Lin = 1 To V
				F(Lin).Var.VarNo = varNos(Lin)
				F(Lin).VarName = CellWriter.GetVariableName(0, 0.0#, 0, F(Lin).Var.VarNo)
				F(Lin).VarLabel = CellWriter.VariableLabel(F(Lin).Var.VarNo)
				F(Lin).C_Type = lev(Lin)
				If Len(xref(Lin)) = 0 Then
					F(Lin).RefFlag = 0
					F(Lin).Ref = ""
				Else
					F(Lin).RefFlag = 1
					If IsNumeric(xref(Lin)) = False Then
						F(Lin).Ref = xref(Lin)
					Else
						F(Lin).Ref = MathHelper.ReadDouble(xref(Lin))
					End If
				End If
			Next Lin
		End Sub
		''' <summary>
		''' Counts the design columns of one term. NumDF is the product of (Levels - 1) over
		''' variables with more than one level; the others contribute a factor of 1. Example: levels
		''' 3 and 4 give NumDF = 2 * 3 = 6. It also seeds Counter with the starting level
		''' combination that AdvanceLevelCounter steps from.
		''' </summary>
		Public Sub ComputeDesignDimension(ByRef NumDF As Integer, ByRef NumVars As Integer, ByRef Counter() As Integer, ByRef Levels() As Integer, ByRef RefIndex() As Integer, ByRef Types() As Integer)
			Dim iv As Integer
			NumDF = 1
			For iv = 1 To NumVars
				' A reference at level 1 makes the counter start at 2, so the first combination
				' already skips it. With a single level there is nothing to skip, and RefIndex is
				' cleared to 0 in the array the caller passed.
				If RefIndex(iv) = 1 Then
					If Levels(iv) > 1 Then
						Counter(iv) = 2
					Else
						RefIndex(iv) = 0
					End If
					If Levels(iv) > 1 Then NumDF = NumDF * (Levels(iv) - 1)
				Else
					' Any other reference position starts the counter at level 1; later steps skip
					' the reference level.
					Counter(iv) = 1
					If Levels(iv) > 1 Then NumDF = NumDF * (Levels(iv) - 1)
				End If
			Next iv
		End Sub
		''' <summary>
		''' Reorders each category list into the sort order held in CI, records that order in the
		''' matching model variable's Levels, and then fixes each variable's reference category.
		''' Slot fh maps to model column iLoCrossedVars when fh is 0, and to fh + iLoInVars
		''' otherwise. ReadObservations passes iLo = 1, the numeric-variable count as iLoInVars and
		''' YPos as iLoCrossedVars. A slot above 0 with fewer than two categories sets FormError and
		''' stops, leaving earlier slots already rewritten.
		''' </summary>
		Public Sub SetCategoryCoding(ByRef iLo As Integer, ByRef iLoInVars As Integer, ByRef iHiCrossedVars As Integer, ByRef iLoCrossedVars As Integer, ByRef C As CategoryModels.MLCatType, ByRef Model As CategoryModels.MdlModelType)
			Dim fh As Integer
			Dim cR As String
			Dim cRow, Col, iCN, t As Integer
			With Model
				For fh = iLo To iHiCrossedVars
					' Values are read from this clone while .Cat(fh).C is overwritten in place, so
					' no entry is read after being replaced. C is ByRef and ends up holding the
					' clone of the last slot processed.
					C = CType(.Cat(fh).Clone(), CategoryModels.MLCatType)
					If C.NumC < 2 And fh > 0 Then
						.FormError = StringTable.GetString(148286) & .VLab(fh + iLoInVars) & StringTable.GetString(1108716)
						Exit Sub
					End If
					If fh = 0 Then Col = iLoCrossedVars Else Col = fh + iLoInVars
					.Vars(Col).NumLevels = C.NumC
					ReDim .Vars(Col).Levels(C.NumC)
					For t = 1 To C.NumC
						' Example: C = (b, a, c) with CI = (2, 1, 3) becomes (a, b, c) in
						' .Cat(fh).C, with Levels = (2, 1, 3). Numeric text is stored as Double.
						If IsNumeric(C.C(C.CI(t))) Then
							.Cat(fh).C(t) = MathHelper.ReadDouble(C.C(C.CI(t)))
						Else
							.Cat(fh).C(t) = C.C(C.CI(t))
						End If
						.Vars(Col).Levels(t) = .Cat(fh).CI(t)
					Next t
				Next fh
				' This second pass runs after every list has been reordered, so reference
				' positions refer to the sorted categories.
				For fh = iLo To iHiCrossedVars
					If fh = 0 Then Col = iLoCrossedVars Else Col = fh + iLoInVars
					' Coding types 0, 1 and 2 set no reference here. Types 8 to 12 take categories
					' 1 to 5, clamped to NumC: with NumC = 3, type 11 asks for 4 and gets 3.
					Select Case .Vars(Col).C_Type
						Case 8 'UseFirstAsRef
							.Vars(Col).RefIndex = 1
							.Vars(Col).Ref = .Cat(fh).C(1)
						Case 9 'UseSecondAsRef
							iCN = 2
							If iCN > .Cat(fh).NumC Then iCN = .Cat(fh).NumC
							.Vars(Col).RefIndex = iCN
							.Vars(Col).Ref = .Cat(fh).C(iCN)
						Case 10 'UseThirdAsRef
							iCN = 3
							If iCN > .Cat(fh).NumC Then iCN = .Cat(fh).NumC
							.Vars(Col).RefIndex = iCN
							.Vars(Col).Ref = .Cat(fh).C(iCN)
						Case 11 'UseFourthAsRef
							iCN = 4
							If iCN > .Cat(fh).NumC Then iCN = .Cat(fh).NumC
							.Vars(Col).RefIndex = iCN
							.Vars(Col).Ref = .Cat(fh).C(iCN)
						Case 12 'UseFifthAsRef
							iCN = 5
							If iCN > .Cat(fh).NumC Then iCN = .Cat(fh).NumC
							.Vars(Col).RefIndex = iCN
							.Vars(Col).Ref = .Cat(fh).C(iCN)
						Case 3, 4, 5, 6, 7, 13
							'For these, refcat = last category.
							iCN = .Cat(fh).NumC
							.Vars(Col).RefIndex = iCN
							.Vars(Col).Ref = .Cat(fh).C(iCN)
					End Select
					If .Vars(Col).RefFlag = 1 Then
						'RefFlag = 1 if reference category is specified otherwise equals 0.
						'Look for ref option in custom category list.
						For cRow = 1 To .Cat(fh).NumC
							' The first match by DataTypeComparer replaces any position chosen by
							' the coding-type cases above.
							If DataTypeComparer.ValuesEqual(.Vars(Col).Var.DataType, .Vars(Col).Ref, .Cat(fh).C(cRow)) Then
								.Vars(Col).RefIndex = cRow
								Exit For
							End If
						Next cRow
						' This block runs only while RefIndex is still 0. The value is then read
						' as one of the keywords ParseTermSpec emits as its default, chosen there
						' by VarNumb. VarNumb -1 gives NumC + 1 with a suffixed last-category
						' label. VarNumb 0 to 4 give positions 1 to 5, clamped to NumC. VarNumb 5,
						' or any other value, gives the last category.
						If .Vars(Col).RefIndex = 0 Then
							cR = CStr(.Vars(Col).Ref)
							' A value matching none of the keywords leaves RefIndex at 0.
							Select Case cR
								Case StringTable.GetString(1169068)
									.Vars(Col).RefIndex = .Cat(fh).NumC + 1
									.Vars(Col).Ref = .Cat(fh).C(.Cat(fh).NumC) & StringTable.GetString(1169093)
								Case StringTable.GetString(1169733)
									.Vars(Col).RefIndex = 1
									.Vars(Col).Ref = .Cat(fh).C(1)
								Case StringTable.GetString(1169760)
									iCN = 2
									If iCN > .Cat(fh).NumC Then iCN = .Cat(fh).NumC
									.Vars(Col).RefIndex = iCN
									.Vars(Col).Ref = .Cat(fh).C(iCN)
								Case StringTable.GetString(1169787)
									iCN = 3
									If iCN > .Cat(fh).NumC Then iCN = .Cat(fh).NumC
									.Vars(Col).RefIndex = iCN
									.Vars(Col).Ref = .Cat(fh).C(iCN)
								Case StringTable.GetString(1169814)
									iCN = 4
									If iCN > .Cat(fh).NumC Then iCN = .Cat(fh).NumC
									.Vars(Col).RefIndex = iCN
									.Vars(Col).Ref = .Cat(fh).C(iCN)
								Case StringTable.GetString(1169841)
									iCN = 5
									If iCN > .Cat(fh).NumC Then iCN = .Cat(fh).NumC
									.Vars(Col).RefIndex = iCN
									.Vars(Col).Ref = .Cat(fh).C(iCN)
								Case StringTable.GetString(1169039)
									.Vars(Col).RefIndex = .Cat(fh).NumC
									.Vars(Col).Ref = .Cat(fh).C(.Cat(fh).NumC)
							End Select
						End If
					Else
						' Without an explicit reference the last category is used, overriding any
						' choice made by the coding-type cases above.
						.Vars(Col).RefIndex = .Cat(fh).NumC
						.Vars(Col).Ref = .Cat(fh).C(.Cat(fh).NumC)
					End If
					' The chosen index is copied to the category record so that both views agree.
					.Cat(fh).RefIndex = .Vars(Col).RefIndex
				Next fh
			End With
		End Sub
		''' <summary>
		''' Builds the label piece for variable position ix of design column i from two category
		''' names, s0 and s1, together with the variable label. It starts iLabel when ix = 1 and
		''' otherwise appends with the 193246 joiner. iHiCrossedVars is subtracted from the variable
		''' index to reach the variable's slot in Cat.
		''' </summary>
		Public Sub AppendInteractionLabel(ByVal i As Integer, ByVal ix As Integer, ByVal iHiCrossedVars As Integer, ByVal Model As CategoryModels.MdlModelType, ByRef iLabel As String)
			Dim VarType As Integer
			Dim s0, s1 As String
			Dim VarCol, Level2, Level1 As Integer
			Dim PartialLabel As String
			VarCol = Model.df(i).VarId(ix)
			VarType = Model.Vars(VarCol).C_Type
			Level1 = 1
			Level2 = 1
			' Types 2 and 8 to 13 pair the current level with the reference; type 3 pairs it with
			' the next level, and type 5 puts the next level first. Example: at level 2, type 3
			' names categories 2 and 3, and type 5 names 3 and 2. Other types leave both at 1,
			' naming category 1 twice.
			Select Case VarType
				Case 2 'UseCellMeans
					Level1 = Model.df(i).Lvl(ix)
					Level2 = Model.Vars(VarCol).RefIndex
				Case 8, 9, 10, 11, 12, 13
					Level1 = Model.df(i).Lvl(ix)
					Level2 = Model.Vars(VarCol).RefIndex
				Case 3 'UseDifferenceFromNext
					Level1 = Model.df(i).Lvl(ix)
					Level2 = Model.df(i).Lvl(ix) + 1
				Case 5 'UseDifferenceFromPrevious
					Level1 = Model.df(i).Lvl(ix) + 1
					Level2 = Model.df(i).Lvl(ix)
			End Select
			s0 = CStr(Model.Cat(VarCol - iHiCrossedVars).C(Level1))
			s1 = CStr(Model.Cat(VarCol - iHiCrossedVars).C(Level2))
			PartialLabel = StringTable.GetString(37189) & Model.VLab(VarCol) & StringTable.GetString(560962) & s0 & StringTable.GetString(1743) & s1 & StringTable.GetString(36888)
			If ix = 1 Then iLabel = PartialLabel Else iLabel = iLabel & StringTable.GetString(193246) & PartialLabel
		End Sub
		''' <summary>
		''' Gives every design column a text label, then builds the XLab heading array, with one
		''' extra slot for the response label, and splits each heading into two display lines.
		''' bOption 0 treats design column 1 as the intercept: XLab(0) gets the intercept text and
		''' columns 2..NumXs shift down one slot. Example with NumXs = 3: XLab(0) is the intercept,
		''' XLab(1) and XLab(2) come from df(2) and df(3), and XLab(3) is the response. Otherwise
		''' XLab(1..NumXs) map straight across and the response goes to NumXs + 1.
		''' </summary>
		Public Sub BuildColumnLabels(ByRef bOption As Integer, ByRef iResp As Integer, ByRef iLoCrossedVars As Integer, ByRef Model As CategoryModels.MdlModelType)
			Dim idf As Integer
			Dim Base, i As Integer
			Dim Label As String
			Dim RefLabel As String = Nothing
			Dim ixVar As Integer
			For i = 1 To Model.NumXs
				Base = i - 1
				Label = ""
				' A column with no variables is the intercept column BuildTerms creates; it and
				' its reference label get the same fixed text.
				If Model.df(i).NumVars = 0 Then
					Label = StringTable.GetString(387269)
					RefLabel = Label
				Else : Call BuildDesignLabel(i, iLoCrossedVars, Model, Label, RefLabel)
				End If
				Model.df(i).Label = Label
				ReDim Model.df(i).LSMean(0)
				' LSMean is reset to a single slot holding only the reference-level text, dropping
				' any earlier entries.
				Model.df(i).LSMean(0).Ls.Label = RefLabel
			Next i
			With Model
				If bOption = 0 Then
					idf = .NumXs
					ReDim .XLab(idf)
					ReDim .XLab1(idf)
					ReDim .XLab2(idf)
					If .NumXs > 0 Then
						.XLab(0) = StringTable.GetString(387269)
						.XLab(idf) = .VLab(iResp)
						For i = 1 To .NumXs - 1
							.XLab(i) = .df(i + 1).Label
						Next i
					End If
				Else
					idf = .NumXs + 1
					ReDim .XLab(idf)
					ReDim .XLab1(idf)
					ReDim .XLab2(idf)
					.XLab(idf) = .VLab(iResp)
					For i = 1 To .NumXs
						.XLab(i) = .df(i).Label
					Next i
				End If
				' Heading split rules, tried in order: split at the interaction joiner 193246 if
				' present; keep headings of 12 characters or fewer whole; split at 231553 if
				' present; otherwise let SplitLabel work with an empty delimiter.
				For i = 0 To idf
					If InStr(.XLab(i), StringTable.GetString(193246)) <> 0 Then
						Label = StringTable.GetString(193246) : Call ValueFormatter.SplitLabel(Label, .XLab(i), .XLab1(i), .XLab2(i))
					ElseIf Len(.XLab(i)) <= 12 Then
						.XLab1(i) = .XLab(i) : .XLab2(i) = ""
					ElseIf InStr(.XLab(i), StringTable.GetString(231553)) <> 0 Then
						Label = StringTable.GetString(231553) : Call ValueFormatter.SplitLabel(Label, .XLab(i), .XLab1(i), .XLab2(i))
					Else
						Label = "" : Call ValueFormatter.SplitLabel(Label, .XLab(i), .XLab1(i), .XLab2(i))
					End If
				Next i
				' BuildDesignLabel sets the CatVarIdUsed flags, so this count and the 1-based
				' index list cover only variables that appear in some design column.
				For ixVar = 1 To .NumXVars
					If .Vars(ixVar).CatVarIdUsed = 1 Then .NumCatVarIdUsed = .NumCatVarIdUsed + 1
				Next ixVar
				ReDim .CatVarIdUsed(.NumCatVarIdUsed)
				i = 0
				For ixVar = 1 To .NumXVars
					If .Vars(ixVar).CatVarIdUsed = 1 Then i = i + 1 : .CatVarIdUsed(i) = ixVar
				Next ixVar
			End With
		End Sub
		''' <summary>
		''' Builds a model description from three cells of LstVars: the response through
		''' ParseFactors, numeric predictors through CellWriter.ReadVariables and categorical
		''' predictors through ParseFactors. Only ModelText leaves the routine; mr is local. The
		''' Mdl.Vars order is fixed: numeric predictors, then categorical ones, then the response at
		''' YPos, then a frequency variable. ReadObservations and SetCategoryCoding locate variables
		''' by these offsets.
		''' </summary>
		Public Sub SetupModel(ByVal LstVars() As ReportTypes.CellRecord, ByVal iY As Integer, ByVal iX As Integer, ByVal iCat As Integer, ByVal iOrderOpt As Integer, ByVal iModel As Integer, ByVal iOrder As Integer, ByRef ModelText As String)
			Dim mr As BootSettings.MRType = Nothing
			Dim Iv, Inx, Icx, ivx, Istart As Integer
			With mr
				' Passing 0 for both ParseFactors selectors makes every term without explicit
				' options default to the keyword ParseTermSpec picks for VarNumb 0 and to coding
				' type 0.
				Call ParseFactors(LstVars(iY).ParagraphValues(0), 0, 0, .NumYVars, .YVars, False, "")
				Call CellWriter.ReadVariables(LstVars(iX).ParagraphValues(0), 0, 0, .NumNXVars, .XVars)
				Call ParseFactors(LstVars(iCat).ParagraphValues(0), 0, 0, .NumCXVars, .CVars, False, "")
				.Mdl.NumXVars = .NumNXVars + .NumCXVars
				.Mdl.Intercept = 1
				If .Mdl.NumXVars > 0 Then
					' Example: 2 numeric and 3 categorical predictors give YPos = 6 and NumVars =
					' 6 + NumFVars.
					.YPos = .NumNXVars + .NumCXVars + 1
					.NumVars = .NumNXVars + .NumCXVars + 1 + .NumFVars
					ReDim .Mdl.Vars(.NumVars)
					Iv = 0
					' Fixed tags the role: 1 for numeric predictors and the response, 2 for
					' categorical predictors, 4 for the frequency variable. Only the first
					' response and the first frequency entry are used.
					For Inx = 1 To .NumNXVars : Iv = Iv + 1 : .Mdl.Vars(Iv) = .XVars(Inx).Clone() : .Mdl.Vars(Iv).Fixed = 1 : Next Inx
					For Icx = 1 To .NumCXVars : Iv = Iv + 1 : .Mdl.Vars(Iv) = .CVars(Icx).Clone() : .Mdl.Vars(Iv).Fixed = 2 : Next Icx
					If .NumYVars > 0 Then Iv = Iv + 1 : .Mdl.Vars(Iv) = .YVars(1).Clone() : .Mdl.Vars(Iv).Fixed = 1
					If .NumFVars > 0 Then Iv = Iv + 1 : .Mdl.Vars(Iv) = .FVars(1).Clone() : .Mdl.Vars(Iv).Fixed = 4
					For Icx = 1 To .NumCXVars
						CellWriter.PrepareFactor(.Mdl.Vars(.NumNXVars + Icx))
					Next Icx
					ReDim .Mdl.VLab(.NumVars)
					.Mdl.VLab(0) = StringTable.GetString(387269)
					ReDim .Vt(.NumVars)
					.MaxColUsed = 0
					Istart = 0
					For ivx = 1 To .NumVars
						.Mdl.VLab(ivx) = FactorFormatter.FormatFactor(.Mdl.Vars(ivx), Istart, 0)
						.Vt(ivx) = .Mdl.Vars(ivx).Var.Clone()
						If ivx > .NumNXVars And ivx <= .Mdl.NumXVars + .NumCXVars Then .Vt(ivx).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
						' MaxColUsed is the largest sheet column referenced; ReadObservations
						' sizes XObs by it so that every column can be indexed directly.
						If .MaxColUsed < .Mdl.Vars(ivx).Var.VarNo Then .MaxColUsed = .Mdl.Vars(ivx).Var.VarNo
					Next ivx
					' The option cell maps 0..3 to orders 1..4, 4 to order 0 and 5 to 5. Orders 0
					' to 4 build the default model, while 5 reads a custom model string and order
					' from the iModel and iOrder cells. Any other option value leaves MaxOrder
					' unchanged.
					Select Case LstVars(iOrderOpt).ParagraphValues(0)
						Case 0 : .Mdl.MaxOrder = 1
						Case 1 : .Mdl.MaxOrder = 2
						Case 2 : .Mdl.MaxOrder = 3
						Case 3 : .Mdl.MaxOrder = 4
						Case 4 : .Mdl.MaxOrder = 0
						Case 5 : .Mdl.MaxOrder = 5
					End Select
					Select Case .Mdl.MaxOrder
						Case 0, 1, 2, 3, 4 : Call ModelInitializer.BuildDefaultModel(.Mdl)
						Case Else
							.Mdl.InModel = CStr(LstVars(iModel).ParagraphValues(0))
							.Mdl.MaxOrder = CInt(MathHelper.ReadDouble(LstVars(iOrder).ParagraphValues(0)))
					End Select
					' ExpandModelString produces OutModel, whose terms are separated by 433444,
					' the same token BuildTerms splits on. ModelText swaps that token for one of
					' two strings, depending on OutputStyle.
					LogLinearModelHelpers.ExpandModelString(.Mdl)
					If ReportSettings.OutputStyle = 0 Then
						ModelText = ValueFormatter.ReplaceText(.Mdl.OutModel, StringTable.GetString(433444), StringTable.GetString(198178))
					Else
						ModelText = ValueFormatter.ReplaceText(.Mdl.OutModel, StringTable.GetString(433444), StringTable.GetString(1169868))
					End If
				End If
			End With
		End Sub
		''' <summary>
		''' Variant of SetupModel that assembles the predictor specifications from lists of record
		''' indices and also returns MaxOrder. Here the response comes through ReadVariables, and a
		''' nonzero iSavedModel builds the model from that record's value.
		''' </summary>
		Public Sub SetupModelFromLists(ByVal Records() As ReportTypes.CellRecord, ByVal iMode As Integer, ByVal iY As Integer, ByVal CatList As Integer(), ByVal XList As Integer(), ByVal iOrderOpt As Integer, ByVal iModel As Integer, ByVal iOrder As Integer, ByVal iSavedModel As Integer, ByRef ModelText As String, ByRef MaxOrder As Integer)
			Dim mr As BootSettings.MRType = Nothing
			Dim Y0 As String
			Dim CBXs As Integer
			Dim szYaux As String = ""
			Dim Ig, CBXi, Iv, Inx, Icx, ivx, Istart As Integer
			' CatList(0) indexes the record holding the count of category cells, and
			' CatList(1..count) index the cells. Their texts are joined with 50054 after each one,
			' so ParseFactors sees a single specification.
			For Ig = 1 To CInt(Records(CatList(0)).ParagraphValues(0))
				szYaux = szYaux & (Records(CatList(Ig)).ParagraphValues(0) & StringTable.GetString(50054))
			Next Ig
			Y0 = ""
			' The sign of XList(0) selects how the count is read. When negative, record -XList(0)
			' holds one less than the count; when positive, record XList(0) holds the count
			' itself. Example: XList(0) = -7 with Records(7) holding 2 reads XList(1..3).
			CBXs = XList(0)
			If XList(0) < 0 Then
				CBXs = CInt(Records(-CBXs).ParagraphValues(0) + 1)
			Else
				CBXs = CInt(Records(CBXs).ParagraphValues(0))
			End If
			For CBXi = 1 To CBXs
				Y0 = Y0 & (Records(XList(CBXi)).ParagraphValues(0) & StringTable.GetString(50054))
			Next CBXi
			Call CellWriter.ReadVariables(Records(iY).ParagraphValues(0), 0, 0, mr.NumYVars, mr.YVars)
			Call CellWriter.ReadVariables(Y0, 0, 0, mr.NumNXVars, mr.XVars)
			Call ParseFactors(szYaux, 0, 0, mr.NumCXVars, mr.CVars, False, "")
			mr.Mdl.NumXVars = mr.NumNXVars + mr.NumCXVars
			mr.Mdl.Intercept = 1
			If mr.Mdl.NumXVars > 0 Then ' Model Definition
				mr.YPos = mr.NumNXVars + mr.NumCXVars + 1
				mr.NumVars = mr.NumNXVars + mr.NumCXVars + 1 + mr.NumFVars
				ReDim mr.Mdl.Vars(mr.NumVars)
				Iv = 0
				For Inx = 1 To mr.NumNXVars : Iv = Iv + 1 : mr.Mdl.Vars(Iv) = mr.XVars(Inx).Clone() : mr.Mdl.Vars(Iv).Fixed = 1 : Next Inx
				For Icx = 1 To mr.NumCXVars : Iv = Iv + 1 : mr.Mdl.Vars(Iv) = mr.CVars(Icx).Clone() : mr.Mdl.Vars(Iv).Fixed = 2 : Next Icx
				If mr.NumYVars > 0 Then Iv = Iv + 1 : mr.Mdl.Vars(Iv) = mr.YVars(1).Clone() : mr.Mdl.Vars(Iv).Fixed = 1
				If mr.NumFVars > 0 Then Iv = Iv + 1 : mr.Mdl.Vars(Iv) = mr.FVars(1).Clone() : mr.Mdl.Vars(Iv).Fixed = 4
				For Icx = 1 To mr.NumCXVars : CellWriter.PrepareFactor(mr.Mdl.Vars(mr.NumNXVars + Icx)) : Next Icx
				ReDim mr.Mdl.VLab(mr.NumVars)
				mr.Mdl.VLab(0) = StringTable.GetString(387269)
				ReDim mr.Vt(mr.NumVars)
				mr.MaxColUsed = 0
				Istart = 0
				For ivx = 1 To mr.NumVars
					mr.Mdl.VLab(ivx) = FactorFormatter.FormatFactor(mr.Mdl.Vars(ivx), Istart, 0)
					mr.Vt(ivx) = mr.Mdl.Vars(ivx).Var.Clone()
					If ivx > mr.NumNXVars And ivx <= mr.Mdl.NumXVars + mr.NumCXVars Then mr.Vt(ivx).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
					If mr.MaxColUsed < mr.Mdl.Vars(ivx).Var.VarNo Then mr.MaxColUsed = mr.Mdl.Vars(ivx).Var.VarNo
				Next ivx
				Select Case Records(iOrderOpt).ParagraphValues(0) ' Maximum Order of Interaction
					Case 0 : mr.Mdl.MaxOrder = 1
					Case 1 : mr.Mdl.MaxOrder = 2
					Case 2 : mr.Mdl.MaxOrder = 3
					Case 3 : mr.Mdl.MaxOrder = 4
					Case 4 : mr.Mdl.MaxOrder = 0
					Case 5 : mr.Mdl.MaxOrder = 5
				End Select
				Select Case mr.Mdl.MaxOrder
					Case 0, 1, 2, 3, 4
						' The saved-model record's value is passed plus 1, so a stored 0 reaches
						' BuildModelWithOrder as 1.
						If iSavedModel = 0 Then Call ModelInitializer.BuildDefaultModel(mr.Mdl) Else Call ModelInitializer.BuildModelWithOrder(CInt(Records(iSavedModel).ParagraphValues(0) + 1), mr.Mdl)
					Case Else
						mr.Mdl.InModel = CStr(Records(iModel).ParagraphValues(0))
						' In a custom model string, tokens 196649 and 119935 are both rewritten to
						' 50054 before expansion.
						mr.Mdl.InModel = ValueFormatter.ReplaceText(mr.Mdl.InModel, StringTable.GetString(196649), StringTable.GetString(50054))
						mr.Mdl.InModel = ValueFormatter.ReplaceText(mr.Mdl.InModel, StringTable.GetString(119935), StringTable.GetString(50054))
						mr.Mdl.MaxOrder = CInt(MathHelper.ReadDouble(Records(iOrder).ParagraphValues(0)))
				End Select
				Call LogLinearModelHelpers.ExpandModelString(mr.Mdl)
				MaxOrder = mr.Mdl.MaxOrder
				' iMode 0 returns the display form and 1 the raw OutModel; any other value leaves
				' ModelText unchanged.
				Select Case iMode
					Case 0
						If ReportSettings.OutputStyle = 0 Then
							ModelText = ValueFormatter.ReplaceText(mr.Mdl.OutModel, StringTable.GetString(433444), StringTable.GetString(198178))
						Else
							ModelText = ValueFormatter.ReplaceText(mr.Mdl.OutModel, StringTable.GetString(433444), StringTable.GetString(1169868))
						End If
					Case 1
						ModelText = mr.Mdl.OutModel
				End Select
			End If
		End Sub
		''' <summary>
		''' Same as SetupModel, except that orders 0 to 4 build the model through
		''' BuildModelFromOption, using the integer held in the iOption cell.
		''' </summary>
		Public Sub SetupModelFromRows(ByVal LstVars() As ReportTypes.CellRecord, ByVal iY As Integer, ByVal iX As Integer, ByVal iCat As Integer, ByVal iOrderOpt As Integer, ByVal iOption As Integer, ByVal iModel As Integer, ByVal iOrder As Integer, ByRef ModelText As String)
			Dim mr As BootSettings.MRType = Nothing
			Dim Iv, Inx, Icx, ivx, Istart As Integer
			With mr
				Call ParseFactors(LstVars(iY).ParagraphValues(0), 0, 0, .NumYVars, .YVars, False, "")
				Call CellWriter.ReadVariables(LstVars(iX).ParagraphValues(0), 0, 0, .NumNXVars, .XVars)
				Call ParseFactors(LstVars(iCat).ParagraphValues(0), 0, 0, .NumCXVars, .CVars, False, "")
				.Mdl.NumXVars = .NumNXVars + .NumCXVars
				.Mdl.Intercept = 1
				If .Mdl.NumXVars > 0 Then
					.YPos = .NumNXVars + .NumCXVars + 1
					.NumVars = .NumNXVars + .NumCXVars + 1 + .NumFVars
					ReDim .Mdl.Vars(.NumVars)
					Iv = 0
					For Inx = 1 To .NumNXVars : Iv = Iv + 1 : .Mdl.Vars(Iv) = .XVars(Inx).Clone() : .Mdl.Vars(Iv).Fixed = 1 : Next Inx
					For Icx = 1 To .NumCXVars : Iv = Iv + 1 : .Mdl.Vars(Iv) = .CVars(Icx).Clone() : .Mdl.Vars(Iv).Fixed = 2 : Next Icx
					If .NumYVars > 0 Then Iv = Iv + 1 : .Mdl.Vars(Iv) = .YVars(1).Clone() : .Mdl.Vars(Iv).Fixed = 1
					If .NumFVars > 0 Then Iv = Iv + 1 : .Mdl.Vars(Iv) = .FVars(1).Clone() : .Mdl.Vars(Iv).Fixed = 4
					For Icx = 1 To .NumCXVars
						CellWriter.PrepareFactor(.Mdl.Vars(.NumNXVars + Icx))
					Next Icx
					ReDim .Mdl.VLab(.NumVars)
					.Mdl.VLab(0) = StringTable.GetString(387269)
					ReDim .Vt(.NumVars)
					.MaxColUsed = 0
					Istart = 0
					For ivx = 1 To .NumVars
						.Mdl.VLab(ivx) = FactorFormatter.FormatFactor(.Mdl.Vars(ivx), Istart, 0)
						.Vt(ivx) = .Mdl.Vars(ivx).Var.Clone()
						If ivx > .NumNXVars And ivx <= .Mdl.NumXVars + .NumCXVars Then .Vt(ivx).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
						If .MaxColUsed < .Mdl.Vars(ivx).Var.VarNo Then .MaxColUsed = .Mdl.Vars(ivx).Var.VarNo
					Next ivx
					Select Case LstVars(iOrderOpt).ParagraphValues(0)
						Case 0 : .Mdl.MaxOrder = 1
						Case 1 : .Mdl.MaxOrder = 2
						Case 2 : .Mdl.MaxOrder = 3
						Case 3 : .Mdl.MaxOrder = 4
						Case 4 : .Mdl.MaxOrder = 0
						Case 5 : .Mdl.MaxOrder = 5
					End Select
					Select Case .Mdl.MaxOrder
						Case 0, 1, 2, 3, 4 : Call ModelInitializer.BuildModelFromOption(.Mdl, CInt(LstVars(iOption).ParagraphValues(0)))
						Case Else
							.Mdl.InModel = CStr(LstVars(iModel).ParagraphValues(0))
							.Mdl.MaxOrder = CInt(MathHelper.ReadDouble(LstVars(iOrder).ParagraphValues(0)))
					End Select
					LogLinearModelHelpers.ExpandModelString(.Mdl)
					If ReportSettings.OutputStyle = 0 Then
						ModelText = ValueFormatter.ReplaceText(.Mdl.OutModel, StringTable.GetString(433444), StringTable.GetString(198178))
					Else
						ModelText = ValueFormatter.ReplaceText(.Mdl.OutModel, StringTable.GetString(433444), StringTable.GetString(1169868))
					End If
				End If
			End With
		End Sub
		''' <summary>
		''' Builds the display label of design column Jpar and, in iRef, the text of its category
		''' levels. Variables with an index up to il contribute their name. Later ones are
		''' categorical: each adds its formatted category at the column's level to iRef, joined by
		''' 191313, and a piece that depends on its coding type to iLabel. The routine also records
		''' names and levels on the column and flags each categorical variable used, for
		''' BuildColumnLabels.
		''' </summary>
		Public Sub BuildDesignLabel(ByRef Jpar As Integer, ByRef il As Integer, ByRef MdlPar As CategoryModels.MdlModelType, ByRef iLabel As String, ByRef iRef As String)
			Dim ExtraString As String
			Dim CatLevel, cCatPos, vNum, iRev, i, ix As Integer
			Dim TempLabel As String

			' _pt_Df refers to the same array object as MdlPar.df, so the ReDim and assignments on
			' its elements below change MdlPar.df.
			Dim _pt_Df As CategoryModels.MLDFType() = MdlPar.df

			Dim _pt_Jpar As Integer = Jpar
			iRef = ""

			For ix = 1 To _pt_Df(_pt_Jpar).NumVars
				cCatPos = _pt_Df(_pt_Jpar).VarId(ix)
				If cCatPos <= il Then  ' Variable name
					If ix = 1 Then
						If _pt_Df(_pt_Jpar).NumVars <= 1 Then
							iLabel = MdlPar.VLab(cCatPos)
						Else
							iLabel = MdlPar.VLab(cCatPos)
						End If
					Else
						iLabel = iLabel & StringTable.GetString(193246) & MdlPar.VLab(cCatPos)
					End If
				Else
					If Len(iRef) = 0 Then
						iRef = ValueFormatter.FormatValue(0, MdlPar.Cat(cCatPos - il).C(_pt_Df(_pt_Jpar).Lvl(ix)))
					Else : iRef = iRef & StringTable.GetString(191313) & ValueFormatter.FormatValue(0, MdlPar.Cat(cCatPos - il).C(_pt_Df(_pt_Jpar).Lvl(ix)))
					End If
					' Types 2, 3, 5 and 8 to 13 delegate to AppendInteractionLabel, which names
					' the level together with the level it is compared against.
					Select Case MdlPar.Vars(cCatPos).C_Type
						Case 0 ' UseRegressionBasis
							ExtraString = CStr(MdlPar.Cat(cCatPos - il).C(_pt_Df(_pt_Jpar).Lvl(ix)))
							' A non-numeric category is wrapped in 428182 on both sides, and a
							' numeric one is used as it is. Later variables are joined with 560969
							' rather than the usual joiner.
							If Not IsNumeric(ExtraString) Then ExtraString = StringTable.GetString(428182) & ExtraString & StringTable.GetString(428182)
							If ix = 1 Then
								iLabel = StringTable.GetString(37189) & MdlPar.VLab(cCatPos) & StringTable.GetString(231553) & ExtraString & StringTable.GetString(36888)
							Else
								iLabel = iLabel & StringTable.GetString(560969) & MdlPar.VLab(cCatPos) & StringTable.GetString(231553) & ExtraString & StringTable.GetString(36888)
							End If
						Case 1 ' UseDeviationsFromRegressionBasis
							' Levels above the reference are numbered one lower, closing the
							' reference's gap. Example: RefIndex 2 and level 3 give CatLevel 2.
							' Levels 1 to 3 get fixed words, and higher ones get a prefix plus the
							' number.
							If _pt_Df(_pt_Jpar).Lvl(ix) <= MdlPar.Vars(cCatPos).RefIndex Then
								CatLevel = _pt_Df(_pt_Jpar).Lvl(ix)
							Else : CatLevel = _pt_Df(_pt_Jpar).Lvl(ix) - 1
							End If
							Select Case CatLevel
								Case 1 : ExtraString = StringTable.GetString(166081)
								Case 2 : ExtraString = StringTable.GetString(560974)
								Case 3 : ExtraString = StringTable.GetString(560993)
								Case Else : ExtraString = StringTable.GetString(561004) & CStr(CatLevel)
							End Select
							TempLabel = StringTable.GetString(37189) & MdlPar.VLab(cCatPos) & StringTable.GetString(560962) & ExtraString & StringTable.GetString(36888)
							If ix = 1 Then
								iLabel = TempLabel
							Else
								iLabel = iLabel & StringTable.GetString(193246) & TempLabel
							End If
						Case 2 ' UseCellMeans
							AppendInteractionLabel(Jpar, ix, il, MdlPar, iLabel)
						Case 3 ' UseDifferenceFromNext
							AppendInteractionLabel(Jpar, ix, il, MdlPar, iLabel)
						Case 4 ' UseCategoryNameForCoefficientLabel
							ExtraString = StringTable.GetString(37189) & MdlPar.VLab(cCatPos) & StringTable.GetString(560962) & MdlPar.Cat(cCatPos - il).C(_pt_Df(_pt_Jpar).Lvl(ix)) & StringTable.GetString(1169648)
							If ix = 1 Then iLabel = ExtraString Else iLabel = iLabel & StringTable.GetString(193246) & ExtraString
						Case 5 ' UseDifferenceFromPrevious
							AppendInteractionLabel(Jpar, ix, il, MdlPar, iLabel)
						Case 6
							' Type 6 names categories from the end: with NumC = 4, level 1 names
							' category 4 and level 4 names category 1.
							iRev = MdlPar.Cat(cCatPos - il).NumC - _pt_Df(_pt_Jpar).Lvl(ix) + 1
							TempLabel = StringTable.GetString(37189) & MdlPar.VLab(cCatPos) & StringTable.GetString(560962) & MdlPar.Cat(cCatPos - il).C(iRev) & StringTable.GetString(1169679)
							If ix = 1 Then
								iLabel = TempLabel
							Else
								iLabel = iLabel & StringTable.GetString(193246) & TempLabel
							End If
						Case 7
							TempLabel = StringTable.GetString(37189) & MdlPar.VLab(cCatPos) & StringTable.GetString(560962) & MdlPar.Cat(cCatPos - il).C(_pt_Df(_pt_Jpar).Lvl(ix)) & StringTable.GetString(1169708)
							If ix = 1 Then
								iLabel = TempLabel
							Else
								iLabel = iLabel & StringTable.GetString(193246) & TempLabel
							End If
						Case 8, 9, 10, 11, 12 'UseFirst-FifthAsRef
							AppendInteractionLabel(Jpar, ix, il, MdlPar, iLabel)
						Case 13
							AppendInteractionLabel(Jpar, ix, il, MdlPar, iLabel)
					End Select
				End If
			Next ix
			' NameVars is filled by position i but NameLevels by variable index vNum; both are
			' sized NumXVars, so either indexing fits.
			ReDim _pt_Df(_pt_Jpar).NameVars(MdlPar.NumXVars)
			ReDim _pt_Df(_pt_Jpar).NameLevels(MdlPar.NumXVars)
			For i = 1 To _pt_Df(_pt_Jpar).NumVars
				vNum = _pt_Df(_pt_Jpar).VarId(i)
				_pt_Df(_pt_Jpar).NameVars(i) = MdlPar.VLab(vNum)
				If vNum > il Then
					' BuildColumnLabels counts this flag into CatVarIdUsed.
					MdlPar.Vars(vNum).CatVarIdUsed = 1
					_pt_Df(_pt_Jpar).NameLevels(vNum) = CStr(MdlPar.Cat(vNum - il).C(_pt_Df(_pt_Jpar).Lvl(i)))
				End If
			Next i
		End Sub
		''' <summary>
		''' Splits the expanded model string into terms and each term into variables, then creates
		''' one design column per degree of freedom, numbered after the intercept column when
		''' Intercept is 1. Each column stores its variables and the level combination it stands
		''' for. A second pass fills each term's display name and, for terms of two or more
		''' variables, lists the other terms whose variables all occur in it. An unknown variable
		''' name sets FormError and stops.
		''' </summary>
		Public Sub BuildTerms(ByRef Model As CategoryModels.MdlModelType)
			Dim ni, incnt, jdf, i, ix, iv, iParse, ICat, found, iTerm2, Cnum As Integer
			Dim cVar(), lvlVar(), iRef(), Ntypes() As Integer
			Dim Ir As Integer

			Dim _pt_ModelSubTerms As String() = Nothing
			Dim _pt_cTerm As String() = Nothing

			With Model

				' NumXs counts design columns; when present, the intercept is column 1 and term 1.
				.NumXs = .Intercept
				incnt = StringSplitter.Split(.OutModel, StringTable.GetString(433444), _pt_ModelSubTerms)
				.NumTerms = incnt + .Intercept
				ReDim .Terms(.NumTerms)
				LogLinearModelHelpers.AllocateTermTestInfo(.NumTerms, .Terms)
				ReDim .df(.NumXs)
				' jdf tracks the term index and ICat the design column index; both start after the
				' intercept.
				If .Intercept = 0 Then
					jdf = 0 : ICat = 0
				Else
					jdf = 1 : ICat = 1
					With .Terms(jdf)
						.Name = StringTable.GetString(387269)
						.Active = 1
						.Type = 0
						.Order = 1
						.NumDF = 1
						.NumVars = 0
						.NumSubTerms = 0
						ReDim .df(1)
						.df(1) = ICat
					End With
					With .df(ICat)
						.Active = 1
						.Term = 1
						.Type = 0
						.NumVars = 0
					End With
				End If
				For iParse = 1 To incnt
					jdf = jdf + 1
					With .Terms(jdf)
						.Active = 1
						.Name = _pt_ModelSubTerms(iParse)
						' Variable names come from splitting the term name at the interaction
						' joiner 193246.
						.NumVars = StringSplitter.Split(.Name, StringTable.GetString(193246), _pt_cTerm)
						ReDim .VarId(.NumVars)
						ReDim lvlVar(.NumVars)
						ReDim iRef(.NumVars)
						ReDim cVar(.NumVars)
						ReDim Ntypes(.NumVars)
						For ix = 1 To .NumVars
							Cnum = 0
							' Only VarName is passed through UCase, and the comparison is the
							' default binary one, so a term's variable name must already be upper
							' case to match.
							For i = 1 To Model.NumXVars
								If _pt_cTerm(ix) = UCase(Model.Vars(i).VarName) Then
									Cnum = i : Exit For
								End If
							Next i
							If Cnum = 0 Then
								Model.FormError = StringTable.GetString(1144293) & _pt_cTerm(ix) & StringTable.GetString(1144320)
								Exit Sub
							End If
							.VarId(ix) = Cnum
							lvlVar(ix) = Model.Vars(Cnum).NumLevels
							Ntypes(ix) = Model.Vars(Cnum).C_Type
							' A variable with no recorded levels counts as one level, contributing
							' a factor of 1 to NumDF.
							If lvlVar(ix) < 1 Then lvlVar(ix) = 1
							iRef(ix) = Model.Vars(Cnum).RefIndex
						Next ix
						' cVar comes back holding the starting level combination, and iRef may
						' have a single-level reference cleared to 0.
						ComputeDesignDimension(.NumDF, .NumVars, cVar, lvlVar, iRef, Ntypes)

						' Example: after the intercept (NumXs 1), a term with NumDF 6 takes design
						' columns 2 to 7.
						Model.NumXs = Model.NumXs + .NumDF
						ReDim Preserve Model.df(Model.NumXs)
						ReDim .df(.NumDF)
						' Each column copies the current combination, and AdvanceLevelCounter then
						' steps to the next one, so consecutive columns get consecutive
						' combinations.
						For i = 1 To .NumDF
							ICat = ICat + 1 : .df(i) = ICat
							Model.df(ICat).NumVars = .NumVars : Model.df(ICat).Active = 1 : Model.df(ICat).Term = jdf
							ReDim Model.df(ICat).VarId(.NumVars) : ReDim Model.df(ICat).Lvl(.NumVars)
							For ix = 1 To .NumVars
								Model.df(ICat).VarId(ix) = .VarId(ix)
								Model.df(ICat).Lvl(ix) = cVar(ix)
							Next ix
							AdvanceLevelCounter(.NumVars, cVar, lvlVar, iRef)
						Next i
					End With
				Next iParse
				For jdf = 1 To .NumTerms
					With .Terms(jdf)
						' Terms with no variable or one variable take their name directly and get
						' no SubTerms list; Continue For skips the rest of the body for them.
						Select Case .NumVars
							Case 0
								.NameCase = .Name
								Continue For
							Case 1
								.NameCase = Model.Vars(.VarId(1)).VarName
								Continue For
						End Select
						For ix = 1 To .NumVars
							.NameCase = .NameCase & Model.Vars(.VarId(ix)).VarName
							If ix < .NumVars Then .NameCase = .NameCase & StringTable.GetString(193246)
						Next ix
						' SubTerms starts sized for every term and is trimmed to the matches
						' found; with no match it keeps its full size and NumSubTerms stays 0.
						ReDim .SubTerms(Model.NumTerms)
						.NumSubTerms = 0
						' Term Ir is a sub-term when each of its variables is found in this term.
						' Example: for A*B*C, terms A, B*C and A*C qualify and A*D does not. The
						' intercept has no variables and never qualifies.
						For Ir = 1 To Model.NumTerms
							If jdf <> Ir Then
								ni = 0
								For ix = 1 To Model.Terms(Ir).NumVars
									iTerm2 = Model.Terms(Ir).VarId(ix) : found = 0
									For iv = 1 To .NumVars
										If .VarId(iv) = iTerm2 Then found = 1 : ni = ni + 1 : Exit For
									Next iv
									If found = 0 Then Exit For
								Next ix
								If ni = Model.Terms(Ir).NumVars And ni > 0 Then
									.NumSubTerms = .NumSubTerms + 1
									.SubTerms(.NumSubTerms) = Ir
								End If
							End If
						Next Ir
						If .NumSubTerms > 0 Then ReDim Preserve .SubTerms(.NumSubTerms)
					End With
				Next jdf

			End With
		End Sub
		''' <summary>
		''' Reads every sheet row once and skips rows the filter rejects. A missing predictor drops
		''' a row. A missing response, or a missing or non-positive frequency, keeps the row as an
		''' observation with a negative row number in RowUsed; all other rows are used in the fit.
		''' It tracks each numeric predictor's range and collects each categorical predictor's
		''' distinct values. Then it checks for at least two usable rows and no constant numeric
		''' predictor, tabulates the categories, and runs SetCategoryCoding before BuildTerms, which
		''' reads the levels and references coding sets.
		''' </summary>
		Public Sub ReadObservations(ByRef mr As BootSettings.MRType, ByRef oForm As FENBEFEN.PanelFrm)
			Dim tCat As CategoryModels.MLCatType = Nothing
			Dim jx, j, ixVar, Iz, mdfIndex, fv, ncur, iCatVar As Integer
			Dim OLix As PoissonModels.MLObsType = Nothing
			Dim iexVal As Double
			Dim NotUsed As Integer = 0
			Dim xMissing, yMissing, FMissing As Integer

			With oForm
				Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(798081))
			End With
			' With no rows at all, FormError is set and nothing else is allocated.
			mr.NumRows.Total = CellWriter.GetCount()
			If mr.NumRows.Total < 1 Then mr.FormError = StringTable.GetString(1108433) : Exit Sub
			ReDim mr.Mat.MinHold(mr.Mdl.NumXVars)
			ReDim mr.Mat.MaxHold(mr.Mdl.NumXVars)
			' XObs is indexed by sheet column number, so it needs MaxColUsed + 1 slots.
			ReDim mr.XObs(mr.MaxColUsed)
			fv = 0
			ReDim mr.Mdl.Cat(mr.NumCXVars)
			ReDim mr.A.RowUsed(mr.NumRows.Total) : ReDim mr.A.RowNM(mr.NumRows.Total) : ReDim mr.A.Row(mr.NumRows.Total) : ReDim mr.A.RowNY(mr.NumRows.Total)
			mr.NumRows.Filtered = 0 : mr.NumRows.FMissing = 0 : mr.NumRows.XMissing = 0 : mr.NumRows.YMissing = 0 : mr.NumRows.Used = 0
			For ncur = 1 To mr.NumRows.Total
				' Every 20th row yields to the message loop and writes the row number to the notes
				' box, so long reads stay responsive.
				If ncur Mod 20 = 0 Then
					Call ProgressReporter.DoEvents()
					With oForm : Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(920181) & CStr(ncur)) : End With
				End If
				If FilterEngine.IsRowAllowed(ncur) Then
					' ReadRecord fills XObs by column and the missing flags in Vt; when NotUsed is
					' 0 the missing-value checks below are skipped.
					Call CellWriter.ReadRecord(ncur, mr.NumVars, mr.Vt, mr.XObs, NotUsed)
					xMissing = 0
					yMissing = 0
					FMissing = 0
					If NotUsed <> 0 Then
						For ixVar = 1 To mr.Mdl.NumXVars
							If mr.Vt(ixVar).IsMissing Then xMissing = 1 : Exit For
						Next ixVar
						If xMissing = 0 Then
							If mr.Vt(mr.YPos).IsMissing Then yMissing = 1
							' The frequency check runs only when all predictors are present, since
							' a row with a missing predictor is discarded anyway.
							If mr.FreqPos > 0 AndAlso mr.Vt(mr.FreqPos).IsMissing = 1 Then FMissing = 1
						End If
					End If
					If xMissing = 0 Then
						' fv counts observations, including those that will not be used in the
						' fit; OLix starts fresh for each row.
						fv = fv + 1 : OLix = Nothing : OLix.Row = ncur : OLix.YMissing = yMissing : OLix.FMissing = FMissing : ReDim OLix.CI(mr.NumCXVars) : ReDim OLix.X(mr.NumNXVars)
						If mr.NumFVars > 0 Then
							If Not mr.Vt(mr.FreqPos).IsMissing Then
								If mr.XObs(mr.Mdl.Vars(mr.FreqPos).Var.VarNo) <= 0.0# Then FMissing = 1
							Else
								FMissing = 1
							End If
						End If
						' Response-missing rows are also listed in RowNY, while frequency-missing
						' rows are only counted. Both are marked with a negative row number in
						' RowUsed: row 12 with a missing response stores -12.
						If yMissing = 1 Then
							mr.NumRows.YMissing = mr.NumRows.YMissing + 1
							mr.A.RowUsed(fv) = -ncur
							mr.A.RowNY(mr.NumRows.YMissing) = ncur
						ElseIf FMissing = 1 Then
							mr.NumRows.FMissing = mr.NumRows.FMissing + 1
							mr.A.RowUsed(fv) = -ncur
						Else
							mr.NumRows.Used = mr.NumRows.Used + 1
							mr.A.RowUsed(fv) = ncur
							mr.A.RowNM(mr.NumRows.Used) = ncur
							mr.A.Row(mr.NumRows.Used) = ncur
						End If
						If mr.NumNXVars > 0 Then
							For ixVar = 1 To mr.NumNXVars
								iexVal = CDbl(mr.XObs(mr.Mdl.Vars(ixVar).Var.VarNo))
								OLix.X(ixVar) = iexVal
								' The first observation seeds the minimum and maximum, and later
								' ones widen them. Rows with a missing response or frequency still
								' count toward these ranges.
								If fv > 1 Then
									If iexVal < mr.Mat.MinHold(ixVar) Then mr.Mat.MinHold(ixVar) = iexVal
									If iexVal > mr.Mat.MaxHold(ixVar) Then mr.Mat.MaxHold(ixVar) = iexVal
								Else
									mr.Mat.MinHold(ixVar) = iexVal
									mr.Mat.MaxHold(ixVar) = iexVal
								End If
							Next ixVar
						End If
						' AddUniqueObject adds the value to the category list when it is new and
						' returns its index in OLix.CI.
						If mr.NumCXVars > 0 Then
							For iCatVar = 1 To mr.NumCXVars
								mdfIndex = iCatVar + mr.NumNXVars
								LogLinearModelHelpers.AddUniqueObject(mr.XObs(mr.Mdl.Vars(mdfIndex).Var.VarNo), mr.Mdl.Vars(mdfIndex).Var.DataType, mr.Mdl.Cat(iCatVar).NumC, mr.Mdl.Cat(iCatVar).C, OLix.CI(iCatVar))
							Next iCatVar
						End If
					Else : mr.NumRows.XMissing = mr.NumRows.XMissing + 1
					End If
				Else
					mr.NumRows.Filtered = mr.NumRows.Filtered + 1
				End If
			Next ncur
			' Fewer than two usable rows, or a numeric predictor whose minimum equals its maximum,
			' ends the routine with FormError set.
			If mr.NumRows.Used < 2 Then mr.FormError = StringTable.GetString(1143962) : Exit Sub
			For j = 1 To mr.NumNXVars
				If mr.Mat.MinHold(j) = mr.Mat.MaxHold(j) Then mr.FormError = StringTable.GetString(1108614) & mr.Mdl.VLab(j) & StringTable.GetString(1108691) : Exit Sub
			Next j
			mr.Nobs = fv
			' The row lists are trimmed to their final counts; RowUsed keeps every observation,
			' not only the used ones.
			ReDim Preserve mr.A.RowUsed(fv)
			ReDim Preserve mr.A.RowNM(mr.NumRows.Used)
			ReDim Preserve mr.A.Row(mr.NumRows.Used)
			ReDim Preserve mr.A.RowNY(mr.NumRows.YMissing)
			' TabulateCategories fills the sort order CI that SetCategoryCoding relies on, and
			' NumLevels is set from the final category count.
			For jx = 1 To mr.NumCXVars
				Iz = jx + mr.NumNXVars
				ColumnWriter.TabulateCategories(mr.Mdl.Cat(jx).NumC, mr.Mdl.Cat(jx).C, mr.Mdl.Cat(jx).CI, mr.Mdl.Cat(jx).CIS, mr.Mdl.Vars(Iz).Var)
				mr.Mdl.Vars(Iz).NumLevels = mr.Mdl.Cat(jx).NumC
			Next jx
			' SetCategoryCoding and BuildTerms both report failure through FormError rather than
			' an exception.
			Call SetCategoryCoding(1, mr.NumNXVars, mr.NumCXVars, mr.YPos, tCat, mr.Mdl)
			If Len(mr.Mdl.FormError) > 0 Then Exit Sub
			Call BuildTerms(mr.Mdl)
			If Len(mr.Mdl.FormError) > 0 Then Exit Sub
		End Sub
		''' <summary>
		''' The body is empty; calling it changes nothing.
		''' </summary>
		Public Sub NoOpCalculation(ByRef nga As Integer, ByRef mca As Integer, ByRef ht As ReportTypes.HeType, ByRef cRuler() As ReportTypes.RulerType, ByRef MissingTemplate() As String, ByRef mr As BootSettings.MRType)
		End Sub
		''' <summary>
		''' Derives the fit summary from matrices and sums already held in mr. That covers the error
		''' mean square and, for each coefficient, its standard error, t statistic and p-value. It
		''' also covers sequential and partial sums of squares, simple and partial correlations,
		''' standardised coefficients, R-squared, adjusted R-squared, and the F ratio with its
		''' probability. NoInt 0 means an intercept model with centred sums; without an intercept,
		''' SumWeights times the squared mean is added back for uncentred sums. Values at or below
		''' Epsilon are zeroed and ZWarn set to 1 instead of raising an error.
		''' </summary>
		Public Sub ComputeStatistics(ByRef mr As BootSettings.MRType, ByRef oForm As FENBEFEN.PanelFrm)
			Dim cixi, Tdenom, vif, SSPart, BC, Tval, Sm As Double
			Dim i, j, divec, nr, tt, nc As Integer
			Dim nz As Integer = 0
			Dim C_j As Double
			Dim Cp As Double
			Dim TempOLix As PoissonModels.MLObsType = Nothing
			Dim TempVimp As Double
			Dim CovartXTY As Double
			Dim VarTY As Double
			Dim VarX As Double
			Dim VarProd As Double
			' Si is the residual sum of squares over its degrees of freedom; zero error degrees of
			' freedom gives 0.
			If mr.DFe > 0.0# Then mr.Si = mr.AmatYY / mr.DFe Else mr.Si = 0.0#
			If mr.Si <= ReportSettings.Epsilon Then mr.Si = 0.0# : mr.AmatYY = 0.0# : mr.ZWarn = 1
			mr.MSE = mr.Si
			mr.df = mr.DFe
			If mr.Mdl.NoInt = 0 Then
				mr.SSTotal = mr.Mat.AX(mr.NNr, mr.NNc)
			Else
				mr.SSTotal = mr.SumWeights * (mr.Mat.Mean(mr.MCY)) * (mr.Mat.Mean(mr.MCY)) + mr.Mat.AX(mr.NNr, mr.NNc)
			End If
			' Intercept statistics use the Hat value that ComputeInfluence leaves in mr.Row: the
			' standard error is sqrt(MSE * C00), and the p-value is two-sided from the t
			' distribution.
			If mr.Mdl.NoInt = 0 Then
				TempOLix.Xd = New Double(mr.MCY) {}
				mr.DfBetasFlag = 0
				Call RegressionEngine2.ComputeInfluence(nz, mr, TempOLix)
				mr.C00 = mr.Row.Hat
				SSPart = mr.MSE * mr.C00
				BC = Math.Sqrt(Math.Abs(SSPart))
				mr.Mat.SeBeta(0) = BC
				mr.Mat.StdBeta(0) = 0.0#
				If BC > 0.0# Then
					Tval = (mr.Mat.Beta(0)) / BC
					Tdenom = Math.Abs(Tval)
					Cp = 2.0# * (1.0# - NormalDistribution.TCdf(Tdenom, mr.df))
					If Cp < 0.0# Then Cp = 0.0#
				Else
					' -1.7E+308 marks a statistic that could not be computed.
					Tval = -1.7E+308 : Cp = -1.7E+308
				End If
				mr.Mat.TvBeta(0) = Tval
				mr.Mat.TpBeta(0) = Cp
			End If
			If mr.Mdl.NoInt = 0 Then
				mr.SSMean = (mr.Mat.Mean(mr.MCY)) * (mr.Mat.Mean(mr.MCY)) * (mr.SumWeights)
			Else
				mr.SSMean = 0.0#
			End If

			' TTValue is the two-sided critical t value: ConfLevel 0.95 asks for the quantile at
			' 0.025, and Abs makes that negative quantile positive.
			If mr.df > 0.0# Then
				mr.TTValue = Math.Abs(NormalDistribution.TQuantile((1.0# - mr.ConfLevel) / 2.0#, mr.df))
			Else
				mr.TTValue = 0.0#
			End If
			Sm = 0.0#
			mr.SSModel = 0.0#
			' One pass per predictor in the model. mr.i maps the pass number to coefficient j. IR
			' and IC give the matrix positions of j's diagonal (divec, nr) and of its cross term
			' with the response (tt, nc).
			For i = 1 To mr.NAX
				j = mr.i(i)
				divec = mr.IR(j, j)
				nr = mr.IC(j, j)
				tt = mr.IR(mr.MCY, j)
				nc = mr.IC(mr.MCY, j)
				If mr.Mat.C(divec, nr) <= ReportSettings.Epsilon Then
					cixi = 0.0# : mr.ZWarn = 1
				Else : cixi = (mr.Mat.C(divec, nr))
				End If
				mr.Mat.InvDiag(j) = cixi
				If mr.Mat.A(divec, nr) <= ReportSettings.Epsilon Then
					vif = 0.0# : mr.ZWarn = 1
				Else : vif = mr.Mat.A(divec, nr)
				End If
				' SSModel accumulates each predictor's squared cross term divided by its diagonal
				' entry in A.
				If vif > 0.0# Then mr.SSModel = mr.SSModel + mr.Mat.A(tt, nc) * mr.Mat.A(tt, nc) / vif
				If mr.Si <= ReportSettings.Epsilon Then mr.Si = 0.0# : mr.ZWarn = 1
				If cixi > ReportSettings.Epsilon Then
					' SSPart is the coefficient's contribution when entered last: beta squared
					' over its inverse diagonal. Example: beta 2, cixi 0.5 and Si 4 give SSPart 8
					' and t = sqrt(8 / 4) = 1.414. SE = sqrt(4 * 0.5) = 1.414, which agrees with 2
					' / 1.414.
					SSPart = mr.Mat.Beta(j) * mr.Mat.Beta(j) / cixi
				Else : SSPart = 0.0# : mr.ZWarn = 1
				End If
				' vif multiplies the predictor's diagonal in AX by its inverse diagonal.
				mr.Mat.vif(j) = mr.Mat.AX(divec, nr) * cixi
				mr.Mat.LastSS(j) = SSPart
				mr.Mat.SeBeta(j) = Math.Sqrt(Math.Abs(mr.Si * cixi))
				If mr.Si > ReportSettings.Epsilon Then
					Tval = Math.Sqrt(SSPart / mr.Si) * Math.Sign(mr.Mat.Beta(j))
					Tdenom = Math.Abs(Tval)
					Cp = 2.0# * (1.0# - NormalDistribution.TCdf(Tdenom, mr.df))
					If Cp < 0.0# Then Cp = 0.0#
					mr.Mat.TvBeta(j) = Tval
					mr.Mat.TpBeta(j) = Cp
				Else : mr.ZWarn = 1 : Tval = 999.0# : mr.Mat.TvBeta(j) = -1.7E+308 : mr.Mat.TpBeta(j) = -1.7E+308
				End If
				mr.Mat.SeBeta(j) = Math.Sqrt(Math.Abs(mr.Si * cixi))
				mr.Mat.IncSeqSS(j) = 0.0#
				' Each sequential sum of squares is divided by the total sum of squares and
				' accumulated in Sm. Sqr2(j) thus holds the cumulative R-squared after this
				' predictor, and the final Sm becomes RSquare.
				If vif > ReportSettings.Epsilon Then
					If mr.Mdl.NoInt = 0 Then
						BC = mr.Mat.AX(mr.NNr, mr.NNc)
					Else : BC = mr.SumWeights * mr.Mat.Mean(mr.MCY) * mr.Mat.Mean(mr.MCY) + mr.Mat.AX(mr.NNr, mr.NNc)
					End If
					If BC > ReportSettings.Epsilon Then
						mr.Mat.IncSeqSS(j) = mr.Mat.A(tt, nc) * mr.Mat.A(tt, nc) / vif
						If mr.Mat.IncSeqSS(j) < ReportSettings.Epsilon Then mr.Mat.IncSeqSS(j) = 0.0#
						BC = mr.Mat.IncSeqSS(j) / BC : Sm = Sm + BC : mr.Mat.Sqr2(j) = Sm
					End If
				End If

				' The simple correlation with the response is the cross product over the square
				' root of the product of both sums of squares; it is not updated when either sum
				' is zero.
				If mr.Mdl.NoInt = 0 Then
					C_j = mr.Mat.AX(divec, nr)
					TempVimp = mr.Mat.AX(mr.NNr, mr.NNc)
				Else
					C_j = mr.SumWeights * mr.Mat.Mean(j) * mr.Mat.Mean(j) + mr.Mat.AX(divec, nr)
					TempVimp = mr.SumWeights * mr.Mat.Mean(mr.MCY) * mr.Mat.Mean(mr.MCY) + mr.Mat.AX(mr.NNr, mr.NNc)
				End If
				If Math.Abs(C_j) < ReportSettings.Epsilon Then C_j = 0.0# : mr.ZWarn = 1
				If Math.Abs(TempVimp) < ReportSettings.Epsilon Then TempVimp = 0.0# : mr.ZWarn = 1
				VarProd = C_j * TempVimp
				If VarProd <> 0.0# Then
					If mr.Mdl.NoInt = 0 Then
						CovartXTY = mr.Mat.AX(tt, nc)
					Else
						CovartXTY = mr.SumWeights * mr.Mat.Mean(j) * mr.Mat.Mean(mr.MCY) + mr.Mat.AX(tt, nc)
					End If
					mr.Mat.SimpleCorr(j) = CovartXTY / (Math.Sqrt(VarProd))
					mr.Mat.Smpr2(j) = (mr.Mat.SimpleCorr(j)) * (mr.Mat.SimpleCorr(j))
				End If
				If mr.Mdl.NoInt = 0 Then
					VarTY = mr.Mat.AX(mr.NNr, mr.NNc)
				Else
					VarTY = mr.SumWeights * mr.Mat.Mean(mr.MCY) * mr.Mat.Mean(mr.MCY) + mr.Mat.AX(mr.NNr, mr.NNc)
				End If
				If Math.Abs(VarTY) > ReportSettings.Epsilon Then
					If mr.Mdl.NoInt = 0 Then
						VarX = mr.Mat.AX(divec, nr) / VarTY
					Else : VarX = (mr.SumWeights * mr.Mat.Mean(j) * mr.Mat.Mean(j) + mr.Mat.AX(divec, nr)) / VarTY
					End If
					' The standardised coefficient is beta times sqrt(SSx / SSy). A magnitude
					' above 1000 stores a warning, for the first such predictor only.
					BC = (mr.Mat.Beta(j)) * Math.Sqrt(VarX)
				Else : BC = 0.0# : mr.ZWarn = 1
				End If
				mr.Mat.StdBeta(j) = BC
				If Math.Abs(BC) > 1000.0# And Len(mr.Warning) = 0 Then
					mr.Warning = StringTable.GetString(1167825) & mr.Mdl.XLab(j) & StringTable.GetString(1167876)
				End If
			Next i
			Call ProgressReporter.DoEvents()
			mr.RSquare = Sm
			' This pass needs the RSquare completed by the first loop. Partial R-squared rescales
			' SSPart / SSTotal by (1 - RSquare + that share). Example: SSPart 8, SSTotal 100 and
			' RSquare 0.6 give 0.08 / 0.48 = 0.167, and a partial correlation of 0.408 with beta's
			' sign.
			For i = 1 To mr.NAX
				j = mr.i(i)
				divec = mr.IR(j, j)
				nr = mr.IC(j, j)
				If mr.Mat.C(divec, nr) <= ReportSettings.Epsilon Then
					SSPart = 0.0# : mr.ZWarn = 1
				Else
					SSPart = (mr.Mat.Beta(j) * mr.Mat.Beta(j) / mr.Mat.C(divec, nr))
				End If
				If mr.SSTotal > ReportSettings.Epsilon Then
					mr.PartialRSquare = SSPart / mr.SSTotal
					If 1.0# - mr.RSquare + mr.PartialRSquare > ReportSettings.Epsilon Then mr.PartialRSquare = mr.PartialRSquare / (1.0# - mr.RSquare + mr.PartialRSquare) Else mr.PartialRSquare = 0.0#
				Else : mr.PartialRSquare = 0.0# : mr.ZWarn = 1
				End If
				mr.Mat.PartialCorr(j) = Math.Sqrt(mr.PartialRSquare) * Math.Sign(mr.Mat.Beta(j))
			Next i
			Call ProgressReporter.DoEvents()
			mr.SSError = mr.Mat.A(mr.NNr, mr.NNc) : mr.MSError = mr.Si : mr.RootMSE = Math.Sqrt(mr.Si)
			' MSModel divides by the number of predictors, NAX.
			mr.MSModel = (mr.SSModel) / (mr.NAX)
			mr.MSE = mr.Si
			' Without an intercept, NoInt adds one degree of freedom to the total.
			If mr.N + mr.Mdl.NoInt - 1 > 0 Then mr.MSTotal = (mr.SSTotal) / (mr.N + mr.Mdl.NoInt - 1.0#) Else mr.MSTotal = 0.0#
			If Math.Abs(mr.Mat.Mean(mr.MCY)) > ReportSettings.Epsilon Then mr.CV = (mr.RootMSE) / (mr.Mat.Mean(mr.MCY)) Else mr.CV = 0.0# : mr.ZWarn = 1
			' Adjusted R-squared, floored at 0. Example: N 20, DFe 17 and RSquare 0.6 give 1 - 0.4
			' * 19 / 17 = 0.553.
			If mr.DFe > 0.0# Then mr.RBar = 1.0# - (1.0# - mr.RSquare) * (mr.N - 1.0#) / mr.DFe Else mr.RBar = 0.0#
			If mr.RBar < 0.0# Then mr.RBar = 0.0#
			If mr.MSError > 0.0# Then mr.FRatio = mr.MSModel / mr.MSError Else mr.FRatio = 0.0#
			' FFProb is the upper tail of the F distribution with NAX and DFe degrees of freedom.
			mr.FFProb = 1.0# - NormalDistribution.FCdf(mr.FRatio, (mr.NAX), (mr.DFe))
		End Sub
		''' <summary>
		''' Fills CM with Numl - 1 comparison rows, each with -1 at level ContrastCoef (clamped to
		''' Numl) and +1 at one other level. The rows are taken in level order and placed into CM's
		''' rows in order, skipping RefLevel, whose row stays zero. Example: Numl 3, ContrastCoef 1
		''' and RefLevel 3 give rows (-1, 1, 0), (-1, 0, 1) and (0, 0, 0). CM must already span
		''' 1..Numl in both dimensions.
		''' </summary>
		Public Sub BuildReferenceContrast(ByVal Numl As Integer, ByVal ContrastCoef As Integer, ByVal RefLevel As Integer, ByRef CM As Double(,))
			Dim IndmArray(,) As Object
			Dim Ix, mCoef, ip As Integer
			Dim x As Integer
			Dim j As Integer
			Dim i As Integer
			ReDim IndmArray(Numl, Numl)
			ip = 0
			mCoef = ContrastCoef
			If mCoef > Numl Then mCoef = Numl
			For Ix = 1 To Numl
				If Ix <> mCoef Then
					ip = ip + 1
					For i = 1 To Numl
						If i = mCoef Then
							IndmArray(ip, i) = -1
						ElseIf i = Ix Then
							IndmArray(ip, i) = 1
						Else
							IndmArray(ip, i) = 0
						End If
					Next i
				End If
			Next Ix
			' ip restarts, so the k-th non-reference row of CM receives the k-th comparison row.
			ip = 0
			For x = 1 To Numl
				If x = RefLevel Then
					For j = 1 To Numl
						CM(x, j) = 0.0#
					Next j
				Else
					ip = ip + 1
					For j = 1 To Numl
						CM(x, j) = CDbl(IndmArray(ip, j))
					Next j
				End If
			Next x
		End Sub
		''' <summary>
		''' Fills the Contrast matrix of each categorical variable at model indices Ncat + 1 to Ncat
		''' + lastCat, according to its coding type. The matrix is NumLevels by NumLevels with the
		''' reference level's row left zero, and a variable with one level gets none. A RefIndex
		''' outside 1..NumLevels falls back to the last level. Types 3 to 6 number the non-reference
		''' rows 1, 2, ... as x and build each row from x, so the row patterns do not depend on
		''' where the reference sits.
		''' </summary>
		Public Sub BuildContrasts(ByRef Ncat As Integer, ByRef lastCat As Integer, ByRef MLmdl As CategoryModels.MdlModelType)
			Dim x As Integer
			Dim t0, t As Double
			Dim MCmatx(,) As Double = Nothing
			Dim n2() As Integer = Nothing
			Dim vr() As Double
			Dim ic As Integer
			Dim ir As Integer
			Dim Itmn As Integer
			Dim IndexRef As Integer
			Dim iCat As Integer
			Dim Ixt As Integer
			Dim mCoef As Integer
			With MLmdl
				For iCat = 1 To lastCat
					Ixt = iCat + Ncat
					With .Vars(Ixt)
						If .NumLevels > 1 Then
							ReDim .Contrast(.NumLevels, .NumLevels)
							IndexRef = .RefIndex
							If IndexRef < 1 Or IndexRef > .NumLevels Then IndexRef = .NumLevels
							Select Case .C_Type
								' Indicator coding: each non-reference row has 1 at its own level.
								Case 0
									For ir = 1 To .NumLevels
										If ir <> IndexRef Then
											For ic = 1 To .NumLevels
												If ic = ir Then .Contrast(ir, ic) = 1.0# Else .Contrast(ir, ic) = 0.0#
											Next ic
										End If
									Next ir
								' Orthogonal polynomial coefficients for levels 1..NumLevels; each
								' used row is then scaled so that its smallest entry above 1E-9
								' becomes 1.
								Case 1
									ReDim vr(.NumLevels)
									For ir = 1 To .NumLevels
										vr(ir) = ir
									Next ir
									Call ModelUtilities2.BuildOrthogonalPolynomials(.NumLevels, .NumLevels - 1, n2, vr, MCmatx)

									For ir = 1 To .NumLevels - 1
										For ic = 1 To .NumLevels
											t = (MCmatx(ir, ic))
											If t > 0.000000001 Then
												If t < t0 Then t0 = t
											End If
										Next ic
									Next ir

									x = 0
									For ir = 1 To .NumLevels
										If ir <> IndexRef Then
											x = x + 1
											' t0 starts at the largest double, so the first
											' positive entry always replaces it. Example: a row
											' (-0.707, 0, 0.707) scales to (-1, 0, 1).
											t0 = Math.Abs(-1.7E+308)
											For ic = 1 To .NumLevels
												t = (MCmatx(x, ic))
												If t > 0.000000001 Then
													If t < t0 Then t0 = t
												End If
											Next ic
											For ic = 1 To .NumLevels
												.Contrast(ir, ic) = (MCmatx(x, ic) / t0)
											Next ic
										End If
									Next ir
								' Compares each level with the reference level itself.
								Case 2
									Itmn = IndexRef
									Call BuildReferenceContrast(.NumLevels, Itmn, IndexRef, .Contrast)
								' Adjacent differences. Example with NumLevels 3 and reference 3:
								' rows (1, -1, 0) and (0, 1, -1).
								Case 3
									x = 0
									For ir = 1 To .NumLevels
										If ir <> IndexRef Then
											x = x + 1
											For ic = 1 To .NumLevels
												If ic = x Then
													.Contrast(ir, ic) = 1.0#
												ElseIf ic = (x + 1) Then
													.Contrast(ir, ic) = -1.0#
												Else
													.Contrast(ir, ic) = 0.0#
												End If
											Next ic
										End If
									Next ir
								' Example with NumLevels 3 and reference 3: rows (-2, 1, 1) and
								' (0, -1, 1).
								Case 4
									x = 0
									For ir = 1 To .NumLevels
										If ir <> IndexRef Then
											x = x + 1
											For ic = 1 To .NumLevels
												If x > ic Then
													.Contrast(ir, ic) = 0.0#
												ElseIf x = ic Then
													.Contrast(ir, ic) = (x - .NumLevels)
												Else
													.Contrast(ir, ic) = 1.0#
												End If
											Next ic
										End If
									Next ir
								' Type 3 with the signs reversed: (-1, 1, 0) and (0, -1, 1) for
								' three levels.
								Case 5
									x = 0
									For ir = 1 To .NumLevels
										If ir <> IndexRef Then
											x = x + 1
											For ic = 1 To .NumLevels
												If ic = x Then
													.Contrast(ir, ic) = -1.0#
												ElseIf ic = x + 1 Then
													.Contrast(ir, ic) = 1.0#
												Else
													.Contrast(ir, ic) = 0.0#
												End If
											Next ic
										End If
									Next ir
								' Type 4 mirrored over reversed columns. Example with NumLevels 3
								' and reference 3: rows (1, 1, -2) and (1, -1, 0).
								Case 6
									x = 0
									For ir = 1 To .NumLevels
										If ir <> IndexRef Then
											x = x + 1
											For ic = 1 To .NumLevels
												Itmn = .NumLevels + 1 - ic
												If x < Itmn Then
													.Contrast(ir, ic) = 1.0#
												ElseIf x = Itmn Then
													.Contrast(ir, ic) = (x - .NumLevels)
												Else
													.Contrast(ir, ic) = 0.0#
												End If
											Next ic
										End If
									Next ir
								' Uses the row's own level ir rather than x: 1 - NumLevels on the
								' diagonal and 1 elsewhere. Example with NumLevels 3 and reference
								' 3: rows (-2, 1, 1) and (1, -2, 1).
								Case 7
									For ir = 1 To .NumLevels
										If ir <> IndexRef Then
											For ic = 1 To .NumLevels
												If ir > ic Then
													.Contrast(ir, ic) = 1.0#
												ElseIf ir = ic Then
													.Contrast(ir, ic) = (1 - .NumLevels)
												Else
													.Contrast(ir, ic) = 1.0#
												End If
											Next ic
										End If
									Next ir
								' Types 8 to 12 compare against levels 1 to 5;
								' BuildReferenceContrast clamps the level to NumLevels.
								Case 8
									Call BuildReferenceContrast(.NumLevels, 1, IndexRef, .Contrast)
								Case 9
									Call BuildReferenceContrast(.NumLevels, 2, IndexRef, .Contrast)
								Case 10
									Call BuildReferenceContrast(.NumLevels, 3, IndexRef, .Contrast)
								Case 11
									Call BuildReferenceContrast(.NumLevels, 4, IndexRef, .Contrast)
								Case 12
									Call BuildReferenceContrast(.NumLevels, 5, IndexRef, .Contrast)
								' Type 13 compares against the last level.
								Case 13
									mCoef = .NumLevels
									Call BuildReferenceContrast(.NumLevels, mCoef, IndexRef, .Contrast)
							End Select
						End If
					End With
				Next iCat
			End With
		End Sub
		''' <summary>
		''' Parses one term into a column range, a coding type and a reference value. A term may
		''' carry up to two groups enclosed in the 37189 and 36888 marks, each cut out of the text.
		''' What remains is split at 525192 into one column (low = high) or a low and high pair.
		''' Numeric parts are column numbers, and names are looked up in ReportSettings.LevelNames.
		''' The first enclosed group, or else the second, is the option text: type code,
		''' TermSeparator, value. Missing parts come from DefaultRefType and from the default value
		''' chosen by VarNumb.
		''' </summary>
		Public Sub ParseTermSpec(ByRef iStr As String, ByRef LowCatNum As Integer, ByRef HighCatNum As Integer, ByRef ValueStr As String, ByRef RefCatType As Integer, ByRef VarNumb As Integer, ByRef DefaultRefType As Integer)
			Dim LabelString, InString, StartString, ntest, Remainder As String
			Dim inval() As String
			Dim sc, sc2, firstValueStartPos As Integer
			Dim lenVal As Integer
			Dim ExtraString As String

			' VarNumb picks the default reference keyword: -1 to 5 each have one, and any other
			' value shares the keyword of 5. SetCategoryCoding recognises the same keywords.
			Select Case VarNumb
				Case -1
					ExtraString = StringTable.GetString(1169068)
				Case 0
					ExtraString = StringTable.GetString(1169733)
				Case 1
					ExtraString = StringTable.GetString(1169760)
				Case 2
					ExtraString = StringTable.GetString(1169787)
				Case 3
					ExtraString = StringTable.GetString(1169814)
				Case 4
					ExtraString = StringTable.GetString(1169841)
				Case 5
					ExtraString = StringTable.GetString(1169039)
				Case Else
					ExtraString = StringTable.GetString(1169039)
			End Select
			' ValueStr already holds the default when the early return below is taken.
			ValueStr = ExtraString
			StartString = "" : InString = ""
			LowCatNum = 0
			Dim Linout As String = Trim(iStr)
			' The check uses the untrimmed iStr, so only an empty string returns here, with
			' LowCatNum 0 and HighCatNum unchanged; an all-blank term carries on with empty text.
			If Len(iStr) < 1 Then Exit Sub
			ReDim inval(1)
			' A mark at position 1 does not start a group, since sc must exceed 1, and the first
			' closing mark must come after the opening one.
			sc = InStr(Linout, StringTable.GetString(37189))
			If sc > 1 Then
				sc2 = InStr(Linout, StringTable.GetString(36888))
				If sc2 > 0 AndAlso sc < sc2 Then
					StartString = Mid(Linout, sc, sc2 - sc + 1)
					ntest = StringTable.GetString(37189) : Call ValueFormatter.TrimText(StartString, ntest)
					ntest = StringTable.GetString(36888) : Call ValueFormatter.TrimText(StartString, ntest)
					Remainder = Left(Linout, sc - 1)
					lenVal = Len(Linout)
					If lenVal > sc2 Then Remainder = Remainder & Right(Linout, lenVal - sc2)
					Linout = Remainder
				End If
			End If
			' A second pass over the shortened text picks up a second group into InString.
			sc = InStr(Linout, StringTable.GetString(37189))
			If sc > 1 Then
				sc2 = InStr(Linout, StringTable.GetString(36888))
				If sc2 > 0 AndAlso sc < sc2 Then
					InString = Mid(Linout, sc, sc2 - sc + 1)
					ntest = StringTable.GetString(37189) : Call ValueFormatter.TrimText(InString, ntest)
					ntest = StringTable.GetString(36888) : Call ValueFormatter.TrimText(InString, ntest)
					Remainder = Left(Linout, sc - 1)
					lenVal = Len(Linout)
					If lenVal > sc2 Then Remainder = Remainder & Right(Linout, lenVal - sc2)
					Linout = Remainder
				End If
			End If
			' Example: 3, the 525192 token, then 7 splits into two parts, giving LowCatNum 3 and
			' HighCatNum 7. More than two parts give 0 for both, which ParseFactors reports as an
			' error.
			firstValueStartPos = StringSplitter.Split(Linout, StringTable.GetString(525192), inval)
			Select Case firstValueStartPos
				Case 1
					If IsNumeric(inval(1)) Then
						LowCatNum = CInt(MathHelper.ToNumber(inval(1)))
					Else
						' FindIndex receives SheetColumnCount in LowCatNum and may replace it;
						' that result plus 1 becomes the column number.
						LowCatNum = ReportSettings.SheetColumnCount
						StringSplitter.FindIndex(ReportSettings.LevelNames, LowCatNum, UCase(inval(1)))
						LowCatNum = LowCatNum + 1
					End If
					HighCatNum = LowCatNum
				Case 2
					If IsNumeric(inval(1)) Then
						LowCatNum = CInt(MathHelper.ToNumber(inval(1)))
					Else
						LowCatNum = ReportSettings.SheetColumnCount
						StringSplitter.FindIndex(ReportSettings.LevelNames, LowCatNum, UCase(inval(1)))
						LowCatNum = LowCatNum + 1
					End If
					If IsNumeric(inval(2)) Then
						HighCatNum = CInt(MathHelper.ToNumber(inval(2)))
					Else
						HighCatNum = ReportSettings.SheetColumnCount
						StringSplitter.FindIndex(ReportSettings.LevelNames, HighCatNum, UCase(inval(2)))
						HighCatNum = HighCatNum + 1
					End If
				Case Else
					LowCatNum = 0 : HighCatNum = 0
			End Select
			' The option text comes from the first group, or from the second when the first is
			' empty.
			StartString = Trim(StartString) : InString = Trim(InString) : LabelString = ""
			If Len(StartString) > 0 Then
				LabelString = StartString
			ElseIf Len(InString) > 0 Then
				LabelString = InString
			End If
			Dim RefCodes() As String = {StringTable.GetString(2606), StringTable.GetString(198185), StringTable.GetString(352836), StringTable.GetString(191240), StringTable.GetString(180486), StringTable.GetString(352833), StringTable.GetString(352827), StringTable.GetString(2626), StringTable.GetString(28070), StringTable.GetString(20296), StringTable.GetString(20302), StringTable.GetString(28073), StringTable.GetString(20305), StringTable.GetString(473779)}
			' The default option text is the code for DefaultRefType, or the type 8 code when
			' DefaultRefType lies outside 0..13, followed by TermSeparator and the default value.
			If LabelString.Length = 0 Then
				If 0 <= DefaultRefType And DefaultRefType <= 13 Then
					LabelString = RefCodes(DefaultRefType) & DataTypes.TermSeparator & ExtraString
				Else : LabelString = StringTable.GetString(28070) & DataTypes.TermSeparator & ExtraString
				End If
			End If
			' A one-character option is either a bare separator, filled from both defaults, or a
			' type code, which gets the default value. This and the next branch index RefCodes by
			' DefaultRefType directly, so they rely on it being 0..13.
			If LabelString.Length = 1 Then
				If LabelString = DataTypes.TermSeparator Then
					LabelString = RefCodes(DefaultRefType) & DataTypes.TermSeparator & ExtraString
				Else : LabelString = LabelString & DataTypes.TermSeparator & ExtraString
				End If
			End If
			If Left(LabelString, 1) = DataTypes.TermSeparator Then LabelString = RefCodes(DefaultRefType) & LabelString
			' A missing code or value on either side of the separator is filled in, and an option
			' with no separator is read as a code followed by the default value.
			If Right(LabelString, 1) = DataTypes.TermSeparator Then LabelString = LabelString & ExtraString
			If InStr(LabelString, DataTypes.TermSeparator) = 0 Then LabelString = LabelString & DataTypes.TermSeparator & ExtraString
			If InStr(LabelString, DataTypes.TermSeparator) > 0 Then
				' Exactly two parts are expected; any other count falls back to both defaults.
				firstValueStartPos = StringSplitter.Split(LabelString, DataTypes.TermSeparator, inval)
				Select Case firstValueStartPos
					Case 2
						ValueStr = Trim(inval(2))
						inval(1) = UCase(Trim(inval(1)))
						If Len(inval(1)) = 0 Then
							RefCatType = DefaultRefType
						Else
							inval(1) = Left(inval(1), 1)
							' Only the first character of the upper-cased code counts, matched
							' against the fourteen codes for types 0 to 13; an unknown character
							' gives type 8.
							Select Case inval(1)
								Case StringTable.GetString(2606) : RefCatType = 0
								Case StringTable.GetString(198185) : RefCatType = 1
								Case StringTable.GetString(352836) : RefCatType = 2
								Case StringTable.GetString(191240) : RefCatType = 3
								Case StringTable.GetString(180486) : RefCatType = 4
								Case StringTable.GetString(352833) : RefCatType = 5
								Case StringTable.GetString(352827) : RefCatType = 6
								Case StringTable.GetString(2626) : RefCatType = 7
								Case StringTable.GetString(28070) : RefCatType = 8
								Case StringTable.GetString(20296) : RefCatType = 9
								Case StringTable.GetString(20302) : RefCatType = 10
								Case StringTable.GetString(28073) : RefCatType = 11
								Case StringTable.GetString(20305) : RefCatType = 12
								Case StringTable.GetString(473779) : RefCatType = 13
								Case Else : RefCatType = 8
							End Select
						End If
					Case Else
						ValueStr = ExtraString
						RefCatType = DefaultRefType
				End Select
			Else : RefCatType = DefaultRefType
			End If
		End Sub
		''' <summary>
		''' Steps a term's level counters to the next design column like an odometer whose last
		''' position moves fastest. BuildTerms passes level counts in inVectDev and reference
		''' indexes in InVectype. The last counter advances, and moves one more step if it lands on
		''' the reference. Past the level count it restarts at 1, or at 2 when the reference is 1,
		''' and AdvanceLevelCombination handles earlier positions. Example: 3 levels, reference 2,
		''' counter 1 goes to 3; the next call overflows, resets to 1 and carries.
		''' </summary>
		Public Sub AdvanceLevelCounter(ByRef EfectsNumber As Integer, ByRef InVect() As Integer, ByRef inVectDev() As Integer, ByRef InVectype() As Integer)
			Dim Xts As Integer
			' EfectsNumber 0, a term with no variables, leaves everything as it is.
			If EfectsNumber > 0 Then
				InVect(EfectsNumber) = InVect(EfectsNumber) + 1
				'Skip the reference category.
				If InVect(EfectsNumber) = InVectype(EfectsNumber) Then
					InVect(EfectsNumber) = InVect(EfectsNumber) + 1
				End If
				If InVect(EfectsNumber) > inVectDev(EfectsNumber) Then
					If InVectype(EfectsNumber) = 1 Then InVect(EfectsNumber) = 2 Else InVect(EfectsNumber) = 1
					'A level has been completed so it starts again from the beginning,
					'taking care of the reference category.
					Xts = EfectsNumber - 1
					Call ModelUtilities2.AdvanceLevelCombination(Xts, InVect, inVectDev, InVectype)
				End If
			End If
		End Sub
	End Module
End Namespace
