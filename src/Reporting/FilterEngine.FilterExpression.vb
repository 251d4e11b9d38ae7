' Parses a textual filter expression into structured conditions on a filter, and joins a
' separator-delimited list of terms with the interaction symbol. ParseFilterExpression splits the
' expression into top-level terms, normalizes each one, splits it on a combining marker, and
' classifies it as a range, list or advanced condition. A second pass writes each classified term
' into filter through AddCondition and ConditionToString. QuoteTerms stands apart from that flow:
' it unifies separator variants, then walks each piece character by character, tracking quote
' nesting so separators inside quotes survive while runs outside collapse to one symbol.
Namespace Reporting
Partial Module FilterEngine
    ''' <summary>
    ''' When varName is non-empty it names the variable of every condition; when empty, each term's
    ''' own variable name is used, and a term without one becomes an advanced condition holding its
    ''' raw text.
    ''' </summary>
    Public Sub ParseFilterExpression(ByVal expression As String, ByVal varName As String, ByRef filter As ImportModels.FilterType)
        Dim terms(0) As String, parts(0) As String
        Dim andPos As Integer, termIndex As Integer, termCount As Integer, partCount As Integer, conditionCount As Integer, orPos As Integer, partIndex As Integer, text As String
        Dim names(2) As String, varNames(0) As String, advancedStrings(0) As String
        ' entries, varNames and advancedStrings are parallel arrays read from index 1 and indexed
        ' by conditionCount, not termIndex, so skipped empty terms leave no gaps.
        Dim entries(0 To 0) As ImportModels.ConditionEntry


        text = Trim(expression)
        '
        termCount = SplitTopLevel(text, terms)
        '
        ReDim entries(0 To termCount)
        ReDim varNames(0 To termCount)
        ReDim advancedStrings(0 To termCount)
        conditionCount = 0
        '
        For termIndex = 1 To termCount ' Parsing left to right.
            If terms(termIndex) <> "" Then
                '
                text = CollapseGroups(terms(termIndex))
                text = ReplaceOperatorWords(text)
                text = Replace(text, StringTable.GetString(249297), StringTable.GetString(37189))
                text = Replace(text, StringTable.GetString(428013), StringTable.GetString(36888))
                text = StripOuterParentheses(text)
                ' Transfer to condition.
                conditionCount = conditionCount + 1
                ' Both markers are searched on the normalized text; which of them is found picks
                ' the combine mode and the split separator.
                andPos = InStr(text, StringTable.GetString(1344650))
                orPos = InStr(text, StringTable.GetString(525189))
                With entries(conditionCount)
                    Select Case True
                        Case andPos <> 0
                            If orPos <> 0 Then
                                ' A term containing both markers cannot be expressed as one
                                ' combine mode; 100 exceeds the two-part limit and sends the term
                                ' to the advanced branch.
                                partCount = 100
                            Else
                                .CombineType = ImportModels.CombineMode.Intersect
                                partCount = StringSplitter.Split(text, StringTable.GetString(1344650), parts)
                            End If
                        Case orPos <> 0
                            .CombineType = ImportModels.CombineMode.Union
                            partCount = StringSplitter.Split(text, StringTable.GetString(525189), parts)
                        Case Else
                            .CombineType = ImportModels.CombineMode.Single2
                            partCount = 1
                            ' A single-part term gets a two-slot array so parts(1) is read exactly
                            ' as in the split cases.
                            ReDim parts(0 To 1)
                            parts(1) = text
                    End Select
                    '
                    If partCount <= 2 Then
                        ' Only one or two parts fit a condition entry; three or more, like the
                        ' sentinel above, make the term advanced.
                        .ValueCount = partCount
                        ReDim .Values(2)
                        ReDim .Logics(2)
                        .Values(1) = ""
                        .Values(2) = ""
                        ' Defaults for when ParseCondition sets nothing; a one-part term keeps
                        ' Logics(2) as LessThan2 with an empty Values(2), so no second range value
                        ' is written later.
                        .Logics(1) = ImportModels.LogicOperator.Equal
                        .Logics(2) = ImportModels.LogicOperator.LessThan2
                        ReDim names(0 To partCount)
                        '
                        For partIndex = 1 To partCount
                            ' Fills the name, logic and value slots of this part by reference.
                            ParseCondition(parts(partIndex), names(partIndex), .Logics(partIndex), .Values(partIndex))
                            '
                            Select Case .Logics(partIndex)
                                Case ImportModels.LogicOperator.GreaterThan2, ImportModels.LogicOperator.LessThan2, ImportModels.LogicOperator.Equal, ImportModels.LogicOperator.NotEqual2
                                    .Kind = ImportModels.ConditionKind.Range
                                Case Else
                                    If IsNumeric(.Values(partIndex)) Then
                                        .Kind = ImportModels.ConditionKind.List
                                    Else
                                        If CellWriter.IsListValue(.Values(partIndex)) Then
                                            .Kind = ImportModels.ConditionKind.List
                                        ElseIf Len(.Values(partIndex)) > 0 Then
                                            ' A value containing this string-table token is a list
                                            ' only when the term is a single condition; inside a
                                            ' combined term it is treated as a range.
                                            If InStr(.Values(partIndex), StringTable.GetString(339479)) <> 0 Then
                                                If .CombineType = ImportModels.CombineMode.Single2 Then
                                                    .Kind = ImportModels.ConditionKind.List
                                                Else
                                                    .Kind = ImportModels.ConditionKind.Range
                                                End If
                                            ElseIf Left(.Values(partIndex), 1) = StringTable.GetString(428182) And Right(.Values(partIndex), 1) = StringTable.GetString(428182) Then
                                                .Kind = ImportModels.ConditionKind.List
                                            ElseIf UCase(Trim(.Values(partIndex))) = StringTable.GetString(437399) Then
                                                .Kind = ImportModels.ConditionKind.List
                                            Else
                                                .Kind = ImportModels.ConditionKind.Range
                                            End If
                                        Else
                                            ' An empty value, with a logic outside the four range
                                            ' operators, is classified as a list.
                                            .Kind = ImportModels.ConditionKind.List
                                        End If
                                    End If
                            End Select
                        Next partIndex
                        '
                        If varName = "" Then
                            ' The first part's name stands for the whole term, since two-part
                            ' terms must share one name as checked below.
                            varNames(conditionCount) = names(1)
                            If varNames(conditionCount) = "" Then
                                .Kind = ImportModels.ConditionKind.Advanced
                                advancedStrings(conditionCount) = terms(termIndex)
                            End If
                        Else
                            varNames(conditionCount) = varName
                        End If
                        '
                        If partCount > 1 Then ' You can't have min > max.
                            ' Names are compared trimmed and case-insensitively, so "Age" and "
                            ' age" count as the same variable.
                            If UCase(Trim(names(1))) <> UCase(Trim(names(2))) Then
                                .Kind = ImportModels.ConditionKind.Advanced
                                advancedStrings(conditionCount) = terms(termIndex)
                            End If
                        End If
                    Else
                        ' The original term, before normalization, is kept so the advanced
                        ' condition can be rebuilt from the user's text.
                        .Kind = ImportModels.ConditionKind.Advanced
                        advancedStrings(conditionCount) = terms(termIndex)
                    End If
                End With
                '
            End If
        Next termIndex
        '
        For termIndex = 1 To conditionCount
            ' The code then writes to the condition at index filter.NumConditions, the slot this
            ' call is expected to have filled; the List kind passed here is overwritten by the
            ' branches below.
            AddCondition(filter, ImportModels.ConditionKind.List, "")
            With filter.Conditions
                '
                If entries(termIndex).Kind = ImportModels.ConditionKind.Range Then
                    filter.Conditions(filter.NumConditions).ConditionType = entries(termIndex).Kind
                    filter.Conditions(filter.NumConditions).RangeLogic1 = entries(termIndex).Logics(1)
                    filter.Conditions(filter.NumConditions).RangeLogic2 = entries(termIndex).Logics(2)
                    '
                    If Len(entries(termIndex).Values(1)) > 0 Then
                        ' The string-table token is turned into the interaction symbol in stored
                        ' range values; an empty value leaves the field as AddCondition set it.
                        filter.Conditions(filter.NumConditions).RangeValue1 = Replace(entries(termIndex).Values(1), StringTable.GetString(339479), DataTypes.InteractionSymbol)
                    End If
                    '
                    If Len(entries(termIndex).Values(2)) > 0 Then ' Only for ranges.
                        filter.Conditions(filter.NumConditions).RangeValue2 = Replace(entries(termIndex).Values(2), StringTable.GetString(339479), DataTypes.InteractionSymbol)
                    End If
                    '
                    If entries(termIndex).CombineType = ImportModels.CombineMode.Union Then
                        ' Only Union and Intersect carry over; any other combine mode is stored as
                        ' Single2.
                        filter.Conditions(filter.NumConditions).RangeCombineType = ImportModels.CombineMode.Union
                    ElseIf entries(termIndex).CombineType = ImportModels.CombineMode.Intersect Then
                        filter.Conditions(filter.NumConditions).RangeCombineType = ImportModels.CombineMode.Intersect
                    Else
                        filter.Conditions(filter.NumConditions).RangeCombineType = ImportModels.CombineMode.Single2
                    End If
                    filter.Conditions(filter.NumConditions).VarName = varNames(termIndex)
                ElseIf entries(termIndex).Kind = ImportModels.ConditionKind.List Then
                    filter.Conditions(filter.NumConditions).ConditionType = entries(termIndex).Kind
                    ' List conditions use only the first slot; a second parsed part, if any, is
                    ' not copied.
                    filter.Conditions(filter.NumConditions).ListLogic = entries(termIndex).Logics(1)
                    filter.Conditions(filter.NumConditions).ListValues = entries(termIndex).Values(1)
                    filter.Conditions(filter.NumConditions).VarName = varNames(termIndex)
                ElseIf entries(termIndex).Kind = ImportModels.ConditionKind.Advanced Then
                    filter.Conditions(filter.NumConditions).ConditionType = entries(termIndex).Kind
                    ' Advanced conditions get no VarName; the raw term text carries everything.
                    filter.Conditions(filter.NumConditions).AdvancedString = advancedStrings(termIndex)
                End If
                '
                filter.Conditions(filter.NumConditions).ConditionComplete = True
                ' The display string is rebuilt from the stored fields in standard format, so it
                ' reflects the normalization above rather than the input text.
                filter.Conditions(filter.NumConditions).ConditionString = ConditionToString(filter.Conditions(filter.NumConditions), ImportModels.ConditionFormat.Standard)
            End With
        Next
    End Sub


    ''' <summary>
    ''' Returns the terms joined by the interaction symbol, with no trailing symbol; for parts "a"
    ''' and "b" the loop builds "a", symbol, "b", symbol, and the final trim drops the last symbol.
    ''' </summary>
    Public Function QuoteTerms(ByVal text As String) As String
        Dim length As Integer, charIndex As Integer, partIndex As Integer, count As Integer, ch As String
        Dim parts() As String
        Dim inQuote As Boolean, lastWasSeparator As Boolean
        Dim depth As Integer
        Dim sawContent As Boolean
        Dim result As String = ""

        length = Len(text)
        '
        ReDim parts(0 To 0)
        '
        text = Replace(text, StringTable.GetString(196649), StringTable.GetString(428013))
        text = Replace(text, StringTable.GetString(1344897), StringTable.GetString(428013))
        '
        Do While InStr(text, DataTypes.InteractionSymbol & StringTable.GetString(428013)) <> 0
            '
            text = Replace(text, DataTypes.InteractionSymbol & StringTable.GetString(428013), StringTable.GetString(428013))
        Loop
        '
        Do While InStr(text, StringTable.GetString(1344902)) <> 0
            '
            text = Replace(text, StringTable.GetString(1344902), StringTable.GetString(428013))
        Loop
        '
        count = StringSplitter.Split(text, StringTable.GetString(428013), parts)
        ' inQuote, depth and sawContent are not reset between parts, so a quote left open in one
        ' part keeps separators literal in the next.
        If count > 0 Then
            '
            For partIndex = 1 To count
                '   
                length = Len(parts(partIndex))
                If length > 0 Then
                    '
                    For charIndex = 1 To length
                        '
                        ch = Mid(parts(partIndex), charIndex, 1)
                        '
                        If ch = StringTable.GetString(428182) Then
                            '
                            If inQuote = True Then
                                ' Nesting works as follows: with characters quote, quote, x,
                                ' quote, quote, the second quote arrives before any content and
                                ' raises depth to 2, the two closing ones lower it back to 0, and
                                ' the quote ends.
                                If sawContent = True Then
                                    depth = depth - 1
                                Else
                                    depth = depth + 1
                                End If
                                ' Only when every opened quote has closed do separators collapse
                                ' again.
                                If depth = 0 Then inQuote = False
                            Else
                                inQuote = True
                                depth = 1
                                sawContent = False
                            End If
                            '
                            result = result & StringTable.GetString(428182)
                            lastWasSeparator = False
                        ElseIf ch = StringTable.GetString(50054) Or ch = DataTypes.InteractionSymbol Then
                            ' Inside quotes the separator is kept as it is; outside, only one symbol is written at a time.
                            If inQuote = True Then
                                result = result & ch
                            Else
                                If lastWasSeparator = False Then
                                    ' Outside quotes, a run of separator characters becomes one
                                    ' interaction symbol, because lastWasSeparator suppresses the
                                    ' rest.
                                    result = result & DataTypes.InteractionSymbol
                                    lastWasSeparator = True
                                End If
                            End If
                        Else
                            '
                            If inQuote = True Then
                                sawContent = True
                            End If
                            '
                            result = result & ch
                            lastWasSeparator = False
                        End If
                        '
                    Next charIndex
                    ' Put the interaction symbol between variables.
                    result = result & DataTypes.InteractionSymbol
                    ' Marking the appended symbol lets a separator at the start of the next part
                    ' merge with it instead of adding a second symbol.
                    lastWasSeparator = True
                End If ' Len > 0.
            Next partIndex
        End If
        '
        Do While Right(result, 1) = DataTypes.InteractionSymbol
            '
            result = Left(result, Len(result) - 1)
        Loop
        ' Trailing symbols from the per-part join or from trailing separators were trimmed above;
        ' an input with no content gives an empty string.
        QuoteTerms = result
    End Function
End Module
End Namespace
