Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model


Namespace Reporting
''' <summary>
''' Undo action for cutting one selection block. The block is saved through WriteRangeToTempFile and
''' copied to the clipboard before its cells are cleared, and undo reads it back from the saved
''' data.
''' </summary>
Friend NotInheritable Class ClipboardUndoAction
	Inherits FarPoint.Win.Spread.UndoRedo.UndoAction
	
	''' <summary>
	''' Holds the result of WriteRangeToTempFile. An empty result is a failed save. Nothing compares
	''' equal to "" in VB, so a range that was never saved is skipped on undo.
	''' </summary>
	Private _savedCellData As String 'saved range data, before cut
	
	Private _stateSaved As Boolean ' has the undo state been saved
	
	Private _sheet As SheetView 'spread sheet reference
	Private _lastRangeIndex As Integer ' index of the last selection block
	Friend _selectedRanges() As CellRange ' array of ranges in a selection
	Private _activeCell As FarPoint.Win.Spread.Cell ' active cell

    Private _isDataSheet As Boolean  'true when the cut is made in the data sheet
	
	Public Sub New()
		
		MyBase.New()
		
		' One slot only, so SaveUndoState can store the single allowed block at index 0.
		ReDim _selectedRanges(0)
		
	End Sub
	
	
	Public Overrides Function PerformUndoAction(ByVal sender As Object) As Boolean
		' The sheet is found only on the first perform. A redo reuses the sheet and range saved
		' then.
		If Me._stateSaved = False Then
            If AppContext.ActiveDocument.GetCurrent().CurrentSelectionState = ImportModels.SelectionState.DataSheet Then
                Me._sheet = AppContext.ActiveDocument.GetCurrent().GetDataSheet()
                Me._isDataSheet = True
            ElseIf AppContext.ActiveDocument.GetCurrent().CurrentSelectionState = ImportModels.SelectionState.OutputGrid Then
                Me._sheet = AppContext.ActiveDocument.GetCurrent().GetOutputSpread().ActiveSheet
                Me._isDataSheet = False
            Else
                ' Any other selection state returns False, the Boolean default, and nothing is
                ' saved or cleared.
                Exit Function
            End If
        End If
		
		'Save undo state information.
		If Me.SaveUndoState() = True Then
			
            Dim wasCleared As Boolean
            Dim j, k As Integer
			Dim rng As FarPoint.Win.Spread.Model.CellRange = Me._selectedRanges(0)

            'set the active cell
            Me._sheet.SetActiveCell(Me._activeCell.Row.Index, Me._activeCell.Column.Index)

            'unselect all
            Me._sheet.Models.Selection.ClearSelection()

            'select the cells that are cut
            Me._sheet.Models.Selection.SetSelection(rng.Row, rng.Column, rng.RowCount, rng.ColumnCount)

            If Me._isDataSheet = True Then
                AppContext.ActiveDocument.GetCurrent().IsUndoing = True
                AppContext.ActiveDocument.GetCurrent().GetSpreadControl().SuspendLayout()

                ' The range goes to the clipboard before any cell is cleared.
                CellWriter.CopyRangeToClipboard(Me._sheet, Me._selectedRanges(0))

                ' The filter utilities get one-based, inclusive bounds: a zero-based block at row
                ' 4 with 3 rows is passed as rows 5 to 7.
                wasCleared = FilterFileUtilities.ClearUnlockedCells(rng.Row + 1, (rng.Row + rng.RowCount), rng.Column + 1, (rng.Column + rng.ColumnCount), False)

                If wasCleared = True Then
                    Dim wasDataBound As Boolean = FilterEngine.TryNavigateToRow(rng.Row + 1, (rng.Row + rng.RowCount), rng.Column + 1, (rng.Column + rng.ColumnCount), False, True)
                End If

                ' Pairs with SuspendLayout above. IsUndoing stays set until layout has resumed.
                AppContext.ActiveDocument.GetCurrent().GetSpreadControl().ResumeLayout()
                AppContext.ActiveDocument.GetCurrent().IsUndoing = False
            Else
                CellWriter.CopyRangeToClipboard(Me._sheet, Me._selectedRanges(0))

                'clear the cells that were cut
                For j = 1 To rng.RowCount

                    For k = 1 To rng.ColumnCount

                        ' j and k start at 1, so the zero-based cell is Row + j - 1: Row 4 with j
                        ' = 1 gives row 4.
                        Me._sheet.SetValue(rng.Row + j - 1, rng.Column + k - 1, Nothing)
                    Next k

                Next j

            End If

			'mark the undo state as saved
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
			
            ' More than one selected block is refused before anything is saved.
            If Me._sheet.SelectionCount > 1 Then
                Cursor.Current = Cursors.Default
                System.Windows.Forms.MessageBox.Show(StringTable.GetString(1368394), StringTable.GetString(1368546), System.Windows.Forms.MessageBoxButtons.OK)
                Return False
            End If

            If Me._sheet IsNot Nothing Then

                'only one selection block is allowed
                Me._lastRangeIndex = 0

                'get a range of cells
                Me._selectedRanges(0) = ColumnWidthCalculator.GetSelectionRange(Me._sheet, 0)

                'get the current selection
                ColumnWidthCalculator.ValidateSelection(Me._lastRangeIndex, Me._selectedRanges, Me._isDataSheet)

                ' After validation, -1 means no usable block and any index above 0 means more than
                ' one. Both cancel the cut.
                If Me._lastRangeIndex = -1 Then
                    System.Windows.Forms.MessageBox.Show(StringTable.GetString(1368573), StringTable.GetString(1368546), System.Windows.Forms.MessageBoxButtons.OK)
                    Return False
                End If

                If Me._lastRangeIndex > 0 Then
                    System.Windows.Forms.MessageBox.Show(StringTable.GetString(1368845), StringTable.GetString(1368546), System.Windows.Forms.MessageBoxButtons.OK)
                    Return False
                End If

                CellWriter.ExpandToMergedCells(Me._sheet, Me._selectedRanges(0))

                'get the active cell
                Me._activeCell = Me._sheet.ActiveCell

                'get cell values from the spreadsheet to restore on undo
                If Me._selectedRanges(0) IsNot Nothing Then
                    If Me._selectedRanges(0).IsValidRange(Me._sheet, False) = True Then
                        Me._savedCellData = FilterFileUtilities.WriteRangeToTempFile(Me._sheet, Me._selectedRanges(0), StringTable.GetString(1369397))
                        ' A failed save cancels the cut before any cell has been cleared.
                        If Me._savedCellData = "" Then Return False
                    End If
                End If

            End If

		End If
		
		Return True
		
	End Function
	
	''' <summary>
	'''Restore the    spreadsheet state BEFORE the change occurred.
	''' </summary>
	Public Overrides Function Undo(ByVal sender As Object) As Boolean
        Dim p As FarPoint.Win.Spread.Model.CellRange = Me._selectedRanges(0)

        AppContext.ActiveDocument.GetCurrent().IsUndoing = True

        'set the active cell for proper scrolling
        Me._sheet.SetActiveCell(Me._activeCell.Row.Index, Me._activeCell.Column.Index)

        'unselect all
        Me._sheet.Models.Selection.ClearSelection()

        Me._sheet.Models.Selection.AddSelection(p.Row, p.Column, p.RowCount, p.ColumnCount)

        ' If the sheet no longer holds the range, nothing is restored and False is returned.
        If p.IsValidRange(Me._sheet, False) = True Then
            If Me._savedCellData <> "" Then
                FilterFileUtilities.RestoreRangeFromTempFile(Me._sheet, Me._selectedRanges(0), Me._savedCellData, False)
            End If
        Else
            AppContext.ActiveDocument.GetCurrent().IsUndoing = False
            Return False
        End If

        ' Only the data sheet gets filter navigation after the restore. The output grid just takes
        ' the values back.
        If Me._isDataSheet = True Then
            Dim wasDataBound As Boolean = FilterEngine.TryNavigateToRow(p.Row + 1, (p.Row + p.RowCount), p.Column + 1, (p.Column + p.ColumnCount), False, True)
        End If

        AppContext.ActiveDocument.GetCurrent().IsUndoing = False

        Return True

    End Function
	
	''' <summary>
	''' Return a string representing this action
	''' </summary>
	Public Overrides Function ToString() As String
		Return StringTable.GetString(455601)
	End Function
End Class
End Namespace
