' Stand-in for the outside TX Text Control library (namespace TXTextControl), which cannot be had
' (see README.md). Written from the program's own calls.

Namespace TXTextControl

    ''' <summary>
    ''' The text of a document (the control's body or a header) as a list of glyphs, with its
    ''' selection, the format that new text takes, and undo. Every change goes through Edit, which
    ''' makes it one undo step and reports it once.
    ''' </summary>
    Friend Class DocumentBody
        Public ReadOnly Glyphs As New List(Of Glyph)
        ''' <summary>Format of the last paragraph, which has no mark.</summary>
        Public EndPara As ParaFormat = ParaFormat.Default
        Public InputFormat As CharFormat = CharFormat.Default
        Public Anchor As Integer
        Public Caret As Integer
        ''' <summary>Ranges {start, length} of a column selection, which formatting acts on.</summary>
        Public ExtraRanges As List(Of Integer())
        ''' <summary>Raised by any change; TextVersion only by insertions and removals.</summary>
        Public Version As Integer
        Public TextVersion As Integer
        Public AllowUndo As Boolean = True
        Public Changed As Action
        Public SelectionMoved As Action

        Private Class EditOp
            Public Pos As Integer
            Public Inserted As List(Of Glyph)
            Public Removed As List(Of Glyph)
            Public Target As Glyph
            Public OldFmt As CharFormat
            Public NewFmt As CharFormat
            Public OldPara As ParaFormat
            Public NewPara As ParaFormat
        End Class

        Private Class EditStep
            Public Name As String
            Public ReadOnly Ops As New List(Of EditOp)
            Public SelBefore As Integer()
            Public SelAfter As Integer()
        End Class

        Private ReadOnly _undo As New List(Of EditStep)
        Private ReadOnly _redo As New List(Of EditStep)
        Private _step As EditStep
        Private _depth As Integer
        Private _dirty As Boolean
        Private _index As Dictionary(Of Glyph, Integer)
        Private _indexVersion As Integer = -1

        Public ReadOnly Property Count As Integer
            Get
                Return Glyphs.Count
            End Get
        End Property

        Public ReadOnly Property SelStart As Integer
            Get
                Return Math.Min(Anchor, Caret)
            End Get
        End Property

        Public ReadOnly Property SelLength As Integer
            Get
                Return Math.Abs(Anchor - Caret)
            End Get
        End Property

        ''' <summary>Selects from anchor to caret. Moved by the user, a collapsed selection takes the
        ''' format of the character before it for new text; moved by the program, it keeps the format
        ''' set last.</summary>
        Public Sub MoveTo(anchor As Integer, caret As Integer, Optional byUser As Boolean = False)
            Me.Anchor = Math.Max(0, Math.Min(anchor, Count))
            Me.Caret = Math.Max(0, Math.Min(caret, Count))
            ExtraRanges = Nothing
            If byUser AndAlso Me.Anchor = Me.Caret Then
                If Me.Caret > 0 Then
                    InputFormat = Glyphs(Me.Caret - 1).Fmt
                ElseIf Count > 0 Then
                    InputFormat = Glyphs(0).Fmt
                End If
            End If
            If SelectionMoved IsNot Nothing Then SelectionMoved()
        End Sub

        Public Sub SetSelection(start As Integer, length As Integer)
            start = Math.Max(0, Math.Min(start, Count))
            MoveTo(start, start + Math.Max(0, length))
        End Sub

        Public Function Ranges() As List(Of Integer())
            If ExtraRanges IsNot Nothing Then Return ExtraRanges
            Return New List(Of Integer()) From {New Integer() {SelStart, SelLength}}
        End Function

#Region "Edit steps and undo"

        Public Sub Edit(name As String, action As Action)
            _depth += 1
            If _depth = 1 Then _step = New EditStep With {.Name = name, .SelBefore = New Integer() {Anchor, Caret}}
            Try
                action()
            Finally
                _depth -= 1
                If _depth = 0 Then FinishStep()
            End Try
        End Sub

        Private Sub FinishStep()
            Dim s As EditStep = _step
            _step = Nothing
            s.SelAfter = New Integer() {Anchor, Caret}
            If AllowUndo AndAlso s.Ops.Count > 0 Then
                Dim last As EditStep = If(_undo.Count > 0, _undo(_undo.Count - 1), Nothing)
                ' Typed characters one after another make one step.
                If s.Name = "Typing" AndAlso last IsNot Nothing AndAlso last.Name = "Typing" AndAlso
                   last.SelAfter(1) = s.SelBefore(1) AndAlso s.SelBefore(0) = s.SelBefore(1) Then
                    last.Ops.AddRange(s.Ops)
                    last.SelAfter = s.SelAfter
                Else
                    _undo.Add(s)
                End If
                _redo.Clear()
            End If
            RaiseChanged()
        End Sub

        Private Sub RaiseChanged()
            If _dirty Then
                _dirty = False
                If Changed IsNot Nothing Then Changed()
            End If
        End Sub

        Private Sub Touch(text As Boolean)
            Version += 1
            If text Then TextVersion += 1
            _dirty = True
        End Sub

        ''' <summary>Reports a change that is not to the glyphs (table widths and cell formats).</summary>
        Public Sub NoteChange()
            Touch(False)
            If _depth = 0 Then RaiseChanged()
        End Sub

        Private Sub Record(op As EditOp)
            If _step IsNot Nothing AndAlso AllowUndo Then _step.Ops.Add(op)
        End Sub

        Public Sub ClearUndo()
            _undo.Clear()
            _redo.Clear()
        End Sub

        Public ReadOnly Property UndoName As String
            Get
                Return If(_undo.Count > 0, _undo(_undo.Count - 1).Name, "")
            End Get
        End Property

        Public ReadOnly Property RedoName As String
            Get
                Return If(_redo.Count > 0, _redo(_redo.Count - 1).Name, "")
            End Get
        End Property

        Public ReadOnly Property CanUndo As Boolean
            Get
                Return _undo.Count > 0
            End Get
        End Property

        Public ReadOnly Property CanRedo As Boolean
            Get
                Return _redo.Count > 0
            End Get
        End Property

        Public Sub Undo()
            Replay(_undo, _redo, True)
        End Sub

        Public Sub Redo()
            Replay(_redo, _undo, False)
        End Sub

        Private Sub Replay(source As List(Of EditStep), target As List(Of EditStep), backwards As Boolean)
            If source.Count = 0 Then Return
            Dim s As EditStep = source(source.Count - 1)
            source.RemoveAt(source.Count - 1)
            Dim order As New List(Of EditOp)(s.Ops)
            If backwards Then order.Reverse()
            For Each op As EditOp In order
                Dim insert As List(Of Glyph) = If(backwards, op.Removed, op.Inserted)
                Dim remove As List(Of Glyph) = If(backwards, op.Inserted, op.Removed)
                If remove IsNot Nothing Then Glyphs.RemoveRange(op.Pos, remove.Count)
                If insert IsNot Nothing Then Glyphs.InsertRange(op.Pos, insert)
                If op.Inserted Is Nothing AndAlso op.Removed Is Nothing Then
                    Dim f As CharFormat = If(backwards, op.OldFmt, op.NewFmt)
                    Dim p As ParaFormat = If(backwards, op.OldPara, op.NewPara)
                    If op.Target Is Nothing Then EndPara = p Else op.Target.Fmt = f : op.Target.Para = p
                End If
            Next
            target.Add(s)
            Touch(True)
            Dim sel As Integer() = If(backwards, s.SelBefore, s.SelAfter)
            MoveTo(sel(0), sel(1))
            RaiseChanged()
        End Sub

#End Region

#Region "Primitive changes"

        Public Sub InsertGlyphs(pos As Integer, items As List(Of Glyph))
            If items.Count = 0 Then Return
            Glyphs.InsertRange(pos, items)
            Record(New EditOp With {.Pos = pos, .Inserted = items})
            Touch(True)
        End Sub

        Public Function RemoveGlyphs(pos As Integer, count As Integer) As List(Of Glyph)
            Dim removed As List(Of Glyph) = Glyphs.GetRange(pos, count)
            Glyphs.RemoveRange(pos, count)
            Record(New EditOp With {.Pos = pos, .Removed = removed})
            Touch(True)
            Return removed
        End Function

        ''' <summary>Sets a glyph's formats; Nothing as the glyph stands for the last paragraph.</summary>
        Public Sub SetGlyphFormat(g As Glyph, fmt As CharFormat, para As ParaFormat)
            If g Is Nothing Then
                Record(New EditOp With {.OldPara = EndPara, .NewPara = para})
                EndPara = para
            Else
                Record(New EditOp With {.Target = g, .OldFmt = g.Fmt, .NewFmt = fmt, .OldPara = g.Para, .NewPara = para})
                g.Fmt = fmt
                g.Para = para
            End If
            Touch(False)
        End Sub

        ''' <summary>Empties the body (Load and ResetContents).</summary>
        Public Sub Reset()
            Glyphs.Clear()
            EndPara = ParaFormat.Default
            Anchor = 0
            Caret = 0
            ExtraRanges = Nothing
            ClearUndo()
            Touch(True)
            RaiseChanged()
        End Sub

#End Region

#Region "Text"

        ''' <summary>Index of the mark that ends the paragraph holding pos, or Count.</summary>
        Public Function ParagraphEnd(pos As Integer) As Integer
            For i As Integer = Math.Max(pos, 0) To Count - 1
                If Glyphs(i).IsMark Then Return i
            Next
            Return Count
        End Function

        Public Function ParagraphStart(pos As Integer) As Integer
            For i As Integer = Math.Min(pos, Count) - 1 To 0 Step -1
                If Glyphs(i).IsMark Then Return i + 1
            Next
            Return 0
        End Function

        Public Function ParaAt(pos As Integer) As ParaFormat
            Dim e As Integer = ParagraphEnd(pos)
            Return If(e < Count, Glyphs(e).Para, EndPara)
        End Function

        Public Function CellAt(pos As Integer) As CellInfo
            Dim e As Integer = ParagraphEnd(pos)
            Return If(e < Count, Glyphs(e).Cell, Nothing)
        End Function

        ''' <summary>Glyphs for text: CR LF and CR become paragraph marks, or line breaks inside a
        ''' table cell.</summary>
        Public Function MakeGlyphs(text As String, fmt As CharFormat, para As ParaFormat, inCell As Boolean) As List(Of Glyph)
            Dim items As New List(Of Glyph)
            If String.IsNullOrEmpty(text) Then Return items
            text = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(Glyph.CellMark, "")
            For Each ch As Char In text
                If ch = Glyph.ParaMark AndAlso inCell Then ch = Glyph.LineBreak
                items.Add(New Glyph(ch, fmt, If(ch = Glyph.ParaMark, para, Nothing)))
            Next
            Return items
        End Function

        Public Function InsertText(pos As Integer, text As String, fmt As CharFormat) As Integer
            Dim items As List(Of Glyph) = MakeGlyphs(text, fmt, ParaAt(pos), CellAt(pos) IsNot Nothing)
            InsertGlyphs(pos, items)
            Return items.Count
        End Function

        ''' <summary>Removes a range; a table's cell marks go only when the whole table is in it, so
        ''' a partial range empties cells but keeps the table.</summary>
        Public Sub DeleteRange(pos As Integer, count As Integer)
            Dim e As Integer = Math.Min(pos + count, Me.Count)
            If e <= pos Then Return
            Dim inRange As New Dictionary(Of Table, Integer)
            For i As Integer = pos To e - 1
                Dim c As CellInfo = Glyphs(i).Cell
                If c IsNot Nothing Then inRange(c.Table) = If(inRange.ContainsKey(c.Table), inRange(c.Table), 0) + 1
            Next
            Dim kept As New HashSet(Of Table)
            For Each kv As KeyValuePair(Of Table, Integer) In inRange
                If kv.Value < kv.Key.MarkIndices.Count Then kept.Add(kv.Key)
            Next
            Dim last As Integer = e - 1
            While last >= pos
                If IsKept(last, kept) Then
                    last -= 1
                    Continue While
                End If
                Dim first As Integer = last
                While first - 1 >= pos AndAlso Not IsKept(first - 1, kept)
                    first -= 1
                End While
                RemoveGlyphs(first, last - first + 1)
                last = first - 1
            End While
        End Sub

        Private Function IsKept(i As Integer, kept As HashSet(Of Table)) As Boolean
            Dim c As CellInfo = Glyphs(i).Cell
            Return c IsNot Nothing AndAlso kept.Contains(c.Table)
        End Function

        ''' <summary>Replaces the selection with text in the input format; the caret ends after
        ''' it.</summary>
        Public Sub ReplaceSelection(text As String, name As String)
            Edit(name, Sub()
                           Dim s As Integer = SelStart
                           DeleteRange(s, SelLength)
                           Dim n As Integer = InsertText(s, text, InputFormat)
                           Anchor = s + n
                           Caret = s + n
                       End Sub)
            If SelectionMoved IsNot Nothing Then SelectionMoved()
        End Sub

        ''' <summary>Plain text of a range: cells end with a tab and paragraphs with CR LF.</summary>
        Public Function GetText(start As Integer, length As Integer) As String
            Dim sb As New System.Text.StringBuilder
            For i As Integer = Math.Max(0, start) To Math.Min(start + length, Count) - 1
                Dim g As Glyph = Glyphs(i)
                Select Case g.Ch
                    Case Glyph.ParaMark, Glyph.LineBreak
                        sb.Append(vbCrLf)
                    Case Glyph.CellMark
                        sb.Append(vbTab)
                    Case Glyph.ObjectChar
                        If TypeOf g.Obj Is PageNumberField Then sb.Append("1")
                    Case Else
                        sb.Append(g.Ch)
                End Select
            Next
            Return sb.ToString()
        End Function

        Public Sub ApplyCharFormat(change As Func(Of CharFormat, CharFormat))
            Edit("Format", Sub()
                               InputFormat = change(InputFormat)
                               For Each r As Integer() In Ranges()
                                   For i As Integer = r(0) To Math.Min(r(0) + r(1), Count) - 1
                                       Dim g As Glyph = Glyphs(i)
                                       Dim f As CharFormat = change(g.Fmt)
                                       If f IsNot g.Fmt Then SetGlyphFormat(g, f, g.Para)
                                   Next
                               Next
                           End Sub)
        End Sub

        ''' <summary>Changes the format of every paragraph (or cell) the selection touches. A caret
        ''' after the text's final paragraph mark counts as in the paragraph that mark ends, so the
        ''' format given after writing a line goes to that line.</summary>
        Public Sub ApplyParaFormat(change As Func(Of ParaFormat, ParaFormat))
            Edit("Format", Sub()
                               For Each r As Integer() In Ranges()
                                   Dim i As Integer = r(0)
                                   If r(1) = 0 AndAlso i = Count AndAlso i > 0 AndAlso Glyphs(i - 1).Ch = Glyph.ParaMark AndAlso Glyphs(i - 1).Cell Is Nothing Then i -= 1
                                   Dim lastPos As Integer = i + Math.Max(r(1) - 1, 0)
                                   Do
                                       Dim m As Integer = ParagraphEnd(i)
                                       If m < Count Then
                                           SetGlyphFormat(Glyphs(m), Glyphs(m).Fmt, change(Glyphs(m).Para))
                                       Else
                                           SetGlyphFormat(Nothing, Nothing, change(EndPara))
                                       End If
                                       If m >= lastPos OrElse m >= Count Then Exit Do
                                       i = m + 1
                                   Loop
                               Next
                           End Sub)
        End Sub

        ''' <summary>Position of a glyph, or -1 once it has left the text.</summary>
        Public Function IndexOf(g As Glyph) As Integer
            If g Is Nothing Then Return -1
            If _indexVersion <> TextVersion Then
                ' A target or image has usually just been placed next to the caret.
                For i As Integer = Math.Max(0, Caret - 64) To Math.Min(Count - 1, Caret + 64)
                    If Glyphs(i) Is g Then Return i
                Next
                _index = New Dictionary(Of Glyph, Integer)(Count)
                For i As Integer = 0 To Count - 1
                    _index(Glyphs(i)) = i
                Next
                _indexVersion = TextVersion
            End If
            Dim r As Integer
            Return If(_index.TryGetValue(g, r), r, -1)
        End Function

#End Region

    End Class

End Namespace
