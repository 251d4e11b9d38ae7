' Parses the text specs typed into report settings. It handles lists and ranges of columns,
' variable specs with a name and a reference letter, band limits, lists of break points, counts
' with an offset, and a few string splitters. Column names are looked up in
' ReportSettings.LevelNames, and a column number is that 0-based index plus one; SheetColumnCount
' bounds every range. BuildFactors runs each token through ParseVariableSpec and expands the
' result into a 1-based Factor array. ParseIndexList, ParseBandRanges and ReadFirstValue report
' bad input through Err.Raise 33000, unless ReturnOnError asks them to return early with
' ErrorMessages set.
Option Strict Off
Option Explicit On
Namespace Reporting
Module SpecParser

	''' <summary>
	''' Turns one token into a column range (ListTypeNo to ListType), a name (VarName) and a
	''' reference code. It removes up to two delimited spans from the text. The first span becomes
	''' LeftName and the second RightName. Whatever text remains gives the range.
	''' </summary>
	Public Sub ParseVariableSpec(ByRef Line As String, ByRef ListTypeNo As Integer, ByRef ListType As Integer, ByRef VarName As String, ByRef Reference As Integer, ByRef Listwise As Integer, ByRef DefaultReference As Integer)
		Dim Temp As String
		Dim LL As Integer
		Dim TempLen As Integer
		Dim NumToks As Integer
		Dim ToksS() As String
		Dim LeftName As String
		Dim RightName As String
		Dim DefaultName As String
		Dim TLeft As String
		Dim Labelsep As Integer

		' The default name depends on Listwise: -1, 0, or any other value. It is also used when
		' the name part of the token is empty.
		If Listwise = -1 Then
			DefaultName = StringTable.GetString(1169068)
		ElseIf Listwise = 0 Then
			DefaultName = StringTable.GetString(1362102)
		Else
			DefaultName = StringTable.GetString(1169039)
		End If
		VarName = DefaultName

		LeftName = "" 'First half of Variable Name parsing
		RightName = "" 'Second half of Variable Name parsing
		ListTypeNo = 0
		ListTypeNo = 0
		Temp = Trim(Line)
		' The untrimmed Line is tested here. An empty line returns with only VarName and
		' ListTypeNo set; ListType and Reference keep the caller's values.
		If Len(Line) < 1 Then Exit Sub
		ReDim ToksS(1)
		' An opening delimiter at position 1 is ignored (Labelsep must be above 1), so a span only
		' counts when some text comes before it.
		Labelsep = InStr(Temp, StringTable.GetString(37189))
		If Labelsep > 1 Then
			LL = InStr(Temp, StringTable.GetString(36888))
			If LL > 0 AndAlso Labelsep < LL Then
				' The span is taken with both delimiters included, which TrimText then strips from
				' its ends.
				LeftName = Mid(Temp, Labelsep, LL - Labelsep + 1)
				'Remove existing label characters from label
				ValueFormatter.TrimText(LeftName, StringTable.GetString(37189))
				ValueFormatter.TrimText(LeftName, StringTable.GetString(36888))
				' Temp is rebuilt from the text before the opening delimiter and the text after
				' the closing one, so the second search below sees only what is left.
				TLeft = Left(Temp, Labelsep - 1)
				TempLen = Len(Temp)
				If TempLen > LL Then
					TLeft = TLeft & Right(Temp, TempLen - LL)
				End If
				Temp = TLeft
			End If
		End If

		Labelsep = InStr(Temp, StringTable.GetString(37189))
		If Labelsep > 1 Then
			LL = InStr(Temp, StringTable.GetString(36888))
			If LL > 0 AndAlso Labelsep < LL Then
				RightName = Mid(Temp, Labelsep, LL - Labelsep + 1)
				'Remove existing label characters from label
				ValueFormatter.TrimText(RightName, StringTable.GetString(37189))
				ValueFormatter.TrimText(RightName, StringTable.GetString(36888))
				TLeft = Left(Temp, Labelsep - 1)
				TempLen = Len(Temp)
				If TempLen > LL Then
					TLeft = TLeft & Right(Temp, TempLen - LL)
				End If
				Temp = TLeft
			End If
		End If

		' The rest splits on a range separator into one part (a single column) or two parts (start
		' and end); any other count clears the range to 0..0.
		NumToks = StringSplitter.SplitBy(Temp, StringTable.GetString(525192), ToksS)

		Select Case NumToks
			Case 1
				If IsNumeric(ToksS(1)) Then
					ListTypeNo = CInt(MathHelper.ToDouble(ToksS(1)))
				Else
					' FindIndex searches from SheetColumnCount in the upper-cased LevelNames, and
					' the +1 turns the 0-based index into a column number. A result of 0 makes
					' BuildFactors skip the token.
					ListTypeNo = ReportSettings.SheetColumnCount
					StringSplitter.FindIndex(ReportSettings.LevelNames, ListTypeNo, UCase(ToksS(1)))
					ListTypeNo = ListTypeNo + 1
				End If
				' A single part gives a one-column range, for example "7" gives 7..7.
				ListType = ListTypeNo
			Case 2
				If IsNumeric(ToksS(1)) Then
					ListTypeNo = CInt(MathHelper.ToDouble(ToksS(1)))
				Else
					ListTypeNo = ReportSettings.SheetColumnCount
					StringSplitter.FindIndex(ReportSettings.LevelNames, ListTypeNo, UCase(ToksS(1)))
					ListTypeNo = ListTypeNo + 1
				End If
				If IsNumeric(ToksS(2)) Then
					ListType = CInt(MathHelper.ToDouble(ToksS(2)))
				Else
					ListType = ReportSettings.SheetColumnCount
					StringSplitter.FindIndex(ReportSettings.LevelNames, ListType, UCase(ToksS(2)))
					ListType = ListType + 1
				End If
			Case Else
				ListTypeNo = 0
				ListType = 0
		End Select

		'Let's see if we have a variable name to deal with
		LeftName = Trim(LeftName)
		RightName = Trim(RightName)
		VarName = Trim(VarName)
		' A name from the first span wins over one from the second span, and either wins over the
		' default.
		If Len(LeftName) > 0 Then
			VarName = LeftName
		ElseIf Len(RightName) > 0 Then
			VarName = RightName
		End If
		' Text after TermSeparator selects the reference. Only its first character, upper-cased,
		' is checked, so any word starting with a known letter matches. An empty suffix keeps
		' DefaultReference.
		If InStr(VarName, DataTypes.TermSeparator) > 0 Then
			NumToks = StringSplitter.SplitBy(VarName, DataTypes.TermSeparator, ToksS)
			Select Case NumToks
				Case 0
					VarName = DefaultName
					Reference = DefaultReference
				Case 1
					VarName = Trim(ToksS(1))
					Reference = DefaultReference
				Case Else
					VarName = Trim(ToksS(1))
					ToksS(2) = UCase(Trim(ToksS(2)))
					If Len(ToksS(2)) = 0 Then
						Reference = DefaultReference
					Else
						ToksS(2) = Left(ToksS(2), 1)
						Select Case ToksS(2)
							Case StringTable.GetString(2606), StringTable.GetString(5586), StringTable.GetString(387208), StringTable.GetString(2549)
								Reference = 0
							Case StringTable.GetString(352836)
								Reference = 1
							Case StringTable.GetString(198185)
								Reference = 2
							Case StringTable.GetString(180486)
								Reference = 3
							Case StringTable.GetString(464399)
								Reference = 4
							Case StringTable.GetString(561771)
								Reference = 5
							' An unrecognised letter gives reference 0, not DefaultReference.
							Case Else
								Reference = 0
						End Select
					End If
			End Select
		Else
			Reference = DefaultReference
		End If
	End Sub

	''' <summary>
	''' Builds Factor(1..NumVars) from a line of variable specs. Each column in each token's range
	''' becomes one entry, with the token's name and reference code. Ranges are expanded, so a token
	''' covering columns 2 to 4 adds three entries that share one reference.
	''' </summary>
	Public Sub BuildFactors(ByRef Line As String, ByRef Listwise As Integer, ByRef DefaultReference As Integer, ByRef NumVars As Integer, ByRef Factor() As Factors.FactorType)
		Dim Voper As Integer
		Dim VType(0) As Integer
		Dim I As Integer
		Dim ToksVar As Integer
		Dim NumToks As Integer
		Dim RefX As String
		Dim RefS(0) As Object
		Dim Temp As String
		Dim ToksS(0) As String
		Dim RefName(0) As String
		Dim VarNoO(0) As Integer
		Dim j As Integer
		Dim StL As Integer
		Dim T As Integer

		Temp = Trim(Line)
		' These replacements bring the different spellings of the separators down to a small set
		' before the token split.
		Temp = ValueFormatter.ReplaceText(Temp, StringTable.GetString(119935), StringTable.GetString(50054))
		Temp = ValueFormatter.ReplaceText(Temp, StringTable.GetString(49370), StringTable.GetString(37189))
		Temp = ValueFormatter.ReplaceText(Temp, StringTable.GetString(525174), StringTable.GetString(233986))
		Temp = ValueFormatter.ReplaceText(Temp, StringTable.GetString(476397), StringTable.GetString(233986))
		Temp = ValueFormatter.ReplaceText(Temp, StringTable.GetString(525179), StringTable.GetString(341362))
		Temp = ValueFormatter.ReplaceText(Temp, StringTable.GetString(525184), StringTable.GetString(341362))
		Temp = StringSplitter.ReplaceBetween(Temp, StringTable.GetString(50054), StringTable.GetString(37189), StringTable.GetString(36888))
		' Separators outside the delimited spans are first changed to a placeholder, and the
		' placeholder is changed to TermSeparator only after the in-span symbols have become
		' InteractionSymbol. The placeholder step keeps the two rewrites from mixing.
		Temp = StringSplitter.ReplaceOutside(Temp, StringTable.GetString(37148), StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
		Temp = StringSplitter.ReplaceOutside(Temp, StringTable.GetString(76846), StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
		Temp = StringSplitter.ReplaceOutside(Temp, DataTypes.TermSeparator, StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
		Temp = StringSplitter.ReplaceOutside(Temp, DataTypes.InteractionSymbol, StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
		Temp = ValueFormatter.ReplaceText(Temp, StringTable.GetString(37148), DataTypes.InteractionSymbol)
		Temp = ValueFormatter.ReplaceText(Temp, StringTable.GetString(76846), DataTypes.InteractionSymbol)
		Temp = ValueFormatter.ReplaceText(Temp, StringTable.GetString(525189), DataTypes.TermSeparator)
		If Len(Temp) < 1 Then
			NumVars = 0
		Else
			ReDim ToksS(1)
			ReDim RefName(1)
			' The working arrays start with room for 100 entries and grow by 100 at a time.
			ToksVar = 100
			ReDim VarNoO(ToksVar)
			ReDim RefS(ToksVar)
			ReDim VType(ToksVar)
			RefX = ""
			' The line splits on InteractionSymbol when that symbol is present; otherwise it
			' splits on whitespace words.
			If InStr(Temp, DataTypes.InteractionSymbol) > 0 Then
				NumToks = StringSplitter.SplitBy(Temp, DataTypes.InteractionSymbol, ToksS)
			Else
				NumToks = StringSplitter.SplitWords(Temp, ToksS)
			End If
			NumVars = 0
			' This writes to shared settings: an unset column count becomes 256 for every later
			' caller, not just this one.
			If ReportSettings.SheetColumnCount = 0 Then ReportSettings.SheetColumnCount = 256
			For I = 1 To NumToks
				' ParseVariableSpec returns the range in StL..T, the name in RefX and the
				' reference code in Voper.
				ParseVariableSpec(ToksS(I), StL, T, RefX, Voper, Listwise, DefaultReference)
				If StL > 0 Then
					' A reversed range such as 5 to 3 is swapped to 3 to 5. A range with either
					' end outside 1..SheetColumnCount is dropped whole, with no error.
					If StL > T Then MathHelper.SwapInts(StL, T)
					If 0 < StL And T <= ReportSettings.SheetColumnCount And StL <= ReportSettings.SheetColumnCount And T > 0 Then
						For j = StL To T
							NumVars = NumVars + 1
							' ReDim Preserve grows all three arrays together, so the same index
							' lines up across them.
							If NumVars > ToksVar Then
								ToksVar = ToksVar + 100
								ReDim Preserve VarNoO(ToksVar)
								ReDim Preserve RefS(ToksVar)
								ReDim Preserve VType(ToksVar)
							End If
							VarNoO(NumVars) = j
							Select Case Voper
								' Code 5 stores a fixed reference string, whatever name was
								' parsed.
								Case 5 'Listwise deletion
									VType(NumVars) = Voper
									RefS(NumVars) = StringTable.GetString(1362133)
								Case Else
									' For other codes the type and reference are stored only when
									' a name came back. A numeric name is stored as a Double, so
									' it is later treated as a number, not text.
									If Len(RefX) > 0 Then
										VType(NumVars) = Voper
										If IsNumeric(RefX) Then
											RefS(NumVars) = MathHelper.ReadDouble(RefX)
										Else
											RefS(NumVars) = RefX
										End If
									End If
							End Select
						Next j
					End If
				End If
			Next I
			ReDim ToksS(0)
			ReDim RefName(0)
			Temp = ""
		End If
		' With no entries, Factor is left exactly as the caller passed it.
		If NumVars <= 0 Then Exit Sub
		' Factor is 1-based. Names and labels come from CellWriter for each column number.
		ReDim Factor(NumVars)
		For I = 1 To NumVars
			Factor(I).Var.VarNo = VarNoO(I)
			Factor(I).VarName = CellWriter.GetVariableName(0, 0, 0, Factor(I).Var.VarNo)
			Factor(I).VarLabel = CellWriter.LabelFromVarNo(Factor(I).Var.VarNo)
			Factor(I).C_Type = VType(I)
			' RefFlag is 1 exactly when a reference was stored. Ref keeps the type chosen in the
			' loop: numbers are read again as Double, everything else stays text.
			If Len(RefS(I)) = 0 Then
				Factor(I).RefFlag = 0
				Factor(I).Ref = ""
			Else
				Factor(I).RefFlag = 1
				If Not (IsNumeric(RefS(I))) Then
					Factor(I).Ref = RefS(I)
				Else
					Factor(I).Ref = MathHelper.ReadDouble(RefS(I))
				End If
			End If
		Next I
	End Sub

	''' <summary>
	''' Returns the first column number named in Variable, or 0 when none is found. ReturnOnError is
	''' False, so an unknown name raises error 33000. A nonzero Line with nothing found also raises
	''' it.
	''' </summary>
	Public Function ReadFirstValue(ByRef Line As Integer, ByRef Variable As String) As Integer
		Dim NumVars As Integer
		Dim VarNos(0) As Integer

		Call ParseIndexList(Line, Variable, ReportSettings.SheetColumnCount, NumVars, VarNos, False, "")
		If NumVars = 0 Then
			ReadFirstValue = 0
		Else
			ReadFirstValue = VarNos(1)
		End If
	End Function

	''' <summary>
	''' Replaces column names in VarList with the matching entries of ReportSettings.Columns,
	''' walking the names in SortOrder.
	''' </summary>
	Public Function ProtectTokens(ByVal VarList As String) As String
		Dim S As String
		Dim I As Integer
		Dim J As Integer
		Dim M As Integer
		Dim N As Integer

		S = VarList
		CellWriter.RefreshNames()
		' Each name is first changed to a numbered placeholder. The Columns text is put in only in
		' a second pass, so text already substituted for one name can't be matched again by a
		' later name.
		Dim NewName(ReportSettings.SheetColumnCount) As String
		For J = 1 To ReportSettings.SheetColumnCount
			I = ReportSettings.SortOrder(J)
			' Names are matched in SortOrder. When one name is contained in another, the one that
			' comes first in SortOrder takes the shared text.
			If InStr(S, ReportSettings.LevelNames(I)) > 0 Then
				NewName(I) = StringTable.GetString(1362144) & I.ToString() & StringTable.GetString(1362149)
				S = Replace(S, ReportSettings.LevelNames(I), NewName(I))
			End If
		Next J
		' This second pass uses the same order, so each placeholder is expanded back to the
		' Columns entry of the same index.
		For N = 1 To ReportSettings.SheetColumnCount
			M = ReportSettings.SortOrder(N)
			If InStr(S, NewName(M)) > 0 Then
				S = Replace(S, NewName(M), ReportSettings.Columns(M))
			End If
		Next N
		Return S
	End Function

	''' <summary>
	''' Fills VarNums(1..FoundNumToks) with column numbers taken from a list of numbers, names and
	''' ranges. VarNums may be longer than the count, because it grows in steps of 100.
	''' </summary>
	Public Sub ParseIndexList(ByRef Line As Integer, ByRef Varlist As String, ByVal MaxNV As Integer, ByRef FoundNumToks As Integer, ByRef VarNums() As Integer, Optional ByVal ReturnOnError As Boolean = False, Optional ByRef ErrorMessages As String = "")
		Dim I As Integer
		Dim NumNams As Integer
		Dim StL As Integer
		Dim Np As Integer
		Dim Temp As String
		Dim J As Integer
		Dim StartP As Integer
		Dim EndpP As Integer
		Dim ToksS() As String
		Dim ToksV() As String
		Dim Var1 As String
		Dim Varn As String
		Dim EndS As String

		Temp = Trim(Varlist)
		' Blank input gives 0 found. It still raises at the end when Line is nonzero and
		' ReturnOnError is False.
		If ButtonMetrics.IsBlank(Temp) Then
			FoundNumToks = 0
		Else
			Temp = ValueFormatter.ReplaceText(Temp, StringTable.GetString(37148), DataTypes.InteractionSymbol)
			Temp = ValueFormatter.ReplaceText(Temp, StringTable.GetString(76846), DataTypes.InteractionSymbol)
			If Len(Temp) < 1 Then
				FoundNumToks = 0
			Else
				ReDim ToksS(1)
				ReDim ToksV(1)
				'Minimum Dimensions
				NumNams = 100
				ReDim VarNums(NumNams)
				ValueFormatter.TrimText(Temp, StringTable.GetString(327846))
				ValueFormatter.TrimText(Temp, StringTable.GetString(339021))
				If InStr(Temp, DataTypes.InteractionSymbol) > 0 Then
					StL = StringSplitter.SplitBy(Temp, DataTypes.InteractionSymbol, ToksS)
				Else
					StL = StringSplitter.SplitWords(Temp, ToksS)
				End If
				FoundNumToks = 0
				For I = 1 To StL
					Temp = Trim(ToksS(I))
					If Len(Temp) > 0 Then
						' Each token is one column or a start and end. Names are normalised and
						' upper-cased before the LevelNames lookup.
						Np = StringSplitter.SplitBy(Temp, StringTable.GetString(525192), ToksV)
						Select Case Np
							Case 1
								If IsNumeric(ToksV(1)) Then
									StartP = CInt(MathHelper.ToDouble(ToksV(1)))
								Else
									StartP = MaxNV
									Var1 = Algorithms.NormalizeExpression(ToksV(1))
									StringSplitter.FindIndex(ReportSettings.LevelNames, StartP, UCase(Var1))
									' A negative index means the name was not found. ErrorMessages
									' names the bad token in quotes.
									If StartP < 0 Then
										ErrorMessages = ValueFormatter.Quote(Var1, False) & StringTable.GetString(1169587)
										' An early return leaves FoundNumToks and VarNums holding
										' whatever was collected before the bad name.
										If ReturnOnError Then Exit Sub
										Err.Description = ErrorMessages
										Err.Raise(33000)
									End If
									StartP = StartP + 1
								End If
								EndpP = StartP
							Case 2
								If IsNumeric(ToksV(1)) Then
									StartP = CInt(MathHelper.ToDouble(ToksV(1)))
								Else
									StartP = MaxNV
									Varn = Algorithms.NormalizeExpression(ToksV(1))
									StringSplitter.FindIndex(ReportSettings.LevelNames, StartP, UCase(Varn))
									If StartP < 0 Then
										ErrorMessages = ValueFormatter.Quote(Varn, False) & StringTable.GetString(1169587)
										If ReturnOnError Then Exit Sub
										Err.Description = ErrorMessages
										Err.Raise(33000)
									End If
									StartP = StartP + 1
								End If
								If IsNumeric(ToksV(2)) Then
									EndpP = CInt(MathHelper.ToDouble(ToksV(2)))
								Else
									EndpP = MaxNV
									EndS = Algorithms.NormalizeExpression(ToksV(2))
									StringSplitter.FindIndex(ReportSettings.LevelNames, EndpP, UCase(EndS))
									If EndpP < 0 Then
										ErrorMessages = ValueFormatter.Quote(EndS, False) & StringTable.GetString(1169587)
										If ReturnOnError Then Exit Sub
										Err.Description = ErrorMessages
										Err.Raise(33000)
									End If
									EndpP = EndpP + 1
								End If
							Case Else
								StartP = 0
								EndpP = 0
						End Select
						' Reversed ends are swapped, so 7 to 4 becomes 4 to 7 and adds 4, 5, 6 and
						' 7. With MaxNV 6 that same range is dropped whole, with no error.
						If StartP > EndpP Then Call MathHelper.SwapInts(StartP, EndpP)
						If 0 < StartP And EndpP <= MaxNV And StartP <= MaxNV And EndpP > 0 Then
							For J = StartP To EndpP
								FoundNumToks = FoundNumToks + 1
								If FoundNumToks > NumNams Then
									NumNams = NumNams + 100
									ReDim Preserve VarNums(NumNams)
								End If
								VarNums(FoundNumToks) = J
							Next J
						End If
					End If
				Next I
				ReDim ToksS(0)
				ReDim ToksV(0)
				Temp = ""
			End If
		End If
		' Line acts as a switch: 0 allows an empty result, any other value makes an empty result
		' an error unless ReturnOnError is set.
		If Not (Line = 0) And FoundNumToks = 0 AndAlso Not ReturnOnError Then
			ErrorMessages = StringTable.GetString(1362154)
			Err.Description = ErrorMessages
			Err.Raise(33000)
		End If
	End Sub

	''' <summary>
	''' Reads a count and an offset around Marker, each checked against MinV..MaxV. The text forms
	''' are: the marker alone; a number followed by the marker; the marker followed by count and
	''' offset; or a start, then the marker, then count and offset.
	''' </summary>
	Public Sub ParseBoundedPair(ByRef Text As String, ByRef Marker As String, ByRef MinV As Integer, ByRef MaxV As Integer, ByRef StartV As Integer, ByRef Count As Integer, ByRef Offset As Integer)
		Dim Parts() As String
		Dim Pos As Integer
		Dim Mode As Integer
		Dim L As Integer
		Dim NumToks As Integer
		Dim SingleV As Double
		Dim LeftV As Double
		Dim Rest As String
		Dim FirstV As Double
		Dim SecondV As Double

		Pos = InStr(Text, Marker)
		StartV = 0
		Count = 0
		' With no marker, StartV and Count are 0 and Offset keeps the caller's value.
		If Pos = 0 Then Exit Sub
		L = Len(Text)
		' A one-character text can only be the marker itself, since it was found, and means start
		' 1 with count 1.
		If L = 1 Then
			StartV = 1
			Count = 1
			Offset = 0
			Exit Sub
		End If
		' CInt rounds here, so 3.7 before the marker gives StartV 4, while the Int branches below
		' truncate 3.7 to 3.
		If Right(Text, 1) = Marker Then
			SingleV = MathHelper.ToDouble(Left(Text, L - 1))
			If MinV <= SingleV And SingleV <= MaxV Then
				StartV = CInt(SingleV)
				Count = 1
				Offset = 0
				Exit Sub
			End If
			StartV = 0
			Count = 0
			Offset = 0
			Exit Sub
		End If
		' Mode 1 (marker first) starts at 1. Mode 2 reads its start from the text before the
		' marker.
		If Left(Text, 1) = Marker Then
			Rest = Right(Text, L - 1)
			Mode = 1
		Else
			Rest = Right(Text, L - Pos)
			Mode = 2
		End If
		' The rest splits into a count and an optional offset. Any other number of parts makes
		' both 0.
		NumToks = StringSplitter.SplitBy(Rest, StringTable.GetString(198807), Parts)
		Select Case NumToks
			Case 1
				FirstV = MathHelper.ToDouble(Parts(1))
				SecondV = 0
			Case 2
				FirstV = MathHelper.ToDouble(Parts(1))
				SecondV = MathHelper.ToDouble(Parts(2))
			Case Else
				FirstV = 0
				SecondV = 0
		End Select
		' An out-of-range count or offset becomes 0 rather than being clamped.
		If MinV <= FirstV And FirstV <= MaxV Then
			Count = CInt(Int(FirstV))
		Else
			Count = 0
		End If
		If MinV <= SecondV And SecondV <= MaxV Then
			Offset = CInt(Int(SecondV))
		Else
			Offset = 0
		End If
		' The offset must stay below the count. With count 4 and offset 6, the offset becomes 3.
		' With count 0, the offset becomes -1 and then 0.
		If Count < Offset + 1 Then Offset = Count - 1
		If Offset < 0 Then Offset = 0
		Select Case Mode
			Case 1
				StartV = 1
				If Count = 0 Then StartV = 0
			Case Else
				' In mode 2 a start that is out of range or 0, or a count of 0, clears all three
				' outputs.
				LeftV = MathHelper.ToDouble(Left(Text, Pos - 1))
				If MinV <= LeftV And LeftV <= MaxV Then
					StartV = CInt(Int(LeftV))
				Else
					StartV = 0
				End If
				If StartV = 0 Or Count = 0 Then
					StartV = 0
					Count = 0
					Offset = 0
				End If
		End Select
	End Sub

	''' <summary>
	''' Returns 1 when every token in 1..NumToks is numeric and 0 at the first one that is not.
	''' NumToks 0 gives 1.
	''' </summary>
	Public Function AllNumeric(ByRef NumToks As Integer, ByRef ToksS() As String) As Integer
		Dim Result As Integer
		Dim I As Integer

		Result = 1
		For I = 1 To NumToks
			If Not IsNumeric(ToksS(I)) Then
				Result = 0
				Exit For
			End If
		Next I
		Return Result
	End Function

	''' <summary>
	''' The Static flag lives for the whole process. Only the first call ever sizes an array; later
	''' calls do nothing, even for a different Table or Size.
	''' </summary>
	Public Sub EnsureTableAllocated(ByRef Size As Short, ByRef Table() As ReportTypes.ArraySlot)
		Static Allocated As Short

		If Allocated = 0 Then
			Allocated = 1
			ReDim Table(Size)
		End If
	End Sub

	''' <summary>
	''' Fills Breaks(1..NumBreaks) in one of two ways. A delimited count spreads equal steps over
	''' Span. Any other text is read as an explicit list of numbers.
	''' </summary>
	Public Sub ParseRangeSpec(ByRef Spec As String, ByRef Span As Double, ByRef NumBreaks As Integer, ByRef Breaks() As Double)
		Dim I As Integer
		Dim StepV As Double
		Dim N As Double
		Dim Temp As String

		Temp = Trim(Spec)
		If Left(Temp, 1) = StringTable.GetString(37189) And Right(Temp, 1) = StringTable.GetString(36888) Then
			ValueFormatter.TrimText(Temp, StringTable.GetString(37189))
			ValueFormatter.TrimText(Temp, StringTable.GetString(36888))
			N = MathHelper.ToDouble(Temp)
			' Counts above 1000 or at most 3 fall back to 20. A count of 3.5 passes the check and
			' Int gives 3 breaks.
			If N > 1000 Or N <= 3 Then N = 20
			NumBreaks = CInt(Int(N))
			' The breaks are StepV, 2·StepV and so on. Because RoundNice may change the step, the
			' last break need not equal Span.
			StepV = MathHelper.RoundNice(Span / Int(N))
			ReDim Breaks(NumBreaks)
			N = 0
			For I = 1 To NumBreaks
				N = N + StepV
				Breaks(I) = N
			Next I
		Else
			' The original Spec, not the trimmed copy, is passed, with bounds near the full Double
			' range.
			NumBreaks = StringSplitter.ParseNumberList(0, Spec, Breaks, -1.7E+308, 1.7E+308)
		End If
	End Sub

	''' <summary>
	''' Reads low-high bands into MinVal/MaxVal(1..NumToks) and returns the token count, which
	''' includes tokens that were skipped. A band that overlaps the previous one raises error 32004.
	''' </summary>
	Public Function ParseBandLimits(ByRef VarList As String, ByRef MinVal() As Integer, ByRef MaxVal() As Integer, ByRef OpenMark As String, ByRef CloseMark As String) As Integer
		Dim I As Integer
		Dim NumToks As Integer
		Dim Np As Integer
		Dim Temp As String
		Dim MinV As Double
		Dim MaxV As Double
		Dim ToksS() As String
		Dim ToksV() As String

		Temp = UCase(VarList)
		ValueFormatter.TrimText(Temp, StringTable.GetString(50054))
		Temp = ValueFormatter.StripMarkers(Temp, OpenMark, CloseMark)
		Temp = Replace(Temp, StringTable.GetString(37148), DataTypes.InteractionSymbol)
		Temp = Replace(Temp, StringTable.GetString(76846), DataTypes.InteractionSymbol)
		If Len(Temp) < 1 Then
			NumToks = 0
		Else
			ReDim ToksS(1)
			ReDim ToksV(1)
			NumToks = StringSplitter.SplitBy(Temp, DataTypes.InteractionSymbol, ToksS)
			ReDim MinVal(NumToks)
			ReDim MaxVal(NumToks)
			For I = 1 To NumToks
				Temp = Trim(ToksS(I))
				If Len(Temp) > 0 Then
					Np = StringSplitter.SplitBy(Temp, StringTable.GetString(525192), ToksV)
					Select Case Np
						Case 2
							If IsNumeric(ToksV(1)) Then
								MinV = MathHelper.ToDouble(ToksV(1))
							Else
								MinV = -1.7E+308
							End If
							If IsNumeric(ToksV(2)) Then
								MaxV = MathHelper.ToDouble(ToksV(2))
							Else
								MaxV = -1.7E+308
							End If
						Case Else
							' A token without two parts, or a non-numeric end, gets a large
							' negative value, which the clamp below turns into 0.
							MinV = -1.7E+308
							MaxV = -1.7E+308
					End Select
					' Negatives and values above 200000 become 0. Any band with a 0 end is then
					' skipped, leaving its entries at 0.
					If MinV < 0 Then MinV = 0
					If MaxV < 0 Then MaxV = 0
					If MinV > 200000 Then MinV = 0
					If MaxV > 200000 Then MaxV = 0
					If MinV > MaxV Then MathHelper.SwapElements(MinV, MaxV)
					' The overlap test looks at the previous entry. Bands 1-10 then 10-20 raise
					' (10 >= 10), while 1-10 then 11-20 pass. A skipped previous band holds 0, so
					' it never triggers the check.
					If MinV > 0 And MaxV > 0 Then
						MinVal(I) = CInt(MinV)
						MaxVal(I) = CInt(MaxV)
						If I > 1 AndAlso MaxVal(I - 1) >= MinVal(I) Then
							Error 32004
						End If
					End If
				End If
			Next I
			ReDim ToksS(0)
			ReDim ToksV(0)
			Temp = ""
		End If
		ParseBandLimits = NumToks
	End Function

	''' <summary>
	''' Reads bands into MinVal/MaxVal(1..NumRanges). A band can be a single value or a low-high
	''' pair with one end open. Negative numbers count by their absolute value.
	''' </summary>
	Public Sub ParseBandRanges(ByRef Line As Integer, ByRef VarList As String, ByRef NumRanges As Integer, ByRef MinVal() As Integer, ByRef MaxVal() As Integer, Optional ByVal ReturnOnError As Boolean = False, Optional ByRef ErrorMessages As String = "")
		Dim Np As Integer
		Dim Temp As String
		Dim MinV As Integer
		Dim MaxV As Integer
		Dim ToksS() As String
		Dim ToksV() As String
		Dim I As Integer

		Temp = UCase(VarList)
		ValueFormatter.TrimText(Temp, StringTable.GetString(50054))
		Temp = Replace(Temp, StringTable.GetString(37148), DataTypes.InteractionSymbol)
		Temp = Replace(Temp, StringTable.GetString(76846), DataTypes.InteractionSymbol)
		If Len(Temp) < 1 Then
			NumRanges = 0
		Else
			ReDim ToksS(1)
			ReDim ToksV(1)
			NumRanges = StringSplitter.SplitBy(Temp, DataTypes.InteractionSymbol, ToksS)
			ReDim MinVal(NumRanges)
			ReDim MaxVal(NumRanges)
			For I = 1 To NumRanges
				Temp = Trim(ToksS(I))
				If Len(Temp) > 0 Then
					Np = StringSplitter.SplitBy(Temp, StringTable.GetString(525192), ToksV)
					Select Case Np
						' A single value gives a one-value band, so 5 gives 5..5.
						Case 1
							If IsNumeric(ToksV(1)) Then
								MinV = CInt(Math.Abs(MathHelper.ToDouble(ToksV(1))))
							Else
								ErrorMessages = ValueFormatter.Quote(ToksV(1), False) & StringTable.GetString(1362251)
								If ReturnOnError Then Exit Sub
								Err.Description = ErrorMessages
								Err.Raise(33000)
							End If
							MaxV = MinV
						Case 2
							If IsNumeric(ToksV(1)) Then
								MinV = CInt(Math.Abs(MathHelper.ToDouble(ToksV(1))))
							ElseIf IsNumeric(ToksV(2)) Then
								MinV = 1
							Else
								ErrorMessages = ValueFormatter.Quote(Temp, False) & StringTable.GetString(1362292)
								If ReturnOnError Then Exit Sub
								Err.Description = ErrorMessages
								Err.Raise(33000)
							End If
							If IsNumeric(ToksV(2)) Then
								MaxV = CInt(Math.Abs(MathHelper.ToDouble(ToksV(2))))
							Else
								' A missing end leaves the band open up to Integer.MaxValue.
								MaxV = Integer.MaxValue
							End If
							If MinV > MaxV Then MathHelper.SwapElements(MinV, MaxV)
						Case Else
							MinV = 0
							MaxV = 0
					End Select
					' Bands with a 0 end are skipped and keep 0 in both arrays.
					If MinV > 0 And MaxV > 0 Then
						MinVal(I) = MinV
						MaxVal(I) = MaxV
					End If
				End If
			Next I
			ReDim ToksS(0)
			ReDim ToksV(0)
			Temp = ""
		End If
		' NumRanges counts tokens, so this fires only for empty input, and only when Line is
		' nonzero and ReturnOnError is False.
		If Not (Line = 0) And NumRanges = 0 AndAlso Not ReturnOnError Then
			ErrorMessages = StringTable.GetString(1362353)
			Err.Description = ErrorMessages
			Err.Raise(33000)
		End If
	End Sub

	''' <summary>
	''' Splits VarList at any single character of Sep1 that lies outside double quotes, then trims
	''' each token into VarNoP(1..NumToks). The quotes stay in the tokens. For example, a,"b,c",d
	''' split on a comma gives a, "b,c" and d.
	''' </summary>
	Public Function SplitOutsideQuotes(ByVal VarList As String, ByVal Sep1 As String, ByRef VarNoP() As String) As Integer
		Dim Ch As Integer
		Dim J As Integer
		Dim X As Integer
		Dim NumToks As Integer
		Dim LL As Integer

		' There can be at most one token more than there are characters, so Len + 5 slots are
		' enough before the final trim.
		Dim Length As Integer = Len(VarList) + 5
		ReDim VarNoP(Length)
		J = 1
		NumToks = 1
		X = 0
		For I As Integer = 1 To Len(VarList)
			Ch = Asc(Mid(VarList, I, 1))
			Select Case Ch
				' Each double quote toggles the in-quotes state; an unpaired quote keeps the rest
				' of the text in one token.
				Case 34
					If X = 0 Then X = 1 Else X = 0
				Case Else
					If X = 0 Then
						' Each separator ends a token, even right after another one, so adjacent
						' separators give empty tokens. Empty input returns 1 with one empty
						' token.
						If InStr(Sep1, Mid(VarList, I, 1)) <> 0 Then
							LL = I - J
							If LL > 0 Then VarNoP(NumToks) = Mid(VarList, J, LL) Else VarNoP(NumToks) = ""
							NumToks += 1
							J = I + 1
						End If
					End If
			End Select
		Next
		' The text after the last separator always becomes the final token.
		VarNoP(NumToks) = Mid(VarList, J)
		ReDim Preserve VarNoP(NumToks)
		For I As Integer = 1 To NumToks
			VarNoP(I) = Trim(VarNoP(I))
		Next

		Return NumToks
	End Function

	''' <summary>
	''' Fills a distribution title from ItemToAdd, or from Where when ItemToAdd is blank. The full
	''' text goes into Label and the first two words into Word1 and Word2.
	''' </summary>
	Public Sub ApplyDistTitle(ByRef ItemToAdd As String, ByRef ItemString As ChartTypes.DistTitleType, ByRef Where As String)
		Dim Temp As String
		Dim ToksS(2) As String

		Temp = Trim(ItemToAdd)
		If Len(Temp) = 0 Then Temp = Where
		ItemString.N = StringSplitter.SplitWords(Temp, ToksS)
		Select Case ItemString.N
			' No words still reports N as 1, with every field blank.
			Case 0
				ItemString.N = 1
				ItemString.Label = ""
				ItemString.Word1 = ""
				ItemString.Word2 = ""
			' A single word fills Label and Word2 only, and Word1 keeps its old value.
			Case 1
				ItemString.Label = Temp
				ItemString.Word2 = Temp
			Case Else
				ItemString.Label = Temp
				ItemString.Word1 = ToksS(1)
				ItemString.Word2 = ToksS(2)
		End Select
	End Sub

	''' <summary>
	''' Produces break points from a low and a high label. Equal labels, compared trimmed and
	''' without regard to case, give no breaks and leave OutBreaks as it was. Otherwise LowLabel is
	''' read either as a series spec or as a list of numbers.
	''' </summary>
	Public Sub ParseDistributionSpec(ByVal LowLabel As String, ByVal HiLabel As String, ByVal LowV As Double, ByVal HiV As Double, ByRef NumBreaks As Integer, ByRef OutBreaks() As Double, ByRef ErrorMsg As String)
		Dim Temp As String

		ErrorMsg = ""
		Temp = Trim(UCase(LowLabel))
		If Temp = Trim(UCase(HiLabel)) Then
			NumBreaks = 0
		ElseIf InStr(Temp, StringTable.GetString(558023)) > 0 Then
			If InStr(Temp, StringTable.GetString(558018)) = 0 Then
				Temp = Temp & StringTable.GetString(559940)
			End If
			NumBreaks = SeriesBuilder.ParseSeries(Temp, HiV, LowV, OutBreaks, -1, 2, ErrorMsg)
		Else
			' The list is read with LowV and HiV as bounds. An empty result sets ErrorMsg.
			NumBreaks = StringSplitter.ParseNumberList(0, Temp, OutBreaks, LowV, HiV)
			If NumBreaks = 0 Then ErrorMsg = StringTable.GetString(559951)
		End If
	End Sub

	''' <summary>
	''' Returns the text after the first six characters, so "ABCDEFGH" gives "GH". Text of six or
	''' fewer characters is returned whole.
	''' </summary>
	Public Function LastSixChars(ByRef VarNm As String) As String
		Dim L As Integer

		L = Len(VarNm)
		If L <= 6 Then
			LastSixChars = VarNm
		Else
			LastSixChars = Right(VarNm, L - 6)
		End If
	End Function

	''' <summary>
	''' Joins Choices entries named by the indices in RangeStart(1..NumNums) into one label,
	''' collapsing runs of consecutive indices.
	''' </summary>
	Public Function BuildRangeLabel(ByRef NumNums As Integer, ByRef RangeStart() As Integer, ByRef Choices() As String) As String
		Dim Temp As String
		Dim FoundArray() As Integer
		Dim RangeArray() As Integer
		Dim I As Integer
		Dim J As Integer
		Dim Ts As String

		Temp = ""
		If NumNums <= 0 Then BuildRangeLabel = "" : Exit Function
		' One index gives that choice alone. Two indices are always joined with the range string,
		' even when they are not consecutive.
		Select Case NumNums
			Case 1
				BuildRangeLabel = Choices(RangeStart(1))
				Exit Function
			Case 2
				BuildRangeLabel = Choices(RangeStart(1)) & StringTable.GetString(341362) & Choices(RangeStart(2))
				Exit Function
		End Select
		ReDim FoundArray(NumNums)
		' An interior index whose neighbours differ by exactly 2 sits inside a run of consecutive
		' values and is marked 0. For example, 1,2,3,5 gives 1,0,3,5.
		For I = 2 To (NumNums - 1)
			If (RangeStart(I + 1) - RangeStart(I - 1)) = 2 Then
				FoundArray(I) = 0
			Else
				FoundArray(I) = RangeStart(I)
			End If
		Next
		FoundArray(1) = RangeStart(1)
		FoundArray(NumNums) = RangeStart(NumNums)
		ReDim RangeArray(NumNums)
		RangeArray(0) = 1
		RangeArray(1) = FoundArray(1)
		J = 1
		' Runs of zeros collapse into one 0, so each run keeps only its two ends with a single gap
		' marker between them.
		For I = 2 To (NumNums - 1)
			If (FoundArray(I) = 0) Then
				If (RangeArray(J) <> 0) Then
					J += 1
					RangeArray(J) = FoundArray(I)
				End If
			Else
				J += 1
				RangeArray(J) = FoundArray(I)
			End If
		Next I
		J += 1
		RangeArray(J) = FoundArray(NumNums)
		Temp = ""
		' A 0 becomes the range string, removing any InteractionSymbol just before it. Other
		' entries are added with InteractionSymbol in front, unless they are first or follow the
		' range string. So 1,2,3,5 writes choice 1, the range string, choice 3, then choice 5.
		For I = 1 To J
			If (RangeArray(I) = 0) Then
				If (Right(Temp, 1) = DataTypes.InteractionSymbol) Then
					Temp = Left(Temp, Len(Temp) - 1)
				End If
				Temp = Temp & StringTable.GetString(341362)
			ElseIf (I = 1 Or Right(Temp, 1) = StringTable.GetString(341362)) Then
				Temp = Temp & Choices(RangeArray(I))
			Else
				Temp = Temp & DataTypes.InteractionSymbol & Choices(RangeArray(I))
			End If
		Next I
		Ts = Temp
		BuildRangeLabel = Ts
	End Function

	''' <summary>
	''' Keeps the text after the first occurrence of a marker and drops one trailing character if it
	''' matches a second string. Text without the marker is returned unchanged.
	''' </summary>
	Public Function TrimToMarkerTail(ByRef S As String) As String
		Dim Temp As String
		Dim TargetL As Integer
		Dim J As Integer
		Dim Ts As String

		Temp = S
		J = InStr(Temp, StringTable.GetString(464630))
		If J > 0 Then
			TargetL = Len(Temp)
			' This drops J characters, up to and including the marker's first character. A marker
			' at the very end leaves the text as it is.
			If TargetL > J Then Temp = Right(Temp, TargetL - J)
			' A result of a single character is never cut to empty.
			If Right(Temp, 1) = StringTable.GetString(327220) Then
				TargetL = Len(Temp)
				If TargetL > 1 Then Temp = Left(Temp, TargetL - 1)
			End If
		End If
		Ts = Temp
		Temp = ""
		TrimToMarkerTail = Ts
	End Function

	''' <summary>
	''' Returns the text between the first InName and the first OutName. For example, "a[bc]d" with
	''' "[" and "]" gives Shift 2, CloseLoc 5 and a start of 3, so the result is "bc".
	''' </summary>
	Public Function ExtractBetween(ByVal InS As String, ByVal InName As String, ByVal OutName As String) As String
		Dim Shift As Integer
		Dim CloseLoc As Integer

		Shift = InStr(InS, InName)
		CloseLoc = InStr(InS, OutName)
		ExtractBetween = ""
		If Shift <= 0 Then Exit Function
		' OutName is searched from the start, so an OutName that appears before InName gives "",
		' even if another one appears later.
		If CloseLoc <= Shift Then Exit Function
		Dim LenName As Integer
		LenName = Shift + Len(InName)
		Dim TotalLen As Integer
		TotalLen = CloseLoc - LenName
		If TotalLen > 0 Then
			ExtractBetween = Mid(InS, LenName, TotalLen)
		Else
			ExtractBetween = ""
		End If

	End Function

	''' <summary>
	''' Splits InString at InteractionSymbol but keeps symbols inside marked spans. The parts go to
	''' ParsedArray and their count to InStringLen.
	''' </summary>
	Public Sub SplitBracketAware(ByVal InString As String, ByRef InStringLen As Integer, ByRef ParsedArray() As String)
		Dim NextChar As String
		Dim Flag1 As Boolean
		Dim T As Integer
		Dim Count As Integer
		Dim nextcharisslash As Boolean

		Dim NewLine As String
		NewLine = ""
		T = InString.Length
		For I As Integer = 1 To T
			NextChar = Mid(InString, I, 1)
			' The first marker opens a span with depth 1. Further markers add depth until any
			' other character has been seen inside. From then on, for the rest of the string, a
			' marker removes one level, and depth 0 closes the span.
			If NextChar = StringTable.GetString(428182) Then
				If Flag1 Then
					If Not nextcharisslash Then
						Count = Count + 1
					Else
						Count = Count - 1
					End If
					If Count = 0 Then Flag1 = False
				Else
					Flag1 = True
					Count = 1
				End If
				NewLine += StringTable.GetString(428182)
			ElseIf NextChar = DataTypes.InteractionSymbol Then
				If Flag1 Then
					NewLine += NextChar
				Else
					NewLine += StringTable.GetString(339479)
				End If
			Else
				If Flag1 Then
					nextcharisslash = True
					NewLine += NextChar
				Else
					NewLine += NextChar
				End If
			End If

		Next
		' Splitting on the placeholder means symbols inside spans stay part of their token.
		InStringLen = StringSplitter.SplitBy(NewLine, StringTable.GetString(339479), ParsedArray)

	End Sub

End Module
End Namespace
