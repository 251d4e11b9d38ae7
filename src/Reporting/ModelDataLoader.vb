' Builds one text line from a header and each covariate's name and formatted value for fit row r,
' or returns an empty string when the fit has no covariates.
Namespace Reporting
Partial Module ModelDataLoader

	Public Function FormatCovariateRow(ByRef r As Integer, ByRef PW As Analysis3.AnalysisData) As String

		Dim line, line2 As String
		Dim Temp As String
		Dim g As Integer, g2 As Integer

		If PW.Fit.COV.NumCovVars = 0 Then
			FormatCovariateRow = ""
			Exit Function
		Else ' Covariates
			line = ResourceStrings.GetText(902923)
	For g = 1 To PW.Fit.COV.NumCovVars
	' CovVarId maps covariate position g to the index into Vars that supplies the name.
	g2 = PW.Fit.COV.CovVarId(g)
	line2 = PW.Fit.Vars(g2).VarName & ResourceStrings.GetText(231553) & NumberFormatter.FormatValue(PW.Fit.COV.Value(r, g), PW.Fmt(8))
	Temp = line2
	' The separator goes only between entries, so covariates A, B, C give header, A, separator, B,
	' separator, C.
	If g = 1 Then
	  line = line & Temp
	Else
	  line = line & ResourceStrings.GetText(191313) & Temp
	End If
  Next g
  FormatCovariateRow = line

End If
End Function

End Module
End Namespace
