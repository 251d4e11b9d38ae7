Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Namespace Reporting
Partial Module FilterEngine

    'Builds a statement string from a name or from a statement with variable numbers

    Public Function FormatStatement(ByVal Name As String, ByVal Statement As String, ByVal Count As Integer, ByVal Indexes() As Integer) As String

        ' Builds a filter statement in one of two ways and returns it after a fixed prefix from
        ' the string table. With an empty Statement, Name is split into parts that are rejoined;
        ' otherwise each numbered marker in Statement is swapped for its column name. Parts is
        ' 1-based, and Parts(0) is never used.
        Dim Result, Temp As String
        Dim Parts() As String
        Dim SeeCharSpecial, InName As Boolean
        Dim NumParts, CharIndex, Letter, I, LenName As Integer
        Dim CurrentChar As String

        If Statement = "" Then
            NumParts = 1
            ReDim Parts(NumParts)
            LenName = Len(Name)
            For CharIndex = 1 To LenName
                SeeCharSpecial = False
                CurrentChar = Mid(Name, CharIndex, 1)
                ' Only the uppercase letters A to Z count as name letters; lowercase letters,
                ' digits and other characters go to the branch below.
                For Letter = Asc("A") To Asc("Z")
                    If CurrentChar = Chr(Letter) Then
                        Parts(NumParts) = Parts(NumParts) & CurrentChar
                        SeeCharSpecial = True
                        InName = True
                        Exit For
                    End If
                Next Letter
                'SPECIAL
                If SeeCharSpecial = False Then
                    ' A character from this set, or any non-letter before a name has begun, closes
                    ' the current part and opens an empty one, and the character itself is added
                    ' to no part. Empty parts are dropped by the join below.
                    If (InStr(StringTable.GetString(1343935), CurrentChar) > 0) Or (InName = False) Then
                        NumParts = NumParts + 1
                        ReDim Preserve Parts(NumParts)
                        InName = False
                    ElseIf CurrentChar = StringTable.GetString(545872) And InName = True Then
                        CharIndex = CharIndex + 1
                        CurrentChar = Mid(Name, CharIndex, 1)
                        Temp = ""
                        While InStr(StringTable.GetString(1032018), CurrentChar) > 0
                            Temp = Temp & CurrentChar
                            CharIndex = CharIndex + 1
                            CurrentChar = Mid(Name, CharIndex, 1)
                            ' InStr with an empty search string returns 1, so without this check
                            ' the loop would not end once Mid ran past the end of Name.
                            If CharIndex > LenName Then
                                Exit While
                            End If
                        End While
                        Parts(NumParts) = Parts(NumParts) & ReportSettings.Columns(CInt(Temp))
                        ' Steps back one so the For loop's increment lands on the first character
                        ' after the run rather than skipping it.
                        CharIndex = CharIndex - 1
                    Else
                        Parts(NumParts) = Parts(NumParts) & CurrentChar
                    End If
                End If
            Next CharIndex

            'Put it back together
            For I = 1 To NumParts
                ' Parts that are empty or equal to this table string are left out; every kept part
                ' is followed by the separator string.
                If Not Parts(I) = "" And Not Parts(I) = StringTable.GetString(473779) Then
                    Result = Result & Parts(I) & StringTable.GetString(191313)
                End If
            Next I
        Else
            ' Each pass rewrites the previous result, starting from Statement on the first pass.
            ' Example: with Indexes(1) = 3, the marker followed by "3" becomes Columns(3)
            ' throughout. With Count 0, Result stays unset, so only the prefix is returned.
            For I = 1 To Count
                Result = Replace(If(I = 1, Statement, Result), StringTable.GetString(545872) & CStr(Indexes(I)), ReportSettings.Columns(Indexes(I)), 1, -1, CompareMethod.Binary)
            Next I
        End If

        Result = Trim(Result)
        ' Trim removes spaces only; this loop also strips any run of a further table character
        ' from the end.
        While Right(Result, 1) = StringTable.GetString(37148)
            Result = Result.Remove(Result.Length - 1, 1)
        End While

        Statement = StringTable.GetString(1343958)
        Statement = Statement & Result

        FormatStatement = Statement

    End Function

    'Lists the variables named in a string

    Public Sub BuildVariableList(ByVal Text As String, ByRef Message As String)

        Dim Found() As String
        Dim I, NumFound As Integer

        ' Message keeps its old value when Text is empty or no variable is found.
        If Text = "" Then
            Exit Sub
        End If
        'Find the variables
        ReDim Found(0)
        ' Variables are 1-based, and only those with a positive VarType are searched for. The
        ' lowercased name is matched case-sensitively, so only lowercase text in Text can match.
        For I = 1 To ReportSettings.VariableCount
            If ReportSettings.VariableInfo(I).VarType > 0 Then
                If InStr(Text, LCase(ReportSettings.VariableInfo(I).Name)) > 0 Then
                    NumFound = NumFound + 1
                    ReDim Preserve Found(NumFound)
                    Found(NumFound) = ReportSettings.VariableInfo(I).Name
                End If
            End If
        Next I

        'Check the number of found variables
        If NumFound > 0 Then
            If NumFound = 1 Then
                Message = Found(1) & StringTable.GetString(1344083)
            ElseIf NumFound = 2 Then
                Message = Found(1) & StringTable.GetString(489786) & Found(2) & StringTable.GetString(1344130)
            Else
                'Reconstruct the string
                Message = ""
                ' With three or more names, all but the last two are followed by the list
                ' separator, and the last two are joined by a different table string. Example:
                ' with four names the loop adds the first two, then the third and fourth are
                ' joined.
                For I = 1 To NumFound - 2
                    Message = Message & Found(I) & StringTable.GetString(191313)
                Next I
                Message = Message & Found(NumFound - 1) & StringTable.GetString(1344177) & Found(NumFound) & StringTable.GetString(1344130)
            End If
            ' Every non-empty message ends with the same closing text, whatever the count.
            Message = Message & StringTable.GetString(1344190)
        End If

    End Sub

    'Takes the variable name string and returns its index

    Public Function FindVariableIndex(ByVal Name As String) As Integer

        Dim UpperName As String
        Dim I As Integer

        ' Returns 0 when no level name matches, since the function value is then never set. Only
        ' uppercase entries in LevelNames can match.
        UpperName = UCase(Name)

        For I = 1 To ReportSettings.SheetColumnCount
            If ReportSettings.LevelNames(I) = UpperName Then
                FindVariableIndex = I
                Exit For
            End If
        Next I

    End Function

    'Remove conditions from the filter when changing variables

    Friend Sub RemoveDuplicateConditions(ByVal FirstIndex As Integer, ByVal ChangeIndex As Integer)

        'This code removes all conditions involving the given variables

        Dim I, J, LastIndex As Integer
        Dim Frm As FENBEFEN.GridForm

        'First check the Form
        Frm = AppContext.ActiveDocument.CurrentForm()
        ' Removes each non-Advanced condition whose variable lies in the ChangeIndex variables
        ' starting at FirstIndex. Example: FirstIndex 4 and ChangeIndex 2 cover variables 4 and 5.
        If Frm.DocumentState.Filter.NumConditions > 0 Then
            LastIndex = FirstIndex + ChangeIndex - 1
