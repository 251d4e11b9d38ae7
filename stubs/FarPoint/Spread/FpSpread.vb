' Stand-in for an outside library that cannot be had (FarPoint Spread): own code written from this
' program's calls only. The grid control: a DataGridView in virtual mode that shows the active sheet,
' lets the user select and type, and writes what is typed into the sheet's cells.
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.UndoRedo

Namespace FarPoint.Win.Spread

    ''' <summary>
    ''' Unlike FarPoint Spread, whose FpSpread derives straight from Control, this one is a
    ''' DataGridView. That grid's own members, such as RowCount, Columns, CurrentCell and BeginEdit,
    ''' are open on it too, and the sheet reaches the screen only through the virtual-mode events
    ''' below.
    ''' </summary>
    Public Class FpSpread
        Inherits DataGridView

        Private ReadOnly _sheets As SheetViewCollection
        Private ReadOnly _undoManager As UndoManager
        Private WithEvents _shown As SheetView
        ''' <summary>Set while the grid is laid out or moved for the sheet, so the user handlers stay out.</summary>
        Private _syncing As Boolean
        Private _editorReady As Boolean
        Private _anchorRow, _anchorColumn, _dragRow, _dragColumn As Integer

        Public Event EditChange As EventHandler(Of EditorNotifyEventArgs)
        Public Event EditModeOn As EventHandler
        Public Event EditModeOff As EventHandler
        Public Shadows Event ColumnWidthChanged As EventHandler(Of ColumnWidthChangedEventArgs)
        Public Shadows Event SelectionChanged As EventHandler(Of SelectionChangedEventArgs)

        Public Sub New()
            _sheets = New SheetViewCollection(Me)
            _undoManager = New UndoManager(Me)
            VirtualMode = True
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToOrderColumns = False
            MultiSelect = False
            SelectionMode = DataGridViewSelectionMode.CellSelect
            EnableHeadersVisualStyles = False
            ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable
            AllowUndo = True
            AutoClipboard = True
            SelectionBlockOptions = SelectionBlockOptions.Cells Or SelectionBlockOptions.Rows Or SelectionBlockOptions.Columns
        End Sub

        Public ReadOnly Property Sheets As SheetViewCollection
            Get
                Return _sheets
            End Get
        End Property

        ''' <summary>The sheet on screen: the first one added.</summary>
        Public ReadOnly Property ActiveSheet As SheetView
            Get
                ' Spread lets ActiveSheet and ActiveSheetIndex be set to bring another sheet into
                ' view. Here the property cannot be set, and it always yields the sheet at index
                ' 0, or Nothing while Sheets is empty.
                Return If(_sheets.Count = 0, Nothing, _sheets(0))
            End Get
        End Property

        Public ReadOnly Property UndoManager As UndoManager
            Get
                Return _undoManager
            End Get
        End Property

        ''' <summary>True while a cell is being typed into.</summary>
        Public Shadows ReadOnly Property EditMode As Boolean
            Get
                ' In Spread, EditMode can also be set to start or stop editing; here it only
                ' reports the grid's own edit state.
                Return IsCurrentCellInEditMode
            End Get
        End Property

        Public Property SelectionBlockOptions As SelectionBlockOptions
        ''' <summary>Typed changes go on the undo list when set.</summary>
        Public Property AllowUndo As Boolean
        ''' <summary>Ctrl+C, Ctrl+X and Ctrl+V work on the sheet when set.</summary>
        Public Property AutoClipboard As Boolean
        Public Property FocusRenderer As FocusIndicatorRenderer
        Public Property Skin As SpreadSkin
        ' Kept only; the plain grid has no zoom, notes, split boxes, cross-sheet formulas or animations.
        Public Property AllowUserZoom As Boolean
        Public Property BorderCollapse As BorderCollapse
        Public Property CellNoteIndicatorVisible As Boolean
        Public Property ClipboardOptions As ClipboardOptions
        Public Property ColumnSplitBoxPolicy As SplitBoxPolicy
        Public Property RowSplitBoxPolicy As SplitBoxPolicy
        Public Property EnableCrossSheetReference As Boolean
        Public Property ScrollBarShowMax As Boolean
        Public Property ScrollBarTrackPolicy As ScrollBarTrackPolicy
        Public Property SuspendAnimations As Boolean

        Private Function Allows(ByVal kind As SelectionBlockOptions) As Boolean
            Return (SelectionBlockOptions And kind) = kind
        End Function

        '---------------------------------------------------------------- showing the sheet

        Friend Sub OnSheetsChanged()
            If ActiveSheet Is _shown Then Return
            _shown = ActiveSheet
            OnSheetChanged(ChangeKind.All, -1)
        End Sub

        Private Sub OnSheetChanged(ByVal kind As ChangeKind, ByVal index As Integer) Handles _shown.Changed
            If _shown Is Nothing Then Return
            Select Case kind
                Case ChangeKind.Row
                    If index < RowCount Then ApplyRow(index)
                Case ChangeKind.Column
                    If index < Columns.Count Then ApplyColumn(index)
                Case ChangeKind.Counts, ChangeKind.All
                    ApplyCounts(kind = ChangeKind.All)
                Case ChangeKind.ActiveCell
                    ShowSheetActiveCell()
            End Select
            Invalidate()
        End Sub

        ''' <summary>Matches the grid's columns, rows and header sizes to the sheet; rebuild also redoes every row.</summary>
        Private Sub ApplyCounts(ByVal rebuild As Boolean)
            Dim sheet As SheetView = _shown
            Dim oldRows As Integer = If(rebuild, 0, RowCount)
            Dim wasSyncing As Boolean = _syncing
            _syncing = True
            Try
                If IsCurrentCellInEditMode AndAlso CancelEdit() Then EndEdit()
                If rebuild Then RowCount = 0
                Do While Columns.Count > sheet.ColumnCount
                    Columns.RemoveAt(Columns.Count - 1)
                Loop
                Dim added As New List(Of DataGridViewColumn)
                For c As Integer = Columns.Count To sheet.ColumnCount - 1
                    added.Add(New DataGridViewColumn(New SheetCell) With {.SortMode = DataGridViewColumnSortMode.NotSortable, .ValueType = GetType(String)})
                Next
                Columns.AddRange(added.ToArray())
                RowTemplate.Height = Math.Max(3, CInt(sheet.Store.BandSize(True, -1)))
                Dim target As Integer = If(Columns.Count = 0, 0, sheet.RowCount)
                If RowCount <> target Then RowCount = target
                For Each index As Integer In sheet.Store.RowBands.Keys
                    If index >= oldRows AndAlso index < RowCount Then ApplyRow(index)
                Next
                If rebuild AndAlso sheet.FrozenRowCount > 0 AndAlso sheet.FrozenRowCount <= RowCount Then Rows(sheet.FrozenRowCount - 1).Frozen = True
                For c As Integer = 0 To Columns.Count - 1
                    ApplyColumn(c)
                Next
                RowHeadersWidth = Math.Max(4, CInt(sheet.RowHeader.Store.BandSize(False, 0)))
                ColumnHeadersHeight = Math.Max(4, CInt(sheet.ColumnHeader.Store.BandSize(True, 0)))
                ColumnHeadersDefaultCellStyle.Font = If(sheet.ColumnHeader.Rows(0).Font, Font)
                BackgroundColor = If(sheet.GrayAreaBackColor.IsEmpty, SystemColors.AppWorkspace, sheet.GrayAreaBackColor)
                AllowUserToResizeRows = sheet.Rows.Default.Resizable
            Finally
                _syncing = wasSyncing
            End Try
            ShowSheetActiveCell()
        End Sub

        Private Sub ApplyRow(ByVal index As Integer)
            Dim store As CellStore = _shown.Store
            Dim row As DataGridViewRow = Rows(index)
            Dim wasSyncing As Boolean = _syncing
            _syncing = True
            Try
                row.Height = Math.Max(row.MinimumHeight, CInt(store.BandSize(True, index)))
                row.Resizable = If(_shown.Rows(index).Resizable, DataGridViewTriState.NotSet, DataGridViewTriState.False)
                row.Visible = store.BandVisible(True, index)
            Catch ex As InvalidOperationException
                ' The row holding the cell being edited cannot be hidden; it stays in view.
            Finally
                _syncing = wasSyncing
            End Try
        End Sub

        Private Sub ApplyColumn(ByVal index As Integer)
            Dim sheet As SheetView = _shown
            Dim header As CellStore = sheet.ColumnHeader.Store
            Dim column As DataGridViewColumn = Columns(index)
            Dim wasSyncing As Boolean = _syncing
            _syncing = True
            Try
                column.Width = Math.Max(column.MinimumWidth, CInt(sheet.Store.BandSize(False, index)))
                column.Visible = sheet.Store.BandVisible(False, index)
                column.Frozen = index < sheet.FrozenColumnCount
                column.Resizable = If(sheet.Columns(index).Resizable, DataGridViewTriState.NotSet, DataGridViewTriState.False)
                column.HeaderText = sheet.ColumnLabelText(index)
                Dim renderer As HeaderRenderer = If(header.Resolve(0, index, Function(d) d.Renderer, Function(v) v IsNot Nothing), header.DefaultStyle.Renderer)
                Dim style As DataGridViewCellStyle = column.HeaderCell.Style
                style.BackColor = header.Resolve(0, index, Function(d) d.BackColor, Function(v) Not v.IsEmpty)
                style.ForeColor = header.Resolve(0, index, Function(d) d.ForeColor, Function(v) Not v.IsEmpty)
                style.Font = header.Resolve(0, index, Function(d) d.Font, Function(v) v IsNot Nothing)
                If renderer IsNot Nothing Then
                    If style.BackColor.IsEmpty Then style.BackColor = renderer.HeaderBackColor
                    If style.ForeColor.IsEmpty Then style.ForeColor = renderer.HeaderForeColor
                    If style.Font Is Nothing Then style.Font = renderer.HeaderFont
                End If
            Finally
                _syncing = wasSyncing
            End Try
        End Sub

        Private Sub ShowSheetActiveCell()
            Dim row As Integer = _shown.ActiveRowIndex
            Dim column As Integer = _shown.ActiveColumnIndex
            _anchorRow = row
            _anchorColumn = column
            If row < 0 OrElse row >= RowCount OrElse column < 0 OrElse column >= Columns.Count Then Return
            Dim wasSyncing As Boolean = _syncing
            _syncing = True
            Try
                CurrentCell = Me(column, row)
            Catch ex As InvalidOperationException
                ' A hidden cell cannot be the grid's current cell; the sheet keeps it as active.
            Finally
                _syncing = wasSyncing
            End Try
        End Sub

        ''' <summary>Scrolls the active cell to the top left of the view.</summary>
        Public Sub ShowActiveCell(ByVal vertical As VerticalPosition, ByVal horizontal As HorizontalPosition)
            If _shown Is Nothing Then Return
            ' The vertical argument is ignored here, so a visible, unfrozen active row always
            ' scrolls to the top, whereas Spread places the cell as the vertical position asks. Of
            ' the horizontal positions, only Right is handled apart; every other one puts the
            ' column at the left edge.
            ScrollTo(_shown.ActiveRowIndex, _shown.ActiveColumnIndex, horizontal)
        End Sub

        ''' <summary>Scrolls a column to the left or right edge of the view.</summary>
        Public Sub ShowColumn(ByVal viewport As Integer, ByVal column As Integer, ByVal horizontal As HorizontalPosition)
            ' The viewport argument is ignored, since this grid has a single view, whereas Spread
            ' scrolls the column viewport it names. Passing -1 as the row leaves the vertical
            ' scroll as it is.
            ScrollTo(-1, column, horizontal)
        End Sub

        Private Sub ScrollTo(ByVal row As Integer, ByVal column As Integer, ByVal horizontal As HorizontalPosition)
            Try
                If row >= 0 AndAlso row < RowCount AndAlso Rows(row).Visible AndAlso Not Rows(row).Frozen Then FirstDisplayedScrollingRowIndex = row
                If column < 0 OrElse column >= Columns.Count OrElse Not Columns(column).Visible OrElse Columns(column).Frozen Then Return
                Dim first As Integer = column
                If horizontal = HorizontalPosition.Right Then
                    Dim room As Integer = ClientSize.Width - RowHeadersWidth - Columns.GetColumnsWidth(DataGridViewElementStates.Visible Or DataGridViewElementStates.Frozen)
                    Dim used As Integer = Columns(column).Width
                    Do While first > 0 AndAlso Not Columns(first - 1).Frozen
                        If Columns(first - 1).Visible Then
                            If used + Columns(first - 1).Width > room Then Exit Do
                            used += Columns(first - 1).Width
                        End If
                        first -= 1
                    Loop
                    Do While Not Columns(first).Visible
                        first += 1
                    Loop
                End If
                FirstDisplayedScrollingColumnIndex = first
            Catch ex As InvalidOperationException
                ' Nothing to scroll while the grid has no room yet.
            End Try
        End Sub

        '---------------------------------------------------------------- drawing

        Protected Overrides Sub OnCellValueNeeded(ByVal e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValueNeeded(e)
            If _shown IsNot Nothing Then e.Value = _shown.DisplayText(e.RowIndex, e.ColumnIndex)
        End Sub

        Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            If _shown Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim store As CellStore = _shown.Store
            Dim r As Integer = e.RowIndex
            Dim c As Integer = e.ColumnIndex
            Dim style As DataGridViewCellStyle = e.CellStyle
            Dim back As Color = store.Resolve(r, c, Function(d) d.BackColor, Function(v) Not v.IsEmpty)
            Dim fore As Color = store.Resolve(r, c, Function(d) d.ForeColor, Function(v) Not v.IsEmpty)
            Dim font As Font = If(store.Resolve(r, c, Function(d) d.Font, Function(v) v IsNot Nothing), _shown.DefaultStyle.Font)
            If Not back.IsEmpty Then style.BackColor = back
            If Not fore.IsEmpty Then style.ForeColor = fore
            If font IsNot Nothing Then style.Font = font
            If _shown.Models.Selection.IsSelected(r, c) AndAlso Not (r = _shown.ActiveRowIndex AndAlso c = _shown.ActiveColumnIndex) Then
                Dim mark As Color = SystemColors.Highlight
                style.BackColor = Color.FromArgb((style.BackColor.R * 7 + mark.R * 3) \ 10, (style.BackColor.G * 7 + mark.G * 3) \ 10, (style.BackColor.B * 7 + mark.B * 3) \ 10)
            End If
            style.SelectionBackColor = style.BackColor
            style.SelectionForeColor = style.ForeColor
            Select Case store.Resolve(r, c, Function(d) d.HorizontalAlignment, Function(v) v.HasValue).GetValueOrDefault()
                Case CellHorizontalAlignment.Left
                    style.Alignment = DataGridViewContentAlignment.MiddleLeft
                Case CellHorizontalAlignment.Center
                    style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Case Else
                    Dim value As Object = store.GetValue(r, c)
                    Dim code As TypeCode = If(value Is Nothing, TypeCode.Empty, Type.GetTypeCode(value.GetType()))
                    Dim number As Boolean = code >= TypeCode.SByte AndAlso code <= TypeCode.Decimal AndAlso Not TypeOf _shown.CellTypeAt(r, c) Is ComboBoxCellType
                    style.Alignment = If(number, DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.MiddleLeft)
            End Select
        End Sub

        ''' <summary>Frames the active cell.</summary>
        Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)
            MyBase.OnCellPainting(e)
            If e.Handled OrElse _shown Is Nothing OrElse e.RowIndex <> _shown.ActiveRowIndex OrElse e.ColumnIndex <> _shown.ActiveColumnIndex Then Return
            ' The frame is drawn the same way whatever FocusRenderer holds, whereas Spread draws
            ' its focus indicator with that renderer.
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.Focus)
            Using pen As New Pen(If(ContainsFocus, SystemColors.Highlight, SystemColors.ControlDark), 2)
                e.Graphics.DrawRectangle(pen, e.CellBounds.X + 1, e.CellBounds.Y + 1, e.CellBounds.Width - 3, e.CellBounds.Height - 3)
            End Using
            e.Handled = True
        End Sub

        ''' <summary>Writes the row's label over its row header.</summary>
        Protected Overrides Sub OnRowPostPaint(ByVal e As DataGridViewRowPostPaintEventArgs)
            MyBase.OnRowPostPaint(e)
            If _shown Is Nothing OrElse Not RowHeadersVisible Then Return
            Dim header As CellStore = _shown.RowHeader.Store
            Dim r As Integer = e.RowIndex
            Dim bounds As New Rectangle(e.RowBounds.Left, e.RowBounds.Top, RowHeadersWidth, e.RowBounds.Height)
            Dim renderer As HeaderRenderer = If(header.Resolve(r, 0, Function(d) d.Renderer, Function(v) v IsNot Nothing), header.DefaultStyle.Renderer)
            Dim back As Color = header.Resolve(r, 0, Function(d) d.BackColor, Function(v) Not v.IsEmpty)
            Dim fore As Color = header.Resolve(r, 0, Function(d) d.ForeColor, Function(v) Not v.IsEmpty)
            Dim font As Font = header.Resolve(r, 0, Function(d) d.Font, Function(v) v IsNot Nothing)
            If back.IsEmpty AndAlso renderer IsNot Nothing Then back = renderer.HeaderBackColor
            If back.IsEmpty Then back = RowHeadersDefaultCellStyle.BackColor
            If fore.IsEmpty Then fore = RowHeadersDefaultCellStyle.ForeColor
            If font Is Nothing AndAlso renderer IsNot Nothing Then font = renderer.HeaderFont
            Using brush As New SolidBrush(back)
                e.Graphics.FillRectangle(brush, bounds)
            End Using
            e.Graphics.DrawRectangle(SystemPens.ControlDark, bounds.X, bounds.Y - 1, bounds.Width - 1, bounds.Height)
            TextRenderer.DrawText(e.Graphics, _shown.RowLabelText(r), If(font, Me.Font), bounds, fore, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        End Sub

        '---------------------------------------------------------------- selecting

        ''' <summary>A click on a column or row header selects the whole column or row.</summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If _shown Is Nothing OrElse e.Button <> MouseButtons.Left OrElse Cursor Is Cursors.SizeWE OrElse Cursor Is Cursors.SizeNS Then Return
            Dim hit As HitTestInfo = HitTest(e.X, e.Y)
            If hit.Type = DataGridViewHitTestType.ColumnHeader AndAlso Allows(SelectionBlockOptions.Columns) Then
                _shown.SetActiveCell(Math.Max(_shown.ActiveRowIndex, 0), hit.ColumnIndex)
                SelectBlock(New CellRange(-1, hit.ColumnIndex, -1, 1), -1, hit.ColumnIndex)
            ElseIf hit.Type = DataGridViewHitTestType.RowHeader AndAlso Allows(SelectionBlockOptions.Rows) Then
                _shown.SetActiveCell(hit.RowIndex, Math.Max(_shown.ActiveColumnIndex, 0))
                SelectBlock(New CellRange(hit.RowIndex, -1, 1, -1), hit.RowIndex, -1)
            End If
        End Sub

        Protected Overrides Sub OnCellMouseDown(ByVal e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseDown(e)
            Dim r As Integer = e.RowIndex
            Dim c As Integer = e.ColumnIndex
            If _shown Is Nothing OrElse e.Button <> MouseButtons.Left OrElse r < 0 OrElse c < 0 Then Return
            If _shown.SelectionUnit = SelectionUnit.Column Then
                SelectBlock(New CellRange(-1, c, -1, 1), -1, c)
            ElseIf Allows(SelectionBlockOptions.Cells) Then
                If (ModifierKeys And Keys.Shift) = Keys.Shift Then
                    ExtendSelection(r, c)
                Else
                    SelectBlock(New CellRange(r, c, 1, 1), r, c)
                End If
            End If
        End Sub

        ''' <summary>Selects a block (Ctrl adds it to the selection) and starts a drag from its first cell.</summary>
        Private Sub SelectBlock(ByVal block As CellRange, ByVal anchorRow As Integer, ByVal anchorColumn As Integer)
            _anchorRow = anchorRow
            _anchorColumn = anchorColumn
            _dragRow = anchorRow
            _dragColumn = anchorColumn
            If (ModifierKeys And Keys.Control) = Keys.Control Then
                _shown.Models.Selection.AddSelection(block.Row, block.Column, block.RowCount, block.ColumnCount)
            Else
                _shown.Models.Selection.SetSelection(block.Row, block.Column, block.RowCount, block.ColumnCount)
            End If
            RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(block))
        End Sub

        Protected Overrides Sub OnCellMouseMove(ByVal e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseMove(e)
            If e.Button <> MouseButtons.Left OrElse _shown Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If _anchorRow < 0 OrElse _anchorColumn < 0 OrElse _shown.SelectionUnit <> SelectionUnit.Cell OrElse Not Allows(SelectionBlockOptions.Cells) Then Return
            If e.RowIndex <> _dragRow OrElse e.ColumnIndex <> _dragColumn Then ExtendSelection(e.RowIndex, e.ColumnIndex)
        End Sub

        Private Sub ExtendSelection(ByVal row As Integer, ByVal column As Integer)
            _dragRow = row
            _dragColumn = column
            Dim selection As SelectionModel = _shown.Models.Selection
            selection.ExtendLast(_anchorRow, _anchorColumn, row, column)
            RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(selection(selection.Count - 1)))
        End Sub

        ''' <summary>Keeps the sheet's active cell with the user's moves; a move by keyboard also moves the selection.</summary>
        Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            If _syncing OrElse _shown Is Nothing OrElse CurrentCell Is Nothing OrElse Not ContainsFocus Then Return
            Dim r As Integer = CurrentCell.RowIndex
            Dim c As Integer = CurrentCell.ColumnIndex
            _shown.TrackActiveCell(r, c)
            If MouseButtons = MouseButtons.None AndAlso Allows(SelectionBlockOptions.Cells) Then
                If (ModifierKeys And Keys.Shift) = Keys.Shift Then
                    ExtendSelection(r, c)
                Else
                    _anchorRow = r
                    _anchorColumn = c
                    _shown.Models.Selection.SetSelection(r, c, 1, 1)
                    RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(New CellRange(r, c, 1, 1)))
                End If
            End If
            Invalidate()
        End Sub

        '---------------------------------------------------------------- sizing

        Protected Overrides Sub OnColumnWidthChanged(ByVal e As DataGridViewColumnEventArgs)
            MyBase.OnColumnWidthChanged(e)
            If _syncing OrElse _shown Is Nothing Then Return
            _shown.Store.GetBand(False, e.Column.Index).Size = e.Column.Width
            RaiseEvent ColumnWidthChanged(Me, New ColumnWidthChangedEventArgs)
        End Sub

        Protected Overrides Sub OnRowHeightChanged(ByVal e As DataGridViewRowEventArgs)
            MyBase.OnRowHeightChanged(e)
            If _syncing OrElse _shown Is Nothing Then Return
            _shown.Store.GetBand(True, e.Row.Index).Size = e.Row.Height
        End Sub

        '---------------------------------------------------------------- typing

        Protected Overrides Sub OnCellBeginEdit(ByVal e As DataGridViewCellCancelEventArgs)
            MyBase.OnCellBeginEdit(e)
            _editorReady = False
            If _shown Is Nothing OrElse _shown.IsLocked(e.RowIndex, e.ColumnIndex) Then e.Cancel = True
        End Sub

        Protected Overrides Sub OnEditingControlShowing(ByVal e As DataGridViewEditingControlShowingEventArgs)
            MyBase.OnEditingControlShowing(e)
            Dim combo As FpCombo = TryCast(e.Control, FpCombo)
            Dim check As FpCheckBox = TryCast(e.Control, FpCheckBox)
            If combo IsNot Nothing Then
                RemoveHandler combo.SelectedIndexChanged, AddressOf OnEditorChanged
                AddHandler combo.SelectedIndexChanged, AddressOf OnEditorChanged
            ElseIf check IsNot Nothing Then
                RemoveHandler check.CheckedChanged, AddressOf OnEditorChanged
                AddHandler check.CheckedChanged, AddressOf OnEditorChanged
            Else
                RemoveHandler e.Control.TextChanged, AddressOf OnEditorChanged
                AddHandler e.Control.TextChanged, AddressOf OnEditorChanged
            End If
            _editorReady = True
            RaiseEvent EditModeOn(Me, EventArgs.Empty)
        End Sub

        Private Sub OnEditorChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not _editorReady OrElse CurrentCell Is Nothing Then Return
            RaiseEvent EditChange(Me, New EditorNotifyEventArgs(CType(sender, Control), CurrentCell.RowIndex, CurrentCell.ColumnIndex))
        End Sub

        ''' <summary>What the user typed goes into the sheet, read by the cell's type, and onto the undo list.</summary>
        Protected Overrides Sub OnCellValuePushed(ByVal e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValuePushed(e)
            If _shown Is Nothing Then Return
            Dim text As String = If(e.Value Is Nothing OrElse TypeOf e.Value Is DBNull, "", e.Value.ToString())
            Dim before As New CellBlock(_shown, e.RowIndex, e.ColumnIndex, 1, 1)
            _shown.SetText(e.RowIndex, e.ColumnIndex, text)
            If AllowUndo AndAlso Not Object.Equals(before.Values(0, 0), _shown.GetValue(e.RowIndex, e.ColumnIndex)) Then
                _undoManager.Record(New CellEditUndoAction(before, New CellBlock(_shown, e.RowIndex, e.ColumnIndex, 1, 1)))
            End If
        End Sub

        Protected Overrides Sub OnCellEndEdit(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellEndEdit(e)
            _editorReady = False
            RaiseEvent EditModeOff(Me, EventArgs.Empty)
        End Sub

        ''' <summary>A click toggles a check cell and opens a list cell's list.</summary>
        Protected Overrides Sub OnCellClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellClick(e)
            If _shown Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse IsCurrentCellInEditMode Then Return
            Dim kind As ICellType = _shown.CellTypeAt(e.RowIndex, e.ColumnIndex)
            If TypeOf kind Is CheckBoxCellType AndAlso BeginEdit(False) Then
                Dim check As FpCheckBox = TryCast(EditingControl, FpCheckBox)
                If check IsNot Nothing Then check.Checked = Not check.Checked
                EndEdit()
            ElseIf TypeOf kind Is ComboBoxCellType AndAlso BeginEdit(False) Then
                Dim combo As ComboBox = TryCast(EditingControl, ComboBox)
                If combo IsNot Nothing Then combo.DroppedDown = True
            End If
        End Sub

        Protected Overrides Sub OnCellDoubleClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellDoubleClick(e)
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso Not IsCurrentCellInEditMode Then BeginEdit(True)
        End Sub

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
            If AutoClipboard AndAlso _shown IsNot Nothing AndAlso Not IsCurrentCellInEditMode Then
                Select Case keyData
                    Case Keys.Control Or Keys.C
                        _shown.ClipboardCopy()
                        Return True
                    Case Keys.Control Or Keys.X
                        _undoManager.PerformUndoAction(New ClipboardCutUndoAction)
                        Return True
                    Case Keys.Control Or Keys.V
                        _undoManager.PerformUndoAction(New ClipboardPasteUndoAction)
                        Return True
                End Select
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function
    End Class

    Public NotInheritable Class SheetViewCollection
        Inherits System.Collections.ObjectModel.Collection(Of SheetView)
        Private ReadOnly _owner As FpSpread

        Friend Sub New(ByVal owner As FpSpread)
            _owner = owner
        End Sub

        Public Sub AddRange(ByVal sheets() As SheetView)
            For Each sheet As SheetView In sheets
                Add(sheet)
            Next
        End Sub

        ''' <summary>
        ''' Only adding a sheet updates the grid here; removing, replacing or clearing sheets does
        ''' not call OnSheetsChanged, whereas Spread refreshes its display on any change to Sheets.
        ''' </summary>
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As SheetView)
            item.Spread = _owner
            MyBase.InsertItem(index, item)
            _owner.OnSheetsChanged()
        End Sub
    End Class

    ''' <summary>
    ''' The grid's cell: draws the sheet's text, picks the editor by the sheet's cell type and fills
    ''' it from the sheet. It derives from the plain cell because a text cell installs its own editor.
    ''' </summary>
    Friend NotInheritable Class SheetCell
        Inherits DataGridViewCell

        Private ReadOnly Property Sheet As SheetView
            Get
                Dim spread As FpSpread = TryCast(DataGridView, FpSpread)
                Return If(spread Is Nothing, Nothing, spread.ActiveSheet)
            End Get
        End Property

        Public Overrides ReadOnly Property FormattedValueType As Type
            Get
                Return GetType(String)
            End Get
        End Property

        Public Overrides ReadOnly Property EditType As Type
            Get
                Dim kind As ICellType = If(Sheet Is Nothing OrElse RowIndex < 0, Nothing, Sheet.CellTypeAt(RowIndex, ColumnIndex))
                If TypeOf kind Is CheckBoxCellType Then Return GetType(FpCheckBox)
                If TypeOf kind Is ComboBoxCellType Then Return GetType(FpCombo)
                Return GetType(GeneralEditor)
            End Get
        End Property

        ''' <summary>Printable keys start typing into the cell.</summary>
        Public Overrides Function KeyEntersEditMode(ByVal e As KeyEventArgs) As Boolean
            If e.Control OrElse e.Alt Then Return False
            Return (e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.Z) OrElse (e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.Divide) OrElse
                   (e.KeyCode >= Keys.OemSemicolon AndAlso e.KeyCode <= Keys.Oem102) OrElse e.KeyCode = Keys.Space
        End Function

        Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
            MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
            Dim editor As Control = DataGridView.EditingControl
            Dim combo As FpCombo = TryCast(editor, FpCombo)
            Dim check As FpCheckBox = TryCast(editor, FpCheckBox)
            If combo IsNot Nothing Then
                Dim items() As String = DirectCast(Sheet.CellTypeAt(rowIndex, ColumnIndex), ComboBoxCellType).Items
                combo.Items.Clear()
                If items IsNot Nothing Then combo.Items.AddRange(items)
                combo.SelectedIndex = combo.Items.IndexOf(CStr(initialFormattedValue))
            ElseIf check IsNot Nothing Then
                check.LoadState(Object.Equals(Sheet.GetValue(rowIndex, ColumnIndex), True))
            Else
                editor.Text = CStr(initialFormattedValue)
            End If
        End Sub

        ''' <summary>Hides the editor when the grid keeps it as its own child after the edit.</summary>
        Public Overrides Sub DetachEditingControl()
            MyBase.DetachEditingControl()
            Dim editor As Control = If(DataGridView Is Nothing, Nothing, DataGridView.EditingControl)
            If editor IsNot Nothing AndAlso editor.Parent Is DataGridView Then editor.Visible = False
        End Sub

        Protected Overrides Sub Paint(ByVal graphics As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer, ByVal cellState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
            Using brush As New SolidBrush(cellStyle.BackColor)
                graphics.FillRectangle(brush, cellBounds)
            End Using
            If (paintParts And DataGridViewPaintParts.Border) <> 0 Then PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)
            Dim text As String = CStr(formattedValue)
            If String.IsNullOrEmpty(text) OrElse (paintParts And DataGridViewPaintParts.ContentForeground) = 0 Then Return
            Dim flags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix
            Select Case cellStyle.Alignment
                Case DataGridViewContentAlignment.MiddleRight
                    flags = flags Or TextFormatFlags.Right
                Case DataGridViewContentAlignment.MiddleCenter
                    flags = flags Or TextFormatFlags.HorizontalCenter
            End Select
            TextRenderer.DrawText(graphics, text, cellStyle.Font, Rectangle.Inflate(cellBounds, -3, 0), cellStyle.ForeColor, flags)
        End Sub
    End Class

End Namespace
