' Turns one filter condition into display text by first branching on list, range or advanced kind,
' then on one of four output formats. Operator words and fixed fragments come from StringTable
' lookups by numeric key. Standard puts the variable name before the operator, Aligned passes the
' name through ProgressReporter.FitWidth at width 20, and ValuesOnly and Compact drop the name and
' trim the operator. A condition kind outside these three returns an empty string.
Namespace Reporting
Module FilterEngine

	Public Function ConditionToString(ByVal condition As ImportModels.FilterConditionType, Optional ByVal format As ImportModels.ConditionFormat = ImportModels.ConditionFormat.Standard) As String

		Dim result, opText1, text2, text1 As String

		' Every piece starts empty, so an unmatched format or operator adds nothing to the result.
		result = ""
		opText1 = ""
		text2 = ""
		text1 = ""

		Select Case condition.ConditionType
			Case ImportModels.ConditionKind.List
				' Only GreaterOrEqual and LessOrEqual get operator text for lists. GreaterOrEqual
				' is blanked for ValuesOnly, while LessOrEqual keeps its text in every format.
				If condition.ListLogic = ImportModels.LogicOperator.GreaterOrEqual Then
					Select Case format
						Case ImportModels.ConditionFormat.Standard
							opText1 = StringTable.GetString(567839)
						Case ImportModels.ConditionFormat.Aligned
							opText1 = StringTable.GetString(567839)
						Case ImportModels.ConditionFormat.ValuesOnly
							opText1 = ""
						Case ImportModels.ConditionFormat.Compact
							opText1 = StringTable.GetString(567839)
					End Select
				ElseIf condition.ListLogic = ImportModels.LogicOperator.LessOrEqual Then
					opText1 = StringTable.GetString(1344816)
				End If

				' An incomplete list condition skips its values and ends with a fixed placeholder
				' fragment instead.
				If condition.ConditionComplete = True Then
					Select Case format
						Case ImportModels.ConditionFormat.Standard
							text1 = condition.VarName + opText1
						Case ImportModels.ConditionFormat.Aligned
							text1 = ProgressReporter.FitWidth(condition.VarName, 20) + opText1
						Case ImportModels.ConditionFormat.ValuesOnly, ImportModels.ConditionFormat.Compact
							text1 = Trim(opText1)
					End Select

					If Len(condition.ListValues) > 0 Then
						' The stored separator is replaced with DataTypes.InteractionSymbol, and
						' any trailing symbols are cut. So A, separator, B, separator renders as
						' A, symbol, B. The loop also ends on an empty string, because Right then
						' returns empty.
						text2 = text2 & Replace(condition.ListValues, StringTable.GetString(339479), DataTypes.InteractionSymbol)
						Do While Right(text2, 1) = DataTypes.InteractionSymbol
							text2 = Left(text2, Len(text2) - 1)
						Loop
					End If
					result = text1 & text2
				Else
					Select Case format
						Case ImportModels.ConditionFormat.Standard
							result = condition.VarName + opText1 + StringTable.GetString(233983)
						Case ImportModels.ConditionFormat.Aligned
							result = ProgressReporter.FitWidth(condition.VarName, 20) + opText1 + StringTable.GetString(233983)
						Case ImportModels.ConditionFormat.ValuesOnly, ImportModels.ConditionFormat.Compact
							result = Trim(opText1) + StringTable.GetString(233983)
					End Select
				End If

			Case ImportModels.ConditionKind.Range

				' Each side of the range looks up its operator independently. An operator outside
				' the six listed leaves that side's text empty.
				Select Case condition.RangeLogic1
					Case ImportModels.LogicOperator.GreaterOrEqual
						opText1 = StringTable.GetString(567839)
					Case ImportModels.LogicOperator.LessOrEqual
						opText1 = StringTable.GetString(1344816)
					Case ImportModels.LogicOperator.GreaterThan2
						opText1 = StringTable.GetString(966081)
					Case ImportModels.LogicOperator.LessThan2
						opText1 = StringTable.GetString(1189207)
					Case ImportModels.LogicOperator.Equal
						opText1 = StringTable.GetString(352346)
					Case ImportModels.LogicOperator.NotEqual2
						opText1 = StringTable.GetString(1344825)
				End Select

				Select Case condition.RangeLogic2
					Case ImportModels.LogicOperator.GreaterOrEqual
						text2 = StringTable.GetString(567839)
					Case ImportModels.LogicOperator.LessOrEqual
						text2 = StringTable.GetString(1344816)
					Case ImportModels.LogicOperator.GreaterThan2
						text2 = StringTable.GetString(966081)
					Case ImportModels.LogicOperator.LessThan2
						text2 = StringTable.GetString(1189207)
					Case ImportModels.LogicOperator.Equal
						text2 = StringTable.GetString(352346)
					Case ImportModels.LogicOperator.NotEqual2
						text2 = StringTable.GetString(1344825)
				End Select

				' When only RangeValue1 is set, the text is the first comparison alone. The second
				' comparison appears only when both values are set and the mode is Union or
				' Intersect.
				If condition.RangeValue1 <> "" Or condition.RangeValue2 <> "" Then
					If condition.RangeValue1 <> "" Then

						Select Case format
							Case ImportModels.ConditionFormat.Standard
								result = condition.VarName + opText1
							Case ImportModels.ConditionFormat.Aligned
								result = ProgressReporter.FitWidth(condition.VarName, 20) + opText1
							Case ImportModels.ConditionFormat.ValuesOnly, ImportModels.ConditionFormat.Compact
								result = Trim(opText1)
						End Select

						result = result & condition.RangeValue1

						' Any other combine mode returns here, dropping RangeValue2 even when it
						' is filled.
						If condition.RangeCombineType = ImportModels.CombineMode.Union Then
							text1 = StringTable.GetString(1299079)
						ElseIf condition.RangeCombineType = ImportModels.CombineMode.Intersect Then
							text1 = StringTable.GetString(1344683)
						Else
							Return result
						End If
						If condition.RangeValue2 <> "" Then
							' Each side is wrapped in the fragments keyed 37189 and 36888, and the
							' combine text joins them. In ValuesOnly and Compact, the second side
							' has no variable name, only its trimmed operator and value.
							Select Case format
								Case ImportModels.ConditionFormat.Standard
									result = StringTable.GetString(37189) & result & StringTable.GetString(36888) & text1 & StringTable.GetString(37189) & condition.VarName & text2 & condition.RangeValue2 & StringTable.GetString(36888)
								Case ImportModels.ConditionFormat.Aligned
									result = StringTable.GetString(37189) & result & StringTable.GetString(36888) & text1 & StringTable.GetString(37189) & ProgressReporter.FitWidth(condition.VarName, 20) & text2 & condition.RangeValue2 & StringTable.GetString(36888)
								Case ImportModels.ConditionFormat.ValuesOnly, ImportModels.ConditionFormat.Compact
									result = StringTable.GetString(37189) & result & StringTable.GetString(36888) & Trim(text1) & StringTable.GetString(37189) & Trim(text2) & condition.RangeValue2 & StringTable.GetString(36888)
							End Select

						End If
					Else
						' Only RangeValue2 is set, so the second operator leads and no combine
						' text appears.
						Select Case format
							Case ImportModels.ConditionFormat.Standard
								result = condition.VarName + text2
							Case ImportModels.ConditionFormat.Aligned
								result = ProgressReporter.FitWidth(condition.VarName, 20) + text2
							Case ImportModels.ConditionFormat.ValuesOnly, ImportModels.ConditionFormat.Compact
								result = Trim(text2)
						End Select
						result = result & condition.RangeValue2
					End If
				Else
					' With neither value set, the first operator is followed by the same
					' placeholder fragment as an incomplete list.
					Select Case format
						Case ImportModels.ConditionFormat.Standard
							result = condition.VarName + opText1 + StringTable.GetString(233983)
						Case ImportModels.ConditionFormat.Aligned
							result = ProgressReporter.FitWidth(condition.VarName, 20) + opText1 + StringTable.GetString(233983)
						Case ImportModels.ConditionFormat.ValuesOnly, ImportModels.ConditionFormat.Compact
							result = Trim(opText1) + StringTable.GetString(233983)
					End Select
				End If

			Case ImportModels.ConditionKind.Advanced
				Select Case format
					Case ImportModels.ConditionFormat.Standard
						result = condition.AdvancedString
					Case ImportModels.ConditionFormat.Aligned
						' Only Aligned replaces a blank or whitespace-only advanced string with a
						' fixed fallback. The other formats return it unchanged, even when it is
						' empty.
						If Trim(condition.AdvancedString) = "" Then
							result = StringTable.GetString(1344834)
						Else
							result = condition.AdvancedString
						End If
					Case ImportModels.ConditionFormat.ValuesOnly, ImportModels.ConditionFormat.Compact
						result = condition.AdvancedString
				End Select
		End Select

		Return result

	End Function

End Module
End Namespace
