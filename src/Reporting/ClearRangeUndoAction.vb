' Records enough of the grid to reverse a range transform described by a ClearRangeOptions value,
' and replays that transform on demand. PerformUndoAction first calls SaveUndoState, which
' snapshots the data-sheet source block into a temp file and, when requested, a header row and a
' notes row of the variable-info sheet as well. It then selects the affected cells, runs
' Transformer.Execute, and writes column headers and a descriptive note. Undo clears the block and
' restores each snapshot from its temp file. The ranges and temp-file paths persist in fields, and
' stateSaved limits the snapshot to the first successful run, so later replays and undos reuse
' that capture.
Imports FarPoint.Win.Spread.UndoRedo

Namespace Reporting
    Friend NotInheritable Class ClearRangeUndoAction
        Inherits UndoAction
        ''' <summary>
        ''' Paths returned by WriteRangeToTempFile. An empty string marks a failed write and makes
        ''' SaveUndoState return False.
        ''' </summary>
        Private sourceTempFile As String
        Private namesTempFile As String
        Private notesTempFile As String
        ''' <summary>
        ''' Each range starts at row 0 (notes at row 7) and at column FirstColumn - 1, because the
        ''' options count columns from 1 while CellRange counts from 0.
        ''' </summary>
        Private resultRange As FarPoint.Win.Spread.Model.CellRange
        Private sourceRange As FarPoint.Win.Spread.Model.CellRange
        Private namesRange As FarPoint.Win.Spread.Model.CellRange
        Private notesRange As FarPoint.Win.Spread.Model.CellRange

        Private options As Variables.ClearRangeOptions
        ''' <summary>
        ''' Set only at the end of a fully successful PerformUndoAction. While it is False, each
        ''' call to SaveUndoState captures the snapshots again.
        ''' </summary>
        Private stateSaved As Boolean

        ''' <summary>
        ''' The options drive every later range size, header position and note text.
        ''' </summary>
        Friend Sub New(ByVal rangeOptions As Variables.ClearRangeOptions)
            options = rangeOptions
        End Sub

        ''' <summary>
        ''' Runs the transform, both the first time and on redo. If the snapshots cannot be saved it
        ''' returns False without touching the grid.
        ''' </summary>
        Public Overrides Function PerformUndoAction(ByVal sender As Object) As Boolean
            Dim sourceNames() As String
            Dim sourceIndex As Integer
            Dim namesLoadedFlag As Boolean
            Dim j As Integer
            Dim m As Integer
            Dim info As ImportModels.VarInfoType
            Dim notesLoadedFlag As Boolean
            Dim noteColumn As Integer
            Dim x As Integer
            If SaveUndoState() Then
                ' Cell events stay suppressed for the whole replay and are re-enabled just before
                ' returning True.
                AppContext.ActiveDocument.Grid.SuppressCellEvents = True
                AppContext.ActiveDocument.Grid.DataSheet.SetActiveCell(resultRange.Row, resultRange.Column)
                FilterEngine.ShowActiveRowIfHidden()
                AppContext.ActiveDocument.Grid.DataSheet.Models.Selection.ClearSelection()
                AppContext.ActiveDocument.Grid.VariableInfoSheet.Models.Selection.ClearSelection()
                ' The result block, and optionally the header and notes rows, are selected before
                ' Execute. A range with zero rows or zero columns is left out of the selection.
                With resultRange
                    If .RowCount > 0 And .ColumnCount > 0 Then
                        AppContext.ActiveDocument.Grid.DataSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                    End If
                End With
                If options.IncludeNames = True Then
                    With namesRange
                        If .RowCount > 0 And .ColumnCount > 0 Then
                            AppContext.ActiveDocument.Grid.VariableInfoSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                        End If
                    End With
                End If
                If options.IncludeNotes = True Then
                    With notesRange
                        If .RowCount > 0 And .ColumnCount > 0 Then
                            AppContext.ActiveDocument.Grid.VariableInfoSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                        End If
                    End With
                End If
                ' GrdFrmLoadedFlag is False only while Execute runs and is True afterwards.
                AppContext.ActiveDocument.Grid.GrdFrmLoadedFlag = False
                AppContext.ActiveDocument.Transformer.Execute(options)
                AppContext.ActiveDocument.Grid.GrdFrmLoadedFlag = True

                ' With ResizeTarget, the result range is rebuilt from the options after Execute
                ' and replaces the selection. Undo's later Max and navigation then use this
                ' rebuilt range.
                If options.ResizeTarget = True Then
                    resultRange = New FarPoint.Win.Spread.Model.CellRange(0, options.FirstColumn - 1, options.ResultRowCount, options.ColumnCount)
                    AppContext.ActiveDocument.Grid.DataSheet.Models.Selection.ClearSelection()
                    With resultRange
                        If .RowCount > 0 And .ColumnCount > 0 Then
                            AppContext.ActiveDocument.Grid.DataSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                        End If
                    End With
                End If

                ' When the document state is active or rows are hidden, navigation spans the
                ' longer of the result and source row counts. TryNavigateToRow takes 1-based
                ' bounds. For example, Row 0 with 120 result rows and 80 source rows gives rows 1
                ' to 120, and Column 2 with ColumnCount 4 gives columns 3 to 6.
                If (AppContext.ActiveDocument.Grid.DocumentState.Active Or AppContext.ActiveDocument.Grid.SheetInfo.RowsHidden) Then
                    With resultRange
                        Dim rowsToCheck As Integer = MathHelper.Max(resultRange.RowCount, sourceRange.RowCount)
                        Dim navigated As Boolean = FilterEngine.TryNavigateToRow(.Row + 1, .Row + rowsToCheck, .Column + 1, .Column + .ColumnCount, False, True)
                    End With
                End If

                ' Index 0 is left unused so the names line up with the 1-based SourceVariables
                ' list.
                ReDim sourceNames(options.SourceVariableCount)
                For sourceIndex = 1 To options.SourceVariableCount
                    sourceNames(sourceIndex) = ReportSettings.Columns(options.SourceVariables(sourceIndex))
                Next sourceIndex

                ' The flag is forced True while the headers are written and then set back to its
                ' previous value.
                If options.IncludeNames = True Then
                    namesLoadedFlag = AppContext.ActiveDocument.Grid.GrdFrmLoadedFlag
                    AppContext.ActiveDocument.Grid.GrdFrmLoadedFlag = True
                    ' Example with FirstColumn 3, ColumnCount 4 and GroupCount 2. LabelLast puts
                    ' the label header at 6, the groups at 3 and 4, and the total at 5. LabelFirst
                    ' puts the label at 3, the groups at 4 and 5, and the total at 6.
                    Select Case options.Orientation
                        Case ImportModels.RangeOrientation.LabelLast
                            CellWriter.SetColumnHeader(options.FirstColumn + options.ColumnCount - 1, True, False, StringTable.GetString(1372475), True)
                            For j = 1 To options.GroupCount
                                CellWriter.SetColumnHeader(options.FirstColumn + j - 1, True, False, ReportSettings.Columns(options.GroupVariables(j)) & StringTable.GetString(1372488), True)
                            Next j
                            If options.AddTotalColumn Then
                                CellWriter.SetColumnHeader(options.FirstColumn + options.ColumnCount - 2, True, False, StringTable.GetString(1372493), True)
                            End If
                        Case ImportModels.RangeOrientation.LabelFirst
                            CellWriter.SetColumnHeader(options.FirstColumn, True, False, StringTable.GetString(1372475), True)
                            For m = 1 To options.GroupCount
                                CellWriter.SetColumnHeader(options.FirstColumn + 1 + m - 1, True, False, ReportSettings.Columns(options.GroupVariables(m)) & StringTable.GetString(1372488), True)
                            Next m
                            If options.AddTotalColumn Then
                                CellWriter.SetColumnHeader(options.FirstColumn + options.ColumnCount - 1, True, False, StringTable.GetString(1372493), True)
                            End If
                    End Select
                    AppContext.ActiveDocument.Grid.GrdFrmLoadedFlag = namesLoadedFlag
                End If

                ' The note goes to the same column as the label header chosen above, and the flag
                ' is handled the same way as for the headers.
                If options.IncludeNotes = True Then
                    notesLoadedFlag = AppContext.ActiveDocument.Grid.GrdFrmLoadedFlag
                    AppContext.ActiveDocument.Grid.GrdFrmLoadedFlag = True
                    Select Case options.Orientation
                        Case ImportModels.RangeOrientation.LabelLast
                            noteColumn = options.FirstColumn + options.ColumnCount - 1
                        Case ImportModels.RangeOrientation.LabelFirst
                            noteColumn = options.FirstColumn
                    End Select
                    ' The note is built from string-table pieces in this order: the label column's
                    ' name, the number of source variables, a phrase chosen by that count, the
                    ' names, a by-rows or by-columns phrase, the item count, and the target size
                    ' only when ResizeTarget is set.
                    info.Note = StringTable.GetString(1372510)
                    info.Note = info.Note & StringTable.GetString(1372561) & ReportSettings.Columns(noteColumn) & StringTable.GetString(196649)
                    info.Note = info.Note & StringTable.GetString(1372576) & CStr(options.SourceVariableCount) & StringTable.GetString(196649)
                    ' A count above 1 picks one phrase; a count of 1 or less picks the other.
                    If options.SourceVariableCount > 1 Then
                        info.Note = info.Note & StringTable.GetString(1372633)
                    Else
                        info.Note = info.Note & StringTable.GetString(1372688)
                    End If
                    ' The separator goes only between names. With three sources it appears twice,
                    ' after the first and second names, and never after the last.
                    For x = 1 To options.SourceVariableCount
                        info.Note = info.Note & sourceNames(x) & If(x <> options.SourceVariableCount, StringTable.GetString(191313), "")
                    Next x
                    info.Note = info.Note & StringTable.GetString(196649)
                    If options.Mode = ImportModels.SelectionMode2.ByRows Then
                        info.Note = info.Note & StringTable.GetString(1372739)
                    Else
                        info.Note = info.Note & StringTable.GetString(1372808)
                    End If
                    info.Note = info.Note & StringTable.GetString(1372865) & CStr(options.ItemCount) & StringTable.GetString(196649)
                    If options.ResizeTarget = True Then
                        info.Note = info.Note & StringTable.GetString(1372892) & CStr(options.TargetSize)
                    End If
                    ' Written into the notes entry of the variable-info sheet at the label column.
                    CellWriter.WriteVariableInfo(ImportModels.ChartColumnCodes.Notes, noteColumn, info)
                    AppContext.ActiveDocument.Grid.GrdFrmLoadedFlag = notesLoadedFlag
                End If

                AppContext.ActiveDocument.Grid.SuppressCellEvents = False
                ' Once this is True, a redo calls SaveUndoState but skips the capture and keeps
                ' the first snapshot.
                stateSaved = True
                Return True
            Else
                Return False
            End If
        End Function

        'Method to Save the state of the object before doing the undo
        Protected Overrides Function SaveUndoState() As Boolean

            ' The whole capture runs only while stateSaved is False. Row capacity is grown to
            ' ResultRowCount and column capacity to the last 1-based column before the ranges are
            ' checked; FirstColumn 3 with ColumnCount 4 needs column 6.
            If stateSaved = False Then
                AppContext.ActiveDocument.Grid.EnsureRowCapacity(options.ResultRowCount, 1000)
                AppContext.ActiveDocument.Grid.EnsureColumnCapacity(options.FirstColumn + options.ColumnCount - 1, 10)

                ' Each range is built only once. If a later step fails, the next call reuses the
                ' existing ranges and only writes the temp files again.
                If resultRange Is Nothing Then
                    resultRange = New FarPoint.Win.Spread.Model.CellRange(0, options.FirstColumn - 1, options.ResultRowCount, options.ColumnCount)
                    If resultRange.IsValidRange(AppContext.ActiveDocument.Grid.DataSheet, False) = False Then
                        Return (False)
                    End If
                End If
                ' The source block has the same columns as the result but SourceRowCount rows. It
                ' is the block Undo restores.
                If (sourceRange Is Nothing) Then
                    sourceRange = New FarPoint.Win.Spread.Model.CellRange(0, options.FirstColumn - 1, options.SourceRowCount, options.ColumnCount)
                End If
                If Not sourceRange Is Nothing Then
                    If sourceRange.IsValidRange(AppContext.ActiveDocument.Grid.DataSheet, False) Then
                        sourceTempFile = FilterFileUtilities.WriteRangeToTempFile(AppContext.ActiveDocument.Grid.DataSheet, sourceRange, StringTable.GetString(1372963))
                        If sourceTempFile = "" Then
                            Return (False)
                        End If
                    Else
                        Return (False)
                    End If
                End If
                ' The header snapshot covers row 0 of the variable-info sheet across the same
                ' columns.
                If options.IncludeNames = True Then
                    If namesRange Is Nothing Then
                        namesRange = New FarPoint.Win.Spread.Model.CellRange(0, options.FirstColumn - 1, 1, options.ColumnCount)
                    End If
                    If Not namesRange Is Nothing Then
                        If namesRange.IsValidRange(AppContext.ActiveDocument.Grid.VariableInfoSheet, False) Then
                            namesTempFile = FilterFileUtilities.WriteRangeToTempFile(AppContext.ActiveDocument.Grid.VariableInfoSheet, namesRange, StringTable.GetString(1372974))
                            If namesTempFile = "" Then
                                Return (False)
                            End If
                        Else
                            Return (False)
                        End If
                    End If
                End If
                ' The notes snapshot is row index 7 of the variable-info sheet across the same
                ' columns. Any failed range check or empty path returns False, so
                ' PerformUndoAction stops before it changes anything.
                If options.IncludeNotes = True Then
                    If notesRange Is Nothing Then
                        notesRange = New FarPoint.Win.Spread.Model.CellRange(7, options.FirstColumn - 1, 1, options.ColumnCount)
                    End If

                    If Not notesRange Is Nothing Then
                        If notesRange.IsValidRange(AppContext.ActiveDocument.Grid.VariableInfoSheet, False) Then
                            notesTempFile = FilterFileUtilities.WriteRangeToTempFile(AppContext.ActiveDocument.Grid.VariableInfoSheet, notesRange, StringTable.GetString(1372993))
                            If notesTempFile = "" Then
                                Return (False)
                            End If
                        Else
                            Return (False)
                        End If
                    End If
                End If
            End If
            Return (True)

        End Function

        ''' <summary>
        ''' Undo relies on the ranges and temp files kept by SaveUndoState, so it must follow a
        ''' successful PerformUndoAction.
        ''' </summary>
        Public Overrides Function Undo(ByVal sender As Object) As Boolean

            Dim rowsToClear As Integer


            ' Undo uses the same selection pattern as PerformUndoAction, but selects the source
            ' block instead of the result block.
            AppContext.ActiveDocument.Grid.SuppressCellEvents = True
            AppContext.ActiveDocument.Grid.DataSheet.SetActiveCell(sourceRange.Row, sourceRange.Column)
            FilterEngine.ShowActiveRowIfHidden()
            AppContext.ActiveDocument.Grid.DataSheet.Models.Selection.ClearSelection()
            AppContext.ActiveDocument.Grid.VariableInfoSheet.Models.Selection.ClearSelection()
            With sourceRange
                If .RowCount > 0 And .ColumnCount > 0 Then
                    AppContext.ActiveDocument.Grid.DataSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                End If
            End With

            If options.IncludeNames = True Then
                With namesRange
                    If .RowCount > 0 And .ColumnCount > 0 Then
                        AppContext.ActiveDocument.Grid.VariableInfoSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                    End If
                End With
            End If
            If options.IncludeNotes = True Then
                With notesRange
                    If .RowCount > 0 And .ColumnCount > 0 Then
                        AppContext.ActiveDocument.Grid.VariableInfoSheet.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                    End If
                End With
            End If
            ' Clearing the larger of the two row counts also removes result rows that reach past
            ' the original data. For example, 120 result rows over 80 source rows clears 120 rows,
            ' and then the 80 saved rows are restored.
            rowsToClear = MathHelper.Max(resultRange.RowCount, sourceRange.RowCount)
            AppContext.ActiveDocument.Grid.DataSheet.ClearRange(0, options.FirstColumn - 1, rowsToClear, options.ColumnCount, True)

            ' Every early False return re-enables cell events first, so the grid is not left with
            ' events suppressed.
            If sourceRange.IsValidRange(AppContext.ActiveDocument.Grid.DataSheet, False) Then
                If sourceTempFile <> "" Then
                    With AppContext.ActiveDocument.Grid
                        FilterFileUtilities.RestoreRangeFromTempFile(.DataSheet, sourceRange, sourceTempFile, True)
                    End With
                End If
            Else
                AppContext.ActiveDocument.Grid.SuppressCellEvents = False
                Return (False)
            End If
            ' Navigation uses the same 1-based bounds as in PerformUndoAction and spans
            ' rowsToClear rows.
            With resultRange
                FilterEngine.TryNavigateToRow(.Row + 1, .Row + rowsToClear, .Column + 1, .Column + .ColumnCount, False, True)
            End With
            ' The header and notes rows are restored only when they were captured, matching the
            ' IncludeNames and IncludeNotes checks in SaveUndoState.
            If options.IncludeNames = True Then
                If namesRange.IsValidRange(AppContext.ActiveDocument.Grid.VariableInfoSheet, False) Then
                    If namesTempFile <> "" Then
                        With AppContext.ActiveDocument.Grid
                            FilterFileUtilities.RestoreRangeFromTempFile(.VariableInfoSheet, namesRange, namesTempFile, True)
                        End With
                    End If
                Else
                    AppContext.ActiveDocument.Grid.SuppressCellEvents = False
                    Return (False)
                End If

            End If


            If options.IncludeNotes = True Then
                If notesRange.IsValidRange(AppContext.ActiveDocument.Grid.VariableInfoSheet, False) Then
                    If notesTempFile <> "" Then
                        With AppContext.ActiveDocument.Grid
                            FilterFileUtilities.RestoreRangeFromTempFile(.VariableInfoSheet, notesRange, notesTempFile, True)
                        End With
                    End If
                Else
                    AppContext.ActiveDocument.Grid.SuppressCellEvents = False
                    Return (False)
                End If
            End If

            AppContext.ActiveDocument.Grid.SuppressCellEvents = False
            Return (True)
        End Function

        ''' <summary>
        ''' The label is chosen by selection mode. For any other Mode value no Case matches, and the
        ''' function returns Nothing.
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case options.Mode
                Case ImportModels.SelectionMode2.ByRows
                    Return StringTable.GetString(503599)
                Case ImportModels.SelectionMode2.ByColumns
                    Return StringTable.GetString(503533)
            End Select
        End Function
    End Class
End Namespace
