' Stand-in for an outside library that cannot be had (FarPoint Spread): own code written from this
' program's calls only. A sheet: its cell values (sparse, any size), headers, selection and active cell.
Imports System.ComponentModel
Imports System.Globalization
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model

Namespace FarPoint.Win.Spread

    Public Class SheetView
        Implements ISupportInitialize

        Friend Store As CellStore
        Private _columnHeader As SheetHeader
        Private _rowHeader As SheetHeader
        Private _columnFooter As SheetHeader
        Private _models As SheetModels
        Private _rowCount As Integer
        Private _columnCount As Integer
        Private _frozenRowCount As Integer
        Private _frozenColumnCount As Integer
        Private _activeRow As Integer
        Private _activeColumn As Integer
        Private _columnHeaderAutoText As HeaderAutoText
        Private _rowHeaderAutoText As HeaderAutoText
        Private _referenceStyle As ReferenceStyle
        Private _grayAreaBackColor As Color

        ''' <summary>A cell value changed; Row and Column are 0-based, the counts give the block.</summary>
        Public Event CellChanged As EventHandler(Of SheetViewEventArgs)

        ''' <summary>For the grid showing this sheet.</summary>
        Friend Event Changed(ByVal kind As ChangeKind, ByVal index As Integer)

        Public Sub New()
            Reset()
        End Sub

        ''' <summary>The grid that shows the sheet (the one whose Sheets hold it).</summary>
        Friend Spread As FpSpread

        ''' <summary>The undo list of the grid that shows the sheet.</summary>
        Public ReadOnly Property UndoManager As UndoRedo.UndoManager
            Get
                Return Spread.UndoManager
            End Get
        End Property

        ''' <summary>Empties the sheet and puts every setting back to its default.</summary>
        Public Sub Reset()
            Store = New CellStore(Me)
            _columnHeader = New SheetHeader(Me)
            _rowHeader = New SheetHeader(Me)
            _columnFooter = New SheetHeader(Me)
            _models = New SheetModels(Me)
            _rowCount = 100
            _columnCount = 26
            _frozenRowCount = 0
            _frozenColumnCount = 0
            _activeRow = 0
            _activeColumn = 0
            _columnHeaderAutoText = HeaderAutoText.Automatic
            _rowHeaderAutoText = HeaderAutoText.Automatic
            _grayAreaBackColor = Color.Empty
            RaiseEvent Changed(ChangeKind.All, -1)
        End Sub

        Public Property SheetName As String
        Public Property Tag As Object
        ''' <summary>Kept; the stand-in has no formulas.</summary>
        Public Property AutoCalculation As Boolean
        ''' <summary>Kept; the stand-in has no cell notes.</summary>
        Public Property AutoUpdateNotes As Boolean
        ''' <summary>Kept; the grid always allows several selected blocks.</summary>
        Public Property SelectionPolicy As SelectionPolicy
        Public Property SelectionUnit As SelectionUnit

        Public Property RowCount As Integer
            Get
                Return _rowCount
            End Get
            Set(ByVal value As Integer)
                _rowCount = Math.Max(0, value)
                RaiseEvent Changed(ChangeKind.Counts, -1)
            End Set
        End Property

        Public Property ColumnCount As Integer
            Get
                Return _columnCount
            End Get
            Set(ByVal value As Integer)
                _columnCount = Math.Max(0, value)
                RaiseEvent Changed(ChangeKind.Counts, -1)
            End Set
        End Property

        Public Property FrozenRowCount As Integer
            Get
                Return _frozenRowCount
            End Get
            Set(ByVal value As Integer)
                _frozenRowCount = value
                RaiseEvent Changed(ChangeKind.All, -1)
            End Set
        End Property

        Public Property FrozenColumnCount As Integer
            Get
                Return _frozenColumnCount
            End Get
            Set(ByVal value As Integer)
                _frozenColumnCount = value
                RaiseEvent Changed(ChangeKind.Counts, -1)
            End Set
        End Property

        Public Property ColumnHeaderAutoText As HeaderAutoText
            Get
                Return _columnHeaderAutoText
            End Get
            Set(ByVal value As HeaderAutoText)
                _columnHeaderAutoText = value
                RaiseEvent Changed(ChangeKind.Counts, -1)
            End Set
        End Property

        Public Property RowHeaderAutoText As HeaderAutoText
            Get
                Return _rowHeaderAutoText
            End Get
            Set(ByVal value As HeaderAutoText)
                _rowHeaderAutoText = value
                RaiseEvent Changed(ChangeKind.Content, -1)
            End Set
        End Property

        ''' <summary>A1 labels columns with letters, R1C1 with numbers.</summary>
        Public Property ReferenceStyle As ReferenceStyle
            Get
                Return _referenceStyle
            End Get
            Set(ByVal value As ReferenceStyle)
                _referenceStyle = value
                RaiseEvent Changed(ChangeKind.Counts, -1)
            End Set
        End Property

        ''' <summary>Colour of the area past the last row and column.</summary>
        Public Property GrayAreaBackColor As Color
            Get
                Return _grayAreaBackColor
            End Get
            Set(ByVal value As Color)
                _grayAreaBackColor = value
                RaiseEvent Changed(ChangeKind.Counts, -1)
            End Set
        End Property

        Public ReadOnly Property Cells As CellCollection
            Get
                Return New CellCollection(Store)
            End Get
        End Property

        Public ReadOnly Property Rows As SheetBandCollection(Of Row)
            Get
                Return Store.RowCollection()
            End Get
        End Property

        Public ReadOnly Property Columns As SheetBandCollection(Of Column)
            Get
                Return Store.ColumnCollection()
            End Get
        End Property

        Public ReadOnly Property DefaultStyle As StyleInfo
            Get
                Return Store.DefaultStyle
            End Get
        End Property

        Public ReadOnly Property ColumnHeader As SheetHeader
            Get
                Return _columnHeader
            End Get
        End Property

        Public ReadOnly Property RowHeader As SheetHeader
            Get
                Return _rowHeader
            End Get
        End Property

        Public ReadOnly Property ColumnFooter As SheetHeader
            Get
                Return _columnFooter
            End Get
        End Property

        Public ReadOnly Property Models As SheetModels
            Get
                Return _models
            End Get
        End Property

        '---------------------------------------------------------------- values

        Public Function GetValue(ByVal row As Integer, ByVal column As Integer) As Object
            Return Store.GetValue(row, column)
        End Function

        Public Sub SetValue(ByVal row As Integer, ByVal column As Integer, ByVal value As Object)
            If Store.SetValue(row, column, value) Then OnStoreCellChanged(Store, row, column, True)
        End Sub

        ''' <summary>The value as text ("" for an empty cell).</summary>
        Public Function GetText(ByVal row As Integer, ByVal column As Integer) As String
            Dim value As Object = Store.GetValue(row, column)
            Return If(value Is Nothing, "", CStr(value))
        End Function

        ''' <summary>Stores text as if typed: read by the cell's type (number, text, check, item).</summary>
        Public Sub SetText(ByVal row As Integer, ByVal column As Integer, ByVal text As String)
            SetValue(row, column, ParseText(row, column, text))
        End Sub

        Friend Function ParseText(ByVal row As Integer, ByVal column As Integer, ByVal text As String) As Object
            Dim kind As ICellType = CellTypeAt(row, column)
            Dim number As Double
            If text Is Nothing OrElse text = "" Then Return Nothing
            If TypeOf kind Is CheckBoxCellType Then
                Return text = Boolean.TrueString OrElse text = DirectCast(kind, CheckBoxCellType).TextTrue
            ElseIf TypeOf kind Is ComboBoxCellType Then
                Dim combo As ComboBoxCellType = DirectCast(kind, ComboBoxCellType)
                If combo.EditorValue = EditorValue.Index Then Return Array.IndexOf(If(combo.Items, New String() {}), text)
                Return text
            ElseIf TypeOf kind Is TextCellType Then
                Return text
            ElseIf Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, number) Then
                Return number
            End If
            Return text
        End Function

        ''' <summary>The text the grid shows: check cells show their true or false text, item cells the item.</summary>
        Friend Function DisplayText(ByVal row As Integer, ByVal column As Integer) As String
            Dim value As Object = Store.GetValue(row, column)
            Dim kind As ICellType = CellTypeAt(row, column)
            If value Is Nothing Then Return ""
            If TypeOf kind Is CheckBoxCellType AndAlso TypeOf value Is Boolean Then
                Dim check As CheckBoxCellType = DirectCast(kind, CheckBoxCellType)
                Return If(CBool(value), If(check.TextTrue, Boolean.TrueString), If(check.TextFalse, Boolean.FalseString))
            End If
            If TypeOf kind Is ComboBoxCellType AndAlso DirectCast(kind, ComboBoxCellType).EditorValue = EditorValue.Index AndAlso IsNumeric(value) Then
                Dim items() As String = DirectCast(kind, ComboBoxCellType).Items
                Dim index As Integer = CInt(value)
                If items IsNot Nothing AndAlso index >= 0 AndAlso index < items.Length Then Return items(index)
            End If
            Return CStr(value)
        End Function

        Friend Function CellTypeAt(ByVal row As Integer, ByVal column As Integer) As ICellType
            Dim kind As ICellType = Store.Resolve(row, column, Function(d) d.CellType, Function(v) v IsNot Nothing)
            Return If(kind, Store.DefaultStyle.CellType)
        End Function

        Friend Function IsLocked(ByVal row As Integer, ByVal column As Integer) As Boolean
            Return Store.Resolve(row, column, Function(d) d.Locked, Function(v) v.HasValue).GetValueOrDefault()
        End Function

        ''' <summary>Empties a block; dataOnly keeps the cells' own settings. Row or column -1 means all.</summary>
        Public Sub ClearRange(ByVal row As Integer, ByVal column As Integer, ByVal rowCount As Integer, ByVal columnCount As Integer, ByVal dataOnly As Boolean)
            Dim block As New CellRange(row, column, rowCount, columnCount)
            Dim cleared As Boolean
            For Each key As Long In New List(Of Long)(Store.Cells.Keys)
                If block.Contains(CellStore.RowOf(key), CellStore.ColumnOf(key)) Then
                    cleared = cleared OrElse Store.Cells(key).Value IsNot Nothing
                    If dataOnly Then Store.Cells(key).Value = Nothing Else Store.Cells.Remove(key)
                End If
            Next
            If cleared Then RaiseEvent CellChanged(Me, New SheetViewEventArgs(row, column, rowCount, columnCount))
            RaiseEvent Changed(ChangeKind.Content, -1)
        End Sub

        ''' <summary>One past the last row that holds a value (0 for an empty sheet).</summary>
        Public ReadOnly Property NonEmptyRowCount As Integer
            Get
                Return LastFilled(True) + 1
            End Get
        End Property

        ''' <summary>One past the last column that holds a value (0 for an empty sheet).</summary>
        Public ReadOnly Property NonEmptyColumnCount As Integer
            Get
                Return LastFilled(False) + 1
            End Get
        End Property

        Private Function LastFilled(ByVal rows As Boolean) As Integer
            Dim last As Integer = -1
            For Each pair As KeyValuePair(Of Long, CellData) In Store.Cells
                If Not CellStore.IsEmpty(pair.Value.Value) Then
                    last = Math.Max(last, If(rows, CellStore.RowOf(pair.Key), CellStore.ColumnOf(pair.Key)))
                End If
            Next
            Return last
        End Function

        ''' <summary>Joins a block of cells into one; the span is kept on its first cell.</summary>
        Public Sub AddSpanCell(ByVal row As Integer, ByVal column As Integer, ByVal rowCount As Integer, ByVal columnCount As Integer)
            ' Only columnCount reaches the span and rowCount is ignored, so the joined block never
            ' covers more than one row in this stub. In FarPoint Spread, AddSpanCell joins the
            ' given number of rows as well as columns.
            Cells(row, column).ColumnSpan = columnCount
        End Sub

        '---------------------------------------------------------------- headers

        ''' <summary>Text of a column header cell (header row, column).</summary>
        Public Sub SetColumnLabel(ByVal row As Integer, ByVal column As Integer, ByVal label As String)
            _columnHeader.Cells(row, column).Value = label
        End Sub

        ''' <summary>Text of a row header cell (row, header column).</summary>
        Public Sub SetRowLabel(ByVal row As Integer, ByVal column As Integer, ByVal label As String)
            _rowHeader.Cells(row, column).Value = label
        End Sub

        Friend Function ColumnLabelText(ByVal column As Integer) As String
            Dim label As Object = _columnHeader.Store.GetValue(0, column)
            If Not CellStore.IsEmpty(label) Then Return CStr(label)
            If _columnHeaderAutoText = HeaderAutoText.Blank Then Return ""
            If _referenceStyle = ReferenceStyle.R1C1 Then Return CStr(column + 1)
            Dim letters As String = ""
            Dim n As Integer = column + 1
            Do While n > 0
                letters = ChrW(AscW("A"c) + (n - 1) Mod 26) & letters
                n = (n - 1) \ 26
            Loop
            Return letters
        End Function

        Friend Function RowLabelText(ByVal row As Integer) As String
            Dim label As Object = _rowHeader.Store.GetValue(row, 0)
            If Not CellStore.IsEmpty(label) Then Return CStr(label)
            Return If(_rowHeaderAutoText = HeaderAutoText.Blank, "", CStr(row + 1))
        End Function

        '---------------------------------------------------------------- active cell and selection

        Public Sub SetActiveCell(ByVal row As Integer, ByVal column As Integer)
            _activeRow = row
            _activeColumn = column
            RaiseEvent Changed(ChangeKind.ActiveCell, -1)
        End Sub

        ''' <summary>Moves the active cell as the user does, without telling the grid back.</summary>
        Friend Sub TrackActiveCell(ByVal row As Integer, ByVal column As Integer)
            _activeRow = row
            _activeColumn = column
        End Sub

        Public ReadOnly Property ActiveRowIndex As Integer
            Get
                Return _activeRow
            End Get
        End Property

        Public Property ActiveColumnIndex As Integer
            Get
                Return _activeColumn
            End Get
            Set(ByVal value As Integer)
                SetActiveCell(_activeRow, value)
            End Set
        End Property

        Public ReadOnly Property ActiveCell As Cell
            Get
                Return New Cell(Store, _activeRow, _activeColumn)
            End Get
        End Property

        Public ReadOnly Property SelectionCount As Integer
            Get
                Return _models.Selection.Count
            End Get
        End Property

        Public Sub ClearSelection()
            _models.Selection.ClearSelection()
        End Sub

        ''' <summary>Puts the first selected block (or the active cell) on the clipboard as tab-separated text.</summary>
        Public Sub ClipboardCopy()
            CopyToClipboard(SelectedBlock())
        End Sub

        Friend Sub CopyToClipboard(ByVal block As CellRange)
            Dim lines As New List(Of String)
            For r As Integer = block.Row To block.Row + block.RowCount - 1
                Dim texts As New List(Of String)
                For c As Integer = block.Column To block.Column + block.ColumnCount - 1
                    texts.Add(DisplayText(r, c))
                Next
                lines.Add(String.Join(vbTab, texts))
            Next
            Dim text As String = String.Join(vbCrLf, lines)
            If text <> "" Then Clipboard.SetText(text)
        End Sub

        ''' <summary>The first selected block cut to the sheet's size, or the active cell when none is selected.</summary>
        Friend Function SelectedBlock() As CellRange
            If _models.Selection.Count = 0 Then Return New CellRange(_activeRow, _activeColumn, 1, 1)
            Dim block As CellRange = _models.Selection(0)
            Dim row As Integer = Math.Max(block.Row, 0)
            Dim column As Integer = Math.Max(block.Column, 0)
            Dim rows As Integer = If(block.Row < 0, _rowCount, Math.Min(block.RowCount, _rowCount - row))
            Dim columns As Integer = If(block.Column < 0, _columnCount, Math.Min(block.ColumnCount, _columnCount - column))
            Return New CellRange(row, column, rows, columns)
        End Function

        '---------------------------------------------------------------- notifications

        Friend Sub OnStoreCellChanged(ByVal source As CellStore, ByVal row As Integer, ByVal column As Integer, ByVal valueChanged As Boolean)
            If source Is Store Then
                If valueChanged Then RaiseEvent CellChanged(Me, New SheetViewEventArgs(row, column, 1, 1))
                RaiseEvent Changed(ChangeKind.Content, -1)
            ElseIf source Is _columnHeader.Store Then
                RaiseEvent Changed(ChangeKind.Column, column)
            Else
                RaiseEvent Changed(ChangeKind.Content, -1)
            End If
        End Sub

        Friend Sub OnStoreChanged(ByVal source As CellStore, ByVal kind As ChangeKind, ByVal index As Integer)
            If source Is Store Then
                RaiseEvent Changed(kind, index)
            ElseIf source Is _rowHeader.Store AndAlso kind = ChangeKind.Row Then
                RaiseEvent Changed(ChangeKind.Content, -1)
            Else
                RaiseEvent Changed(ChangeKind.Counts, -1)
            End If
        End Sub

        Friend Sub OnSelectionChanged()
            RaiseEvent Changed(ChangeKind.Content, -1)
        End Sub

        ''' <summary>Nothing to defer: every setting takes effect at once.</summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout()
        End Sub
    End Class

End Namespace
