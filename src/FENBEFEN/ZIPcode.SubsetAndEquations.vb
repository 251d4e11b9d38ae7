' Writes two report sections. The first is a subset table with one row per model size k, showing
' log-likelihood, its share of the gain from a baseline to the maximum, and two deviance-style
' statistics. The second shows text equations for the zero-outcome and non-zero-outcome submodels,
' built from coefficients and variable labels. Both sections share the page state in _heading,
' _rulers, _rowValues and _linesOnPage, and print through ReportPrinter.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ZIPcode

#Region "procedures"
	''' <summary>
	''' Loops k from 1 to SSMaxVars, and stops early once k reaches NumActiveXs. The title and
	''' column headers are reprinted whenever _linesOnPage is zero.
	''' </summary>
	Private Sub WriteSubsetSection(ByRef d As ZIPRegSumType, ByRef e As ZIPSubModelType)
		Dim k, OverallStart As Integer
		Dim LogLikeInc0, LogLikeInc, Pct As Double
		'
		ReportSettings.PageLayout.OutputWidth = 9 + e.NumActiveXs
		_linesOnPage = 0
		ReportPrinter.AddSectionEntry(6, 6, _sectionTotal, _sectionLists)
		_heading.FirstSectionTitle = 1
		' With an intercept in submodel 0, columns 4 and 5 start at k = 2; without one, they start
		' at k = 1.
		OverallStart = 2
		If d.Mdl(0).Intercept = 0 Then
			OverallStart = 1
		End If
		For k = 1 To d.SSMaxVars
			If _linesOnPage = 0 Then
				_heading.TitleRuler = _rulers(1)
				ReportPrinter.WriteTitleBlock(_heading)
				ProgressReporter.DoEvents()
				ReportPrinter.ApplyTabStops(_rulers(1), _heading)
				ReportPrinter.ApplyFormatting(_heading, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, _heading)
				ReportPrinter.WriteBlankLine(_heading)
				ReportPrinter.ApplyTabStops(_rulers(8), _heading)
				ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(843027), 0, StringTable.GetString(1073079), 0, "", 0, "", 0, _heading)
				ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, StringTable.GetString(950567), 0, StringTable.GetString(1073094), 0, _heading)
				ReportPrinter.ApplyFormatting(_heading, 0, 0)
			End If
			_linesOnPage = _linesOnPage + 1
			' Redimensioning clears the previous row, so columns 4 and 5 print empty for k below
			' OverallStart.
			ReDim _rowValues(7)
			_rowValues(1) = k
			_rowValues(2) = ValueFormatter.FormatValue(SummaryRecords(k).LogLike, _formatStrings(6))
			' The sentinel stays when there is no intercept or when LogLikeMax does not exceed
			' LogLike0, which avoids a zero or negative denominator. Example: LogLike0 -100,
			' LogLikeMax -60 and a row value of -70 give 30/40 = 0.75.
			Pct = -1.7E+308
			If (d.Mdl(0).Intercept = 1) And (d.LogLikeMax > d.LogLike0) Then
				Pct = (SummaryRecords(k).LogLike - d.LogLike0) / (d.LogLikeMax - d.LogLike0)
			End If
			_rowValues(3) = ValueFormatter.FormatValue(Pct, _formatStrings(13))
			If (k >= OverallStart) Then
				LogLikeInc0 = 2.0 * (d.LogLikeMax - SummaryRecords(k).LogLike)
				' Example: LogLike -70 with NumXs 3 gives -2*(-73) = 146.
				LogLikeInc = -(2.0 * (SummaryRecords(k).LogLike - SummaryRecords(k).NumXs))
				_rowValues(4) = ValueFormatter.FormatValue(LogLikeInc0, _formatStrings(10))
				_rowValues(5) = ValueFormatter.FormatValue(LogLikeInc, _formatStrings(11))
			End If
			ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), PadWidth, _rowValues(3), PadWidth, _rowValues(4), PadWidth, _rowValues(5), PadWidth, _heading)
			' Resetting to zero at the page limit makes the next row start a new page header.
			If (_linesOnPage = ReportSettings.PageLayout.PageLimit) Then _linesOnPage = 0
			If (k = e.NumActiveXs) Then Exit For
		Next
		ReportPrinter.WriteSectionBreaks(_heading)
	End Sub
	''' <summary>
	''' Beta holds the submodel 0 coefficients at 1..t1, followed by the submodel 1 coefficients at
	''' t1+1..t1+t2.
	''' </summary>
	Private Sub WriteModelEquations(ByRef d As ZIPRegSumType, ByRef e As ZIPSubModelType)
		Dim i As Integer
		Dim s1, s2, pcts As String
		Dim t1, t2, t3 As Integer
		Dim tmp As Integer

		'Format Model Equations

		t1 = d.Mdl(0).NumXs
		t2 = d.Mdl(1).NumXs
		'Total Number of Independent Variables
		t3 = t1 + t2

		'Build eq for zero outcome
		s1 = ""
		For i = 1 To t1
			' An intercept coefficient is written alone, without a variable label.
			If (i = 1) And (d.Mdl(0).Intercept = 1) Then
				s1 = Trim(CStr(e.Beta(i)))
			Else
				pcts = d.Mdl(0).df(i).Label
				tmp = pcts.Count()
				' Drops the first three characters of the label, so each label must be at least
				' three characters long.
				pcts = VB.Right(pcts, tmp - 3)
				If Len(s1) = 0 Then
					s1 = Trim(CStr(e.Beta(i))) & StringTable.GetString(193246) & pcts
				Else
					' The separator is added only before non-negative coefficients; negative ones
					' already carry a minus sign from CStr.
					If e.Beta(i) >= 0.0# Then s1 = s1 & StringTable.GetString(959485)
					s1 = s1 & StringTable.GetString(50054) & Trim(CStr(e.Beta(i))) & StringTable.GetString(193246) & pcts
				End If
			End If
		Next i

		'Build eq for non-zero outcome
		s2 = ""
		' Same construction as the zero-outcome equation, with the Beta index shifted by t1.
		For i = 1 To t2
			If (i = 1) And (d.Mdl(1).Intercept = 1) Then
				s2 = Trim(CStr(e.Beta(i + t1)))
			Else
				pcts = d.Mdl(1).df(i).Label
				tmp = pcts.Count()
				pcts = VB.Right(pcts, tmp - 3)
				If Len(s2) = 0 Then
					s2 = Trim(CStr(e.Beta(i + t1))) & StringTable.GetString(193246) & pcts
				Else
					If e.Beta((i + t1)) >= 0.0# Then s2 = s2 & StringTable.GetString(959485)
					s2 = s2 & StringTable.GetString(50054) & Trim(CStr(e.Beta(i + t1))) & StringTable.GetString(193246) & pcts
				End If
			End If
		Next i

		'Print Model Equations
		ReportSettings.PageLayout.OutputWidth = 9
		_heading.TitleRuler = _rulers(4)
		ReportPrinter.WriteTitleBlock(_heading)
		ReportPrinter.ApplyTabStops(_rulers(1), _heading)
		ReportPrinter.ApplyFormatting(_heading, 1, 1)
		ReportPrinter.WriteSectionTitle(StringTable.GetString(1342322), 0, _heading)
		ReportPrinter.WriteBlankLine(_heading)
		ReportPrinter.WriteCells(StringTable.GetString(767356), 0, _heading)
		ReportPrinter.ApplyFormatting(_heading, 0, 0)

		' Both equations are wrapped in the same fixed prefix and suffix strings before printing.
		s1 = StringTable.GetString(959490) & s1 & StringTable.GetString(561758)
		ReportPrinter.WriteCells(s1, 0, _heading)
		ReportPrinter.WriteBlankLine(_heading)

		ReportPrinter.ApplyFormatting(_heading, 1, 1)
		ReportPrinter.WriteCells(StringTable.GetString(1342377), 0, _heading)
		ReportPrinter.ApplyFormatting(_heading, 0, 0)
		s2 = StringTable.GetString(959490) & s2 & StringTable.GetString(561758)
		ReportPrinter.WriteCells(s2, 0, _heading)
		ReportPrinter.WriteBlankLine(_heading)

		' Four fixed text lines follow the equations, before the section break.
		ReportPrinter.WriteCells(StringTable.GetString(959501), 0, _heading)
		ReportPrinter.WriteCells(StringTable.GetString(959542), 0, _heading)
		ReportPrinter.WriteCells(StringTable.GetString(959754), 0, _heading)
		ReportPrinter.WriteCells(StringTable.GetString(959952), 0, _heading)
		ReportPrinter.WriteSectionBreaks(_heading)

		s1 = ""
	End Sub
#End Region

End Class
End Namespace
