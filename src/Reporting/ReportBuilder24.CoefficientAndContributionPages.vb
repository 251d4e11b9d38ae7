' Writes two paged tables from the shared model results: a coefficient table with standard errors
' and interval bounds, and a contribution table with overall and per-term statistics. Both methods
' follow the same order. Each one appends a note, sets the output width and registers a section
' entry. It then builds a column ruler and loops over term positions, reprinting the title and
' headings whenever _linesOnPage is zero. Rows go through the shared _rowValues buffer. The second
' table also overwrites _modelResults.df, and later readers of df will see that value.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24

    ''' <summary>
    ''' Row cell buffer passed to WriteCellRow. ReDim clears it for each row, so any cell a branch
    ''' skips prints empty, and index 0 is never filled here.
    ''' </summary>
    Dim _rowValues As Object()

Private Sub WriteFirstReportSection()

	Dim s As String
	Dim dblV() As Double
	Dim iCellCode() As Integer
	Dim LabRuler As ReportTypes.RulerType



	s = StringTable.GetString(1165530)

	NoteWriter.AppendText(_panelForm.RichTextBox_Notes, s)

	ReportSettings.PageLayout.OutputWidth = 7 + Me.ColumnOffset

	' Zero forces the title and heading block before the first row.
	_linesOnPage = 0
	ReportPrinter.AddSectionEntry(146, 3, _sectionIndex, _sectionLists)

	_header.FirstSectionTitle = 1

	' Entries line up by index with the dblV spacings below, giving each column its format code
	' from FmtV. Both arrays have nine entries, with index 0 set to zero.
	ReDim iCellCode(8)
	iCellCode(0) = 0
	iCellCode(1) = _modelResults.FmtV(0)
	iCellCode(2) = _modelResults.FmtV(1)
	iCellCode(3) = _modelResults.FmtV(10)
	iCellCode(4) = _modelResults.FmtV(1)
	iCellCode(5) = _modelResults.FmtV(1)
	iCellCode(6) = _modelResults.FmtV(0)
	iCellCode(7) = _modelResults.FmtV(0)
	iCellCode(8) = _modelResults.FmtV(0)

	' Relative column spacings. Column 2, at 1.8, gets the most room.
	ReDim dblV(8)
	dblV(0) = 0
	dblV(1) = 0.5
	dblV(2) = 1.8
	dblV(3) = 0.9
	dblV(4) = 0.9
	dblV(5) = 0.9
	dblV(6) = 0.9
	dblV(7) = 0.6
	dblV(8) = 0.7

	ReportPrinter.BuildRulerFromSpacing(LabRuler, DecimalPlaces, dblV, iCellCode)

	' Starts at Mdl.NoInt, so a nonzero value skips the leading positions. The array i maps each
	' loop position to the term index used for every Mat lookup.
	For LoopIndex = _modelResults.Mdl.NoInt To _modelResults.NAX

		_rowIndex = _modelResults.i(LoopIndex)

		' True on the first row and again after each page reset below, so every page repeats the
		' headings.
		If (Me._linesOnPage = 0) Then

			_header.TitleRuler = Me._rulers(2)
			ReportPrinter.WriteTitleBlock(_header)

			ReportPrinter.ApplyTabStops(Me._rulers(1), _header)
			ReportPrinter.ApplyFormatting(_header, 1, 1)

			ReportPrinter.WriteSectionTitle(s, 0, _header)

			ReportPrinter.ApplyTabStops(LabRuler, _header)
			ReportPrinter.ApplyFormatting(_header, 1, 0)
			ReportPrinter.WriteBlankLine(_header)

			ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) + _modelResults.ConfLevelStr + StringTable.GetString(29085), 0, StringTable.GetString(416393) + _modelResults.ConfLevelStr + StringTable.GetString(29085), 0, "", 0, _header)
			ReportPrinter.ApplyFormatting(_header, 1, 1)

			ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, "", 0, _header)
			ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(899615), 0, StringTable.GetString(899615), 0, "", 0, _header)
			ReportPrinter.ApplyFormatting(_header, 0, 0)

		End If

		Me._linesOnPage = Me._linesOnPage + 1

		' Cells 1 to 5 are the label, coefficient, standard error, and lower and upper bounds.
		ReDim _rowValues(5)

		_rowValues(1) = _modelResults.Mdl.XLab(Me._rowIndex)

		_rowValues(2) = ValueFormatter.FormatValue(_modelResults.Mat.Beta(Me._rowIndex), _modelResults.Fmt(1))
		_rowValues(3) = ValueFormatter.FormatValue(_modelResults.Mat.SeBeta(Me._rowIndex), _modelResults.Fmt(10))

		' Bounds are Beta minus or plus TTValue times SeBeta, and only when SeBeta is positive.
		' Beta 2.0, SeBeta 0.5 and TTValue 2.0 give 1.0 and 3.0. Otherwise cells 4 and 5 stay
		' empty.
		If (_modelResults.Mat.SeBeta(Me._rowIndex) > 0) Then

			_rowValues(4) = ValueFormatter.FormatValue(_modelResults.Mat.Beta(Me._rowIndex) - _modelResults.TTValue * _modelResults.Mat.SeBeta(Me._rowIndex), _modelResults.Fmt(1))
			_rowValues(5) = ValueFormatter.FormatValue(_modelResults.Mat.Beta(Me._rowIndex) + _modelResults.TTValue * _modelResults.Mat.SeBeta(Me._rowIndex), _modelResults.Fmt(1))

		End If

		ReportPrinter.WriteCellRow(5, _modelResults.SkipChars, _rowValues, DecimalPlaces, _header)

		' Fires on the last term or when the current page equals PageLimit. It writes a footnote
		' showing TTValue, closes the section and resets the line count so headings reprint.
		If (ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit) Or (Me.LoopIndex = _modelResults.NAX) Then

			_linesOnPage = 0

			ReportPrinter.WriteCells(StringTable.GetString(899630) + ValueFormatter.FormatValue(_modelResults.TTValue, _modelResults.Fmt(12)) + StringTable.GetString(198807), DecimalPlaces, _header)

			ReportPrinter.WriteSectionBreaks(_header)
			ReportPrinter.InsertPageBreakIfNeeded(_header)

		End If

	Next

