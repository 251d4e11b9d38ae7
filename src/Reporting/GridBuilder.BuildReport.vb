' Builds one report section from a grid, with the section entry, title and row and column layout
' chosen by a numeric form code. BuildReport resets the shared print settings in _printMode, then
' lets the Select Case set _columnCount and _rowCount2, and for some codes the _rowMap and
' ColumnOrder index arrays. It then writes the title to the notes box, fills the grid through
' Build and hands the counts to MatrixPrinter.PrintMatrix. The counts must be set by the Select
' Case before Build and the print block read them. Filling and printing happen only when
' _sampleCount2 is positive.
Namespace Reporting
    Partial Friend NotInheritable Class GridBuilder

        ''' <summary>
        ''' Print settings reused across calls; BuildReport resets them first so values from an
        ''' earlier section do not carry into this one.
        ''' </summary>
        Private _printMode As MatrixPrinter.MatPrintType
        ''' <summary>
        ''' Selects one of twelve layouts; any other value matches no case, so the counts and arrays
        ''' keep whatever they held before.
        ''' </summary>
        Private _formCode As Integer
        ''' <summary>
        ''' A value of 2 gives two header lines in the print; any other value gives one.
        ''' </summary>
        Private _headerMode As Integer
        ''' <summary>
        ''' Used only for form code 12, where it is appended to the section title.
        ''' </summary>
        Private _graphLabel As String

        Private Sub BuildReport()

            Call MatrixPrinter.ResetPrintType(_printMode)

            With _printMode
                ' Each case follows one pattern: code n registers the entry pair 97+n and 31+n and
                ' takes its title from Labels(31+n), so code 3 gives 100, 34 and Labels(34).
                Select Case _formCode
                    Case 1
                        Call ReportPrinter.AddSectionEntry(98, 32, SheetIndex, SectionLists)
                        .SectionTitle = Labels(32)
                        Call LoadPermutation()
                    Case 2
                        Call ReportPrinter.AddSectionEntry(99, 33, SheetIndex, SectionLists)
                        .SectionTitle = Labels(33)
                        Call LoadPermutation()
                    Case 3
                        Call ReportPrinter.AddSectionEntry(100, 34, SheetIndex, SectionLists)
                        .SectionTitle = Labels(34)
                        _columnCount = RowCount
                        ' Codes 3, 7 and 8 add one row beyond the sample count, while codes 4 and
                        ' 5 use the sample count alone.
                        _rowCount2 = _sampleCount2 + 1
                        Call ResetPermutations()
                    Case 4
                        Call ReportPrinter.AddSectionEntry(101, 35, SheetIndex, SectionLists)
                        .SectionTitle = Labels(35)
                        _columnCount = RowCount
                        _rowCount2 = _sampleCount2
                        Call CopyPermutation()
                    Case 5
                        Call ReportPrinter.AddSectionEntry(102, 36, SheetIndex, SectionLists)
                        .SectionTitle = Labels(36)
                        _columnCount = RowCount
                        _rowCount2 = _sampleCount2
                        Call CopyPermutation()
                    Case 6
                        Call ReportPrinter.AddSectionEntry(103, 37, SheetIndex, SectionLists)
                        .SectionTitle = Labels(37)
                        Call ResizeAndReset()
                    Case 7
                        Call ReportPrinter.AddSectionEntry(104, 38, SheetIndex, SectionLists)
                        .SectionTitle = Labels(38)
                        _columnCount = TotalRows
                        _rowCount2 = _sampleCount2 + 1
                        Call ResetPermutations()
                    Case 8
                        Call ReportPrinter.AddSectionEntry(105, 39, SheetIndex, SectionLists)
                        .SectionTitle = Labels(39)
                        _columnCount = TotalRows
                        _rowCount2 = _sampleCount2 + 1
                        Call ResetPermutations()
                    Case 9
                        Call ReportPrinter.AddSectionEntry(106, 40, SheetIndex, SectionLists)
                        .SectionTitle = Labels(40)
                        Call LoadPermutation()
                    Case 10
                        Call ReportPrinter.AddSectionEntry(107, 41, SheetIndex, SectionLists)
                        .SectionTitle = Labels(41)
                        _columnCount = RowCount
                        _rowCount2 = TotalRows
                        ' Both arrays are sized 0 To n and filled as identity maps from index 1,
                        ' with index 0 left unset; RowCount 3 gives ColumnOrder(1..3) = 1, 2, 3.
                        ReDim _rowMap(0 To _rowCount2)
                        ReDim ColumnOrder(0 To _columnCount)
                        For _columnIndex2 = 1 To _columnCount
                            ColumnOrder(_columnIndex2) = _columnIndex2
                        Next _columnIndex2
                        For _currentRow = 1 To _rowCount2
                            _rowMap(_currentRow) = _currentRow
                        Next _currentRow
                    Case 11
                        Call ReportPrinter.AddSectionEntry(108, 42, SheetIndex, SectionLists)
                        .SectionTitle = Labels(42)
                        Call ResizeAndReset()
                    Case 12
                        Call ReportPrinter.AddSectionEntry(109, 43, SheetIndex, SectionLists)
                        .SectionTitle = Labels(43) + StringTable.GetString(50054) + _graphLabel
                        ' The grid is square and one larger than TotalRows, with the last position
                        ' mapped to 0; TotalRows 4 gives ColumnOrder(1..5) = 1, 2, 3, 4, 0.
                        _columnCount = TotalRows + 1
                        _rowCount2 = _columnCount
                        ReDim _rowMap(0 To _rowCount2)
                        ReDim ColumnOrder(0 To _columnCount)
                        For _columnIndex2 = 1 To _columnCount
                            If _columnIndex2 < _columnCount Then
                                ColumnOrder(_columnIndex2) = _columnIndex2
                            Else
                                ColumnOrder(_columnIndex2) = 0
                            End If
                            ' Rows take the same order as columns, so both axes of the square grid
                            ' line up.
                            _rowMap(_columnIndex2) = ColumnOrder(_columnIndex2)
                        Next _columnIndex2
                End Select
            End With

            With Panel
                ' The title is always written to the notes, even when there are no samples to
                ' build.
                Call NoteWriter.AppendText(.RichTextBox_Notes, _printMode.SectionTitle)
                If _sampleCount2 > 0 Then Call Build()
            End With


            ' Output width is a fixed 8 plus the number of data rows, so 5 rows give a width of
            ' 13.
            ReportSettings.PageLayout.OutputWidth = 8 + _rowCount2

            _printMode.SkipTotal = 1
            _printMode.Page = Header.Ptt
            _printMode.Dbl = DecimalPlaces

            If _headerMode = 2 Then _printMode.NumHeaders = 2 Else _printMode.NumHeaders = 1
            _printMode.BoldHeaders = True
            _printMode.UnderlineHeaders = True

            _printMode.NumRows = _rowCount2  '  Data Rows to be entered on MatPrint.
            _printMode.NumColumns = _columnCount   '  Data Columns to be entered on MatPrint.
            _printMode.MaxRows = ReportSettings.PageLayout.PageLimit  '  Maximum Rows in the Output Matrix
            ' The column limit is fixed at 5, unlike the row limit, which comes from the page
            ' layout.
            _printMode.MaxColumns = 5
            _printMode.LabelRuler = _rulers(7)
            _printMode.DataRuler = _rulers(7)
            _printMode.RowsPerCell = 1  '  Used to have more rows per "Row Line" than labels.
            _printMode.UnderlineNextToLast = 0
            ' With no samples nothing is printed, although the print settings above are still
            ' filled in.
            If _sampleCount2 > 0 Then
                Call MatrixPrinter.PrintMatrix(_printMode, ResultGrid, Header)
            End If
        End Sub

    End Class
End Namespace
