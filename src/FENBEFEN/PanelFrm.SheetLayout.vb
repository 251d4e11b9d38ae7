' Keeps the active spreadsheet's size and its label cells in step with the row and column counts
' entered on the form, with the handling chosen by ProcIdNum. UpdateRowLayout and
' UpdateColumnLayout read a count from a control, clamp it, store it in Layout, and pass the total
' to RebuildSheet or ResizeColumns. ResizeColumns relabels the header and then calls
' FillColumnHeaders. FillColumnHeaders and FillEmptyCells put default text into blank label cells,
' and when they change any, WriteCells copies that block into Layout.strOK. Procedure 400 gets no
' label handling.
Imports Reporting.StringTable
Imports Reporting.ButtonMetrics
Imports Reporting.CellWriter

Namespace FENBEFEN
Partial Public Class PanelFrm
    Inherits System.Windows.Forms.Form
    'Procedure ID

    Private Sub ResizeColumns(ByVal newCols As Integer, ByVal copyAcross As Boolean)
        ' Sets the active sheet to newCols columns, which includes the label column. It can reload
        ' the sheet's data first, then sets the numbered header labels and default column titles
        ' for the current procedure.
        Dim prevUpdateRow As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ' The flag is raised for the whole method and then restored to the caller's value rather
        ' than cleared. FillColumnHeaders does the same, so its nested call leaves the flag True
        ' until this method itself ends.
        prevUpdateRow = _isRunning
        _isRunning = True

        With Spreadsheet(_activeIndex)

            .SuspendLayout()
            .Sheets(0).ColumnCount = newCols

            If copyAcross = True Then
                ' The parentheses around _activeIndex make VB pass a copy, so LoadSheetData cannot
                ' change the active index even if its parameter is ByRef.
                Call LoadSheetData((_activeIndex), CStr(ControlDefs(_activeIndex).ParagraphValues(0)), False)
            End If

            Select Case ProcIdNum

                Case 164
                    ' Row 0, column 1 in Spread's 0-based indexes is the title cell (1, 2) that
                    ' FillColumnHeaders fills. Spanning newCols - 1 columns stretches it over
                    ' every data column; for example, newCols = 6 spans columns 1 to 5.
                    .Sheets(0).Cells(0, 1).ColumnSpan = newCols - 1
                    For i = 2 To newCols
                        .Sheets(0).SetColumnLabel(0, i - 1, CStr(i - 1))
                    Next i
                    ' A title spread over 6 or fewer data columns is centred, and a wider one is
                    ' left-aligned.
                    If newCols <= 7 Then
                        .Sheets(0).Cells(0, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    Else
                        .Sheets(0).Cells(0, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    End If
                    Call FillColumnHeaders(.Sheets(0))

                Case 166
                    For j = 2 To newCols
                        ' Each data column's header is a localized prefix followed by its number,
                        ' 1 to newCols - 1.
                        .Sheets(0).SetColumnLabel(0, j - 1, GetString(148286) + CStr(j - 1))
                    Next j

                    Call FillColumnHeaders(.Sheets(0))

                Case 400

                Case 401
                    .Sheets(0).Cells(0, 1).ColumnSpan = newCols - 1
                    For k = 2 To newCols
                        .Sheets(0).SetColumnLabel(0, k - 1, CStr(k - 1))
                    Next k
                    If newCols <= 7 Then
                        .Sheets(0).Cells(0, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    Else
                        .Sheets(0).Cells(0, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    End If
                    Call FillColumnHeaders(.Sheets(0))

            End Select

            .ResumeLayout()
        End With

        _isRunning = prevUpdateRow
    End Sub

    Private Sub UpdateRowLayout(ByVal copyAcross As Boolean)
        ' cola is the number of fixed label rows added to the user's count, and controlIndex picks
        ' the control holding that count. Procedure 400 sets neither, so both stay 0.
        Dim cola As Integer
        Dim controlIndex As Integer
        Select Case ProcIdNum
            Case 164
                cola = 2
                controlIndex = 124
            Case 166
                cola = 1
                controlIndex = 105
            Case 400
            Case 401
                cola = 2
                controlIndex = 54
        End Select
        Dim newRows As Integer
        If controlIndex > 0 Then
            ' The user's count excludes the label rows, so the clamp range is shifted down by
            ' cola. For procedure 164, an entry of 5 gives rowCountOK = 5 + 2 = 7 rows.
            Layout.rowCountOK = ParseClampedValue(CStr(ControlDefs(controlIndex).ParagraphValues(0)), Layout.minRows - cola, Layout.maxRows - cola)
            ' A result of 0 leaves rowCountOK at 0, and the sheet is built with maxRows. The fill
            ' methods treat that 0 as meaning the sheet content decides how many rows to check.
            If Layout.rowCountOK = 0 Then
                newRows = Layout.maxRows
            Else
                Layout.rowCountOK += cola
                newRows = Layout.rowCountOK
            End If
        Else
            ' With no control to read, the last stored count is reused.
            newRows = Layout.rowCountOK
        End If
        RebuildSheet(newRows, copyAcross)
    End Sub

    Private Sub UpdateColumnLayout(ByVal copyAcross As Boolean)
        Dim cola As Integer
        Dim controlIndex As Integer
        Select Case ProcIdNum
            Case 164
                cola = 1
                controlIndex = 125
            Case 166
                cola = 1
                controlIndex = 106
            Case 400
            Case 401
                cola = 1
                controlIndex = 54
        End Select
        Dim newCols As Integer
        If controlIndex > 0 Then
            ' Every procedure here has one label column, so the entry is clamped to the column
            ' range less one. An entry of 4 gives colCountOK = 5.
            Layout.colCountOK = ParseClampedValue(CStr(ControlDefs(controlIndex).ParagraphValues(0)), Layout.minCols - 1, Layout.maxCols - 1)
            If Layout.colCountOK = 0 Then
                newCols = Layout.maxCols
            Else
                Layout.colCountOK += 1
                newCols = Layout.colCountOK
            End If
        Else
            newCols = Layout.colCountOK
        End If
        ResizeColumns(newCols, copyAcross)
    End Sub

    Private Sub FillColumnHeaders(ByRef sheetView As FarPoint.Win.Spread.SheetView)

        ' Fills blank column-title cells in the 1-based sheet with default text. If any cell
        ' changed, it stores rows 1 to 2 of those columns through WriteCells.
        Dim errorFound As Boolean
        Dim prevUpdateRow As Boolean

        prevUpdateRow = _isRunning
        _isRunning = True
        errorFound = False

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim colmax As Integer

        'Check column labels

        Select Case ProcIdNum

            Case 164
                If GetCellValue(sheetView, 1, 2) = Nothing Then
                    SetCellValue(sheetView, 1, 2, GetString(339482))
                    errorFound = True
                End If
                colmax = Layout.colCountOK
                ' When no count is stored, the last non-empty column bounds the check. If only the
                ' two leading columns hold data, every column of the sheet is checked instead.
                If Layout.colCountOK = 0 Then
                    colmax = sheetView.NonEmptyColumnCount
                    If colmax = 2 Then colmax = sheetView.ColumnCount
                End If
                ' The bound is capped at ColumnCount so that a stored count larger than the sheet
                ' cannot address columns beyond it.
                If colmax > sheetView.ColumnCount Then colmax = sheetView.ColumnCount
                For i = 2 To colmax
                    If GetCellValue(sheetView, 2, i) = Nothing Then
                        SetCellValue(sheetView, 2, i, GetString(339511) + CStr(i - 1) + GetString(327220))
                        errorFound = True
                    End If
                Next i
                ' WriteCells copies columns 2 to colmax, so it gets colmax - 1 columns. For
                ' example, colmax = 5 copies 4 columns.
                If errorFound = True Then WriteCells(1, 2, 2, colmax - 1, sheetView)

            Case 166
                colmax = Layout.colCountOK
                If Layout.colCountOK = 0 Then
                    colmax = sheetView.NonEmptyColumnCount
                    If colmax = 2 Then colmax = sheetView.ColumnCount
                End If
                If colmax > sheetView.ColumnCount Then colmax = sheetView.ColumnCount
                For j = 2 To colmax
                    If GetCellValue(sheetView, 1, j) = Nothing Then
                        SetCellValue(sheetView, 1, j, GetString(339526) + CStr(j - 1) + GetString(327220))
                        errorFound = True
                    End If
                Next j
                If errorFound = True Then WriteCells(1, 2, 2, colmax - 1, sheetView)

            Case 400

            Case 401
                If GetCellValue(sheetView, 1, 2) = Nothing Then
                    SetCellValue(sheetView, 1, 2, GetString(339539))
                    errorFound = True
                End If
                colmax = Layout.colCountOK
                If Layout.colCountOK = 0 Then
                    colmax = sheetView.NonEmptyColumnCount
                    If colmax = 2 Then colmax = sheetView.ColumnCount
                End If
                If colmax > sheetView.ColumnCount Then colmax = sheetView.ColumnCount
                For k = 2 To colmax
                    If GetCellValue(sheetView, 2, k) = Nothing Then
                        ' In procedure 401 a blank header gets its plain column number, so column
                        ' 3 becomes 2.
                        SetCellValue(sheetView, 2, k, k - 1)
                        errorFound = True
                    End If
                Next k
                If errorFound = True Then WriteCells(1, 2, 2, colmax - 1, sheetView)

        End Select

        _isRunning = prevUpdateRow

    End Sub

    Private Sub FillEmptyCells(ByRef sheetView As FarPoint.Win.Spread.SheetView)

        ' Fills blank row-label cells in column 1 with default text and stores the rows it checked
        ' through WriteCells when any changed. Data starts at row 3 for procedures 164 and 401,
        ' and at row 2 for procedure 166.
        Dim errorFound As Boolean
        Dim prevUpdateRow As Boolean

        prevUpdateRow = _isRunning
        _isRunning = True
        errorFound = False

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim rowmax As Integer

        Select Case ProcIdNum

            Case 164
                If GetCellValue(sheetView, 2, 1) = Nothing Then
                    SetCellValue(sheetView, 2, 1, GetString(339548))
                    errorFound = True
                End If
                rowmax = Layout.rowCountOK
                If Layout.rowCountOK = 0 Then
                    rowmax = sheetView.NonEmptyRowCount
                    ' When only the two header rows have content, all rows of the sheet are
                    ' checked. For example, a 10-row sheet holding just its headers checks rows 3
                    ' to 10.
                    If rowmax = 2 Then rowmax = sheetView.RowCount
                End If
                If rowmax > sheetView.RowCount Then rowmax = sheetView.RowCount
                For j = 3 To rowmax
                    If GetCellValue(sheetView, j, 1) = Nothing Then
                        SetCellValue(sheetView, j, 1, GetString(339511) + CStr(j - 2) + GetString(327220))
                        errorFound = True
                    End If
                Next j
                If errorFound = True Then WriteCells(3, rowmax - 2, 1, 1, sheetView)

            Case 166
                'Make sure there are no blank rows
                rowmax = Layout.rowCountOK
                If Layout.rowCountOK = 0 Then
                    rowmax = sheetView.NonEmptyRowCount
                    ' Procedure 166 has a single header row, so the fallback applies when only one
                    ' row has content, and labels count from row 2.
                    If rowmax = 1 Then rowmax = sheetView.RowCount
                End If
                If rowmax > sheetView.RowCount Then rowmax = sheetView.RowCount
                For j = 2 To rowmax
                    If GetCellValue(sheetView, j, 1) = Nothing Then
                        SetCellValue(sheetView, j, 1, GetString(339571) + CStr(j - 1) + GetString(327220))
                        errorFound = True
                    End If
                Next j
                If errorFound = True Then WriteCells(2, rowmax - 1, 1, 1, sheetView)

            Case 400

            Case 401

                ' Row j takes entry j - 2, so row 3 takes the second entry, and the leading empty
                ' entry is never reached by the loop.
                Dim labelArry() As String = {"", _
                                         GetString(339592), _
                                         GetString(339621), _
                                         GetString(339650), _
                                         GetString(339679), _
                                         GetString(339708), _
                                         GetString(339721), _
                                         GetString(191267), _
                                         GetString(191290), _
                                         GetString(339736)}

                If GetCellValue(sheetView, 2, 1) = Nothing Then
                    SetCellValue(sheetView, 2, 1, "")
                    errorFound = True
                End If
                rowmax = Layout.rowCountOK
                If Layout.rowCountOK = 0 Then
                    rowmax = sheetView.NonEmptyRowCount
                    If rowmax = 2 Then rowmax = sheetView.RowCount
                End If
                If rowmax > sheetView.RowCount Then rowmax = sheetView.RowCount
                For j = 3 To rowmax
                    If GetCellValue(sheetView, j, 1) = Nothing Then
                        SetCellValue(sheetView, j, 1, labelArry(j - 2))
                        errorFound = True
                    End If
                Next j
                If errorFound = True Then WriteCells(3, rowmax - 2, 1, 1, sheetView)

        End Select

        _isRunning = prevUpdateRow

    End Sub

    Private Sub WriteCells(ByVal startRow As Integer, ByVal rowCount As Integer, ByVal startCol As Integer, ByVal colCount As Integer, ByRef sheetView As FarPoint.Win.Spread.SheetView)

        ' Grows Layout.strOK so that it covers the given block, keeping existing values, and then
        ' copies the block's current sheet text into it using the same 1-based indexes.
        Dim cellString(,) As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer

        ' ReDim Preserve can only resize an array's last dimension. When more rows are needed, a
        ' larger array is therefore built and the old values are copied in by hand.
        If Layout.maxRowOK < startRow + rowCount - 1 Then
            Layout.maxRowOK = startRow + rowCount - 1
            cellString = New String(Layout.maxRowOK, Layout.maxColOK) {}
            For i = 0 To Layout.strOK.GetUpperBound(0)
                For l = 0 To Layout.strOK.GetUpperBound(1)
                    cellString(i, l) = Layout.strOK(i, l)
                Next l
            Next i
            Layout.strOK = CType(cellString.Clone(), String(,))
        End If
        ' Once the rows are large enough, only the column bound can grow, which ReDim Preserve
        ' below allows. For example, a block at columns 2 to 5 raises maxColOK to at least 5.
        If Layout.maxColOK < startCol + colCount - 1 Then
            Layout.maxColOK = startCol + colCount - 1
        End If
        'Redimension strOK to maintain previous values
        ReDim Preserve Layout.strOK(Layout.maxRowOK, Layout.maxColOK)

        'Get the values from sheet
        For j = 1 To rowCount
            For k = 1 To colCount
                Layout.strOK(startRow + j - 1, startCol + k - 1) = CStr(GetCellValue(sheetView, startRow + j - 1, startCol + k - 1))
            Next k
        Next j

    End Sub

    ''' <summary>
    ''' Puts value into the cell at the 1-based row and column, where GetCellValue reads it.
    ''' </summary>
    Private Sub SetCellValue(ByVal sheetView As FarPoint.Win.Spread.SheetView, ByVal row As Integer, ByVal column As Integer, ByVal value As Object)
        ' The 1-based row and column become Spread's 0-based indexes, so (1, 2) writes row 0,
        ' column 1, the title cell that ResizeColumns spans.
        sheetView.SetValue(row - 1, column - 1, value)
    End Sub
End Class
End Namespace
