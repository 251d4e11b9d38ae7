' Adds one term built from g and i to the running total e, with d choosing the formula.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Module ReportWriter3

	Public Sub AccumulateTerm(ByRef d As Integer, ByRef e As Double, ByRef g As Double, ByRef i As Double)
		' If i is zero or negative, e is left unchanged and no division happens.
		If i > 0 Then
			Select Case d
				Case 0
					e = e + g / i / i
				Case 1
					If i > 1 Then
						e = e + g / i * ((i - g) / i) / i
					Else
						e = e + g / i / i
					End If
				Case Else
					If i > 1 Then
						' For example, g=2 and i=4 adds 0.5*(2/3)/4 ≈ 0.083. When i is 1 or less,
						' this case uses g/i/i.
						e = e + g / i * ((i - g) / (i - 1)) / i
					Else
						e = e + g / i / i
					End If
			End Select
		End If
	End Sub

End Module
End Namespace
