' Converts between the filter text stored in the chart's column info and the FilterType structure,
' which holds conditions numbered from 1 to NumConditions. ParseFilter turns one filter string
' into conditions, using ParseCondition to split single terms. It falls back to one advanced
' condition when the text cannot be split that way. ApplyFilterToVariable merges one variable's
' saved text, or the advanced filter text, into an existing FilterType, and BuildFilterStrings
' writes a FilterType back out as text. FilterState.WindowActivating is shared between them:
' BuildFilterStrings sets it while writing, and ApplyFilterToVariable makes no edits while it is
' set.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Reporting.ImportModels
Namespace Reporting
Partial Module FilterEngine
	
	' This subroutine edits the filter by turning on a condition
	Public Sub ApplyFilterToVariable(ByVal ConditionNumber As Integer, ByRef FilterIn As FilterType, ByVal SaveAdvanced As Boolean)
		
		Dim Counter, Counter2 As Integer
		Dim ACondition As FilterType
		Dim NumConditions As Integer
		Dim VarInfo As VarInfoType
		Dim i, j, k As Integer
		Dim List() As String
		
		VarInfo = New VarInfoType
		
		' Make sure the window is not activating the filter
		If AppContext.ActiveDocument.GetCurrent().FilterState.WindowActivating = False Then
			' ACondition starts with the caller's combine type, so the clone that replaces
			' FilterIn in the advanced branch keeps that setting.
			ACondition.ConditionCombineType = FilterIn.ConditionCombineType
			
			AppContext.ActiveDocument.GetCurrent().FilterState.FilterChanged = True
			
			If SaveAdvanced = False Then
				' Loads the variable's temporarily saved filter text for this column and parses it
				' into ACondition, tagged with the variable's name.
				CellWriter.GetVarInfo(ChartColumnCodes.SaveTempFilter, ConditionNumber, VarInfo)
				
				
				ParseFilterExpression(VarInfo.Filter, VarInfo.Name, ACondition)
				
				NumConditions = FilterIn.NumConditions
				' The k-th existing condition on this variable (names compared case-insensitively)
				' is overwritten by the k-th parsed condition. Matches beyond the parsed count are
				' removed. For example, three existing conditions on X and one parsed condition
				' leave X with one updated condition.
				For j = 1 To NumConditions
					Counter = Counter + 1
					If VB.UCase(FilterIn.Conditions(Counter).VarName) = VB.UCase(VarInfo.Name) Then
						Counter2 = Counter2 + 1
						If Counter2 <= ACondition.NumConditions Then
							If ACondition.Conditions(Counter2).ConditionType = ConditionKind.List Then
								FilterIn.Conditions(Counter).ConditionType = ConditionKind.List
								FilterIn.Conditions(Counter).ListLogic = ACondition.Conditions(Counter2).ListLogic
								FilterIn.Conditions(Counter).ListValues = ACondition.Conditions(Counter2).ListValues
							Else
								FilterIn.Conditions(Counter).ConditionType = ConditionKind.Range
								FilterIn.Conditions(Counter).RangeLogic1 = ACondition.Conditions(Counter2).RangeLogic1
								FilterIn.Conditions(Counter).RangeLogic2 = ACondition.Conditions(Counter2).RangeLogic2
								FilterIn.Conditions(Counter).RangeValue1 = ACondition.Conditions(Counter2).RangeValue1
								FilterIn.Conditions(Counter).RangeValue2 = ACondition.Conditions(Counter2).RangeValue2
								FilterIn.Conditions(Counter).RangeCombineType = ACondition.Conditions(Counter2).RangeCombineType
							End If
							FilterIn.Conditions(Counter).ConditionString = ACondition.Conditions(Counter2).ConditionString
						Else
							' Removes the surplus condition by shifting each later condition one
							' slot left as a clone, then shrinking the count and the array.
							For k = Counter To FilterIn.NumConditions - 1
								FilterIn.Conditions(k) = CType(FilterIn.Conditions(k + 1).Clone, FilterConditionType)
							Next k
							FilterIn.NumConditions = FilterIn.NumConditions - 1
							' Steps back so the next pass examines the condition that just moved
							' into this slot. Each original condition is therefore visited exactly
							' once.
							Counter = Counter - 1
							
							ReDim Preserve FilterIn.Conditions(FilterIn.NumConditions)
						End If
					End If
					
				Next j
				' Parsed conditions with no existing slot are appended. AddCondition grows the
				' array, and the new slot is then replaced by a clone of the parsed condition.
				If Counter2 < ACondition.NumConditions Then
					
					For i = Counter2 + 1 To ACondition.NumConditions
						
						AddCondition(FilterIn, ConditionKind.List, "")
						FilterIn.Conditions(FilterIn.NumConditions) = CType(ACondition.Conditions(i).Clone, FilterConditionType)
					Next i
				End If
			Else
				' Advanced branch: the stored advanced text is split on TermSeparator into List
				' from index 1, and Counter2 receives the number of terms.
				ReDim List(0)
				CellWriter.GetVarInfo(ChartColumnCodes.AdvancedFilter, 1, VarInfo)
				Counter2 = StringSplitter.LoadList(VB.Trim(VarInfo.AdvancedFilter), DataTypes.TermSeparator, List)
				
				If Counter2 >= 1 Then
					' Copies every non-advanced condition into ACondition and then replaces
					' FilterIn with it, which drops all old advanced conditions. Each non-empty
					' term is then appended as a new advanced condition. If no terms are found,
					' FilterIn is left unchanged.
					For Counter = 1 To FilterIn.NumConditions
						
						If FilterIn.Conditions(Counter).ConditionType <> ConditionKind.Advanced Then
							AddCondition(ACondition, ConditionKind.List, "")
							ACondition.Conditions(ACondition.NumConditions) = CType(FilterIn.Conditions(Counter).Clone, FilterConditionType)
						End If
					Next Counter
					FilterIn = CType(ACondition.Clone, FilterType)
					For Counter = 1 To Counter2
						If List(Counter) <> "" Then
							AddCondition(FilterIn, ConditionKind.Advanced, "")
							FilterIn.Conditions(FilterIn.NumConditions).AdvancedString = List(Counter)
							
							FilterIn.Conditions(FilterIn.NumConditions).ConditionString = ConditionToString(FilterIn.Conditions(FilterIn.NumConditions), ConditionFormat.Standard)
							
							' An advanced condition counts as complete only when ConditionToString
							' produces text for it.
							If FilterIn.Conditions(FilterIn.NumConditions).ConditionString = "" Then
								FilterIn.Conditions(FilterIn.NumConditions).ConditionComplete = False
							Else
								FilterIn.Conditions(FilterIn.NumConditions).ConditionComplete = True
							End If
						End If
					Next Counter
				End If
			End If
			' The statement is rebuilt after either branch has edited FilterIn.
			BuildStatement(FilterIn)
		Else
			' While the window is activating, the filter is left alone and only the status is
			' refreshed.
			AppContext.ActiveDocument.GetCurrent().DisplayStatus()
		End If
	End Sub
	
	' This procedure turns on all formulas and variables for non-advanced filters being applied to
	'   a non-advanced filter
	Public Sub BuildFilterStrings(ByVal ACondition As FilterType)
		
		Dim junk As Integer
		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim VarInfo As VarInfoType
		Dim List() As String
		Dim found As Boolean
		
		' Keeps ApplyFilterToVariable from editing filters while this routine rewrites the stored
		' text; the flag is cleared at the end.
		AppContext.ActiveDocument.GetCurrent().FilterState.WindowActivating = True
		
		VarInfo = New VarInfoType
		
		' Clears every column's filter text and the advanced text first, so variables absent from
		' ACondition end up with no filter.
		For i = 1 To ReportSettings.SheetColumnCount
			
			CellWriter.GetVarInfo(ChartColumnCodes.Filter, i, VarInfo)
			If VarInfo.Filter <> "" Then
				VarInfo.Filter = ""
				
				CellWriter.PutVarInfo(ChartColumnCodes.Filter, i, VarInfo)
			End If
		Next i
		
		CellWriter.GetVarInfo(ChartColumnCodes.AdvancedFilter, 1, VarInfo)
		If VarInfo.AdvancedFilter <> "" Then
			VarInfo.AdvancedFilter = ""
			CellWriter.PutVarInfo(ChartColumnCodes.AdvancedFilter, 1, VarInfo)
		End If
		
		' Builds List(1..k), the distinct variable names of complete non-advanced conditions in
		' first-seen order. The duplicate check here is case-sensitive.
		ReDim List(ACondition.NumConditions)
		
		For i = 1 To ACondition.NumConditions
			If ACondition.Conditions(i).ConditionType <> ConditionKind.Advanced Then
				'   Make sure condition is complete
				If ACondition.Conditions(i).ConditionComplete = True Then
					found = False
					For j = 1 To k
						If ACondition.Conditions(i).VarName = List(j) Then
							found = True
							Exit For
						End If
					Next j
					If found = False Then
						k = k + 1
						List(k) = ACondition.Conditions(i).VarName
					End If
				End If
			End If
		Next i
		
		ReDim Preserve List(k)
		
		' Each name is uppercased and matched against ReportSettings.VariableNames to find its
		' column, held in junk.
		For i = 1 To k
			VarInfo.Filter = ""
			List(i) = VB.UCase(List(i))
			For j = 1 To ReportSettings.SheetColumnCount
				If List(i) = ReportSettings.VariableNames(j) Then
					junk = j
					Exit For
				End If
			Next j
			' Joins that variable's complete conditions, written without the variable name, with
			' TermSeparator. For example, two conditions give "c1" + sep + "c2" + sep, and the
			' trailing separator is then trimmed.
			For j = 1 To ACondition.NumConditions
				If ACondition.Conditions(j).ConditionType <> ConditionKind.Advanced Then
					If ACondition.Conditions(j).ConditionComplete = True Then
						If List(i) = VB.UCase(ACondition.Conditions(j).VarName) Then
							VarInfo.Filter = VarInfo.Filter & ConditionToString(ACondition.Conditions(j), ConditionFormat.NoVarName) & DataTypes.TermSeparator
						End If
					End If
				End If
			Next j
			If VB.Right(VarInfo.Filter, 1) = DataTypes.TermSeparator Then
				VarInfo.Filter = VB.Left(VarInfo.Filter, Len(VarInfo.Filter) - 1)
			End If
			CellWriter.PutVarInfo(ChartColumnCodes.Filter, junk, VarInfo)
		Next i
		
		' load all formulas from advanced conditions into the formula section
		For i = 1 To ACondition.NumConditions
			If ACondition.Conditions(i).ConditionType = ConditionKind.Advanced Then
				If ACondition.Conditions(i).ConditionComplete = True Then
					' VarInfo.AdvancedFilter is empty at this point, because it was cleared or
					' already empty when read above, so only current advanced conditions are
					' collected.
					VarInfo.AdvancedFilter = VarInfo.AdvancedFilter & ConditionToString(ACondition.Conditions(i), ConditionFormat.NoVarName) & DataTypes.TermSeparator
					
				End If
			End If
		Next i
		
		' Advanced text is written only when some advanced condition is complete; otherwise the
		' cleared value written earlier stays.
		If VarInfo.AdvancedFilter <> "" Then
			If VB.Right(VarInfo.AdvancedFilter, 1) = DataTypes.TermSeparator Then
				VarInfo.AdvancedFilter = VB.Left(VarInfo.AdvancedFilter, Len(VarInfo.AdvancedFilter) - 1)
			End If
			CellWriter.PutVarInfo(ChartColumnCodes.AdvancedFilter, 1, VarInfo)
			
			' have to recheck filterisset because it may have been reset because
			'  of some quirk with the custom batches and the advanced filter
			AppContext.ActiveDocument.GetCurrent().SetFilterIsSet(True)
		End If
		' Re-enables ApplyFilterToVariable edits.
		AppContext.ActiveDocument.GetCurrent().FilterState.WindowActivating = False
	End Sub
	
	Public Sub ParseFilter(ByVal InFilter As String, ByRef OutFilter As FilterType)
		
		Dim Pos, Pos2, i As Integer
		Dim Data() As String
		Dim VarNames() As String
		Dim Operators() As LogicOperator
		Dim Values() As String
		
		InFilter = VB.Trim(InFilter)
		Dim AdvFilter As String
		
		Try
			' OutFilter is always reset. Empty input therefore yields an empty filter, and
			' BuildStatement is not called for it.
			OutFilter = New FilterType
			
			' This section reads different conditions if they are separated by "and"
			' This could be very useful in a bunch of procedures
			
			If InFilter <> "" Then
				' Keeps the trimmed original text for the advanced fallback, before the
				' normalizing steps below change InFilter.
				AdvFilter = InFilter
				InFilter = CollapseGroups(InFilter)
				InFilter = ReplaceOperatorWords(InFilter)
				InFilter = VB.Replace(InFilter, StringTable.GetString(249297), StringTable.GetString(37189))
				InFilter = VB.Replace(InFilter, StringTable.GetString(428013), StringTable.GetString(36888))
				InFilter = StripOuterParentheses(InFilter)
				' Two separator texts are located. If both occur, the whole text becomes one
				' advanced condition. If only the first occurs, terms are split on it with
				' Intersect. Otherwise the text is split on the second with Union.
				Pos2 = InStr(InFilter, StringTable.GetString(1344650))
				Pos = InStr(InFilter, StringTable.GetString(525189))
				If Pos2 <> 0 Then
					
					If Pos <> 0 Then
						GoTo LoadAdvanced
					End If
					OutFilter.ConditionCombineType = CombineMode.Intersect
					i = StringSplitter.LoadList(InFilter, StringTable.GetString(1344650), Data)
					
				Else
					OutFilter.ConditionCombineType = CombineMode.Union
					i = StringSplitter.LoadList(InFilter, StringTable.GetString(525189), Data)
				End If
				' When exactly two terms name the same variable (ignoring case), each is wrapped
				' in group delimiters and joined with a joiner that depends on the combine type.
				' They are then parsed together as one term.
				If i = 2 Then
					
					ReDim VarNames(2)
					ReDim Operators(2)
					ReDim Values(2)
					
					For Pos = 1 To 2
						ParseCondition(Data(Pos), VarNames(Pos), Operators(Pos), Values(Pos))
					Next Pos
					If VB.UCase(VarNames(1)) = VB.UCase(VarNames(2)) Then
						
						i = 1
						Data(1) = StringTable.GetString(37189) & Data(1) & StringTable.GetString(36888) & If(OutFilter.ConditionCombineType = CombineMode.Union, StringTable.GetString(433692), StringTable.GetString(337153)) & StringTable.GetString(37189) & Data(2) & StringTable.GetString(36888)
						
						ReDim Preserve Data(1)
					End If
				End If
				' Each term is parsed and added to OutFilter in order.
				For Pos = 1 To i
					
					ParseFilterExpression(Data(Pos), "", OutFilter)
				Next Pos
				BuildStatement(OutFilter)
			End If
		Catch excpt As System.Exception
			' Any exception discards the partial result and loads the original text as an advanced
			' condition.
			GoTo LoadAdvanced
		End Try
		Exit Sub
		
		' Need to load AdvFilter because there was a problem
