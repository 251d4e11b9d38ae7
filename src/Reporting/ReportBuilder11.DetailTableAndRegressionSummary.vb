' Writes two report sections from a regression result whose steps add or remove model terms: a
' detail table with one row per step, and a summary that builds the fitted equation as text. Both
' methods share the class's row and line counters, header, ruler array and section list. Each one
' appends its section text to the notes box and registers a section entry before printing.
' WriteDetailTable paginates itself by reprinting its headers whenever the line counter is back at
' zero. WriteRegressionSummary builds the whole equation string first and clears CurrentLabel
' after printing it.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder11

	Private Sub WriteDetailTable()
		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164936))
		' The output width grows with the number of steps, so five steps give a width of 12.
		ReportSettings.PageLayout.OutputWidth = 7 + _regressionResult.iPD
		_lineCount = 0
		ReportPrinter.AddSectionEntry(210, 210, _sectionIndex, _sections)
		_header.FirstSectionTitle = 1
		For _rowIndex = 1 To _regressionResult.iPD
			' The headers print on the first row and again after each reset below. With a page
			' limit of 50 and 120 steps, they print before rows 1, 51 and 101.
			If _lineCount = 0 Then
				_header.TitleRuler = _rulers(1)
				ReportPrinter.WriteTitleBlock(_header)
				ProgressReporter.DoEvents()
				ReportPrinter.ApplyTabStops(_rulers(1), _header)

				ReportPrinter.ApplyFormatting(_header, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, _header)
				' The seven tab positions line up with the seven cells that each WriteRow call
				' writes.
				ReportPrinter.SetRulerSixTabStops(_rulers(13), 7, 0.5, 1.5, 2.1, 2.6, 3.5, 3.6, 6, 0, 1, 1, 1, 1, 0, 0)
				ReportPrinter.ApplyTabStops(_rulers(13), _header)
				' This first header line fills only cells 3 and 4 and cells 6 and 7, each pair
				' with one shared string, above the per-column headings on the next line.
				ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, "", 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, _header)
				ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(650404), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, _header)

				ReportPrinter.ApplyFormatting(_header, 0, 0)
			End If
			_lineCount = _lineCount + (1)
			' ReDim empties all eight slots for every row. Cells this step doesn't set, such as 5
			' when SSTotal is zero or 7 when Action is 1, then print blank instead of keeping the
			' previous row's text.
			ReDim _rowValues(7)
			' The step number is offset by the intercept, so an Intercept of 1 numbers the first
			' row as step 0.
			_rowValues(1) = _rowIndex - _regressionResult.Mdl.Intercept
			If _regressionResult.PD(_rowIndex).Varin > 0 Then
				_rowValues(6) = _regressionResult.Mdl.Terms(_regressionResult.PD(_rowIndex).Varin).NameCase     'The incoming terms name
				If _rowIndex - _regressionResult.Mdl.Intercept = 0 Then      'If we are looking at the intercept, the term number for the incoming term is zero
					_rowValues(3) = CStr(0)
					_rowValues(4) = CStr(0)
				Else
					_rowValues(3) = _regressionResult.PD(_rowIndex).NumTerms
					_rowValues(4) = _regressionResult.PD(_rowIndex).MX
				End If
			Else
				' When a step has no incoming term, the name cell gets a fixed string, the count
				' cell 1 and the MX cell 0.
				_rowValues(6) = StringTable.GetString(387269)
				_rowValues(3) = 1
				_rowValues(4) = 0
			End If
			If _regressionResult.PD(_rowIndex).Action = 1 Then
				_rowValues(2) = StringTable.GetString(521946)
			Else
				_rowValues(2) = StringTable.GetString(951267)      'If the terms (inc or out) was moved out of the model put in that information
				_rowValues(7) = _regressionResult.Mdl.Terms(_regressionResult.PD(_rowIndex).VarOut).NameCase
			End If
			If _regressionResult.SSTotal > 0 Then _rowValues(5) = ValueFormatter.FormatValue(_regressionResult.PD(_rowIndex).R2, _regressionResult.Fmt(2))
			ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _zeroIndex, _rowValues(3), _zeroIndex, _rowValues(4), _zeroIndex, _rowValues(5), 0, _rowValues(6), _zeroIndex, _rowValues(7), _zeroIndex, _header) 'Place in table
			' The blank line ends a page block or the table. Because _lineCount is back at zero,
			' the next row reprints the headers.
			If _lineCount = ReportSettings.PageLayout.PageLimit Or _rowIndex = _regressionResult.iPD Then
				_lineCount = 0 ' Reset  and place line into document
				ReportPrinter.WriteBlankLine(_header)

			End If
		Next
	End Sub
	Private Sub WriteRegressionSummary()
		CurrentLabel = ""
		Dim Ruler As ReportTypes.RulerType
		Dim S As String
		For _rowIndex2 = _regressionResult.Mdl.NoInt To _regressionResult.NAX 'Loops from the NO intercept to the total number of terms 
			' i maps each position in the loop to a term index, and index 0 is taken as the
			' intercept.
			_rowIndex = _regressionResult.i(_rowIndex2)
			If _rowIndex = 0 Then
				'Check to see if no terms, then this is the intercept
				CurrentLabel = CStr(_regressionResult.Mat.Beta(_rowIndex))
			Else
				If Len(CurrentLabel) = 0 Then 'Added First term is blank
					CurrentLabel = _regressionResult.Mat.Beta(_rowIndex).ToString & StringTable.GetString(1082591) & _regressionResult.Mdl.XLab(_rowIndex)
				Else
					If _regressionResult.Mat.Beta(_rowIndex) >= 0 Then   'If positve, plus in between otherwise the negative sign
						CurrentLabel = CurrentLabel & StringTable.GetString(339469) & _regressionResult.Mat.Beta(_rowIndex).ToString & StringTable.GetString(1082591) & _regressionResult.Mdl.XLab(_rowIndex)
					Else
						' Abs leaves the sign to the separator string, so a coefficient of -1.2
						' prints as that separator followed by 1.2, not with a second minus.
						CurrentLabel = CurrentLabel & StringTable.GetString(1743) & Abs(_regressionResult.Mat.Beta(_rowIndex)).ToString & StringTable.GetString(1082591) & _regressionResult.Mdl.XLab(_rowIndex)
					End If
				End If
			End If
		Next

		S = StringTable.GetString(650234)
		NoteWriter.AppendText(_panel.RichTextBox_Notes, S)
		ReportSettings.PageLayout.OutputWidth = 8
		ReportPrinter.AddSectionEntry(153, 173, _sectionIndex, _sections)

		_header.FirstSectionTitle = 1
		_header.TitleRuler = _rulers(2)
		_lineCount = 0

		' Slot k of Fmt and slot k of W describe column k. Slot 0 is zero in both, and the widths
		' of columns 1 to 8 add up to 6.9.
		Dim Fmt(8) As Integer
		Dim W(8) As Double
		Fmt(0) = 0 : Fmt(1) = _regressionResult.FmtV(0) : Fmt(2) = _regressionResult.FmtV(1) : Fmt(3) = _regressionResult.FmtV(10) : Fmt(4) = _regressionResult.FmtV(2) : Fmt(5) = _regressionResult.FmtV(12) : Fmt(6) = _regressionResult.FmtV(8) : Fmt(7) = _regressionResult.FmtV(0)
		Fmt(8) = _regressionResult.FmtV(8)
		W(0) = 0 : W(1) = 0.5 : W(2) = 1.8 : W(3) = 0.9 : W(4) = 0.9 : W(5) = 0.8 : W(6) = 0.7 : W(7) = 0.6

		W(8) = 0.7

		ReportPrinter.BuildRulerFromSpacing(Ruler, _zeroIndex, W, Fmt)

		ReportPrinter.WriteTitleBlock(_header)
		ReportPrinter.ApplyTabStops(_rulers(1), _header)

		ReportPrinter.ApplyFormatting(_header, 1, 1)

		ReportPrinter.WriteSectionTitle(S, 0, _header)
		ReportPrinter.WriteBlankLine(_header)

		ReportPrinter.ApplyFormatting(_header, 0, 0)
		' The dependent variable's label goes on one line, with the assembled equation on the
		' next.
		ReportPrinter.WriteCells(_regressionResult.Mdl.VLab(_regressionResult.YPos) & StringTable.GetString(512827), 0, _header)
		ReportPrinter.WriteCells(CurrentLabel, 0, _header)
		ReportPrinter.WriteSectionBreaks(_header)
		' The label is cleared so that the next caller doesn't start from this equation.
		CurrentLabel = ""
	End Sub
End Class
End Namespace
