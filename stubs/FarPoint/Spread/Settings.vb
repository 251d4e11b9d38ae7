' Stand-in for an outside library that cannot be had (FarPoint Spread): own code written from this
' program's calls only. Settings, event data and look objects of the grid.
Imports FarPoint.Win.Spread.Model

Namespace FarPoint.Win.Spread

    Public Enum CellHorizontalAlignment
        ''' <summary>Numbers to the right, text to the left.</summary>
        General = 0
        Left = 1
        Center = 2
    End Enum

    Public Enum CellVerticalAlignment
        Center = 0
    End Enum

    ''' <summary>What an empty header cell shows: numbers and letters by default, or nothing.</summary>
    Public Enum HeaderAutoText
        Automatic = 0
        Blank = 1
    End Enum

    ''' <summary>Which blocks the user may select with the mouse and keyboard.</summary>
    <Flags()> Public Enum SelectionBlockOptions
        None = 0
        Cells = 1
        Rows = 2
        Columns = 4
    End Enum

    Public Enum VerticalPosition
        Top = 0
    End Enum

    Public Enum HorizontalPosition
        Left = 0
        Right = 1
    End Enum

    ' The settings below are kept by the grid and change nothing in the stand-in's plain drawing.

    Public Enum BorderCollapse
        Separate = 0
    End Enum

    Public Enum ClipboardOptions
        NoHeaders = 0
    End Enum

    Public Enum SplitBoxPolicy
        Never = 1
    End Enum

    Public Enum ScrollBarTrackPolicy
        Both = 0
    End Enum

    ''' <summary>How the active cell is marked; the stand-in draws one plain frame for every renderer.</summary>
    Public Class FocusIndicatorRenderer
    End Class

    ''' <summary>A named look for the whole grid; the stand-in keeps it and draws one plain look.</summary>
    Public Class SpreadSkin
    End Class

    Public Class SheetViewEventArgs
        Inherits EventArgs
        Private ReadOnly _row, _column, _rowCount, _columnCount As Integer

        Friend Sub New(ByVal row As Integer, ByVal column As Integer, ByVal rowCount As Integer, ByVal columnCount As Integer)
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
    End Class

    ''' <summary>The editor of a cell changed while the user edits it.</summary>
    Public Class EditorNotifyEventArgs
        Inherits EventArgs
        Private ReadOnly _editingControl As Control
        Private ReadOnly _row, _column As Integer

        Friend Sub New(ByVal editingControl As Control, ByVal row As Integer, ByVal column As Integer)
            _editingControl = editingControl
            _row = row
            _column = column
        End Sub

        Public ReadOnly Property EditingControl As Control
            Get
                Return _editingControl
            End Get
        End Property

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
    End Class

    ''' <summary>The user dragged a column's width; the new width is in the sheet.</summary>
    Public Class ColumnWidthChangedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>The user selected a block; Range is that block.</summary>
    Public Class SelectionChangedEventArgs
        Inherits EventArgs
        Private ReadOnly _range As CellRange

        Friend Sub New(ByVal range As CellRange)
            _range = range
        End Sub

        Public ReadOnly Property Range As CellRange
            Get
                Return _range
            End Get
        End Property
    End Class

End Namespace
