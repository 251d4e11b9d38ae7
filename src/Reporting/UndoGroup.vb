' Undoable grid action that overwrites one column with its saved copy: the constructor first
' snapshots the column's rows to a temporary file, then does the copy. Undo reloads that snapshot
' into the range, and PerformUndoAction repeats the copy. Each step works from the shared
' zero-based _undoRange, adding 1 where CellWriter and FilterEngine take one-based positions, and
' the grid's IsUndoing flag is raised while undo or redo edits cells.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Namespace Reporting
Friend NotInheritable Class UndoGroup
    Inherits FarPoint.Win.Spread.UndoRedo.UndoAction
    Private _done As Boolean
    ''' <summary>
    ''' Zero-based block that starts at row 0 and covers a single column; ExpandRange in
    ''' SaveUndoState may resize it before it is saved.
    ''' </summary>
    Private _undoRange As CellRange
    ''' <summary>
    ''' Value returned by WriteRangeToTempFile and later passed to RestoreRangeFromTempFile; an
    ''' empty value means the snapshot failed.
    ''' </summary>
    Private _restoreState As String


    Public Sub New(ByVal index As Integer)
        MyBase.New()
        Dim c As Integer = CellWriter.CountObservations(AppContext.ActiveDocument.ActiveGrid().GetSheetView, index)
        ' For index 3 with 10 observations this covers rows 0–9 of column 2, and the navigation
        ' below then gets rows 1–10 and columns 3–3.
        _undoRange = New CellRange(0, index - 1, c, 1)

        ' The copy runs only when SaveUndoState returns True, so an empty snapshot result leaves
        ' the column untouched.
        If SaveUndoState() = True Then
            CellWriter.CopyCol(index, CellWriter.GetSaveCol(index))
            With _undoRange
                FilterEngine.TryNavigateToRow(.Row + 1, .Row + .RowCount, .Column + 1, .Column + .ColumnCount, False, True)
            End With
        End If
    End Sub

    Public Overrides Function PerformUndoAction(ByVal sender As Object) As Boolean
        Dim cr As CellRange = _undoRange
        AppContext.ActiveDocument.ActiveGrid().IsUndoing = True
        AppContext.ActiveDocument.ActiveGrid().GetSheetView.SetActiveCell(cr.Row, cr.Column)
        AppContext.ActiveDocument.ActiveGrid().GetSheetView.Models.Selection.ClearSelection()

        If cr.RowCount > 0 Then
            AppContext.ActiveDocument.ActiveGrid().GetSheetView.Models.Selection.AddSelection(cr.Row, cr.Column, cr.RowCount, cr.ColumnCount)
        End If

        ' Adding 1 turns the stored zero-based column back into the index that was passed to the
        ' constructor.
        CellWriter.CopyCol(cr.Column + 1, CellWriter.GetSaveCol(cr.Column + 1))
        FilterEngine.TryNavigateToRow(cr.Row + 1, cr.Row + cr.RowCount, cr.Column + 1, cr.Column + cr.ColumnCount, False, True)
        AppContext.ActiveDocument.ActiveGrid().IsUndoing = False
        AppContext.ActiveDocument.ActiveGrid().GetSpr().Focus()

        Return True
    End Function
    Protected Overrides Function SaveUndoState() As Boolean
        ' _done makes the snapshot happen once, so later calls keep the first saved state.
        If _done = False Then
            ColumnWidthCalculator.ExpandRange(AppContext.ActiveDocument.ActiveGrid().GetSheetView, _undoRange, False)

            If _undoRange Is Nothing = False Then
                If _undoRange.IsValidRange(AppContext.ActiveDocument.ActiveGrid().GetSheetView, False) = True Then

                    _restoreState = FilterFileUtilities.WriteRangeToTempFile(
                                                AppContext.ActiveDocument.ActiveGrid().GetSheetView,
                                                _undoRange,
                                                StringTable.GetString(1374437) + CStr(_undoRange.Column))

                    If _restoreState = "" Then
                        Return False
                    End If

                    _done = True
                End If
            End If
        End If
        Return True
    End Function
    Public Overrides Function Undo(ByVal sender As Object) As Boolean

        With _undoRange
            ' If the range is not valid, Undo changes nothing and returns False.
            If .IsValidRange(AppContext.ActiveDocument.ActiveGrid().GetSheetView, False) = True Then
                AppContext.ActiveDocument.ActiveGrid().IsUndoing = True
                AppContext.ActiveDocument.ActiveGrid().GetSheetView.SetActiveCell(.Row, .Column)
                AppContext.ActiveDocument.ActiveGrid().GetSheetView.Models.Selection.ClearSelection()

                If .RowCount > 0 Then
                    AppContext.ActiveDocument.ActiveGrid().GetSheetView.Models.Selection.AddSelection(.Row, .Column, .RowCount, .ColumnCount)
                End If

                FilterFileUtilities.RestoreRangeFromTempFile(AppContext.ActiveDocument.ActiveGrid().GetSheetView, _undoRange, _restoreState, False)
                FilterEngine.TryNavigateToRow(.Row + 1, .Row + .RowCount, .Column + 1, .Column + .ColumnCount, False, True)
                AppContext.ActiveDocument.ActiveGrid().IsUndoing = False
                AppContext.ActiveDocument.ActiveGrid().GetSpr().Focus()
                Return True
            End If
        End With
        Return False
    End Function
End Class
End Namespace
