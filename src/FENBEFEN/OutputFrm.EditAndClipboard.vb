' Implements the edit and clipboard commands of the output form's text control. One click handler
' routes paired menu items by name to undo, redo, cut, copy, paste, font, find, replace and
' related actions. Cut and copy take one of three paths: the control's own clipboard call, a round
' trip through a hidden temporary control when the selection holds images, or exporting a single
' selected image. The image export and Paste share state through ReportSettings.PasteImageFlag and
' LastGraphSize and two scaling fields. A further copy path keeps the RTF unchanged but joins
' table cells with commas in the plain text, using MarkTablesInSelection and
' AppendSuffixToSelection.
Imports TXTextControl
Imports Reporting

Namespace FENBEFEN

Partial Public NotInheritable Class OutputFrm
    Inherits Form

    ''' <summary>
    ''' Declared WithEvents so its clicks can be handled; OnHelpMenuItemClick matches the sender
    ''' against this item's Name.
    ''' </summary>
    Public WithEvents Menu_Help_OutputHelp As ToolStripMenuItem

#Region "Edit Menu Click Event Handlers"

    ''' <summary>
    ''' Each action is reachable from two menu items, and the sender's Name decides which action
    ''' runs, so every item listed here needs a distinct Name that appears in one of the Case lists.
    ''' </summary>
    Private Sub OnEditMenuClick(ByVal sender As Object, ByVal e As EventArgs) Handles UndoItem.Click, MenuItem69.Click, RedoItem.Click, MenuItem72.Click, MenuItem57.Click, SecondMenuItem.Click, CutItem.Click, CutMenuItem.Click, Menu_Edit_Copy.Click, CopyMenuItem.Click, Menu_Edit_Paste.Click, PasteMenuItem.Click, Menu_Edit_Font.Click, MenuItem87.Click, Menu_Edit_Delete.Click, MenuItem92.Click, Menu_Edit_SelectAll.Click, MenuItem104.Click, Menu_Edit_InsertBreak.Click, MenuItem113.Click, Menu_Edit_Find.Click, MenuItem122.Click, Menu_Edit_Replace.Click, MenuItem132.Click

        ' Every event in the Handles list comes from a ToolStripMenuItem, so the cast succeeds for
        ' each of them.
        Dim S_ As String = CType(sender, ToolStripMenuItem).Name

        Select Case S_
            Case UndoItem.Name, GetMenuItem69().Name
                Undo()

            Case RedoItem.Name, GetMenuItem72().Name
                Redo()

            Case GetMenuItem57().Name, GetSecondMenuItem().Name
                ExportPageImage()

            Case CutItem.Name, CutMenuItem.Name
                Cut()

            Case Menu_Edit_Copy.Name, CopyMenuItem.Name
                Copy()

            Case Menu_Edit_Paste.Name, PasteMenuItem.Name
                Paste()

            Case GetFontMenuItem().Name, GetMenuItem87().Name
                Font()

            Case Menu_Edit_Delete.Name, GetMenuItem92().Name
                ' Clear removes the current selection from the document without placing anything
                ' on the clipboard.
                textControl1.Clear()

            Case Menu_Edit_SelectAll.Name, GetMenuItem104().Name
                textControl1.SelectAll()

            Case Menu_Edit_InsertBreak.Name, GetMenuItem113().Name
                WritePageBreak()

            Case Menu_Edit_Find.Name, GetMenuItem122().Name
                Find()

            Case Menu_Edit_Replace.Name, GetMenuItem132().Name
                textControl1.Replace()

        End Select ' S_

    End Sub

    ' Export the selected image and copy it to the clipboard
    Private Sub ExportImageForClipboard(ByRef Image_ As TXTextControl.Image)
        Image_.ExportFileName = "ClipImage.bmp"
        Image_.ExportFilterIndex = 5

        ' With file-reference mode, the Save below writes the image to its own file under
        ' ImageSavePath instead of embedding it in the RTF.
        Image_.SaveMode = ImageSaveMode.SaveAsFileReference

        ' Save image from the collection
        Dim SaveSettings As New TXTextControl.SaveSettings
        SaveSettings.ImageSavePath = ReportSettings.TempFolder & StringTable.GetString(162435)

        Dim Str As String = ReportSettings.TempDir & "\COGAF"
        ' The whole document is written to TempDir\COGAF, and Paste later builds its image from a
        ' COGAF path.
        textControl1.Save(Str, StreamType.RichTextFormat, SaveSettings)

        ' Copy image to the clipboard
        textControl1.Copy()

        ' Store the scaling
        _currentPageIndex = Image_.HorizontalScaling
        _totalPages = Image_.VerticalScaling

        ' Data mode is restored once the export and copy are finished, so later saves of this
        ' image embed it again.
        Image_.SaveMode = ImageSaveMode.SaveAsData
        ' The PNG size of what is now on the clipboard is recorded, and PasteImageFlag 1 tells
        ' Paste to compare against it.
        ReportSettings.LastGraphSize = GetClipboardImageSize()
        ReportSettings.PasteImageFlag = 1
    End Sub

    ' Size in bytes of the image on the clipboard, saved as PNG
    Private Function GetClipboardImageSize() As Integer
        Dim Img As System.Drawing.Image
        ' This function expects an image on the clipboard; Paste checks ContainsImage before
        ' calling it, and ExportImageForClipboard calls it right after a copy.
        Img = Clipboard.GetImage()
        Dim MS As New System.IO.MemoryStream()

        ' The image is encoded to PNG in memory only to measure it, so the result is the encoded
        ' byte count and not the pixel count.
        Img.Save(MS, System.Drawing.Imaging.ImageFormat.Png)
        GetClipboardImageSize = CInt(MS.Length)
        MS.Close()
        Img.Dispose()
    End Function

    ' Cut selected text to the clipboard
    Public Sub Cut()
        Dim Image_ As TXTextControl.Image

        ' GetItem returns an image object, or Nothing, and that result chooses between the text
        ' path and the image path below.
        Image_ = textControl1.Images.GetItem()
        If Image_ Is Nothing Then
            Dim Selection_ As TXTextControl.Selection = textControl1.Selection
            ReportSettings.PasteImageFlag = 0
            ' A copy made from this control would carry images as file references, so selections
            ' containing images are copied from a reloaded copy of the document instead.
            If SelectionContainsImage(Selection_) Then
                CopySelectionViaTempControl(Selection_)
                ' Clear follows the copy, which together gives the effect of a cut.
                textControl1.Clear()
            Else
                ReportSettings.PasteImageFlag = 0
                textControl1.Cut()
            End If
        Else 'Image
            ' Metafile images skip the export and go through the control's normal cut, with the
            ' paste flag cleared.
            If ReportPrinter.IsMetafile(Image_.FileName) Then ' Assume the tables
                ReportSettings.PasteImageFlag = 0
                textControl1.Cut()
                Exit Sub
            End If
            ExportImageForClipboard(Image_)
            ' Removing the image after the export completes the cut; the Boolean result is not
            ' checked.
            Dim Delete_ As Boolean = textControl1.Images.Remove(Image_)
        End If
    End Sub

    ' Copy selected text to the clipboard
    Public Sub Copy()
        Dim Image_ As TXTextControl.Image

        ' Copy follows the same three paths as Cut but never removes the selection or the image.
        Image_ = textControl1.Images.GetItem()
        If Image_ Is Nothing Then
            Dim Selection_ As TXTextControl.Selection = textControl1.Selection
            ReportSettings.PasteImageFlag = 0
            If SelectionContainsImage(Selection_) Then
                CopySelectionViaTempControl(Selection_)
            Else
                textControl1.Copy()
            End If
        Else
            If ReportPrinter.IsMetafile(Image_.FileName) Then ' Assume the tables
                ReportSettings.PasteImageFlag = 0
                textControl1.Copy()
                Exit Sub
            End If
            ExportImageForClipboard(Image_)
        End If
    End Sub

    ' Paste text from the clipboard
    Public Sub Paste()
        Dim Image_ As TXTextControl.Image

        ' The flag is 1 only after ExportImageForClipboard has run and no later paste or text cut
        ' or copy has reset it.
        If ReportSettings.PasteImageFlag = 1 Then
            If Clipboard.ContainsImage = True Then
                ' The encoded byte length is the only test that the clipboard still holds the
                ' exported image; on a mismatch the flag is cleared and a normal paste is done.
                If GetClipboardImageSize() = ReportSettings.LastGraphSize Then
                    ' Build a graph from the exported image file
                    Image_ = New TXTextControl.Image()
                    Image_.FilterIndex = 0
                    Image_.FileName = ReportSettings.TempFolder & "\COGAF"
                    ' The scalings stored during export are applied again, so the pasted image
                    ' keeps its original size.
                    Image_.VerticalScaling = _totalPages
                    Image_.HorizontalScaling = _currentPageIndex
                    Image_.SaveMode = ImageSaveMode.SaveAsData

                    Dim Success As Boolean = textControl1.Images.Add(Image_, -1)
                Else 'GetClipboardImageSize = LastGraphSize
                    ' Resetting the flag means later pastes go straight to the control's Paste
                    ' until another image export.
                    ReportSettings.PasteImageFlag = 0
                    textControl1.Paste()
                End If 'GetClipboardImageSize = LastGraphSize
            Else 'Clipboard.ContainsImage = True
                ReportSettings.PasteImageFlag = 0
                textControl1.Paste()
            End If 'Clipboard.ContainsImage = True
        Else 'PasteImageFlag = 1
            textControl1.Paste()
        End If 'PasteImageFlag = 1
    End Sub

    ' Undo last text change
    Public Sub Undo()
        textControl1.Undo()
    End Sub

    Public Sub Redo()
        textControl1.Redo()
    End Sub

    Public Sub Find()
        textControl1.Find()
    End Sub

    Public Sub Font()
        ' The dialog applies the chosen font to the control itself, and its DialogResult is not
        ' used.
        Dim Result As DialogResult = textControl1.FontDialog()
    End Sub

    Private Sub CopySelectionViaTempControl(ByVal SelArea As TXTextControl.Selection)

        ' The temporary control is placed off screen at -500,-500 and sent to the back, but it
        ' must still be on the panel to take focus and copy.
        Dim Tx1Text As New TXTextControl.TextControl()
        Tx1Text.SendToBack()
        Tx1Text.Left = -500
        Tx1Text.Top = -500
        GetFirstPanel().Controls.Add(Tx1Text)

        Dim SaveSettings1 As New TXTextControl.SaveSettings()
        Dim Str As String = ReportSettings.TempDir & "\!ConvertForPaste.RTF"
        SaveSettings1.ImageSaveMode = TXTextControl.ImageSaveMode.SaveAsData
        ' The full document is saved with images as data and then loaded into the temporary
        ' control, so copying from it puts images into the RTF itself.
        textControl1.Save(Str, TXTextControl.StreamType.RichTextFormat, SaveSettings1)
        Tx1Text.Load(Str, TXTextControl.StreamType.RichTextFormat)

        ' Copies the RTF formatted text and graph to clipboard
        Tx1Text.Focus()

        ' DoEvents lets the load and focus change finish before the selection is set.
        Application.DoEvents()

        ' The same character range is selected in the temporary control, which relies on the
        ' reloaded document keeping the same text positions as the original.
        Tx1Text.Selection.Start = SelArea.Start
        Tx1Text.Selection.Length = SelArea.Length

        Tx1Text.Copy()
        Application.DoEvents()

        ' The temporary file and control are removed only after the copy, and focus then returns
        ' to the main control.
        FileHelper.DeleteFile(Str)

        GetFirstPanel().Controls.Remove(Tx1Text)
        Tx1Text.Dispose()
        Application.DoEvents()

        textControl1.Focus()
    End Sub

    Private Function SelectionContainsImage(ByRef SelArea As TXTextControl.Selection) As Boolean
        ' Check if there are images on the selection
        Dim StartFS As Integer = SelArea.Start
        ' Both ends are inclusive: with Start 10 and Length 5 an image at position 15 counts, and
        ' with Length 0 an image at the caret counts.
        Dim StopFS As Integer = SelArea.Start + SelArea.Length
        Dim Image_ As TXTextControl.Image
        SelectionContainsImage = False
        For Each Image_ In textControl1.Images
            If Image_.TextPosition >= StartFS And Image_.TextPosition <= StopFS Then
                SelectionContainsImage = True
                Exit For
            End If
        Next Image_
    End Function

    Private Sub CopySelectionAsText(ByVal SelArea As TXTextControl.Selection)

        Dim Tx1Text As New TXTextControl.TextControl()
        Tx1Text.SendToBack()
        Tx1Text.Left = -500
        Tx1Text.Top = -500
        GetFirstPanel().Controls.Add(Tx1Text)

        Dim SaveSettings1 As New TXTextControl.SaveSettings()
        Dim Str As String = ReportSettings.TempDir & "\!ConvertForPaste.RTF"
        SaveSettings1.ImageSaveMode = TXTextControl.ImageSaveMode.SaveAsData
        textControl1.Save(Str, TXTextControl.StreamType.RichTextFormat, SaveSettings1)
        Tx1Text.Load(Str, TXTextControl.StreamType.RichTextFormat)

        ' Copies the RTF formatted text and graph to clipboard
        Tx1Text.Focus()

        Application.DoEvents()

        Tx1Text.Selection.Start = SelArea.Start
        Tx1Text.Selection.Length = SelArea.Length

        Tx1Text.Copy()
        Application.DoEvents()

        ' The comma path runs only when at least one table has a cell starting inside the
        ' selection; otherwise the plain copy above stays on the clipboard.
        If MarkTablesInSelection(SelArea, Tx1Text, True) Then

            Dim Str1 As String
            Dim DataObj As DataObject
            ' The RTF is captured before the suffixes are added, so the formatted data placed on
            ' the clipboard has no suffixes.
            Str1 = Clipboard.GetText(TextDataFormat.Rtf)

            AppendSuffixToSelection(SelArea, Tx1Text)

            ' Copies the formatted text to clipboard
            Tx1Text.Copy()
            Application.DoEvents()

            ' Replace the cell separators in the plain text with commas
            DataObj = New DataObject
            Dim Unicode_Text As String
            Dim old_text As String
            Dim new_text As String
            Unicode_Text = Clipboard.GetText(TextDataFormat.UnicodeText)
            old_text = _cellSuffix & Environment.NewLine
            new_text = ","
            ' A cell ending in the suffix and followed by a line break is joined to the next cell,
            ' so cells "A", "B", "C" of one row give "A,B,C"; the row's last cell has no suffix,
            ' so rows stay on separate lines.
            Unicode_Text = Replace(Unicode_Text, old_text, new_text)
            DataObj.SetData(DataFormats.Rtf, CObj(Str1))
            DataObj.SetData(DataFormats.UnicodeText, CObj(Unicode_Text))
            ' Both formats go into one data object, replacing the clipboard contents from the
            ' second copy.
            Clipboard.SetDataObject(DataObj)
        End If 'MarkTablesInSelection

        FileHelper.DeleteFile(Str)

        GetFirstPanel().Controls.Remove(Tx1Text)
        Tx1Text.Dispose()
        Application.DoEvents()

        textControl1.Focus()
    End Sub

    ' Returns -1 if a table has a cell starting within the selection, otherwise 0.
    ' With Switch set, such tables get ID 20 and the others ID 10.
    Private Function MarkTablesInSelection(ByRef SelArea As TXTextControl.Selection, _
                                           ByRef Tx1Text As TXTextControl.TextControl, _
                                           ByVal Switch As Boolean) As Integer

        Dim StartFS As Integer = SelArea.Start
        Dim StopFS As Integer = SelArea.Start + SelArea.Length
        Dim ImageOnTable As Boolean = False
        Dim ImageOnCell As Boolean = False
        Dim Table_ As TXTextControl.Table
        Dim Cell_ As TXTextControl.TableCell

        ' A cell counts when its Start minus one lies between the selection bounds: with Start 20
        ' and Length 10 the bounds are 20 and 30, so cells with Start 21 to 31 match.
        For Each Table_ In Tx1Text.Tables
            With Table_
                ImageOnCell = False
                For Each Cell_ In .Cells
                    If Cell_.Start - 1 >= StartFS And Cell_.Start - 1 <= StopFS Then
                        ImageOnCell = True
                        Exit For
                    End If
                Next Cell_
                If ImageOnCell Then
                    ImageOnTable = True
                    If Switch Then
                        .ID = 20
                    Else
                        ' Without Switch, the first table with a match ends the search and no IDs
                        ' are changed.
                        Exit For
                    End If
                Else
                    If Switch Then
                        .ID = 10 ' Used to track the Table.
                    End If
                End If
            End With 'Table_
        Next Table_ ' Tables

        Return ImageOnTable
    End Function

    Private Sub AppendSuffixToSelection(ByRef SelArea As TXTextControl.Selection, _
                                        ByRef Tx1Text As TXTextControl.TextControl)

        Dim AddCount As Integer
        Dim StopFS As Integer
        Dim StartFS As Integer = SelArea.Start
        StopFS = SelArea.Start + SelArea.Length
        AddCount = 0

        ' Which branch runs depends on whether GetItem finds a table at the temporary control's
        ' current position.
        Dim Table_ As TXTextControl.Table = Tx1Text.Tables.GetItem()
        Dim Table2_ As TXTextControl.Table
        Dim Cell_ As TXTextControl.TableCell

        If Table_ Is Nothing Then
            ' Move the cursor to the start of the text.
            Tx1Text.Selection.Start = 0
            Tx1Text.Selection.Length = 0
            For Each Table2_ In Tx1Text.Tables
                With Table2_
                    If .ID = 20 Then

                        ' Last non-empty column on each row.
                        Dim Cell_1() As Integer
                        ' ReDim gives indices 0 to Rows.Count, so row numbers up to Rows.Count can
                        ' be used as indices directly.
                        ReDim Cell_1(.Rows.Count)
                        For Each Cell_ In .Cells
                            If Cell_.Length > -1 Then
                                ' Later cells overwrite earlier ones, so each row ends up holding
                                ' the column of the last cell visited in that row.
                                Cell_1(Cell_.Row) = Cell_.Column
                            End If
                        Next Cell_

                        For Each Cell_ In .Cells
                            If Cell_.Length > -1 Then

                                ' Remove all existing line breaks in the cell
                                Cell_.Text = Replace(Cell_.Text, Environment.NewLine, StringTable.GetString(50054))

                                ' The row's last recorded column never gets a suffix, so each row
                                ' ends without one.
                                If Cell_.Column < Cell_1(Cell_.Row) Then
                                    ' Check if cell is on the selection
                                    If Cell_.Start - 1 >= StartFS And Cell_.Start - 1 <= StopFS + AddCount - 1 Then
                                        With Cell_
                                            .Text = .Text & _cellSuffix
                                            ' Each added suffix moves later text forward, so
                                            ' AddCount widens the upper bound; with a 3-character
                                            ' suffix, after two cells a bound of 50 becomes 50 + 6
                                            ' - 1 = 55.
                                            AddCount = AddCount + _cellSuffix.Length
                                        End With
                                    End If
                                End If
                            End If 'Cell_.Length > -1
                        Next Cell_
                    End If 'ID = 20
                End With 'Table2_
            Next Table2_ ' Tables
        Else 'Table_
            Tx1Text.Selection.Length = 0

            ' R_Max and C_Max take the row and column of the cell at the current position; Row_Max
            ' and Col_Max take those of the cell at the selection's last character.
            Dim R_Max As Integer = Table_.Cells.GetItem().Row
            Dim C_Max As Integer = Table_.Cells.GetItem().Column
            Tx1Text.Selection.Start = SelArea.Start + SelArea.Length - 1

            Dim Row_Max As Integer = Table_.Cells.GetItem().Row
            Dim Col_Max As Integer = Table_.Cells.GetItem().Column

            With Table_

                Dim Cell_1() As Integer
                ReDim Cell_1(.Rows.Count)

                For Each Cell_ In .Cells
                    If Cell_.Length > -1 Then
                        ' Only columns up to Col_Max are recorded, so a row's limit is its last
                        ' cell at or before that column.
                        Cell_1(Cell_.Row) = If(Cell_.Column <= Col_Max, Cell_.Column, Cell_1(Cell_.Row))
                    End If
                Next Cell_

                For Each Cell_ In .Cells
                    If Cell_.Length > -1 Then

                        ' Remove all existing line breaks in the cell
                        Cell_.Text = Replace(Cell_.Text, Environment.NewLine, StringTable.GetString(50054))

                        ' Figure out if on the table
                        If (Cell_.Row >= R_Max) And (Cell_.Row <= Row_Max) _
                            And (Cell_.Column >= C_Max) And (Cell_.Column < Col_Max) Then

                            If Cell_.Column < Cell_1(Cell_.Row) Then
                                ' Check if cell is on the selection
                                If Cell_.Start - 1 >= StartFS And Cell_.Start - 1 <= StopFS + AddCount - 1 Then
                                    With Cell_
                                        .Text = .Text & _cellSuffix
                                        AddCount = AddCount + _cellSuffix.Length
                                    End With
                                End If
                            End If
                        End If 'R_Max <= Cell_.Row <= Row_Max and C_Max <= Cell_.Column < Col_Max

                    End If 'Cell_.Length > -1
                Next Cell_
            End With 'Table_
        End If ' Table_ Is Nothing

        Tx1Text.Selection.Start = SelArea.Start
        ' The selection is extended by AddCount so the next copy includes all the added suffix
        ' text.
        Tx1Text.Selection.Length = SelArea.Length + AddCount

        Application.DoEvents()
    End Sub

    Private Sub OnHelpMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
        Application.DoEvents()

        Dim S_ As String = CType(sender, ToolStripMenuItem).Name

        Select Case S_

            ' Only the output help item opens a page; any other sender is ignored.
            Case Menu_Help_OutputHelp.Name
                Dim HelpHTML As String = "RENLEVO_Output.htm"
                HelpLauncher.ShowHelp(HelpHTML, 0)

        End Select
    End Sub

    Private Sub EnableInternalClipboard(ByVal sender As Object, ByVal e As EventArgs)
        ' These two handlers only switch the shared ToolTipHelper.InternalClipboard flag on or
        ' off.
        ToolTipHelper.InternalClipboard = True
    End Sub

    Private Sub DisableInternalClipboard(ByVal sender As Object, ByVal e As EventArgs)
        ToolTipHelper.InternalClipboard = False
    End Sub

#End Region

End Class

End Namespace
