' Prints tables of numbers or objects through ReportPrinter, and supplies the 1-based Double
' matrix arithmetic those tables are computed with. The main path starts in PrintMatrix(title,
' ...) or PrintMatrixWithLabels, which load a MatrixSource. PrintMatrixData turns that source into
' MatPrintType and MatPrintExtraType settings, and FillMatrixCells builds one Object grid with
' header rows 0 and 1 and heading column 0. PrintMatrix(pt, extra, table, he) then measures the
' columns, fits them with LayoutColumnRulers and writes each chunk through WriteMatrixRow. The
' older PrintMatrix(printKind, ...) and the writers inside MatPrintType page a Double, String or
' Object array by MaxRows and MaxColumns, and can read packed symmetric storage through
' MapToBlockIndex. Most arithmetic routines index from 1 and allocate their outputs with ReDim, so
' their sums start from zero.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace Reporting
    Partial Friend Module MatrixPrinter
        'Procedure which calculates the subscript used in the packed symmetric
        'storage scheme.
        'This calculation is only meaningful when the index is one of the two lower
        'triangle subscript pairs (row, col) or (col, row).
        Public Sub MapToBlockIndex(ByRef row As Integer, ByRef col As Integer, ByRef block As Integer, ByRef offset As Integer)
            ' Works by value only: the packed index, the block and the offset are computed from
            ' row and col alone, with no array access, so any caller can use the result to read
            ' its own block-structured array.
            Dim index As Integer

            ' The swap puts both (row, col) and (col, row) of a symmetric matrix on the same
            ' packed element: (3, 2) and (2, 3) both give (9 - 3) \ 2 + 2 = 5. row * row is
            ' Integer arithmetic, so subscripts must stay below 46341.
            If row >= col Then ' Lower triangle
                index = ((row * row) - row) \ 2 + col
            Else
                index = ((col * col) - col) \ 2 + row
            End If

            ' Example: index 5 gives block Int(5 / 32000) = 0 and offset 5 + 1 = 6, then block 1.
            ' Index 32000 gives block 2 and offset 1, while index 31999 stays in block 1 at offset
            ' 32000.
            block = CInt(VB.Int(index / 32000))
            offset = index + 1 - (block * 32000)
            ' block is returned 1-based: indexes 1 to 31999 fall in block 1 and indexes 32000 to
            ' 63999 fall in block 2.
            block = block + 1

        End Sub

        ''' <summary>
        ''' Uses the same packing arithmetic as MapToBlockIndex inside a Try block, so any failure,
        ''' such as Integer overflow from a large subscript, becomes ReportSettings.ErrorMessage
        ''' plus Err.Raise(32002) for the caller's error handler.
        ''' </summary>
        Public Sub MapToBlockIndexChecked(ByRef row As Integer, ByRef col As Integer, ByRef block As Integer, ByRef offset As Integer)
            Try
                Dim index As Integer

                If row >= col Then
                    ' Lower triangle
                    index = ((row * row) - row) \ 2 + col
                Else
                    index = ((col * col) - col) \ 2 + row
                End If

                block = CInt(VB.Int(index / 32000))
                offset = index + 1 - (block * 32000)
                block = block + 1

                If block > 1 Then
                    offset = 32000
                End If
            Catch ex As Exception
                ' The message comes from StringTable entry 553525. It is set before the raise, so
                ' a handler of error 32002 can read it.
                ReportSettings.ErrorMessage = StringTable.GetString(553525)
                Err.Raise(32002)
            End Try
        End Sub

        ''' <summary>
        ''' Both triangles are read from source, as source(row, col) and source(col, row), so source
        ''' must already hold both. upper must not exceed size, because result(col, row) uses col as
        ''' a row subscript. ReDim discards whatever result held, so row 0 and column 0 stay zero.
        ''' </summary>
        Public Sub CopySymmetricMatrix(ByRef size As Integer, ByRef upper As Integer, ByRef source As Double(,), ByRef result As Double(,))
            'Copies a symmetric matrix into the standard square form, duplicating
            'the triangle above the diagonal into the triangle below it.

            Dim row, col As Integer

            ReDim result(size, upper)

            For row = 1 To size
                result(row, row) = source(row, row)
                For col = row + 1 To upper
                    result(row, col) = source(row, col)
                    result(col, row) = source(col, row)
                Next col
            Next row
        End Sub

        ''' <summary>
        ''' Copies the rectangle firstRow..lastRow by firstCol..lastCol at the same subscripts in
        ''' both arrays, so target must already be at least that large. With zeroSmall nonzero, each
        ''' element whose magnitude is below ReportSettings.Epsilon is first set to 0 inside source
        ''' itself, so the caller's source changes too. ProgressReporter.DoEvents runs on each row
        ''' number divisible by 500, letting pending events run during large copies.
        ''' </summary>
        Public Sub CopyMatrixWithThreshold(ByRef firstRow As Integer, ByRef lastRow As Integer, ByRef firstCol As Integer, ByRef lastCol As Integer, ByRef source As Double(,), ByRef target As Double(,), ByRef zeroSmall As Integer)
            'This routine copies elements from one general matrix to another.
            'FirstRow & FirstCol denote where in the larger array
            'the smaller matrix is to be stored.
            Dim row, col, row2, col2 As Integer

            If zeroSmall = 0 Then
                For row = firstRow To lastRow
                    If (row Mod 500) = 0 Then ProgressReporter.DoEvents()
                    For col = firstCol To lastCol
                        target(row, col) = source(row, col)
                    Next col
                Next row
            Else
                'Zero out very small elements
                For row2 = firstRow To lastRow
                    If (row2 Mod 500) = 0 Then ProgressReporter.DoEvents()
                    For col2 = firstCol To lastCol
                        ' The zero is written back into source before the copy, so both arrays
                        ' agree afterwards.
                        If Math.Abs(source(row2, col2)) < ReportSettings.Epsilon Then source(row2, col2) = 0#
                        target(row2, col2) = source(row2, col2)
                    Next col2
                Next row2
            End If

        End Sub

        ''' <summary>
        ''' Replaces every field with a Clone of a default MatPrintType, which resets counts, flags
        ''' and texts. ColFormat then gets entries 0 to 10, all Nothing, so callers that format more
        ''' than ten chunk positions must ReDim it again.
        ''' </summary>
        Public Sub ResetPrintType(ByRef printType As MatPrintType)
            'Initializes the variables in the MatPrint type variable.
            Dim empty As MatPrintType
            printType = CType(empty.Clone(), MatPrintType)
            ReDim printType.ColFormat(10)
        End Sub

        'Prints a numeric table in pages of MaxRows rows by MaxColumns columns.
        Public Sub PrintMatrix(ByRef printKind As Integer, ByRef pt As MatPrintType, ByRef data As Double(,), ByRef rowLabels As String(), ByRef columnHeads1 As String(), ByRef columnHeads2 As String(), ByRef he As ReportTypes.HeType)
            ' Pages a Double array. Rows go in steps of pt.MaxRows, and within each row band
            ' columns go in steps of pt.MaxColumns; each chunk repeats the title block, section
            ' title, headers and row labels. Both steps must be positive for the loops to advance.
            ' rowLabels, columnHeads1 and columnHeads2 are indexed by logical row and column, 1 to
            ' NumRows and 1 to NumColumns.
            Dim colIndex, col, lastCol, lastRow, colStart, rowStart As Integer
            Dim kind As ReportPrinter.CellKind
            Dim dataCol, dataRow As Integer
            Dim row As Integer
            Dim ruler As ReportTypes.RulerType
            Dim value As Object
            Dim segment As String = ""

            ReDim ruler.TB(13)
            ReDim ruler.Style(13)
            ruler.NumItems = 2
            ruler.TB(1) = 3300
            ruler.Style(1) = 2
            ruler.TB(2) = 3300 + 2255
            ruler.Style(2) = 1
            ' FirstSectionTitle is set to 1 before the first chunk. The section-title suffix below
            ' is added only when this field reads 0.
            he.FirstSectionTitle = 1

            For rowStart = 1 To pt.NumRows Step pt.MaxRows        'Positioned down the page
                If (rowStart Mod 10) = 0 Then ProgressReporter.DoEvents()
                ' Example: NumRows 25 and MaxRows 10 give the bands 1-10, 11-20 and 21-25, with
                ' the last band clipped to NumRows.
                lastRow = rowStart + pt.MaxRows - 1
                If lastRow > pt.NumRows Then lastRow = pt.NumRows
                For colStart = 1 To pt.NumColumns Step pt.MaxColumns         'Positioned across the page
                    lastCol = colStart + pt.MaxColumns - 1
                    If lastCol > pt.NumColumns Then lastCol = pt.NumColumns

                    ' Every column chunk starts with a fresh title block built on pt.LabelRuler
                    ' and pt.Page.
                    he.TitleRuler = pt.LabelRuler
                    he.Ptt = pt.Page
                    ReportPrinter.WriteTitleBlock(he)

                    ReportPrinter.ApplyTabStops(pt.LabelRuler, he)
                    ReportPrinter.ApplyFormatting(he, 1, 1)
                    ' The extra blank line is written only when the page layout's TitleSpacing is
                    ' below 1.
                    If ReportSettings.PageLayout.TitleSpacing < 1 Then ReportPrinter.WriteBlankLine(he)
                    ' StringTable entry 341581 is appended to the section title only when
                    ' he.FirstSectionTitle is 0 at this point.
                    ReportPrinter.WriteSectionTitle(pt.SectionTitle & If(he.FirstSectionTitle = 0, StringTable.GetString(341581), ""), pt.SectionTreeTitleAdd, 0, he)
                    If pt.SkipBlankLineAfterTitle = 0 Then ReportPrinter.WriteBlankLine(he)
                    ReportPrinter.ApplyFormatting(he, 0, 0)
                    ReportPrinter.ApplyTabStops(pt.LabelRuler, he)

                    'Print the corner column labels.
                    If pt.NumHeaders = 1 Then
                        ' With one header row, that single row carries both the underline and the
                        ' bold. The corner text and the optional fixed-column label come first,
                        ' then the chunk's columnHeads1 entries. The last entry is appended as
                        ' CellKind.Double and the others as OneAndHalf.
                        he.Underline = pt.UnderlineHeaders
                        he.Bold = pt.BoldHeaders
                        'Print the corner for both the column and row labels
                        ReportPrinter.AppendStyledSegment(1, segment, pt.CornerText1, 0, he)
                        If pt.FixedColumn <> 0 Then
                            ReportPrinter.AppendStyledSegment(1, segment, pt.FixedColumnLabel1, 0, he)
                        End If
                        For col = colStart To lastCol
                            If col = lastCol Then
                                kind = ReportPrinter.CellKind.[Double]
                            Else
                                kind = ReportPrinter.CellKind.OneAndHalf
                            End If
                            ReportPrinter.AppendStyledSegment(kind, segment, columnHeads1(col), 0, he)
                        Next col
                        he.Underline = 0
                        he.Bold = 0
                    ElseIf pt.NumHeaders = 2 Then
                        ' With two header rows, the upper row is bold but never underlined.
                        ' Underline is switched on only for the second row, which is built from
                        ' CornerText2, FixedColumnLabel2 and columnHeads2.
                        he.Underline = 0
                        he.Bold = pt.BoldHeaders
                        ReportPrinter.AppendStyledSegment(1, segment, pt.CornerText1, 0, he)
                        If pt.FixedColumn <> 0 Then
                            ReportPrinter.AppendStyledSegment(1, segment, pt.FixedColumnLabel1, 0, he)
                        End If
                        For col = colStart To lastCol
                            If col = lastCol Then
                                kind = ReportPrinter.CellKind.[Double]
                            Else
                                kind = ReportPrinter.CellKind.OneAndHalf
                            End If
                            ReportPrinter.AppendStyledSegment(kind, segment, columnHeads1(col), 0, he)
                        Next col
                        he.Underline = pt.UnderlineHeaders
                        ReportPrinter.AppendStyledSegment(1, segment, pt.CornerText2, 0, he)
                        If pt.FixedColumn <> 0 Then
                            ReportPrinter.AppendStyledSegment(1, segment, pt.FixedColumnLabel2, 0, he)
                        End If
                        For col = colStart To lastCol
                            If col = lastCol Then
                                kind = ReportPrinter.CellKind.[Double]
                            Else
                                kind = ReportPrinter.CellKind.OneAndHalf
                            End If
                            ReportPrinter.AppendStyledSegment(kind, segment, columnHeads2(col), 0, he)
                        Next col
                        ' Both flags are cleared so the data rows print plain.
                        he.Underline = 0
                        he.Bold = 0
                    End If
                    ' Data rows switch to pt.DataRuler, which can differ from the label ruler used
                    ' for the headers.
                    ReportPrinter.ApplyTabStops(pt.DataRuler, he)

                    'Set up the values
                    For row = rowStart To lastRow
                        If (row Mod 10) = 0 Then ProgressReporter.DoEvents()
                        colIndex = 0
                        ReportPrinter.AppendStyledSegment(1, segment, rowLabels(row), 0, he)
                        If pt.FixedColumn <> 0 Then
                            ' MatFormat 0 reads data as packed symmetric storage: MapToBlockIndex
                            ' turns (row, column) into data(block, offset). Any other value reads
                            ' data(row, column) directly. The fixed column is logical column 1.
                            Select Case pt.MatFormat
                                Case 0    '0 = ColumnsAsSet
                                    MapToBlockIndex(row, 1, dataRow, dataCol)
                                Case Else
                                    dataRow = row
                                    dataCol = 1
                            End Select

                            value = data(dataRow, dataCol)
                            ' -1.7E+308 marks a missing value and is replaced by DBNull.Value, so
                            ' ValueFormatter and AppendStyledSegment receive DBNull instead of the
                            ' number.
                            If value = -1.7E+308 Then value = DBNull.Value
                            If pt.FixedColumnFormat > "" Then
                                ReportPrinter.AppendStyledSegment(1, segment, ValueFormatter.FormatValue(value, pt.FixedColumnFormat), pt.Dbl, he)
                            Else
                                ReportPrinter.AppendStyledSegment(ReportPrinter.CellKind.OneAndHalf, segment, value, pt.Dbl, he)
                            End If
                        End If
                        For col = colStart To lastCol
                            ' colIndex counts columns within the chunk from 1, so ColFormat is
                            ' indexed by printed position, not by logical column. With MaxColumns
                            ' 4, logical column 6 in the second chunk uses ColFormat(2).
                            colIndex = colIndex + 1
                            Select Case pt.MatFormat
                                Case 0    '0 = ColumnsAsSet
                                    ' Adding FixedColumn skips past the fixed column when it is
                                    ' present. With FixedColumn 1, logical column 1 reads data
                                    ' column 2.
                                    MapToBlockIndex(row, col + pt.FixedColumn, dataRow, dataCol)
                                Case Else
                                    dataRow = row
                                    dataCol = col + pt.FixedColumn
                            End Select
                            If col = lastCol Then
                                kind = ReportPrinter.CellKind.[Double]
                            Else
                                kind = ReportPrinter.CellKind.OneAndHalf
                            End If

                            value = data(dataRow, dataCol)
                            If value = -1.7E+308 Then value = DBNull.Value
                            ' printKind 0 prints the value as is. printKind 1 prints a formatted
                            ' negative as its absolute value followed by StringTable entry 193246.
                            ' Any other printKind writes nothing for the data cells.
                            Select Case printKind
                                Case 0
                                    ' An unset ColFormat entry is Nothing, which Visual Basic
                                    ' string comparison does not rank above an empty string, so it
                                    ' takes the unformatted branch.
                                    If pt.ColFormat(colIndex) > "" Then
                                        ReportPrinter.AppendStyledSegment(kind, segment, ValueFormatter.FormatValue(value, pt.ColFormat(colIndex)), pt.Dbl, he)
                                    Else
                                        ReportPrinter.AppendStyledSegment(kind, segment, value, pt.Dbl, he)
                                    End If
                                Case 1
                                    ' The test reads the raw Double rather than value, because
                                    ' value may already have become DBNull. Missing values and
                                    ' non-negative numbers print normally.
                                    If data(dataRow, dataCol) = -1.7E+308 Or data(dataRow, dataCol) >= 0 Then
                                        If pt.ColFormat(colIndex) > "" Then
                                            ReportPrinter.AppendStyledSegment(kind, segment, ValueFormatter.FormatValue(value, pt.ColFormat(colIndex)), pt.Dbl, he)
                                        Else
                                            ReportPrinter.AppendStyledSegment(kind, segment, value, pt.Dbl, he)
                                        End If
                                    Else
                                        If pt.ColFormat(colIndex) > "" Then
                                            ReportPrinter.AppendStyledSegment(kind, segment, ValueFormatter.FormatValue(Math.Abs(value), pt.ColFormat(colIndex)) + StringTable.GetString(193246), pt.Dbl, he)
                                        Else
                                            ReportPrinter.AppendStyledSegment(kind, segment, value & StringTable.GetString(193246), pt.Dbl, he)
                                        End If
                                    End If
                            End Select
                        Next col
                    Next row

                    'Handle footers for MatPrint() table.
                    If pt.Footer1 > "" Then ReportPrinter.WriteCells(pt.Footer1, 0, he)
                    ' Each nonempty footer is written after every chunk, not only after the last
                    ' one.
                    If pt.Footer2 > "" Then ReportPrinter.WriteCells(pt.Footer2, 0, he)
                    If pt.Footer3 > "" Then ReportPrinter.WriteCells(pt.Footer3, 0, he)
                    If pt.Footer4 > "" Then ReportPrinter.WriteCells(pt.Footer4, 0, he)
                Next colStart
            Next rowStart
        End Sub

        ''' <summary>
        ''' Returns one width per column of a working grid. With labelRows &gt; 0, that grid has an
        ''' extra column 1 for the row labels, so widths gets one more entry than cells has columns.
        ''' A Graphics from ReportSettings.EditorHost and bold and regular copies of the default
        ''' font do the measuring, and the Finally block releases them. Cells that are Nothing are
        ''' not measured.
        ''' </summary>
        Public Sub MeasureColumnWidths(ByRef widths As Single(), ByRef cells As Object(,), ByRef labelRows As Integer,
                                       ByRef rowLabels As String(), ByRef cornerLabel1 As String, ByRef cornerLabel2 As String,
                                       Optional ByVal boldColumnLabels As Boolean = True, Optional ByVal boldHeaderRows As Boolean = True,
                                       Optional ByVal boldCorner As Boolean = True, Optional ByVal skipHeaders As Boolean = False)
            'Given a two-dimensional array of values, computes the width of the largest
            'entry of each column.
            'Inputs:
            '        cells(x, y)   where x ranges from 0 to the last row
            '                      and y ranges from 0 to the last column
            '        labelRows = number of extra label rows added at the beginning of the array.
            '             If labelRows > 0, then rowLabels() must contain labels for rows 1..labelRows.
            '        cornerLabel1, cornerLabel2 - labels placed in the corner of the table
            Dim width As Single
            Dim regularFont As Font
            Dim g As Graphics
            Dim boldFont As Font
            Dim lastCol As Integer
            Dim lastRow As Integer
            Dim work(,) As Object
            Dim col, row, row2, k, col2, row3, col3, row4 As Integer

            ' These are upper bounds, not counts: cells is 0-based in both directions, rows 0 and
            ' 1 are treated as header rows and column 0 as row headings.
            lastRow = cells.GetUpperBound(0)
            lastCol = cells.GetUpperBound(1)

            ReDim work(lastRow, lastCol)

            g = ReportSettings.EditorHost.CreateGraphics()
            Try
            boldFont = New Font(ReportSettings.DefaultFonts.Font.FontName, ReportSettings.DefaultFonts.Font.Size, FontStyle.Bold)
            regularFont = New Font(ReportSettings.DefaultFonts.Font.FontName, ReportSettings.DefaultFonts.Font.Size, FontStyle.Regular)

            'If labelRows > 0, copy values into a temporary array
            'to add labels to the labels row.
            If labelRows > 0 Then
                ' Inserting the label column shifts every data column right by one, so the grid
                ' grows by one column before work is allocated again.
                lastCol = lastCol + 1
                ReDim work(lastRow, lastCol)

                ' Columns are copied from the right end leftward, and each original column col
                ' lands in col + 1, which frees column 1. Example: with cells columns 0 to 3,
                ' column 3 moves to 4 and column 1 moves to 2.
                For col = lastCol - 1 To 1 Step -1
                    For row = 0 To lastRow
                        work(row, col + 1) = cells(row, col)
                    Next row
                Next col

                For row2 = 0 To lastRow
                    work(row2, 0) = cells(row2, 0)
                Next row2
                ' Row label k goes to row k + 1 of the new column, so the labels sit beside data
                ' rows 2 onward. Rows 0 and 1 of that column take the two corner labels.
                For k = 1 To labelRows
                    work(k + 1, 1) = rowLabels(k)
                Next k
                work(0, 1) = cornerLabel1
                work(1, 1) = cornerLabel2
            Else
                For col2 = 0 To lastCol
                    For row3 = 0 To lastRow
                        work(row3, col2) = cells(row3, col2)
                    Next row3
                Next col2
            End If

            'Compute the column widths.
            ReDim widths(lastCol)
            ' For each column, the widest measured text wins. The corner cells (rows 0 and 1 of
            ' column 0) use bold when boldCorner is set, and other cells of rows 0 and 1 use bold
            ' when boldHeaderRows is set. Both header cases measure nothing when skipHeaders is
            ' set. Column 0 below the headers follows boldColumnLabels, and every other cell uses
            ' the regular font.
            For col3 = 0 To lastCol
                For row4 = 0 To lastRow
                    If Not (work(row4, col3) Is Nothing) Then
                        width = 0
                        If ((row4 = 0) Or (row4 = 1)) And (col3 = 0) Then
                            If Not skipHeaders Then
                                If boldCorner Then
                                    width = g.MeasureString(CStr(work(row4, col3)), boldFont).Width
                                Else
                                    width = g.MeasureString(CStr(work(row4, col3)), regularFont).Width
                                End If
                            End If
                        ElseIf (row4 = 0) Or (row4 = 1) Then
                            If Not skipHeaders Then
                                If boldHeaderRows Then
                                    width = g.MeasureString(CStr(work(row4, col3)), boldFont).Width
                                Else
                                    width = g.MeasureString(CStr(work(row4, col3)), regularFont).Width
                                End If
                            End If
                        ElseIf col3 = 0 Then
                            If boldColumnLabels Then
                                width = g.MeasureString(CStr(work(row4, col3)), boldFont).Width
                            Else
                                width = g.MeasureString(CStr(work(row4, col3)), regularFont).Width
                            End If
                        Else
                            width = g.MeasureString(CStr(work(row4, col3)), regularFont).Width
                        End If

                        ' Only a larger width replaces the running maximum, which starts at 0
                        ' after ReDim widths.
                        If width > widths(col3) Then
                            widths(col3) = width
                        End If
                    End If
                Next row4
                ' PixelsToInches takes an Integer, so the measured width is rounded by CInt before
                ' scaling.
                widths(col3) = ProgressReporter.InchesToTwips(ProgressReporter.PixelsToInches(CInt(widths(col3))))
            Next col3

            Finally
                ' This cleanup runs even when measuring throws. The Nothing checks cover a failure
                ' while either font was being created.
                g.Dispose()
                If boldFont IsNot Nothing Then boldFont.Dispose()
                If regularFont IsNot Nothing Then regularFont.Dispose()
            End Try
            ReDim work(0, 0)

        End Sub

        ''' <summary>
        ''' Sets ruler.TB(index) from the running position and the widths, then advances: position
        ''' becomes the new TB, previousStyle the style just used, index moves one step on and
        ''' widthIndex becomes nextWidthIndex. A left or right item (style 0 or 1) after another
        ''' left or right item adds widths(widthIndex), and after a style 2 item it adds nothing. A
        ''' style 2 item adds widths(nextWidthIndex), plus widths(widthIndex) when the previous item
        ''' was left or right.
        ''' </summary>
        Public Sub AdvanceRuler(ByRef index As Integer, ByRef widthIndex As Integer, ByRef nextWidthIndex As Integer, ByRef position As Single, ByRef previousStyle As Single, ByRef widths As Single(), ByRef ruler As ReportTypes.RulerType)
            Dim style1 As Single
            Dim style2 As Single

            With ruler
                Select Case .Style(index)
                    Case 0, 1             'First value left-justified
                        style1 = previousStyle         'Previous position Style
                        If style1 = 0 OrElse style1 = 1 Then
                            .TB(index) = position + widths(widthIndex)
                            widthIndex = nextWidthIndex       'Increment width table
                        ElseIf style1 = 2 Then      'Previous position Style
                            'Make x position be the first character in the column width.
                            .TB(index) = position
                            widthIndex = nextWidthIndex       'Increment width table
                        End If
                    Case 2
                        style2 = previousStyle         'Previous position Style
                        If style2 = 0 OrElse style2 = 1 Then
                            .TB(index) = position + widths(widthIndex) + widths(nextWidthIndex)
                            widthIndex = nextWidthIndex       'Increment width table
                        ElseIf style2 = 2 Then      'Previous position Style
                            .TB(index) = position + widths(nextWidthIndex)
                            widthIndex = nextWidthIndex       'Increment width table
                        End If
                End Select
                ' Example: position 1000, widths(widthIndex) 800 and both styles 1 give 1800, and
                ' the 250 gap makes TB 2050, which is also the next position.
                .TB(index) = .TB(index) + 250#
                position = .TB(index)
                previousStyle = .Style(index)
                index = index + 1
            End With

        End Sub

        ''' <summary>
        ''' Places an item with the same rule as AdvanceRuler, but the start and the previous style
        ''' arrive by value in startPosition and lastStyle, and the style 2 case reads the following
        ''' width at widthIndex + 1. What reaches the caller is ruler.TB(index) and the advanced
        ''' index; widthIndex is left as passed.
        ''' </summary>
        Public Sub AdvanceRulerValues(ByRef index As Integer, ByRef widthIndex As Integer, ByRef previousStyle As Single, ByRef position As Single, ByVal startPosition As Single, ByVal lastStyle As Single, ByRef widths As Single(), ByRef ruler As ReportTypes.RulerType)
            'Computes the ending positions for the elements passed in the width array
            'based on the ruler style for each element.
            Dim spacing, style1, style2 As Single

            spacing = 250

            With ruler
                Select Case .Style(index)
                    Case 0, 1             'First value left-justified
                        style1 = lastStyle          'previous Style
                        If style1 = 0 OrElse style1 = 1 Then
                            .TB(index) = startPosition + widths(widthIndex)
                        ElseIf style1 = 2 Then
                            .TB(index) = startPosition
                        End If
                    Case 2
                        style2 = lastStyle          'previous Style
                        If style2 = 0 OrElse style2 = 1 Then
                            .TB(index) = startPosition + widths(widthIndex) + widths(widthIndex + 1)
                        ElseIf style2 = 2 Then
                            .TB(index) = startPosition + widths(widthIndex + 1)
                        End If
                End Select

                .TB(index) = .TB(index) + spacing
                startPosition = .TB(index)
                lastStyle = .Style(index)
                index = index + 1
            End With

        End Sub

        'Adjust the starting position by 0.5 character for table positions.
        Public Function GetFontSize(ByVal halfCharacter As Boolean) As Single
            'Computes the size in 1/10 inches for a character.
            Dim size As Single

            ' The size depends first on ReportSettings.Alignment, then on TabStyle. Hidden gives
            ' 6.3 for Compact and 6.5 for Default or Wide; Shown gives 9.7, 9 and 12. Any other
            ' combination leaves size at 0. Example: Shown with Default and halfCharacter True
            ' returns 9.5.
            Select Case ReportSettings.Alignment
                Case ReportPrinter.AlignmentKind.Hidden
                    Select Case ReportSettings.TabStyle
                        Case ReportPrinter.TabKind.Compact
                            size = 6.3
                        Case ReportPrinter.TabKind.[Default], ReportPrinter.TabKind.Wide
                            size = 6.5
                    End Select
                Case ReportPrinter.AlignmentKind.Shown
                    Select Case ReportSettings.TabStyle
                        Case ReportPrinter.TabKind.Compact
                            size = 9.7
                        Case ReportPrinter.TabKind.[Default]
                            size = 9
                        Case ReportPrinter.TabKind.Wide
                            size = 12
                    End Select
            End Select

            If halfCharacter Then size = size + 0.5

            GetFontSize = size

        End Function

        ''' <summary>
        ''' Passes the GetFontSize value through ProgressReporter.InchesToTwips. LayoutColumnRulers
        ''' uses the result as the largest tab position it accepts.
        ''' </summary>
        Public Function GetRoundedFontSize(ByVal halfCharacter As Boolean) As Single

            GetRoundedFontSize = ProgressReporter.InchesToTwips(GetFontSize(halfCharacter))

        End Function

        ''' <summary>
        ''' Finds the left edge of the first printed data column and the right edge of the last one
        ''' on labelRuler, then puts one centring stop halfway between them in cornerRuler entry 0.
        ''' With row labels, ruler item 0 belongs to the label column, so ruler indexes and width
        ''' indexes both shift by one. Example: first 1 and last 3 use ruler items 0 to 2 and widths
        ''' 1 to 3 without labels, and items 1 to 3 and widths 2 to 4 with them.
        ''' </summary>
        Public Sub ComputeCenterRuler(ByVal first As Integer, ByVal last As Integer, ByVal widths() As Single, ByRef rowLabelFlag As Integer, ByRef labelRuler As ReportTypes.RulerType, ByRef cornerRuler As ReportTypes.RulerType, ByRef printType As MatPrintType)
            'Determines the ruler for the corners in order to centerline the column headers
            'over columns.
            'Inputs:
            '    first:  Index of the first data in the row to be printed
            '    last:   Index of the last data in the row to be printed
            '    widths(i):  Width of element in 1/10 inch.
            '    labelRuler:  Column label ruler.  This has all the column label elements
            '    rowLabelFlag > 0 if the row labels are to be printed
            '    cornerRuler: Column label ruler which now holds 1 element, a ruler for the
            '            corners.
            cornerRuler.NumItems = 2
            ReDim cornerRuler.TB(2)
            ReDim cornerRuler.Style(2)

            Dim rightEdge As Single
            Dim firstIndex, lastIndex, firstWidth, lastWidth As Integer

            If rowLabelFlag > 0 Then
                firstIndex = 1
                lastIndex = firstIndex + last - first
                firstWidth = first + 1
                lastWidth = last + 1
            Else
                firstIndex = 0
                lastIndex = firstIndex + last - first
                firstWidth = first
                lastWidth = last
            End If

            Dim leftEdge As Single
            Select Case labelRuler.Style(firstIndex)
                Case 0, 1
                    leftEdge = labelRuler.TB(firstIndex)
                Case 2
                    leftEdge = labelRuler.TB(firstIndex) - widths(firstWidth)
            End Select

            ' A style 0 or 1 stop is taken as the column's start, so its right edge adds the
            ' width. A style 2 stop is taken as the right edge, so its left edge subtracts the
            ' width. Example: TB 2000 for the first column and TB 4000 with width 600 for the
            ' last, both style 1, put the centre at (2000 + 4600) / 2 = 3300.
            Select Case labelRuler.Style(lastIndex)
                Case 0, 1
                    rightEdge = labelRuler.TB(lastIndex) + widths(lastWidth)
                Case 2
                    rightEdge = labelRuler.TB(lastIndex)
            End Select

            'Set the pointer centered between the two columns.
            cornerRuler.TB(0) = (leftEdge + rightEdge) / 2
            ' Style 3 appears only here. PrintMatrix applies cornerRuler just for the column
            ' heading line.
            cornerRuler.Style(0) = 3
        End Sub

        'Computes the label ruler tab positions from the column widths, dropping
        'columns from the right until the line fits.
        Public Sub LayoutColumnRulers(ByRef first As Integer, ByRef last As Integer, ByRef widths As Single(), ByRef labelRuler As ReportTypes.RulerType, ByRef cornerRuler As ReportTypes.RulerType, ByRef printType As MatPrintType, ByRef cells As Object(,), ByRef rowLabelFlag As Integer, ByRef labels As String())
            ' count is the number of ruler slots: one for the corner column, one for row labels
            ' when present, one for the total when SkipTotal is 0, and one per data column from
            ' first to last. colWidths holds those widths in order from position 1, and the loop
            ' at Restart turns them into labelRuler.TB stops 0 to cornerCount. When a stop passes
            ' the available width, the last data column is dropped and the layout starts over.
            ' Because last is ByRef, the caller learns how many columns fit.
            Dim position, offset As Integer
            Dim lastItem As Integer = Math.Max(0, labelRuler.NumItems - 2)
            Dim tabPosition As Single
            Dim style, cornerCount As Integer
            ' The limit comes from GetRoundedFontSize, with half a character added when the item
            ' before the last one is a style 2 stop.
            Dim available As Single = GetRoundedFontSize(labelRuler.Style(lastItem) = 2)   'Start of the first word in the last column
            Dim count As Integer = 0
            Dim spacing As Single
            Dim item As Integer
            Dim colWidths() As Single
            Dim k As Integer

            count = count + 1
            If rowLabelFlag > 0 Then count = count + 1
            If printType.SkipTotal = 0 Then count = count + 1
            count = count + (last - first + 1)

            cornerCount = count - 2   'Last column worth looking at (accounts for first and last corner positions).
            ' The label ruler holds at most 13 stops after the corner. Example with first 1, row
            ' labels and a total: count becomes 15 and last = 1 + 15 - 1 - 1 - 1 - 1 = 12, so 12
            ' data columns plus the corner, label and total columns fill the 15 slots.
            If cornerCount > 13 Then
                cornerCount = 13
                count = cornerCount + 2
                last = first + count - 1
                last = last - 1
                If rowLabelFlag > 0 Then
                    last = last - 1
                End If
                If printType.SkipTotal = 0 Then last = last - 1      'One less for SkipTotal
            End If

            ReDim colWidths(count)

            item = 0
            position = 0
            style = 1
            tabPosition = 0.0#
            ' A 250 gap follows each column, and the row-label column gets half of it extra.
            spacing = 250
            'Add the left corner position.
            position = position + 1
            colWidths(position) = widths(0)
            'Add the first column position
            If rowLabelFlag > 0 Then
                position = position + 1
                colWidths(position) = widths(1) + spacing / 2
                offset = 2
                ' With row labels, stop 0 holds the label column and is set to style 1, whatever
                ' justification the data columns use.
                labelRuler.Style(0) = 1
            Else
                offset = 1
            End If

            For k = first To last
                position = position + 1
                ' Data column k reads widths(k + offset - 1), which is widths(k) without row
                ' labels and widths(k + 1) with them. This matches the extra column that
                ' MeasureColumnWidths inserts.
                colWidths(position) = widths(k + offset - 1)
            Next k
            'Add the total column widths.
            If printType.SkipTotal = 0 Then
                position = position + 1
                ' The total column takes the last width entry, because it is the rightmost column
                ' of the grid.
                colWidths(position) = widths(UBound(widths))
            End If

