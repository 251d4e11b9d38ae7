' Stand-in for an outside library that cannot be had (FarPoint Spread): own code written from this
' program's calls only. Cell blocks and a sheet's selection.
Namespace FarPoint.Win.Spread.Model

    ''' <summary>A block of cells, 0-based. Row -1 (with RowCount -1) means whole columns, Column -1 whole rows.</summary>
    Public Class CellRange
        Private ReadOnly _row As Integer
        Private ReadOnly _column As Integer
        Private ReadOnly _rowCount As Integer
        Private ReadOnly _columnCount As Integer

        Public Sub New(ByVal row As Integer, ByVal column As Integer, ByVal rowCount As Integer, ByVal columnCount As Integer)
            _row = row
            _column = column
            _rowCount = rowCount
            _columnCount = columnCount
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return _row
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return _column
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return _rowCount
            End Get
        End Property

        Public ReadOnly Property ColumnCount As Integer
            Get
                Return _columnCount
            End Get
        End Property

        ''' <summary>
        ''' True when the block lies inside the sheet's rows and columns. Whole rows or columns
        ''' (index -1) count as inside only when allowWholeBands is set.
        ''' </summary>
        Public Function IsValidRange(ByVal sheet As SheetView, ByVal allowWholeBands As Boolean) As Boolean
            Return Fits(_row, _rowCount, sheet.RowCount, allowWholeBands) AndAlso Fits(_column, _columnCount, sheet.ColumnCount, allowWholeBands)
        End Function

        Private Shared Function Fits(ByVal first As Integer, ByVal count As Integer, ByVal size As Integer, ByVal allowWhole As Boolean) As Boolean
            If first = -1 Then Return allowWhole
            Return first >= 0 AndAlso count >= 0 AndAlso first + count <= size
        End Function

        Friend Function Contains(ByVal row As Integer, ByVal column As Integer) As Boolean
            Return (_row < 0 OrElse (row >= _row AndAlso row < _row + _rowCount)) AndAlso
                   (_column < 0 OrElse (column >= _column AndAlso column < _column + _columnCount))
        End Function
    End Class

    ''' <summary>The models behind a sheet; the stand-in keeps only its selection here.</summary>
    Public NotInheritable Class SheetModels
        Private ReadOnly _selection As SelectionModel

        Friend Sub New(ByVal owner As SheetView)
            _selection = New SelectionModel(owner)
        End Sub

        Public ReadOnly Property Selection As SelectionModel
            Get
                Return _selection
            End Get
        End Property
    End Class

    ''' <summary>The selected blocks of a sheet, in the order they were added.</summary>
    Public NotInheritable Class SelectionModel
        Private ReadOnly _owner As SheetView
        Private ReadOnly _blocks As New List(Of CellRange)

        Friend Sub New(ByVal owner As SheetView)
            _owner = owner
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As CellRange
            Get
                Return _blocks(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _blocks.Count
            End Get
        End Property

        Public Sub AddSelection(ByVal row As Integer, ByVal column As Integer, ByVal rowCount As Integer, ByVal columnCount As Integer)
            _blocks.Add(New CellRange(row, column, rowCount, columnCount))
            _owner.OnSelectionChanged()
        End Sub

        ''' <summary>Makes the block the only selected one.</summary>
        Public Sub SetSelection(ByVal row As Integer, ByVal column As Integer, ByVal rowCount As Integer, ByVal columnCount As Integer)
            _blocks.Clear()
            AddSelection(row, column, rowCount, columnCount)
        End Sub

        Public Sub ClearSelection()
            _blocks.Clear()
            _owner.OnSelectionChanged()
        End Sub

        ''' <summary>Stretches the last block from its first cell to the given one, as a drag does.</summary>
        Friend Sub ExtendLast(ByVal anchorRow As Integer, ByVal anchorColumn As Integer, ByVal row As Integer, ByVal column As Integer)
            If _blocks.Count > 0 Then _blocks.RemoveAt(_blocks.Count - 1)
            AddSelection(Math.Min(anchorRow, row), Math.Min(anchorColumn, column), Math.Abs(row - anchorRow) + 1, Math.Abs(column - anchorColumn) + 1)
        End Sub

        Friend Function IsSelected(ByVal row As Integer, ByVal column As Integer) As Boolean
            For Each block As CellRange In _blocks
                If block.Contains(row, column) Then Return True
            Next
            Return False
        End Function
    End Class

    Public Enum ReferenceStyle
        A1 = 0
        R1C1 = 1
    End Enum

    Public Enum SelectionPolicy
        MultiRange = 0
    End Enum

    ''' <summary>What a click selects: the cell, or its whole column.</summary>
    Public Enum SelectionUnit
        Cell = 0
        Column = 1
    End Enum

End Namespace
