' Stand-in for an outside library that cannot be had (FarPoint Spread): own code written from this
' program's calls only. Cells, rows and columns of a sheet or header, and their collections.
Imports FarPoint.Win.Spread.CellType

Namespace FarPoint.Win.Spread

    ''' <summary>
    ''' One cell of a sheet or header, or a block of them (row to row2, column to column2); reads and
    ''' writes go straight to the store, a block's reads to its first cell and its writes to each cell.
    ''' </summary>
    Public NotInheritable Class Cell
        Private ReadOnly _store As CellStore
        Private ReadOnly _row As Integer
        Private ReadOnly _column As Integer
        Private ReadOnly _row2 As Integer
        Private ReadOnly _column2 As Integer

        Friend Sub New(ByVal store As CellStore, ByVal row As Integer, ByVal column As Integer)
            Me.New(store, row, column, row, column)
        End Sub

        Friend Sub New(ByVal store As CellStore, ByVal row As Integer, ByVal column As Integer, ByVal row2 As Integer, ByVal column2 As Integer)
            _store = store
            _row = row
            _column = column
            _row2 = row2
            _column2 = column2
        End Sub

        Private Function Read(Of T)(ByVal pick As Func(Of CellData, T)) As T
            Dim data As CellData = _store.FindCell(_row, _column)
            Return If(data Is Nothing, Nothing, pick(data))
        End Function

        Private Sub Write(ByVal change As Action(Of CellData))
            For r As Integer = _row To _row2
                For c As Integer = _column To _column2
                    change(_store.GetCell(r, c))
                    _store.NotifyCell(r, c, False)
                Next
            Next
        End Sub

        Public Property Value As Object
            Get
                Return _store.GetValue(_row, _column)
            End Get
            Set(ByVal value As Object)
                ' Value writes only the block's first cell, unlike the other setters here, which
                ' write each cell of the block; in Spread, setting Value on a block of cells sets
                ' every cell in it.
                If _store.SetValue(_row, _column, value) Then _store.NotifyCell(_row, _column, True)
            End Set
        End Property

        Public ReadOnly Property Row As Row
            Get
                Return New Row(_store, _row, _row)
            End Get
        End Property

        Public ReadOnly Property Column As Column
            Get
                Return New Column(_store, _column, _column)
            End Get
        End Property

        Public Property Locked As Boolean
            Get
                Return Read(Function(d) d.Locked.GetValueOrDefault())
            End Get
            Set(ByVal value As Boolean)
                Write(Sub(d) d.Locked = value)
            End Set
        End Property

        Public Property Font As Font
            Get
                Return Read(Function(d) d.Font)
            End Get
            Set(ByVal value As Font)
                Write(Sub(d) d.Font = value)
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return Read(Function(d) d.BackColor)
            End Get
            Set(ByVal value As Color)
                Write(Sub(d) d.BackColor = value)
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return Read(Function(d) d.ForeColor)
            End Get
            Set(ByVal value As Color)
                Write(Sub(d) d.ForeColor = value)
            End Set
        End Property

        Public Property HorizontalAlignment As CellHorizontalAlignment
            Get
                Return Read(Function(d) d.HorizontalAlignment.GetValueOrDefault())
            End Get
            Set(ByVal value As CellHorizontalAlignment)
                Write(Sub(d) d.HorizontalAlignment = value)
            End Set
        End Property

        ''' <summary>How many columns the cell spans; kept, though the grid draws each cell alone.</summary>
        Public Property ColumnSpan As Integer
            Get
                Return If(_store.FindCell(_row, _column) Is Nothing, 1, Read(Function(d) d.ColumnSpan))
            End Get
            Set(ByVal value As Integer)
                Write(Sub(d) d.ColumnSpan = value)
            End Set
        End Property

        ''' <summary>How a header cell is drawn; Nothing leaves it to the header's default style.</summary>
        Public Property Renderer As HeaderRenderer
            Get
                Return Read(Function(d) d.Renderer)
            End Get
            Set(ByVal value As HeaderRenderer)
                Write(Sub(d) d.Renderer = value)
            End Set
        End Property
    End Class

    ''' <summary>A row or column, or a block of them (first to last), or the default one (index -1).</summary>
    Public MustInherit Class SheetBand
        Friend ReadOnly Store As CellStore
        Private ReadOnly _rows As Boolean
        Private ReadOnly _first As Integer
        Private ReadOnly _last As Integer

        Friend Sub New(ByVal store As CellStore, ByVal rows As Boolean, ByVal first As Integer, ByVal last As Integer)
            Me.Store = store
            _rows = rows
            _first = first
            _last = last
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return _first
            End Get
        End Property

        Friend Function Read(Of T)(ByVal pick As Func(Of BandData, T)) As T
            Dim data As BandData = Store.FindBand(_rows, _first)
            Return If(data Is Nothing, Nothing, pick(data))
        End Function

        Friend Sub Write(ByVal change As Action(Of BandData))
            If _first < 0 Then
                change(Store.FindBand(_rows, -1))
            Else
                For i As Integer = _first To _last
                    change(Store.GetBand(_rows, i))
                Next
            End If
            Changed()
        End Sub

        ''' <summary>Changes only the bands of the block that hold settings.</summary>
        Friend Sub Reset(ByVal change As Action(Of BandData))
            For Each pair As KeyValuePair(Of Integer, BandData) In Store.Bands(_rows)
                If pair.Key >= _first AndAlso pair.Key <= _last Then change(pair.Value)
            Next
            Changed()
        End Sub

        Private Sub Changed()
            If _first >= 0 AndAlso _first = _last Then
                Store.Notify(If(_rows, ChangeKind.Row, ChangeKind.Column), _first)
            Else
                Store.Notify(ChangeKind.All, -1)
            End If
        End Sub

        Friend Property Size As Single
            Get
                Return Store.BandSize(_rows, _first)
            End Get
            Set(ByVal value As Single)
                Write(Sub(d) d.Size = value)
            End Set
        End Property

        Public Property Tag As Object
            Get
                Return Read(Function(d) d.Tag)
            End Get
            Set(ByVal value As Object)
                Write(Sub(d) d.Tag = value)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Store.BandVisible(_rows, _first)
            End Get
            Set(ByVal value As Boolean)
                Write(Sub(d) d.Visible = value)
            End Set
        End Property

        Public Property Resizable As Boolean
            Get
                Dim data As BandData = Store.FindBand(_rows, _first)
                Return data Is Nothing OrElse data.Resizable
            End Get
            Set(ByVal value As Boolean)
                Write(Sub(d) d.Resizable = value)
            End Set
        End Property

        ''' <summary>The header text of the row or column: its cell in the row or column header.</summary>
        Public Property Label As String
            Get
                Dim header As CellStore = If(_rows, Store.Owner.RowHeader.Store, Store.Owner.ColumnHeader.Store)
                Dim value As Object = If(_rows, header.GetValue(_first, 0), header.GetValue(0, _first))
                Return If(value Is Nothing, "", CStr(value))
            End Get
            Set(ByVal value As String)
                For i As Integer = _first To _last
                    If _rows Then Store.Owner.SetRowLabel(i, 0, value) Else Store.Owner.SetColumnLabel(0, i, value)
                Next
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return Read(Function(d) d.BackColor)
            End Get
            Set(ByVal value As Color)
                Write(Sub(d) d.BackColor = value)
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return Read(Function(d) d.ForeColor)
            End Get
            Set(ByVal value As Color)
                Write(Sub(d) d.ForeColor = value)
            End Set
        End Property

        Public Property Font As Font
            Get
                Return Read(Function(d) d.Font)
            End Get
            Set(ByVal value As Font)
                Write(Sub(d) d.Font = value)
            End Set
        End Property

        Public Property CellType As ICellType
            Get
                Return Read(Function(d) d.CellType)
            End Get
            Set(ByVal value As ICellType)
                Write(Sub(d) d.CellType = value)
            End Set
        End Property

        Public Property HorizontalAlignment As CellHorizontalAlignment
            Get
                Return Read(Function(d) d.HorizontalAlignment.GetValueOrDefault())
            End Get
            Set(ByVal value As CellHorizontalAlignment)
                Write(Sub(d) d.HorizontalAlignment = value)
            End Set
        End Property

        ''' <summary>A locked cell cannot be typed into.</summary>
        Public Property Locked As Boolean
            Get
                Return Read(Function(d) d.Locked.GetValueOrDefault())
            End Get
            Set(ByVal value As Boolean)
                Write(Sub(d) d.Locked = value)
            End Set
        End Property
    End Class

    Public NotInheritable Class Row
        Inherits SheetBand

        Friend Sub New(ByVal store As CellStore, ByVal first As Integer, ByVal last As Integer)
            MyBase.New(store, True, first, last)
        End Sub

        Public Property Height As Single
            Get
                Return Size
            End Get
            Set(ByVal value As Single)
                Size = value
            End Set
        End Property

        Public Sub ResetHeight()
            Reset(Sub(d) d.Size = -1)
        End Sub

        Public Sub ResetBackColor()
            Reset(Sub(d) d.BackColor = Color.Empty)
        End Sub
    End Class

    Public NotInheritable Class Column
        Inherits SheetBand

        Friend Sub New(ByVal store As CellStore, ByVal first As Integer, ByVal last As Integer)
            MyBase.New(store, False, first, last)
        End Sub

        Public Property Width As Single
            Get
                Return Size
            End Get
            Set(ByVal value As Single)
                Size = value
            End Set
        End Property

        Public Sub ResetWidth()
            Reset(Sub(d) d.Size = -1)
        End Sub
    End Class

    Public NotInheritable Class CellCollection
        Private ReadOnly _store As CellStore

        Friend Sub New(ByVal store As CellStore)
            _store = store
        End Sub

        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal column As Integer) As Cell
            Get
                Return New Cell(_store, row, column)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal column As Integer, ByVal row2 As Integer, ByVal column2 As Integer) As Cell
            Get
                Return New Cell(_store, row, column, row2, column2)
            End Get
        End Property

        Public Function [Get](ByVal row As Integer, ByVal column As Integer) As Cell
            Return Item(row, column)
        End Function
    End Class

    ''' <summary>The rows or columns of a sheet or header: one, a block (first to last), or the default one.</summary>
    Public NotInheritable Class SheetBandCollection(Of T As SheetBand)
        Private ReadOnly _make As Func(Of Integer, Integer, T)

        Friend Sub New(ByVal make As Func(Of Integer, Integer, T))
            _make = make
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return _make(index, index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal first As Integer, ByVal last As Integer) As T
            Get
                Return _make(first, last)
            End Get
        End Property

        Public Function [Get](ByVal index As Integer) As T
            Return _make(index, index)
        End Function

        Public ReadOnly Property [Default] As T
            Get
                Return _make(-1, -1)
            End Get
        End Property
    End Class

    ''' <summary>The default look of a sheet or header.</summary>
    Public NotInheritable Class StyleInfo
        Private _font As Font
        Private _cellType As ICellType
        Private _renderer As HeaderRenderer
        Private _verticalAlignment As CellVerticalAlignment
        Private _noteIndicatorColor As Color
        Private _parent As String

        Friend Event Changed()

        Public Property Font As Font
            Get
                Return _font
            End Get
            Set(ByVal value As Font)
                _font = value
                RaiseEvent Changed()
            End Set
        End Property

        Public Property CellType As ICellType
            Get
                Return _cellType
            End Get
            Set(ByVal value As ICellType)
                _cellType = value
                RaiseEvent Changed()
            End Set
        End Property

        Public Property Renderer As HeaderRenderer
            Get
                Return _renderer
            End Get
            Set(ByVal value As HeaderRenderer)
                _renderer = value
                RaiseEvent Changed()
            End Set
        End Property

        ''' <summary>Kept; the grid centres text vertically.</summary>
        Public Property VerticalAlignment As CellVerticalAlignment
            Get
                Return _verticalAlignment
            End Get
            Set(ByVal value As CellVerticalAlignment)
                _verticalAlignment = value
            End Set
        End Property

        ''' <summary>Kept; the stand-in has no cell notes.</summary>
        Public Property NoteIndicatorColor As Color
            Get
                Return _noteIndicatorColor
            End Get
            Set(ByVal value As Color)
                _noteIndicatorColor = value
            End Set
        End Property

        ''' <summary>Name of a named style this one derives from; kept only.</summary>
        Public Property Parent As String
            Get
                Return _parent
            End Get
            Set(ByVal value As String)
                _parent = value
            End Set
        End Property
    End Class

    ''' <summary>The column header, row header or column footer of a sheet.</summary>
    Public NotInheritable Class SheetHeader
        Friend ReadOnly Store As CellStore

        Friend Sub New(ByVal owner As SheetView)
            Store = New CellStore(owner)
        End Sub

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
    End Class

End Namespace
