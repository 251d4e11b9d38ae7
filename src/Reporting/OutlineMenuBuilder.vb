' Joins an integer array into one string, placing a separator fetched from StringTable between
' values.
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Text
Imports System.Math

Namespace Reporting
Partial Module OutlineMenuBuilder

	Function JoinToString(ByVal d() As Integer) As String
		'used to create the combined code
		Dim joined As String
		Dim e As Integer
		Dim i As Integer

		joined = ""
		e = d.Length
		For i = 0 To e - 1
			' The first value starts the result, so separators appear only between values; an
			' empty array skips the loop and returns the initial value.
			If (i = 0) Then
				joined = d(i).ToString
			Else
				joined = joined & StringTable.GetString(37148) & d(i).ToString
			End If
		Next
		Return joined
	End Function

End Module
End Namespace
