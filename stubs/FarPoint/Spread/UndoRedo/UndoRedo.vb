' Stand-in for an outside library that cannot be had (FarPoint Spread): own code written from this
' program's calls only. Undo and redo of changes to a grid's sheets.
Imports FarPoint.Win.Spread.Model

Namespace FarPoint.Win.Spread.UndoRedo

    ''' <summary>
    ''' A change that can be taken back. PerformUndoAction makes the change (again, on redo), Undo
    ''' takes it back; the sender of both is the grid whose undo manager runs the action.
    ''' </summary>
    Public MustInherit Class UndoAction
        Public MustOverride Function PerformUndoAction(ByVal sender As Object) As Boolean
        Protected MustOverride Function SaveUndoState() As Boolean
        Public MustOverride Function Undo(ByVal sender As Object) As Boolean
    End Class

    Public Class UndoManager
        Private ReadOnly _owner As FpSpread
        Private ReadOnly _undoList As New List(Of UndoAction)
        Private ReadOnly _redoList As New List(Of UndoAction)

        Friend Sub New(ByVal owner As FpSpread)
            _owner = owner
        End Sub

        ''' <summary>The actions done so far; Undo takes back the last one.</summary>
        Public ReadOnly Property UndoList As List(Of UndoAction)
            Get
                Return _undoList
            End Get
        End Property

        Public ReadOnly Property CanUndo As Boolean
            Get
                Return _undoList.Count > 0
            End Get
        End Property

        Public ReadOnly Property CanRedo As Boolean
            Get
                Return _redoList.Count > 0
            End Get
        End Property

        ''' <summary>Runs the action and, when it succeeds, puts it on the undo list.</summary>
        Public Function PerformUndoAction(ByVal action As UndoAction) As Boolean
            If Not action.PerformUndoAction(_owner) Then Return False
            Record(action)
            Return True
        End Function

        ''' <summary>Puts an action that is already done on the undo list.</summary>
        Friend Sub Record(ByVal action As UndoAction)
            _undoList.Add(action)
            _redoList.Clear()
        End Sub

        Public Function Undo() As Boolean
            If _undoList.Count = 0 Then Return False
            Dim action As UndoAction = _undoList(_undoList.Count - 1)
            _undoList.RemoveAt(_undoList.Count - 1)
            If Not action.Undo(_owner) Then Return False
            _redoList.Add(action)
            Return True
        End Function

        Public Function Redo() As Boolean
            If _redoList.Count = 0 Then Return False
            Dim action As UndoAction = _redoList(_redoList.Count - 1)
            _redoList.RemoveAt(_redoList.Count - 1)
            If Not action.PerformUndoAction(_owner) Then Return False
            _undoList.Add(action)
            Return True
        End Function
    End Class

    ''' <summary>The values of a block of cells, kept so that they can be put back.</summary>
    Friend NotInheritable Class CellBlock
        Private ReadOnly _sheet As SheetView
        Private ReadOnly _row As Integer
        Private ReadOnly _column As Integer
        Friend ReadOnly Values(,) As Object

        Friend Sub New(ByVal sheet As SheetView, ByVal row As Integer, ByVal column As Integer, ByVal rowCount As Integer, ByVal columnCount As Integer)
            _sheet = sheet
            _row = row
            _column = column
            ReDim Values(rowCount - 1, columnCount - 1)
            For r As Integer = 0 To rowCount - 1
                For c As Integer = 0 To columnCount - 1
                    Values(r, c) = sheet.GetValue(row + r, column + c)
                Next
            Next
        End Sub

        Friend Sub New(ByVal sheet As SheetView, ByVal block As CellRange)
            Me.New(sheet, block.Row, block.Column, block.RowCount, block.ColumnCount)
        End Sub

        Friend Sub Restore()
            For r As Integer = 0 To Values.GetLength(0) - 1
                For c As Integer = 0 To Values.GetLength(1) - 1
                    _sheet.SetValue(_row + r, _column + c, Values(r, c))
                Next
            Next
        End Sub
    End Class

    ''' <summary>A value typed into a cell.</summary>
    Friend NotInheritable Class CellEditUndoAction
        Inherits UndoAction
        Private ReadOnly _before As CellBlock
        Private ReadOnly _after As CellBlock

        Friend Sub New(ByVal before As CellBlock, ByVal after As CellBlock)
            _before = before
            _after = after
        End Sub

        Public Overrides Function PerformUndoAction(ByVal sender As Object) As Boolean
            _after.Restore()
            Return True
        End Function

        Protected Overrides Function SaveUndoState() As Boolean
            Return True
        End Function

        Public Overrides Function Undo(ByVal sender As Object) As Boolean
            _before.Restore()
            Return True
        End Function
    End Class

    ''' <summary>Copies the selected block of the grid's active sheet to the clipboard and empties its unlocked cells.</summary>
    Public NotInheritable Class ClipboardCutUndoAction
        Inherits UndoAction
        Private _sheet As SheetView
        Private _block As CellRange
        Private _before As CellBlock

        Public Overrides Function PerformUndoAction(ByVal sender As Object) As Boolean
            If _sheet Is Nothing Then
                Dim spread As FpSpread = TryCast(sender, FpSpread)
                If spread Is Nothing OrElse spread.ActiveSheet Is Nothing Then Return False
                _sheet = spread.ActiveSheet
                _block = _sheet.SelectedBlock()
            End If
            If Not SaveUndoState() Then Return False
            _sheet.CopyToClipboard(_block)
            For r As Integer = _block.Row To _block.Row + _block.RowCount - 1
                For c As Integer = _block.Column To _block.Column + _block.ColumnCount - 1
                    If Not _sheet.IsLocked(r, c) Then _sheet.SetValue(r, c, Nothing)
                Next
            Next
            Return True
        End Function

        Protected Overrides Function SaveUndoState() As Boolean
            If _before Is Nothing Then _before = New CellBlock(_sheet, _block)
            Return True
        End Function

        Public Overrides Function Undo(ByVal sender As Object) As Boolean
            _before.Restore()
            Return True
        End Function
    End Class

    ''' <summary>Writes the clipboard's tab-separated text into the grid's active sheet from its active cell on.</summary>
    Public NotInheritable Class ClipboardPasteUndoAction
        Inherits UndoAction
        Private _sheet As SheetView
        Private _block As CellRange
        Private _texts()() As String
        Private _before As CellBlock

        Public Overrides Function PerformUndoAction(ByVal sender As Object) As Boolean
            If _sheet Is Nothing Then
                Dim spread As FpSpread = TryCast(sender, FpSpread)
                If spread Is Nothing OrElse spread.ActiveSheet Is Nothing OrElse Not Clipboard.ContainsText() Then Return False
                Dim lines() As String = Clipboard.GetText().Replace(vbCrLf, vbLf).TrimEnd(CChar(vbLf)).Split(CChar(vbLf))
                Dim width As Integer
                ReDim _texts(lines.Length - 1)
                For i As Integer = 0 To lines.Length - 1
                    _texts(i) = lines(i).Split(CChar(vbTab))
                    width = Math.Max(width, _texts(i).Length)
                Next
                _sheet = spread.ActiveSheet
                Dim row As Integer = _sheet.ActiveRowIndex
                Dim column As Integer = _sheet.ActiveColumnIndex
                _block = New CellRange(row, column, Math.Max(0, Math.Min(lines.Length, _sheet.RowCount - row)), Math.Max(0, Math.Min(width, _sheet.ColumnCount - column)))
            End If
            If Not SaveUndoState() Then Return False
            For r As Integer = 0 To _block.RowCount - 1
                For c As Integer = 0 To Math.Min(_block.ColumnCount, _texts(r).Length) - 1
                    If Not _sheet.IsLocked(_block.Row + r, _block.Column + c) Then _sheet.SetText(_block.Row + r, _block.Column + c, _texts(r)(c))
                Next
            Next
            Return True
        End Function

        Protected Overrides Function SaveUndoState() As Boolean
            If _before Is Nothing Then _before = New CellBlock(_sheet, _block)
            Return True
        End Function

        Public Overrides Function Undo(ByVal sender As Object) As Boolean
            _before.Restore()
            Return True
        End Function
    End Class

End Namespace
