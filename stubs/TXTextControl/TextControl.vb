' Stand-in for the outside TX Text Control library (namespace TXTextControl), which cannot be had
' (see README.md). Written from the program's own calls.

Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Namespace TXTextControl

    ''' <summary>
    ''' A word-processing control: it holds a formatted text (fonts, colours, alignment, tab stops,
    ''' tables, pictures, targets, a header with the page number), lays it out on pages of the set
    ''' size and margins, shows it in page or continuous view at a zoom, lets the user select and edit
    ''' it (keys, mouse, clipboard, undo), loads and saves it as RTF or plain text and prints it.
    ''' Document sizes are in twips, page sizes and margins in hundredths of an inch.
    ''' </summary>
    Public Class TextControl
        Inherits ScrollableControl

        Private Const ScreenDpi As Single = 96
        Friend ReadOnly Body As New DocumentBody
        Private _layout As LayoutResult
        Private _pageSize As New PageSize(850, 1100)
        Private _pageMargins As New PageMargins(100, 100, 100, 100)
        Private _landscape As Boolean
        Private _viewMode As ViewMode = ViewMode.PageView
        Private _zoom As Integer = 100
        Private _dragging As Boolean
        Private _lastFind As String = ""
        Private _printedPage As Integer

        Public Event Changed As EventHandler
        Public Event Zoomed As EventHandler
        Public Event InputPositionChanged As EventHandler
        Public Event PageFormatChanged As EventHandler
        Public Shadows Event VScroll As EventHandler
        Public Event ImageRightClicked As EventHandler(Of ImageEventArgs)
        Public Event ImageDoubleClicked As EventHandler(Of ImageEventArgs)

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            AutoScroll = True
            TabStop = True
            BackColor = Color.White
            Cursor = Cursors.IBeam
            _pageMargins.Owner = Me
            Selection = New Selection(Body)
            Tables = New TableCollection(Me)
            Images = New ImageCollection(Me)
            DocumentTargets = New DocumentTargetCollection(Me)
            HeadersAndFooters = New HeaderFooterCollection(Me)
            Body.Changed = AddressOf OnBodyChanged
            Body.SelectionMoved = AddressOf OnSelectionMoved
        End Sub

        Public ReadOnly Property Selection As Selection
        Public ReadOnly Property Tables As TableCollection
        Public ReadOnly Property Images As ImageCollection
        Public ReadOnly Property DocumentTargets As DocumentTargetCollection
        Public ReadOnly Property HeadersAndFooters As HeaderFooterCollection
        Public Property RulerBar As RulerBar
        ''' <summary>Whether target markers are wanted on screen (none are drawn).</summary>
        Public Property DocumentTargetMarkers As Boolean = True

#Region "Document state"

        Private Sub OnBodyChanged()
            NoteLayoutChange()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Private Sub OnSelectionMoved()
            Invalidate()
            RaiseEvent InputPositionChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub NoteLayoutChange()
            _layout = Nothing
            Invalidate()
        End Sub

        Friend Sub OnPageFormatChanged()
            NoteLayoutChange()
            RaiseEvent PageFormatChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Page width and height in twips, turned for landscape.</summary>
        Private Function PageTwips() As Size
            Dim w As Integer = _pageSize.Width
            Dim h As Integer = _pageSize.Height
            If _landscape Then
                w = _pageSize.Height
                h = _pageSize.Width
            End If
            Return New Size(CInt(w * 14.4), CInt(h * 14.4))
        End Function

        Private Function MarginTwips() As Integer()
            Dim m As PageMargins = _pageMargins
            Return New Integer() {CInt(m.Left * 14.4), CInt(m.Top * 14.4), CInt(m.Right * 14.4), CInt(m.Bottom * 14.4)}
        End Function

        ''' <summary>Width between the margins, in twips.</summary>
        Friend ReadOnly Property TextWidth As Integer
            Get
                Dim m As Integer() = MarginTwips()
                Return Math.Max(1440, PageTwips().Width - m(0) - m(2))
            End Get
        End Property

        Friend Function EnsureLayout() As LayoutResult
            If _layout Is Nothing Then
                Dim page As Size = PageTwips()
                Dim header As HeaderFooter = HeadersAndFooters.Header
                _layout = Layouter.Run(Body, page.Width, page.Height, MarginTwips(), If(header Is Nothing, Nothing, header.Body), Tables.GridLines)
                UpdateScrollSize()
            End If
            Return _layout
        End Function

        Friend Function LineOf(pos As Integer) As LayoutLine
            Dim lay As LayoutResult = EnsureLayout()
            Return lay.Lines(lay.LineIndexAt(pos))
        End Function

        Friend Function LocationOf(pos As Integer) As Point
            Dim line As LayoutLine = LineOf(pos)
            Return New Point(line.X(Math.Max(0, Math.Min(pos - line.Start, line.X.Length - 1))), line.Y)
        End Function

        Public Property PageSize As PageSize
            Get
                Return _pageSize
            End Get
            Set(value As PageSize)
                _pageSize = value
                OnPageFormatChanged()
            End Set
        End Property

        Public Property PageMargins As PageMargins
            Get
                Return _pageMargins
            End Get
            Set(value As PageMargins)
                _pageMargins = value
                value.Owner = Me
                OnPageFormatChanged()
            End Set
        End Property

        Public Property Landscape As Boolean
            Get
                Return _landscape
            End Get
            Set(value As Boolean)
                _landscape = value
                OnPageFormatChanged()
            End Set
        End Property

        Public Property ViewMode As ViewMode
            Get
                Return _viewMode
            End Get
            Set(value As ViewMode)
                _viewMode = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Zoom in percent, from 10 to 400.</summary>
        Public Property ZoomFactor As Integer
            Get
                Return _zoom
            End Get
            Set(value As Integer)
                _zoom = Math.Max(10, Math.Min(400, value))
                UpdateScrollSize()
                Invalidate()
                RaiseEvent Zoomed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Screen pixels per twip.</summary>
        Private ReadOnly Property PixelsPerTwip As Single
            Get
                Return _zoom / 100.0F * ScreenDpi / 1440.0F
            End Get
        End Property

        Private Sub UpdateScrollSize()
            If _layout Is Nothing Then Return
            Dim size As New Size(CInt(_layout.PageWidth * PixelsPerTwip) + 20, CInt(_layout.Pages.Count * _layout.Stride * PixelsPerTwip) + 20)
            If AutoScrollMinSize <> size Then AutoScrollMinSize = size
        End Sub

        ''' <summary>Top left corner of the view, in twips.</summary>
        Public Property ScrollLocation As Point
            Get
                Return New Point(CInt(-AutoScrollPosition.X / PixelsPerTwip), CInt(-AutoScrollPosition.Y / PixelsPerTwip))
            End Get
            Set(value As Point)
                EnsureLayout()
                AutoScrollPosition = New Point(CInt(Math.Max(0, value.X) * PixelsPerTwip), CInt(Math.Max(0, value.Y) * PixelsPerTwip))
                Invalidate()
                RaiseEvent VScroll(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>The caret. Set from a page and line, it goes to that line's start plus the
        ''' column.</summary>
        Public Property InputPosition As InputPosition
            Get
                Return New InputPosition(Me, Body.Caret)
            End Get
            Set(value As InputPosition)
                Dim pos As Integer = value.TextPosition
                If pos < 0 Then
                    Dim lay As LayoutResult = EnsureLayout()
                    Dim page As Integer = Math.Max(1, Math.Min(value.Page, lay.Pages.Count))
                    Dim onPage As List(Of LayoutLine) = lay.Lines.FindAll(Function(l) l.Page = page)
                    Dim line As LayoutLine = If(onPage.Count = 0, lay.Lines(lay.Lines.Count - 1), onPage(Math.Max(0, Math.Min(value.Line, onPage.Count) - 1)))
                    pos = line.Start + Math.Max(0, Math.Min(value.Column, line.Count))
                End If
                Body.SetSelection(pos, 0)
            End Set
        End Property

        Public ReadOnly Property Pages As Integer
            Get
                Return EnsureLayout().Pages.Count
            End Get
        End Property

        Public Function GetPages() As PageCollection
            Return New PageCollection(EnsureLayout().Pages)
        End Function

        Public ReadOnly Property Lines As LineCollection
            Get
                Return New LineCollection(EnsureLayout())
            End Get
        End Property

        Public Property AllowUndo As Boolean
            Get
                Return Body.AllowUndo
            End Get
            Set(value As Boolean)
                Body.AllowUndo = value
                If Not value Then Body.ClearUndo()
            End Set
        End Property

        Public ReadOnly Property CanUndo As Boolean
            Get
                Return Body.CanUndo
            End Get
        End Property

        Public ReadOnly Property CanRedo As Boolean
            Get
                Return Body.CanRedo
            End Get
        End Property

        Public ReadOnly Property UndoActionName As String
            Get
                Return Body.UndoName
            End Get
        End Property

        Public ReadOnly Property RedoActionName As String
            Get
                Return Body.RedoName
            End Get
        End Property

        Public ReadOnly Property CanCopy As Boolean
            Get
                Return Body.SelLength > 0
            End Get
        End Property

        Public ReadOnly Property CanPaste As Boolean
            Get
                Return Clipboard.ContainsText() OrElse Clipboard.ContainsImage() OrElse Clipboard.ContainsData(DataFormats.Rtf)
            End Get
        End Property

#End Region

#Region "Editing"

        Public Overloads Sub [Select](start As Integer, length As Integer)
            Body.SetSelection(start, length)
        End Sub

        Public Sub SelectAll()
            Body.SetSelection(0, Body.Count)
        End Sub

        ''' <summary>Deletes the selected text.</summary>
        Public Sub Clear()
            Dim s As Integer = Body.SelStart
            Body.Edit("Delete", Sub() Body.DeleteRange(s, Body.SelLength))
            Body.SetSelection(s, 0)
        End Sub

        Public Sub Undo()
            Body.Undo()
        End Sub

        Public Sub Redo()
            Body.Redo()
        End Sub

        ''' <summary>Copies the selection as RTF and plain text, and a selected picture as a bitmap.</summary>
        Public Sub Copy()
            If Body.SelLength = 0 Then Return
            Dim data As New DataObject
            data.SetData(DataFormats.Rtf, RtfWriter.Write(Body, Body.SelStart, Body.SelLength, Nothing, Nothing))
            data.SetData(DataFormats.UnicodeText, Body.GetText(Body.SelStart, Body.SelLength))
            Dim image As Image = Images.GetItem()
            If image IsNot Nothing AndAlso image.Picture IsNot Nothing Then data.SetImage(New Bitmap(image.Picture))
            Clipboard.SetDataObject(data, True)
        End Sub

        Public Sub Cut()
            If Body.SelLength = 0 Then Return
            Copy()
            Clear()
        End Sub

        Public Sub Paste()
            If Clipboard.ContainsData(DataFormats.Rtf) Then
                InsertRtf(CStr(Clipboard.GetData(DataFormats.Rtf)), "Paste")
            ElseIf Clipboard.ContainsText() Then
                Body.ReplaceSelection(Clipboard.GetText(), "Paste")
            ElseIf Clipboard.ContainsImage() Then
                Dim image As New Image()
                image.SetPicture(Clipboard.GetImage(), Nothing)
                Images.Add(image, -1)
            End If
            EnsureCaretVisible()
        End Sub

        ''' <summary>Ties what the reader made (pictures, targets) to this control's text.</summary>
        Private Sub Adopt(glyphs As List(Of Glyph), intoCell As Boolean)
            For Each g As Glyph In glyphs
                If TypeOf g.Obj Is Image Then
                    DirectCast(g.Obj, Image).Body = Body
                    DirectCast(g.Obj, Image).Glyph = g
                End If
                If g.Targets IsNot Nothing Then
                    For Each t As DocumentTarget In g.Targets
                        t.Body = Body
                        t.Glyph = g
                    Next
                End If
                ' A cell holds no paragraphs or tables of its own.
                If intoCell AndAlso g.IsMark Then
                    g.Ch = Glyph.LineBreak
                    g.Obj = Nothing
                End If
            Next
        End Sub

        Private Sub InsertRtf(rtf As String, name As String)
            Dim r As RtfReader = RtfReader.Read(rtf, Me)
            Dim s As Integer = Body.SelStart
            Adopt(r.Body, Body.CellAt(s) IsNot Nothing)
            Body.Edit(name, Sub()
                                Body.DeleteRange(s, Body.SelLength)
                                Body.InsertGlyphs(s, r.Body)
                            End Sub)
            Body.SetSelection(s + r.Body.Count, 0)
        End Sub

        ''' <summary>Empties the text and the header.</summary>
        Public Sub ResetContents()
            Body.Reset()
            HeadersAndFooters.Header = Nothing
            NoteLayoutChange()
        End Sub

        Public Sub Load(path As String, type As StreamType)
            Dim text As String = IO.File.ReadAllText(path, System.Text.Encoding.Default)
            ResetContents()
            If type = StreamType.PlainText Then
                Body.Edit("", Sub() Body.InsertText(0, text, Body.InputFormat))
            Else
                ' Every type other than PlainText is parsed as RTF in this stub, so a file in TX
                ' Text Control's own internal binary format is read as RTF text.
                Dim r As RtfReader = RtfReader.Read(text, Me)
                Adopt(r.Body, False)
                Body.Edit("", Sub() Body.InsertGlyphs(0, r.Body))
                Body.EndPara = r.EndPara
                If r.PaperWidth > 0 AndAlso r.PaperHeight > 0 Then _pageSize = New PageSize(r.PaperWidth, r.PaperHeight)
                If Array.Exists(r.Margins, Function(m) m > 0) Then
                    _pageMargins = New PageMargins(r.Margins(0), r.Margins(1), r.Margins(2), r.Margins(3)) With {.Owner = Me}
                End If
                _landscape = r.Landscape
                If r.HasHeader Then
                    HeadersAndFooters.Header = New HeaderFooter(Me)
                    HeadersAndFooters.Header.Body.Edit("", Sub() HeadersAndFooters.Header.Body.InsertGlyphs(0, r.Header))
                End If
            End If
            Body.ClearUndo()
            Body.SetSelection(0, 0)
            OnPageFormatChanged()
        End Sub

        ''' <summary>Adds a file's text at the end; the caret goes to the end.</summary>
        Public Sub Append(path As String, type As StreamType, settings As AppendSettings)
            Dim text As String = IO.File.ReadAllText(path, System.Text.Encoding.Default)
            Body.SetSelection(Body.Count, 0)
            If type = StreamType.PlainText Then
                Body.ReplaceSelection(text, "Insert")
            Else
                InsertRtf(text, "Insert")
            End If
        End Sub

        ''' <summary>Saves as plain text, or as RTF (the internal format too); settings say where
        ''' pictures saved by reference go.</summary>
        Public Sub Save(path As String, type As StreamType, Optional settings As SaveSettings = Nothing)
            If type = StreamType.PlainText Then
                IO.File.WriteAllText(path, Body.GetText(0, Body.Count), System.Text.Encoding.Default)
            Else
                ' Every type other than PlainText is written as ASCII RTF here; TX Text Control
                ' writes its own binary format for the internal format.
                IO.File.WriteAllText(path, RtfWriter.Write(Body, 0, Body.Count, Me, settings), System.Text.Encoding.ASCII)
            End If
        End Sub

        ''' <summary>Text of the glyphs, one character each, for searching.</summary>
        Private Function GlyphText() As String
            Dim sb As New System.Text.StringBuilder(Body.Count)
            For Each g As Glyph In Body.Glyphs
                sb.Append(g.Ch)
            Next
            Return sb.ToString()
        End Function

        ''' <summary>Asks for a text and selects its next occurrence after the selection.</summary>
        Public Sub Find()
            ' This stub asks for the text with a plain InputBox and reports a miss in a
            ' MessageBox; TX Text Control's Find opens its own built-in find dialog instead.
            Dim what As String = InputBox("Find what:", "Find", _lastFind)
            If what = "" Then Return
            _lastFind = what
            Dim text As String = GlyphText()
            Dim p As Integer = text.IndexOf(what, Math.Min(Body.SelStart + Body.SelLength, text.Length), StringComparison.CurrentCultureIgnoreCase)
            If p < 0 Then p = text.IndexOf(what, StringComparison.CurrentCultureIgnoreCase)
            If p < 0 Then
                MessageBox.Show(Me, "'" & what & "' was not found.", "Find")
                Return
            End If
            Body.SetSelection(p, what.Length)
            EnsureCaretVisible()
        End Sub

        ''' <summary>Asks for a text and its replacement and replaces every occurrence.</summary>
        Public Sub Replace()
            ' This stub asks for the search text and its replacement in two InputBoxes and
            ' replaces every match at once; TX Text Control's Replace opens its own built-in
            ' replace dialog instead.
            Dim what As String = InputBox("Find what:", "Replace", _lastFind)
            If what = "" Then Return
            _lastFind = what
            Dim replacement As String = InputBox("Replace with:", "Replace", "")
            Dim text As String = GlyphText()
            Dim found As New List(Of Integer)
            Dim p As Integer = text.IndexOf(what, StringComparison.CurrentCultureIgnoreCase)
            While p >= 0
                found.Add(p)
                p = text.IndexOf(what, p + what.Length, StringComparison.CurrentCultureIgnoreCase)
            End While
            Body.Edit("Replace", Sub()
                                     For k As Integer = found.Count - 1 To 0 Step -1
                                         Dim fmt As CharFormat = Body.Glyphs(found(k)).Fmt
                                         Body.DeleteRange(found(k), what.Length)
                                         Body.InsertText(found(k), replacement, fmt)
                                     Next
                                 End Sub)
            Body.SetSelection(0, 0)
        End Sub

        ''' <summary>The font dialog for the selection's characters.</summary>
        Public Function FontDialog() As DialogResult
            Using dlg As New System.Windows.Forms.FontDialog With {.ShowColor = True}
                Dim f As CharFormat = Body.InputFormat
                dlg.Font = New Font(f.FontName, f.Size / 20.0F, f.Font.Style)
                dlg.Color = f.Color
                Dim result As DialogResult = dlg.ShowDialog(Me)
                If result = DialogResult.OK Then
                    Dim chosen As Font = dlg.Font
                    Dim color As Color = dlg.Color
                    Body.ApplyCharFormat(Function(c) c.Modify(chosen.Name, CInt(chosen.SizeInPoints * 20), chosen.Bold, chosen.Italic, chosen.Underline, color))
                End If
                Return result
            End Using
        End Function

        ''' <summary>The page setup dialog for paper size, margins and orientation.</summary>
        Public Function SectionFormatDialog(section As Integer) As DialogResult
            ' The section argument is never read. The one page format of the whole text is shown
            ' and set here, while TX Text Control keeps a page format for each section.
            Dim settings As New PageSettings With {
                .PaperSize = New PaperSize("Custom", _pageSize.Width, _pageSize.Height),
                .Margins = New Margins(_pageMargins.Left, _pageMargins.Right, _pageMargins.Top, _pageMargins.Bottom),
                .Landscape = _landscape}
            Using dlg As New PageSetupDialog With {.PageSettings = settings}
                Dim result As DialogResult = dlg.ShowDialog(Me)
                If result = DialogResult.OK Then
                    _pageSize = New PageSize(settings.PaperSize.Width, settings.PaperSize.Height)
                    _pageMargins = New PageMargins(settings.Margins.Left, settings.Margins.Top, settings.Margins.Right, settings.Margins.Bottom) With {.Owner = Me}
                    _landscape = settings.Landscape
                    OnPageFormatChanged()
                End If
                Return result
            End Using
        End Function

#End Region

#Region "Printing"

        Public Sub Print(documentName As String)
            PrintOnPaper(documentName)
        End Sub

        Public Sub PrintPreview(documentName As String)
            PaperDocument.ShowPages(Me, documentName, PrintOnPaper(documentName))
        End Sub

        ''' <summary>Prints the pages on the stand-in printer (Printer.vb), which gives them back as pictures.</summary>
        Private Function PrintOnPaper(documentName As String) As List(Of Bitmap)
            Dim paper As Size = PageTwips()
            Using doc As New PaperDocument(documentName, New Size(CInt(paper.Width / 14.4), CInt(paper.Height / 14.4)))
                AddHandler doc.BeginPrint, Sub(sender, e) _printedPage = 0
                AddHandler doc.PrintPage, AddressOf PrintPage
                Return doc.PrintPictures()
            End Using
        End Function

        Private Sub PrintPage(sender As Object, e As PrintPageEventArgs)
            _printedPage += 1
            Dim lay As LayoutResult = EnsureLayout()
            Dim g As Graphics = e.Graphics
            Dim top As Integer = (_printedPage - 1) * lay.Stride
            g.PageUnit = GraphicsUnit.Pixel
            g.ScaleTransform(g.DpiX / 1440.0F, g.DpiY / 1440.0F)
            g.TranslateTransform(-e.PageSettings.HardMarginX * 14.4F, -e.PageSettings.HardMarginY * 14.4F - top)
            DrawHeader(g, lay, _printedPage)
            DrawContent(g, lay, top, top + lay.PageHeight, False)
            e.HasMorePages = _printedPage < lay.Pages.Count
        End Sub

#End Region

#Region "Painting"

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim lay As LayoutResult = EnsureLayout()
            Dim g As Graphics = e.Graphics
            Dim pageView As Boolean = _viewMode <> ViewMode.Normal
            g.Clear(If(pageView, Color.Gainsboro, BackColor))
            g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
            g.ScaleTransform(PixelsPerTwip, PixelsPerTwip)
            Dim top As Integer = CInt(-AutoScrollPosition.Y / PixelsPerTwip)
            Dim bottom As Integer = top + CInt(ClientSize.Height / PixelsPerTwip) + 1
            If pageView Then
                Using border As New Pen(Color.Gray, 1 / PixelsPerTwip)
                    For p As Integer = Math.Max(1, top \ lay.Stride + 1) To Math.Min(lay.Pages.Count, bottom \ lay.Stride + 1)
                        Dim y As Integer = (p - 1) * lay.Stride
                        g.FillRectangle(Brushes.White, 0, y, lay.PageWidth, lay.PageHeight)
                        g.DrawRectangle(border, 0, y, lay.PageWidth, lay.PageHeight)
                        DrawHeader(g, lay, p)
                    Next
                End Using
            End If
            DrawContent(g, lay, top, bottom, True)
            MyBase.OnPaint(e)
        End Sub

        Private Sub DrawHeader(g As Graphics, lay As LayoutResult, page As Integer)
            Dim header As HeaderFooter = HeadersAndFooters.Header
            If header Is Nothing Then Return
            Dim state As GraphicsState = g.Save()
            g.TranslateTransform(0, (page - 1) * lay.Stride + lay.HeaderTop)
            For Each line As LayoutLine In lay.HeaderLines
                DrawLine(g, header.Body, line, page)
            Next
            g.Restore(state)
        End Sub

        ''' <summary>Draws cells, selection, text and caret of the lines between top and bottom.</summary>
        Private Sub DrawContent(g As Graphics, lay As LayoutResult, top As Integer, bottom As Integer, interactive As Boolean)
            Dim pixel As Single = 1440.0F / ScreenDpi
            For Each cell As LayoutCell In lay.Cells
                If cell.Box.Bottom < top OrElse cell.Box.Top > bottom Then Continue For
                Dim f As TableCellFormat = cell.Format
                If f.BackColor.A > 0 Then
                    Using b As New SolidBrush(f.BackColor)
                        g.FillRectangle(b, cell.Box)
                    End Using
                End If
                Dim r As Rectangle = cell.Box
                Dim ends As Point()() = {
                    New Point() {New Point(r.Left, r.Top), New Point(r.Left, r.Bottom)},
                    New Point() {New Point(r.Left, r.Top), New Point(r.Right, r.Top)},
                    New Point() {New Point(r.Right, r.Top), New Point(r.Right, r.Bottom)},
                    New Point() {New Point(r.Left, r.Bottom), New Point(r.Right, r.Bottom)}}
                For side As Integer = 0 To 3
                    Dim width As Integer = f.BorderWidth(side)
                    Dim color As Color = f.BorderColor(side)
                    If width > 0 AndAlso color.A > 0 Then
                        Using pen As New Pen(color, Math.Max(width, pixel))
                            g.DrawLine(pen, ends(side)(0), ends(side)(1))
                        End Using
                    ElseIf width = 0 AndAlso cell.Grid AndAlso interactive Then
                        Using pen As New Pen(Color.LightGray, pixel)
                            g.DrawLine(pen, ends(side)(0), ends(side)(1))
                        End Using
                    End If
                Next
            Next
            For Each line As LayoutLine In lay.Lines
                If line.Y + line.Height >= top AndAlso line.Y <= bottom AndAlso line.Right > line.Left Then DrawLine(g, Body, line, line.Page)
            Next
            If interactive Then
                Using highlight As New SolidBrush(Color.FromArgb(90, 51, 153, 255))
                    For Each range As Integer() In Body.Ranges()
                        If range(1) = 0 Then Continue For
                        For Each line As LayoutLine In lay.Lines
                            Dim a As Integer = Math.Max(range(0), line.Start) - line.Start
                            Dim b As Integer = Math.Min(range(0) + range(1), line.Start + line.Count) - line.Start
                            If b > a AndAlso line.Y + line.Height >= top AndAlso line.Y <= bottom Then
                                g.FillRectangle(highlight, line.X(a), line.Y, Math.Max(line.X(b) - line.X(a), CInt(pixel * 3)), line.Height)
                            End If
                        Next
                    Next
                End Using
            End If
            If interactive AndAlso Focused AndAlso Body.SelLength = 0 Then
                Dim line As LayoutLine = lay.Lines(lay.LineIndexAt(Body.Caret))
                Dim x As Integer = LocationOf(Body.Caret).X
                Using pen As New Pen(Color.Black, pixel * 1.5F)
                    g.DrawLine(pen, x, line.Y, x, line.Y + line.Height)
                End Using
            End If
        End Sub

        ''' <summary>Draws a line's text in runs of one format, its pictures and page numbers.</summary>
        Private Sub DrawLine(g As Graphics, body As DocumentBody, line As LayoutLine, page As Integer)
            Dim baseline As Integer = line.Y + line.Ascent
            Dim k As Integer = 0
            While k < line.Count
                Dim glyph As Glyph = body.Glyphs(line.Start + k)
                If glyph.Ch = Glyph.ObjectChar AndAlso glyph.Obj IsNot Nothing Then
                    Dim size As Size = Layouter.ObjectSize(glyph)
                    Dim box As New Rectangle(line.X(k), baseline - size.Height, size.Width, size.Height)
                    If TypeOf glyph.Obj Is Image Then
                        Dim picture As System.Drawing.Image = DirectCast(glyph.Obj, Image).Picture
                        If picture IsNot Nothing Then g.DrawImage(picture, box) Else g.DrawRectangle(Pens.Gray, box)
                    ElseIf TypeOf glyph.Obj Is PageNumberField Then
                        DrawText(g, DirectCast(glyph.Obj, PageNumberField).Text(page), glyph.Fmt, line.X(k), line.X(k + 1), baseline)
                    End If
                    k += 1
                ElseIf AscW(glyph.Ch) < 32 Then
                    k += 1
                Else
                    Dim j As Integer = k
                    Dim run As New System.Text.StringBuilder
                    While j < line.Count
                        Dim other As Glyph = body.Glyphs(line.Start + j)
                        If other.Fmt IsNot glyph.Fmt OrElse AscW(other.Ch) < 32 OrElse other.Ch = Glyph.ObjectChar Then Exit While
                        run.Append(other.Ch)
                        j += 1
                    End While
                    DrawText(g, run.ToString(), glyph.Fmt, line.X(k), line.X(j), baseline)
                    k = j
                End If
            End While
        End Sub

        Private Shared Sub DrawText(g As Graphics, text As String, fmt As CharFormat, x As Integer, xEnd As Integer, baseline As Integer)
            Using brush As New SolidBrush(fmt.Color)
                g.DrawString(text, fmt.Font, brush, x, baseline - fmt.Ascent, CharFormat.Typographic)
                If fmt.Underline Then g.FillRectangle(brush, x, baseline + fmt.Size \ 10, xEnd - x, Math.Max(fmt.Size \ 20, 10))
            End Using
        End Sub

#End Region

#Region "Mouse and keys"

        ''' <summary>The text position nearest to a point of the control.</summary>
        Private Function PositionAt(client As Point) As Integer
            Dim lay As LayoutResult = EnsureLayout()
            Dim x As Integer = CInt((client.X - AutoScrollPosition.X) / PixelsPerTwip)
            Dim y As Integer = CInt((client.Y - AutoScrollPosition.Y) / PixelsPerTwip)
            Dim best As LayoutLine = lay.Lines(0)
            Dim bestDistance As Long = Long.MaxValue
            For Each line As LayoutLine In lay.Lines
                Dim dy As Long = If(y < line.Y, line.Y - y, If(y >= line.Y + line.Height, y - line.Y - line.Height + 1, 0))
                Dim dx As Long = If(x < line.Left, line.Left - x, If(x > line.Right, x - line.Right, 0))
                If dy * 4 + dx < bestDistance Then
                    best = line
                    bestDistance = dy * 4 + dx
                End If
            Next
            Return PositionInLine(best, x)
        End Function

        Private Function PositionInLine(line As LayoutLine, x As Integer) As Integer
            Dim last As Integer = line.Count
            If last > 0 Then
                Dim ch As Char = Body.Glyphs(line.Start + last - 1).Ch
                If ch = Glyph.ParaMark OrElse ch = Glyph.CellMark OrElse ch = Glyph.LineBreak OrElse ch = Glyph.PageBreak Then last -= 1
            End If
            Dim k As Integer = 0
            While k < last AndAlso x > (line.X(k) + line.X(k + 1)) \ 2
                k += 1
            End While
            Return line.Start + k
        End Function

        ''' <summary>Position of the picture under a point, or -1.</summary>
        Private Function ImageAt(client As Point) As Integer
            Dim p As Integer = PositionAt(client)
            Dim x As Integer = CInt((client.X - AutoScrollPosition.X) / PixelsPerTwip)
            For Each i As Integer In New Integer() {p, p - 1}
                If i >= 0 AndAlso i < Body.Count AndAlso TypeOf Body.Glyphs(i).Obj Is Image Then
                    Dim line As LayoutLine = LineOf(i)
                    Dim k As Integer = i - line.Start
                    If k >= 0 AndAlso k < line.Count AndAlso x >= line.X(k) AndAlso x <= line.X(k + 1) Then Return i
                End If
            Next
            Return -1
        End Function

        Private Sub MoveCaret(target As Integer, extend As Boolean)
            target = Math.Max(0, Math.Min(target, Body.Count))
            Body.MoveTo(If(extend, Body.Anchor, target), target, True)
            EnsureCaretVisible()
        End Sub

        Private Sub EnsureCaretVisible()
            Dim line As LayoutLine = LineOf(Body.Caret)
            Dim loc As Point = LocationOf(Body.Caret)
            Dim view As Point = New Point(-AutoScrollPosition.X, -AutoScrollPosition.Y)
            Dim x As Integer = CInt(loc.X * PixelsPerTwip)
            Dim y As Integer = CInt(line.Y * PixelsPerTwip)
            Dim h As Integer = CInt(line.Height * PixelsPerTwip)
            If y < view.Y Then view.Y = y
            If y + h > view.Y + ClientSize.Height Then view.Y = y + h - ClientSize.Height
            If x < view.X Then view.X = Math.Max(0, x - 20)
            If x > view.X + ClientSize.Width Then view.X = x - ClientSize.Width + 20
            AutoScrollPosition = view
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            Dim image As Integer = ImageAt(e.Location)
            If image >= 0 Then
                Body.SetSelection(image, 1)
                ' The arguments are built empty, so a handler cannot learn from them which picture
                ' was clicked; TX Text Control's image event arguments carry the picture.
                If e.Button = MouseButtons.Right Then RaiseEvent ImageRightClicked(Me, New ImageEventArgs())
                Return
            End If
            If e.Button <> MouseButtons.Left Then Return
            MoveCaret(PositionAt(e.Location), (ModifierKeys And Keys.Shift) <> 0)
            _dragging = True
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If _dragging Then Body.MoveTo(Body.Anchor, PositionAt(e.Location), True)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            _dragging = False
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            If ImageAt(e.Location) >= 0 Then
                ' As with the right click, the arguments name no picture here, unlike TX Text
                ' Control's.
                RaiseEvent ImageDoubleClicked(Me, New ImageEventArgs())
                Return
            End If
            ' Selects the word under the caret.
            Dim s As Integer = Body.Caret
            Dim t As Integer = s
            While s > 0 AndAlso Char.IsLetterOrDigit(Body.Glyphs(s - 1).Ch)
                s -= 1
            End While
            While t < Body.Count AndAlso Char.IsLetterOrDigit(Body.Glyphs(t).Ch)
                t += 1
            End While
            Body.MoveTo(s, t, True)
        End Sub

        ''' <summary>With Ctrl the wheel zooms; otherwise it scrolls.</summary>
        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            If (ModifierKeys And Keys.Control) <> 0 Then
                ZoomFactor += If(e.Delta > 0, 10, -10)
            Else
                MyBase.OnMouseWheel(e)
                Invalidate()
                RaiseEvent VScroll(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Overrides Sub OnScroll(se As ScrollEventArgs)
            MyBase.OnScroll(se)
            Invalidate()
            If se.ScrollOrientation = ScrollOrientation.VerticalScroll Then RaiseEvent VScroll(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.Home, Keys.End, Keys.PageUp, Keys.PageDown, Keys.Tab, Keys.Enter
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            Dim caret As Integer = Body.Caret
            Dim collapse As Boolean = Not e.Shift AndAlso Body.SelLength > 0
            e.Handled = True
            Select Case e.KeyCode
                Case Keys.Left
                    MoveCaret(If(collapse, Body.SelStart, caret - 1), e.Shift)
                Case Keys.Right
                    MoveCaret(If(collapse, Body.SelStart + Body.SelLength, caret + 1), e.Shift)
                Case Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown
                    Dim lay As LayoutResult = EnsureLayout()
                    Dim steps As Integer = 1
                    If e.KeyCode = Keys.PageUp OrElse e.KeyCode = Keys.PageDown Then steps = Math.Max(1, CInt(ClientSize.Height / PixelsPerTwip / Math.Max(1, LineOf(caret).Height)))
                    If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.PageUp Then steps = -steps
                    Dim target As Integer = Math.Max(0, Math.Min(lay.Lines.Count - 1, lay.LineIndexAt(caret) + steps))
                    MoveCaret(PositionInLine(lay.Lines(target), LocationOf(caret).X), e.Shift)
                Case Keys.Home
                    MoveCaret(If(e.Control, 0, LineOf(caret).Start), e.Shift)
                Case Keys.End
                    Dim line As LayoutLine = LineOf(caret)
                    MoveCaret(If(e.Control, Body.Count, PositionInLine(line, Integer.MaxValue)), e.Shift)
                Case Keys.Delete, Keys.Back
                    If Body.SelLength = 0 Then
                        Dim p As Integer = If(e.KeyCode = Keys.Delete, caret, caret - 1)
                        If p < 0 OrElse p >= Body.Count Then Return
                        Body.SetSelection(p, 1)
                    End If
                    Clear()
                    EnsureCaretVisible()
                Case Else
                    e.Handled = False
                    If Not e.Control Then Return
                    e.Handled = True
                    Select Case e.KeyCode
                        Case Keys.A : SelectAll()
                        Case Keys.C, Keys.Insert : Copy()
                        Case Keys.X : Cut()
                        Case Keys.V : Paste()
                        Case Keys.Z : Undo()
                        Case Keys.Y : Redo()
                        Case Else : e.Handled = False
                    End Select
            End Select
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled Then Return
            Dim ch As Char = e.KeyChar
            If AscW(ch) >= 32 OrElse ch = ControlChars.Cr OrElse ch = ControlChars.Tab Then
                Body.ReplaceSelection(If(ch = ControlChars.Cr, vbLf, CStr(ch)), "Typing")
                EnsureCaretVisible()
                e.Handled = True
            End If
        End Sub

#End Region

    End Class

End Namespace
