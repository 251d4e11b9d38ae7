' Writes two per-record residual tables into the report document, one with the ResidM0 and ResidM
' values and one with the ResidC, ResidM and ResidD values, each paired with a text bar. Both
' routines follow the same path: they set the output width and register a section, then walk the
' records in stored or in Order sequence, filling _cellValues for each record and handing it to
' ReportPrinter.WriteRow. Before the first detail row a title block, section title and heading
' rows are written. Both reuse class-level fields for the loop indexes, cell buffer and line
' counter, so each resets _lineCount and FirstSectionTitle before its loop.
Namespace Reporting
Partial Friend NotInheritable Class CoxReportBuilder

#Region " Private Variables "

    ' Instance Variables

#End Region


#Region " Output Template Subroutines "

'   Routines in this part:
'       WriteResidualTable()
'       WriteCoxSnellDevianceTable()


'=======================================================================================================
'   Routine: WriteResidualTable()
'   Purpose: This section does the residual table.
'=======================================================================================================
    Private Sub WriteResidualTable()

        ' Width grows with the record count; for example, 25 rows gives an output width of 32.
        ReportSettings.PageLayout.OutputWidth = 7 + _analysis.RowCount
        ReportPrinter.AddSectionEntry(40, 40, _sectionCount, _sections)


        ' A zero line count makes the first pass through the loop write the title and heading
        ' block before the first detail row.
        _lineCount = 0
        _document.FirstSectionTitle = 1
        ' Rows are 1-based; with a RowCount of 0 the loop body never runs and only the section
        ' entry and trailing blank line are produced.
        For _rowIndex = 1 To _analysis.RowCount
            ' DoEvents runs only on rows 10, 20, 30 and so on, so a 25-row table calls it twice.
            If (_rowIndex Mod 10 = 0) Then ProgressReporter.DoEvents()
            ' When ReportOrder is 1, records print in stored order; otherwise the Order field of
            ' the record at position _rowIndex picks the record to print, so if _records(1).Order
            ' is 7, record 7 is printed first.
            If (_analysis.ReportOrder = 1) Then
                _rowIndex2 = _rowIndex
            Else
                _rowIndex2 = _records(_rowIndex).Order
            End If

            With _records(_rowIndex2)
                ' ReDim reallocates the buffer for every row so no value carries over from the
                ' previous record; index 0 and index 7 stay empty.
                ReDim _cellValues(7)
                _cellValues(1) = .Row
                ' Uncensored records (Censor = 0) get a marker string appended to their row label.
                If .Censor = 0 Then _cellValues(1) = _cellValues(1) & StringTable.GetString(433444)
                _cellValues(2) = (ValueFormatter.FormatValue(.Time, _labels(8)))
                _cellValues(3) = (ValueFormatter.FormatValue(.ResidM0, _labels(2)))
                ' The absolute value gives negative and positive residuals of equal size the same
                ' bar, scaled against the largest ResidM0 with 15 as the bar length argument.
                _cellValues(4) = ValueFormatter.FormatBar(Math.Abs(.ResidM0), _analysis.MaxResidM0, 15)
                _cellValues(5) = (ValueFormatter.FormatValue(.ResidM, _labels(2)))
                _cellValues(6) = ValueFormatter.FormatBar(Math.Abs(.ResidM), _model.MaxResidM, 15)
            End With


            ' ----------------------------------------------
            ' Print Output
            ' ----------------------------------------------
            If (_lineCount = 0) Then
                ' ----------------------------------------------
                ' Top of the Page
                ' ----------------------------------------------
                _document.TitleRuler = _rulers(6)
                ' The title block, section title and heading are written only while _lineCount is
                ' 0.
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)

                ' The same string goes both to the notes panel and to the section title.
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(876586))
                ReportPrinter.WriteSectionTitle(StringTable.GetString(876586), 0, _document)

                ReportPrinter.ApplyTabStops(_rulers(16), _document)

                ' ----------------------------------------------
                ' Heading
                ' ----------------------------------------------
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(958769), 0, "", 0, "", 0, "", 0, _document)
                ' The second heading row puts the same label over both residual value columns.
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(958778), 0, "", 0, StringTable.GetString(958778), 0, "", 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _analysis.TimeVariableName, 0, StringTable.GetString(57007), 0, "", 0, StringTable.GetString(57007), 0, "", 0, _document)

                ' Formatting moves from the 1, 1 setting used for the title to 0, 0 before the
                ' detail rows are written.
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
            ' ----------------------------------------------
            ' Detail Line
            ' ----------------------------------------------
            ReportPrinter.WriteRow(_cellValues(1), _numberFormat, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), _numberFormat, _cellValues(5), _numberFormat, _cellValues(6), _numberFormat, _document)


            ' Once the current page reaches PageLimit, every later row resets the count to 0, so
            ' the title and heading are written again before that row.
            _lineCount = _lineCount + 1
            If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then _lineCount = 0

        Next _rowIndex

        ' A blank line separates this table from whatever follows in the document.
        ReportPrinter.WriteBlankLine(_document)

        Return
    End Sub  'WriteResidualTable

