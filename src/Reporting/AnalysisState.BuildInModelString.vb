' Builds d.InModel by joining the names of variables 1 through NumXVars-1 with a string-table
' separator. MaxOrder sets how often each variable with Fixed = 1 is repeated: once at orders 0
' and 1, twice at 2, three times at 3 and four times at 4.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState

	Private Sub BuildInModelString(ByRef d As CategoryModels.MdlModelType)
		Dim i As Integer, k As Integer
		' The last variable slot is left out. If NumXVars is 1 or less, no loop runs and InModel
		' ends up empty.
		k = d.NumXVars - 1
		' A MaxOrder outside 0 to 4 leaves InModel unchanged.
		Select Case d.MaxOrder
			Case 0
				' The case is already chosen, so resetting 0 to 10000 still gives the plain name
				' list.
				If d.MaxOrder = 0 Then d.MaxOrder = 10000
				d.InModel = ""
				For i = 1 To k
					d.InModel = d.InModel & d.Vars(i).VarName
					If i < k Then d.InModel = d.InModel & StringTable.GetString(233995)
				Next i
			Case 1
				d.InModel = ""
				For i = 1 To k
					d.InModel = d.InModel & d.Vars(i).VarName
					If i < k Then d.InModel = d.InModel & StringTable.GetString(233995)
				Next i
			Case 2
				d.InModel = ""
				For i = 1 To k
					d.InModel = d.InModel & d.Vars(i).VarName
					' For example, A with Fixed = 1 followed by B, with k = 2, gives "A sep A sep
					' B".
					If d.Vars(i).Fixed = 1 Then d.InModel = d.InModel & StringTable.GetString(233995) & d.Vars(i).VarName
					If i < k Then d.InModel = d.InModel & StringTable.GetString(233995)
				Next i
			Case 3
				d.InModel = ""
				For i = 1 To k
					d.InModel = d.InModel & d.Vars(i).VarName
					If d.Vars(i).Fixed = 1 Then
						d.InModel = d.InModel & StringTable.GetString(233995) & d.Vars(i).VarName
						d.InModel = d.InModel & StringTable.GetString(233995) & d.Vars(i).VarName
					End If
					If i < k Then d.InModel = d.InModel & StringTable.GetString(233995)
				Next i
			Case 4
				d.InModel = ""
				For i = 1 To k
					d.InModel = d.InModel & d.Vars(i).VarName
					If d.Vars(i).Fixed = 1 Then
						d.InModel = d.InModel & StringTable.GetString(233995) & d.Vars(i).VarName
						d.InModel = d.InModel & StringTable.GetString(233995) & d.Vars(i).VarName
						d.InModel = d.InModel & StringTable.GetString(233995) & d.Vars(i).VarName
					End If
					' The trailing separator is skipped only after the last name.
					If i < k Then d.InModel = d.InModel & StringTable.GetString(233995)
				Next i
		End Select
	End Sub

End Class
End Namespace