' Restart reruns the whole placement from the origin after a column is dropped, so every stop is
' recomputed from the shorter colWidths list.
Restart:
            item = 0
            position = 0
            tabPosition = 0    'Origin
            style = 1    'column justify type

            For item = 0 To cornerCount
                position = position + 1
                ' style holds the previous stop's style and labelRuler.Style(item) the current
                ' one. After a left or right stop, a new stop moves by the width at the current
                ' position plus the gap. A style 2 stop there also absorbs the next width,
                ' stepping position twice. After a style 2 stop, a left or right stop moves only
                ' by the gap, and another style 2 stop moves by its own width plus the gap.
                Select Case style
                    Case 0, 1
                        Select Case labelRuler.Style(item)
                            Case 0, 1     'Left or right tabs
                                ' Example without row labels: corner width 1500 with both styles 1
                                ' gives TB(0) = 0 + 1500 + 250 = 1750.
                                labelRuler.TB(item) = tabPosition + colWidths(position) + spacing
                            Case 2     'Centerline tab
                                labelRuler.TB(item) = tabPosition + colWidths(position) + spacing
                                position = position + 1
                                labelRuler.TB(item) = labelRuler.TB(item) + colWidths(position)
                        End Select
                    Case 2
                        Select Case labelRuler.Style(item)
                            Case 0, 1     'Left or right tabs
                                labelRuler.TB(item) = tabPosition + spacing
                            Case 2     'Centerline tab
                                labelRuler.TB(item) = tabPosition + colWidths(position) + spacing
                        End Select
                End Select

                'Always add 1 space at the end of the last entry.
                If item = cornerCount Then
                    ' The final stop gets an extra 250 gap only when a total column exists.
                    If printType.SkipTotal = 0 Then
                        labelRuler.TB(item) = labelRuler.TB(item) + spacing
                    End If
                End If

                tabPosition = labelRuler.TB(item)
                style = labelRuler.Style(item)

                ' Example: with available 9000 and a stop reaching 9400, the last data column is
                ' dropped and the layout restarts. When last already equals first, the stop is
                ' kept even though it overflows, so the loop always ends.
                If tabPosition > available Then
                    If last <> first Then
                        'Removing the second identical entry.
                        If printType.SkipTotal = 0 Then colWidths(count - 1) = colWidths(count)
                        ReDim Preserve colWidths(count)
                        ' The line before moved the total's width from slot count into slot count
                        ' - 1, the slot of the dropped data column. After count falls by one, the
                        ' total is therefore still the last entry.
                        count = count - 1   'One less column
                        last = last - 1 'One less column
                        cornerCount = cornerCount - 1    'One less corner line

                        GoTo Restart
                    End If
                End If
            Next item

            ' cornerRuler receives labelRuler.Clone() of the final layout. ComputeCenterRuler
            ' later rebuilds cornerRuler when a column heading is printed.
            cornerRuler = CType(labelRuler.Clone(), ReportTypes.RulerType)
        End Sub

        ''' <summary>
        ''' Returns text unchanged when it fits within lineWidth characters. Otherwise it scans back
        ''' from position limit for the character matching StringTable entry 50054, replaces that
        ''' character with StringTable entry 196649, and moves limit on by lineWidth. When no match
        ''' lies in positions 1 to limit, limit still advances, so the loop always ends. Position 0
        ''' is never examined.
        ''' </summary>
        Private Function BreakLongText(ByVal text As String, ByVal lineWidth As Integer) As String
            If text.Length <= lineWidth Then Return text

            Dim pos, limit As Long
            Dim character As String
            Dim result As String = text
            'Replace the last space before each line width with a line break.
            limit = lineWidth
            Do While result.Length > limit
                For pos = limit To 1 Step -1
                    character = CStr(result.Chars(CInt(pos)))
                    If character = StringTable.GetString(50054) Then
                        result = result.Remove(CInt(pos), 1)
                        result = result.Insert(CInt(pos), StringTable.GetString(196649))
                        limit = limit + lineWidth
                        Exit For
                    End If
                Next pos
                If pos < 1 Then limit = limit + lineWidth
            Loop
            Return result
        End Function

        ''' <summary>
        ''' Hands the grid to ReportPrinter.BuildMatrixTable with the constant 10, then writes one
        ''' blank line.
        ''' </summary>
        Public Sub PrintSpacedLine(ByRef printType As MatPrintType, ByRef cells As Object(,), ByRef he As ReportTypes.HeType)
            ReportPrinter.BuildMatrixTable(10, printType, cells, he)
            ReportPrinter.WriteBlankLine(he)
        End Sub

        ''' <summary>
        ''' Turns a MatrixSource into print settings and an Object grid, then prints through
        ''' PrintMatrix(pt, extra, table, he). source is a structure passed by value, so its arrays
        ''' are still shared with the caller, and the heading shift below writes into the caller's
        ''' Cells and ColumnLabels arrays. The public PrintMatrix overloads pass clones.
        ''' ResetPrintType leaves MaxRows and MaxColumns at 0, so all rows print in one chunk and
        ''' LayoutColumnRulers fits the columns.
        ''' </summary>
        Public Sub PrintMatrixData(ByVal source As MatrixSource, ByRef he As ReportTypes.HeType)
            'Sets up and calls the public print routine for either one or a number of tables.
            Dim extra As MatPrintExtraType
            Dim pt As MatPrintType
            Dim widthTexts() As String
            Dim table(0, 0) As Object
            Dim row, row2, col, col2, row3, k, count, k2, k3 As Integer

            ResetPrintType(pt)

            ' At least one table is assumed even when TableCount is 0.
            source.TableCount = MathHelper.MaxOf(1, source.TableCount)

            ' Each row heading covers one grid row per table, plus one blank row when DoubleSpaced
            ' is set. Two tables, double spaced, give RowsPerCell 3.
            pt.RowsPerCell = source.TableCount

            If source.DoubleSpaced Then pt.RowsPerCell = pt.RowsPerCell + 1
            ' CInt(True) is -1, and Math.Abs turns it into 1.
            pt.DoubleSpace = Math.Abs(CInt(source.DoubleSpaced))
            ' SkipTotal is the inverse of ShowTotal: 0 prints the total column and total row, and
            ' 1 leaves them out.
            If source.ShowTotal Then
                pt.SkipTotal = 0
            Else
                pt.SkipTotal = 1
            End If
            pt.HideColumnHeaders = source.HideColumnHeaders2
            ' Any nonzero HeaderFlag means two header rows; the PrintMatrix overload stores
            ' CInt(twoHeaders), which is -1 for True. With HeaderFlag 0, HeaderStyle 0 or 1 gives
            ' one row and any other value gives two.
            If source.HeaderFlag = 0 Then
                'Default is a label for each entry.
                Select Case source.HeaderStyle
                    Case 0, 1
                        pt.NumHeaders = 1
                    Case Else
                        pt.NumHeaders = 2
                End Select
            Else
                pt.NumHeaders = 2
            End If

            ' Without row headings, a single table with columns gives up its first column.
            ' ColumnLabels(1) becomes the corner label, column 1 becomes the headings, the
            ' remaining cells and labels shift left by one, and ColumnCount drops by one. Several
            ' tables instead get the numbers 1 to RowCount as headings and StringTable entry
            ' 553675 as the corner label.
            If source.RowHeadings Is Nothing Then
                ReDim source.RowHeadings(source.RowCount)
                If source.TableCount = 1 Then
                    If source.ColumnCount > 0 Then
                        'The first column holds the row headings.
                        source.CornerLabel = CStr(source.ColumnLabels(1))
                        For row = 1 To source.RowCount
                            source.RowHeadings(row) = source.Tables(1).Cells(row, 1)
                        Next row
                        For row2 = 1 To source.RowCount
                            ' The old last column stays in place after the shift; it falls outside
                            ' ColumnCount once that is decremented.
                            For col = 1 To source.ColumnCount - 1
                                source.Tables(1).Cells(row2, col) = source.Tables(1).Cells(row2, col + 1)
                            Next col
                        Next row2
                        For col2 = 1 To source.ColumnCount - 1
                            source.ColumnLabels(col2) = source.ColumnLabels(col2 + 1)
                        Next col2
                        source.ColumnCount = source.ColumnCount - 1
                    End If
                Else
                    source.CornerLabel = StringTable.GetString(553675)
                    For row3 = 1 To source.RowCount
                        source.RowHeadings(row3) = row3
                    Next row3
                End If
            End If

            ' FillMatrixCells reads pt.NumHeaders and pt.RowsPerCell, so both must be set before
            ' this call.
            FillMatrixCells(source, table, pt)

            ' There is one row label per table, taken from RowLabels2(1 to TableCount).
            ' WriteMatrixRow cycles through them within each row heading.
            If source.RowLabels2 IsNot Nothing Then
                extra.NumRowLabels = source.TableCount
                ReDim extra.RowLabels(extra.NumRowLabels)
                For k = 1 To extra.NumRowLabels
                    extra.RowLabels(k) = source.RowLabels2(k)
                Next k
            Else
                extra.NumRowLabels = 0
                ReDim extra.RowLabels(extra.NumRowLabels)
            End If

            ' NumRows and NumColumns are read after the heading shift above, so they count data
            ' rows and data columns only.
            pt.NumRows = source.RowCount
            pt.NumColumns = source.ColumnCount
            ' CInt of a Boolean gives -1 for True. PrintMatrix tests these flags only against 0 or
            ' copies them into he.
            pt.BoldHeaders = CInt(source.BoldHeaders2)
            pt.UnderlineHeaders = CInt(source.UnderlineHeaders2)
            pt.BoldColumnLabels = CInt(source.BoldColumnLabels2)
            pt.BoldRowLabels = CInt(source.BoldRowLabels2)

            ' This lets PrintMatrix underline the last data row above the totals.
            pt.UnderlineNextToLast = 1

            pt.MatFormat = 1   'Default is ColumnsAsDisplay
            pt.Dbl = 1         'Default is True
            pt.SectionTitle = source.SectionTitle2
            pt.SectionTreeTitleAdd = source.SectionTreeTitleAdd2

            extra.NotInTree = source.NotInTree2

            ' Only the first CornerTextCount entries are copied, at most five. The rest keep the
            ' Nothing left by ResetPrintType.
            If source.CornerTextCount >= 1 Then pt.CornerText1 = source.CornerTexts(1)
            If source.CornerTextCount >= 2 Then pt.CornerText2 = source.CornerTexts(2)
            If source.CornerTextCount >= 3 Then pt.CornerText3 = source.CornerTexts(3)
            If source.CornerTextCount >= 4 Then pt.CornerText4 = source.CornerTexts(4)
            If source.CornerTextCount >= 5 Then pt.CornerText5 = source.CornerTexts(5)
            If source.FooterCount >= 1 Then pt.Footer1 = source.Footers(1)
            If source.FooterCount >= 2 Then pt.Footer2 = source.Footers(2)
            If source.FooterCount >= 3 Then pt.Footer3 = source.Footers(3)
            If source.FooterCount >= 4 Then pt.Footer4 = source.Footers(4)

            ' Justification Left (0) becomes ruler style 1, and Right (1) becomes style 2.
            extra.ColumnJustifyType = source.ColumnJustify + 1
            extra.ColumnWidthType = source.ColumnWidthMode
            pt.IgnoreColumnHeaderWidths = source.IgnoreColumnHeaderWidths2

            ' Custom widths arrive as text that StringSplitter.SplitItems splits into entries 1 to
            ' count. Each entry is made positive with Math.Abs and then passed through
            ' InchesToTwips.
            If source.ColumnWidthMode = ColumnWidthMode.Custom Then
                count = StringSplitter.SplitItems(source.CustomColumnWidthText, widthTexts)
                ReDim extra.CustomColumnWidths(count)
                For k2 = 1 To count
                    extra.CustomColumnWidths(k2) = ProgressReporter.InchesToTwips(Math.Abs(MathHelper.ReadDouble(widthTexts(k2))))
                Next k2
            End If

            ' The label ruler gets one stop per data column, plus one for row labels and one for
            ' the total, capped at 13 to match LayoutColumnRulers. ResetLabelRuler repeats this
            ' rule. Example: 5 columns with row labels and a total give 7 stops.
            pt.LabelRuler.NumItems = MathHelper.MinOf(13, pt.NumColumns + If(extra.NumRowLabels > 0, 1, 0) + If(pt.SkipTotal = 0, 1, 0))
            ReDim pt.LabelRuler.TB(pt.LabelRuler.NumItems)
            ReDim pt.LabelRuler.Style(pt.LabelRuler.NumItems)
            If extra.NumRowLabels = 0 Then pt.LabelRuler.Style(0) = extra.ColumnJustifyType Else pt.LabelRuler.Style(0) = 1
            For k3 = 1 To pt.LabelRuler.NumItems
                pt.LabelRuler.Style(k3) = extra.ColumnJustifyType
            Next k3
            ' pt.Page takes the current page title from he, so each chunk's title block repeats
            ' it.
            pt.Page = he.Ptt

            PrintMatrix(pt, extra, table, he)

        End Sub

        ''' <summary>
        ''' Prints a grid laid out as FillMatrixCells lays it: rows 0 and 1 hold the column headings,
        ''' column 0 the row headings, the data start at row 2, and the last column holds the totals
        ''' unless SkipTotal is set. Columns go out MaxColumns at a time on the caller's rulers or,
        ''' with MaxColumns 0, as many as LayoutColumnRulers fits on the page; rows go out MaxRows at a
        ''' time when MaxRows is set. Every chunk repeats the title, headings and row headings.
        ''' </summary>
        Public Sub PrintMatrix(ByRef pt As MatPrintType, ByRef extra As MatPrintExtraType, ByRef table As Object(,), ByRef he As ReportTypes.HeType)
            Dim widths() As Single
            Dim cornerRuler As ReportTypes.RulerType
            ' labelShift is 1 when a row-label column sits between the headings and the data, and
            ' it offsets every widths index accordingly.
            Dim labelShift As Integer = If(extra.NumRowLabels > 0, 1, 0)
            ' totalCol is the grid's last column when totals print, and 0 otherwise; dataCols
            ' excludes the total column. Example: 4 data columns with totals give upper bound 5,
            ' totalCol 5 and dataCols 4.
            Dim totalCol As Integer = If(pt.SkipTotal = 0, table.GetUpperBound(1), 0)
            Dim dataCols As Integer = table.GetUpperBound(1) - If(totalCol > 0, 1, 0)
            Dim lastRow As Integer = table.GetUpperBound(0)
            Dim first, last, rowStart, row, col As Integer
            Dim widest As Single
            Dim segment As String = ""
            ' The grid may hold unused rows below the totals; they are not printed.
            If pt.NumRows > 0 Then lastRow = Math.Min(lastRow, pt.NumRows * Math.Max(1, pt.RowsPerCell) + 1 + If(totalCol > 0, Math.Max(1, pt.RowsPerCell), 0))
            ' Example for 3 rows, 2 tables and totals: lastRow = 3 * 2 + 1 + 2 = 9, so grid rows 2
            ' to 9 print. With MaxRows 0 the chunk size is lastRow - 1 = 8, so they all print in
            ' one chunk.
            Dim rowsPerChunk As Integer = If(pt.MaxRows > 0, pt.MaxRows, Math.Max(1, lastRow - 1))

            ' Header widths are left out of the measurement when IgnoreColumnHeaderWidths is set,
            ' and the corner is always measured bold.
            MeasureColumnWidths(widths, table, extra.NumRowLabels, extra.RowLabels, extra.RowLabelsTitle0, extra.RowLabelsTitle1, pt.BoldColumnLabels <> 0, pt.BoldHeaders <> 0, True, pt.IgnoreColumnHeaderWidths <> 0)
            ' Even gives every data column the widest data width; Custom takes the given widths.
            For col = 1 To dataCols
                widest = Math.Max(widest, widths(col + labelShift))
            Next col
            For col = 1 To dataCols
                ' Example for Even: measured widths 900, 1400 and 1100 all become 1400. For
                ' Custom, columns past CustomColumnWidths' upper bound keep their measured width.
                If extra.ColumnWidthType = ColumnWidthMode.Even Then widths(col + labelShift) = widest
                If extra.ColumnWidthType = ColumnWidthMode.Custom AndAlso extra.CustomColumnWidths IsNot Nothing AndAlso col <= extra.CustomColumnWidths.GetUpperBound(0) Then widths(col + labelShift) = extra.CustomColumnWidths(col)
            Next col

            ' FirstSectionTitle is set once, before any chunk is written.
            he.FirstSectionTitle = 1
            ' The outer loop walks data rows from grid row 2 in chunks, and for each row chunk the
            ' inner Do loop walks column blocks until every data column has printed. A wide table
            ' therefore prints all of its column blocks for one row chunk before moving down.
            For rowStart = 2 To lastRow Step rowsPerChunk
                first = 1
                Do
                    ' With MaxColumns set, the caller's rulers are used unchanged. Otherwise
                    ' LayoutColumnRulers fits as many columns from first as the page allows,
                    ' lowering last, and DataRuler becomes a clone of the resulting label ruler.
                    If pt.MaxColumns > 0 Then
                        last = Math.Min(dataCols, first + pt.MaxColumns - 1)
                    Else
                        last = dataCols
                        LayoutColumnRulers(first, last, widths, pt.LabelRuler, cornerRuler, pt, table, extra.NumRowLabels, extra.RowLabels)
                        pt.DataRuler = CType(pt.LabelRuler.Clone(), ReportTypes.RulerType)
                    End If

                    he.TitleRuler = pt.LabelRuler
                    he.Ptt = pt.Page
                    ReportPrinter.WriteTitleBlock(he)
                    ReportPrinter.ApplyTabStops(pt.LabelRuler, he)
                    ReportPrinter.ApplyFormatting(he, 1, 1)
                    ' With NotInTree set, the title is written as plain cells instead of as a
                    ' section header.
                    If extra.NotInTree Then
                        ReportPrinter.WriteCells(pt.SectionTitle, 0, he)
                    Else
                        ReportPrinter.WriteSectionHeader(pt.SectionTitle, pt.SectionTreeTitleAdd, 0, he)
                    End If
                    If pt.SkipBlankLineAfterTitle = 0 Then ReportPrinter.WriteBlankLine(he)
                    ReportPrinter.ApplyFormatting(he, 0, 0)

                    ' The column heading is centred over the data columns of this chunk.
                    If pt.ColumnHeading > "" Then
                        ' ComputeCenterRuler rebuilds cornerRuler for this chunk's first and last
                        ' columns. An empty cell comes first, then the heading is appended as the
                        ' Double cell.
                        ComputeCenterRuler(first, last, widths, extra.NumRowLabels, pt.LabelRuler, cornerRuler, pt)
                        ReportPrinter.ApplyTabStops(cornerRuler, he)
                        ReportPrinter.AppendStyledSegment(ReportPrinter.CellKind.OneAndHalf, segment, "", 0, he)
                        ReportPrinter.AppendStyledSegment(ReportPrinter.CellKind.Double, segment, pt.ColumnHeading, 0, he)
                    End If
                    ReportPrinter.ApplyTabStops(pt.LabelRuler, he)
                    If pt.HideColumnHeaders = 0 Then
                        ' With two header rows, grid rows 0 and 1 print; with one, only row 1
                        ' prints. Underline goes only on row 1, the row nearest the data.
                        For row = If(pt.NumHeaders = 2, 0, 1) To 1
                            he.Bold = pt.BoldHeaders
                            he.Underline = If(row = 1, pt.UnderlineHeaders, 0)
                            WriteMatrixRow(pt, extra, table, row, first, last, totalCol, he)
                        Next row
                        he.Bold = 0
                        he.Underline = 0
                    End If
                    ReportPrinter.ApplyTabStops(pt.DataRuler, he)
                    ' Example: with MaxRows 3 the first chunk prints rows 2 to 4, and Math.Min
                    ' stops the last chunk at lastRow.
                    For row = rowStart To Math.Min(lastRow, rowStart + rowsPerChunk - 1)
                        If (row Mod 10) = 0 Then ProgressReporter.DoEvents()
                        ' The row above the totals is underlined when asked for.
                        he.Underline = If(pt.UnderlineNextToLast <> 0 AndAlso totalCol > 0 AndAlso row = pt.NumRows * Math.Max(1, pt.RowsPerCell) + 1, -1, 0)
                        WriteMatrixRow(pt, extra, table, row, first, last, totalCol, he)
                    Next row
                    he.Underline = 0

                    If pt.Footer1 > "" Then ReportPrinter.WriteCells(pt.Footer1, 0, he)
                    If pt.Footer2 > "" Then ReportPrinter.WriteCells(pt.Footer2, 0, he)
                    If pt.Footer3 > "" Then ReportPrinter.WriteCells(pt.Footer3, 0, he)
                    If pt.Footer4 > "" Then ReportPrinter.WriteCells(pt.Footer4, 0, he)
                    first = last + 1
                    ' A page break is requested only when another column block or another row
                    ' chunk is still to come, so nothing follows the final chunk.
                    If first <= dataCols Or rowStart + rowsPerChunk <= lastRow Then ReportPrinter.InsertPageBreakIfNeeded(he)
                Loop While first <= dataCols
            Next rowStart
        End Sub

        ''' <summary>
        ''' A grid laid out as FillMatrixCells lays it, with no row labels beside the row headings.
        ''' </summary>
        Public Sub PrintMatrix(ByRef pt As MatPrintType, ByRef table As Object(,), ByRef he As ReportTypes.HeType)
            ' extra is a default MatPrintExtraType, so NumRowLabels is 0 and no label column is
            ' added or measured.
            Dim extra As MatPrintExtraType
            PrintMatrix(pt, extra, table, he)
        End Sub

        ''' <summary>
        ''' Writes grid row r: its row heading, the row label of its table (heading rows take the
        ''' label titles), columns first to last formatted by ColFormat, and the total.
        ''' </summary>
        Private Sub WriteMatrixRow(ByRef pt As MatPrintType, ByRef extra As MatPrintExtraType, ByRef table As Object(,), ByVal r As Integer, ByVal first As Integer, ByVal last As Integer, ByVal totalCol As Integer, ByRef he As ReportTypes.HeType)
            Dim cells As New List(Of Object)
            ' label picks which table's row label belongs to grid row r: data start at row 2 and
            ' repeat every RowsPerCell rows. Example with RowsPerCell 3: rows 2, 3 and 4 give
            ' labels 1, 2 and 3, and row 5 gives 1 again. A label number beyond NumRowLabels, such
            ' as that of the double-spacing row, prints empty.
            Dim label As Integer = ((r - 2) Mod Math.Max(1, pt.RowsPerCell)) + 1
            Dim segment As String = ""
            Dim value As Object
            Dim col As Integer
            cells.Add(table(r, 0))
            If extra.NumRowLabels > 0 Then
                If r < 2 Then
                    cells.Add(If(r = 0, extra.RowLabelsTitle0, extra.RowLabelsTitle1))
                Else
                    cells.Add(If(label <= extra.NumRowLabels, extra.RowLabels(label), ""))
                End If
            End If
            For col = first To last
                value = table(r, col)
                ' Only data rows (r >= 2) holding numeric values are formatted. ColFormat is
                ' indexed by position within the chunk, col - first + 1, and positions past its
                ' upper bound print as stored.
                If r >= 2 AndAlso pt.ColFormat IsNot Nothing AndAlso col - first + 1 <= pt.ColFormat.GetUpperBound(0) AndAlso IsNumeric(value) Then
                    If pt.ColFormat(col - first + 1) > "" Then value = ValueFormatter.FormatValue(value, pt.ColFormat(col - first + 1))
                End If
                cells.Add(value)
            Next col
            ' The total column is appended after the last column of every chunk, so each column
            ' block shows the totals.
            If totalCol > 0 Then cells.Add(table(r, totalCol))
            For col = 0 To cells.Count - 1
                ' Underlined rows go through ApplyStyleSegment instead of AppendStyledSegment.
                ' Either way, the final cell of the line is a CellKind.Double and the others are
                ' OneAndHalf.
                If he.Underline <> 0 Then
                    ReportPrinter.ApplyStyleSegment(If(col = cells.Count - 1, ReportPrinter.CellKind.Double, ReportPrinter.CellKind.OneAndHalf), segment, cells(col), pt.Dbl, he)
                Else
                    ReportPrinter.AppendStyledSegment(If(col = cells.Count - 1, ReportPrinter.CellKind.Double, ReportPrinter.CellKind.OneAndHalf), segment, cells(col), pt.Dbl, he)
                End If
            Next col
        End Sub

        'Main public table printing routine
        Friend Sub FillMatrixCells(ByVal source As MatrixSource, ByRef table As Object(,), ByRef pt As MatPrintType)

            ' Every table of the source is written into the same grid. The call for table 1
            ' allocates the grid and writes the headings, and the later calls add only data and
            ' totals at their own row offsets.
            Dim tableIndex As Integer
            For tableIndex = 1 To source.TableCount
                FillMatrixCells(tableIndex,
                    source.RowCount,
                    source.ColumnCount,
                    source.Tables(tableIndex).Cells,
                    source.ShowTotal,
                    source.Tables(tableIndex).RowTotals,
                    source.Tables(tableIndex).ColumnTotals,
                    source.Tables(tableIndex).GrandTotal,
                    source.CornerLabel,
                    source.RowHeadings,
                    source.ColumnHeading2,
                    source.ColumnLabels,
                    table, pt)
            Next tableIndex
        End Sub

        'Main public table printing routine
        Friend Sub FillMatrixCells(ByVal tableIndex As Integer, ByVal rows As Integer, ByVal cols As Integer, ByVal cells(,) As Object,
                                   ByVal showTotal As Boolean, ByVal rowTotals() As Object, ByVal columnTotals() As Object,
                                   ByVal grandTotal As Object, ByVal cornerLabel As String, ByVal rowHeadings() As Object,
                                   ByVal columnHeading As String, ByVal columnLabels() As Object, ByRef table As Object(,),
                                   ByRef pt As MatPrintType)
            ' Grid layout for RowsPerCell R: rows 0 and 1 hold the column headings and column 0
            ' the row headings. Data row i of table t goes to grid row i + t + (R - 1) * (i - 1),
            ' so the tables under one heading sit on consecutive rows. Totals go in column cols +
            ' 1 and in row rows * R + t + 1.
            Dim lastCol As Integer
            Dim lastRow As Integer = rows + 1 + If(showTotal, 1, 0)
            lastCol = cols + If(showTotal, 1, 0)
            ' size = R * (rows + 1 + total) covers every table's rows. Example: rows 3 and R 2
            ' with totals give size 10, while the last row written is 3 * 2 + 2 + 1 = 9.
            Dim size As Integer = pt.RowsPerCell * lastRow
            Dim label As Object
            Dim part1 As Object
            Dim part2 As Object
            Dim col, col2 As Integer
            Dim corner As Object
            Dim cornerPart1 As Object
            Dim cornerPart2 As Object
            Dim row, row2, col3, row3, col4 As Integer

            ' Only tableIndex 1 allocates the grid and writes the headings, so table 1 must be
            ' filled first. A ReDim on a later table would clear the rows already filled.
            If tableIndex = 1 Then
                ReDim table(size, lastCol)
                pt.ColumnHeading = columnHeading
                'Enter the top column headings
                If pt.NumHeaders = 2 Then
                    For col = 1 To cols
                        label = columnLabels(col)
                        ' ValueFormatter.SplitHeader divides a label into two parts. The first
                        ' part goes on row 1, just above the data, and the second on row 0.
                        ValueFormatter.SplitHeader(label, part1, part2)
                        table(1, col) = part1
                        table(0, col) = part2
                    Next col
                Else
                    For col2 = 1 To cols
                        table(1, col2) = columnLabels(col2)
                    Next col2
                End If
                'Optionally, add the last column heading.
                If showTotal Then
                    ' The total column and the total row share one heading, StringTable entry
                    ' 553682.
                    table(1, cols + 1) = StringTable.GetString(553682)
                End If

                'Enter the side column headings
                If pt.NumHeaders = 2 Then
                    corner = cornerLabel
                    ValueFormatter.SplitHeader(corner, cornerPart1, cornerPart2)
                    table(1, 0) = cornerPart1
                    table(0, 0) = cornerPart2
                Else
                    table(1, 0) = cornerLabel
                End If
                For row = 1 To rows
                    ' Example with R 2: the headings of rows 1, 2 and 3 go to grid rows 2, 4 and
                    ' 6.
                    table(row + 1 + (pt.RowsPerCell - 1) * (row - 1), 0) = rowHeadings(row)
                Next row
                If showTotal Then
                    table(rows * pt.RowsPerCell + 1 + 1, 0) = StringTable.GetString(553682)
                End If
            End If

            'Enter the data values
            For row2 = 1 To rows
                For col3 = 1 To cols
                    ' Example with R 2: row 1 of table 2 goes to grid row 3 and its row 2 to grid
                    ' row 5, each just below the matching row of table 1 at rows 2 and 4.
                    table(row2 + tableIndex + (pt.RowsPerCell - 1) * (row2 - 1), col3) = cells(row2, col3)
                Next col3
            Next row2

            If showTotal Then
                For row3 = 1 To rows
                    table(row3 + tableIndex + (pt.RowsPerCell - 1) * (row3 - 1), cols + 1) = rowTotals(row3)
                Next row3
                For col4 = 1 To cols
                    ' Column totals of table t land on row rows * R + t + 1, one row per table
                    ' below the data, and the grand total sits in that row's total column.
                    table(rows * pt.RowsPerCell + tableIndex + 1, col4) = columnTotals(col4)
                Next col4
                table(rows * pt.RowsPerCell + tableIndex + 1, cols + 1) = grandTotal
            End If
        End Sub

        ''' <summary>
        ''' Builds a one-table MatrixSource from plain arrays and prints it through PrintMatrixData.
        ''' cells is read 1-based up to its upper bounds, which become RowCount and ColumnCount.
        ''' rowHeadings, columnLabels and cells are cloned, so the heading shift in PrintMatrixData
        ''' works on copies. Nothing or empty columnLabels hide the column header rows. Nothing
        ''' rowHeadings make the first data column serve as the headings.
        ''' </summary>
        Public Sub PrintMatrix(ByVal title As String, ByVal rowHeadings() As Object, ByVal columnLabels() As Object, ByVal cells(,) As Object, ByRef he As ReportTypes.HeType,
                               Optional ByVal treeTitle As String = "", Optional ByVal twoHeaders As Boolean = False,
                               Optional ByVal justify As Justification = Justification.Left,
                               Optional ByVal widthMode As ColumnWidthMode = ColumnWidthMode.Auto,
                               Optional ByVal customWidths As String = "", Optional ByVal ignoreHeaderWidths As Boolean = False)
            Dim source As MatrixSource
            Dim cols As Integer
            Dim rows As Integer = cells.GetUpperBound(0)
            cols = cells.GetUpperBound(1)

            source.SectionTitle2 = title
            source.SectionTreeTitleAdd2 = treeTitle
            source.ColumnJustify = justify
            source.ColumnWidthMode = widthMode
            source.BoldColumnLabels2 = True
            source.IgnoreColumnHeaderWidths2 = CInt(ignoreHeaderWidths)
            ' CInt(True) is -1, and PrintMatrixData treats any nonzero HeaderFlag as two header
            ' rows.
            source.HeaderFlag = CInt(twoHeaders)
            If source.ColumnWidthMode = ColumnWidthMode.Custom Then
                source.CustomColumnWidthText = customWidths
            End If
            ' Allocate sizes every array from the counts. The clones below then replace the
            ' allocated RowHeadings, ColumnLabels and Cells.
            source.Allocate(1, rows, cols)
            If rowHeadings IsNot Nothing Then
                source.RowHeadings = CType(rowHeadings.Clone(), Object())
            Else
                source.RowHeadings = Nothing
            End If
            If columnLabels IsNot Nothing Then
                If columnLabels.Length > 0 Then
                    source.HideColumnHeaders2 = 0
                    source.ColumnLabels = CType(columnLabels.Clone(), Object())
                Else
                    source.HideColumnHeaders2 = 1
                End If
            Else
                source.HideColumnHeaders2 = 1
            End If
            source.Tables(1).Cells = CType(cells.Clone(), Object(,))
            PrintMatrixData(source, he)
            ' Allocate(0, 0, 0) shrinks the source's arrays to single entries once printing is
            ' done.
            source.Allocate(0, 0, 0)
        End Sub

        ''' <summary>
        ''' Follows the same path as PrintMatrix(title, ...) with fixed styling: ColumnJustify 1
        ''' (ruler style 2), automatic widths, underlined but not bold headers, one header row, and
        ''' the title written as plain cells because NotInTree2 is set. columnHeading is centred
        ''' over each column block. cornerLabel is replaced when rowHeadings is Nothing, because
        ''' PrintMatrixData then takes the corner from the first column label.
        ''' </summary>
        Public Sub PrintMatrixWithLabels(ByVal title As String, ByVal cornerLabel As String, ByVal columnHeading As String, ByVal rowHeadings() As Object, ByVal columnLabels() As Object, ByVal cells(,) As Object, ByRef he As ReportTypes.HeType)
            Dim source As MatrixSource
            Dim cols As Integer
            Dim rows As Integer = cells.GetUpperBound(0)
            cols = cells.GetUpperBound(1)

            source.SectionTitle2 = title
            source.ColumnJustify = 1
            source.ColumnWidthMode = ColumnWidthMode.Auto
            source.IgnoreColumnHeaderWidths2 = 0
            source.BoldColumnLabels2 = False
            source.NotInTree2 = True
            source.UnderlineHeaders2 = True
            source.BoldHeaders2 = False
            source.BoldRowLabels2 = False
            source.HeaderFlag = 0
            source.CornerLabel = cornerLabel
            source.ColumnHeading2 = columnHeading
            source.Allocate(1, rows, cols)
            If rowHeadings IsNot Nothing Then
                source.RowHeadings = CType(rowHeadings.Clone(), Object())
            Else
                source.RowHeadings = Nothing
            End If
            If columnLabels IsNot Nothing Then
                If columnLabels.Length > 0 Then
                    source.HideColumnHeaders2 = 0
                    source.ColumnLabels = CType(columnLabels.Clone(), Object())
                Else
                    source.HideColumnHeaders2 = 1
                End If
            Else
                source.HideColumnHeaders2 = 1
            End If
            source.Tables(1).Cells = CType(cells.Clone(), Object(,))
            PrintMatrixData(source, he)
            source.Allocate(0, 0, 0)
        End Sub

        ''' <summary>
        ''' Returns Int((total - used - reserved) / perPage) - 1, never less than 0. Example: total
        ''' 100, used 10, reserved 5 and perPage 20 give Int(4.25) - 1 = 3. perPage must be nonzero.
        ''' </summary>
        Public Function CountPages(ByRef total As Integer, ByRef used As Integer, ByRef perPage As Integer, ByRef reserved As Integer) As Integer
            Dim pages As Integer = CInt(VB.Int((total - used - reserved) / perPage) - 1)
            If pages < 0 Then pages = 0
            CountPages = pages
        End Function

        'result = a * b, or a' * b when transpose <> 0
        Public Sub MultiplyMatrices(ByRef transpose As Integer, ByRef rows As Integer, ByRef inner As Integer, ByRef cols As Integer, ByRef a As Double(,), ByRef b As Double(,), ByRef result As Double(,))
            ' a is rows by inner and b is inner by cols, all 1-based, and the sums build directly
            ' in result, which ReDim has just cleared. With transpose nonzero, a is rows by inner
            ' and b rows by cols, and result becomes inner by cols. Example without transpose: a =
            ' (1, 2) as one row and b = (3, 4) as one column give result(1, 1) = 1 * 3 + 2 * 4 =
            ' 11.
            Dim row, col, k, row2, col2, k2 As Integer
            If transpose = 0 Then
                ReDim result(rows, cols)
                For row = 1 To rows
                    For col = 1 To cols
                        For k = 1 To inner
                            result(row, col) = result(row, col) + a(row, k) * b(k, col)
                        Next k
                    Next col
                Next row
            Else
                ReDim result(inner, cols)
                For row2 = 1 To inner
                    For col2 = 1 To cols
                        For k2 = 1 To rows
                            result(row2, col2) = result(row2, col2) + a(k2, row2) * b(k2, col2)
                        Next k2
                    Next col2
                Next row2
            End If
        End Sub

        ''' <summary>
        ''' Returns the same products as MultiplyMatrices, but each sum gathers in a local variable
        ''' and is stored once, and the outer loop runs over columns. ComputeProductTrace uses it
        ''' with transpose 0.
        ''' </summary>
        Public Sub MultiplyMatrixVariant(ByRef transpose As Integer, ByRef rows As Integer, ByRef inner As Integer, ByRef cols As Integer, ByRef a As Double(,), ByRef b As Double(,), ByRef result As Double(,))
            Dim sum As Double
            Dim col, row, k, col2, row2, k2 As Integer
            If transpose = 0 Then
                ReDim result(rows, cols)
                For col = 1 To cols
                    For row = 1 To rows
                        sum = 0
                        For k = 1 To inner
                            sum += a(row, k) * b(k, col)
                        Next k
                        result(row, col) = sum
                    Next row
                Next col
            Else
                ReDim result(inner, cols)
                For col2 = 1 To cols
                    For row2 = 1 To inner
                        sum = 0
                        For k2 = 1 To rows
                            sum += a(k2, row2) * b(k2, col2)
                        Next k2
                        result(row2, col2) = sum
                    Next row2
                Next col2
            End If
        End Sub

        'result = x' * w * x (symmetric), negated when sign = -1
        Public Sub MultiplySandwich(ByRef sign As Integer, ByRef rows As Integer, ByRef size As Integer, ByRef x As Double(,), ByRef w As Double(,), ByRef result As Double(,))
            ' Computes x' * w' * x, which equals x' * w * x when w is symmetric: each entry sums
            ' x(k, row) * w(k2, k) * x(k2, col), with x rows by size and w rows by rows. Only col
            ' >= row is summed and then mirrored, so the result is symmetric. Terms whose x(k,
            ' row) is zero are skipped, and sign -1 negates every entry.
            ReDim result(size, size)
            Dim factor, sum As Double
            Dim row, col, k, k2 As Integer
            For row = 1 To size
                For col = row To size
                    sum = 0
                    For k = 1 To rows
                        factor = x(k, row)
                        If factor <> 0 Then
                            For k2 = 1 To rows
                                sum += factor * x(k2, col) * w(k2, k)
                            Next k2
                        End If
                    Next k
                    If sign = -1 Then
                        result(row, col) = -sum
                    Else
                        result(row, col) = sum
                    End If
                    result(col, row) = result(row, col)
                Next col
            Next row
        End Sub

        ''' <summary>
        ''' Gives the same result as MultiplySandwich, calling ProgressReporter.DoEvents once per
        ''' row when size exceeds 10.
        ''' </summary>
        Public Sub MultiplySandwichWithProgress(ByRef sign As Integer, ByRef rows As Integer, ByRef size As Integer, ByRef x As Double(,), ByRef w As Double(,), ByRef result As Double(,), ByRef panel As FENBEFEN.PanelFrm)
            ReDim result(size, size)
            Dim factor, sum As Double
            Dim row, col, k, k2 As Integer
            For row = 1 To size
                If size > 10 Then ProgressReporter.DoEvents()
                For col = row To size
                    sum = 0
                    For k = 1 To rows
                        factor = x(k, row)
                        If factor <> 0 Then
                            For k2 = 1 To rows
                                sum += factor * x(k2, col) * w(k2, k)
                            Next k2
                        End If
                    Next k
                    If sign = -1 Then
                        result(row, col) = -sum
                    Else
                        result(row, col) = sum
                    End If
                    result(col, row) = result(row, col)
                Next col
            Next row
        End Sub

        'result = x * w * x'
        Public Sub MultiplyTripleProduct(ByRef size As Integer, ByRef inner As Integer, ByRef x As Double(,), ByRef w As Double(,), ByRef result As Double(,))
            ' Computes x * w * x' in full: entry (row, col) sums x(row, k) * w(k, k2) * x(col,
            ' k2), with x size by inner and w inner by inner. Nothing is mirrored, so w need not
            ' be symmetric.
            ReDim result(size, size)
            Dim factor, sum As Double
            Dim row, col, k, k2 As Integer
            For row = 1 To size
                For col = 1 To size
                    sum = 0
                    For k = 1 To inner
                        factor = x(row, k)
                        For k2 = 1 To inner
                            sum += factor * x(col, k2) * w(k, k2)
                        Next k2
                    Next k
                    result(row, col) = sum
                Next col
            Next row
        End Sub

        ''' <summary>
        ''' Works as MultiplyTripleProduct does, but skips every k whose x(row, k) is zero, since
        ''' those terms add zero.
        ''' </summary>
        Public Sub MultiplyTripleProductSkipZeros(ByRef size As Integer, ByRef inner As Integer, ByRef x As Double(,), ByRef w As Double(,), ByRef result As Double(,))
            ReDim result(size, size)
            Dim factor, sum As Double
            Dim row, col, k, k2 As Integer
            For row = 1 To size
                For col = 1 To size
                    sum = 0
                    For k = 1 To inner
                        factor = x(row, k)
                        If factor <> 0 Then
                            For k2 = 1 To inner
                                sum += factor * x(col, k2) * w(k, k2)
                            Next k2
                        End If
                    Next k
                    result(row, col) = sum
                Next col
            Next row
        End Sub

        'result = a * a'
        Public Sub MultiplyByTranspose(ByRef rows As Integer, ByRef cols As Integer, ByRef a As Double(,), ByRef result As Double(,))
            ' Computes a * a', where a is rows by cols and result rows by rows. The sums
            ' accumulate in the cleared result, and both triangles are computed.
            ReDim result(rows, rows)
            Dim row, col, k As Integer
            For row = 1 To rows
                For col = 1 To rows
                    For k = 1 To cols
                        result(row, col) = result(row, col) + a(row, k) * a(col, k)
                    Next k
                Next col
            Next row
        End Sub

        'result = a' * a
        Public Sub ComputeNormalMatrix(ByRef rows As Integer, ByRef cols As Integer, ByRef a As Double(,), ByRef result As Double(,))
            ' Computes a' * a, where a is rows by cols and result cols by cols; only col >= row is
            ' summed, then both mirror cells get the value. Example: a with rows (1, 2) and (3, 4)
            ' gives result(1, 2) = 1 * 2 + 3 * 4 = 14.
            ReDim result(cols, cols)
            Dim sum As Double
            Dim row, col, k As Integer
            For row = 1 To cols
                For col = row To cols
                    sum = 0
                    For k = 1 To rows
                        sum += a(k, col) * a(k, row)
                    Next k
                    result(col, row) = sum
                    result(row, col) = sum
                Next col
            Next row
        End Sub

        'mode 0: result = a * v, mode 1: result = a' * v, mode 2: result(1) = v' * a * v
        Public Sub MultiplyMatrixVector(ByRef mode As Integer, ByRef rows As Integer, ByRef cols As Integer, ByRef a As Double(,), ByRef v As Double(), ByRef result As Double())
            ' Each mode first lists where v is nonzero in nonZero(1 to count), then sums only over
            ' those positions. Mode 0 needs v of length cols and returns rows entries. Mode 1
            ' needs v of length rows and returns cols entries taken down a's columns. Mode 2
            ' treats a as rows by rows and returns v' * a * v in result(1). Any other mode leaves
            ' result untouched.
            Dim total As Double
            Dim row, k As Integer
            Dim nonZero() As Integer
            Dim col2, k2, col, k3, count As Integer
            Dim sum As Double

            Select Case mode
                Case 0
                    ReDim result(rows)
                    ReDim nonZero(cols)
                    count = 0
                    For col = 1 To cols
                        If v(col) <> 0 Then
                            count = count + 1
                            nonZero(count) = col
                        End If
                    Next col
                    For row = 1 To rows
                        sum = 0
                        For k3 = 1 To count
                            col = nonZero(k3)
                            ' Example for mode 0: v = (0, 2, 0) lists only column 2, so
                            ' result(row) = 2 * a(row, 2).
                            sum += a(row, col) * v(col)
                        Next k3
                        result(row) = sum
                    Next row
                Case 1
                    ReDim result(cols)
                    ReDim nonZero(rows)
                    count = 0
                    For col = 1 To rows
                        If v(col) <> 0 Then
                            count = count + 1
                            nonZero(count) = col
                        End If
                    Next col
                    For row = 1 To cols
                        sum = 0
                        For k3 = 1 To count
                            col = nonZero(k3)
                            sum += a(col, row) * v(col)
                        Next k3
                        result(row) = sum
                    Next row
                Case 2
                    ReDim result(1)
                    ReDim nonZero(rows)
                    count = 0
                    For col = 1 To rows
                        If v(col) <> 0 Then
                            count = count + 1
                            nonZero(count) = col
                        End If
                    Next col
                    total = 0
                    For k = 1 To count
                        row = nonZero(k)
                        For k2 = 1 To count
                            col2 = nonZero(k2)
                            total += v(row) * v(col2) * a(row, col2)
                        Next k2
                    Next k
                    result(1) = total
            End Select
        End Sub

        ''' <summary>
        ''' Returns v' * a * v over indexes 1 to size, skipping zero entries of v; size below 1
        ''' gives 0.
        ''' </summary>
        Public Sub ComputeSparseQuadraticForm(ByRef size As Integer, ByRef v As Double(), ByRef a As Double(,), ByRef result As Double)
            result = 0
            If size < 1 Then
                result = 0
                Exit Sub
            End If
            Dim row, k As Integer
            Dim nonZero(size) As Integer
            Dim col, k2 As Integer
            Dim count As Integer = 0
            For row = 1 To size
                If v(row) <> 0 Then
                    count = count + 1
                    nonZero(count) = row
                End If
            Next row
            For k = 1 To count
                row = nonZero(k)
                For k2 = 1 To count
                    col = nonZero(k2)
                    ' Example: v = (1, 0, 2) sums only rows and columns 1 and 3, giving a(1,1) + 2
                    ' * a(1,3) + 2 * a(3,1) + 4 * a(3,3).
                    result = result + v(row) * v(col) * a(row, col)
                Next k2
            Next k
        End Sub

        ''' <summary>
        ''' Sums a(k) * b(k) for k from 1 to size. Element 0 is ignored, and size 0 gives 0.
        ''' </summary>
        Public Sub DotProduct(ByRef size As Integer, ByRef a As Double(), ByRef b As Double(), ByRef result As Double)
            result = 0
            Dim k As Integer
            For k = 1 To size
                result = result + a(k) * b(k)
            Next k
        End Sub

        ''' <summary>
        ''' Sums the full v' * a * v over every pair. ComputeSparseQuadraticForm forms the same sum
        ''' while leaving out the zero terms.
        ''' </summary>
        Public Sub ComputeQuadraticForm(ByRef size As Integer, ByRef v As Double(), ByRef a As Double(,), ByRef result As Double)
            result = 0
            If size < 1 Then
                result = 0
                Exit Sub
            End If
            Dim row, col As Integer
            For row = 1 To size
                For col = 1 To size
                    result = result + v(row) * v(col) * a(row, col)
                Next col
            Next row
        End Sub

        ''' <summary>
        ''' Computes v' * inverse(a) * v on a private copy, so a is left unchanged.
        ''' InvertMatrixInPlace zeroes the row and column of any pivot not above
        ''' ReportSettings.Epsilon, so those directions contribute nothing to the result.
        ''' </summary>
        Public Sub ComputeInverseQuadraticForm(ByRef size As Integer, ByRef v As Double(), ByRef a As Double(,), ByRef result As Double)
            result = 0
            If size < 1 Then
                result = 0
                Exit Sub
            End If
            Dim inverse(size, size) As Double
            Dim determinant As Double
            Dim row, col As Integer
            For row = 1 To size
                For col = 1 To size
                    inverse(row, col) = a(row, col)
                Next col
            Next row
            InvertMatrixInPlace(inverse, size, determinant, ReportSettings.Epsilon)
            For row = 1 To size
                For col = 1 To size
                    result = result + v(row) * v(col) * inverse(row, col)
                Next col
            Next row
        End Sub

        ''' <summary>
        ''' Builds the (rows1 * rows2) by (cols1 * cols2) block matrix in which block (i2, j2) is
        ''' b(i2, j2) times all of a. Entry (i1, j1) of that block sits at row (i2 - 1) * rows1 + i1
        ''' and column (j2 - 1) * cols1 + j1, which is the standard Kronecker product of b with a.
        ''' Example with a 2 by 2: b(2, 1) * a(1, 2) lands at row 3, column 2.
        ''' </summary>
        Public Sub KroneckerProduct(ByRef rows1 As Integer, ByRef cols1 As Integer, ByRef a As Double(,), ByRef rows2 As Integer, ByRef cols2 As Integer, ByRef b As Double(,), ByRef resultRows As Integer, ByRef resultCols As Integer, ByRef result As Double(,))
            resultRows = rows1 * rows2
            resultCols = cols1 * cols2
            ReDim result(resultRows, resultCols)
            Dim col As Integer
            Dim row As Integer = 0
            Dim i2, i1, j2, j1 As Integer
            For i2 = 1 To rows2
                For i1 = 1 To rows1
                    row = row + 1
                    col = 0
                    For j2 = 1 To cols2
                        For j1 = 1 To cols1
                            col = col + 1
                            result(row, col) = a(i1, j1) * b(i2, j2)
                        Next j1
                    Next j2
                Next i1
            Next i2
        End Sub

        ''' <summary>
        ''' Uses the same layout as KroneckerProduct, but a zero b(i2, j2) skips its block and only
        ''' advances col by cols1. That block keeps the zeros left by ReDim.
        ''' </summary>
        Public Sub SparseKroneckerProduct(ByRef rows1 As Integer, ByRef cols1 As Integer, ByRef a As Double(,), ByRef rows2 As Integer, ByRef cols2 As Integer, ByRef b As Double(,), ByRef resultRows As Integer, ByRef resultCols As Integer, ByRef result As Double(,))
            resultRows = rows1 * rows2
            resultCols = cols1 * cols2
            ReDim result(resultRows, resultCols)
            Dim factor As Double
            Dim col As Integer
            Dim row As Integer = 0
            Dim i2, i1, j2, j1 As Integer
            For i2 = 1 To rows2
                For i1 = 1 To rows1
                    row = row + 1
                    col = 0
                    For j2 = 1 To cols2
                        factor = b(i2, j2)
                        If factor <> 0 Then
                            For j1 = 1 To cols1
                                col = col + 1
                                result(row, col) = a(i1, j1) * factor
                            Next j1
                        Else
                            col = col + cols1
                        End If
                    Next j2
                Next i1
            Next i2
        End Sub

        ''' <summary>
        ''' Performs Gauss-Jordan inversion in place, taking pivots down the diagonal with no row
        ''' exchanges. determinant returns the product of the accepted pivots, or 0 once any pivot
        ''' is rejected. A pivot must be greater than ReportSettings.Epsilon, so zero and negative
        ''' pivots are both rejected. The row and column of a rejected pivot are zeroed, and the
        ''' rest of the matrix is still inverted.
        ''' </summary>
        Public Sub InvertMatrixInPlace(ByRef a As Double(,), ByRef size As Integer, ByRef determinant As Double, ByRef tolerance As Double)
            determinant = 1
            Dim pivot, factor As Double
            Dim k, col, row, col2, k2 As Integer
            For k = 1 To size
                If (k Mod 20) = 0 Then ProgressReporter.DoEvents()
                pivot = a(k, k)
                If pivot > ReportSettings.Epsilon Then
                    determinant = determinant * pivot
                    ' Setting a(k, k) to 1 before the row is divided leaves 1/pivot there. In the
                    ' same way, zeroing a(row, k) before the elimination leaves -factor/pivot, so
                    ' the inverse forms in the same array. Example for the 1 by 1 matrix (4): the
                    ' cell becomes 0.25 and determinant 4.
                    a(k, k) = 1
                    For col = 1 To size
                        a(k, col) = a(k, col) / pivot
                    Next col
                    For row = 1 To size
                        If row <> k Then
                            factor = a(row, k)
                            a(row, k) = 0
                            For col2 = 1 To size
                                a(row, col2) = a(row, col2) - a(k, col2) * factor
                            Next col2
                        End If
                    Next row
                Else
                    ' Once any pivot fails, determinant stays 0, because later pivots only
                    ' multiply it.
                    determinant = 0
                    For k2 = 1 To size
                        a(k, k2) = 0
                        a(k2, k) = 0
                    Next k2
                End If
            Next k
        End Sub

        ''' <summary>
        ''' result receives a copy of source, which is left as is. deficient counts the rejected
        ''' pivots, so the rank is size - deficient. Mode 0 inverts as InvertMatrixInPlace does but
        ''' compares the pivot's magnitude to a relative limit, so negative pivots are accepted. Any
        ''' other mode only replaces the diagonal entries by their reciprocals and keeps the
        ''' off-diagonal entries of source.
        ''' </summary>
        Public Sub InvertAndGetRank(ByRef mode As Integer, ByRef source As Double(,), ByRef result As Double(,), ByRef size As Integer, ByRef determinant As Double, ByRef deficient As Integer, ByRef tolerance As Double)
            ReDim result(size, size)
            Dim limit, pivot, factor As Double
            Dim k, col, row, col2, k2, k3 As Integer

            CopyMatrixWithThreshold(1, size, 1, size, source, result, 0)
            deficient = 0
            determinant = 1
            If mode = 0 Then
                For k = 1 To size
                    If (k Mod 100) = 0 Then ProgressReporter.DoEvents()
                    pivot = result(k, k)
                    ' The limit is ReportSettings.Epsilon times the original diagonal entry, or
                    ' Epsilon itself when that entry is below Epsilon. Example: with source(k, k)
                    ' = 1000, the pivot is rejected if its magnitude after earlier eliminations is
                    ' at most 1000 * Epsilon.
                    If source(k, k) < ReportSettings.Epsilon Then
                        limit = ReportSettings.Epsilon
                    Else
                        limit = ReportSettings.Epsilon * source(k, k)
                    End If
                    If Math.Abs(pivot) > limit Then
                        determinant = determinant * pivot
                        result(k, k) = 1
                        For col = 1 To size
                            result(k, col) = result(k, col) / pivot
                        Next col
                        For row = 1 To size
                            If row <> k Then
                                factor = result(row, k)
                                ' Rows whose entry in column k is already zero need no elimination
                                ' and are skipped.
                                If factor <> 0 Then
                                    result(row, k) = 0
                                    For col2 = 1 To size
                                        result(row, col2) = result(row, col2) - result(k, col2) * factor
                                    Next col2
                                End If
                            End If
                        Next row
                    Else
                        ' A rejected pivot zeroes row and column k but leaves determinant at the
                        ' product so far.
                        deficient = deficient + 1
                        For k2 = 1 To size
                            result(k, k2) = 0
                            result(k2, k) = 0
                        Next k2
                    End If
                Next k
            Else
                For k3 = 1 To size
                    pivot = result(k3, k3)
                    If source(k3, k3) < ReportSettings.Epsilon Then
                        limit = ReportSettings.Epsilon
                    Else
                        limit = ReportSettings.Epsilon * source(k3, k3)
                    End If
                    If Math.Abs(pivot) > limit Then
                        determinant = determinant * pivot
                        result(k3, k3) = 1 / result(k3, k3)
                    Else
                        deficient = deficient + 1
                    End If
                Next k3
            End If
        End Sub

        ''' <summary>
        ''' Returns the sum of a(1, 1) to a(size, size) as a boxed Double; size below 1 gives 0.
        ''' </summary>
        Public Function ComputeTrace(ByRef size As Integer, ByRef a As Double(,)) As Object
            Dim sum As Double
            Dim k As Integer
            If size < 1 Then
                sum = 0
            Else
                sum = a(1, 1)
                For k = 2 To size
                    sum += a(k, k)
                Next k
            End If
            ComputeTrace = sum
        End Function

        ''' <summary>
        ''' Forms the whole product a * b with MultiplyMatrixVariant, then sums its diagonal.
        ''' ComputeProductTraceDirect gives the same trace without building the product.
        ''' </summary>
        Public Function ComputeProductTrace(ByRef size As Integer, ByRef a As Double(,), ByRef b As Double(,)) As Object
            Dim product(0, 0) As Double
            MultiplyMatrixVariant(0, size, size, size, a, b, product)
            ComputeProductTrace = ComputeTrace(size, product)
        End Function

        ''' <summary>
        ''' Sums a(row, col) * b(col, row) over all pairs, which adds up the diagonal of a * b using
        ''' no extra array. Example with size 2: a(1, 2) * b(2, 1) and a(2, 1) * b(1, 2) join the
        ''' products on the diagonal.
        ''' </summary>
        Public Function ComputeProductTraceDirect(ByRef size As Integer, ByRef a As Double(,), ByRef b As Double(,)) As Double
            Dim sum As Double = 0
            Dim row, col As Integer
            For row = 1 To size
                For col = 1 To size
                    sum += a(row, col) * b(col, row)
                Next col
            Next row
            Return sum
        End Function

        ''' <summary>
        ''' a is rows by cols, and result is reallocated as cols by rows, so result(col, row) =
        ''' a(row, col).
        ''' </summary>
        Public Sub TransposeMatrix(ByRef rows As Integer, ByRef cols As Integer, ByRef a As Double(,), ByRef result As Double(,))
            ReDim result(cols, rows)
            Dim row, col As Integer
            For row = 1 To rows
                For col = 1 To cols
                    result(col, row) = a(row, col)
                Next col
            Next row
        End Sub

        ''' <summary>
        ''' For rows 1 to rows, sorts the first counts(row) entries of each row with
        ''' ArraySorter.Sort on a 1-based copy and writes them back. Entries beyond counts(row) are
        ''' untouched.
        ''' </summary>
        Public Sub SortRowValues(ByRef rows As Integer, ByRef counts As Integer(), ByRef a As Double(,))
            Dim maxCount As Integer = counts(1)
            Dim count As Integer
            Dim values() As Double
            Dim k, row, col, col2 As Integer
            For k = 2 To rows
                If maxCount < counts(k) Then
                    maxCount = counts(k)
                End If
            Next k
            For row = 1 To rows
                count = counts(row)
                ReDim values(count)
                For col = 1 To count
                    values(col) = a(row, col)
                Next col
                ArraySorter.Sort(count, values)
                For col2 = 1 To count
                    a(row, col2) = values(col2)
                Next col2
            Next row
        End Sub

        ''' <summary>
        ''' Works as SortRowValues does, but rows run from 0 and counts(0) is read, so counts needs
        ''' entries 0 to rows. Columns still start at 1.
        ''' </summary>
        Public Sub SortRowValuesZeroBased(ByRef rows As Integer, ByRef counts As Integer(), ByRef a As Double(,))
            Dim maxCount As Integer = counts(0)
            Dim count As Integer
            Dim values() As Double
            Dim k, row, col, col2 As Integer
            For k = 1 To rows
                If maxCount < counts(k) Then
                    maxCount = counts(k)
                End If
            Next k
            For row = 0 To rows
                count = counts(row)
                ReDim values(count)
                For col = 1 To count
                    values(col) = a(row, col)
                Next col
                ArraySorter.Sort(count, values)
                For col2 = 1 To count
                    a(row, col2) = values(col2)
                Next col2
            Next row
        End Sub

        'target = target + scale * source
        Public Sub AddScaledMatrix(ByRef rows As Integer, ByRef cols As Integer, ByRef scale As Double, ByRef source As Double(,), ByRef target As Double(,))
            ' Adds scale * source into target over rows 1 to rows and columns 1 to cols, in place.
            ' Scales of exactly 1 and -1 take loops without the multiplication.
            Dim row, col, row2, col2, row3, col3 As Integer
            If scale = 1 Then
                For row = 1 To rows
                    For col = 1 To cols
                        target(row, col) = target(row, col) + source(row, col)
                    Next col
                Next row
            ElseIf scale = -1 Then
                For row2 = 1 To rows
                    For col2 = 1 To cols
                        target(row2, col2) = target(row2, col2) - source(row2, col2)
                    Next col2
                Next row2
            Else
                For row3 = 1 To rows
                    For col3 = 1 To cols
                        target(row3, col3) = target(row3, col3) + scale * source(row3, col3)
                    Next col3
                Next row3
            End If
        End Sub

        ''' <summary>
        ''' The rank comes from the deficient count of InvertAndGetRank mode 0, as rows minus the
        ''' rejected pivots. A square a with mode 0 is tested directly; otherwise a * a' (rows by
        ''' rows) is tested, which has the same rank as a. The result depends on
        ''' ReportSettings.Epsilon, taken relative to each diagonal entry.
        ''' </summary>
        Public Function ComputeRank(ByRef mode As Integer, ByRef rows As Integer, ByRef cols As Integer, ByRef a As Double(,)) As Integer
            Dim determinant As Double
            Dim rank As Integer
            Dim product(0, 0) As Double
            Dim inverse(0, 0) As Double
            If mode = 0 And rows = cols Then
                InvertAndGetRank(0, a, inverse, rows, determinant, rank, ReportSettings.Epsilon)
                ' Until this line, rank held the deficient count.
                rank = rows - rank
            Else
                MultiplyByTranspose(rows, cols, a, product)
                InvertAndGetRank(0, product, inverse, rows, determinant, rank, ReportSettings.Epsilon)
                rank = rows - rank
            End If
            Return rank
        End Function

        'Eigenvalues (sorted from largest to smallest) and eigenvectors of a symmetric matrix.
        Public Sub ComputeEigenDecomposition(ByRef size As Integer, ByRef packed As Integer, ByRef source As Double(,), ByRef values As Double(), ByRef vectors As Double(,))
            ' work is the off-diagonal buffer shared by ReduceSymmetricMatrix and RunQRIteration.
            ' On return, values holds the eigenvalues and column k of vectors the eigenvector of
            ' values(k).
            Dim work(size) As Double
            Dim offset, block As Integer
            Dim best As Integer
            Dim maxIterations As Integer = 200
            ProgressReporter.DoEvents()
            Dim largest As Double
            Dim row, col, row2, col2, k, k2, k3 As Integer

            ' packed 0 reads each (row, col) through MapToBlockIndex as source(block, offset), so
            ' source holds packed storage, and vectors and values must already be sized by the
            ' caller. Any other value copies a full square source and allocates both outputs here.
            If packed = 0 Then
                For row = 1 To size
                    work(row) = 0
                    For col = 1 To size
                        MapToBlockIndex(row, col, block, offset)
                        vectors(row, col) = source(block, offset)
                    Next col
                Next row
            Else
                ReDim vectors(size, size)
                ReDim values(size)
                For row2 = 1 To size
                    work(row2) = 0
                    For col2 = 1 To size
                        vectors(row2, col2) = source(row2, col2)
                    Next col2
                Next row2
            End If
            ' Order matters: ReduceSymmetricMatrix leaves the tridiagonal diagonal in values, the
            ' subdiagonal in work and the accumulated transformation in vectors, and
            ' RunQRIteration refines all three in place.
            ReduceSymmetricMatrix(size, values, vectors, work)
            RunQRIteration(size, maxIterations, values, vectors, work)
            ProgressReporter.DoEvents()

            'Sort the eigenvalues and vectors
            For k = 1 To size - 1
                If (k Mod 4) = 0 Then ProgressReporter.DoEvents()
                ' This is a descending selection sort. Each pass takes the largest remaining
                ' value, the later one on ties because of >=, and swaps it and its vector column
                ' into place. Example: values (2, 5, 3) become (5, 2, 3) after pass 1 and (5, 3,
                ' 2) after pass 2.
                best = k
                largest = values(k)
                For k2 = k + 1 To size
                    If values(k2) >= largest Then
                        best = k2
                        largest = values(k2)
                    End If
                Next k2
                If best <> k Then
                    values(best) = values(k)
                    values(k) = largest
                    For k3 = 1 To size
                        ' Swapping whole columns keeps each eigenvector beside its eigenvalue.
                        MathHelper.SwapElements(vectors(k3, k), vectors(k3, best))
                    Next k3
                End If
            Next k
        End Sub

        'QL iteration with implicit shifts on a tridiagonal matrix.
        Public Sub RunQRIteration(ByRef size As Integer, ByRef maxIterations As Integer, ByRef diag As Double(), ByRef z As Double(,), ByRef offDiag As Double())
            ' Size 1 needs no work. offDiag arrives with the subdiagonal element of row k in
            ' offDiag(k) and is shifted so that offDiag(k) couples k and k + 1, with offDiag(size)
            ' = 0. For each l, diag(l) is refined until its coupling becomes negligible, and z
            ' accumulates every rotation, so its columns become eigenvectors. After maxIterations
            ' passes on one l, the routine returns at once, leaving later values unrefined and
            ' raising no error.
            If size > 1 Then
                Dim b, c, dd, f, g, sgn As Double
                Dim k, k1, iteration, row, l, repeatStep, found, m As Integer
                Dim p, r, s As Double
                For k = 2 To size
                    offDiag(k - 1) = offDiag(k)
                Next k
                offDiag(size) = 0
                For l = 1 To size
                    If (l Mod 4) = 0 Then ProgressReporter.DoEvents()
                    iteration = 0
                    Do
                        found = -1
                        For m = l To size - 1
                            dd = Math.Abs(diag(m)) + Math.Abs(diag(m + 1))
                            ' An off-diagonal entry counts as zero when adding it to |diag(m)| +
                            ' |diag(m + 1)| leaves that sum unchanged in floating point. This test
                            ' is relative to scale and uses no fixed tolerance.
                            If Math.Abs(offDiag(m)) + dd = dd Then
                                found = 0
                                Exit For
                            End If
                        Next m
                        ' When no negligible entry is found, the block runs to the end, so m =
                        ' size.
                        If found <> 0 Then m = size
                        ' m = l means diag(l) has split off and is final, and repeatStep 0 ends
                        ' the loop for this l.
                        If m <> l Then
                            If iteration = maxIterations Then
                                Exit Sub
                            End If
                            iteration = iteration + 1
                            ' The shift comes from diag(l), diag(l + 1) and offDiag(l). r is added
                            ' with g's sign so that the denominator does not cancel.
                            g = (diag(l + 1) - diag(l)) / (2 * offDiag(l))
                            r = Math.Sqrt(g * g + 1)
                            sgn = Math.Sign(g)
                            If sgn = 0 Then sgn = 1
                            g = diag(m) - diag(l) + offDiag(l) / (g + Math.Abs(r) * sgn)
                            s = 1
                            c = 1
                            p = 0
                            For k = m - 1 To l Step -1
                                k1 = k + 1
                                f = s * offDiag(k)
                                b = c * offDiag(k)
                                ' Each rotation is formed from whichever of f and g is larger in
                                ' magnitude, so c = g / f or s = f / g stays within 1 and never
                                ' divides by the smaller value.
                                If Math.Abs(f) >= Math.Abs(g) Then
                                    c = g / f
                                    r = Math.Sqrt(c * c + 1)
                                    offDiag(k1) = f * r
                                    s = 1 / r
                                    c = c * s
                                Else
                                    s = f / g
                                    r = Math.Sqrt(s * s + 1)
                                    offDiag(k1) = g * r
                                    c = 1 / r
                                    s = s * c
                                End If
                                g = diag(k1) - p
                                r = (diag(k) - g) * s + 2 * c * b
                                p = s * r
                                diag(k1) = g + p
                                g = c * r - b
                                ' The same rotation is applied to columns k and k1 of z, which
                                ' carry the eigenvectors.
                                For row = 1 To size
                                    f = z(row, k1)
                                    z(row, k1) = s * z(row, k) + c * f
                                    z(row, k) = c * z(row, k) - s * f
                                Next row
                            Next k
                            diag(l) = diag(l) - p
                            offDiag(l) = g
                            ' offDiag(m) is reset to 0, and the loop repeats for the same l.
                            offDiag(m) = 0
                            repeatStep = -1
                        Else
                            repeatStep = 0
                        End If
                    Loop While repeatStep <> 0
                Next l
            End If
        End Sub

        'Householder reduction of a symmetric matrix to tridiagonal form.
        Public Sub ReduceSymmetricMatrix(ByRef size As Integer, ByRef diag As Double(), ByRef a As Double(,), ByRef offDiag As Double())
            ' Runs a Householder reduction in two phases. The first, from row size down to 2,
            ' reads the lower triangle and stores each Householder vector in that row of a, the
            ' subdiagonal entry in offDiag(row) and h in diag(row). The second builds the
            ' orthogonal transformation in a and leaves the tridiagonal diagonal in diag.
            ' offDiag(1 to row - 1) also serves as scratch and is overwritten when each row is
            ' reached.
            Dim f, gValue, sgn, h, hh As Double
            Dim row, col, k, prev As Integer
            Dim scale As Double

            If size > 1 Then
                For row = size To 2 Step -1
                    If (row Mod 4) = 0 Then ProgressReporter.DoEvents()
                    prev = row - 1
                    h = 0
                    scale = 0
                    ' With prev = 1 there is nothing to reduce, so the element is taken as is and
                    ' h stays 0.
                    If prev > 1 Then
                        For k = 1 To prev
                            ' scale, the sum of magnitudes left of the diagonal, normalises the
                            ' row before squaring so h does not overflow or underflow. A row whose
                            ' scale is below ReportSettings.Epsilon is left as is, and h stays 0.
                            scale += Math.Abs(a(row, k))
                        Next k
                        If Math.Abs(scale) < ReportSettings.Epsilon Then
                            offDiag(row) = a(row, prev)
                        Else
                            For k = 1 To prev
                                a(row, k) = a(row, k) / scale
                                h += a(row, k) * a(row, k)
                            Next k
                            f = a(row, prev)
                            sgn = Math.Sign(f)
                            If sgn = 0 Then sgn = 1
                            ' gValue takes the sign opposite to f, so f - gValue adds magnitudes
                            ' and avoids cancellation.
                            gValue = -Math.Sqrt(h) * sgn
                            offDiag(row) = scale * gValue
                            h -= f * gValue
                            a(row, prev) = f - gValue
                            f = 0
                            If h <> 0 Then
                                For col = 1 To prev
                                    a(col, row) = a(row, col) / h
                                    gValue = 0
                                    For k = 1 To col
                                        gValue += a(col, k) * a(row, k)
                                    Next k
                                    If prev > col Then
                                        For k = col + 1 To prev
                                            gValue += a(k, col) * a(row, k)
                                        Next k
                                    End If
                                    ' offDiag(col) temporarily holds the product of a with the
                                    ' stored vector, divided by h, and hh below corrects it before
                                    ' the lower triangle is updated.
                                    offDiag(col) = gValue / h
                                    f += offDiag(col) * a(row, col)
                                Next col
                                hh = f / (h + h)
                                For col = 1 To prev
                                    f = a(row, col)
                                    gValue = offDiag(col) - hh * f
                                    offDiag(col) = gValue
                                    For k = 1 To col
                                        a(col, k) = a(col, k) - f * offDiag(k) - gValue * a(row, k)
                                    Next k
                                Next col
                            End If
                        End If
                    Else
                        offDiag(row) = a(row, prev)
                    End If
                    ' diag(row) keeps h as a flag for phase two: 0 means no transformation was
                    ' built for this row.
                    diag(row) = h
                Next row
            End If
            ' Row 1 has no transformation and no subdiagonal.
            diag(1) = 0
            offDiag(1) = 0
            For row = 1 To size
                prev = row - 1
                ' Phase two applies each stored transformation to the part of a already turned
                ' into the identity, building the accumulated matrix from the top left down.
                If diag(row) <> 0 Then
                    For col = 1 To prev
                        gValue = 0
                        For k = 1 To prev
                            gValue += a(row, k) * a(k, col)
                        Next k
                        For k = 1 To prev
                            a(k, col) = a(k, col) - gValue * a(k, row)
                        Next k
                    Next col
                End If
                ' The diagonal entry is read out before its cell is overwritten with 1, and the
                ' cells left of and above it are cleared to the identity pattern.
                diag(row) = a(row, row)
                a(row, row) = 1
                If prev >= 1 Then
                    For col = 1 To prev
                        a(row, col) = 0
                        a(col, row) = 0
                    Next col
                End If
            Next row
            ProgressReporter.DoEvents()
        End Sub

        ''' <summary>
        ''' MatrixType holds a matrix with its dimensions. Clone copies X into a new array, so the
        ''' copy's elements change independently, and a Nothing X stays Nothing.
        ''' </summary>
        <Serializable()>
        Public Structure MatrixType
            Implements ICloneable

            Public NC As Integer   'Number of columns, inner dimension
            Public Nr As Integer   'Number of rows, outer dimension
            Public X(,) As Double  'X(1 To Nr, 1 To NC)    'The actual matrix components

            Public Function Clone() As Object Implements ICloneable.Clone
                Dim copy As MatrixType
                copy.NC = NC
                copy.Nr = Nr
                If X IsNot Nothing Then
                    copy.X = CType(X.Clone(), Double(,))
                End If
                Return copy
            End Function
        End Structure

        ''' <summary>
        ''' MatPrintExtraType holds the options that PrintMatrix(pt, extra, table, he) reads beside
        ''' MatPrintType: row labels with the titles for header rows 0 and 1, justification and
        ''' width mode. Clone copies both arrays into new ones.
        ''' </summary>
        <Serializable()>
        Public Structure MatPrintExtraType
            Implements ICloneable

            ''' <summary>
            ''' Holds 1 or 2, set as ColumnJustify + 1 and used as the ruler style of every data
            ''' stop.
            ''' </summary>
            Public ColumnJustifyType As Integer
            ''' <summary>
            ''' Compared with ColumnWidthMode values; Even and Custom override the measured widths.
            ''' </summary>
            Public ColumnWidthType As Integer
            ''' <summary>
            ''' Holds 1-based widths already passed through InchesToTwips. Columns past its upper
            ''' bound keep their measured widths.
            ''' </summary>
            Public CustomColumnWidths() As Single
            Public RowLabelPrintFlag As Integer
            ''' <summary>
            ''' Zero means no row-label column. A positive count inserts one column after the row
            ''' headings, filled by cycling RowLabels per table.
            ''' </summary>
            Public NumRowLabels As Integer
            Public Procedure As Integer
            Public RowLabels() As String
            ''' <summary>
            ''' Printed in the label column on header rows 1 and 0 respectively, and measured as
            ''' corner labels.
            ''' </summary>
            Public RowLabelsTitle1 As String
            Public RowLabelsTitle0 As String
            ''' <summary>
            ''' True writes the section title as plain cells rather than through WriteSectionHeader.
            ''' </summary>
            Public NotInTree As Boolean

            Public Function Clone() As Object Implements ICloneable.Clone
                Dim copy As MatPrintExtraType
                copy.ColumnJustifyType = ColumnJustifyType
                copy.ColumnWidthType = ColumnWidthType
                copy.NumRowLabels = NumRowLabels
                copy.Procedure = Procedure
                copy.RowLabelPrintFlag = RowLabelPrintFlag
                If CustomColumnWidths IsNot Nothing Then
                    copy.CustomColumnWidths = CType(CustomColumnWidths.Clone(), Single())
                End If
                If RowLabels IsNot Nothing Then
                    copy.RowLabels = CType(RowLabels.Clone(), String())
                End If
                copy.RowLabelsTitle1 = RowLabelsTitle1
                copy.RowLabelsTitle0 = RowLabelsTitle0
                copy.NotInTree = NotInTree
                Return copy
            End Function
        End Structure

        ''' <summary>
        ''' MatPrintType holds the settings for printing one matrix: sizes, paging limits, header
        ''' and footer texts, rulers and style flags. The Friend Clone copies the two string arrays
        ''' into new arrays and clones both rulers and Page through their own Clone methods; the
        ''' ICloneable implementation forwards to it. WriteStringMatrix and WriteObjectMatrix print
        ''' directly from these fields.
        ''' </summary>
        <Serializable()>
        Public Structure MatPrintType
            Implements ICloneable

            Public BoldHeaders As Integer
            Public BoldRowLabels As Integer
            Public BoldColumnLabels As Integer
            Public CFlag As Integer
            ''' <summary>
            ''' Holds format strings for chunk positions from 1 upward, not for logical columns.
            ''' ResetPrintType allocates entries 0 to 10.
            ''' </summary>
            Public ColFormat() As String
            Public ColHead() As String
            Public ColumnHeading As String
            Public CornerText1 As String
            Public CornerText2 As String
            Public CornerText3 As String
            Public CornerText4 As String
            Public CornerText5 As String
            Public DataRuler As ReportTypes.RulerType
            ''' <summary>
            ''' Passed straight to ReportPrinter with every data cell; PrintMatrixData sets it to 1.
            ''' </summary>
            Public Dbl As Integer
            Public DoubleSpace As Integer
            Public FixedColumn As Integer
            Public FixedColumnFormat As String
            Public FixedColumnLabel1 As String
            Public FixedColumnLabel2 As String
            Public Footer1 As String
            Public Footer2 As String
            Public Footer3 As String
            Public Footer4 As String
            Public LabelRuler As ReportTypes.RulerType
            ''' <summary>
            ''' 0 reads data through MapToBlockIndex as packed storage; any other value reads (row,
            ''' column) directly.
            ''' </summary>
            Public MatFormat As Integer
            ''' <summary>
            ''' These are the chunk sizes. The two writers below and PrintMatrix(printKind, ...)
            ''' step by them and need them positive. PrintMatrix(pt, extra, table, he) treats
            ''' MaxColumns 0 as fit the page and MaxRows 0 as all rows.
            ''' </summary>
            Public MaxColumns As Integer
            Public MaxRows As Integer
            Public NumColumns As Integer
            ''' <summary>
            ''' Holds 1 or 2 header rows. The older writers print no header row for any other value.
            ''' </summary>
            Public NumHeaders As Integer
            Public NumRows As Integer
            Public Page As ReportTypes.PageTitleType
            Public PrintedTitle As Integer
            ''' <summary>
            ''' The number of grid rows per row heading: one per table, plus one when double spaced.
            ''' </summary>
            Public RowsPerCell As Integer
            Public SectionTitle As String
            Public SectionTreeTitleAdd As String
            ''' <summary>
            ''' 0 means a total column and a total row exist, and PrintMatrix then takes the grid's
            ''' last column as the total.
            ''' </summary>
            Public SkipTotal As Integer
            Public SkipRowTotal As Integer
            Public SkipColumnTotal As Integer
            Public SkipBlankLineAfterTitle As Integer
            Public SwitchRC As Integer
            Public UnderlineHeaders As Integer
            ''' <summary>
            ''' Nonzero underlines the last data row before the totals row.
            ''' </summary>
            Public UnderlineNextToLast As Integer
            Public HideColumnHeaders As Integer
            Public IgnoreColumnHeaderWidths As Integer

            Friend Function Clone() As Object
                Dim copy As MatPrintType
                copy.BoldHeaders = BoldHeaders
                copy.BoldRowLabels = BoldRowLabels
                copy.BoldColumnLabels = BoldColumnLabels
                copy.CFlag = CFlag
                If ColFormat IsNot Nothing Then
                    copy.ColFormat = CType(ColFormat.Clone(), String())
                End If
                If ColHead IsNot Nothing Then
                    copy.ColHead = CType(ColHead.Clone(), String())
                End If
                copy.ColumnHeading = ColumnHeading
                copy.CornerText1 = CornerText1
                copy.CornerText2 = CornerText2
                copy.CornerText3 = CornerText3
                copy.CornerText4 = CornerText4
                copy.CornerText5 = CornerText5
                copy.DataRuler = CType(DataRuler.Clone(), ReportTypes.RulerType)
                copy.Dbl = Dbl
                copy.DoubleSpace = DoubleSpace
                copy.FixedColumn = FixedColumn
                copy.FixedColumnFormat = FixedColumnFormat
                copy.FixedColumnLabel1 = FixedColumnLabel1
                copy.FixedColumnLabel2 = FixedColumnLabel2
                copy.Footer1 = Footer1
                copy.Footer2 = Footer2
                copy.Footer3 = Footer3
                copy.Footer4 = Footer4
                copy.LabelRuler = CType(LabelRuler.Clone(), ReportTypes.RulerType)
                copy.MatFormat = MatFormat
                copy.MaxColumns = MaxColumns
                copy.MaxRows = MaxRows
                copy.NumColumns = NumColumns
                copy.NumHeaders = NumHeaders
                copy.NumRows = NumRows
                copy.Page = CType(Page.Clone(), ReportTypes.PageTitleType)
                copy.PrintedTitle = PrintedTitle
                copy.RowsPerCell = RowsPerCell
                copy.SectionTitle = SectionTitle
                copy.SectionTreeTitleAdd = SectionTreeTitleAdd
                copy.SkipBlankLineAfterTitle = SkipBlankLineAfterTitle
                copy.SkipTotal = SkipTotal
                copy.SkipRowTotal = SkipRowTotal
                copy.SkipColumnTotal = SkipColumnTotal
                copy.SwitchRC = SwitchRC
                copy.UnderlineHeaders = UnderlineHeaders
                copy.UnderlineNextToLast = UnderlineNextToLast
                copy.HideColumnHeaders = HideColumnHeaders
                copy.IgnoreColumnHeaderWidths = IgnoreColumnHeaderWidths
                Return copy
            End Function

            Private Function CloneObject() As Object Implements ICloneable.Clone
                Return Me.Clone()
            End Function

            ''' <summary>
            ''' Pages a String array the way PrintMatrix(printKind, ...) does, but through
            ''' ReportPrinter.AppendSectionHeader, with kind 0 for the corner and row labels, 1 for
            ''' inner cells and 2 for the last cell of a line. Values print without formatting or
            ''' missing-value handling. After a chunk, a page break is requested only when both
            ''' rowStart &lt; NumRows and colStart &lt; NumColumns.
            ''' </summary>
            Friend Sub WriteStringMatrix(ByRef printKind As Integer, ByRef cells As String(,), ByRef rowLabels As String(), ByRef columnHeads1 As String(), ByRef columnHeads2 As String(), ByRef he As ReportTypes.HeType)
                Dim colIndex, col, lastCol, lastRow, colStart, rowStart, kind As Integer
                Dim dataCol, dataRow As Integer
                Dim row As Integer
                Dim ruler As ReportTypes.RulerType
                Dim value As Object

                ruler.NumItems = 2
                ReDim ruler.TB(20)
                ReDim ruler.Style(20)
                ruler.TB(1) = 3300
                ruler.Style(1) = 2
                ruler.TB(2) = 3300 + 2255
                ruler.Style(2) = 1
                he.FirstSectionTitle = 1

                For rowStart = 1 To NumRows Step MaxRows        'Positioned down the page
                    If (rowStart Mod 10) = 0 Then ProgressReporter.DoEvents()
                    lastRow = rowStart + MaxRows - 1
                    If lastRow > NumRows Then lastRow = NumRows
                    For colStart = 1 To NumColumns Step MaxColumns         'Positioned across the page
                        lastCol = colStart + MaxColumns - 1
                        If lastCol > NumColumns Then lastCol = NumColumns

                        he.TitleRuler = LabelRuler
                        he.Ptt = Page
                        ReportPrinter.WriteTitleBlock(he)
                        ReportPrinter.ApplyTabStops(LabelRuler, he)
                        ReportPrinter.ApplyFormatting(he, 1, 1)
                        ReportPrinter.WriteSection(SectionTitle, 0, he)
                        ReportPrinter.WriteBlankLine(he)
                        ReportPrinter.ApplyFormatting(he, 0, 0)
                        ReportPrinter.ApplyTabStops(LabelRuler, he)

                        'Print the corner column labels.
                        If NumHeaders = 1 Then
                            he.Underline = UnderlineHeaders
                            he.Bold = BoldHeaders
                            ReportPrinter.AppendSectionHeader(0, CornerText1, 0, he)
                            If FixedColumn <> 0 Then
                                ReportPrinter.AppendSectionHeader(1, FixedColumnLabel1, 0, he)
                            End If
                            For col = colStart To lastCol
                                If col = lastCol Then
                                    kind = 2
                                Else
                                    kind = 1
                                End If
                                ReportPrinter.AppendSectionHeader(kind, columnHeads1(col), 0, he)
                            Next col
                            he.Underline = 0
                            he.Bold = 0
                        ElseIf NumHeaders = 2 Then
                            he.Underline = 0
                            he.Bold = BoldHeaders
                            ReportPrinter.AppendSectionHeader(0, CornerText1, 0, he)
                            If FixedColumn <> 0 Then
                                ReportPrinter.AppendSectionHeader(1, FixedColumnLabel1, 0, he)
                            End If
                            For col = colStart To lastCol
                                If col = lastCol Then
                                    kind = 2
                                Else
                                    kind = 1
                                End If
                                ReportPrinter.AppendSectionHeader(kind, columnHeads1(col), 0, he)
                            Next col
                            he.Underline = UnderlineHeaders
                            ReportPrinter.AppendSectionHeader(0, CornerText2, 0, he)
                            If FixedColumn <> 0 Then
                                ReportPrinter.AppendSectionHeader(1, FixedColumnLabel2, 0, he)
                            End If
                            For col = colStart To lastCol
                                If col = lastCol Then
                                    kind = 2
                                Else
                                    kind = 1
                                End If
                                ReportPrinter.AppendSectionHeader(kind, columnHeads2(col), 0, he)
                            Next col
                            he.Underline = 0
                            he.Bold = 0
                        End If
                        ReportPrinter.ApplyTabStops(DataRuler, he)

                        For row = rowStart To lastRow
                            If (row Mod 10) = 0 Then ProgressReporter.DoEvents()
                            colIndex = 0
                            ReportPrinter.AppendSectionHeader(0, rowLabels(row), 0, he)
                            If FixedColumn <> 0 Then
                                Select Case MatFormat
                                    Case 0    '0 = ColumnsAsSet
                                        ' As in the Double writer, MatFormat 0 reads cells(block,
                                        ' offset) from MapToBlockIndex.
                                        MapToBlockIndex(row, 1, dataRow, dataCol)
                                    Case Else
                                        dataRow = row
                                        dataCol = 1
                                End Select
                                value = cells(dataRow, dataCol)
                                ReportPrinter.AppendSectionHeader(1, value, 0, he)
                            End If
                            For col = colStart To lastCol
                                colIndex = colIndex + 1
                                Select Case MatFormat
                                    Case 0    '0 = ColumnsAsSet
                                        MapToBlockIndex(row, col + FixedColumn, dataRow, dataCol)
                                    Case Else
                                        dataRow = row
                                        dataCol = col + FixedColumn
                                End Select
                                If col = lastCol Then
                                    kind = 2
                                Else
                                    kind = 1
                                End If
                                value = cells(dataRow, dataCol)
                                ReportPrinter.AppendSectionHeader(kind, value, 0, he)
                            Next col
                        Next row

                        'Handle footers for MatPrint() table.
                        If Footer1 > "" Then ReportPrinter.WriteCells(Footer1, 0, he)
                        If Footer2 > "" Then ReportPrinter.WriteCells(Footer2, 0, he)
                        If Footer3 > "" Then ReportPrinter.WriteCells(Footer3, 0, he)
                        If Footer4 > "" Then ReportPrinter.WriteCells(Footer4, 0, he)

                        If rowStart < NumRows And colStart < NumColumns Then
                            ReportPrinter.InsertPageBreakIfNeeded(he)
                        End If
                    Next colStart
                Next rowStart
            End Sub

            ''' <summary>
            ''' Uses the same paging and cell handling as PrintMatrix(printKind, ...), but reads an
            ''' Object array and this structure's own fields. A blank line is written both before
            ''' and after the section title.
            ''' </summary>
            Friend Sub WriteObjectMatrix(ByRef printKind As Integer, ByRef cells As Object(,), ByRef rowLabels As String(), ByRef columnHeads1 As String(), ByRef columnHeads2 As String(), ByRef he As ReportTypes.HeType)
                Dim colIndex, col, lastCol, lastRow, colStart, rowStart As Integer
                Dim kind As ReportPrinter.CellKind
                Dim dataCol, dataRow As Integer
                Dim row As Integer
                Dim ruler As ReportTypes.RulerType
                Dim value As Object
                Dim segment As String = ""

                ReDim ruler.TB(13)
                ReDim ruler.Style(13)
                ruler.NumItems = 2
                ruler.TB(1) = 3300
                ruler.Style(1) = 2
                ruler.TB(2) = 3300 + 2255
                ruler.Style(2) = 1
                he.FirstSectionTitle = 1

                For rowStart = 1 To NumRows Step MaxRows        'Positioned down the page
                    If (rowStart Mod 10) = 0 Then ProgressReporter.DoEvents()
                    lastRow = rowStart + MaxRows - 1
                    If lastRow > NumRows Then lastRow = NumRows
                    For colStart = 1 To NumColumns Step MaxColumns         'Positioned across the page
                        lastCol = colStart + MaxColumns - 1
                        If lastCol > NumColumns Then lastCol = NumColumns

                        he.TitleRuler = LabelRuler
                        he.Ptt = Page
                        ReportPrinter.WriteTitleBlock(he)
                        ReportPrinter.ApplyTabStops(LabelRuler, he)
                        ReportPrinter.ApplyFormatting(he, 1, 1)
                        ReportPrinter.WriteBlankLine(he)
                        ReportPrinter.WriteSectionTitle(SectionTitle, SectionTreeTitleAdd, 0, he)
                        ReportPrinter.WriteBlankLine(he)
                        ReportPrinter.ApplyFormatting(he, 0, 0)
                        ReportPrinter.ApplyTabStops(LabelRuler, he)

                        'Print the corner column labels.
                        If NumHeaders = 1 Then
                            he.Underline = UnderlineHeaders
                            he.Bold = BoldHeaders
                            ReportPrinter.AppendStyledSegment(1, segment, CornerText1, 0, he)
                            If FixedColumn <> 0 Then
                                ReportPrinter.AppendStyledSegment(1, segment, FixedColumnLabel1, 0, he)
                            End If
                            For col = colStart To lastCol
                                If col = lastCol Then
                                    kind = ReportPrinter.CellKind.[Double]
                                Else
                                    kind = ReportPrinter.CellKind.OneAndHalf
                                End If
                                ReportPrinter.AppendStyledSegment(kind, segment, columnHeads1(col), 0, he)
                            Next col
                            he.Underline = 0
                            he.Bold = 0
                        ElseIf NumHeaders = 2 Then
                            he.Underline = 0
                            he.Bold = BoldHeaders
                            ReportPrinter.AppendStyledSegment(1, segment, CornerText1, 0, he)
                            If FixedColumn <> 0 Then
                                ReportPrinter.AppendStyledSegment(1, segment, FixedColumnLabel1, 0, he)
                            End If
                            For col = colStart To lastCol
                                If col = lastCol Then
                                    kind = ReportPrinter.CellKind.[Double]
                                Else
                                    kind = ReportPrinter.CellKind.OneAndHalf
                                End If
                                ReportPrinter.AppendStyledSegment(kind, segment, columnHeads1(col), 0, he)
                            Next col
                            he.Underline = UnderlineHeaders
                            ReportPrinter.AppendStyledSegment(1, segment, CornerText2, 0, he)
                            If FixedColumn <> 0 Then
                                ReportPrinter.AppendStyledSegment(1, segment, FixedColumnLabel2, 0, he)
                            End If
                            For col = colStart To lastCol
                                If col = lastCol Then
                                    kind = ReportPrinter.CellKind.[Double]
                                Else
                                    kind = ReportPrinter.CellKind.OneAndHalf
                                End If
                                ReportPrinter.AppendStyledSegment(kind, segment, columnHeads2(col), 0, he)
                            Next col
                            he.Underline = 0
                            he.Bold = 0
                        End If
                        ReportPrinter.ApplyTabStops(DataRuler, he)

                        'Set up the values
                        For row = rowStart To lastRow
                            If (row Mod 10) = 0 Then ProgressReporter.DoEvents()
                            colIndex = 0
                            ReportPrinter.AppendStyledSegment(1, segment, rowLabels(row), 0, he)
                            If FixedColumn <> 0 Then
                                Select Case MatFormat
                                    Case 0    '0 = ColumnsAsSet
                                        MapToBlockIndex(row, 1, dataRow, dataCol)
                                    Case Else
                                        dataRow = row
                                        dataCol = 1
                                End Select
                                value = cells(dataRow, dataCol)
                                ' Under Option Strict Off this comparison is late bound, and a
                                ' value matching -1.7E+308 becomes DBNull.Value before formatting.
                                If value = -1.7E+308 Then value = DBNull.Value
                                If FixedColumnFormat > "" Then
                                    ReportPrinter.AppendStyledSegment(1, segment, ValueFormatter.FormatValue(value, FixedColumnFormat), Dbl, he)
                                Else
                                    ReportPrinter.AppendStyledSegment(ReportPrinter.CellKind.OneAndHalf, segment, value, Dbl, he)
                                End If
                            End If
                            For col = colStart To lastCol
                                colIndex = colIndex + 1
                                Select Case MatFormat
                                    Case 0    '0 = ColumnsAsSet
                                        MapToBlockIndex(row, col + FixedColumn, dataRow, dataCol)
                                    Case Else
                                        dataRow = row
                                        dataCol = col + FixedColumn
                                End Select
                                If col = lastCol Then
                                    kind = ReportPrinter.CellKind.[Double]
                                Else
                                    kind = ReportPrinter.CellKind.OneAndHalf
                                End If
                                value = cells(dataRow, dataCol)
                                If value = -1.7E+308 Then value = DBNull.Value
                                Select Case printKind
                                    Case 0
                                        If ColFormat(colIndex) > "" Then
                                            ReportPrinter.AppendStyledSegment(kind, segment, ValueFormatter.FormatValue(value, ColFormat(colIndex)), Dbl, he)
                                        Else
                                            ReportPrinter.AppendStyledSegment(kind, segment, value, Dbl, he)
                                        End If
                                    Case 1
                                        ' The raw cell is tested again instead of value, which may
                                        ' already be DBNull.
                                        If cells(dataRow, dataCol) = -1.7E+308 Or cells(dataRow, dataCol) >= 0.0 Then
                                            If ColFormat(colIndex) > "" Then
                                                ReportPrinter.AppendStyledSegment(kind, segment, ValueFormatter.FormatValue(value, ColFormat(colIndex)), Dbl, he)
                                            Else
                                                ReportPrinter.AppendStyledSegment(kind, segment, value, Dbl, he)
                                            End If
                                        Else
                                            If ColFormat(colIndex) > "" Then
                                                ReportPrinter.AppendStyledSegment(kind, segment, ValueFormatter.FormatValue(Math.Abs(value), ColFormat(colIndex)) + StringTable.GetString(193246), Dbl, he)
                                            Else
                                                ReportPrinter.AppendStyledSegment(kind, segment, value & StringTable.GetString(193246), Dbl, he)
                                            End If
                                        End If
                                End Select
                            Next col
                        Next row

                        'Handle footers for MatPrint() table.
                        If Footer1 > "" Then ReportPrinter.WriteCells(Footer1, 0, he)
                        If Footer2 > "" Then ReportPrinter.WriteCells(Footer2, 0, he)
                        If Footer3 > "" Then ReportPrinter.WriteCells(Footer3, 0, he)
                        If Footer4 > "" Then ReportPrinter.WriteCells(Footer4, 0, he)
                    Next colStart
                Next rowStart
            End Sub

            ''' <summary>
            ''' Rebuilds LabelRuler by the same rule PrintMatrixData uses: up to 13 stops for data
            ''' columns, row labels and total, stop 0 at style 1 when row labels exist, and every
            ''' other stop at extra.ColumnJustifyType. ReDim discards the previous TB values.
            ''' </summary>
            Friend Sub ResetLabelRuler(ByVal extra As MatPrintExtraType)
                Dim k As Integer
                LabelRuler.NumItems = MathHelper.MinOf(13, NumColumns + If(extra.NumRowLabels > 0, 1, 0) + If(SkipTotal = 0, 1, 0))
                ReDim LabelRuler.TB(LabelRuler.NumItems)
                ReDim LabelRuler.Style(LabelRuler.NumItems)
                If extra.NumRowLabels = 0 Then
                    LabelRuler.Style(0) = extra.ColumnJustifyType
                Else
                    LabelRuler.Style(0) = 1
                End If
                For k = 1 To LabelRuler.NumItems
                    LabelRuler.Style(k) = extra.ColumnJustifyType
                Next k
            End Sub
        End Structure

        ''' <summary>
        ''' MatrixSource is the input to PrintMatrixData: one or more tables that share row
        ''' headings, column labels and layout options, with every array 1-based. Integer flags such
        ''' as HeaderFlag and IgnoreColumnHeaderWidths2 count any nonzero value as set.
        ''' </summary>
        Public Structure MatrixSource
            ''' <summary>
            ''' Each table after the first prints on extra grid rows under every heading, and
            ''' PrintMatrixData raises 0 to 1.
            ''' </summary>
            Public TableCount As Integer
            Public RowCount As Integer
            Public ColumnCount As Integer
            Public ColumnHeading2 As String
            Public ColumnLabels() As Object
            Public BoldColumnLabels2 As Boolean
            Public CornerLabel As String
            Public RowHeadings() As Object
            Public KeepTogether As Boolean
            Public RowLabels2() As String
            Public BoldRowLabels2 As Boolean
            ''' <summary>
            ''' Adds a total column and a total row from each table's RowTotals, ColumnTotals and
            ''' GrandTotal.
            ''' </summary>
            Public ShowTotal As Boolean
            Public Tables() As TableCell2
            Public BoldHeaders2 As Boolean
            Public UnderlineHeaders2 As Boolean
            ''' <summary>
            ''' Adds one blank grid row per heading.
            ''' </summary>
            Public DoubleSpaced As Boolean
            ''' <summary>
            ''' Nonzero forces two header rows; zero lets HeaderStyle decide.
            ''' </summary>
            Public HeaderFlag As Integer
            ''' <summary>
            ''' Nonzero stops the column header rows from printing. They are still placed in the
            ''' grid, and still measured unless IgnoreColumnHeaderWidths2 is set.
            ''' </summary>
            Public HideColumnHeaders2 As Integer
            Public IgnoreColumnHeaderWidths2 As Integer
            Public HeaderStyle As Integer
            Public ColumnJustify As Integer
            Public ColumnWidthMode As MatrixPrinter.ColumnWidthMode
            Public CustomColumnWidthText As String
            Public NotInTree2 As Boolean
            Public SectionTitle2 As String
            Public SectionTreeTitleAdd2 As String
            ''' <summary>
            ''' Counts of the 1-based entries in CornerTexts and Footers; at most 5 corner texts and
            ''' 4 footers are used.
            ''' </summary>
            Public CornerTextCount As Integer
            Public CornerTexts() As String
            Public FooterCount As Integer
            Public Footers() As String

            ''' <summary>
            ''' bold sets bold on headers and labels together, header underlining is switched on
            ''' regardless of bold, and total sets ShowTotal.
            ''' </summary>
            Public Sub ConfigureEmphasis(Optional ByVal bold As Boolean = True, Optional ByVal total As Boolean = True)
                BoldHeaders2 = bold
                UnderlineHeaders2 = True
                BoldColumnLabels2 = bold
                BoldRowLabels2 = bold
                ShowTotal = total
            End Sub

            ''' <summary>
            ''' Sizes RowHeadings and ColumnLabels, and for tables 1 to numTables sizes Cells,
            ''' RowTotals and ColumnTotals, all 1-based with index 0 unused. Tables(0) exists but is
            ''' never filled, and any earlier contents are discarded.
            ''' </summary>
            Public Sub Allocate(ByVal numTables As Integer, ByVal numRows As Integer, ByVal numColumns As Integer)
                TableCount = numTables
                RowCount = numRows
                ColumnCount = numColumns
                ReDim RowHeadings(RowCount)
                ReDim ColumnLabels(ColumnCount)
                ReDim Tables(TableCount)
                Dim k As Integer
                For k = 1 To TableCount
                    ReDim Tables(k).Cells(RowCount, ColumnCount)
                    ReDim Tables(k).RowTotals(RowCount)
                    ReDim Tables(k).ColumnTotals(ColumnCount)
                Next k
            End Sub
        End Structure

        ''' <summary>
        ''' Stored in ColumnJustify; PrintMatrixData adds 1 to obtain the ruler style.
        ''' </summary>
        Public Enum Justification As Integer
            Left = 0
            Right = 1
        End Enum

        ''' <summary>
        ''' Auto keeps the measured widths, Even gives every data column the widest one, and Custom
        ''' reads CustomColumnWidthText.
        ''' </summary>
        Public Enum ColumnWidthMode As Integer
            Auto = 0
            Even = 1
            Custom = 2
        End Enum

        ''' <summary>
        ''' TableCell2 is one table of a MatrixSource: Cells(1 to rows, 1 to columns), RowTotals per
        ''' row, ColumnTotals per column and GrandTotal. The totals are read only when ShowTotal is
        ''' set.
        ''' </summary>
        Public Structure TableCell2
            Public Cells(,) As Object
            Public RowTotals() As Object
            Public ColumnTotals() As Object
            Public GrandTotal As Object
        End Structure
    End Module
End Namespace
