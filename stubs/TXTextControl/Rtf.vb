' Stand-in for the outside TX Text Control library (namespace TXTextControl), which cannot be had
' (see README.md). Written from the program's own calls.

Imports System.Text

Namespace TXTextControl

    ''' <summary>
    ''' Writes a text as RTF: paragraphs with alignment and tab stops, character formats, tables
    ''' (\trowd ... \cell ... \row), pictures as PNG, targets as bookmarks, the page setup and the
    ''' header with its page number field.
    ''' </summary>
    Friend Class RtfWriter
        Private ReadOnly _fonts As New List(Of String)
        Private ReadOnly _colors As New List(Of Color)
        Private ReadOnly _out As New StringBuilder
        Private ReadOnly _settings As SaveSettings

        Private Sub New(settings As SaveSettings)
            _settings = settings
        End Sub

        ''' <summary>A range of a body; with owner, also its page setup and header.</summary>
        Public Shared Function Write(body As DocumentBody, start As Integer, length As Integer, owner As TextControl, settings As SaveSettings) As String
            Dim w As New RtfWriter(settings)
            Dim header As String = ""
            If owner IsNot Nothing AndAlso owner.HeadersAndFooters.Header IsNot Nothing Then
                Dim hb As DocumentBody = owner.HeadersAndFooters.Header.Body
                w.WriteRange(hb, 0, hb.Count)
                header = "{\header " & w._out.ToString() & "}" & vbCrLf
                w._out.Clear()
            End If
            w.WriteRange(body, start, start + length)
            Dim doc As New StringBuilder("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl")
            For f As Integer = 0 To w._fonts.Count - 1
                doc.Append("{\f" & f & "\fnil " & w._fonts(f) & ";}")
            Next
            doc.Append("}{\colortbl;")
            For Each c As Color In w._colors
                doc.Append("\red" & c.R & "\green" & c.G & "\blue" & c.B & ";")
            Next
            doc.Append("}" & vbCrLf)
            If owner IsNot Nothing Then
                Dim size As PageSize = owner.PageSize
                Dim m As PageMargins = owner.PageMargins
                doc.Append("\paperw" & Twips(size.Width) & "\paperh" & Twips(size.Height) & "\margl" & Twips(m.Left) & "\margr" & Twips(m.Right) &
                           "\margt" & Twips(m.Top) & "\margb" & Twips(m.Bottom) & If(owner.Landscape, "\landscape", "") & vbCrLf)
            End If
            doc.Append(header).Append(w._out.ToString()).Append("}")
            Return doc.ToString()
        End Function

        Private Shared Function Twips(hundredths As Integer) As Integer
            Return CInt(hundredths * 14.4)
        End Function

        Private Function FontIndex(name As String) As Integer
            If Not _fonts.Contains(name) Then _fonts.Add(name)
            Return _fonts.IndexOf(name)
        End Function

        Private Function ColorIndex(c As Color) As Integer
            Dim plain As Color = Color.FromArgb(c.R, c.G, c.B)
            If Not _colors.Contains(plain) Then _colors.Add(plain)
            Return _colors.IndexOf(plain) + 1
        End Function

        Private Sub WriteRange(body As DocumentBody, s As Integer, e As Integer)
            Dim glyphs As List(Of Glyph) = body.Glyphs
            Dim current As CharFormat = Nothing
            Dim paraStart As Boolean = True
            Dim inRow As Boolean = False
            For i As Integer = s To Math.Min(e, body.Count) - 1
                Dim g As Glyph = glyphs(i)
                If paraStart Then
                    Dim m As Integer = body.ParagraphEnd(i)
                    Dim cell As CellInfo = If(m < body.Count, glyphs(m).Cell, Nothing)
                    If cell IsNot Nothing AndAlso Not inRow AndAlso (i = 0 OrElse glyphs(i - 1).Ch = Glyph.ParaMark) Then
                        Dim rowEnd As Integer = m
                        While glyphs(rowEnd).Ch <> Glyph.ParaMark
                            rowEnd = body.ParagraphEnd(rowEnd + 1)
                        End While
                        If rowEnd < e Then
                            WriteRowDefinition(body, i, rowEnd)
                            inRow = True
                        End If
                    End If
                    WriteParagraphStart(If(m < body.Count, glyphs(m).Para, body.EndPara), inRow)
                    paraStart = False
                End If
                If g.Targets IsNot Nothing Then
                    For Each t As DocumentTarget In g.Targets
                        _out.Append("{\*\bkmkstart " & Escape(t.TargetName) & "}{\*\txtarget\txid" & t.ID & " " & Escape(t.Name) &
                                    "}{\*\bkmkend " & Escape(t.TargetName) & "}")
                    Next
                End If
                If g.Fmt IsNot current Then
                    current = g.Fmt
                    _out.Append("\plain\f" & FontIndex(current.FontName) & "\fs" & current.Size \ 10 & If(current.Bold, "\b", "") &
                                If(current.Italic, "\i", "") & If(current.Underline, "\ul", "") & "\cf" & ColorIndex(current.Color) & " ")
                End If
                Select Case g.Ch
                    Case Glyph.ParaMark
                        _out.Append(If(inRow AndAlso g.Cell IsNot Nothing, "\cell\row", "\par") & vbCrLf)
                        If g.Cell IsNot Nothing Then inRow = False
                        paraStart = True
                    Case Glyph.CellMark
                        _out.Append(If(inRow, "\cell ", "\tab "))
                        paraStart = inRow
                    Case Glyph.LineBreak
                        _out.Append("\line ")
                    Case Glyph.PageBreak
                        _out.Append("\page ")
                    Case ControlChars.Tab
                        _out.Append("\tab ")
                    Case Glyph.ObjectChar
                        If TypeOf g.Obj Is Image Then
                            WritePicture(DirectCast(g.Obj, Image))
                        ElseIf TypeOf g.Obj Is PageNumberField Then
                            _out.Append("{\field{\*\fldinst PAGE}{\fldrslt 1}}")
                        End If
                    Case Else
                        _out.Append(Escape(g.Ch))
                End Select
            Next
        End Sub

        Private Sub WriteParagraphStart(para As ParaFormat, inTable As Boolean)
            _out.Append("\pard" & If(inTable, "\intbl", ""))
            Select Case para.Alignment
                Case HorizontalAlignment.Right
                    _out.Append("\qr")
                Case HorizontalAlignment.Center
                    _out.Append("\qc")
                Case HorizontalAlignment.Justify
                    _out.Append("\qj")
            End Select
            For t As Integer = 0 To para.TabPositions.Length - 1
                If para.TabPositions(t) <= 0 Then Continue For
                Select Case para.TabTypeAt(t)
                    Case TabType.RightTab
                        _out.Append("\tqr")
                    Case TabType.CenterTab
                        _out.Append("\tqc")
                    Case TabType.DecimalTab
                        _out.Append("\tqdec")
                End Select
                _out.Append("\tx" & para.TabPositions(t))
            Next
            _out.Append(" ")
        End Sub

        Private Sub WriteRowDefinition(body As DocumentBody, rowStart As Integer, rowEnd As Integer)
            Dim rowInfo As CellInfo = body.Glyphs(rowEnd).Cell
            Dim table As Table = rowInfo.Table
            _out.Append("\trowd\trgaph100" & If(rowInfo.MinimumHeight > 0, "\trrh" & rowInfo.MinimumHeight, "") &
                        If(rowInfo.IsHeader, "\trhdr", "") & "\txtblid" & table.ID)
            Dim col As Integer = 0
            Dim right As Integer = 0
            Dim i As Integer = rowStart
            Dim m As Integer
            Do
                m = body.ParagraphEnd(i)
                Dim info As CellInfo = body.Glyphs(m).Cell
                Dim f As TableCellFormat = info.Format
                Dim sides As String() = {"l", "t", "r", "b"}
                For side As Integer = 0 To 3
                    If f.BorderWidth(side) > 0 Then
                        _out.Append("\clbrdr" & sides(side) & "\brdrs\brdrw" & f.BorderWidth(side) & "\brdrcf" & ColorIndex(f.BorderColor(side)))
                    End If
                Next
                If f.BackColor.A > 0 Then _out.Append("\clcbpat" & ColorIndex(f.BackColor))
                If f.VerticalAlignment = VerticalAlignment.Center Then _out.Append("\clvertalc")
                If info.Span > 1 Then _out.Append("\txspan" & info.Span)
                For c As Integer = col To col + info.Span - 1
                    right += If(c < table.Widths.Count, table.Widths(c), 1440)
                Next
                col += info.Span
                _out.Append("\cellx" & right)
                i = m + 1
            Loop Until m >= rowEnd
            _out.Append(vbCrLf)
        End Sub

        Private Sub WritePicture(image As Image)
            Dim mode As ImageSaveMode = If(_settings Is Nothing, image.SaveMode, _settings.ModeFor(image))
            If _settings IsNot Nothing AndAlso (mode = ImageSaveMode.SaveAsFileReference OrElse mode = ImageSaveMode.URL) Then
                image.Export(_settings.ImageSavePath)
            End If
            _out.Append("{\pict\pngblip\picwgoal" & image.NaturalSize.Width & "\pichgoal" & image.NaturalSize.Height &
                        "\picscalex" & image.HorizontalScaling & "\picscaley" & image.VerticalScaling & vbCrLf)
            If image.Picture IsNot Nothing Then
                Using bmp As New Bitmap(image.Picture), ms As New IO.MemoryStream
                    bmp.Save(ms, Imaging.ImageFormat.Png)
                    Dim bytes As Byte() = ms.ToArray()
                    For b As Integer = 0 To bytes.Length - 1
                        _out.Append(bytes(b).ToString("x2"))
                        If b Mod 64 = 63 Then _out.Append(vbCrLf)
                    Next
                End Using
            End If
            _out.Append("}")
        End Sub

        Private Shared Function Escape(text As String) As String
            Dim sb As New StringBuilder
            For Each ch As Char In text
                If ch = "\"c OrElse ch = "{"c OrElse ch = "}"c Then
                    sb.Append("\"c).Append(ch)
                ElseIf AscW(ch) > 127 Then
                    sb.Append("\u" & CShort(If(AscW(ch) > 32767, AscW(ch) - 65536, AscW(ch))) & "?")
                ElseIf AscW(ch) >= 32 Then
                    sb.Append(ch)
                End If
            Next
            Return sb.ToString()
        End Function
    End Class

    ''' <summary>
    ''' Reads RTF into glyphs: what the writer writes, and the plain parts (text, fonts, colours,
    ''' paragraphs, tabs, tables, PNG and JPEG pictures) of RTF from elsewhere. Other groups are
    ''' skipped.
    ''' </summary>
    Friend Class RtfReader
        Public ReadOnly Body As New List(Of Glyph)
        Public ReadOnly Header As New List(Of Glyph)
        Public HasHeader As Boolean
        Public EndPara As ParaFormat = ParaFormat.Default
        ''' <summary>Page setup in hundredths of an inch; 0 where the RTF gives none.</summary>
        Public PaperWidth, PaperHeight As Integer
        Public ReadOnly Margins(3) As Integer
        Public Landscape As Boolean

        Private Enum Dest
            Text
            FontTable
            ColorTable
            Skip
            Picture
            Bookmark
            TargetName
            FieldCode
        End Enum

        Private Structure State
            Public Dest As Dest
            Public InHeader As Boolean
            Public Font As Integer
            Public HalfPoints As Integer
            Public Bold As Boolean
            Public Italic As Boolean
            Public Underline As Boolean
            Public ColorIndex As Integer
            Public UnicodeSkip As Integer
        End Structure

        Private ReadOnly _owner As TextControl
        Private ReadOnly _s As String
        Private _i As Integer
        Private _st As State
        Private ReadOnly _stack As New Stack(Of State)
        Private ReadOnly _fonts As New Dictionary(Of Integer, String)
        Private ReadOnly _colors As New List(Of Color)
        Private ReadOnly _rgb(2) As Integer
        Private _colorSet As Boolean
        Private ReadOnly _collect As New StringBuilder
        Private _starred As Boolean
        Private _skipChars As Integer
        Private _skipFieldResult As Boolean
        ' paragraph state
        Private _align As HorizontalAlignment
        Private ReadOnly _tabs As New List(Of Integer)
        Private ReadOnly _tabTypes As New List(Of TabType)
        Private _tabKind As TabType = TabType.LeftTab
        Private _inTable As Boolean
        ' table state
        Private _table As Table
        Private _tableId As Integer
        Private ReadOnly _cellDefs As New List(Of CellInfo)
        Private ReadOnly _cellRights As New List(Of Integer)
        Private _side As Integer = -1
        Private _rowHeight As Integer
        Private _rowHeader As Boolean
        Private _rowCell As Integer
        Private _lastCellMark As Glyph
        ' picture and target state
        Private _picGoal As Size
        Private _picScale As Size
        Private ReadOnly _pending As New List(Of DocumentTarget)
        Private _lastTarget As DocumentTarget
        Private _targetId As Integer

        Private Sub New(rtf As String, owner As TextControl)
            _s = rtf
            _owner = owner
            _st.HalfPoints = 24
            _st.UnicodeSkip = 1
        End Sub

        Public Shared Function Read(rtf As String, owner As TextControl) As RtfReader
            Dim r As New RtfReader(rtf, owner)
            r.Run()
            r.EndPara = r.CurrentPara()
            Return r
        End Function

        Private Sub Run()
            While _i < _s.Length
                Dim c As Char = _s(_i)
                Select Case c
                    Case "{"c
                        _stack.Push(_st)
                        _i += 1
                    Case "}"c
                        EndGroup()
                        _i += 1
                    Case "\"c
                        ReadControl()
                    Case ControlChars.Cr, ControlChars.Lf
                        _i += 1
                    Case Else
                        Text(c)
                        _i += 1
                End Select
            End While
        End Sub

        Private Sub EndGroup()
            Dim ending As State = _st
            If _stack.Count > 0 Then _st = _stack.Pop()
            If ending.Dest = _st.Dest Then Return
            Dim text As String = _collect.ToString()
            _collect.Clear()
            Select Case ending.Dest
                Case Dest.Picture
                    AddPicture(text)
                Case Dest.Bookmark
                    _lastTarget = New DocumentTarget(text)
                    _pending.Add(_lastTarget)
                Case Dest.TargetName
                    If _lastTarget IsNot Nothing Then
                        _lastTarget.Name = text.TrimStart()
                        _lastTarget.ID = _targetId
                    End If
                Case Dest.FieldCode
                    If text.Trim().ToUpperInvariant().StartsWith("PAGE") Then
                        Emit(Glyph.ObjectChar, New PageNumberField)
                        _skipFieldResult = True
                    End If
            End Select
        End Sub

        Private Sub ReadControl()
            _i += 1
            If _i >= _s.Length Then Return
            Dim c As Char = _s(_i)
            If Not Char.IsLetter(c) Then
                _i += 1
                Select Case c
                    Case "\"c, "{"c, "}"c
                        Text(c)
                    Case "*"c
                        _starred = True
                    Case "~"c
                        Text(ChrW(160))
                    Case "_"c
                        Text("-"c)
                    Case "'"c
                        ' Read as Latin-1.
                        Text(ChrW(Convert.ToInt32(_s.Substring(_i, 2), 16)))
                        _i += 2
                End Select
                Return
            End If
            Dim start As Integer = _i
            While _i < _s.Length AndAlso Char.IsLetter(_s(_i))
                _i += 1
            End While
            Dim word As String = _s.Substring(start, _i - start)
            Dim hasParam As Boolean = False
            Dim param As Integer = 0
            Dim p As Integer = _i
            If p < _s.Length AndAlso (_s(p) = "-"c OrElse Char.IsDigit(_s(p))) Then
                p += 1
                While p < _s.Length AndAlso Char.IsDigit(_s(p))
                    p += 1
                End While
                hasParam = Integer.TryParse(_s.Substring(_i, p - _i), param)
                _i = p
            End If
            If _i < _s.Length AndAlso _s(_i) = " "c Then _i += 1
            Dim starred As Boolean = _starred
            _starred = False
            Control(word, hasParam, param, starred)
        End Sub

        Private Sub Control(word As String, hasParam As Boolean, param As Integer, starred As Boolean)
            If _st.Dest = Dest.Skip Then Return
            Select Case word
                Case "fonttbl" : _st.Dest = Dest.FontTable
                Case "colortbl" : _st.Dest = Dest.ColorTable
                Case "red", "green", "blue"
                    _rgb(Array.IndexOf(New String() {"red", "green", "blue"}, word)) = param
                    _colorSet = True
                Case "header", "headerr"
                    _st.InHeader = True
                    HasHeader = True
                Case "pict"
                    _st.Dest = Dest.Picture
                    _picGoal = Size.Empty
                    _picScale = New Size(100, 100)
                Case "picwgoal" : _picGoal.Width = param
                Case "pichgoal" : _picGoal.Height = param
                Case "picscalex" : _picScale.Width = param
                Case "picscaley" : _picScale.Height = param
                Case "bkmkstart" : _st.Dest = Dest.Bookmark
                Case "txtarget" : _st.Dest = Dest.TargetName
                Case "txid" : _targetId = param
                Case "fldinst" : _st.Dest = Dest.FieldCode
                Case "fldrslt"
                    If _skipFieldResult Then _st.Dest = Dest.Skip
                    _skipFieldResult = False
                ' Footers and the first-page and left-page header variants are skipped here, so
                ' only the plain header (\header, \headerr) survives a load. TX Text Control, by
                ' contrast, keeps footers and these header variants among its headers and footers.
                Case "stylesheet", "info", "footer", "footerr", "footerl", "footerf", "headerl", "headerf", "listtable", "listoverridetable",
                     "bkmkend", "object", "shp", "nonshppict", "themedata", "colorschememapping", "latentstyles", "datastore", "xmlnstbl"
                    _st.Dest = Dest.Skip
                Case "par"
                    ' Inside a table, \par is turned into a line break, so each cell in this stub
                    ' holds one paragraph. TX Text Control lets a table cell hold several
                    ' paragraphs.
                    Emit(If(_inTable, Glyph.LineBreak, Glyph.ParaMark), Nothing)
                Case "line" : Emit(Glyph.LineBreak, Nothing)
                Case "tab" : Emit(ControlChars.Tab, Nothing)
                Case "page" : Emit(Glyph.PageBreak, Nothing)
                Case "cell" : EmitCell()
                Case "row" : EndRow()
                Case "pard"
                    _align = HorizontalAlignment.Left
                    _tabs.Clear()
                    _tabTypes.Clear()
                    _tabKind = TabType.LeftTab
                    _inTable = False
                Case "intbl" : _inTable = True
                Case "ql" : _align = HorizontalAlignment.Left
                Case "qr" : _align = HorizontalAlignment.Right
                Case "qc" : _align = HorizontalAlignment.Center
                Case "qj" : _align = HorizontalAlignment.Justify
                Case "tqr" : _tabKind = TabType.RightTab
                Case "tqc" : _tabKind = TabType.CenterTab
                Case "tqdec" : _tabKind = TabType.DecimalTab
                Case "tx"
                    _tabs.Add(param)
                    _tabTypes.Add(_tabKind)
                    _tabKind = TabType.LeftTab
                Case "plain"
                    _st.Font = 0
                    _st.HalfPoints = 24
                    _st.Bold = False
                    _st.Italic = False
                    _st.Underline = False
                    _st.ColorIndex = 0
                Case "f" : _st.Font = param
                Case "fs" : _st.HalfPoints = param
                Case "b" : _st.Bold = Not hasParam OrElse param <> 0
                Case "i" : _st.Italic = Not hasParam OrElse param <> 0
                Case "ul" : _st.Underline = Not hasParam OrElse param <> 0
                Case "ulnone" : _st.Underline = False
                Case "cf" : _st.ColorIndex = param
                Case "uc" : _st.UnicodeSkip = param
                Case "u"
                    Text(ChrW(If(param < 0, param + 65536, param)))
                    _skipChars = _st.UnicodeSkip
                Case "trowd"
                    _cellDefs.Clear()
                    _cellRights.Clear()
                    _rowHeight = 0
                    _rowHeader = False
                    _rowCell = 0
                    _side = -1
                Case "trrh" : _rowHeight = Math.Abs(param)
                Case "trhdr" : _rowHeader = True
                Case "txtblid" : _tableId = param
                Case "clbrdrl" : _side = 0
                Case "clbrdrt" : _side = 1
                Case "clbrdrr" : _side = 2
                Case "clbrdrb" : _side = 3
                Case "brdrw" : If _side >= 0 Then SetBorder(param, Nothing)
                Case "brdrcf" : If _side >= 0 Then SetBorder(-1, ColorAt(param))
                Case "clcbpat" : CellDef().Format.BackColor = ColorAt(param)
                Case "clvertalc" : CellDef().Format.VerticalAlignment = VerticalAlignment.Center
                Case "txspan" : CellDef().Span = param
                Case "cellx"
                    CellDef()
                    _cellRights.Add(param)
                    _side = -1
                Case "paperw" : PaperWidth = CInt(param / 14.4)
                Case "paperh" : PaperHeight = CInt(param / 14.4)
                Case "margl" : Margins(0) = CInt(param / 14.4)
                Case "margt" : Margins(1) = CInt(param / 14.4)
                Case "margr" : Margins(2) = CInt(param / 14.4)
                Case "margb" : Margins(3) = CInt(param / 14.4)
                Case "landscape" : Landscape = True
                Case Else
                    If starred Then _st.Dest = Dest.Skip
            End Select
        End Sub

        ''' <summary>The definition of the cell being described by the row's \cellx words.</summary>
        Private Function CellDef() As CellInfo
            If _cellDefs.Count = _cellRights.Count Then _cellDefs.Add(New CellInfo(Nothing))
            Return _cellDefs(_cellDefs.Count - 1)
        End Function

        Private Sub SetBorder(width As Integer, color As Color?)
            Dim f As TableCellFormat = CellDef().Format
            Select Case _side
                Case 0
                    If width >= 0 Then f.LeftBorderWidth = width Else f.LeftBorderColor = color.Value
                Case 1
                    If width >= 0 Then f.TopBorderWidth = width Else f.TopBorderColor = color.Value
                Case 2
                    If width >= 0 Then f.RightBorderWidth = width Else f.RightBorderColor = color.Value
                Case 3
                    If width >= 0 Then f.BottomBorderWidth = width Else f.BottomBorderColor = color.Value
            End Select
        End Sub

        ''' <summary>A colour table entry; the automatic one (empty) is black.</summary>
        Private Function ColorAt(index As Integer) As Color
            Return If(index >= 0 AndAlso index < _colors.Count AndAlso Not _colors(index).IsEmpty, _colors(index), Color.Black)
        End Function

        Private Sub Text(c As Char)
            If _skipChars > 0 Then
                _skipChars -= 1
                Return
            End If
            Select Case _st.Dest
                Case Dest.Text
                    Emit(c, Nothing)
                Case Dest.FontTable
                    If c = ";"c Then
                        _fonts(_st.Font) = _collect.ToString().Trim()
                        _collect.Clear()
                    Else
                        _collect.Append(c)
                    End If
                Case Dest.ColorTable
                    If c = ";"c Then
                        _colors.Add(If(_colorSet, Color.FromArgb(_rgb(0), _rgb(1), _rgb(2)), Color.Empty))
                        _colorSet = False
                    End If
                Case Dest.Picture, Dest.Bookmark, Dest.TargetName, Dest.FieldCode
                    _collect.Append(c)
            End Select
        End Sub

        Private Function CurrentPara() As ParaFormat
            Return New ParaFormat(_align, _tabs.ToArray(), _tabTypes.ToArray())
        End Function

        Private Sub Emit(c As Char, obj As Object)
            If _st.Dest <> Dest.Text Then Return
            Dim name As String = Nothing
            If Not _fonts.TryGetValue(_st.Font, name) Then name = "Arial"
            Dim fmt As CharFormat = CharFormat.Get(name, _st.HalfPoints * 10, _st.Bold, _st.Italic, _st.Underline, ColorAt(_st.ColorIndex))
            Dim g As New Glyph(c, fmt, If(c = Glyph.ParaMark OrElse c = Glyph.CellMark, CurrentPara(), Nothing), obj)
            If _st.InHeader Then
                Header.Add(g)
                Return
            End If
            If Not _inTable Then _table = Nothing
            If _pending.Count > 0 Then
                g.Targets = New List(Of DocumentTarget)(_pending)
                _pending.Clear()
            End If
            Body.Add(g)
        End Sub

        Private Sub EmitCell()
            If _st.InHeader Then Return
            If _table Is Nothing OrElse _table.ID <> _tableId OrElse _rowCell = 0 AndAlso _table.Widths.Count = 0 Then
                _table = New Table(_owner) With {.ID = _tableId}
                Dim left As Integer = 0
                For c As Integer = 0 To _cellRights.Count - 1
                    Dim span As Integer = Math.Max(1, _cellDefs(c).Span)
                    For k As Integer = 1 To span
                        _table.Widths.Add((_cellRights(c) - left) \ span)
                    Next
                    left = _cellRights(c)
                Next
            End If
            ' A row of unmerged cells gives the columns their exact widths.
            If _rowCell = 0 AndAlso _cellRights.Count = _table.Widths.Count AndAlso _cellDefs.TrueForAll(Function(d) d.Span <= 1) Then
                For c As Integer = 0 To _cellRights.Count - 1
                    _table.Widths(c) = _cellRights(c) - If(c = 0, 0, _cellRights(c - 1))
                Next
            End If
            Dim info As New CellInfo(_table)
            If _rowCell < _cellDefs.Count Then
                Dim def As CellInfo = _cellDefs(_rowCell)
                info.Span = Math.Max(1, def.Span)
                info.Format = def.Format.Copy()
            End If
            _rowCell += 1
            Dim saved As Boolean = _inTable
            _inTable = True
            Emit(Glyph.CellMark, info)
            _inTable = saved
            _lastCellMark = Body(Body.Count - 1)
        End Sub

        ''' <summary>The last cell's mark becomes the paragraph mark that ends the row.</summary>
        Private Sub EndRow()
            If _lastCellMark Is Nothing Then Return
            _lastCellMark.Ch = Glyph.ParaMark
            _lastCellMark.Cell.MinimumHeight = _rowHeight
            _lastCellMark.Cell.IsHeader = _rowHeader
            _lastCellMark = Nothing
            _rowCell = 0
        End Sub

        Private Sub AddPicture(hex As String)
            Dim image As New Image()
            Dim clean As New StringBuilder
            For Each ch As Char In hex
                If Uri.IsHexDigit(ch) Then clean.Append(ch)
            Next
            Dim pic As System.Drawing.Image = Nothing
            If clean.Length >= 2 Then
                Dim bytes(clean.Length \ 2 - 1) As Byte
                For b As Integer = 0 To bytes.Length - 1
                    bytes(b) = Convert.ToByte(clean.ToString(b * 2, 2), 16)
                Next
                Try
                    pic = System.Drawing.Image.FromStream(New IO.MemoryStream(bytes))
                Catch ex As ArgumentException
                End Try
            End If
            image.SetPicture(pic, If(_picGoal.Width > 0 AndAlso _picGoal.Height > 0, _picGoal, CType(Nothing, Size?)))
            image.HorizontalScaling = _picScale.Width
            image.VerticalScaling = _picScale.Height
            Dim saved As State = _st
            _st.Dest = Dest.Text
            Emit(Glyph.ObjectChar, image)
            _st = saved
        End Sub
    End Class

End Namespace