'=======================================================================================================
'   Routine: WriteCoxSnellDevianceTable()
'   Purpose: This section does the residual table.
'=======================================================================================================
    Private Sub WriteCoxSnellDevianceTable()

        ReportSettings.PageLayout.OutputWidth = 7 + _analysis.RowCount
        ' The section entry uses 39 where the martingale-only table uses 40.
        ReportPrinter.AddSectionEntry(39, 39, _sectionCount, _sections)


        _lineCount = 0
        _document.FirstSectionTitle = 1
        For _rowIndex = 1 To _analysis.RowCount
            If (_rowIndex Mod 10 = 0) Then ProgressReporter.DoEvents()
            If (_analysis.ReportOrder = 1) Then
                _rowIndex2 = _rowIndex
            Else
                _rowIndex2 = _records(_rowIndex).Order
            End If

            With _records(_rowIndex2)
                ' Eight cells are needed here: row label, time, and three value-and-bar pairs for
                ' ResidC, ResidM and ResidD.
                ReDim _cellValues(8)
                _cellValues(1) = .Row
                If .Censor = 0 Then _cellValues(1) = _cellValues(1) & StringTable.GetString(433444)
                _cellValues(2) = (ValueFormatter.FormatValue(.Time, _labels(8)))
                _cellValues(3) = (ValueFormatter.FormatValue(.ResidC, _labels(2)))
                ' Each bar is scaled against the model's maximum for its own residual kind, so
                ' bars in different columns are not on a shared scale.
                _cellValues(4) = ValueFormatter.FormatBar(Math.Abs(.ResidC), _model.MaxResidC, 15)
                _cellValues(5) = (ValueFormatter.FormatValue(.ResidM, _labels(2)))
                _cellValues(6) = ValueFormatter.FormatBar(Math.Abs(.ResidM), _model.MaxResidM, 15)
                _cellValues(7) = (ValueFormatter.FormatValue(.ResidD, _labels(2)))
                _cellValues(8) = ValueFormatter.FormatBar(Math.Abs(.ResidD), _model.MaxResidD, 15)

            End With


            ' ----------------------------------------------
            ' Print Output
            ' ----------------------------------------------
            If (_lineCount = 0) Then
                ' ----------------------------------------------
                ' Top of the Page
                ' ----------------------------------------------
                _document.TitleRuler = _rulers(6)
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)

                ' Unlike the other table, the notes text and the section title come from different
                ' strings.
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(958799))
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865948), 0, _document)

                ReportPrinter.ApplyTabStops(_rulers(16), _document)

                ' ----------------------------------------------
                ' Heading
                ' ----------------------------------------------
                _headerRow = (New Object(8) {})
                _footerValues = (New Object(8) {})
                _footerValues(1) = StringTable.GetString(553675)
                _headerRow(2) = ""
                _footerValues(2) = _analysis.TimeVariableName
                _outputIndex = 3
                _headerRow(3) = StringTable.GetString(958920)
                _footerValues(3) = StringTable.GetString(57007)
                _headerRow(5) = StringTable.GetString(958778)
                _footerValues(5) = StringTable.GetString(57007)
                _headerRow(7) = StringTable.GetString(950567)
                _footerValues(7) = StringTable.GetString(57007)

                ' The two heading rows are written from the arrays, matching the eight detail
                ' columns one for one.
                ReportPrinter.WriteRow(_headerRow(1), 0, _headerRow(2), 0, _headerRow(3), 0, _headerRow(4), 0, _headerRow(5), 0, _headerRow(6), 0, _headerRow(7), 0, _headerRow(8), 0, _document)
                ReportPrinter.WriteRow(_footerValues(1), 0, _footerValues(2), 0, _footerValues(3), 0, _footerValues(4), 0, _footerValues(5), 0, _footerValues(6), 0, _footerValues(7), 0, _footerValues(8), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
           ' ----------------------------------------------
           ' Detail Line
           ' ----------------------------------------------
           ReportPrinter.WriteRow(_cellValues(1), _numberFormat, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), _numberFormat, _cellValues(5), _numberFormat, _cellValues(6), _numberFormat, _cellValues(7), _numberFormat, _cellValues(8), _numberFormat, _document)

            _lineCount = _lineCount + 1
            ' Same page-limit rule as the other table: at or past PageLimit each following row
            ' gets its own heading block.
            If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then _lineCount = 0

        Next _rowIndex

        ' Ends the table with a blank line.
        ReportPrinter.WriteBlankLine(_document)

        Return
    End Sub  'WriteCoxSnellDevianceTable

#End Region
End Class
End Namespace
