' Stand-in for the outside TX Text Control library (namespace TXTextControl), which cannot be had
' (see README.md). Written from the program's own calls.

Namespace TXTextControl

    ''' <summary>
    ''' A table in the text. Each cell is a paragraph ended by a cell mark; the mark of a row's last
    ''' cell is the paragraph mark that ends the row. Rows, columns and cells are numbered from 1, and
    ''' a merged cell spans several columns.
    ''' </summary>
    Public Class Table
        Friend Owner As TextControl
        ''' <summary>Column widths in twips.</summary>
        Friend ReadOnly Widths As New List(Of Integer)
        Private _marks As List(Of Integer)
        Private _rows As List(Of List(Of Integer))
        Private _version As Integer = -1

        Friend Sub New(owner As TextControl)
            Me.Owner = owner
        End Sub

        Public Property ID As Integer

        Friend ReadOnly Property Body As DocumentBody
            Get
                Return Owner.Body
            End Get
        End Property

        Private Sub Scan()
            If _version = Body.TextVersion AndAlso _marks IsNot Nothing Then Return
            _marks = New List(Of Integer)
            _rows = New List(Of List(Of Integer))
            Dim row As New List(Of Integer)
            For i As Integer = 0 To Body.Count - 1
                Dim c As CellInfo = Body.Glyphs(i).Cell
                If c IsNot Nothing AndAlso c.Table Is Me Then
                    _marks.Add(i)
                    row.Add(i)
                    If Body.Glyphs(i).Ch = Glyph.ParaMark Then
                        _rows.Add(row)
                        row = New List(Of Integer)
                    End If
                End If
            Next
            If row.Count > 0 Then _rows.Add(row)
            _version = Body.TextVersion
        End Sub

        ''' <summary>Positions of this table's cell marks, in text order.</summary>
        Friend ReadOnly Property MarkIndices As List(Of Integer)
            Get
                Scan()
                Return _marks
            End Get
        End Property

        Friend ReadOnly Property RowMarks As List(Of List(Of Integer))
            Get
                Scan()
                Return _rows
            End Get
        End Property

        Public ReadOnly Property Rows As TableRowCollection
            Get
                Return New TableRowCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Columns As TableColumnCollection
            Get
                Return New TableColumnCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Cells As TableCellCollection
            Get
                Return New TableCellCollection(Me)
            End Get
        End Property

        ''' <summary>Cells of a row as {mark position, first column, last column}.</summary>
        Friend Function RowCells(row As Integer) As List(Of Integer())
            Dim result As New List(Of Integer())
            If row < 1 OrElse row > RowMarks.Count Then Return result
            Dim col As Integer = 1
            For Each m As Integer In RowMarks(row - 1)
                Dim span As Integer = Body.Glyphs(m).Cell.Span
                result.Add(New Integer() {m, col, col + span - 1})
                col += span
            Next
            Return result
        End Function

        Friend Function CellAt(row As Integer, column As Integer) As TableCell
            For Each c As Integer() In RowCells(row)
                If column >= c(1) AndAlso column <= c(2) Then Return New TableCell(Me, Body.Glyphs(c(0)))
            Next
            Return Nothing
        End Function

        Public Sub [Select]()
            Dim marks As List(Of Integer) = MarkIndices
            If marks.Count = 0 Then Return
            Dim start As Integer = Body.ParagraphStart(marks(0))
            Body.SetSelection(start, marks(marks.Count - 1) + 1 - start)
        End Sub

        ''' <summary>Joins the cells of one row that the selection touches into the first of them.</summary>
        Public Function MergeCells() As Boolean
            Dim s As Integer = Body.SelStart
            Dim e As Integer = Math.Max(s + Body.SelLength, s + 1)
            For Each row As List(Of Integer) In RowMarks
                Dim hit As New List(Of Integer)
                For Each m As Integer In row
                    If Body.ParagraphStart(m) < e AndAlso m >= s Then hit.Add(m)
                Next
                If hit.Count = 1 Then Return False
                If hit.Count > 1 Then
                    Dim kept As CellInfo = Body.Glyphs(hit(hit.Count - 1)).Cell
                    Dim span As Integer = 0
                    For Each m As Integer In hit
                        span += Body.Glyphs(m).Cell.Span
                    Next
                    kept.Format = Body.Glyphs(hit(0)).Cell.Format
                    Body.Edit("Format", Sub()
                                            For k As Integer = hit.Count - 2 To 0 Step -1
                                                Body.RemoveGlyphs(hit(k), 1)
                                            Next
                                        End Sub)
                    kept.Span = span
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>Moves the caret to a plain paragraph after the row holding the input position,
        ''' inserted unless the row ends the text; rows below it become a table of their own.</summary>
        Public Function Split(position As TableAddPosition) As Boolean
            ' The position argument is ignored in this stub. The split always comes below the row
            ' holding the input position: a new empty paragraph is inserted after that row, and
            ' the rows beneath it move to a new table. TX Text Control's Split uses the argument
            ' to choose whether the table splits above or below that row.
            Dim c As CellInfo = Body.CellAt(Body.Caret)
            If c Is Nothing OrElse c.Table IsNot Me Then Return False
            Dim rows As List(Of List(Of Integer)) = RowMarks
            Dim r As Integer = rows.FindIndex(Function(row) row(row.Count - 1) >= Body.Caret)
            Dim rowEnd As Integer = rows(r)(rows(r).Count - 1)
            ' A table ending the text already has the empty paragraph after it.
            If r = rows.Count - 1 AndAlso rowEnd = Body.Count - 1 Then
                Body.SetSelection(Body.Count, 0)
                Return True
            End If
            Body.Edit("Insert", Sub()
                                    Dim mark As New Glyph(Glyph.ParaMark, Body.Glyphs(rowEnd).Fmt, ParaFormat.Default)
                                    Body.InsertGlyphs(rowEnd + 1, New List(Of Glyph) From {mark})
                                    If r < rows.Count - 1 Then
                                        Dim rest As New Table(Owner) With {.ID = ID}
                                        rest.Widths.AddRange(Widths)
                                        For rr As Integer = r + 1 To rows.Count - 1
                                            For Each m As Integer In rows(rr)
                                                Body.Glyphs(m + 1).Cell.Table = rest
                                            Next
                                        Next
                                    End If
                                    Body.Anchor = rowEnd + 1
                                    Body.Caret = rowEnd + 1
                                End Sub)
            Return True
        End Function
    End Class

    ''' <summary>The tables of the text, found in text order.</summary>
    Public Class TableCollection
        Implements IEnumerable(Of Table)

        Private ReadOnly _owner As TextControl

        Friend Sub New(owner As TextControl)
            _owner = owner
        End Sub

        ''' <summary>Whether cells without borders show light grid lines.</summary>
        Public Property GridLines As Boolean = True

        Private Function Items() As List(Of Table)
            Dim found As New List(Of Table)
            Dim seen As New HashSet(Of Table)
            For Each g As Glyph In _owner.Body.Glyphs
                Dim c As CellInfo = g.Cell
                If c IsNot Nothing AndAlso seen.Add(c.Table) Then found.Add(c.Table)
            Next
            Return found
        End Function

        ''' <summary>Inserts an empty table at the input position, which moves into its first cell.</summary>
        Public Function Add(rows As Integer, columns As Integer, id As Integer) As Boolean
            Dim body As DocumentBody = _owner.Body
            If rows < 1 OrElse columns < 1 OrElse body.CellAt(body.SelStart) IsNot Nothing Then Return False
            Dim t As New Table(_owner) With {.ID = id}
            For c As Integer = 1 To columns
                t.Widths.Add(_owner.TextWidth \ columns)
            Next
            body.Edit("Insert", Sub()
                                    Dim p As Integer = body.SelStart
                                    body.DeleteRange(p, body.SelLength)
                                    Dim items As New List(Of Glyph)
                                    If p > 0 AndAlso body.Glyphs(p - 1).Ch <> Glyph.ParaMark Then
                                        items.Add(New Glyph(Glyph.ParaMark, body.InputFormat, body.ParaAt(p)))
                                    End If
                                    Dim start As Integer = p + items.Count
                                    For r As Integer = 1 To rows
                                        For c As Integer = 1 To columns
                                            items.Add(New Glyph(If(c = columns, Glyph.ParaMark, Glyph.CellMark), body.InputFormat,
                                                                ParaFormat.Default, New CellInfo(t)))
                                        Next
                                    Next
                                    body.InsertGlyphs(p, items)
                                    body.Anchor = start
                                    body.Caret = start
                                End Sub)
            Return True
        End Function

        ''' <summary>The table holding the input position, or Nothing.</summary>
        Public Function GetItem() As Table
            Dim c As CellInfo = _owner.Body.CellAt(_owner.Body.Caret)
            Return If(c Is Nothing, Nothing, c.Table)
        End Function

        ''' <summary>The last table in the text with this ID.</summary>
        Public Function GetItem(id As Integer) As Table
            Return Items().FindLast(Function(t) t.ID = id)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Table) Implements IEnumerable(Of Table).GetEnumerator
            Return Items().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class TableCell
        Private ReadOnly _table As Table
        Friend ReadOnly Mark As Glyph

        Friend Sub New(table As Table, mark As Glyph)
            _table = table
            Me.Mark = mark
        End Sub

        Private Function Locate() As Integer()
            Dim m As Integer = _table.Body.IndexOf(Mark)
            For r As Integer = 1 To _table.RowMarks.Count
                For Each c As Integer() In _table.RowCells(r)
                    If c(0) = m Then Return New Integer() {r, c(1), m}
                Next
            Next
            Return New Integer() {0, 0, m}
        End Function

        Public ReadOnly Property Row As Integer
            Get
                Return Locate()(0)
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return Locate()(1)
            End Get
        End Property

        ''' <summary>Number of the cell's first character, counted from 1.</summary>
        Public ReadOnly Property Start As Integer
            Get
                Return _table.Body.ParagraphStart(_table.Body.IndexOf(Mark)) + 1
            End Get
        End Property

        Public ReadOnly Property Length As Integer
            Get
                Return _table.Body.IndexOf(Mark) - (Start - 1)
            End Get
        End Property

        ''' <summary>The cell's text; line breaks in it read as CR LF. New text takes the cell's
        ''' format.</summary>
        Public Property Text As String
            Get
                Return _table.Body.GetText(Start - 1, Length)
            End Get
            Set(value As String)
                Dim body As DocumentBody = _table.Body
                body.Edit("Typing", Sub()
                                        Dim s As Integer = Start - 1
                                        Dim fmt As CharFormat = If(Length > 0, body.Glyphs(s).Fmt, Mark.Fmt)
                                        body.DeleteRange(s, Length)
                                        body.InsertText(s, value, fmt)
                                    End Sub)
            End Set
        End Property

        Public ReadOnly Property CellFormat As TableCellFormat
            Get
                Return New TableCellFormat(_table.Body, New List(Of TableCellFormat) From {Mark.Cell.Format})
            End Get
        End Property
    End Class

    Public Class TableCellCollection
        Implements IEnumerable(Of TableCell)

        Private ReadOnly _table As Table

        Friend Sub New(table As Table)
            _table = table
        End Sub

        Public Function GetItem(row As Integer, column As Integer) As TableCell
            Return _table.CellAt(row, column)
        End Function

        ''' <summary>The cell holding the input position, or Nothing.</summary>
        Public Function GetItem() As TableCell
            Dim body As DocumentBody = _table.Body
            Dim m As Integer = body.ParagraphEnd(body.Caret)
            If m >= body.Count OrElse body.Glyphs(m).Cell Is Nothing OrElse body.Glyphs(m).Cell.Table IsNot _table Then Return Nothing
            Return New TableCell(_table, body.Glyphs(m))
        End Function

        Public Function GetEnumerator() As IEnumerator(Of TableCell) Implements IEnumerable(Of TableCell).GetEnumerator
            Dim cells As New List(Of TableCell)
            For Each m As Integer In _table.MarkIndices
                cells.Add(New TableCell(_table, _table.Body.Glyphs(m)))
            Next
            Return cells.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class TableRow
        Private ReadOnly _table As Table
        Private ReadOnly _row As Integer

        Friend Sub New(table As Table, row As Integer)
            _table = table
            _row = row
        End Sub

        Private ReadOnly Property EndMark As CellInfo
            Get
                Dim marks As List(Of Integer) = _table.RowMarks(_row - 1)
                Return _table.Body.Glyphs(marks(marks.Count - 1)).Cell
            End Get
        End Property

        ''' <summary>Least height of the row in twips.</summary>
        Public Property MinimumHeight As Integer
            Get
                Return EndMark.MinimumHeight
            End Get
            Set(value As Integer)
                EndMark.MinimumHeight = value
                _table.Body.NoteChange()
            End Set
        End Property

        Public Property IsHeader As Boolean
            Get
                Return EndMark.IsHeader
            End Get
            Set(value As Boolean)
                EndMark.IsHeader = value
            End Set
        End Property

        ''' <summary>Setting a value here sets it in every cell of the row.</summary>
        Public ReadOnly Property CellFormat As TableCellFormat
            Get
                Dim formats As New List(Of TableCellFormat)
                For Each c As Integer() In _table.RowCells(_row)
                    formats.Add(_table.Body.Glyphs(c(0)).Cell.Format)
                Next
                Return New TableCellFormat(_table.Body, formats)
            End Get
        End Property

        Public Sub [Select]()
            Dim marks As List(Of Integer) = _table.RowMarks(_row - 1)
            Dim start As Integer = _table.Body.ParagraphStart(marks(0))
            _table.Body.SetSelection(start, marks(marks.Count - 1) + 1 - start)
        End Sub
    End Class

    Public Class TableRowCollection
        Private ReadOnly _table As Table

        Friend Sub New(table As Table)
            _table = table
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _table.RowMarks.Count
            End Get
        End Property

        Public Function GetItem(row As Integer) As TableRow
            Return If(row >= 1 AndAlso row <= Count, New TableRow(_table, row), Nothing)
        End Function
    End Class

    Public Class TableColumn
        Private ReadOnly _table As Table
        Private ReadOnly _column As Integer

        Friend Sub New(table As Table, column As Integer)
            _table = table
            _column = column
        End Sub

        ''' <summary>Width in twips; 0 hides the column.</summary>
        Public Property Width As Integer
            Get
                Return _table.Widths(_column - 1)
            End Get
            Set(value As Integer)
                _table.Widths(_column - 1) = Math.Max(0, value)
                _table.Body.NoteChange()
            End Set
        End Property

        ''' <summary>The cells covering this column as {mark position, first column, last column}.</summary>
        Private Function ColumnCells() As List(Of Integer())
            Dim found As New List(Of Integer())
            For r As Integer = 1 To _table.RowMarks.Count
                For Each c As Integer() In _table.RowCells(r)
                    If _column >= c(1) AndAlso _column <= c(2) Then found.Add(c)
                Next
            Next
            Return found
        End Function

        ''' <summary>Setting a value here sets it in every cell of the column.</summary>
        Public ReadOnly Property CellFormat As TableCellFormat
            Get
                Return New TableCellFormat(_table.Body, ColumnCells().ConvertAll(Function(c) _table.Body.Glyphs(c(0)).Cell.Format))
            End Get
        End Property

        ''' <summary>Selects the column's cells, so that formatting acts on each of them.</summary>
        Public Sub [Select]()
            Dim body As DocumentBody = _table.Body
            Dim ranges As New List(Of Integer())
            For Each c As Integer() In ColumnCells()
                Dim start As Integer = body.ParagraphStart(c(0))
                ranges.Add(New Integer() {start, c(0) + 1 - start})
            Next
            If ranges.Count = 0 Then Return
            body.SetSelection(ranges(0)(0), ranges(0)(1))
            body.ExtraRanges = ranges
        End Sub
    End Class

    Public Class TableColumnCollection
        Private ReadOnly _table As Table

        Friend Sub New(table As Table)
            _table = table
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _table.Widths.Count
            End Get
        End Property

        Public Function GetItem(column As Integer) As TableColumn
            Return If(column >= 1 AndAlso column <= Count, New TableColumn(_table, column), Nothing)
        End Function
    End Class

    ''' <summary>
    ''' Background, borders (widths in twips) and vertical alignment of a cell. The object a cell, row
    ''' or column hands out passes every value set on it to the cells it covers.
    ''' </summary>
    Public Class TableCellFormat
        Private ReadOnly _body As DocumentBody
        Private ReadOnly _targets As List(Of TableCellFormat)

        Private _backColor As Color = Color.Transparent
        Private _borderWidths(3) As Integer
        Private _borderColors() As Color = {Color.Black, Color.Black, Color.Black, Color.Black}
        Private _verticalAlignment As VerticalAlignment = VerticalAlignment.Top

        Friend Sub New()
        End Sub

        Friend Sub New(body As DocumentBody, targets As List(Of TableCellFormat))
            _body = body
            _targets = targets
            If targets.Count > 0 Then
                _backColor = targets(0)._backColor
                _borderWidths = CType(targets(0)._borderWidths.Clone(), Integer())
                _borderColors = CType(targets(0)._borderColors.Clone(), Color())
                _verticalAlignment = targets(0)._verticalAlignment
            End If
        End Sub

        Friend Function Copy() As TableCellFormat
            Dim f As New TableCellFormat With {._backColor = _backColor, ._verticalAlignment = _verticalAlignment}
            f._borderWidths = CType(_borderWidths.Clone(), Integer())
            f._borderColors = CType(_borderColors.Clone(), Color())
            Return f
        End Function

        Private Sub Pass(apply As Action(Of TableCellFormat))
            apply(Me)
            If _targets Is Nothing Then Return
            For Each t As TableCellFormat In _targets
                apply(t)
            Next
            _body.NoteChange()
        End Sub

        ''' <summary>Width and colour of a border: 0 left, 1 top, 2 right, 3 bottom.</summary>
        Friend Function BorderWidth(side As Integer) As Integer
            Return _borderWidths(side)
        End Function

        Friend Function BorderColor(side As Integer) As Color
            Return _borderColors(side)
        End Function

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                Pass(Sub(f) f._backColor = value)
            End Set
        End Property

        Public Property VerticalAlignment As VerticalAlignment
            Get
                Return _verticalAlignment
            End Get
            Set(value As VerticalAlignment)
                Pass(Sub(f) f._verticalAlignment = value)
            End Set
        End Property

        Public Property LeftBorderWidth As Integer
            Get
                Return _borderWidths(0)
            End Get
            Set(value As Integer)
                Pass(Sub(f) f._borderWidths(0) = value)
            End Set
        End Property

        Public Property TopBorderWidth As Integer
            Get
                Return _borderWidths(1)
            End Get
            Set(value As Integer)
                Pass(Sub(f) f._borderWidths(1) = value)
            End Set
        End Property

        Public Property RightBorderWidth As Integer
            Get
                Return _borderWidths(2)
            End Get
            Set(value As Integer)
                Pass(Sub(f) f._borderWidths(2) = value)
            End Set
        End Property

        Public Property BottomBorderWidth As Integer
            Get
                Return _borderWidths(3)
            End Get
            Set(value As Integer)
                Pass(Sub(f) f._borderWidths(3) = value)
            End Set
        End Property

        Public Property LeftBorderColor As Color
            Get
                Return _borderColors(0)
            End Get
            Set(value As Color)
                Pass(Sub(f) f._borderColors(0) = value)
            End Set
        End Property

        Public Property TopBorderColor As Color
            Get
                Return _borderColors(1)
            End Get
            Set(value As Color)
                Pass(Sub(f) f._borderColors(1) = value)
            End Set
        End Property

        Public Property RightBorderColor As Color
            Get
                Return _borderColors(2)
            End Get
            Set(value As Color)
                Pass(Sub(f) f._borderColors(2) = value)
            End Set
        End Property

        Public Property BottomBorderColor As Color
            Get
                Return _borderColors(3)
            End Get
            Set(value As Color)
                Pass(Sub(f) f._borderColors(3) = value)
            End Set
        End Property
    End Class

End Namespace
