' Stand-in for the outside TX Text Control library (namespace TXTextControl), which cannot be had
' (see README.md). Written from the program's own calls.

Namespace TXTextControl

    ''' <summary>
    ''' The selection of a text. Character formats set here apply to the selected text and to the
    ''' text typed or written next; paragraph formats apply to every paragraph the selection touches.
    ''' Positions count from 0.
    ''' </summary>
    Public Class Selection
        Friend ReadOnly Body As DocumentBody

        Friend Sub New(body As DocumentBody)
            Me.Body = body
            ParagraphFormat = New ParagraphFormat(body)
        End Sub

        ''' <summary>Setting it moves the caret there (-1: to the end) and empties the selection.</summary>
        Public Property Start As Integer
            Get
                Return Body.SelStart
            End Get
            Set(value As Integer)
                Body.SetSelection(If(value < 0, Body.Count, value), 0)
            End Set
        End Property

        Public Property Length As Integer
            Get
                Return Body.SelLength
            End Get
            Set(value As Integer)
                Body.SetSelection(Body.SelStart, value)
            End Set
        End Property

        ''' <summary>Setting it replaces the selected text; the caret ends after the new text.</summary>
        Public Property Text As String
            Get
                Return Body.GetText(Body.SelStart, Body.SelLength)
            End Get
            Set(value As String)
                Body.ReplaceSelection(value, "Typing")
            End Set
        End Property

        Public Property Bold As Boolean
            Get
                Return Body.InputFormat.Bold
            End Get
            Set(value As Boolean)
                Body.ApplyCharFormat(Function(f) f.Modify(bold:=value))
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return Body.InputFormat.Color
            End Get
            Set(value As Color)
                Body.ApplyCharFormat(Function(f) f.Modify(color:=value))
            End Set
        End Property

        Public Property FontName As String
            Get
                Return Body.InputFormat.FontName
            End Get
            Set(value As String)
                Body.ApplyCharFormat(Function(f) f.Modify(fontName:=value))
            End Set
        End Property

        ''' <summary>Font size in twips (twenty per point).</summary>
        Public Property FontSize As Integer
            Get
                Return Body.InputFormat.Size
            End Get
            Set(value As Integer)
                Body.ApplyCharFormat(Function(f) f.Modify(size:=value))
            End Set
        End Property

        Public Property Underline As FontUnderlineStyle
            Get
                Return If(Body.InputFormat.Underline, FontUnderlineStyle.Single, FontUnderlineStyle.None)
            End Get
            Set(value As FontUnderlineStyle)
                Body.ApplyCharFormat(Function(f) f.Modify(underline:=value <> FontUnderlineStyle.None))
            End Set
        End Property

        Public ReadOnly Property ParagraphFormat As ParagraphFormat
    End Class

    ''' <summary>Alignment and tab stops of the paragraphs a selection touches; reading gives those
    ''' of the paragraph at its start. Tab positions are in twips.</summary>
    Public Class ParagraphFormat
        Private ReadOnly _body As DocumentBody

        Friend Sub New(body As DocumentBody)
            _body = body
        End Sub

        Public Property Alignment As HorizontalAlignment
            Get
                Return _body.ParaAt(_body.SelStart).Alignment
            End Get
            Set(value As HorizontalAlignment)
                _body.ApplyParaFormat(Function(p) p.Modify(alignment:=value))
            End Set
        End Property

        Public Property TabPositions As Integer()
            Get
                Return CType(_body.ParaAt(_body.SelStart).TabPositions.Clone(), Integer())
            End Get
            Set(value As Integer())
                _body.ApplyParaFormat(Function(p) p.Modify(tabPositions:=CType(value.Clone(), Integer())))
            End Set
        End Property

        Public Property TabTypes As TabType()
            Get
                Return CType(_body.ParaAt(_body.SelStart).TabTypes.Clone(), TabType())
            End Get
            Set(value As TabType())
                _body.ApplyParaFormat(Function(p) p.Modify(tabTypes:=CType(value.Clone(), TabType())))
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A caret position: made from a text position (counted from 0), or from a page, a line of that
    ''' page (both from 1) and a column. The control's InputPosition also tells the page, the line
    ''' on its page and the location in twips, laid out when they are read.
    ''' </summary>
    Public Class InputPosition
        Private ReadOnly _owner As TextControl
        Private ReadOnly _textPosition As Integer = -1
        Private ReadOnly _page As Integer
        Private ReadOnly _line As Integer

        Public Sub New(textPosition As Integer)
            _textPosition = Math.Max(0, textPosition)
        End Sub

        Public Sub New(page As Integer, line As Integer, column As Integer)
            _page = page
            _line = line
            Me.Column = column
        End Sub

        Friend Sub New(owner As TextControl, textPosition As Integer)
            _owner = owner
            _textPosition = textPosition
        End Sub

        ''' <summary>-1 for a position made from a page and line.</summary>
        Public ReadOnly Property TextPosition As Integer
            Get
                Return _textPosition
            End Get
        End Property

        Public ReadOnly Property Page As Integer
            Get
                Return If(_owner Is Nothing, _page, _owner.LineOf(_textPosition).Page)
            End Get
        End Property

        Public ReadOnly Property Line As Integer
            Get
                Return If(_owner Is Nothing, _line, _owner.LineOf(_textPosition).LineOnPage)
            End Get
        End Property

        Friend ReadOnly Property Column As Integer

        Public ReadOnly Property Location As Point
            Get
                Return If(_owner Is Nothing, Point.Empty, _owner.LocationOf(_textPosition))
            End Get
        End Property
    End Class

End Namespace
