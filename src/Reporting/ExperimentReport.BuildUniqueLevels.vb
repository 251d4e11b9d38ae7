' Finds the distinct non-empty values in Bins for rows 1 to RowCountN, orders them with
' ColumnWriter.SortValues and stores each row's 1-based level position in GroupIndex. TrialCount
' ends as the level count, or 1 when ThirdFactorCount is zero.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ExperimentReport

	Private Sub BuildUniqueLevels()
		TrialCount = 0
		ReDim CurrentLevels(RowCountN)
		Dim d() As Integer
		If ThirdFactorCount > 0 Then
			For RowCounter = 1 To RowCountN
				If Bins(RowCounter) IsNot Nothing Then
					Current = Bins(RowCounter)
					Occurrences = TrialCount
					If Occurrences > 0 Then
						FactorCount = 0
						For Labels = 1 To Occurrences
							' FactorCount acts as a found flag; setting Labels to Occurrences ends
							' the search early.
							If Current = CurrentLevels(Labels) Then
								FactorCount = 1
								Labels = Occurrences
							End If
						Next
						If FactorCount = 0 Then
							Occurrences = Occurrences + 1
							CurrentLevels(Occurrences) = Current
							TrialCount = Occurrences
						End If
					Else
						TrialCount = 1
						CurrentLevels(1) = Current
					End If
				End If
			Next
			HighestBit = 0
			' HighestBit is the exponent when the level count is a power of two, else 0: 4 levels
			' give 2, 3 give 0.
			For Labels = 0 To TrialCount
				If 2 ^ Labels = TrialCount Then
					HighestBit = Labels
					Labels = TrialCount
				End If
			Next
			LastIndex = TrialCount - 1
		Else
			HighestBit = 0
			TrialCount = 1
		End If
		If ThirdFactorCount > 0 Then
			ReDim Order(TrialCount)
			ReDim d(TrialCount)
			For Labels = 1 To TrialCount
				Order(Labels) = CurrentLevels(Labels)
			Next
			' CurrentLevels is rebuilt through the indexes in d, so level numbers follow the
			' sorted order.
			ColumnWriter.SortValues(TrialCount, Order, d, ValueTypes(ThirdFactorCount))
			ReDim CurrentLevels(TrialCount)
			For Labels = 1 To TrialCount
				CurrentLevels(Labels) = Order(d(Labels))
			Next
			Order = Nothing
			Array.Clear(d, 0, d.Length)
			ReDim GroupIndex(RowCountN)
			For RowCounter = 1 To RowCountN
				If RowCounter Mod 20 = 0 Then
					ProgressReporter.DoEvents()
				End If
				For RepeatIndex = 1 To TrialCount
					If CurrentLevels(RepeatIndex) = Bins(RowCounter) Then
						GroupIndex(RowCounter) = RepeatIndex
						RepeatIndex = TrialCount
					End If
				Next
				' A row matching no level, such as one whose bin is Nothing, keeps 0 and stops the
				' build with an error message.
				If GroupIndex(RowCounter) = 0 Then
					ErrorMessage = StringTable.GetString(1020582)
					Exit Sub
				End If
			Next
		End If
	End Sub
End Class
End Namespace