End Sub
Private Sub WriteSecondReportSection()

	Dim dblV() As Double
	Dim iCellCode() As Integer
	Dim LabRuler As ReportTypes.RulerType


	NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(865430))

	ReportSettings.PageLayout.OutputWidth = 7 + Me.ColumnOffset

	_linesOnPage = 0

	' For example, N of 20 and NAX of 3 give df 16. This value feeds the per-term mean square
	' below.
	_modelResults.df = _modelResults.N - _modelResults.NAX - 1

	ReportPrinter.AddSectionEntry(147, 72, _sectionIndex, _sectionLists)

	_header.FirstSectionTitle = 1

	ReDim iCellCode(8)
	iCellCode(0) = 0
	iCellCode(1) = _modelResults.FmtV(0)
	iCellCode(2) = _modelResults.FmtV(2)
	iCellCode(3) = _modelResults.FmtV(6)
	iCellCode(4) = _modelResults.FmtV(12)
	iCellCode(5) = _modelResults.FmtV(8)
	iCellCode(6) = _modelResults.FmtV(8)
	iCellCode(7) = _modelResults.FmtV(8)
	iCellCode(8) = _modelResults.FmtV(8)

	ReDim dblV(8)
	dblV(0) = 0
	dblV(1) = 0.5
	dblV(2) = 2
	dblV(3) = 1
	dblV(4) = 1
	dblV(5) = 1
	dblV(6) = 1
	dblV(7) = 0.5
	dblV(8) = 0.5

	ReportPrinter.BuildRulerFromSpacing(LabRuler, DecimalPlaces, dblV, iCellCode)

	' Starts at 0 whatever NoInt is, so the summary row for term index 0 can appear.
	For LoopIndex = 0 To _modelResults.NAX
		_rowIndex = _modelResults.i(LoopIndex)

		If (Me._linesOnPage = 0) Then

			_header.TitleRuler = Me._rulers(2)
			ReportPrinter.WriteTitleBlock(_header)

			ReportPrinter.ApplyTabStops(Me._rulers(1), _header)
			ReportPrinter.ApplyFormatting(_header, 1, 1)

			ReportPrinter.WriteSectionTitle(StringTable.GetString(865430), 0, _header)

			ReportPrinter.ApplyTabStops(LabRuler, _header)

			ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(1113277), 0, _header)
			ReportPrinter.WriteRow("", 0, StringTable.GetString(650404), 0, StringTable.GetString(838557), 0, StringTable.GetString(862744), 0, StringTable.GetString(899426), 0, StringTable.GetString(1165619), 0, _header)
			ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(1165642), 0, StringTable.GetString(1165642), 0, StringTable.GetString(1165642), 0, StringTable.GetString(799954), 0, StringTable.GetString(1165661), 0, _header)
			ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(799963), 0, StringTable.GetString(1165686), 0, _header)
			ReportPrinter.ApplyFormatting(_header, 0, 0)

		End If

		Me._linesOnPage = Me._linesOnPage + 1
		ReDim _rowValues(6)

		' Term index 0 prints a fixed label with the overall RSquare and MSE instead of per-term
		' values.
		If (Me._rowIndex = 0) Then

			_rowValues(2) = ValueFormatter.FormatValue(_modelResults.RSquare, _modelResults.Fmt(2))
			_rowValues(3) = ValueFormatter.FormatValue(_modelResults.MSE, _modelResults.Fmt(6))
			_rowValues(1) = StringTable.GetString(862792)

		Else

			_rowValues(1) = _modelResults.Mdl.XLab(Me._rowIndex)

			' Derived cells are filled only when CheckMissing returns 0 for LastSS. Otherwise only
			' the label prints.
			If (MathHelper.CheckMissing(_modelResults.Mat.LastSS(Me._rowIndex))) = 0 Then

				' (SSModel - LastSS) / SSTotal. For example, SSModel 80, LastSS 70 and SSTotal 100
				' give 0.10.
				_rowValues(2) = ValueFormatter.FormatValue((_modelResults.SSModel - _modelResults.Mat.LastSS(Me._rowIndex)) / _modelResults.SSTotal, _modelResults.Fmt(2))
				' Same example with df 16: (100 - 80 + 70) / 17 is about 5.29.
				_rowValues(3) = ValueFormatter.FormatValue((_modelResults.SSTotal - _modelResults.SSModel + _modelResults.Mat.LastSS(Me._rowIndex)) / (_modelResults.df + 1.0), _modelResults.Fmt(6))

				If (_modelResults.MSE > 0) Then
					' (NAX - 1) plus TvBeta squared. NAX 3 and TvBeta 2 give 6. This cell is left
					' empty unless MSE is positive.
					_rowValues(4) = ValueFormatter.FormatValue((_modelResults.NAX - 1) + _modelResults.Mat.TvBeta(Me._rowIndex) * _modelResults.Mat.TvBeta(Me._rowIndex), _modelResults.Fmt(12))
				End If

				_rowValues(5) = ValueFormatter.FormatValue(_modelResults.Mat.TpBeta(Me._rowIndex), _modelResults.Fmt(8))

				If (_modelResults.Mat.vif(Me._rowIndex) > 0) Then
					' 1 - 1/vif, guarded against division by a zero vif. A vif of 4 gives 0.75.
					_rowValues(6) = ValueFormatter.FormatValue(1 - 1 / _modelResults.Mat.vif(Me._rowIndex), _modelResults.Fmt(8))
				End If

			End If

		End If

		ReportPrinter.WriteCellRow(6, _modelResults.SkipChars, _rowValues, DecimalPlaces, _header)

		' Unlike the first table, only the line reset and page break happen here. Section breaks
		' are written once, after the loop.
		If (ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit) Or (Me.LoopIndex = _modelResults.NAX) Then

			_linesOnPage = 0
			ReportPrinter.InsertPageBreakIfNeeded(_header)

		End If

	Next

	ReportPrinter.WriteSectionBreaks(_header)

End Sub
End Class
End Namespace
