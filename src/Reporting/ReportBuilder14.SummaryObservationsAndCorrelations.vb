' Writes three report sections into the shared document: a per-variable summary table, a table of
' observations and a correlation matrix. Each method first appends a note to the panel's notes
' box, then registers a section entry and sets the page layout's output width. It then writes rows
' through ReportPrinter or hands a configured Table to MatrixPrinter, and ends with section
' breaks. All three share the builder's index fields, Table and _document, so each method
' overwrites loop and Table settings left by the one before.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14

#Region " MRPrint "

	Private Sub BuildSummaryPage()

		Dim FmtV() As Integer

		Dim i As Integer
		Dim PRRuler As ReportTypes.RulerType

		With _panel
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(576077))
			i = RegressionSolver.GetCount(_model.MC, 1, _model.Mdl.XLab, _model.SkipChars)
			' The output width is 7 plus the count that RegressionSolver.GetCount returns for the
			' MC variables.
			ReportSettings.PageLayout.OutputWidth = 7 + i
		End With

		ReportPrinter.AddSectionEntry(144, 6, _sectionIndex, _sectionLists)

		' A zero line count makes the first loop pass write the title block and column headings.
		_linesOnPage = 0

		_document.FirstSectionTitle = 1

		' FmtV and fmtWdth are paired by index when the ruler is built, so slot 0 has width 0.0
		' and format 0.
		ReDim FmtV(8)
		FmtV(0) = 0
		FmtV(1) = _model.FmtV(0)
		FmtV(2) = _model.FmtV(0)
		FmtV(3) = _model.FmtV(5)
		FmtV(4) = _model.FmtV(9)
		FmtV(5) = _model.FmtV(0)
		FmtV(6) = _model.FmtV(0)
		FmtV(7) = _model.FmtV(0)
		FmtV(8) = _model.FmtV(0)

		Dim fmtWdth() As Double = {0.0, 0.5, 2.0, 1.1, 1.1, 1.1, 1.1, 0.9, 0.7}

		ReportPrinter.BuildRulerFromSpacing(PRRuler, DoubleSpaced, fmtWdth, FmtV)

		For _rowIndex = 1 To _model.MC
			ReDim _rowValues(6)
			' Headings are written at the start and again after each page break, because both
			' leave _linesOnPage at 0.
			If (_linesOnPage = 0) Then
				_document.TitleRuler = _rulers(2)
				ReportPrinter.WriteTitleBlock(_document)
				ReportPrinter.ApplyTabStops(_rulers(1), _document)
				ReportPrinter.ApplyFormatting(_document, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(201097), 0, _document)
				ReportPrinter.ApplyTabStops(PRRuler, _document)
				ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, _document)
				ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(811639), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, _document)
				ReportPrinter.ApplyFormatting(_document, 0, 0)
			End If
			_rowValues(1) = _model.Mdl.XLab(_rowIndex)
			_rowValues(2) = _model.N
			_rowValues(3) = ValueFormatter.FormatValue(_model.Mat.Mean(_rowIndex), _model.Fmt(5))
			' IR and IC give the row and column of this variable's diagonal entry in Mat.AX.
			_varPointer = _model.IR(_rowIndex, _rowIndex)
			_columnIndex = _model.IC(_rowIndex, _rowIndex)
			' Standard deviation is sqrt(|AX| / (N - 1)), so AX = 36 with N = 10 gives sqrt(4) =
			' 2. If AX is not positive or N is 1 or less, -1.7E+308 is stored instead.
			If ((_model.Mat.AX(_varPointer, _columnIndex) > 0.0#) And (_model.N > 1)) Then
				_rowValues(4) = ValueFormatter.FormatValue(Math.Sqrt(Math.Abs(_model.Mat.AX(_varPointer, _columnIndex) / (_model.N - 1))), _model.Fmt(9))
			Else
				_rowValues(4) = -1.7E+308
			End If
			_rowValues(5) = _model.Mat.MinHold(_rowIndex)
			_rowValues(6) = _model.Mat.MaxHold(_rowIndex)
			ReportPrinter.WriteCellRow(6, _model.SkipChars, _rowValues, DoubleSpaced, _document)
			_linesOnPage += 1
			' A break happens only once the current page has reached the page limit and more rows
			' remain, so the last row never triggers one.
			If ((ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) And (_rowIndex < _model.MC)) Then
				_linesOnPage = 0
				ReportPrinter.InsertPageBreakIfNeeded(_document)
			End If
		Next

		ReportPrinter.WriteSectionBreaks(_document)

	End Sub

	Private Sub WriteObservationsTable()

		Dim MPRRuler As ReportTypes.RulerType

		Dim j As Integer

		With _panel
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164833))
		End With
		' When there are more observations than MaxRows, the note is still appended but no section
		' entry or table is produced.
		If (_model.Nobs > ReportSettings.MaxRows) Then
			Exit Sub
		End If
		ReportPrinter.AddSectionEntry(155, 115, _sectionIndex, _sectionLists)
		ReportSettings.PageLayout.OutputWidth = 4 + _model.Nobs
		MatrixPrinter.ResetPrintType(Table)
		Table.Page = _document.Ptt
		Table.SectionTitle = StringTable.GetString(1164864)
		Table.Dbl = DoubleSpaced
		' Only the first six column formats are set, all to Fmt(1).
		For _rowIndex = 1 To 6
			Table.ColFormat(_rowIndex) = _model.Fmt(1)
		Next
		Table.NumHeaders = 2
		Table.BoldHeaders = -1
		Table.SkipBlankLineAfterTitle = 1
		Table.UnderlineHeaders = -1
		Table.MatFormat = 1
		Table.NumRows = _model.Nobs
		Table.NumColumns = _model.NAX1 - _model.Mdl.NoInt
		Table.MaxRows = ReportSettings.PageLayout.PageLimit
		ProgressReporter.DoEvents()
		Table.MaxColumns = 5
		ReportPrinter.SetRulerSixTabStops(MPRRuler, 7, 0.5, 1.75, 3.0, 4.25, 5.5, 6.75, 7.0, 0, 1, 1, 1, 1, 1, 1)
		Table.LabelRuler = MPRRuler
		Table.DataRuler = MPRRuler
		Table.CornerText2 = StringTable.GetString(553675)
		ReDim _columnHeaders(_model.Nobs)
		For _rowIndex = 1 To _model.Nobs
			' Column headings are the absolute values of RowUsed, passed through Format with an
			' empty format string.
			_columnHeaders(_rowIndex) = Format(Math.Abs(_model.A.RowUsed(_rowIndex)), "")
		Next
		ReDim SideHeaders(_model.NAX1)
		ReDim RowNumbers(_model.NAX1)
		' The index map i picks the label for each of the NAX rows, and slot NAX1 gets a fixed
		' label below.
		For _rowIndex2 = 1 To _model.NAX
			_rowIndex = _model.i(_rowIndex2)
			SideHeaders(_rowIndex2) = _model.Mdl.XLab1(_rowIndex)
			RowNumbers(_rowIndex2) = _model.Mdl.XLab2(_rowIndex)
		Next
		SideHeaders(_model.NAX1) = StringTable.GetString(387269)
		' j is never assigned, so PrintMatrix receives 0 here, the same as in the correlation
		' call.
		MatrixPrinter.PrintMatrix(j, Table, _matrixValues, _columnHeaders, RowNumbers, SideHeaders, _document)
		ReportPrinter.WriteSectionBreaks(_document)

	End Sub

	Private Sub WriteCorrelationTable()

		Dim CorMRuler As ReportTypes.RulerType

		With _panel
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(625506))
		End With

		ReportPrinter.AddSectionEntry(156, 12, _sectionIndex, _sectionLists)

		ReportSettings.PageLayout.OutputWidth = 4 + _model.MC
		MatrixPrinter.ResetPrintType(Table)
		Table.Page = _document.Ptt
		Table.SectionTitle = StringTable.GetString(607769)
		Table.SkipBlankLineAfterTitle = 1
		Table.Dbl = DoubleSpaced
		Table.MaxColumns = 4
		' Formats are set only for the first MaxColumns (4) columns.
		For _rowIndex = 1 To Table.MaxColumns
			Table.ColFormat(_rowIndex) = _model.Fmt(2)
		Next
		Table.NumHeaders = 2
		Table.BoldHeaders = -1
		Table.UnderlineHeaders = -1
		Table.MatFormat = 0
		Table.NumRows = _model.MC
		Table.NumColumns = _model.MC
		Table.MaxRows = ReportSettings.PageLayout.PageLimit
		ReportPrinter.SetRulerSixTabStops(CorMRuler, 7, 0.5, 3.0, 4.25, 5.5, 6.75, 7.0, 7.5, 0, 1, 1, 1, 1, 1, 1)
		Table.LabelRuler = CorMRuler
		Table.DataRuler = CorMRuler
		' The correlation matrix is MC by MC and takes its labels from XLab, XLab2 and XLab1.
		MatrixPrinter.PrintMatrix(0, Table, _model.Mat.Corr, _model.Mdl.XLab, _model.Mdl.XLab2, _model.Mdl.XLab1, _document)
		ReportPrinter.WriteSectionBreaks(_document)

	End Sub

#End Region

End Class
End Namespace
