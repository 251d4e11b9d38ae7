' Stand-in for the outside TX Text Control library (namespace TXTextControl), which cannot be had
' (see README.md). Written from the program's own calls.

Imports System.Drawing.Text

Namespace TXTextControl

    ''' <summary>One character of a document. Paragraph marks (vbLf) and table cell marks (BEL) carry
    ''' the paragraph format; an image or a page number field stands on an object character.</summary>
    Friend Class Glyph
        Public Const ParaMark As Char = ChrW(10)
        Public Const CellMark As Char = ChrW(7)
        Public Const LineBreak As Char = ChrW(11)
        Public Const PageBreak As Char = ChrW(12)
        Public Const ObjectChar As Char = ChrW(&HFFFC)

        Public Ch As Char
        Public Fmt As CharFormat
        Public Para As ParaFormat
        ''' <summary>An Image, a PageNumberField or, on a cell mark, its CellInfo.</summary>
        Public Obj As Object
        Public Targets As List(Of DocumentTarget)

        Public Sub New(ch As Char, fmt As CharFormat, Optional para As ParaFormat = Nothing, Optional obj As Object = Nothing)
            Me.Ch = ch
            Me.Fmt = fmt
            Me.Para = para
            Me.Obj = obj
        End Sub

        Public ReadOnly Property IsMark As Boolean
            Get
                Return Ch = ParaMark OrElse Ch = CellMark
            End Get
        End Property

        Public ReadOnly Property Cell As CellInfo
            Get
                Return TryCast(Obj, CellInfo)
            End Get
        End Property
    End Class

    ''' <summary>What a cell mark knows of its table; the mark ending a row also holds the row's
    ''' settings.</summary>
    Friend Class CellInfo
        Public Table As Table
        Public Span As Integer = 1
        Public Format As New TableCellFormat
        Public MinimumHeight As Integer
        Public IsHeader As Boolean

        Public Sub New(table As Table)
            Me.Table = table
        End Sub
    End Class

    ''' <summary>A character format (sizes in twips), shared by value, with the font metrics that the
    ''' layout measures in twips.</summary>
    Friend NotInheritable Class CharFormat
        Public ReadOnly FontName As String
        Public ReadOnly Size As Integer
        Public ReadOnly Bold As Boolean
        Public ReadOnly Italic As Boolean
        Public ReadOnly Underline As Boolean
        Public ReadOnly Color As Color

        Private Shared ReadOnly _pool As New Dictionary(Of String, CharFormat)
        Private Shared _measure As Graphics
        Private Shared _typographic As StringFormat
        Private _font As Font
        Private ReadOnly _widths As New Dictionary(Of Char, Integer)
        Private _height As Integer
        Private _ascent As Integer

        Public Shared ReadOnly [Default] As CharFormat = [Get]("Arial", 200, False, False, False, Color.Black)

        Private Sub New(fontName As String, size As Integer, bold As Boolean, italic As Boolean, underline As Boolean, color As Color)
            Me.FontName = fontName
            Me.Size = size
            Me.Bold = bold
            Me.Italic = italic
            Me.Underline = underline
            Me.Color = color
        End Sub

        Public Shared Function [Get](fontName As String, size As Integer, bold As Boolean, italic As Boolean, underline As Boolean, color As Color) As CharFormat
            If String.IsNullOrEmpty(fontName) Then fontName = "Arial"
            If size <= 0 Then size = 200
            Dim key As String = String.Join("|", fontName, size, bold, italic, underline, color.ToArgb())
            Dim f As CharFormat = Nothing
            SyncLock _pool
                If Not _pool.TryGetValue(key, f) Then
                    f = New CharFormat(fontName, size, bold, italic, underline, color)
                    _pool(key) = f
                End If
            End SyncLock
            Return f
        End Function

        Public Function Modify(Optional fontName As String = Nothing, Optional size As Integer? = Nothing, Optional bold As Boolean? = Nothing,
                               Optional italic As Boolean? = Nothing, Optional underline As Boolean? = Nothing, Optional color As Color? = Nothing) As CharFormat
            Return [Get](If(fontName, Me.FontName), If(size, Me.Size), If(bold, Me.Bold), If(italic, Me.Italic),
                         If(underline, Me.Underline), If(color, Me.Color))
        End Function

        ''' <summary>The font with its em size in world units, which the layout and painting take as
        ''' twips. The underline is drawn apart, as GDI+ scales its thickness wrongly here.</summary>
        Public ReadOnly Property Font As Font
            Get
                If _font Is Nothing Then
                    Dim style As FontStyle = FontStyle.Regular
                    If Bold Then style = style Or FontStyle.Bold
                    If Italic Then style = style Or FontStyle.Italic
                    _font = New Font(FontName, Size, style, GraphicsUnit.World)
                    Dim family As FontFamily = _font.FontFamily
                    Dim em As Integer = family.GetEmHeight(_font.Style)
                    _height = CInt(Size * family.GetLineSpacing(_font.Style) / em)
                    _ascent = CInt(Size * family.GetCellAscent(_font.Style) / em)
                End If
                Return _font
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                If _font Is Nothing Then Dim f As Font = Font
                Return _height
            End Get
        End Property

        Public ReadOnly Property Ascent As Integer
            Get
                If _font Is Nothing Then Dim f As Font = Font
                Return _ascent
            End Get
        End Property

        Public Shared ReadOnly Property Typographic As StringFormat
            Get
                If _typographic Is Nothing Then
                    _typographic = New StringFormat(StringFormat.GenericTypographic)
                    _typographic.FormatFlags = _typographic.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
                End If
                Return _typographic
            End Get
        End Property

        Public Function Width(ch As Char) As Integer
            Dim w As Integer
            SyncLock _pool
                If Not _widths.TryGetValue(ch, w) Then
                    If _measure Is Nothing Then
                        _measure = Graphics.FromImage(New Bitmap(1, 1))
                        _measure.PageUnit = GraphicsUnit.Pixel
                        _measure.ScaleTransform(_measure.DpiX / 1440.0F, _measure.DpiY / 1440.0F)
                        _measure.TextRenderingHint = TextRenderingHint.AntiAlias
                    End If
                    w = CInt(_measure.MeasureString(ch.ToString(), Font, PointF.Empty, Typographic).Width)
                    _widths(ch) = w
                End If
            End SyncLock
            Return w
        End Function
    End Class

    ''' <summary>A paragraph format: alignment and tab stops (positions in twips from the left edge
    ''' of the text or cell).</summary>
    Friend NotInheritable Class ParaFormat
        Public ReadOnly Alignment As HorizontalAlignment
        Public ReadOnly TabPositions As Integer()
        Public ReadOnly TabTypes As TabType()

        Public Shared ReadOnly [Default] As New ParaFormat(HorizontalAlignment.Left, New Integer() {}, New TabType() {})

        Public Sub New(alignment As HorizontalAlignment, tabPositions As Integer(), tabTypes As TabType())
            Me.Alignment = alignment
            Me.TabPositions = If(tabPositions, New Integer() {})
            Me.TabTypes = If(tabTypes, New TabType() {})
        End Sub

        Public Function Modify(Optional alignment As HorizontalAlignment? = Nothing, Optional tabPositions As Integer() = Nothing,
                               Optional tabTypes As TabType() = Nothing) As ParaFormat
            Return New ParaFormat(If(alignment, Me.Alignment), If(tabPositions, Me.TabPositions), If(tabTypes, Me.TabTypes))
        End Function

        Public Function TabTypeAt(index As Integer) As TabType
            If index < TabTypes.Length AndAlso TabTypes(index) >= TabType.LeftTab Then Return TabTypes(index)
            Return TabType.LeftTab
        End Function
    End Class

End Namespace
