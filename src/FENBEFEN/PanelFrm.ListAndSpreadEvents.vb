' Handles events from the form's arrays of combo boxes, checked list boxes, spreadsheets and
' buttons. Each handler finds the raising control's position in its array with Array.IndexOf, and
' that position also selects the matching ControlDefs entry, whose ParagraphValues(0) holds the
' control's current value. ProcIdNum, the report kind, then decides what else runs for that index,
' such as reloading values, refreshing labels or tables, or rebuilding table headers. SpreadEnter
' records _activeIndex, and the cell-change and edit-menu handlers act on that spreadsheet. So
' focus must reach a sheet before those handlers can target it.
#Region "Imports statements"

Imports System.Windows.Forms
Imports Microsoft.VisualBasic.PowerPacks
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.UndoRedo
Imports TXTextControl
Imports TXTextControl.Windows.Forms
Imports RENLEVO1

#End Region

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

#Region "Variable defintions"

    'Control definitions

    'Subform controls

    'Data handling variables

#End Region

    ''' <summary>
    ''' Function is called when the user changes any entry in a combo box and the procedure is
    ''' sensitive to such a change.  All possible combo box handlers are funneled through here
    ''' because they are fundamentally similar in function or simply treated as a special case.
    ''' </summary>
    Private Sub OnComboChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Index is the sender's position in Combobox1, and it is also used as the ControlDefs
        ' position, so both arrays must line up one to one.
        Dim Index As Integer

        'Find the index corresponding to the affected combo box
        Index = Array.IndexOf(Me.Combobox1, sender)
        ' The selected position is stored before any dependent work runs, so HandleKeyAction and
        ' LoadValues see the new choice. By standard ComboBox behaviour it is zero-based, or -1
        ' when nothing is selected.
        ControlDefs(Index).ParagraphValues(0) = Me.Combobox1(Index).SelectedIndex

        ' Only controls with a positive GroupCount that are enabled go through HandleKeyAction.
        ' The first argument 0 marks a combo change, while UpdateCheckedItem passes 20 for checked
        ' lists.
        If Not ControlDefs(Index).GroupCount <= 0 Then
            If Me.Combobox1(Index).Enabled Then
                Call Reporting.SeriesBuilder.HandleKeyAction(0, Index, ControlDefs, Me)
            End If
        End If

        'Process
        Select Case ProcIdNum
            ' Within each report kind only the listed indexes trigger extra work; any other index
            ' just keeps the stored value. Every branch except the two label-refresh branches
            ' finishes by restoring the default cursor.
            Case Enums.ReportKind.d1, Enums.ReportKind.e1, Enums.ReportKind.f1, Enums.ReportKind.f2
                Select Case Index
                    Case 108 'Lag-line
                        Call RefreshLabels()
                End Select

            Case Enums.ReportKind.y1, Enums.ReportKind.y2, Enums.ReportKind.y3, Enums.ReportKind.y4, Enums.ReportKind.y5
                Select Case Index
                    Case 108 'Lag-line
                        Call RefreshResultLabels()
                End Select

                'ANOVA
            Case Enums.ReportKind.q1, Enums.ReportKind.q4, Enums.ReportKind.q5, Enums.ReportKind.q7, Enums.ReportKind.q9, Enums.ReportKind.q9r, Enums.ReportKind.q10
                Select Case Index
                    Case 243 'Design Type
                        Call LoadValues()
                End Select
                System.Windows.Forms.Cursor.Current = Cursors.Default

            Case Enums.ReportKind.q10a, Enums.ReportKind.q11, Enums.ReportKind.q11b
                Select Case Index
                    Case 110 'Design Type
                        Call LoadValues()
                End Select
                System.Windows.Forms.Cursor.Current = Cursors.Default

            Case Enums.ReportKind.q13, Enums.ReportKind.q16
                Select Case Index
                    Case 110 'Design Type
                        Call LoadValues()
                    Case 161
                        Call UpdateSubsets()
                End Select
                System.Windows.Forms.Cursor.Current = Cursors.Default

            Case Enums.ReportKind.q17
                Select Case Index
                    Case 110 'Design Type
                        Call LoadValues()
                End Select
                System.Windows.Forms.Cursor.Current = Cursors.Default

            Case Enums.ReportKind.q19, Enums.ReportKind.q19b
                Select Case Index
                    Case 22
                        Call LoadValues()
                End Select
                System.Windows.Forms.Cursor.Current = Cursors.Default

            Case Enums.ReportKind.q21, Enums.ReportKind.q21b, Enums.ReportKind.q21c, Enums.ReportKind.q21d
                Select Case Index
                    Case 110
                        Call LoadValues()
                End Select
                System.Windows.Forms.Cursor.Current = Cursors.Default

            Case Enums.ReportKind.x1, Enums.ReportKind.x2, Enums.ReportKind.x3
                Select Case Index
                    Case 27, 28, 167, 100 'Program/Binary distribution defaults
                        Call LoadValues()
                End Select
                System.Windows.Forms.Cursor.Current = Cursors.Default

                'Designs/simulation
            Case Enums.ReportKind.z7
                Select Case Index
                    Case 106, 107, 109, 111
                        Call RefreshTables()
                End Select
                System.Windows.Forms.Cursor.Current = Cursors.Default

            Case Enums.ReportKind.y11
                ' For y11 the loop matches indexes 4, 8, ... 344, which is the same as a multiple
                ' of four in that range. For example, Index 8 recolours Textbox1(7), the text box
                ' just before it. Index 6 or 348 matches nothing and recolours nothing.
                For i As Integer = 4 To 344 Step 4
                    If Index = i Then
                        Call Reporting.ButtonMetrics.SetTextBoxColor(Textbox1(Index - 1), Index - 1, ControlDefs, ProcIdNum, True, "")
                        Exit For
                    End If
                Next
                System.Windows.Forms.Cursor.Current = Cursors.Default
        End Select

    End Sub

    Private Sub EmptyHandler2(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' This function processes the SelectedIndexChanged events of a checkbox
    ''' </summary>
    ''' <param name="sender">The calling object</param>
    ''' <param name="e">Event arguments</param>
    ''' <remarks></remarks>
    Private Sub CheckedListItemChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim Index As Integer

        ' While SuppressUpdates is True, checked-item changes are ignored completely, so filling
        ' the lists in code does not run the update logic.
        If SuppressUpdates = False Then
            'Find the index corresponding to the affected checked list box
            Index = Array.IndexOf(Me.CheckedListbox1, sender)
            ' UpdateCheckedItem stores the checked items as text and runs HandleKeyAction with
            ' code 20. For z7, index 129 then also rebuilds the tables.
            Call UpdateCheckedItem(Index)

            'Handle the wait cursor
            Select Case ProcIdNum
                Case Enums.ReportKind.z7
                    Select Case Index
                        Case 129
                            Call RefreshTables()
                    End Select
                    System.Windows.Forms.Cursor.Current = Cursors.Default
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Set the listbox to the correct index
    ''' </summary>
    Friend Sub ApplyListItems(ByVal MainIndex As Integer, ByVal itmstring As String)

        Dim Indx(0) As Integer
        Dim Maxseen As Integer
        Dim NoBlanks(0) As Integer

        ' Indx, NoBlanks and Maxseen go to ParseSelectionFlags together with the stored string and
        ' the control's GroupList. SetListIndexes then applies Indx and NoBlanks to the same
        ' checked list box. Maxseen is not used further here.
        Reporting.ButtonMetrics.ParseSelectionFlags(itmstring, ControlDefs(MainIndex).GroupList, Maxseen, Indx, NoBlanks)
        Reporting.ProgressReporter.SetListIndexes(Me.CheckedListbox1(MainIndex), ControlDefs(MainIndex).GroupList, Indx, NoBlanks)

    End Sub

    ''' <summary>
    ''' Applies the same guard and GroupCount rule as OnComboChanged, but for checked lists. Here
    ''' the stored value is a text built from the checked items, not a position.
    ''' </summary>
    Private Sub UpdateCheckedItem(ByVal Index As Integer)

        If SuppressUpdates Then Exit Sub

        'Set to the listbox value.
        ControlDefs(Index).ParagraphValues(0) = GetListItemText(Index)
        If ControlDefs(Index).GroupCount <= 0 Then
            Exit Sub
        End If

        If Me.CheckedListbox1(Index).Enabled Then
            Call Reporting.SeriesBuilder.HandleKeyAction(20, Index, ControlDefs, Me)
        End If

    End Sub

    Private Function GetListItemText(ByVal Index As Integer) As String

        'Figure out which item is selected and convert to a string
        GetListItemText = Reporting.ButtonMetrics.BuildCheckedItemsText(Me.CheckedListbox1(Index), ControlDefs(Index).GroupList)

    End Function


    ''' <summary>
    ''' Reorders _sortedOrder so the fields named in Ids appear in the order given, using only the
    ''' slots those fields already hold. Both _visibleFieldIndexes and _sortedOrder are read from 1
    ''' to _visibleFieldCount.
    ''' </summary>
    Private Sub RestoreIdOrder(ByVal Ids() As Integer)

        ' The clone is a backup that is put back if any step throws.
        Dim HoldLabel() As Integer = CType(_sortedOrder.Clone, Integer())

        Try

            Dim LmSets As Integer = Ids.GetUpperBound(0)
            Dim i, j, k As Integer
            i = 0
            Dim HoldRowIndx(LmSets) As Integer
            Dim HoldColIndx(LmSets) As Integer
            'check for correct order, adjust if necessary
            Do While i <= LmSets
                For j = 1 To _visibleFieldCount
                    If _visibleFieldIndexes(j) = Ids(i) Then
                        For k = 1 To _visibleFieldCount
                            If _sortedOrder(k) = j Then
                                HoldRowIndx(i) = k
                                HoldColIndx(i) = j
                                Exit For
                            End If
                        Next k
                        i += 1
                        Exit For
                    End If
                Next j
                If j > _visibleFieldCount Then Exit Try
            Loop
            ' Only the slot numbers are sorted, and the field positions stay in Ids order. For
            ' example, with _sortedOrder(1..3) = 3,1,2 and Ids mapping to j=1 then j=3, the slots
            ' are {2,1} and the fields are {1,3}. Sorting the slots gives {1,2}, so the result is
            ' 1,3,2 and the two fields now appear in Ids order.
            Array.Sort(HoldRowIndx)
            For i = 0 To LmSets
                _sortedOrder(HoldRowIndx(i)) = HoldColIndx(i)
            Next i
        Catch ex As Exception
            _sortedOrder = HoldLabel
        End Try

    End Sub

    Private Sub SpreadEnter(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Recording _activeIndex here lets SheetCellChanged, EditMenuClick and EditMenuOpening act
        ' on the sheet that last took focus.
        CType(sender, FarPoint.Win.Spread.FpSpread).FocusRenderer = Reporting.DataTypes.ActiveFocusRenderer
        _activeIndex = Array.IndexOf(Me.Spreadsheet, sender)

    End Sub

    Private Sub SpreadLeave(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Only the renderer is switched on leave, so _activeIndex still points at this sheet after
        ' focus moves to another control.
        CType(sender, FarPoint.Win.Spread.FpSpread).FocusRenderer = Reporting.DataTypes.InactiveFocusRenderer

    End Sub

    Private Sub EditorNotified(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.EditorNotifyEventArgs)

        ' This enables the menu item that EditMenuClick maps to Undo. EditStarted disables it and
        ' the editing-mode undo disables it again.
        GetMenuItemL().Enabled = True

    End Sub

    Private Sub ColumnWidthChanged(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.ColumnWidthChangedEventArgs)

        Dim PresentSSIndx As Integer

        ' The handler does anything only when UseDpiScaling is True and _isRunning is False. Any
        ' other combination exits at once.
        If Not (Me.UseDpiScaling And Not Me._isRunning) Then Exit Sub

        PresentSSIndx = Array.IndexOf(Me.Spreadsheet, sender)
        ' Width changes that happen while a cell is being edited are not recorded.
        If Spreadsheet(PresentSSIndx).EditMode Then
            Exit Sub
        End If

        ' Layout.Weights is one-based, so entry i holds the width of zero-based column i - 1.
        For i As Integer = 1 To Spreadsheet(PresentSSIndx).Sheets(0).ColumnCount
            Layout.Weights(i) = Spreadsheet(PresentSSIndx).Sheets(0).Columns(i - 1).Width
        Next i

        ' After the widths are copied into Layout.Weights, the sheet is serialized again so the
        ' stored value follows the change.
        ControlDefs(PresentSSIndx).ParagraphValues(0) = BuildClipboardText(PresentSSIndx)

    End Sub


    Private Sub SheetCellChanged(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.SheetViewEventArgs)

        ' Uses the same UseDpiScaling and _isRunning guard as ColumnWidthChanged.
        If Not (Me.UseDpiScaling And Not Me._isRunning) Then Exit Sub

        Select Case ProcIdNum
            ' In c1_a and c4_a, rows 0 and 1 act as headers and data starts at row 2, while c3 has
            ' a single header row. WriteCells and CellContents take one-based coordinates, hence
            ' the +1. For example, a c1_a change at row 3, column 2 writes from (4, 3). Because
            ' the row is at least 2 and the column at least 1, it then refills empty cells and
            ' headers if cell (4, 3) has contents.
            Case Enums.ReportKind.c1_a
                'Processing for mean table
                If e.Row <= 1 Then
                    Call FillColumnHeaders(CType(sender, FarPoint.Win.Spread.SheetView))
                End If

                If e.Column = 0 Then
                    Call FillEmptyCells(CType(sender, FarPoint.Win.Spread.SheetView))
                End If

                Call WriteCells(e.Row + 1, e.RowCount, e.Column + 1, e.ColumnCount, CType(sender, FarPoint.Win.Spread.SheetView))

                If e.Row >= 2 And e.Column >= 1 Then
                    If Reporting.CellWriter.CellContents(CType(sender, FarPoint.Win.Spread.SheetView), e.Row + 1, e.Column + 1) <> Nothing Then
                        Call FillEmptyCells(CType(sender, FarPoint.Win.Spread.SheetView))
                        Call FillColumnHeaders(CType(sender, FarPoint.Win.Spread.SheetView))
                    End If
                End If

            Case Enums.ReportKind.c3
                'Processing for mean table
                If e.Row = 0 Then
                    Call FillColumnHeaders(CType(sender, FarPoint.Win.Spread.SheetView))
                End If

                If e.Column = 0 Then
                    Call FillEmptyCells(CType(sender, FarPoint.Win.Spread.SheetView))
                End If

                Call WriteCells(e.Row + 1, e.RowCount, e.Column + 1, e.ColumnCount, CType(sender, FarPoint.Win.Spread.SheetView))

                If e.Row >= 1 And e.Column >= 1 Then
                    If Reporting.CellWriter.CellContents(CType(sender, FarPoint.Win.Spread.SheetView), e.Row + 1, e.Column + 1) <> Nothing Then
                        Call FillEmptyCells(CType(sender, FarPoint.Win.Spread.SheetView))
                        Call FillColumnHeaders(CType(sender, FarPoint.Win.Spread.SheetView))
                    End If
                End If

            Case Enums.ReportKind.c4_a
                'Processing for mean table
                If e.Row <= 1 Then
                    Call FillColumnHeaders(CType(sender, FarPoint.Win.Spread.SheetView))
                End If

                If e.Column = 0 Then
                    Call FillEmptyCells(CType(sender, FarPoint.Win.Spread.SheetView))
                End If

                Call WriteCells(e.Row + 1, e.RowCount, e.Column + 1, e.ColumnCount, CType(sender, FarPoint.Win.Spread.SheetView))

                If e.Row >= 2 And e.Column >= 1 Then
                    If Reporting.CellWriter.CellContents(CType(sender, FarPoint.Win.Spread.SheetView), e.Row + 1, e.Column + 1) <> Nothing Then
                        Call FillEmptyCells(CType(sender, FarPoint.Win.Spread.SheetView))
                        Call FillColumnHeaders(CType(sender, FarPoint.Win.Spread.SheetView))
                    End If
                End If

        End Select
        ' This update runs for every report kind that passes the guard. It writes to _activeIndex,
        ' not to the sender's own position, so it depends on SpreadEnter having run for this
        ' sheet.
        ControlDefs(_activeIndex).ParagraphValues(0) = BuildClipboardText(_activeIndex)

    End Sub



    ''' <summary>
    ''' Revised to use a special class
    ''' </summary>
    Private Sub EditStarted(ByVal sender As Object, ByVal e As EventArgs)

        ' The in-cell editor gets the form's context menu, so EditMenuClick can route commands to
        ' it while editing.
        CType(sender, FarPoint.Win.Spread.FpSpread).EditingControl.ContextMenuStrip = GetContextMenuStrip()
        GetMenuItemL().Enabled = False
        ' The active cell's value at edit start is passed on, and ClearEditValue later passes 0 to
        ' the same call.
        Call Reporting.ColumnWidthCalculator.SetSheetRangeState(CType(sender, FarPoint.Win.Spread.FpSpread), CType(sender, FarPoint.Win.Spread.FpSpread).ActiveSheet.ActiveCell.Value)

    End Sub

    Private Sub ClearEditValue(ByVal sender As Object, ByVal e As EventArgs)

        Call Reporting.ColumnWidthCalculator.SetSheetRangeState(CType(sender, FarPoint.Win.Spread.FpSpread), 0)
    End Sub


    ''' <summary>
    ''' Menu items are matched by Name against the form's item getters. While editing, only cut,
    ''' copy, paste and undo go to the GeneralEditor. Otherwise cut, paste and the item from
    ''' GetMenuItemQ run as undo actions through the sheet's UndoManager so they can be undone,
    ''' while copy runs directly.
    ''' </summary>
    Private Sub EditMenuClick(ByVal sender As Object, ByVal e As EventArgs)

        If Spreadsheet(_activeIndex).EditMode Then
            Dim EdCntl As GeneralEditor = CType(Spreadsheet(_activeIndex).EditingControl, GeneralEditor)
            With EdCntl
                Select Case CType(sender, ToolStripMenuItem).Name
                    Case GetMenuItemN().Name
                        .Cut()
                    Case GetMenuItemO().Name
                        .Copy()
                    Case GetMenuItemP().Name
                        .Paste()
                    Case GetMenuItemL().Name
                        .Undo()
                        GetMenuItemL().Enabled = False
                End Select
            End With
        Else 'Not editing, can use default clipboard commands.

            Select Case CType(sender, ToolStripMenuItem).Name
                Case GetMenuItemN().Name
                    Dim cp As New ClipboardCutUndoAction
                    Dim success As Boolean = Spreadsheet(_activeIndex).UndoManager.PerformUndoAction(cp)
                Case GetMenuItemO().Name
                    Spreadsheet(_activeIndex).Sheets(0).ClipboardCopy()
                Case GetMenuItemP().Name
                    Dim cp As New ClipboardPasteUndoAction
                    Dim success As Boolean = Spreadsheet(_activeIndex).UndoManager.PerformUndoAction(cp)
                Case GetMenuItemQ().Name
                    Dim cp As New Reporting.FocusUndoAction
                    Dim success As Boolean = Spreadsheet(_activeIndex).UndoManager.PerformUndoAction(cp)
                Case GetMenuItemL().Name
                    Dim success As Boolean = Spreadsheet(_activeIndex).UndoManager.Undo()

                Case GetMenuItemM().Name
                    Dim success As Boolean = Spreadsheet(_activeIndex).UndoManager.Redo()

                Case GetMenuItemR().Name
                    ResetSheet(_activeIndex)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' While editing, the redo-side items and separator are hidden and the undo item gets a
    ''' different caption. Outside editing, the undo and redo items are enabled from the
    ''' UndoManager's CanUndo and CanRedo.
    ''' </summary>
    Private Sub EditMenuOpening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        If Spreadsheet(_activeIndex).EditMode Then
            GetMenuItemM().Visible = False
            GetMenuItemL().Text = Reporting.StringTable.GetString(124085)
            GetMenuItemQ().Visible = False
            GetSeparatorE().Visible = False
        Else
            GetMenuItemQ().Visible = True
            GetMenuItemM().Visible = True
            GetSeparatorE().Visible = True
            GetMenuItemL().Text = Reporting.StringTable.GetString(121549)
            If Spreadsheet(_activeIndex).UndoManager.CanUndo Then
                GetMenuItemL().Enabled = True
            Else
                GetMenuItemL().Enabled = False
            End If
            If Spreadsheet(_activeIndex).UndoManager.CanRedo Then
                GetMenuItemM().Enabled = True
            Else
                GetMenuItemM().Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Index is the clicked button's position, and it selects both the spreadsheet and the
    ''' ControlDefs entry. Row and column counts are reduced by the header rows (two for c1_a and
    ''' c4_a, one for c3) and by one header column. For example, a c1_a sheet with 10 rows and 5
    ''' columns gives row 8 and col 4. For other report kinds every value stays 0.
    ''' </summary>
    Private Sub ApplyButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim endframe, incrframe As Integer

        'Find which button was clicked
        Dim Index As Integer = Array.IndexOf(Me.Button1, sender)
        Dim row, col As Integer

        'ESTABLISH FORMULA, ROW & COL TO STOP AT
        Select Case ProcIdNum
            Case Enums.ReportKind.c1_a
                row = Spreadsheet(Index).Sheets(0).RowCount - 2
                col = Spreadsheet(Index).Sheets(0).ColumnCount - 1
                incrframe = 2
                endframe = 1
            Case Enums.ReportKind.c3
                row = Spreadsheet(Index).Sheets(0).RowCount - 1
                col = Spreadsheet(Index).Sheets(0).ColumnCount - 1
                incrframe = 1
                endframe = 1
            Case Enums.ReportKind.c4_a
                row = Spreadsheet(Index).Sheets(0).RowCount - 2
                col = Spreadsheet(Index).Sheets(0).ColumnCount - 1
                incrframe = 2
                endframe = 1
        End Select
        ' The layout string is stored first, and LoadSheetData then rebuilds the sheet from that
        ' stored value.
        ControlDefs(Index).ParagraphValues(0) = Reporting.ButtonMetrics.BuildTableLayout(CType(ProcIdNum, Enums.ReportKind), row, col)

        Call LoadSheetData(Index, CStr(ControlDefs(Index).ParagraphValues(0)), True)

        'SET TO A CELL
        Dim temp As Boolean = Spreadsheet(Index).Focus()
        ' SetActiveCell takes the row first, so the cursor lands on the first data cell after the
        ' headers: row 2, column 1 for c1_a and c4_a, or row 1, column 1 for c3.
        Spreadsheet(Index).Sheets(0).SetActiveCell(incrframe, endframe)

    End Sub

End Class
End Namespace
