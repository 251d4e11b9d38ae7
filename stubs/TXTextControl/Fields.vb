' Stand-in for the outside TX Text Control library (namespace TXTextControl), which cannot be had
' (see README.md). Written from the program's own calls.

Namespace TXTextControl

    ''' <summary>A field standing on one character of the text.</summary>
    Public Class TextField
        Friend Glyph As Glyph
        Friend Body As DocumentBody

        Public Property Name As String = ""
        Public Property ID As Integer

        ''' <summary>Number of the character it stands on, counted from 1; 0 when not in the text.</summary>
        Public ReadOnly Property Start As Integer
            Get
                Return If(Body Is Nothing, 0, Body.IndexOf(Glyph) + 1)
            End Get
        End Property
    End Class

    ''' <summary>A named place in the text (a bookmark).</summary>
    Public Class DocumentTarget
        Inherits TextField

        Public Sub New(targetName As String)
            Me.TargetName = targetName
        End Sub

        Public ReadOnly Property TargetName As String
    End Class

    ''' <summary>The targets of the text, in text order.</summary>
    Public Class DocumentTargetCollection
        Implements IEnumerable(Of DocumentTarget)

        Private ReadOnly _owner As TextControl

        Friend Sub New(owner As TextControl)
            _owner = owner
        End Sub

        Private Function Items() As List(Of DocumentTarget)
            Dim found As New List(Of DocumentTarget)
            For Each g As Glyph In _owner.Body.Glyphs
                If g.Targets IsNot Nothing Then found.AddRange(g.Targets)
            Next
            Return found
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Items().Count
            End Get
        End Property

        ''' <summary>Places the target on the character at the input position (the last one at the
        ''' end of the text).</summary>
        Public Function Add(target As DocumentTarget) As Boolean
            Dim body As DocumentBody = _owner.Body
            If body.Count = 0 OrElse target.Start > 0 Then Return False
            Dim g As Glyph = body.Glyphs(Math.Min(body.Caret, body.Count - 1))
            If g.Targets Is Nothing Then g.Targets = New List(Of DocumentTarget)
            g.Targets.Add(target)
            target.Glyph = g
            target.Body = body
            body.NoteChange()
            Return True
        End Function

        Public Function GetEnumerator() As IEnumerator(Of DocumentTarget) Implements IEnumerable(Of DocumentTarget).GetEnumerator
            Return Items().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>The page number, shown where the field stands in a header.</summary>
    Public Class PageNumberField
        Public Property NumberFormat As NumberFormat = NumberFormat.ArabicNumbers
        Public Property StartNumber As Integer = 1

        Friend Function Text(page As Integer) As String
            ' NumberFormat is never read here, so the number always comes out in Arabic digits
            ' counted on from StartNumber. The library also writes page numbers as letters or
            ' Roman numerals when NumberFormat asks for them.
            Return CStr(StartNumber + page - 1)
        End Function
    End Class

    Public Class PageNumberFieldCollection
        Private ReadOnly _body As DocumentBody

        Friend Sub New(body As DocumentBody)
            _body = body
        End Sub

        ''' <summary>Inserts the field at the header's input position.</summary>
        Public Function Add(field As PageNumberField) As Boolean
            _body.Edit("Insert", Sub()
                                     Dim p As Integer = _body.SelStart
                                     _body.InsertGlyphs(p, New List(Of Glyph) From {New Glyph(Glyph.ObjectChar, _body.InputFormat, Nothing, field)})
                                     _body.Anchor = p + 1
                                     _body.Caret = p + 1
                                 End Sub)
            Return True
        End Function
    End Class

    ''' <summary>A header: its own text, shown at the top of every page.</summary>
    Public Class HeaderFooter
        Friend ReadOnly Body As New DocumentBody With {.AllowUndo = False}

        Friend Sub New(owner As TextControl)
            Body.Changed = AddressOf owner.NoteLayoutChange
            Selection = New Selection(Body)
            PageNumberFields = New PageNumberFieldCollection(Body)
        End Sub

        Public ReadOnly Property Selection As Selection
        Public ReadOnly Property PageNumberFields As PageNumberFieldCollection
    End Class

    Public Class HeaderFooterCollection
        Private ReadOnly _owner As TextControl
        Friend Header As HeaderFooter

        Friend Sub New(owner As TextControl)
            _owner = owner
        End Sub

        ''' <summary>Adds the header; False when there is one already.</summary>
        Public Function Add(type As HeaderFooterType) As Boolean
            ' The type argument is ignored, so the collection holds at most one header. The
            ' library keeps a separate header or footer for each HeaderFooterType.
            If Header IsNot Nothing Then Return False
            Header = New HeaderFooter(_owner)
            _owner.NoteLayoutChange()
            Return True
        End Function

        Public Function GetItem(type As HeaderFooterType) As HeaderFooter
            ' The type is ignored here as well: this returns the single header, or Nothing before
            ' Add has run. The library looks the item up by its type.
            Return Header
        End Function
    End Class

    ''' <summary>A picture standing on one character of the text. Sizes are in twips; the scalings
    ''' are percentages.</summary>
    Public Class Image
        Friend Glyph As Glyph
        Friend Body As DocumentBody
        Friend Picture As System.Drawing.Image
        Friend NaturalSize As New Size(1440, 1440)
        Private _fileName As String = ""
        Private _horizontalScaling As Integer = 100
        Private _verticalScaling As Integer = 100

        ''' <summary>Setting it reads the picture; one that cannot be read shows as an empty frame.</summary>
        Public Property FileName As String
            Get
                Return _fileName
            End Get
            Set(value As String)
                _fileName = value
                Dim pic As System.Drawing.Image = Nothing
                Try
                    pic = System.Drawing.Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(value)))
                Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is UnauthorizedAccessException
                End Try
                SetPicture(pic, Nothing)
            End Set
        End Property

        Friend Sub SetPicture(pic As System.Drawing.Image, natural As Size?)
            Picture = pic
            If natural.HasValue Then
                NaturalSize = natural.Value
            ElseIf pic IsNot Nothing Then
                Dim rx As Single = If(pic.HorizontalResolution > 0, pic.HorizontalResolution, 96)
                Dim ry As Single = If(pic.VerticalResolution > 0, pic.VerticalResolution, 96)
                NaturalSize = New Size(CInt(pic.Width * 1440 / rx), CInt(pic.Height * 1440 / ry))
            End If
            If Body IsNot Nothing Then Body.NoteChange()
        End Sub

        Public Property FilterIndex As Integer
        Public Property ExportFileName As String = ""
        Public Property ExportFilterIndex As Integer
        Public Property SaveMode As ImageSaveMode = ImageSaveMode.Embedded

        Public Property HorizontalScaling As Integer
            Get
                Return _horizontalScaling
            End Get
            Set(value As Integer)
                _horizontalScaling = value
                If Body IsNot Nothing Then Body.NoteChange()
            End Set
        End Property

        Public Property VerticalScaling As Integer
            Get
                Return _verticalScaling
            End Get
            Set(value As Integer)
                _verticalScaling = value
                If Body IsNot Nothing Then Body.NoteChange()
            End Set
        End Property

        Public ReadOnly Property Size As Size
            Get
                Return New Size(NaturalSize.Width * _horizontalScaling \ 100, NaturalSize.Height * _verticalScaling \ 100)
            End Get
        End Property

        ''' <summary>Position of the picture in the text, or -1.</summary>
        Public ReadOnly Property TextPosition As Integer
            Get
                Return If(Body Is Nothing, -1, Body.IndexOf(Glyph))
            End Get
        End Property

        ''' <summary>Writes the picture to ExportFileName in the folder of savePath, in the format its
        ''' extension names.</summary>
        Friend Sub Export(savePath As String)
            If Picture Is Nothing OrElse ExportFileName = "" Then Return
            Dim folder As String = savePath.Substring(0, savePath.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
            Dim format As Imaging.ImageFormat = Imaging.ImageFormat.Png
            Select Case IO.Path.GetExtension(ExportFileName).ToLowerInvariant()
                Case ".jpg", ".jpeg"
                    format = Imaging.ImageFormat.Jpeg
                Case ".gif"
                    format = Imaging.ImageFormat.Gif
                Case ".bmp"
                    format = Imaging.ImageFormat.Bmp
            End Select
            Using bmp As New Bitmap(Picture), ms As New IO.MemoryStream
                bmp.Save(ms, format)
                IO.File.WriteAllBytes(folder & ExportFileName, ms.ToArray())
            End Using
        End Sub
    End Class

    Public Class ImageCollection
        Implements IEnumerable(Of Image)

        Private ReadOnly _owner As TextControl

        Friend Sub New(owner As TextControl)
            _owner = owner
        End Sub

        ''' <summary>Inserts the picture at a text position, -1 meaning the input position.</summary>
        Public Function Add(image As Image, textPosition As Integer) As Boolean
            If image.TextPosition >= 0 Then Return False
            Dim body As DocumentBody = _owner.Body
            Dim pos As Integer = If(textPosition < 0, body.SelStart, Math.Min(textPosition, body.Count))
            image.Body = body
            image.Glyph = New Glyph(Glyph.ObjectChar, body.InputFormat, Nothing, image)
            body.Edit("Insert", Sub()
                                    body.InsertGlyphs(pos, New List(Of Glyph) From {image.Glyph})
                                    If body.Anchor >= pos Then body.Anchor += 1
                                    If body.Caret >= pos Then body.Caret += 1
                                End Sub)
            Return True
        End Function

        Public Function Remove(image As Image) As Boolean
            Dim body As DocumentBody = _owner.Body
            Dim i As Integer = image.TextPosition
            If i < 0 Then Return False
            body.Edit("Delete", Sub() body.RemoveGlyphs(i, 1))
            body.SetSelection(i, 0)
            Return True
        End Function

        ''' <summary>The selected picture, or Nothing.</summary>
        Public Function GetItem() As Image
            Dim body As DocumentBody = _owner.Body
            If body.SelLength <> 1 Then Return Nothing
            Return TryCast(body.Glyphs(body.SelStart).Obj, Image)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Image) Implements IEnumerable(Of Image).GetEnumerator
            Dim found As New List(Of Image)
            For Each g As Glyph In _owner.Body.Glyphs
                If TypeOf g.Obj Is Image Then found.Add(DirectCast(g.Obj, Image))
            Next
            Return found.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class SaveSettings
        Private _imageSaveMode As ImageSaveMode?

        ''' <summary>Folder (up to its last separator) that pictures saved by reference go to.</summary>
        Public Property ImageSavePath As String = ""

        ''' <summary>When set, overrides the save mode of every picture.</summary>
        Public Property ImageSaveMode As ImageSaveMode
            Get
                Return _imageSaveMode.GetValueOrDefault(TXTextControl.ImageSaveMode.Embedded)
            End Get
            Set(value As ImageSaveMode)
                _imageSaveMode = value
            End Set
        End Property

        Friend Function ModeFor(image As Image) As ImageSaveMode
            Return If(_imageSaveMode, image.SaveMode)
        End Function
    End Class

End Namespace
