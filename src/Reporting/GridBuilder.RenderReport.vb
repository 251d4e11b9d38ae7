' Builds the grid headings and printed report for one analysis form, choosing labels, columns and
' cell values by the numeric form code held in `_formCode`. BuildColumnData fills row 1 and the
' corner cell of ResultGrid, and for form 12 also works out an agreement figure from the diagonal
' of CodeTable. SetTitleBlock fills the title lines on Header. RenderReport drives the printout:
' it sizes the page, then walks the data records, calls WriteHeaderRows before the first printed
' row of each page, and wraps each record's values over several lines through ReportPrinter.
Namespace Reporting
Partial Friend NotInheritable Class GridBuilder

    ''' <summary>
    ''' Writes one heading per column into row 1 of ResultGrid, columns 1 to `_columnCount`, then
    ''' sets the row-label corner cell and the column heading used by the printer.
    ''' </summary>
    Private Sub BuildColumnData()

        Me._columnIndex2 = 1

        Do While _columnIndex2 <= _columnCount

            Select Case _formCode
                Case 1, 2, 9 'Print variable name
                    ResultGrid(1, _columnIndex2 + 1 - 1) = RowNames(ColumnOrder(_columnIndex2))
                Case 3, 4, 5 'Print observation number
                    ResultGrid(1, _columnIndex2 + 1 - 1) = Labels(45) & Format(_columnIndex2)
                Case 6, 11 'Print variable value
                    ' For forms 6 and 11, every column but the last is headed by its value label,
                    ' and the last column gets a fixed label, so the last column is kept apart
                    ' from the value columns.
                    If _columnIndex2 < Me._columnCount Then
                        ResultGrid(1, _columnIndex2 + 1 - 1) = AltLabels(_columnIndex2)
                    Else
                        ResultGrid(1, _columnIndex2 + 1 - 1) = Labels(46)
                    End If
                Case 7, 8 'Print variable value
                    ResultGrid(1, _columnIndex2 + 1 - 1) = AltLabels(_columnIndex2)
                Case 10 'Print difference number
                    ResultGrid(1, _columnIndex2 + 1 - 1) = Labels(47) & Format(_columnIndex2)
                Case 12 ' Print variance contribution
                    If _columnIndex2 < Me._columnCount Then
                        ResultGrid(1, _columnIndex2 + 1 - 1) = AltLabels(_columnIndex2)
                    Else
                        ResultGrid(1, _columnIndex2 + 1 - 1) = Labels(4)
                    End If
            End Select

            _columnIndex2 = Me._columnIndex2 + 1
        Loop

        Select Case Me._formCode
            Case 1, 2, 9
                Me._printMode.ColumnHeading = Labels(13)
                ResultGrid(1, 0) = Me.Labels(13)
            Case 3, 4, 5
                ResultGrid(1, 0) = Labels(13)
                Me._printMode.ColumnHeading = Labels(48)
            Case 6, 11
                ResultGrid(1, 0) = Labels(13)
                Me._printMode.ColumnHeading = Me._graphLabel
            Case 7, 8
                ResultGrid(1, 0) = Labels(13)
                Me._printMode.ColumnHeading = Me._graphLabel
            Case 10 '  Examine number of differences
                ResultGrid(1, 0) = Me._graphLabel
                Me._printMode.ColumnHeading = Labels(49)
            Case 12 ' Examine Individual Variance Contribution
                Me._printMode.ColumnHeading = Labels(50)
                ResultGrid(1, 0) = Labels(51)
                ' Form 12 reuses `_printRows` as a running sum of the CodeTable diagonal, so it
                ' starts from zero here.
                Me._printRows = 0
                Me._printMode.Footer2 = Labels(52)
                Me._innerIndex = 0
                ' Appends the name of each active section to the footer, putting the separator
                ' string before every name after the first; `_innerIndex` only records whether a
                ' name has been written yet.
                For Me._sectionIndex = 1 To Me.SectionCount 'Print the variable that is being tested
                    If _activeFlags(Me._sectionIndex) <> 0 Then
                        If Me._innerIndex = 1 Then Me._printMode.Footer2 = Me._printMode.Footer2 + StringTable.GetString(191313)
                        Me._innerIndex = 1
                        Me._printMode.Footer2 = Me._printMode.Footer2 & RowNames(Me._sectionIndex)
                    End If
                Next Me._sectionIndex
                ' A footer longer than 70 characters is dropped rather than cut short.
                If Len(Me._printMode.Footer2) > 70 Then Me._printMode.Footer2 = ""
                ' Sums the diagonal cells 1 to TotalRows; CodeTable(0, 0) serves as the grand
                ' total in the lines below.
                For Me._sectionIndex = 1 To Me.TotalRows
                    Me._printRows = Me._printRows + CodeTable(Me._sectionIndex, Me._sectionIndex)
                Next Me._sectionIndex
                ' Example: total 100, TotalRows 4 and diagonal sum 70 give `_markStyle` 30,
                ' `_weightMean` 100 - 25 = 75, `_cursorX` 70 - 25 = 45 and `_weightSum` 45 / 75 =
                ' 0.6.
                Me._markStyle = CodeTable(0, 0) - Me._printRows
                Me._weightMean = CodeTable(0, 0) - (CodeTable(0, 0) / Me.TotalRows)
                Me._cursorX = Me._printRows - (CodeTable(0, 0) / Me.TotalRows)
                Me._weightSum = 0.0
                ' A zero or negative denominator leaves the figure at 0 instead of dividing.
                If Me._weightMean > 0 Then
                    Me._weightSum = Me._cursorX / Me._weightMean
                Else
                    Me._weightSum = 0.0
                End If
                Me._printMode.Footer1 = Labels(52) & Format(Me._weightSum, StringTable.GetString(1018856))
        End Select
    End Sub

    ''' <summary>
    ''' Sets the three title lines: the report title, the label and name of the current data set,
    ''' and a fixed caption followed by the import path; the third line is cleared.
    ''' </summary>
    Private Sub SetTitleBlock()
        Me.Header.Ptt.Title = Labels(1)
        Me.Header.Ptt.Line1a = Labels(2)
        Me.Header.Ptt.Line1b = RowNames(_dataSetIndex)
        Me.Header.Ptt.Line2a = StringTable.GetString(1018873)
        Me.Header.Ptt.Line2b = Me._importPath
        Me.Header.Ptt.Line3a = ""
        Me.Header.Ptt.Line3b = ""
    End Sub

    ''' <summary>
    ''' Starts a page of the table: writes the title block, adds the form's note to the notes box
    ''' and to the report, and then prints the column-heading rows. It relies on `_dashStyle` and
    ''' `_printQuality`, which RenderReport sets before calling it.
    ''' </summary>
    Private Sub WriteHeaderRows()

        Me.Header.TitleRuler = Me._rulers(6)
        Call ReportPrinter.WriteTitleBlock(Me.Header) 'Initialize Table
        Call ReportPrinter.ApplyTabStops(Me._rulers(1), Me.Header)
        Call ReportPrinter.ApplyFormatting(Me.Header, 1, 1)
        Call NoteWriter.AppendText(Me.Panel.RichTextBox_Notes, Me.Labels(_formCode + 40))
        Call ReportPrinter.WriteSectionTitle(Me.Labels(_formCode + 40), 0, Me.Header) 'Print Notes

        ' Forms up to 14 get an extra labelled row and use different tab rulers, because their
        ' rows have two value columns before the wrapped cells instead of one.
        If Me._formCode <= 14 Then
            Call ReportPrinter.ApplyTabStops(Me._rulers(14), Me.Header)
            Call ReportPrinter.WriteCells("", 0, Me.Labels(58), 0, Me.Header)
            Call ReportPrinter.ApplyTabStops(Me._rulers(5), Me.Header)
        Else
            Call ReportPrinter.ApplyTabStops(Me._rulers(16), Me.Header)
        End If

        Me._activeRow = 0
        ' Each heading cell is numbered by its position. Cells wrap every `_dashStyle` cells: for
        ' example, 20 cells with `_dashStyle` 8 print as lines of 8, 8 and 4.
        For Me._sectionIndex = 1 To Me._printQuality
            'Print the Value and Ptt Value for the current line
            If Me._activeRow = 0 Then
                ' Only the first line carries the leading captions; continuation lines get blank
                ' cells in the same places so the wrapped cells stay under the same tab stops.
                If Me._sectionIndex = 1 Then
                    Call ReportPrinter.AppendSectionHeader(0, Me.Labels(59), 0, Me.Header)
                    If Me._formCode <= 14 Then
                        Call ReportPrinter.AppendSectionHeader(1, Me.Labels(51), 0, Me.Header)
                        Call ReportPrinter.AppendSectionHeader(1, Me.Labels(50), 0, Me.Header)
                    Else
                        Call ReportPrinter.AppendSectionHeader(1, Me._graphLabel, 0, Me.Header)
                    End If
                Else
                    Call ReportPrinter.AppendSectionHeader(0, "", 0, Me.Header)
                    Call ReportPrinter.AppendSectionHeader(1, "", 0, Me.Header)
                    If Me._formCode <= 14 Then
                        Call ReportPrinter.AppendSectionHeader(1, "", 0, Me.Header)
                    End If
                End If
            End If
            Me._activeRow = Me._activeRow + 1
            ' An index of 2 ends the printed line. This happens at the last cell and whenever a
            ' line fills up; resetting `_activeRow` to 0 then makes the next cell start a new line
            ' with its leading cells.
            If Me._sectionIndex = Me._printQuality Then
                _activeIndex = 2
            ElseIf Me._activeRow = Me._dashStyle Then
                _activeIndex = 2
                Me._activeRow = 0
            Else
                _activeIndex = 1
            End If

            Select Case Me._formCode
                Case 13, 14
                    Me._activeItem = Labels(67) & Format(Me._sectionIndex)
                Case Else
                    Me._activeItem = Labels(6) & Format(Me._sectionIndex)
            End Select

            Call ReportPrinter.AppendSectionHeader(Me._activeIndex, Me._activeItem, 0, Me.Header)

        Next Me._sectionIndex

        ' Turns off the formatting that was switched on after the title block.
        Call ReportPrinter.ApplyFormatting(Me.Header, 0, 0)

    End Sub

    ''' <summary>
    ''' Prints one block per data record. Each block has a record-number cell, one or two
    ''' value-label cells, and `_printQuality` value cells wrapped the same way as the header rows.
    ''' </summary>
    Private Sub RenderReport()

        ' With no samples nothing is printed, and the page settings stay as they were.
        If Me._sampleCount2 = 0 Then Exit Sub
        ' Form 13 sizes the output width from `_markStyle`. The other forms size it from the
        ' record count, and give up when there are more records than ReportSettings.MaxRows.
        If Me._formCode = 13 Then
            ReportSettings.PageLayout.OutputWidth = 7 + Me._markStyle
        ElseIf Me._rowCount > ReportSettings.MaxRows Then
            Exit Sub
        Else
            ReportSettings.PageLayout.OutputWidth = 7 + Me._rowCount
        End If
        ' Form 17 prints one value cell per row and registers section entry 57. All other forms
        ' print one cell per TotalRows entry and register entry 56.
        If Me._formCode = 17 Then
            Me._printQuality = Me.RowCount
            Call ReportPrinter.AddSectionEntry(57, 57, Me.SheetIndex, Me.SectionLists)
        Else
            Me._printQuality = Me.TotalRows
            Call ReportPrinter.AddSectionEntry(56, 56, Me.SheetIndex, Me.SectionLists)
        End If
        ' Eight cells per printed line; WriteHeaderRows and the loop below both wrap on this
        ' value.
        Me._dashStyle = 8
        ReDim Me._pointValues(TotalRows)
        Me._linesOnPage = 0
        Me.Header.FirstSectionTitle = 1

        ' `_ruleSetIndex` 0 means print the record. Form 13 prints a record only when its two
        ' values differ and the first is positive; every other form prints every record.
        For Me._currentRow2 = 1 To Me._rowCount 'Check for Difference and skip if equal
            If Me._formCode = 13 Then
                Me._ruleSetIndex = 1
                If _dataRecords(Me._currentRow2).Value1 <> _dataRecords(Me._currentRow2).Value2 Then
                    If _dataRecords(Me._currentRow2).Value1 > 0 Then
                        Me._ruleSetIndex = 0
                    End If
                End If
            Else
                Me._ruleSetIndex = 0
            End If
            If Me._ruleSetIndex = 0 Then 'Reinitialize Table
                ' Headings are written before the first printed record and again after each page
                ' reset further down.
                If Me._linesOnPage = 0 Then Call WriteHeaderRows()
                Me._linesOnPage = Me._linesOnPage + 1
                ' Forms up to 14 get their cell values from ProcessSegment. Later forms read the
                ' record and fill `_pointValues` through ComputePointValues.
                If Me._formCode <= 14 Then
                    If Me._sampleCount2 > 0 Then Call ProcessSegment()
                Else
                    Call CellWriter.ReadRecord(_dataRecords(Me._currentRow2).RecordNumber, Me._dataSetIndex, Me._valueTypes, Me._valueObjects, Me._recordFlag)
                    Call ComputePointValues()
                End If
                Me._activeRow = 0
                For Me._sectionIndex = 1 To Me._printQuality
                    If Me._activeRow = 0 Then 'Print the Value and Ptt Value for the current line
                        If Me._sectionIndex = 1 Then
                            Call ReportPrinter.AppendSectionHeader(0, _dataRecords(Me._currentRow2).RecordNumber, 0, Me.Header)
                            ' Value labels are cut to nine characters so they fit their tab
                            ' column.
                            Call ReportPrinter.AppendSectionHeader(1, Left(Me.AltLabels(_dataRecords(Me._currentRow2).Value1), 9), 0, Me.Header) 'Value1
                            If Me._formCode <= 14 Then
                                Call ReportPrinter.AppendSectionHeader(1, Left(Me.AltLabels(_dataRecords(Me._currentRow2).Value2), 9), 0, Me.Header) 'Value2
                            End If
                        Else
                            Call ReportPrinter.AppendSectionHeader(0, "", 0, Me.Header)
                            Call ReportPrinter.AppendSectionHeader(1, "", 0, Me.Header)
                            If Me._formCode <= 14 Then
                                Call ReportPrinter.AppendSectionHeader(1, "", 0, Me.Header)
                            End If
                        End If
                    End If
                    Me._activeRow = Me._activeRow + 1
                    If Me._sectionIndex = Me._printQuality Then
                        _activeIndex = 2
                    ElseIf Me._activeRow = Me._dashStyle Then
                        _activeIndex = 2
                        Me._activeRow = 0
                    Else
                        _activeIndex = 1
                    End If

                    ' Forms 13 and 14 print factor weights scaled by 100. Form 15 prints the point
                    ' value as it is, and forms 16 and 17 print it formatted.
                    Select Case Me._formCode
                        Case 13, 14
                            Me._activeItem = ValueFormatter.FormatValue((_factorWeights(Me._sectionIndex) * 100), StringTable.GetString(1018898)) 'Output the Value
                        Case 15
                            Me._activeItem = Me._pointValues(Me._sectionIndex)
                        Case 16, 17
                            Me._activeItem = ValueFormatter.FormatValue(Me._pointValues(Me._sectionIndex), StringTable.GetString(892374))
                    End Select

                    Call ReportPrinter.AppendSectionHeader(Me._activeIndex, Me._activeItem, Me.DecimalPlaces, Me.Header)


                Next Me._sectionIndex
            End If
            ' Clearing `_linesOnPage` makes the next printed record start with fresh header rows.
            ' This happens once the page limit is reached, and also on the last record.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Or Me._currentRow2 = Me._rowCount Then
                Me._linesOnPage = 0
            End If
        Next Me._currentRow2
        ' Ends the report with a blank line after the last block.
        Call ReportPrinter.WriteBlankLine(Me.Header)
    End Sub

End Class
End Namespace
