' Turns a chosen source file into a preview grid and lets the user set, per column, whether it is
' imported and as what data kind. ImportFile picks a loader by SourceFile.Type and fills the
' shared 1-based buffer _cellValues(row, column), sized from DefaultPreviewRows and _varCount. It
' then clears every preview column's Tag, and after an error it leaves a one-column placeholder.
' ApplySheetLayout copies that buffer into FPSPreview_Sheet1, where sheet rows 0 and 1 hold each
' column's include flag and data kind and buffer row j lands on sheet row j+1.
' ApplyColumnImportState keeps a column's Tag, header cells, colours and cell type in step, and
' MapDataType turns a row's numeric type code into a DataKind.
Namespace Reporting
Partial Friend NotInheritable Class ImportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fixed-width files load the value table only if parsing left HasError unset. Delimited and
    ''' CSV files load data and then the preview. The two sheet kinds go straight to
    ''' ImportData(True). Every other type goes through the table and sheet logic below.
    ''' </summary>
    Private Sub ImportFile()
        Try
            Cursor.Current = Cursors.WaitCursor
            _varCount = 0
            CellWriter.ShowStatus(StringTable.GetString(473715), False, True)
            Select Case SourceFile.Type
                Case DataTypes._FileList.ASCII_Fixed
                    ParseFixedWidthFile()
                    If HasError Then
                        'Do Nothing
                    Else
                        LoadValueTable(True)
                    End If
                Case DataTypes._FileList.ASCII_Delimited, DataTypes._FileList.ASCII_CSV
                    LoadFileData()
                    LoadPreview(True)
                Case DataTypes._FileList.RenlevoSheet, DataTypes._FileList.RenlevoCompressedSheet
                    ImportData(True)
                Case Else
                    If SourceFile.HasTables = True Or SourceFile.HasSheets = True Then 'Stata, Excel
                        ' _hideNonImportColumns works here as a first-pass flag: sheets and tables
                        ' are listed once, the first list item is selected and the flag is
                        ' cleared. On a load error, Exit Try skips the rest and leaves the reset
                        ' block below to run.
                        If _hideNonImportColumns Then
                            LoadSheetsAndTables()
                            If HasError Then
                                Exit Try
                            Else
                                ItemList.SetSelected(0, True)
                                _hideNonImportColumns = False
                            End If
                        End If
                        ' Mode 1 imports exactly one table, the one named by _columnOrder(1).
                        ' ReDim (0) gives TablesImported a single element at index 0.
                        If _importMode = 1 Then 'Stata is always at most one table, so this setups up for no tables 
                            SourceFile.NumTablesImported = 1
                            ReDim SourceFile.TablesImported(0)
                            SourceFile.TablesImported(0) = _columnOrder(1)
                            LoadEntries(SourceFile.TablesImported(0))
                            ' The buffer is sized from the _varCount value that LoadEntries leaves
                            ' behind, and _varCount is then zeroed before ImportData runs.
                            ReDim _cellValues(DefaultPreviewRows, _varCount)
                            _varCount = 0
                            ImportData(SourceFile.TablesImported(0), True) 'start over here
                            FooterPanel.Visible = False
                        Else
                            ' TablesImported is 0-based, hence i - 1. Entries for all tables load
                            ' first, and then the buffer is sized once. ReDim without Preserve
                            ' clears the array, so it must run before any ImportData call, not
                            ' between them.
                            ResolveImportedTables()
                            For i = 1 To SourceFile.NumTablesImported
                                LoadEntries(SourceFile.TablesImported(i - 1))
                            Next
                            ReDim _cellValues(DefaultPreviewRows, _varCount)
                            _varCount = 0
                            For i = 1 To SourceFile.NumTablesImported
                                ImportData(SourceFile.TablesImported(i - 1), True) 'start over here
                            Next
                        End If
                    Else
                        ' A source with neither tables nor sheets is treated as a single table
                        ' with index 1.
                        LoadEntries(1)
                        ReDim _cellValues(DefaultPreviewRows, _varCount)
                        _varCount = 0
                        ImportData(1, True)
                    End If
                    ' The encoding-error label is updated only in this branch; the other file
                    ' types leave it as it was.
                    If SourceFile.NumEncodingErrors > 0 Then
                        Label_EncodingErrors.Visible = True
                    Else
                        Label_EncodingErrors.Visible = False
                    End If
            End Select

        Catch errex As Exception
            Cursor.Current = Cursors.Default
            Dim msg As String
            ' The error is reported in a message box, and HasError is set so the reset block after
            ' the Try runs.
            msg = ReportSettings.MessageTexts(484) & StringTable.GetString(327846) & Format(Err.Number, "") & StringTable.GetString(50054) & ErrorToString(Err.Number)
            Dim Style As MsgBoxStyle
            Style = MsgBoxStyle.OkOnly
            Dim resp As MsgBoxResult
            resp = MsgBox(msg, Style, Nothing)
            HasError = True
        End Try
        ' Clearing every Tag matters because ApplySheetLayout, when the header is off, guesses a
        ' data kind only for columns whose Tag is Nothing.
        For col = 1 To FPSPreview_Sheet1.ColumnCount
            FPSPreview_Sheet1.Columns(col - 1).Tag = Nothing
        Next

        ' After a failure the form is left with one column, one loaded row and a default name in
        ' Rows(1). HasError is cleared so the next import starts clean. IsDirty is reset on every
        ' path.
        If HasError Then
            HasError = False
            _varCount = 1
            LoadedRows = 1
            ReDim _cellValues(DefaultPreviewRows, _varCount)
            ReDim Rows(1)
            Rows(1).Name = StringTable.GetString(473774)
        End If
        IsDirty = False
    End Sub

    ''' <summary>
    ''' With PassHeader, the two header rows are shown and each column is restyled from its existing
    ''' Tag. Without it, the header rows are hidden, columns are labelled from Rows, and each
    ''' column's data kind is guessed from its preview values.
    ''' </summary>
    Private Sub ApplySheetLayout(ByVal PassHeader As Boolean)

        Dim i, j As Integer
        Try
            Dim sv As FarPoint.Win.Spread.SheetView = FPSPreview_Sheet1 'loops are faster on local copy
            If PassHeader Then
                sv.Rows(2).Locked = True
                FPSPreview.SelectionBlockOptions = FarPoint.Win.Spread.SelectionBlockOptions.Cells Or FarPoint.Win.Spread.SelectionBlockOptions.Rows
                sv.Rows(0, 1).Visible = True
                sv.RowHeader.Columns(0).Width = 100

                ' Clearing from row 2 keeps the include-flag and data-kind cells in rows 0 and 1.
                sv.ClearRange(2, 0, sv.RowCount, sv.ColumnCount, False)
                FPSPreview_Sheet1.SetActiveCell(0, 0)
                FPSPreview_Sheet1.Models.Selection.AddSelection(-1, 0, -1, 1)
                FPSPreview.ShowActiveCell(FarPoint.Win.Spread.VerticalPosition.Top, FarPoint.Win.Spread.HorizontalPosition.Left)
                For i = 1 To sv.ColumnCount
                    ' bFirstTime is False, so the loop below does the value conversion and width
                    ' update itself, using the type code read back from the Tag.
                    ApplyColumnImportState(i, CStr(sv.Columns(i - 1).Tag), False)
                    For j = 1 To DefaultPreviewRows
                        If _cellValues(j, i) IsNot Nothing Then
                            ' Buffer row j goes to sheet row j+1: buffer row 1 lands on sheet row
                            ' 2, just below the two header rows.
                            sv.SetValue(j + 2 - 1, i - 1, ColumnWidthCalculator.ConvertString(_cellValues(j, i), CellWriter.GetDataTypeCode(CStr(sv.Columns(i - 1).Tag)))) 'Remove stuff like commas
                        End If
                    Next
                    sv.Columns(i - 1).Width = CellWriter.ColSize(FPSPreview_Sheet1, i, False, True, _autoSizeFlag) + 15

                Next
                ' Both handlers are called with column 0, the cell just made active.
                OnActiveColumnChanged(0)
                OnColumnSelectionChanged(0)
            Else
                FPSPreview.SelectionBlockOptions = FarPoint.Win.Spread.SelectionBlockOptions.None
                sv.ClearSelection()
                ' The sheet's column count and Rows follow _varCount. Preserve keeps existing
                ' names and types, and the loops here read Rows from index 1.
                sv.ColumnCount = _varCount
                ReDim Preserve Rows(_varCount)
                sv.Rows(0, 1).Visible = False
                sv.RowHeader.Columns(0).Width = 40

                sv.ClearRange(2, 0, sv.RowCount, sv.ColumnCount, False)
                FPSPreview_Sheet1.SetActiveCell(2, 0)
                FPSPreview.ShowActiveCell(FarPoint.Win.Spread.VerticalPosition.Top, FarPoint.Win.Spread.HorizontalPosition.Left)
                For i = 1 To sv.ColumnCount
                    sv.Columns(i - 1).Visible = True
                    ' A blank name is replaced with a prefix plus the column number, for example
                    ' prefix & "3" for column 3. The name is stored back into Rows, not only into
                    ' the label.
                    If Rows(i).Name = "" Then Rows(i).Name = StringTable.GetString(2586) & CStr(i)
                    sv.Columns(i - 1).Label = Trim(Rows(i).Name)
                    sv.Columns(i - 1).Label = Replace(sv.Columns(i - 1).Label, StringTable.GetString(327389), StringTable.GetString(473657))

                    sv.Columns(i - 1).BackColor = Nothing
                    sv.Columns(i - 1).ForeColor = Nothing

                    ' Per column, iNumCells counts non-empty values. iTenCells counts numeric
                    ' values without the placeholder prefix or the other marker whose upper-cased
                    ' text is longer than 16 characters. iZeroCells counts non-numeric values that
                    ' CellWriter.IsDateTime accepts.
                    Dim iTenCells, iZeroCells, iNumCells As Integer
                    Dim bTen, bZero As Boolean
                    iTenCells = 0
                    iZeroCells = 0
                    iNumCells = 0
                    bTen = False
                    bZero = False

                    For j = 1 To DefaultPreviewRows
                        If _cellValues(j, i) IsNot Nothing Then
                            Dim sCell As String
                            Try
                                ' If ToString throws, the value is treated as empty and is not
                                ' counted.
                                sCell = UCase(_cellValues(j, i).ToString)
                            Catch
                                sCell = ""
                            End Try
                            If sCell <> "" Then
                                iNumCells = iNumCells + 1
                                If IsNumeric(_cellValues(j, i)) Then
                                    If InStr(sCell, ReportSettings.PlaceholderPrefix) = 0 Then
                                        If InStr(sCell, StringTable.GetString(473779)) = 0 Then
                                            ValueFormatter.TrimText(sCell, StringTable.GetString(341362))
                                            If sCell.ToString.Length > 16 Then iTenCells += 1
                                        End If
                                    End If
                                Else 'not numeric
                                    If CellWriter.IsDateTime(_cellValues(j, i)) Then iZeroCells += 1
                                End If
                            End If
                        End If
                    Next
                    ' Long numbers take precedence over dates. Dates win only above 80% of
                    ' non-empty cells: 9 of 10 gives 0.9 and sets bZero, while 8 of 10 gives
                    ' exactly 0.8 and does not. iNumCells cannot be zero here, because every
                    ' date-like cell also raised it.
                    If iTenCells > 0 Then
                        bTen = True
                    ElseIf iZeroCells > 0 Then
                        If (iZeroCells / iNumCells) > 0.8 Then
                            bZero = True
                        End If
                    End If

                    sv.Columns(i - 1).CellType = CType(_columnCellType, FarPoint.Win.Spread.CellType.ICellType)

                    ' Only untagged columns get a guessed kind, and columns that already have a
                    ' Tag keep it. The Tag is a base string with Date2, Boolean or the mapped Rows
                    ' type appended, and the header cells are set to True and Number.
                    If sv.Columns(i - 1).Tag = Nothing Then
                        sv.Columns(i - 1).Tag = StringTable.GetString(473782)
                        sv.SetValue(0, i - 1, True)
                        sv.SetValue(1, i - 1, DataTypes.DataKind.Number)
                        If bZero Then
                            sv.Columns(i - 1).Tag &= DataTypes.DataKind.Date2
                        ElseIf bTen Then
                            sv.Columns(i - 1).Tag &= DataTypes.DataKind.[Boolean]
                        Else
                            sv.Columns(i - 1).Tag &= MapDataType(Rows(i).DataType)
                        End If

                    End If
                    ' Columns flagged for long numbers or dates keep their raw values. In other
                    ' columns, numeric values are written as Double.
                    If bTen Then
                        For j = 1 To DefaultPreviewRows
                            If _cellValues(j, i) IsNot Nothing Then
                                sv.SetValue(j + 2 - 1, i - 1, _cellValues(j, i))
                            End If
                        Next
                    ElseIf bZero Then
                        For j = 1 To DefaultPreviewRows
                            If _cellValues(j, i) IsNot Nothing Then
                                sv.SetValue(j + 2 - 1, i - 1, _cellValues(j, i))
                            End If
                        Next
                    Else
                        For j = 1 To DefaultPreviewRows
                            If _cellValues(j, i) IsNot Nothing Then
                                If IsNumeric(_cellValues(j, i)) Then
                                    sv.SetValue(j + 2 - 1, i - 1, CDbl(_cellValues(j, i)))
                                Else
                                    sv.SetValue(j + 2 - 1, i - 1, _cellValues(j, i))
                                End If
                            End If
                        Next
                    End If
                    ' The existing comment assumes no scrollbar space is needed, so only 6 is
                    ' added here, against 15 in the header mode.
                    sv.Columns(i - 1).Width = CellWriter.ColSize(FPSPreview_Sheet1, i, False, False, _autoSizeFlag) + 6 'assumes scrollbars free
                Next
            End If
            sv = Nothing

        Catch errex As Exception
            Dim msg As String
            msg = ReportSettings.MessageTexts(484) & StringTable.GetString(327846) & Format(Err.Number, "") & StringTable.GetString(50054) & ErrorToString(Err.Number)
            MsgBox(msg, MsgBoxStyle.OkOnly, Nothing)
        End Try

        ' Runs after both modes and after an error, so the default cursor is always restored on
        ' leaving.
        SeriesBuilder.ShowDefaultCursor()

    End Sub

    ''' <summary>
    ''' Reads the include flag and type code out of a column Tag string through CellWriter and
    ''' applies them with the main overload.
    ''' </summary>
    Private Sub ApplyColumnImportState(ByVal i As Integer, ByVal s As String, ByVal bFirstTime As Boolean)
        Dim bImport As Boolean
        Dim ct As FENBEFEN.Enums._DataType
        bImport = CellWriter.IsIncluded(s)
        ct = CellWriter.GetDataTypeCode(s)
        ApplyColumnImportState(i, bImport, ct, bFirstTime)
    End Sub


    ''' <summary>
    ''' Writes the Tag as flag, separator and integer code, which is the form the string overload
    ''' reads back. Header row 0 gets the flag and row 1 gets the kind.
    ''' </summary>
    Private Sub ApplyColumnImportState(ByVal i As Integer, ByVal bImport As Boolean, ByVal ct As DataTypes.DataKind, ByVal bFirstTime As Boolean)
        Dim fcn As FarPoint.Win.Spread.Column
        Dim ct_s As DataTypes.ColumnCellType
        Dim ct_m As ImportModels.NumericCellType
        Dim rowoff As Integer
        fcn = FPSPreview_Sheet1.Columns(i - 1)
        fcn.Tag = bImport & StringTable.GetString(233995) & CInt(ct)
        FPSPreview_Sheet1.SetValue(0, i - 1, bImport)
        If bImport Then
            fcn.BackColor = Nothing
            fcn.ForeColor = Nothing
            fcn.Visible = True
        Else
            ' The second = is a comparison, so an excluded column stays visible only while the
            ' hide checkbox is unchecked. Excluded columns are also greyed.
            fcn.Visible = CheckBox_HideNonImportCols.Checked = False
            fcn.BackColor = Color.WhiteSmoke
            fcn.ForeColor = Color.Gray
        End If
        FPSPreview_Sheet1.SetValue(1, i - 1, ct)
        ' Number and Date2 get new cell-type objects with their own format strings. Boolean and
        ' every other kind share the _previewData instance.
        Select Case ct
            Case DataTypes.DataKind.Number
                ct_s = New DataTypes.ColumnCellType(StringTable.GetString(241033), 0)
                FPSPreview_Sheet1.Columns(i - 1).CellType = CType(ct_s, FarPoint.Win.Spread.CellType.ICellType)
            Case DataTypes.DataKind.[Boolean]
                FPSPreview_Sheet1.Columns(i - 1).CellType = CType(_previewData, FarPoint.Win.Spread.CellType.ICellType)
            Case DataTypes.DataKind.Date2
                ct_m = New ImportModels.NumericCellType(StringTable.GetString(24271), 0)
                FPSPreview_Sheet1.Columns(i - 1).CellType = CType(ct_m, FarPoint.Win.Spread.CellType.ICellType)
            Case Else
                FPSPreview_Sheet1.Columns(i - 1).CellType = CType(_previewData, FarPoint.Win.Spread.CellType.ICellType)
        End Select

        ' Only on a first application are preview values converted to the kind ct and the width
        ' recomputed. ApplySheetLayout passes False and does both itself.
        If bFirstTime Then
            For rowoff = 1 To DefaultPreviewRows
                If _cellValues(rowoff, i) IsNot Nothing Then
                    FPSPreview_Sheet1.SetValue(rowoff + 2 - 1, i - 1, ColumnWidthCalculator.ConvertString(_cellValues(rowoff, i), ct)) 'Remove stuff like commas
                End If
            Next
            FPSPreview_Sheet1.Columns(i - 1).Width = CellWriter.ColSize(FPSPreview_Sheet1, i, False, True, _autoSizeFlag) + 15
        End If

    End Sub

    ''' <summary>
    ''' Only code 11 is told apart and maps to Boolean. Every other code, including unknown ones,
    ''' maps to Number.
    ''' </summary>
    Private Function MapDataType(ByVal ct As Integer) As DataTypes.DataKind
        'convert from current coding for cell type
        Select Case ct
            Case 11
                Return DataTypes.DataKind.[Boolean]
            Case Else
                Return DataTypes.DataKind.Number
        End Select
    End Function


End Class
End Namespace
