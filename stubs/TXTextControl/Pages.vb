' Stand-in for the outside TX Text Control library (namespace TXTextControl), which cannot be had
' (see README.md). Written from the program's own calls.

Namespace TXTextControl

    ''' <summary>Paper size in hundredths of an inch, as for portrait.</summary>
    Public Class PageSize
        Public Sub New(width As Integer, height As Integer)
            Me.Width = width
            Me.Height = height
        End Sub

        Public ReadOnly Property Width As Integer
        Public ReadOnly Property Height As Integer
    End Class

    ''' <summary>Page margins in hundredths of an inch.</summary>
    Public Class PageMargins
        Friend Owner As TextControl
        Private _left, _top, _right, _bottom As Integer

        Public Sub New(left As Integer, top As Integer, right As Integer, bottom As Integer)
            _left = left
            _top = top
            _right = right
            _bottom = bottom
        End Sub

        Private Sub Changed()
            If Owner IsNot Nothing Then Owner.OnPageFormatChanged()
        End Sub

        Public Property Left As Integer
            Get
                Return _left
            End Get
            Set(value As Integer)
                _left = value
                Changed()
            End Set
        End Property

        Public Property Top As Integer
            Get
                Return _top
            End Get
            Set(value As Integer)
                _top = value
                Changed()
            End Set
        End Property

        Public Property Right As Integer
            Get
                Return _right
            End Get
            Set(value As Integer)
                _right = value
                Changed()
            End Set
        End Property

        Public Property Bottom As Integer
            Get
                Return _bottom
            End Get
            Set(value As Integer)
                _bottom = value
                Changed()
            End Set
        End Property
    End Class

    ''' <summary>A page of the laid-out text: its first character (counted from 1) and how many it
    ''' holds.</summary>
    Public Class Page
        Friend Sub New(start As Integer, length As Integer)
            Me.Start = start
            Me.Length = length
        End Sub

        Public ReadOnly Property Start As Integer
        Public ReadOnly Property Length As Integer
    End Class

    ''' <summary>The pages, numbered from 1.</summary>
    Public Class PageCollection
        Private ReadOnly _pages As List(Of Page)

        Friend Sub New(pages As List(Of Page))
            _pages = pages
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _pages.Count
            End Get
        End Property

        Public Function Item(page As Integer) As Page
            Return _pages(page - 1)
        End Function
    End Class

    ''' <summary>A laid-out line: its first character (counted from 1), its length with any mark
    ''' ending it, and the bounds of its text in twips.</summary>
    Public Class Line
        Friend Sub New(start As Integer, length As Integer, textBounds As Rectangle)
            Me.Start = start
            Me.Length = length
            Me.TextBounds = textBounds
        End Sub

        Public ReadOnly Property Start As Integer
        Public ReadOnly Property Length As Integer
        Public ReadOnly Property TextBounds As Rectangle
    End Class

    ''' <summary>The laid-out lines in text order, numbered from 1; a table cell has lines of its
    ''' own.</summary>
    Public Class LineCollection
        Implements IEnumerable(Of Line)

        Private ReadOnly _layout As LayoutResult

        Friend Sub New(layout As LayoutResult)
            _layout = layout
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _layout.Lines.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(line As Integer) As Line
            Get
                Return _layout.Lines(line - 1).ToLine()
            End Get
        End Property

        ''' <summary>The line holding a text position (counted from 0).</summary>
        Public Function GetItem(textPosition As Integer) As Line
            Return _layout.Lines(_layout.LineIndexAt(textPosition)).ToLine()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Line) Implements IEnumerable(Of Line).GetEnumerator
            Return _layout.Lines.ConvertAll(Function(l) l.ToLine()).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
