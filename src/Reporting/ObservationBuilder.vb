Option Strict Off
Option Explicit On

Namespace Reporting
Module ObservationBuilder

	''' <summary>
	''' Returns 1 only when every condition matches at least one of its listed values or ranges.
	''' With conditionCount = 0 the row always matches.
	''' </summary>
	Function IsRowMatch(ByRef conditionCount As Integer, ByRef conditions() As ModelTypes.AttributeInfo, ByRef rowValues() As Object) As Integer
        Dim result, varNo, condIndex As Integer, numValue As Double
        Dim textValue As String, matched, valueIndex As Integer, cellValue As Object

        '    Try to find a match for each condition as an absolute match or a range.
        result = 1
        For condIndex = 1 To conditionCount
            '        Set up the variable name and comparison value.
            varNo = conditions(condIndex).VarNo
            cellValue = rowValues(varNo)
            ' A non-numeric cell gets the -1.7E+308 sentinel, so numeric conditions can never
            ' match it. Text conditions still test its trimmed text.
            If Not (IsNumeric(cellValue)) Then
                numValue = -1.7E+308
            Else
                numValue = cellValue
            End If
            textValue = UCase(Trim(rowValues(varNo)))
            '        Loop over all the possible values and try to find a match.
            matched = 0
            For valueIndex = 1 To conditions(condIndex).NumValues
                ' A lower bound of -1.7E+308 marks a text condition, as stored by ParseCriteria.
                ' Such an entry is compared as a string range and its numeric bounds are ignored.
                If (conditions(condIndex).Values(1, valueIndex) = -1.7E+308) Then
                    If (textValue >= conditions(condIndex).strValues(1, valueIndex)) And (textValue <= conditions(condIndex).strValues(2, valueIndex)) Then
                        matched = 1
                    End If
                ElseIf (numValue <> -1.7E+308) Then
                    ' Bounds are inclusive. A single value has equal bounds, so this becomes an
                    ' equality test.
                    If (numValue >= conditions(condIndex).Values(1, valueIndex)) And (numValue <= conditions(condIndex).Values(2, valueIndex)) Then
                        matched = 1
                    End If
                End If

            Next valueIndex
            '        Is there a match?
            If (matched = 0) Then
                result = 0
                ' Leaving here skips the final assignment, so the function returns Integer's
                ' default of 0, the same as the no-match result.
                Exit Function
            End If
        Next condIndex


        IsRowMatch = result
    End Function

	''' <summary>
	''' Same matching as IsRowMatch, but every condition is tested before deciding. The waiting-time
	''' limits are then applied only to rows that met all conditions. Returns 1 for a pass, else 0.
	''' </summary>
	Function IsRowWithinLimits(ByRef conditionCount As Integer, ByRef conditions() As ModelTypes.AttributeInfo, ByRef rowValues() As Object, ByRef checkMinWait As Integer, ByRef checkMaxWait As Integer, ByRef minWait As Double, ByRef maxWait As Double, ByRef elapsed As Double) As Integer
        Dim result, condIndex, matched, valueIndex, varNo As Integer, cellValue As Object, numValue As Double
        Dim textValue As String
        result = 1
        '    Try to find a match for each condition as an absolute match or a range.
        For condIndex = 1 To conditionCount
            '        Set up the variable name and comparison value.
            varNo = conditions(condIndex).VarNo
            cellValue = rowValues(varNo)
            If Not (IsNumeric(cellValue)) Then
                numValue = -1.7E+308
            Else
                numValue = cellValue
            End If
            textValue = UCase(Trim(rowValues(varNo)))
            '        Loop over all the possible values and try to find a match.
            matched = 0
            For valueIndex = 1 To conditions(condIndex).NumValues
                If (conditions(condIndex).Values(1, valueIndex) = -1.7E+308) Then
                    If (textValue >= conditions(condIndex).strValues(1, valueIndex)) And (textValue <= conditions(condIndex).strValues(2, valueIndex)) Then
                        matched = 1
                    End If
                ElseIf (numValue <> -1.7E+308) Then
                    If (numValue >= conditions(condIndex).Values(1, valueIndex)) And (numValue <= conditions(condIndex).Values(2, valueIndex)) Then
                        matched = 1
                    End If
                End If

            Next valueIndex
            '        Is there a match?
            If (matched = 0) Then
                result = 0
            End If
        Next condIndex
        '    If we have already met all the conditions, are there any time based
        '    conditions to fulfill?
        '    Has the waiting period been met?
        If (result <> 0) Then
            ' The limits are inclusive. Elapsed equal to minWait or to maxWait still passes. A
            ' zero check flag disables that limit.
            If ((checkMinWait <> 0) AndAlso (elapsed < minWait)) Then
                result = 0
            End If
            '    Has the maximum waiting period happened?
            If ((checkMaxWait <> 0) AndAlso (elapsed > maxWait)) Then
                result = 0
            End If
        End If
        IsRowWithinLimits = result
    End Function

	''' <summary>
	''' Fills numValues and textValues as 1-based (2, n) arrays. Row 1 holds the low bound and row 2
	''' the high bound, and index 0 is unused. Example: "6 TO 1, a" gives item 1 numeric 1..6 and
	''' item 2 text "A".."A", with both numeric bounds set to -1.7E+308.
	''' </summary>
	Public Sub ParseCriteria(ByRef criteria As String, ByRef levelCount As Integer, ByRef textValues(,) As String, ByRef numValues(,) As Double, ByRef errorMessage As String)
        Dim toPos As Integer, lowValue, highValue, swapValue As Double, highText, lowText, swapText As String, rangeParts() As String
        Dim isText, itemIndex, partCount As Integer, items() As String
        Dim work As String
        errorMessage = ""
        '    Parse the dropped cells string is the data column reference format, ie
        '       var1:value1, value2, value3, var2:value1 to value4, var 5:3,4,5,10 to 12,7
        '    into and (2,x) array of values, plus the number of levels.
        '    The numeric values will be put into the values array.
        '    The string values will be put into the strValues array.
        work = UCase(Trim(criteria))
        '    Change our commas and semicolons into separators so that all the lists are in the same format.
        work = Replace(work, ",", DataTypes.InteractionSymbol)
        ' Commas and semicolons both become item separators, so neither can appear inside a value.
        work = Replace(work, ";", DataTypes.InteractionSymbol)
        '    Parse the string based on the separator.
        levelCount = StringSplitter.SplitString(work, DataTypes.InteractionSymbol, items)
        '    Initialize the size of the return variables.
        ReDim numValues(2, levelCount)
        ReDim textValues(2, levelCount)
        '    Cycle through each item in the array.
        For itemIndex = 1 To levelCount
            '        Remove the surrounding spaces from the string so we can use InStr.
            items(itemIndex) = Trim(items(itemIndex))
            '        If the item has a TO in it then it is a range, Ex. 1 To 6, else
            '        we assume the item is a single numeric or string value.
            toPos = InStr(items(itemIndex), " TO ")
            ' " TO " needs a space on each side. After UCase, "to" and "To" also match, but "1TO6"
            ' stays a single text value.
            If (toPos > 0) Then
                '            We have a range of values.  Get the two endpoints of the range.
                work = ValueFormatter.ReplaceText(items(itemIndex), " TO ", " ")
                '            Parse the endpoints into the two array elements.
                partCount = StringSplitter.SplitString(work, " ", rangeParts)
                ' Each endpoint must be a single space-free token. "NEW YORK TO OHIO" splits into
                ' more than two parts and is rejected. On this early exit, items already parsed
                ' remain filled and levelCount keeps the full item count.
                If (partCount <> 2) Then
                    errorMessage = "Invalid Range in the Drop Cell Ranges"
                    Exit Sub
                End If
                isText = 0
                ' If either endpoint is not numeric, the whole range is compared as text. For
                ' example, "1 TO B" becomes a string range "1".."B".
                If (Not (IsNumeric(rangeParts(1)))) Then isText = 1
                If (Not (IsNumeric(rangeParts(2)))) Then isText = 1
                If (isText = 0) Then
                    lowValue = rangeParts(1)
                    highValue = rangeParts(2)
                    '                Swap them if they are out of order.
                    If (highValue < lowValue) Then
                        swapValue = highValue
                        highValue = lowValue
                        lowValue = swapValue
                    End If
                    numValues(1, itemIndex) = lowValue
                    numValues(2, itemIndex) = highValue
                Else
                    lowText = UCase(Trim(rangeParts(1)))
                    highText = UCase(Trim(rangeParts(2)))
                    '                Swap them if they are out of order.
                    If (lowText > highText) Then
                        swapText = highText
                        highText = lowText
                        lowText = swapText
                    End If
                    textValues(1, itemIndex) = lowText
                    textValues(2, itemIndex) = highText
                    ' The sentinel in numValues tells the matching routines that this entry is a
                    ' text condition.
                    numValues(1, itemIndex) = -1.7E+308
                    numValues(2, itemIndex) = -1.7E+308
                End If
            Else
                '            If the item doesn't have a TO, it is a single value, so set it
                '            as the start and stop value.
                If IsNumeric(items(itemIndex)) Then
                    numValues(1, itemIndex) = items(itemIndex)
                    numValues(2, itemIndex) = numValues(1, itemIndex)
                Else
                    ' A single text value is stored as both bounds, so matching reduces to an
                    ' exact string comparison.
                    textValues(1, itemIndex) = items(itemIndex)
                    textValues(2, itemIndex) = items(itemIndex)
                    numValues(1, itemIndex) = -1.7E+308
                    numValues(2, itemIndex) = -1.7E+308
                End If
            End If
        Next itemIndex
    End Sub

	''' <summary>
	''' Parses the same way as ParseCriteria and also accepts ":TO:" and ":-:" as item separators.
	''' </summary>
	Public Sub ParseCriteriaLegacy(ByRef criteria As String, ByRef levelCount As Integer, ByRef textValues(,) As String, ByRef numValues(,) As Double, ByRef errorMessage As String)
		Dim toPos As Integer, lowValue, highValue, swapValue As Double, highText, lowText, swapText As String
		Dim isText, toFound, itemIndex As Integer, partCount As Integer, items() As String, rangeParts() As String
		Dim work As String
		errorMessage = ""
		'    Parse the dropped cells string is the data column reference format, ie
		'       var1:value1, value2, value3, var2:value1 to value4, var 5:3,4,5,10 to 12,7
		'    into and (2,x) array of values, plus the number of levels.
		'    The numeric values will be put into the values array.
		'    The string values will be put into the strValues array.
		work = UCase(Trim(criteria))
		'    Change our commas and semicolons into separators so that all the lists are in the same format.
		work = Replace(work, ",", DataTypes.InteractionSymbol)
		work = Replace(work, ";", DataTypes.InteractionSymbol)
		' ":-:" is turned into a separator only when the whole string has no " TO ". Otherwise it
		' stays inside its item. ":TO:" on the next lines is always replaced.
		toFound = InStr(work, " TO ")
		If (toFound = 0) Then
			work = Replace(work, ":-:", DataTypes.InteractionSymbol)
		End If
		work = Replace(work, ":TO:", DataTypes.InteractionSymbol)

		'    Parse the string based on the separator.
		levelCount = StringSplitter.SplitString(work, DataTypes.InteractionSymbol, items)
		'    Initialize the size of the return variables.
		ReDim numValues(2, levelCount)
		ReDim textValues(2, levelCount)
		'    Cycle through each item in the array.
		For itemIndex = 1 To levelCount
			'        Remove the surrounding spaces from the string so we can use InStr.
			items(itemIndex) = Trim(items(itemIndex))
			'        If the item has a TO in it then it is a range, Ex. 1 To 6, else
			'        we assume the item is a single numeric or string value.
			toPos = InStr(items(itemIndex), " TO ")
			If (toPos > 0) Then
				'            We have a range of values.  Get the two endpoints of the range.
				work = ValueFormatter.ReplaceText(items(itemIndex), " TO ", " ")
				'            Parse the endpoints into the two array elements.
				partCount = StringSplitter.SplitString(work, " ", rangeParts)
				If (partCount <> 2) Then
					errorMessage = "Invalid Range in the Drop Cell Ranges"
					Exit Sub
				End If
				isText = 0
				If (Not (IsNumeric(rangeParts(1)))) Then isText = 1
				If (Not (IsNumeric(rangeParts(2)))) Then isText = 1
				If (isText = 0) Then
					lowValue = rangeParts(1)
					highValue = rangeParts(2)
					'                Swap them if they are out of order.
					If (highValue < lowValue) Then
						swapValue = highValue
						highValue = lowValue
						lowValue = swapValue
					End If
					numValues(1, itemIndex) = lowValue
					numValues(2, itemIndex) = highValue
				Else
					lowText = UCase(Trim(rangeParts(1)))
					highText = UCase(Trim(rangeParts(2)))
					'                Swap them if they are out of order.
					If (lowText > highText) Then
						swapText = highText
						highText = lowText
						lowText = swapText
					End If
					textValues(1, itemIndex) = lowText
					textValues(2, itemIndex) = highText
					numValues(1, itemIndex) = -1.7E+308
					numValues(2, itemIndex) = -1.7E+308
				End If
			Else
				'            If the item doesn't have a TO, it is a single value, so set it
				'            as the start and stop value.
				If IsNumeric(items(itemIndex)) Then
					numValues(1, itemIndex) = items(itemIndex)
					numValues(2, itemIndex) = numValues(1, itemIndex)
				Else
					textValues(1, itemIndex) = items(itemIndex)
					textValues(2, itemIndex) = items(itemIndex)
					numValues(1, itemIndex) = -1.7E+308
					numValues(2, itemIndex) = -1.7E+308
				End If
			End If
		Next itemIndex
	End Sub

	''' <summary>
	''' Appends a record only when every listed variable is numeric and not the -1.7E+308 sentinel.
	''' missingCount is reset on each call, so it reports only this row. Records are 1-based and
	''' index 0 is unused.
	''' </summary>
	Public Sub AddComparisonRecord(ByRef varCount As Integer, ByRef variables() As ModelTypes.AttributeInfo, ByRef rowValues() As Object, ByRef recordCount As Integer, ByRef recordCapacity As Integer, ByRef records() As ModelTypes.CompDataType, ByRef missingCount As Integer)
        Dim varIndex As Integer, values() As Double
        ReDim values(varCount)
        missingCount = 0
        For varIndex = 1 To varCount
            If IsNumeric(rowValues(variables(varIndex).VarNo)) Then
                values(varIndex) = rowValues(variables(varIndex).VarNo)
                If values(varIndex) = -1.7E+308 Then missingCount = missingCount + 1
            Else
                missingCount = missingCount + 1
            End If
        Next varIndex
        '    If all values are available, save the values.
        If missingCount = 0 Then
            recordCount = recordCount + 1
            If (recordCount > recordCapacity) Then
                ' Grows in blocks: with recordCount 1 and capacity 0, capacity becomes 51. The
                ' array is then resized only once every 50 new records.
                recordCapacity = recordCount + 50
                ReDim Preserve records(recordCapacity)
            End If
            ' Each record gets its own X array, sized to the current varCount.
            ReDim records(recordCount).X(varCount)
            For varIndex = 1 To varCount
                records(recordCount).X(varIndex) = values(varIndex)
            Next varIndex
        End If
    End Sub

	''' <summary>
	''' A record is kept only if every X value and every similarity value is present. A single
	''' missing value rejects the whole row.
	''' </summary>
	Public Sub CollectValidObservations(ByRef xCount As Integer, ByRef xVars() As ModelTypes.AttributeInfo, ByRef simCount As Integer, ByRef simVars() As ModelTypes.AttributeInfo, ByRef rowValues() As Object, ByRef recordCount As Integer, ByRef recordCapacity As Integer, ByRef records() As ModelTypes.CompDataType2, ByRef missingCount As Integer, ByRef lastVarSpecial As Integer, ByRef lastVarZero As Integer)
		Dim varIndex As Integer, xValues() As Double
		ReDim xValues(xCount)
		missingCount = 0
		Dim simValues() As Double
		'    Read the X values and count the missing ones.
		For varIndex = 1 To xCount
			If IsNumeric(rowValues(xVars(varIndex).VarNo)) Then
				xValues(varIndex) = rowValues(xVars(varIndex).VarNo)
				If xValues(varIndex) = -1.7E+308 Then missingCount = missingCount + 1
			Else
				missingCount = missingCount + 1
			End If
		Next varIndex
		'    Read the similarity values and count the missing ones.
		ReDim simValues(simCount)
		' lastVarSpecial changes how the last similarity variable is read. This has effect only
		' when simCount is at least 1.
		If lastVarSpecial <> 0 Then
			If lastVarZero <> 0 Then
				For varIndex = 1 To simCount
					If varIndex = simCount Then
						' The last similarity value is forced to 0 without reading the row, so it
						' can never count as missing.
						simValues(varIndex) = 0
					ElseIf IsNumeric(rowValues(simVars(varIndex).VarNo)) Then
						simValues(varIndex) = rowValues(simVars(varIndex).VarNo)
						If simValues(varIndex) = -1.7E+308 Then missingCount = missingCount + 1
					Else
						missingCount = missingCount + 1
					End If
				Next varIndex
			Else
				For varIndex = 1 To simCount
					If varIndex = simCount Then
						'    The last variable holds a date.
						If CellWriter.IsDateValue(rowValues(simVars(varIndex).VarNo)) Then
							' The last similarity value must be a date. It is stored as its OLE
							' Automation day number, and a non-date cell counts as missing.
							simValues(varIndex) = CDate(rowValues(simVars(varIndex).VarNo)).ToOADate()
							If simValues(varIndex) = -1.7E+308 Then missingCount = missingCount + 1
						Else
							missingCount = missingCount + 1
						End If
					ElseIf IsNumeric(rowValues(simVars(varIndex).VarNo)) Then
						simValues(varIndex) = rowValues(simVars(varIndex).VarNo)
						If simValues(varIndex) = -1.7E+308 Then missingCount = missingCount + 1
					Else
						missingCount = missingCount + 1
					End If
				Next varIndex
			End If
		Else
			For varIndex = 1 To simCount
				If IsNumeric(rowValues(simVars(varIndex).VarNo)) Then
					simValues(varIndex) = rowValues(simVars(varIndex).VarNo)
					If simValues(varIndex) = -1.7E+308 Then missingCount = missingCount + 1
				Else
					missingCount = missingCount + 1
				End If
			Next varIndex
		End If
		'    If all values are available, save the values.
		If missingCount = 0 Then
			recordCount = recordCount + 1
			If (recordCount > recordCapacity) Then
				recordCapacity = recordCount + 50
				ReDim Preserve records(recordCapacity)
			End If
			ReDim records(recordCount).X(xCount)
			For varIndex = 1 To xCount
				records(recordCount).X(varIndex) = xValues(varIndex)
			Next varIndex
			ReDim records(recordCount).XSim(simCount)
			For varIndex = 1 To simCount
				records(recordCount).XSim(varIndex) = simValues(varIndex)
			Next varIndex
		End If
	End Sub

    ''' <summary>
    ''' Appends a (VarNo, InternalType) entry at the next 1-based slot and tracks the largest VarNo
    ''' seen. A VarNo that is already present is appended again as a separate entry.
    ''' </summary>
    Sub AddVariableDescriptor(ByRef valueCount As Integer, ByRef varNo As Integer, ByRef capacity As Integer, ByRef maxVarNo As Integer, ByRef internalType As Integer, ByRef values() As DataTypes.ValueType)
        Dim highest As Integer

        '   Increment the value counter for this variable.
        valueCount = valueCount + 1
        '   If the array is full, then add more columns to it.
        If (valueCount > capacity) Then
            ' Grows ten slots past the new count, so the array is resized only once every ten
            ' additions.
            capacity = valueCount + 10
            ReDim Preserve values(capacity)
        End If
        '   Save the variable reference.
        values(valueCount).VarNo = varNo
        values(valueCount).InternalType = internalType
        '   Find the highest variable reference in the array so far.
        highest = varNo
        ' maxVarNo only increases. The caller must seed it, for example with 0, before the first
        ' call.
        If (highest > maxVarNo) Then
            '      Yes, save it for the return variable.
            maxVarNo = highest
        End If
    End Sub

End Module
End Namespace
