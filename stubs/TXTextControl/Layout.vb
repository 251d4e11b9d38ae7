' Stand-in for the outside TX Text Control library (namespace TXTextControl), which cannot be had
' (see README.md). Written from the program's own calls.

Namespace TXTextControl

    ''' <summary>A laid-out line: glyphs Start to Start + Count - 1 at the X positions (twips, one
    ''' more than Count), its top Y on the whole stack of pages, and its page.</summary>
    Friend Class LayoutLine
        Public Start As Integer
        Public Count As Integer
        Public X As Integer()
        Public Y As Integer
        Public Height As Integer
        Public Ascent As Integer
        Public Page As Integer
        Public LineOnPage As Integer
        Public Left As Integer
        Public Right As Integer
        Public TextEnd As Integer
        Public ForcePage As Boolean

        Public Function ToLine() As Line
            Return New Line(Start + 1, Count, New Rectangle(X(0), Y, TextEnd - X(0), Height))
        End Function
    End Class

    ''' <summary>A table cell's box and format, for painting.</summary>
    Friend Class LayoutCell
        Public Box As Rectangle
        Public Format As TableCellFormat
        Public Grid As Boolean
    End Class

    Friend Class LayoutResult
        Public ReadOnly Lines As New List(Of LayoutLine)
        Public ReadOnly Cells As New List(Of LayoutCell)
        Public ReadOnly Pages As New List(Of Page)
        Public HeaderLines As New List(Of LayoutLine)
        Public PageWidth As Integer
        Public PageHeight As Integer
        ''' <summary>Distance from one page top to the next: the page and a 1 cm gap.</summary>
        Public Stride As Integer
        Public HeaderTop As Integer

        ''' <summary>Index of the line holding a text position.</summary>
        Public Function LineIndexAt(pos As Integer) As Integer
            Dim lo As Integer = 0
            Dim hi As Integer = Lines.Count - 1
            While lo < hi
                Dim mid As Integer = (lo + hi + 1) \ 2
                If Lines(mid).Start <= pos Then lo = mid Else hi = mid - 1
            End While
            Return lo
        End Function
    End Class

    ''' <summary>
    ''' Lays a text out on pages (all sizes in twips): paragraphs wrap at the margins and use their
    ''' tab stops (left, right, centred, decimal) and alignment; each table row is kept on one page
    ''' with its cells side by side; a page break character starts a new page.
    ''' </summary>
    Friend Class Layouter
        Public Const PageGap As Integer = 567
        Private Const CellPadX As Integer = 100
        Private Const CellPadY As Integer = 40

        Private ReadOnly _body As DocumentBody
        Private ReadOnly _result As New LayoutResult
        Private ReadOnly _grid As Boolean
        Private _left, _right, _top, _bottom As Integer
        Private _page As Integer = 1
        Private _y As Integer
        Private _lineOnPage As Integer

        Private Sub New(body As DocumentBody, grid As Boolean)
            _body = body
            _grid = grid
        End Sub

        ''' <summary>Margins are {left, top, right, bottom}.</summary>
        Public Shared Function Run(body As DocumentBody, pageWidth As Integer, pageHeight As Integer, margins As Integer(),
                                   header As DocumentBody, grid As Boolean) As LayoutResult
            Dim l As New Layouter(body, grid)
            Dim r As LayoutResult = l._result
            r.PageWidth = pageWidth
            r.PageHeight = pageHeight
            r.Stride = pageHeight + PageGap
            l._left = margins(0)
            l._right = Math.Max(pageWidth - margins(2), margins(0) + 1440)
            l._top = margins(1)
            l._bottom = Math.Max(pageHeight - margins(3), margins(1) + 1440)
            l._y = l._top
            l.LayOutBody()
            If header IsNot Nothing Then
                r.HeaderTop = 144
                Dim hl As New Layouter(header, grid) With {._left = l._left, ._right = l._right, ._top = 0, ._bottom = Integer.MaxValue \ 2}
                hl.LayOutBody()
                r.HeaderLines = hl._result.Lines
            End If
            Return r
        End Function

        Private Sub LayOutBody()
            Dim glyphs As List(Of Glyph) = _body.Glyphs
            Dim n As Integer = glyphs.Count
            Dim i As Integer = 0
            While i < n
                Dim m As Integer = _body.ParagraphEnd(i)
                If m < n AndAlso glyphs(m).Cell IsNot Nothing Then
                    i = LayOutRow(i)
                Else
                    Place(BreakLines(i, Math.Min(m, n - 1), _left, _right, If(m < n, glyphs(m).Para, _body.EndPara)))
                    i = m + 1
                End If
            End While
            ' The place after a final mark or break is an empty line of its own.
            If n = 0 OrElse glyphs(n - 1).IsMark OrElse glyphs(n - 1).Ch = Glyph.PageBreak OrElse glyphs(n - 1).Ch = Glyph.LineBreak Then
                Dim fmt As CharFormat = If(n = 0, _body.InputFormat, glyphs(n - 1).Fmt)
                Dim empty As New LayoutLine With {.Start = n, .Count = 0, .Left = _left, .Right = _right, .Height = fmt.Height, .Ascent = fmt.Ascent}
                empty.X = New Integer() {Aligned(_left, _right, _left, _body.EndPara.Alignment)}
                empty.TextEnd = empty.X(0)
                Place(New List(Of LayoutLine) From {empty})
            End If
            For p As Integer = 1 To _page
                Dim page As Integer = p
                Dim first As LayoutLine = _result.Lines.Find(Function(l) l.Page >= page)
                Dim start As Integer = If(first Is Nothing, n, first.Start)
                _result.Pages.Add(New Page(start + 1, 0))
            Next
            For p As Integer = 0 To _result.Pages.Count - 1
                Dim nextStart As Integer = If(p + 1 < _result.Pages.Count, _result.Pages(p + 1).Start - 1, n)
                _result.Pages(p) = New Page(_result.Pages(p).Start, nextStart - (_result.Pages(p).Start - 1))
            Next
        End Sub

        Private Function PageBottom() As Integer
            Return (_page - 1) * _result.Stride + _bottom
        End Function

        Private Sub NewPage()
            _page += 1
            _y = (_page - 1) * _result.Stride + _top
            _lineOnPage = 0
        End Sub

        Private Sub Place(lines As List(Of LayoutLine))
            For Each line As LayoutLine In lines
                If _y + line.Height > PageBottom() AndAlso _lineOnPage > 0 Then NewPage()
                Shift(line, _y)
                _y += line.Height
                If line.ForcePage Then NewPage()
            Next
        End Sub

        Private Sub Shift(line As LayoutLine, y As Integer)
            line.Y = y
            line.Page = _page
            _lineOnPage += 1
            line.LineOnPage = _lineOnPage
            _result.Lines.Add(line)
        End Sub

        ''' <summary>Lays out one table row starting at glyph i; returns the index after its end.</summary>
        Private Function LayOutRow(i As Integer) As Integer
            Dim glyphs As List(Of Glyph) = _body.Glyphs
            Dim table As Table = glyphs(_body.ParagraphEnd(i)).Cell.Table
            Dim cellLines As New List(Of List(Of LayoutLine))
            Dim boxes As New List(Of Integer())
            Dim formats As New List(Of CellInfo)
            Dim x As Integer = _left
            Dim col As Integer = 0
            Dim rowHeight As Integer = 0
            Dim k As Integer = i
            Dim rowEnd As Integer
            Do
                Dim m As Integer = _body.ParagraphEnd(k)
                If m >= glyphs.Count Then Exit Do
                Dim info As CellInfo = glyphs(m).Cell
                Dim w As Integer = 0
                For c As Integer = col To col + info.Span - 1
                    w += If(c < table.Widths.Count, table.Widths(c), 1440)
                Next
                col += info.Span
                Dim lines As List(Of LayoutLine)
                If w > 2 * CellPadX Then
                    lines = BreakLines(k, m, x + CellPadX, x + w - CellPadX, glyphs(m).Para)
                Else
                    ' A column too narrow to show anything keeps its text in one empty line.
                    Dim hidden As New LayoutLine With {.Start = k, .Count = m - k + 1, .Left = x, .Right = x}
                    hidden.X = New Integer(m - k + 1) {}
                    For t As Integer = 0 To hidden.X.Length - 1
                        hidden.X(t) = x
                    Next
                    hidden.TextEnd = x
                    lines = New List(Of LayoutLine) From {hidden}
                End If
                Dim h As Integer = 0
                For Each line As LayoutLine In lines
                    h += line.Height
                Next
                rowHeight = Math.Max(rowHeight, h + If(w > 2 * CellPadX, 2 * CellPadY, 0))
                cellLines.Add(lines)
                boxes.Add(New Integer() {x, w, h})
                formats.Add(info)
                x += w
                k = m + 1
                rowEnd = m
            Loop Until glyphs(rowEnd).Ch = Glyph.ParaMark
            rowHeight = Math.Max(rowHeight, glyphs(rowEnd).Cell.MinimumHeight)
            If _y + rowHeight > PageBottom() AndAlso _lineOnPage > 0 Then NewPage()
            For c As Integer = 0 To cellLines.Count - 1
                Dim y As Integer = _y + CellPadY
                If formats(c).Format.VerticalAlignment = VerticalAlignment.Center Then y = _y + (rowHeight - boxes(c)(2)) \ 2
                For Each line As LayoutLine In cellLines(c)
                    line.ForcePage = False
                    Shift(line, y)
                    y += line.Height
                Next
                _result.Cells.Add(New LayoutCell With {.Box = New Rectangle(boxes(c)(0), _y, boxes(c)(1), rowHeight),
                                                       .Format = formats(c).Format, .Grid = _grid})
            Next
            _y += rowHeight
            Return rowEnd + 1
        End Function

        ''' <summary>Breaks glyphs s to e (one paragraph or cell) into lines between left and right.</summary>
        Private Function BreakLines(s As Integer, e As Integer, left As Integer, right As Integer, para As ParaFormat) As List(Of LayoutLine)
            Dim glyphs As List(Of Glyph) = _body.Glyphs
            Dim lines As New List(Of LayoutLine)
            Dim k As Integer = s
            While k <= e
                Dim xs As New List(Of Integer)
                Dim x As Integer = left
                Dim lastSpace As Integer = -1
                Dim j As Integer = k
                Dim ended As Boolean = False
                While j <= e AndAlso Not ended
                    Dim g As Glyph = glyphs(j)
                    Dim w As Integer
                    Select Case g.Ch
                        Case Glyph.ParaMark, Glyph.CellMark, Glyph.LineBreak, Glyph.PageBreak
                            w = 0
                            ended = True
                        Case ControlChars.Tab
                            w = TabWidth(j, e, x, left, para)
                        Case Glyph.ObjectChar
                            w = ObjectSize(g).Width
                        Case Else
                            w = g.Fmt.Width(g.Ch)
                    End Select
                    If Not ended AndAlso x + w > right AndAlso j > k AndAlso g.Ch <> " "c Then
                        If lastSpace >= k AndAlso lastSpace + 1 < j Then
                            j = lastSpace + 1
                            x = xs(j - k)
                            xs.RemoveRange(j - k, xs.Count - (j - k))
                        End If
                        Exit While
                    End If
                    xs.Add(x)
                    x += w
                    If g.Ch = " "c Then lastSpace = j
                    j += 1
                End While
                xs.Add(x)
                Dim line As New LayoutLine With {.Start = k, .Count = j - k, .Left = left, .Right = right, .X = xs.ToArray()}
                line.ForcePage = glyphs(j - 1).Ch = Glyph.PageBreak
                line.TextEnd = left
                For t As Integer = j - 1 To k Step -1
                    Dim ch As Char = glyphs(t).Ch
                    If ch <> " "c AndAlso ch <> Glyph.ParaMark AndAlso ch <> Glyph.CellMark AndAlso ch <> Glyph.LineBreak AndAlso ch <> Glyph.PageBreak Then
                        line.TextEnd = line.X(t - k + 1)
                        Exit For
                    End If
                Next
                For t As Integer = k To j - 1
                    Dim g As Glyph = glyphs(t)
                    If g.Ch = Glyph.ObjectChar Then
                        Dim h As Integer = ObjectSize(g).Height
                        line.Height = Math.Max(line.Height, h)
                        line.Ascent = Math.Max(line.Ascent, h)
                    Else
                        line.Height = Math.Max(line.Height, g.Fmt.Height)
                        line.Ascent = Math.Max(line.Ascent, g.Fmt.Ascent)
                    End If
                Next
                Dim offset As Integer = Aligned(left, right, line.TextEnd, para.Alignment) - left
                If offset > 0 Then
                    For t As Integer = 0 To line.X.Length - 1
                        line.X(t) += offset
                    Next
                    line.TextEnd += offset
                End If
                lines.Add(line)
                k = j
            End While
            Return lines
        End Function

        ''' <summary>Where a line's start goes so that its text, ending at textEnd, has the
        ''' alignment (justified text stays left-aligned).</summary>
        Private Shared Function Aligned(left As Integer, right As Integer, textEnd As Integer, alignment As HorizontalAlignment) As Integer
            Dim free As Integer = Math.Max(0, right - textEnd)
            Select Case alignment
                Case HorizontalAlignment.Right
                    Return left + free
                Case HorizontalAlignment.Center
                    Return left + free \ 2
                Case Else
                    Return left
            End Select
        End Function

        Friend Shared Function ObjectSize(g As Glyph) As Size
            If TypeOf g.Obj Is Image Then Return DirectCast(g.Obj, Image).Size
            Return New Size(g.Fmt.Width("0"c) * 2, g.Fmt.Height)
        End Function

        ''' <summary>Advance of the tab at glyph j: to the next stop after x, set by the stop's kind
        ''' and the text after the tab; past the last stop, to the next half inch.</summary>
        Private Function TabWidth(j As Integer, e As Integer, x As Integer, left As Integer, para As ParaFormat) As Integer
            Dim rel As Integer = x - left
            Dim best As Integer = -1
            For t As Integer = 0 To para.TabPositions.Length - 1
                Dim p As Integer = para.TabPositions(t)
                If p > rel AndAlso (best < 0 OrElse p < para.TabPositions(best)) Then best = t
            Next
            If best < 0 Then Return 720 - rel Mod 720
            Dim target As Integer = left + para.TabPositions(best)
            Select Case para.TabTypeAt(best)
                Case TabType.RightTab
                    target -= SegmentWidth(j + 1, e, False)
                Case TabType.CenterTab
                    target -= SegmentWidth(j + 1, e, False) \ 2
                Case TabType.DecimalTab
                    target -= SegmentWidth(j + 1, e, True)
            End Select
            Return Math.Max(0, target - x)
        End Function

        ''' <summary>Width of the text from glyph j up to the next tab or mark, or up to the decimal
        ''' separator.</summary>
        Private Function SegmentWidth(j As Integer, e As Integer, toDecimal As Boolean) As Integer
            Dim separator As Char = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator(0)
            Dim w As Integer = 0
            For t As Integer = j To e
                Dim g As Glyph = _body.Glyphs(t)
                If g.Ch = ControlChars.Tab OrElse g.IsMark OrElse g.Ch = Glyph.LineBreak OrElse g.Ch = Glyph.PageBreak Then Exit For
                If toDecimal AndAlso g.Ch = separator Then Exit For
                w += If(g.Ch = Glyph.ObjectChar, ObjectSize(g).Width, g.Fmt.Width(g.Ch))
            Next
            Return w
        End Function
    End Class

End Namespace