' After each removal the scan restarts from the first condition, because RemoveCondition shifts
' later conditions down and the For bound was fixed when the loop began. The scan ends after a
' full pass with no match.
StartOver:
            For I = 1 To Frm.DocumentState.Filter.NumConditions
                ' Advanced conditions are never removed here; ParseFilterExpression gives them no
                ' VarName.
                If Not Frm.DocumentState.Filter.Conditions(I).ConditionType = ImportModels.ConditionKind.Advanced Then
                    For J = FirstIndex To LastIndex
                        If UCase(Frm.DocumentState.Filter.Conditions(I).VarName) = ReportSettings.LevelNames(J) Then
                            RemoveCondition(I, AppContext.ActiveDocument.CurrentForm().DocumentState.Filter)
                            GoTo StartOver
                        End If
                    Next J
                End If
            Next I
        End If

    End Sub

    'This routine removes a condition from the filter
    Friend Sub RemoveCondition(ByVal TempIndex As Integer, ByRef TempFilter As ImportModels.FilterType)

        'Move the conditions up
        Dim I As Integer
        ' Each later condition is cloned one slot down over the removed one, then the array
        ' shrinks by one. Example: with three conditions, removing 2 clones 3 into 2 and leaves
        ' two. Removing the last one clones nothing.
        For I = TempIndex To TempFilter.NumConditions - 1
            TempFilter.Conditions(I) = TempFilter.Conditions(I + 1).Clone()
        Next I

        'Dimension conditions
        TempFilter.NumConditions = TempFilter.NumConditions - 1
        ReDim Preserve TempFilter.Conditions(TempFilter.NumConditions)

    End Sub

    'This sub adds another condition to the Filter without opening
    'the statement form

    Public Sub AddCondition(ByRef TempFilter As ImportModels.FilterType, Optional ByVal FactorLogic As ImportModels.ConditionKind = ImportModels.ConditionKind.List, Optional ByVal Param1 As String = "")

        'Redim variables
        TempFilter.NumConditions = TempFilter.NumConditions + 1
        ' The new condition sits at index NumConditions, and index 0 stays unused.
        ReDim Preserve TempFilter.Conditions(TempFilter.NumConditions)

        Dim Temp3 As Integer

        With TempFilter.Conditions(TempFilter.NumConditions)

            'If the variable is being filtered by its index
            If IsNumeric(Param1) Then
                ' A numeric Param1 is read as a column index, clamped to 1 through
                ' SheetColumnCount and replaced with that column's name. Example: with 20 columns,
                ' "0" gives Columns(1) and "99" gives Columns(20). Any other Param1, including the
                ' default "", is used as the name as it stands.
                Temp3 = CInt(Param1)
                If Temp3 > ReportSettings.SheetColumnCount Then
                    Temp3 = ReportSettings.SheetColumnCount
                End If
                If Temp3 < 1 Then
                    Temp3 = 1
                End If
                Param1 = ReportSettings.Columns(Temp3)
            End If

            'Assign the variables
            .VarName = Param1
            .ConditionType = FactorLogic
            .ListLogic = ImportModels.LogicOperator.Include
            .ListValues = ""
            .RangeLogic1 = ImportModels.LogicOperator.Equal
            .RangeLogic2 = ImportModels.LogicOperator.LessThan2
            .RangeValue1 = ""
            .RangeValue2 = ""
            .RangeCombineType = ImportModels.CombineMode.Union
            .AdvancedString = ""
            ' New conditions start incomplete with empty values; ParseFilterExpression overwrites
            ' these fields and sets ConditionComplete afterwards.
            .ConditionComplete = False
            ' Runs last, so the string is built from the fields just set.
            .ConditionString = ConditionToString(TempFilter.Conditions(TempFilter.NumConditions), ImportModels.ConditionFormat.Standard)

        End With

    End Sub

    'Check and see if two filters (conditions and statements) differ
    Public Function FiltersDiffer(ByVal FirstFilter As ImportModels.FilterType, ByVal SecondFilter As ImportModels.FilterType) As Boolean

        ' Returns True at the first difference. The count is compared before the loop, so both
        ' arrays are read up to the same NumConditions.
        Dim I As Integer

        'Check conditions that aren't in arrays

        If FirstFilter.ConditionCombineType <> SecondFilter.ConditionCombineType Then
            Return True
        End If

        If FirstFilter.Statement <> SecondFilter.Statement Then
            Return True
        End If

        If FirstFilter.NumConditions <> SecondFilter.NumConditions Then
            Return True
        End If

        'Check the conditions
        For I = 1 To FirstFilter.NumConditions
            ' Conditions are compared slot by slot, so the same conditions in another order count
            ' as different.
            With FirstFilter.Conditions(I)
                If .VarName <> SecondFilter.Conditions(I).VarName Then
                    Return True
                End If

                If .ConditionType <> SecondFilter.Conditions(I).ConditionType Then
                    Return True
                End If

                If .ConditionString <> SecondFilter.Conditions(I).ConditionString Then
                    Return True
                End If

                If .ConditionComplete <> SecondFilter.Conditions(I).ConditionComplete Then
                    Return True
                End If

                If .ListLogic <> SecondFilter.Conditions(I).ListLogic Then
                    Return True
                End If

                If .ListValues <> SecondFilter.Conditions(I).ListValues Then
                    Return True
                End If

                If .RangeLogic1 <> SecondFilter.Conditions(I).RangeLogic1 Then
                    Return True
                End If

                If .RangeLogic2 <> SecondFilter.Conditions(I).RangeLogic2 Then
                    Return True
                End If

                If .RangeValue1 <> SecondFilter.Conditions(I).RangeValue1 Then
                    Return True
                End If

                If .RangeValue2 <> SecondFilter.Conditions(I).RangeValue2 Then
                    Return True
                End If

                If .RangeCombineType <> SecondFilter.Conditions(I).RangeCombineType Then
                    Return True
                End If

                If .AdvancedString <> SecondFilter.Conditions(I).AdvancedString Then
                    Return True
                End If

            End With

        Next I

        ' Reached only when every compared field of every condition matches.
        Return False

    End Function

    'Warn that a typed filter statement is being turned off
    Public Sub WarnIfStatementSet()

        With AppContext.ActiveDocument.CurrentForm()
            ' Only for an active document with a typed statement: the user is told, then the
            ' filter is turned off. The OK-only box cannot stop this.
            If .DocumentState.Active Then
                If .DocumentState.Filter.Statement <> "" Then
                    Dim Answer As DialogResult = MessageBox.Show(StringTable.GetString(1344317), StringTable.GetString(1343910), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    SetFilterEnabled(False, False)
                End If
            End If
        End With

    End Sub

    'This subroutine adds an undo entry for a changed selection

    Public Sub AddUndoEntry(ByVal Index As Integer, ByVal Select1 As String, ByVal Select2 As String)

        ' Nothing is recorded before the grid form has loaded, or when neither the filter nor the
        ' sheet has any conditions.
        If Not AppContext.ActiveDocument.CurrentForm().GrdFrmLoadedFlag Then
            Exit Sub
        End If

        If AppContext.ActiveDocument.CurrentForm().DocumentState.Filter.NumConditions <= 0 And AppContext.ActiveDocument.CurrentForm().SheetInfo.ConditionCount <= 0 Then
            Exit Sub
        End If

        ' The parser is initialized when its state is 0, before the undo entry is built.
        If ReportSettings.ParserState = 0 Then
            FormulaParser2.Initialize()
        End If

        If Not AppContext.ActiveDocument.CurrentForm().UndoSuspended Then

            Dim Change As New ViewportUndo(Index, Select1, Select2)

            ' An entry is kept only if either selection changed. It goes in at Count - 1, ahead of
            ' the current last entry, so that entry stays last.
            If Change.FirstChanged Or Change.SecondChanged Then
                'Insert the change into the undo collection
                AppContext.ActiveDocument.CurrentForm().ActiveSheet().UndoManager.UndoList.Insert(AppContext.ActiveDocument.CurrentForm().ActiveSheet().UndoManager.UndoList.Count - 1, Change)
            End If

        End If

    End Sub

    'Finds a variable name in a statement, replaces it and then checks
    'to see if the statement has changed

    Public Function ReplaceOutsideQuotes(ByVal OldName As String, ByVal NewName As String, ByRef Statement As String) As Boolean

        ' Renames OldName to NewName in Statement and returns True when the text differs, ignoring
        ' case, from the original. Matching is case-insensitive through uppercase copies. Any
        ' exception is swallowed, and Statement then keeps its old value.
        Dim UpperStatement, UpperOld, Work, UpperWork As String
        Dim AfterChars, BeforeChars, Digits, PrevChar, NextChar, ErrorText As String
        Dim Saved(), VarNames() As String
        Dim I, NumSaved, Position, Offset, VarCount, TokenCount As Integer
        Dim Ex As System.Exception

        'Find the variable
        UpperStatement = UCase(Statement)
        Work = Statement
        UpperOld = UCase(OldName)

        Try

            ' If OldName is absent, the names differ only in case, or parsing fails, the function
            ' exits early and returns False, because the Return at the end is skipped.
            If InStr(UpperStatement, UpperOld, CompareMethod.Binary) <> 0 Then

                AfterChars = StringTable.GetString(1344485)
                BeforeChars = StringTable.GetString(1344566)
                Digits = StringTable.GetString(1032018)

                'Nothing to do if only the case of the name changes
                If UpperOld = UCase(NewName) Then Exit Function

                ' Tokenize rewrites Work by reference and fills VarNames, which the loop near the
                ' end uses to replace numbered references.
                FormulaParser2.Tokenize(Work, VarCount, VarNames, TokenCount, ErrorText)
                'Exit if the statement could not be parsed
                If Len(ErrorText) > 0 Then Exit Function

                Work = Trim(Work)
                UpperWork = UCase(Work)
                Position = InStr(UpperWork, UpperOld, CompareMethod.Binary)
                ' An empty OldName would match at position 1 every time, so the loop is skipped
                ' for it.
                If UpperOld = "" Then
                    Position = 0
                End If

                ' Each pass handles the first remaining occurrence. Work and UpperWork get the
                ' same replacement at the same place, so positions found in UpperWork stay valid
                ' for Work.
                Do While Position > 0
                    If Position > 1 Then
                        PrevChar = Mid(UpperWork, Position - 1, 1)
                        Offset = 0
                        ' Characters equal to this table string are skipped to reach the nearest
                        ' other character before the name; at position 1, PrevChar is set to a
                        ' fixed table string.
                        Do While PrevChar = StringTable.GetString(50054)
                            Offset = Offset + 1
                            PrevChar = Mid(UpperWork, Position - Offset, 1)
                        Loop
                    Else
                        PrevChar = StringTable.GetString(433444)
                    End If

                    If Position + Len(OldName) <= Len(Work) Then
                        NextChar = Mid(Work, Position + Len(OldName), 1)
                        Offset = 0
                        Do While NextChar = StringTable.GetString(50054)
                            Offset = Offset + 1
                            NextChar = Mid(UpperWork, Position + Len(OldName) + Offset, 1)
                        Loop
                    Else
                        NextChar = StringTable.GetString(433444)
                    End If

                    ' The two InStr results are joined with a bitwise Or, so the test holds when
                    ' either neighbour is in its set. Such an occurrence is not renamed: its text
                    ' is saved and a one-character marker takes its place.
                    If (InStr(AfterChars, NextChar, CompareMethod.Binary) Or InStr(BeforeChars, PrevChar, CompareMethod.Binary)) <> 0 Then
                        NumSaved = NumSaved + 1
                        ReDim Preserve Saved(NumSaved)
                        Saved(NumSaved) = Mid(Work, Position, Len(OldName))
                        Work = Work.Remove(Position - 1, Len(OldName))
                        Work = Work.Insert(Position - 1, StringTable.GetString(545872))
                        UpperWork = Replace(UpperWork, UpperOld, StringTable.GetString(545872), 1, 1, CompareMethod.Binary)
                    Else
                        ' Any other occurrence is swapped for a second placeholder that becomes
                        ' NewName after the loop.
                        Work = Work.Remove(Position - 1, Len(OldName))
                        Work = Work.Insert(Position - 1, StringTable.GetString(1344647))
                        UpperWork = Replace(UpperWork, UpperOld, StringTable.GetString(1344647), 1, 1, CompareMethod.Binary)
                    End If

                    Position = InStr(UpperWork, UpperOld, CompareMethod.Binary)
                Loop

                'Put the saved names back
                For I = 1 To NumSaved
                    ' Occurrences were saved from the left and markers are restored from the left,
                    ' so each Saved(I) returns to its own place.
                    Position = InStr(Work, StringTable.GetString(545872), CompareMethod.Binary)
                    Work = Work.Remove(Position - 1, 1)
                    Work = Work.Insert(Position - 1, Saved(I))
                Next I

                'Replace old with new
                Work = Replace(Work, StringTable.GetString(1344647), NewName, 1, -1, CompareMethod.Binary)
                'Replace variable numbers with names
                For I = 1 To VarCount
                    Work = Replace(Work, StringTable.GetString(428182) & Format(I, StringTable.GetString(553518)), ValueFormatter.FormatName(VarNames(I), False), 1, -1, CompareMethod.Binary)
                Next I

                ' Statement is written only here, after all replacements; the result compares
                ' against the uppercase copy taken at the start.
                Statement = Work

            End If

        Catch Ex

        End Try

        Return Not (UpperStatement = UCase(Work))

    End Function

End Module
End Namespace