LoadAdvanced:
		' The fallback holds one advanced condition containing AdvFilter. It is marked complete
		' only if ConditionToString renders it.
		OutFilter = New FilterType
		AddCondition(OutFilter, ConditionKind.Advanced, "")
		OutFilter.Conditions(OutFilter.NumConditions).AdvancedString = AdvFilter
		
		OutFilter.Conditions(OutFilter.NumConditions).ConditionString = ConditionToString(OutFilter.Conditions(OutFilter.NumConditions), ConditionFormat.Standard)
		
		If OutFilter.Conditions(OutFilter.NumConditions).ConditionString = "" Then
			OutFilter.Conditions(OutFilter.NumConditions).ConditionComplete = False
		Else
			OutFilter.Conditions(OutFilter.NumConditions).ConditionComplete = True
		End If
		BuildStatement(OutFilter)
	End Sub
	
	' This splits a single condition into its variable name, operator and value
	Public Sub ParseCondition(ByVal Condition As String, ByRef VarName As String, ByRef LogicOp As LogicOperator, ByRef Value As String)
		
		Dim Parts(0) As String
		Dim Found As String
		Dim Separator As String = StringTable.GetString(565941)
		Dim EqualText, NotEqualText1, NotEqualText2, GreaterText, LessText1, LessText2 As String
		Dim Count As Integer
		Dim GreaterEqualText1 As String = StringTable.GetString(1344653)
		Dim GreaterEqualText2 As String = StringTable.GetString(1344658)
		
		EqualText = StringTable.GetString(1344647)
		NotEqualText1 = StringTable.GetString(1344663)
		NotEqualText2 = StringTable.GetString(1344668)
		GreaterText = StringTable.GetString(339476)
		LessText1 = StringTable.GetString(1344673)
		LessText2 = StringTable.GetString(1344678)
		
		' Blanks are removed and group delimiters are normalized the same way as in ParseFilter,
		' before operators are searched.
		Condition = CellWriter.RemoveBlanks(Condition, "")
		Condition = VB.Replace(Condition, StringTable.GetString(249297), StringTable.GetString(37189))
		Condition = VB.Replace(Condition, StringTable.GetString(428013), StringTable.GetString(36888))
		
		' Operator texts are tested in this fixed order, and the first one found decides LogicOp.
		' With no match, LogicOp is None and the separator itself is used as the split point.
		If InStr(Condition, GreaterEqualText1) <> 0 Then
			LogicOp = LogicOperator.GreaterOrEqual
			Found = GreaterEqualText1
		ElseIf InStr(Condition, GreaterEqualText2) <> 0 Then
			LogicOp = LogicOperator.GreaterOrEqual
			Found = GreaterEqualText2
		ElseIf InStr(Condition, NotEqualText1) <> 0 Then
			LogicOp = LogicOperator.NotEqual2
			Found = NotEqualText1
		ElseIf InStr(Condition, NotEqualText2) <> 0 Then
			LogicOp = LogicOperator.NotEqual2
			Found = NotEqualText2
		ElseIf InStr(Condition, LessText1) <> 0 Then
			LogicOp = LogicOperator.LessThan2
			Found = LessText1
		ElseIf InStr(Condition, LessText2) <> 0 Then
			LogicOp = LogicOperator.LessThan2
			Found = LessText2
		ElseIf InStr(Condition, EqualText) <> 0 Then
			LogicOp = LogicOperator.Equal
			Found = EqualText
		ElseIf InStr(Condition, GreaterText) <> 0 Then
			LogicOp = LogicOperator.GreaterThan2
			Found = GreaterText
		Else
			LogicOp = LogicOperator.None
			Found = Separator
		End If
		
		' The operator text is replaced by the separator, so splitting yields the name and the
		' value. With one part, only Value is set and VarName keeps its incoming value. With no
		' parts, neither is changed, and parts after the second are ignored.
		Condition = VB.Replace(Condition, Found, StringTable.GetString(565941))
		Count = StringSplitter.LoadList(Condition, StringTable.GetString(565941), Parts)
		If Count <> 0 Then
			If Count = 1 Then
				Value = Parts(1)
			Else
				VarName = Parts(1)
				Value = Parts(2)
			End If
		End If
	End Sub
End Module
End Namespace
