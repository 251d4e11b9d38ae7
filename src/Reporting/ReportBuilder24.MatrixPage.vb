' Builds a four-column matrix page from one of two value series and writes a titled header block
' above the report. FillMatrixPage picks either CorrEv or AxxEv by _reportMode and fills
' CorrelationTable with four figures per row: the value, its percent of the series total, the
' running cumulative percent, and the first row's value divided by this row's value. It then
' passes the table, labels and PrintFormat to MatrixPrinter.PrintMatrix. ShowTitle writes the
' title, a section title and two heading rows. Both routines write through the shared _header.
Namespace Reporting
Partial NotInheritable Class ReportBuilder24

#Region "Classes and Structures"

#End Region

#Region "Print Subroutines"

	Private Sub FillMatrixPage()

		Dim TmpRlr As ReportTypes.RulerType
		Dim J, M As Integer
		With _panelForm
			Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(608804))
		End With
		ReportSettings.PageLayout.OutputWidth = _modelResults.NAX1 + 4
		' The reset comes before every PrintFormat assignment below, so each page starts from
		' freshly reset settings.
		Call MatrixPrinter.ResetPrintType(PrintFormat)
		PrintFormat.Page = _header.Ptt
		' Mode 1 prints NAX rows and registers section entry 86/73; any other mode prints NAX + 1
		' rows under entry 87/160.
		If _reportMode = 1 Then 'Correlations
			SectionCount = _modelResults.NAX
			PrintFormat.SectionTitle = StringTable.GetString(862864)
			J = 86
			M = 73
			Call ReportPrinter.AddSectionEntry(J, M, _sectionIndex, _sectionLists)
		Else
			PrintFormat.SectionTitle = _labelTexts(160)
			J = 87
			M = 160
			Call ReportPrinter.AddSectionEntry(J, M, _sectionIndex, _sectionLists)
			SectionCount = _modelResults.NAX + 1
		End If
		PrintFormat.NumRows = SectionCount
		PrintFormat.Dbl = DecimalPlaces
		PrintFormat.NumColumns = 4
		PrintFormat.MaxRows = ReportSettings.PageLayout.PageLimit
		PrintFormat.MaxColumns = 4
		PrintFormat.ColFormat(1) = _modelResults.Fmt(3)
		PrintFormat.ColFormat(2) = _modelResults.Fmt(7)
		PrintFormat.ColFormat(3) = _modelResults.Fmt(7)
		PrintFormat.ColFormat(4) = _modelResults.Fmt(7)
		PrintFormat.NumHeaders = 2
		PrintFormat.BoldHeaders = -1
		PrintFormat.UnderlineHeaders = -1
		PrintFormat.MatFormat = 1
		Call ReportPrinter.SetRulerSixTabStops(TmpRlr, 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.5, 6.5, 0, 1, 1, 1, 1, 1, 1)
		PrintFormat.LabelRuler = TmpRlr
		PrintFormat.DataRuler = TmpRlr
		PrintFormat.CornerText2 = StringTable.GetString(808514)
		ReDim _footerLabels(4), RowSubLabels(4)
		_footerLabels(2) = StringTable.GetString(821283)
		_footerLabels(3) = StringTable.GetString(802546)
		_footerLabels(4) = StringTable.GetString(852012)
		RowSubLabels(1) = StringTable.GetString(805030)
		RowSubLabels(2) = StringTable.GetString(804509)
		RowSubLabels(3) = StringTable.GetString(804509)
		RowSubLabels(4) = StringTable.GetString(131302)
		' Rows and columns are filled from index 1, so index 0 of each array stays unused.
		ReDim ColumnLabels(SectionCount)
		ReDim CorrelationTable(SectionCount, 4)
		' _gridSpacing holds the sum of the chosen series and becomes the denominator for the
		' percent columns.
		_gridSpacing = 0
		For _rowIndex = 1 To SectionCount
			If _reportMode = 1 Then
				_gridSpacing += _modelResults.Mat.CorrEv(_rowIndex)
			Else
				_gridSpacing += _modelResults.Mat.AxxEv(_rowIndex)
			End If
		Next _rowIndex
		_cumulativePercent = 0
		_maxValue = 1
		For _rowIndex = 1 To SectionCount
			ColumnLabels(_rowIndex) = Format(_rowIndex, "")
			If _reportMode = 1 Then
				CorrelationTable(_rowIndex, 1) = _modelResults.Mat.CorrEv(_rowIndex)
			Else
				CorrelationTable(_rowIndex, 1) = _modelResults.Mat.AxxEv(_rowIndex)
			End If
			' When the total is not positive, columns 2 and 3 keep the zeros left by the ReDim.
			If _gridSpacing > 0 Then
				' With values 4, 3 and 1, the total is 8, so the percents are 50, 37.5 and 12.5
				' and the cumulative column reads 50, 87.5 and 100.
				CorrelationTable(_rowIndex, 2) = CorrelationTable(_rowIndex, 1) / _gridSpacing * 100
				_cumulativePercent += CorrelationTable(_rowIndex, 2)
				CorrelationTable(_rowIndex, 3) = _cumulativePercent
			End If
			' Column 4 is the first value divided by this one, so 4 / 1 gives 4; a zero or
			' negative value gets 9999.9999 instead.
			If CorrelationTable(_rowIndex, 1) > 0 Then
				CorrelationTable(_rowIndex, 4) = CorrelationTable(1, 1) / CorrelationTable(_rowIndex, 1)
			Else
				CorrelationTable(_rowIndex, 4) = 9999.9999
			End If
			If CorrelationTable(_rowIndex, 4) > _maxValue Then _maxValue = CorrelationTable(_rowIndex, 4)
		Next _rowIndex
		' The footer depends on the largest column 4 ratio, which starts at 1: one text for 1000
		' or more (including any 9999.9999 row), one for 100 or more, and one otherwise.
		If _maxValue >= 1000 Then
			PrintFormat.Footer1 = StringTable.GetString(852388)
		ElseIf _maxValue >= 100 Then
			PrintFormat.Footer1 = StringTable.GetString(852232)
		Else
			PrintFormat.Footer1 = StringTable.GetString(852086)
		End If
		J = 0
		Call MatrixPrinter.PrintMatrix(J, PrintFormat, CorrelationTable, ColumnLabels, _footerLabels, RowSubLabels, _header)
		Call ReportPrinter.WriteBlankLine(_header)

	End Sub

	Private Sub ShowTitle(ByVal Title As String)

		Dim XX As ReportTypes.RulerType
		' XX lays out the heading columns; _rulers(1) governs the section title first, then XX
		' takes over for the two heading rows.
		Call ReportPrinter.SetRulerSixTabStops(XX, 7, 0.5, 3.1, 3.2, 5.35, 6.7, 6.75, 7, 0, 1, 0, 1, 1, 1, 1)
		_header.TitleRuler = _rulers(2)
		Call ReportPrinter.WriteTitleBlock(_header)
		Call ReportPrinter.ApplyTabStops(_rulers(1), _header)
		' Formatting is set with 1, 1 for the title and headings, then reset with 0, 0 once the
		' header rows are written.
		Call ReportPrinter.ApplyFormatting(_header, 1, 1)
		Call ReportPrinter.WriteSectionTitle(Title, 0, _header)
		Call ReportPrinter.WriteBlankLine(_header)
		Call ReportPrinter.ApplyTabStops(XX, _header)
		Call ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, _header)
		Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _header)
		Call ReportPrinter.ApplyFormatting(_header, 0, 0)

	End Sub

#End Region

End Class
End Namespace
