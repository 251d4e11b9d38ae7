' Records a column-restore import as an undoable step, so the grid can be returned to its earlier
' contents. On the first PerformUndoAction, SaveUndoState writes the old data cells to temporary
' files, and optionally the name and note rows of the variable sheet too. The import then runs
' through the document's Importer, and the affected columns get generated names and notes. Undo
' clears the affected area and reads the temporary files back. The range fields and file paths are
' set once and shared by all three methods, so SaveUndoState must succeed before Undo has anything
' to restore.
Imports FarPoint.Win.Spread.UndoRedo
Imports FarPoint.Win.Spread.Model
Namespace Reporting
''' <summary>
''' Each instance belongs to one import: options is fixed at construction and decides every range,
''' name and note this action touches.
''' </summary>
Friend NotInheritable Class RestoreRangeUndoAction : Inherits UndoAction

    ''' <summary>
    ''' Paths of the temporary snapshots. An empty path makes SaveUndoState fail, and makes Undo
    ''' skip that part of the restore.
    ''' </summary>
    Private savedDataFile As String
    Private savedNamesFile As String
    Private savedNotesFile As String
    ''' <summary>
    ''' newDataRange covers the rows the import writes (options.RowCount), and oldDataRange covers
    ''' the rows present before it (options.OriginalRowCount). Both span the same columns.
    ''' </summary>
    Private newDataRange As CellRange
    Private oldDataRange As CellRange
    Private namesRange As CellRange
    Private notesRange As CellRange
    Private options As RestoreRangeOptions
    ''' <summary>
    ''' Set after the first successful run, so a redo reuses the first snapshots instead of
    ''' capturing the already-imported state.
    ''' </summary>
    Private alreadyPerformed As Boolean

    Friend Sub New(ByVal value As RestoreRangeOptions)
        options = value
    End Sub

    ''' <summary>
    ''' Runs the import, both the first time and on redo. If the snapshot cannot be taken, it
    ''' returns False without changing the grid.
    ''' </summary>
    Public Overrides Function PerformUndoAction(ByVal sender As Object) As Boolean
        If SaveUndoState() Then
            ActiveDocument.Grid.UndoInProgress = True
            ' The target cell is made active and both sheets' selections are rebuilt before the
            ' import runs. A range with zero rows or columns is left unselected rather than passed
            ' to AddSelection.
            ActiveDocument.Grid.DataSheet.SetActiveCell(newDataRange.Row, newDataRange.Column)
            FilterEngine.ShowActiveRowIfHidden()
            ActiveDocument.Grid.DataSheet.Models.Selection.ClearSelection()
            ActiveDocument.Grid.VariableSheet.Models.Selection.ClearSelection()
            With newDataRange
                If (.RowCount > 0) And (.ColumnCount > 0) Then
                    ActiveDocument.Grid.DataSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                End If
            End With
            ' Name and note selections are added on the variable sheet only when the options write
            ' them, matching what SaveUndoState captured.
            If options.WriteNames Then
                With namesRange
                    If (.RowCount > 0) And (.ColumnCount > 0) Then
                        ActiveDocument.Grid.VariableSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                    End If
                End With
            End If
            If options.WriteNotes Then
                With notesRange
                    If (.RowCount > 0) And (.ColumnCount > 0) Then
                        ActiveDocument.Grid.VariableSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                    End If
                End With
            End If
            ' GrdFrmLoadedFlag is held False only for the duration of RestoreColumns and is set
            ' True again right after.
            ActiveDocument.Grid.GrdFrmLoadedFlag = False
            ActiveDocument.Importer.RestoreColumns(options)
            ActiveDocument.Grid.GrdFrmLoadedFlag = True
            ' For Grid imports the data selection is rebuilt after the import, using the same
            ' bounds as before.
            If options.Kind = ImportModels.DataKind.Grid Then
                newDataRange = New CellRange(0, options.FirstColumn - 1, options.RowCount, options.ColumnCount)
                ActiveDocument.Grid.DataSheet.Models.Selection.ClearSelection()
                With newDataRange
                    If (.RowCount > 0) And (.ColumnCount > 0) Then
                        ActiveDocument.Grid.DataSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                    End If
                End With
            End If
            ' TryNavigateToRow takes 1-based bounds and covers the larger of the new and old row
            ' counts. For example, Row 0, 120 new rows, 80 old rows, Column 4 and 3 columns gives
            ' rows 1 to 120 and columns 5 to 7.
            If ActiveDocument.Grid.DocumentState.Active Or ActiveDocument.Grid.SheetInfo.HasHiddenRows Then
                Dim rowsToShow As Integer = MathHelper.MaxOf(newDataRange.RowCount, oldDataRange.RowCount)
                With newDataRange
                    Call FilterEngine.TryNavigateToRow(.Row + 1, .Row + rowsToShow, .Column + 1, .Column + .ColumnCount, False, True)
                End With
            End If
            ' Each generated column gets a name built from its source column. The current loaded
            ' flag is saved here and put back after the loops.
            If options.WriteNames Then
                Dim loadedFlag As Boolean = ActiveDocument.Grid.GrdFrmLoadedFlag
                ActiveDocument.Grid.GrdFrmLoadedFlag = True
                Dim columnName As String
                Dim position As Integer
                For sourceIndex As Integer = 1 To options.SourceCount
                    For itemIndex As Integer = 1 To options.ItemCount
                        columnName = ReportSettings.Columns(options.SourceColumns(sourceIndex))
                        Select Case options.Kind
                            Case ImportModels.DataKind.Header, ImportModels.DataKind.Footer
                                ' Header and Footer names end with string-table text and the item
                                ' number.
                                columnName &= StringTable.GetString(77094) & itemIndex
                            Case ImportModels.DataKind.Grid
                                ' Grid names append, for each by-column, its name and the item's
                                ' by-value. An empty value uses string-table placeholder text, and
                                ' separator text goes between by-columns but not after the last
                                ' one.
                                columnName &= StringTable.GetString(1373012) & If(options.ByCount > 1, StringTable.GetString(77094), "")
                                For byIndex As Integer = 1 To options.ByCount
                                    columnName &= ReportSettings.Columns(options.ByColumns(byIndex)) & StringTable.GetString(77094) & If(options.ByValues(byIndex, itemIndex) <> "", options.ByValues(byIndex, itemIndex), StringTable.GetString(428162)) & If(byIndex < options.ByCount, StringTable.GetString(1373012), "")
                                Next
                        End Select
                        ' position is the 1-based offset of the output column from StartColumn.
                        ' RowMajor keeps all items of one source together: ItemCount 3, source 2,
                        ' item 1 gives 3*1+1 = 4. ColumnMajor interleaves sources: SourceCount 2,
                        ' source 1, item 2 gives 2*1+1 = 3. Any other Order leaves position at its
                        ' previous value.
                        Select Case options.Order
                            Case ImportModels.Sequence.RowMajor
                                position = options.ItemCount * (sourceIndex - 1) + itemIndex
                            Case ImportModels.Sequence.ColumnMajor
                                position = options.SourceCount * (itemIndex - 1) + sourceIndex
                        End Select
                        Call CellWriter.SetColumnName(options.StartColumn + position - 1, True, False, columnName, True)
                    Next
                Next
                ' Extra columns are named one by one starting at ExtraStartColumn. Each is named
                ' from its own source column plus fixed suffix text.
                For itemIndex As Integer = 1 To options.ExtraCount
                    Call CellWriter.SetColumnName(options.ExtraStartColumn + itemIndex - 1, True, False, ReportSettings.Columns(options.ExtraColumns(itemIndex)) & StringTable.GetString(1373017), True)
                Next
                ActiveDocument.Grid.GrdFrmLoadedFlag = loadedFlag
            End If
            ' Notes use the same position mapping as names. CodeLengths is indexed by position, so
            ' it must hold SourceCount*ItemCount entries.
            If options.WriteNotes Then
                Dim loadedFlag As Boolean = ActiveDocument.Grid.GrdFrmLoadedFlag
                ActiveDocument.Grid.GrdFrmLoadedFlag = True
                Dim info As ImportModels.VarInfoType
                Dim position As Integer
                For sourceIndex As Integer = 1 To options.SourceCount
                    For itemIndex As Integer = 1 To options.ItemCount
                        Select Case options.Order
                            Case ImportModels.Sequence.RowMajor    'By Row
                                position = options.ItemCount * (sourceIndex - 1) + itemIndex
                            Case ImportModels.Sequence.ColumnMajor    'By Column
                                position = options.SourceCount * (itemIndex - 1) + sourceIndex
                        End Select

                        With info
                            ' Note is assigned rather than appended here, so text from the
                            ' previous column does not carry over into the reused info variable.
                            .Note = StringTable.GetString(1373026)
                            .Note += StringTable.GetString(1372561) & ReportSettings.Columns(options.StartColumn + position - 1) & StringTable.GetString(196649)
                            .Note += StringTable.GetString(1373081) & itemIndex & StringTable.GetString(325985) & options.ItemCount & StringTable.GetString(196649)
                            .Note += StringTable.GetString(1373100) & ReportSettings.Columns(options.SourceColumns(sourceIndex)) & StringTable.GetString(196649)
                            ' Header and Footer notes differ only in their kind label. Grid notes
                            ' also list the by-column count, then each by-column with its
                            ' formatted value, or placeholder text when the value is empty.
                            Select Case options.Kind
                                Case ImportModels.DataKind.Header, ImportModels.DataKind.Footer
                                    .Note += If(options.Kind = ImportModels.DataKind.Footer, StringTable.GetString(1373139), StringTable.GetString(1373212))
                                    If options.ShowCodeLengths Then
                                        .Note += StringTable.GetString(1372892) & options.CodeLengths(position) & StringTable.GetString(196649)
                                    End If
                                Case ImportModels.DataKind.Grid
                                    .Note += StringTable.GetString(1373273)
                                    If options.ShowCodeLengths Then
                                        .Note += StringTable.GetString(1372892) & options.CodeLengths(position) & StringTable.GetString(196649)
                                    End If
                                    .Note += StringTable.GetString(1373356)
                                    .Note += StringTable.GetString(1373479) & options.ByCount
                                    For byIndex As Integer = 1 To options.ByCount
                                        .Note += StringTable.GetString(196649) & ReportSettings.Columns(options.ByColumns(byIndex)) & StringTable.GetString(567839) & If(options.ByValues(byIndex, itemIndex) <> "", ValueFormatter.FormatValue(options.ByValues(byIndex, itemIndex), False), StringTable.GetString(508690))
                                    Next
                            End Select
                            ' Each note is written to the same output column whose name was set
                            ' above, at StartColumn plus position minus one.
                            Call CellWriter.SetColumnInfo(ImportModels.ChartColumnCodes.Notes, options.StartColumn + position - 1, info)
                        End With
                    Next
                Next
                ActiveDocument.Grid.GrdFrmLoadedFlag = loadedFlag
            End If
            ' UndoInProgress is cleared only on this path; the False return below never sets it.
            ActiveDocument.Grid.UndoInProgress = False
            alreadyPerformed = True 'in order to check that screen is repopulated already when Redo is performed
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Captures the cells the import will overwrite, and returns True at once after the first run.
    ''' Any invalid range or empty temp file path returns False, which makes PerformUndoAction skip
    ''' the import.
    ''' </summary>
    Protected Overrides Function SaveUndoState() As Boolean
        If alreadyPerformed = True Then Return True
        With ActiveDocument.Grid
            ' Row and column counts are ensured before the ranges are checked, so a new range
            ' longer than the current sheet still passes IsValidRange.
            .EnsureRowCount(options.RowCount, 1000)
            .EnsureColumnCount(options.RequiredColumnCount, 10)
        End With
        If newDataRange Is Nothing Then
            ' FirstColumn is 1-based. For example, FirstColumn 5 gives column index 4 for every
            ' range in this class.
            newDataRange = New CellRange(0, options.FirstColumn - 1, options.RowCount, options.ColumnCount)
            If Not newDataRange.IsValidRange(ActiveDocument.Grid.DataSheet, False) Then Return False
        End If
        If oldDataRange Is Nothing Then
            ' The old range uses the pre-import row count, so the snapshot holds exactly the
            ' original rows.
            oldDataRange = New CellRange(0, options.FirstColumn - 1, options.OriginalRowCount, options.ColumnCount)
        End If
        If oldDataRange IsNot Nothing Then
            If oldDataRange.IsValidRange(ActiveDocument.Grid.DataSheet, False) Then
                With ActiveDocument.Grid
                    savedDataFile = FilterFileUtilities.WriteRangeToTempFile(.DataSheet, oldDataRange, StringTable.GetString(1373542))
                End With
                If savedDataFile = "" Then Return False
            Else
                Return False
            End If
        End If
        If options.WriteNames Then
            ' Names are snapshotted from row 0 of the variable sheet, as one row across the same
            ' columns as the data.
            If namesRange Is Nothing Then namesRange = New CellRange(0, options.FirstColumn - 1, 1, options.ColumnCount)
            If namesRange IsNot Nothing Then
                If namesRange.IsValidRange(ActiveDocument.Grid.VariableSheet, False) Then
                    With ActiveDocument.Grid
                        savedNamesFile = FilterFileUtilities.WriteRangeToTempFile(.VariableSheet, namesRange, StringTable.GetString(1373557))
                    End With
                    If savedNamesFile = "" Then Return False
                Else
                    Return False
                End If
            End If
        End If
        If options.WriteNotes Then
            ' Notes are snapshotted from row index 7 of the variable sheet, as one row across the
            ' same columns as the data.
            If notesRange Is Nothing Then notesRange = New CellRange(7, options.FirstColumn - 1, 1, options.ColumnCount)
            If notesRange IsNot Nothing Then
                If notesRange.IsValidRange(ActiveDocument.Grid.VariableSheet, False) Then
                    With ActiveDocument.Grid
                        savedNotesFile = FilterFileUtilities.WriteRangeToTempFile(.VariableSheet, notesRange, StringTable.GetString(1373580))
                    End With
                    If savedNotesFile = "" Then Return False
                Else
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Puts back the pre-import state from the temp files. Every early False return first clears
    ''' UndoInProgress so the grid is not left flagged.
    ''' </summary>
    Public Overrides Function Undo(ByVal sender As Object) As Boolean
        ActiveDocument.Grid.UndoInProgress = True
        ActiveDocument.Grid.DataSheet.SetActiveCell(oldDataRange.Row, oldDataRange.Column)
        FilterEngine.ShowActiveRowIfHidden()
        ActiveDocument.Grid.DataSheet.Models.Selection.ClearSelection()
        ActiveDocument.Grid.VariableSheet.Models.Selection.ClearSelection()
        With oldDataRange
            If (.RowCount > 0) And (.ColumnCount > 0) Then
                ActiveDocument.Grid.DataSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
            End If
        End With

        If options.WriteNames Then
            With namesRange
                If (.RowCount > 0) And (.ColumnCount > 0) Then
                    ActiveDocument.Grid.VariableSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                End If
            End With
        End If
        If options.WriteNotes Then
            With notesRange
                If (.RowCount > 0) And (.ColumnCount > 0) Then
                    ActiveDocument.Grid.VariableSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                End If
            End With
        End If

        ' The cleared area spans the larger row count, so rows the import added beyond the
        ' original length are emptied. For example, 80 old rows and 120 new rows clears 120 rows,
        ' and then 80 are restored.
        Dim rowsToShow As Integer = MathHelper.MaxOf(newDataRange.RowCount, oldDataRange.RowCount)
        ActiveDocument.Grid.DataSheet.ClearRange(0, options.FirstColumn - 1, rowsToShow, options.ColumnCount, True)

        If oldDataRange.IsValidRange(ActiveDocument.Grid.DataSheet, False) Then
            ' An empty snapshot path leaves the cleared cells empty rather than failing the undo.
            If savedDataFile <> "" Then
                With ActiveDocument.Grid
                    FilterFileUtilities.RestoreRangeFromTempFile(.DataSheet, oldDataRange, savedDataFile, True)
                End With
            End If
        Else
            ActiveDocument.Grid.UndoInProgress = False
            Return False
        End If
        ' Navigation uses newDataRange bounds with the larger row count, the same as in
        ' PerformUndoAction.
        With newDataRange
            Call FilterEngine.TryNavigateToRow(.Row + 1, .Row + rowsToShow, .Column + 1, .Column + .ColumnCount, False, True)
        End With
        ' Names and notes are restored only if they were captured for these options. An invalid
        ' range here returns False after the data cells have already been restored.
        If options.WriteNames Then
            If namesRange.IsValidRange(ActiveDocument.Grid.VariableSheet, False) Then
                If savedNamesFile <> "" Then
                    With ActiveDocument.Grid
                        FilterFileUtilities.RestoreRangeFromTempFile(.VariableSheet, namesRange, savedNamesFile, True)
                    End With
                End If
            Else
                ActiveDocument.Grid.UndoInProgress = False
                Return False
            End If
        End If
        If options.WriteNotes Then
            If notesRange.IsValidRange(ActiveDocument.Grid.VariableSheet, False) Then
                If savedNotesFile <> "" Then
                    With ActiveDocument.Grid
                        FilterFileUtilities.RestoreRangeFromTempFile(.VariableSheet, notesRange, savedNotesFile, True)
                    End With
                End If
            Else
                ActiveDocument.Grid.UndoInProgress = False
                Return False
            End If
        End If
        ActiveDocument.Grid.UndoInProgress = False
        Return True
    End Function

    ''' <summary>
    ''' Label for the undo list, chosen by kind. Any other kind gives Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Select Case options.Kind
            Case ImportModels.DataKind.Grid : Return StringTable.GetString(506606)
            Case ImportModels.DataKind.Footer : Return StringTable.GetString(506706)
            Case ImportModels.DataKind.Header : Return StringTable.GetString(506796)
        End Select
        Return Nothing
    End Function

End Class
End Namespace
