Namespace Reporting
	Partial Class ModelSolver

		''' <summary>
		''' Reads the prior ratios of groupCount groups from text, a list of positive numbers, into
		''' ratios(1..groupCount), scaled to add up to 1; an empty list gives equal ratios. A list of
		''' another length or with a value that is not positive leaves errorMessage set to the list.
		''' </summary>
		Friend Shared Sub WriteRatios(ByVal text As String, ByVal groupCount As Integer, ByRef ratios() As Double, ByRef errorMessage As String)
			Dim parts() As String = Nothing
			Dim count As Integer = StringSplitter.SplitFields(Trim(text), parts)
			ReDim ratios(groupCount)
			Dim total As Double = 0
			For g As Integer = 1 To groupCount
				If count = 0 Then
					ratios(g) = 1
				ElseIf count = groupCount AndAlso IsNumeric(parts(g)) Then
					ratios(g) = MathHelper.ReadDouble(parts(g))
				End If
				If ratios(g) <= 0 Then
					errorMessage = text
					Exit Sub
				End If
				total += ratios(g)
			Next
			For g As Integer = 1 To groupCount
				ratios(g) /= total
			Next
		End Sub

		''' <summary>
		''' Writes the term list of a generated design into names (the numerator or the denominator
		''' list, names(1, design)). newDesign 1 counts a new design first; 0 writes the other part of
		''' the design just counted. The terms are the polynomial of degree termNumber: type 1 in
		''' predictor var1, types 2 and 3 in the pair var1, var2 or the triple var1 to var3 with their
		''' cross terms, type 4 in all chosen predictors with their cross terms, and type 5 the powers
		''' 1 to termNumber of each chosen predictor without cross terms. Terms are written as
		''' ParseDesign reads them (U to X, each followed by its power above 1).
		''' </summary>
		Private Sub AddTermName(ByVal termType As Integer, ByRef nameCount As Integer, ByVal newDesign As Integer, ByVal termNumber As Integer, ByVal var1 As Integer, ByVal var2 As Integer, ByVal var3 As Integer, ByVal var4 As Integer, ByRef names(,) As String)
			If newDesign = 1 Then nameCount += 1
			If nameCount > UBound(names, 2) Then
				ReDim Preserve Me._numNames(1, nameCount + Me._nameMax)
				ReDim Preserve Me._denNames(1, nameCount + Me._nameMax)
			End If

			Dim vars As New List(Of Integer)
			Select Case termType
				Case 1
					vars.Add(var1)
				Case 2
					vars.AddRange({var1, var2})
				Case 3
					vars.AddRange({var1, var2, var3})
				Case Else
					For v As Integer = 1 To Me._numIndep
						If Me._varNos(v) > 0 Then vars.Add(v)
					Next
			End Select

			Dim text As String = ""
			For degree As Integer = 1 To termNumber
				If termType = 5 Then
					For Each v As Integer In vars
						text &= " " & PowerTerm(v, degree)
					Next
				Else
					text &= TermsOfDegree(vars, 0, degree, "")
				End If
			Next
			names(1, nameCount) = Trim(text)
		End Sub

		''' <summary>Every product of vars(index) onward whose powers add up to degree, each after prefix.</summary>
		Private Shared Function TermsOfDegree(ByVal vars As List(Of Integer), ByVal index As Integer, ByVal degree As Integer, ByVal prefix As String) As String
			If index = vars.Count - 1 Then Return " " & prefix & PowerTerm(vars(index), degree)
			Dim text As String = ""
			For power As Integer = degree To 0 Step -1
				text &= TermsOfDegree(vars, index + 1, degree - power, prefix & PowerTerm(vars(index), power))
			Next
			Return text
		End Function

		Private Shared Function PowerTerm(ByVal variable As Integer, ByVal power As Integer) As String
			If power = 0 Then Return ""
			Return Chr(84 + variable) & If(power > 1, CStr(power), "")
		End Function

	End Class
End Namespace
