Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread



Imports FarPoint.Win.Spread.Model
Namespace Reporting
''' <summary>
''' Undo action for clearing one or more selection blocks. Each block is saved on its own, so undo
''' can restore the blocks one by one under the same index.
''' </summary>
Friend NotInheritable Class FocusUndoAction
    Inherits FarPoint.Win.Spread.UndoRedo.UndoAction

    'the cells that were cleared in the last clear operation, before cleared
    Private _savedCellData() As String
    Private _stateSaved As Boolean ' has the undo state been saved
    Private _sheet As SheetView 'spread sheet reference

    ''' <summary>
    ''' index of the last selection block
    ''' </summary>
    Friend LastRangeIndex As Integer

    ''' <summary>
    ''' array of ranges in a selection
    ''' </summary>
    Friend SelectedRanges() As FarPoint.Win.Spread.Model.CellRange

    Private _activeCell As FarPoint.Win.Spread.Cell ' active cell

    Private _isDataSheet As Boolean  'true when the clear is made in the data sheet

    Public Sub New()

        MyBase.New()

    End Sub


    Public Overrides Function PerformUndoAction(ByVal sender As Object) As Boolean
        ' The sheet is found only on the first perform. A redo reuses the sheet and blocks saved
        ' then.
        If Me._stateSaved = False Then

            If AppContext.ActiveDocument.GetCurrent().CurrentSelectionState = ImportModels.SelectionState.DataSheet Then
                Me._sheet = AppContext.ActiveDocument.GetCurrent().GetDataSheet()
                Me._isDataSheet = True

            ElseIf AppContext.ActiveDocument.GetCurrent().CurrentSelectionState = ImportModels.SelectionState.OutputGrid Then
                Me._sheet = AppContext.ActiveDocument.GetCurrent().GetOutputSpread().ActiveSheet
                Me._isDataSheet = False

            Else
                ' An unknown selection state saves nothing and clears nothing.
                Return False

            End If
        End If

        If SaveUndoState() = True Then

            Dim icnt As Integer 'selection block counter

            Dim i As Integer

            Dim wasDataBound As Boolean
            Dim dataBoundRange As CellRange
            Dim guard As Boolean

            'set the active cell
            Me._sheet.SetActiveCell(Me._activeCell.Row.Index, Me._activeCell.Column.Index)

            'unselect all
            Me._sheet.Models.Selection.ClearSelection()

            'select the cells to clear
            For icnt = 0 To Me.LastRangeIndex
                Dim c As FarPoint.Win.Spread.Model.CellRange
                c = Me.SelectedRanges(icnt)

                Me._sheet.Models.Selection.AddSelection(c.Row, c.Column, c.RowCount, c.ColumnCount)
            Next icnt

            If Me._isDataSheet = True Then

                AppContext.ActiveDocument.GetCurrent().IsUndoing = True
                CellWriter.ShowStatus(StringTable.GetString(1367923), True, True)

                AppContext.ActiveDocument.GetCurrent().GetSpreadControl().SuspendLayout()

                ' Every block is cleared before any navigation starts. The bounds are one-based
                ' and inclusive: a block at row 0 with 2 rows is passed as rows 1 to 2.
                For i = 0 To Me.LastRangeIndex
                    'get the range at the index from the collection
                    dataBoundRange = Me.SelectedRanges(i)
                    guard = FilterFileUtilities.ClearUnlockedCells(dataBoundRange.Row + 1, (dataBoundRange.Row + dataBoundRange.RowCount), dataBoundRange.Column + 1, (dataBoundRange.Column + dataBoundRange.ColumnCount), False) Or guard
                Next i

                If guard = True Then
                    For i = 0 To Me.LastRangeIndex
                        'get the range at the index from the collection
                        dataBoundRange = Me.SelectedRanges(i)
                        wasDataBound = FilterEngine.TryNavigateToRow(dataBoundRange.Row + 1, (dataBoundRange.Row + dataBoundRange.RowCount), dataBoundRange.Column + 1, (dataBoundRange.Column + dataBoundRange.ColumnCount), False, True)
                        ' Navigation stops at the first block that reports success.
                        If wasDataBound = True Then Exit For

                    Next i
                End If

                AppContext.ActiveDocument.GetCurrent().IsUndoing = False
                AppContext.ActiveDocument.GetCurrent().GetSpreadControl().ResumeLayout()

            Else


                'set the cursor
                Cursor.Current = Cursors.WaitCursor

                'clear the selected cells
                For icnt = 0 To Me.LastRangeIndex
                    Dim c As CellRange
                    c = Me.SelectedRanges(icnt)
                    Dim x As Integer
                    Dim y As Integer

                    For x = 1 To c.RowCount
                        For y = 1 To c.ColumnCount
                            ' x and y start at 1, so the zero-based cell is Row + x - 1.
                            Me._sheet.SetValue(c.Row + x - 1, c.Column + y - 1, Nothing)
                        Next y

                    Next x
                Next icnt

            End If

            Me._stateSaved = True

            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Save the state of spreasheet BEFORE the change occurred.
    ''' </summary>
    Protected Overrides Function SaveUndoState() As Boolean

        If Me._stateSaved = False Then

            Dim cnt As Integer

            'get the count of the number of selection models
            Me.LastRangeIndex = Me._sheet.SelectionCount - 1
            'redim params
            ReDim Me.SelectedRanges(Me.LastRangeIndex)

            'get the active cell
            Me._activeCell = Me._sheet.ActiveCell

            Dim i As Integer
            For i = 0 To Me.LastRangeIndex
                'get a range of cells
                Me.SelectedRanges(i) = ColumnWidthCalculator.GetSelectionRange(Me._sheet, i)
            Next i

            'get the current selection
            ColumnWidthCalculator.ValidateSelection(Me.LastRangeIndex, Me.SelectedRanges, Me._isDataSheet)

            If Me.LastRangeIndex = -1 Then
                System.Windows.Forms.MessageBox.Show(StringTable.GetString(1368065), StringTable.GetString(1368345), System.Windows.Forms.MessageBoxButtons.OK)
                Return False

            End If

            ' Sized after validation, so it matches the validated block count rather than the raw
            ' selection count.
            ReDim Me._savedCellData(Me.LastRangeIndex)

            'get the current cell values of the cells that were cleared
            For cnt = 0 To Me.LastRangeIndex

                If Me._isDataSheet = True Then
                    ColumnWidthCalculator.ExpandRange(Me._sheet, Me.SelectedRanges(cnt), True)
                Else
                    ColumnWidthCalculator.ExpandRange(Me._sheet, Me.SelectedRanges(cnt), False)
                End If

                'save the cell values at the selection index
                If Me.SelectedRanges(cnt) IsNot Nothing Then
                    If Me.SelectedRanges(cnt).IsValidRange(Me._sheet, False) = True Then
                        ' The block index is appended, so each block is written under its own
                        ' name.
                        Me._savedCellData(cnt) = FilterFileUtilities.WriteRangeToTempFile(Me._sheet, Me.SelectedRanges(cnt), StringTable.GetString(1368366) & CStr(cnt))

                        ' A failed save on any block cancels the whole clear. No cell has been
                        ' cleared yet at this point.
                        If Me._savedCellData(cnt) = "" Then Return False

                    End If
                End If

            Next cnt

        End If

        Return True

    End Function

    ''' <summary>
    '''Restore the    spreadsheet state BEFORE the change occurred.
    ''' </summary>
    Public Overrides Function Undo(ByVal sender As Object) As Boolean

        AppContext.ActiveDocument.GetCurrent().IsUndoing = True

        'set the active cell for proper scrolling
        Me._sheet.SetActiveCell(Me._activeCell.Row.Index, Me._activeCell.Column.Index)

        'unselect all
        Me._sheet.Models.Selection.ClearSelection()

        'select the cleared cells
        Dim selCnt As Integer 'selection block counter

        ' All blocks are reselected before any values are written back.
        For selCnt = 0 To Me.LastRangeIndex
            Dim tmpRange As FarPoint.Win.Spread.Model.CellRange
            tmpRange = Me.SelectedRanges(selCnt)
            Me._sheet.Models.Selection.AddSelection(tmpRange.Row, tmpRange.Column, tmpRange.RowCount, tmpRange.ColumnCount)
        Next

        'set the values that were in those same cells before the clear
        For selCnt = 0 To Me.LastRangeIndex
            Dim curRange As FarPoint.Win.Spread.Model.CellRange
            curRange = Me.SelectedRanges(selCnt)

            ' A block that no longer fits the sheet ends the undo with False. Blocks before it
            ' have already been restored.
            If curRange.IsValidRange(Me._sheet, False) = True Then
                ' An empty entry means that block was never saved, so it is left as it is.
                If Me._savedCellData(selCnt) <> "" Then
                    FilterFileUtilities.RestoreRangeFromTempFile(Me._sheet, Me.SelectedRanges(selCnt), Me._savedCellData(selCnt), False)
                End If
            Else
                'must exit, the range is no longer valid
                AppContext.ActiveDocument.GetCurrent().IsUndoing = False
                Return False
            End If
        Next selCnt

        If Me._isDataSheet = True Then
            Dim wasDataBound As Boolean
            Dim dataBoundRange As CellRange

            For selCnt = 0 To Me.LastRangeIndex
                'get the range at the index from the collection
                dataBoundRange = Me.SelectedRanges(selCnt)
                wasDataBound = FilterEngine.TryNavigateToRow(dataBoundRange.Row + 1, (dataBoundRange.Row + dataBoundRange.RowCount), dataBoundRange.Column + 1, (dataBoundRange.Column + dataBoundRange.ColumnCount), False, True)
                ' Navigation stops at the first block that reports success, as it does after the
                ' clear.
                If wasDataBound = True Then Exit For

            Next selCnt
        End If

        AppContext.ActiveDocument.GetCurrent().IsUndoing = False

        Return True

    End Function

    ''' <summary>
    ''' Return a string representing this action
    ''' </summary>
    Public Overrides Function ToString() As String
		Return StringTable.GetString(1368371)
	End Function
	
End Class
End Namespace
