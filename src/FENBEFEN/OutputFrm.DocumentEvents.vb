' Reacts to events from the embedded TX Text Control editor and writes report content into it.
' Caret moves, scrolling and tree rebuilds on long documents are passed to three timers. Each
' timer's Tick handler does the work once and switches the timer off. That work is rebuilding the
' navigation tree, updating the page label, or highlighting the tree node for the caret's section.
' Tree nodes and document targets are linked by name and by a node Tag equal to the target's start
' position, and both SelectNodeTextRange and InputPositionEvents rely on this. CheckTargetChanged
' keeps the last list of target names seen, so the tree is rebuilt only when that list differs.
Imports System.IO
Imports System.Drawing.Imaging
Imports TXTextControl
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class OutputFrm
    Inherits Form

    ''' <summary>
    ''' Zoom mode. FitToWidth and FitToWindow make OnTextControlResize recompute the zoom on every
    ''' editor resize, while Normal leaves the zoom alone.
    ''' </summary>
    Enum _PageFit
        Normal = 0
        FitToWidth = 1
        FitToWindow = 2
    End Enum
    Enum _PageView
        PageLayout = 0
        Continuous
    End Enum

    Private Enum LineSpacing
        Tight = 10
        Loose = 20
    End Enum

    ''' <summary>
    ''' Hides each of the three buttons once its left edge comes within 5 pixels of the status
    ''' label's right edge, and shows it again when the gap is wider. Example: with the label ending
    ''' at 200, a button at 204 is hidden and one at 205 is shown. Does nothing until _isInitialized
    ''' is set.
    ''' </summary>
    Private Sub OnSplitterMoved(ByVal d1 As Object, ByVal e1 As SplitterEventArgs)
        If _isInitialized Then
            With PreviewButton
                If .Left < StatusLabel.Right + 5 Then
                    .Visible = False
                Else
                    .Visible = True
                End If
            End With
            With OkButton
                If .Left < StatusLabel.Right + 5 Then
                    .Visible = False
                Else
                    .Visible = True
                End If
            End With
            With NextButton
                If .Left < StatusLabel.Right + 5 Then
                    .Visible = False
                Else
                    .Visible = True
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Routes six context-menu items to the one shared OnContextMenuItemClick handler, which has to
    ''' tell them apart by sender. Calling this twice would attach every handler twice.
    ''' </summary>
    Private Sub WireButtonClicks()
        AddHandler ZoomMenuItem.Click, AddressOf OnContextMenuItemClick
        AddHandler HelpMenuItem.Click, AddressOf OnContextMenuItemClick
        AddHandler FitWidthMenuItem.Click, AddressOf OnContextMenuItemClick
        AddHandler FitPageMenuItem.Click, AddressOf OnContextMenuItemClick
        AddHandler GetMenuItem145().Click, AddressOf OnContextMenuItemClick
        AddHandler GetMenuItem156().Click, AddressOf OnContextMenuItemClick
    End Sub

    ''' <summary>
    ''' Selects the text that belongs to the selected navigation node. The selection starts at the
    ''' beginning of the line holding the node's position and runs to the beginning of the line
    ''' holding the next node at the same or a higher level, or to the document end if there is
    ''' none. A node must be selected, and any node whose level digit is not 1 must have a parent.
    ''' </summary>
    Private Sub SelectNodeTextRange()
        Dim SelEnd As Integer
        Dim SelStart As Integer
        textControl1.Focus()
        Dim NodePosition As Integer = CInt(NavigationTree.SelectedNode.Tag)
        textControl1.InputPosition = New TXTextControl.InputPosition(NodePosition - 1)
        Dim CurrentLine As Integer = textControl1.InputPosition.Line
        ' Lines is 1-based. A position inside the first line starts the selection at 0. Otherwise
        ' the caret steps back one character at a time until it leaves the line, and one past that
        ' point is the line's first character. Example: a line starting at 40 with the node at 45
        ' walks back to 39, so SelStart is 40.
        If textControl1.InputPosition.TextPosition < textControl1.Lines(1).Start + textControl1.Lines(1).Length Then
            SelStart = 0
        Else
            While textControl1.InputPosition.Line = CurrentLine
                CurrentLine = textControl1.InputPosition.Line
                textControl1.InputPosition = New TXTextControl.InputPosition(textControl1.InputPosition.TextPosition - 1)
            End While
            SelStart = textControl1.InputPosition.TextPosition + 1
        End If
        ' Name(1) is the name's second character, read as the level digit. A level-1 node ends at
        ' the line of the next root, or at the document end if it is the last root.
        If Val(NavigationTree.SelectedNode.Name(1)) = 1 Then
            If NavigationTree.Nodes.Count - 1 = NavigationTree.SelectedNode.Index Then
                SelEnd = textControl1.Lines(textControl1.Lines.Count).Start + textControl1.Lines(textControl1.Lines.Count).Length
            Else
                textControl1.InputPosition = New TXTextControl.InputPosition(CInt(NavigationTree.Nodes(NavigationTree.SelectedNode.Index + 1).Tag) - 1)
                CurrentLine = textControl1.InputPosition.Line
                While textControl1.InputPosition.Line = CurrentLine
                    CurrentLine = textControl1.InputPosition.Line
                    textControl1.InputPosition = New TXTextControl.InputPosition(textControl1.InputPosition.TextPosition - 1)
                End While
                SelEnd = textControl1.InputPosition.TextPosition + 1
            End If
        ElseIf NavigationTree.SelectedNode.Parent.Nodes.Count - 1 = NavigationTree.SelectedNode.Index Then
            If NavigationTree.Nodes.Count - 1 = NavigationTree.SelectedNode.Parent.Index Then
                SelEnd = textControl1.Lines(textControl1.Lines.Count).Start + textControl1.Lines(textControl1.Lines.Count).Length
            Else
                textControl1.InputPosition = New TXTextControl.InputPosition(CInt(NavigationTree.Nodes(NavigationTree.SelectedNode.Parent.Index + 1).Tag) - 1)
                CurrentLine = textControl1.InputPosition.Line
                While textControl1.InputPosition.Line = CurrentLine
                    CurrentLine = textControl1.InputPosition.Line
                    textControl1.InputPosition = New TXTextControl.InputPosition(textControl1.InputPosition.TextPosition - 1)
                End While
                SelEnd = textControl1.InputPosition.TextPosition + 1
            End If
        Else
            ' Any other child ends where its next sibling's line starts, found with the same
            ' backward walk.
            textControl1.InputPosition = New TXTextControl.InputPosition(CInt(NavigationTree.SelectedNode.Parent.Nodes(NavigationTree.SelectedNode.Index + 1).Tag) - 1)
            CurrentLine = textControl1.InputPosition.Line
            While textControl1.InputPosition.Line = CurrentLine
                CurrentLine = textControl1.InputPosition.Line
                textControl1.InputPosition = New TXTextControl.InputPosition(textControl1.InputPosition.TextPosition - 1)
            End While
            SelEnd = textControl1.InputPosition.TextPosition + 1
        End If
        ' Select takes a start and a length. Example: SelStart 40 and SelEnd 120 select 80
        ' characters.
        textControl1.Select(SelStart, SelEnd - SelStart)
    End Sub

    ''' <summary>
    ''' Re-applies the fit zoom only in the two fit modes, and never while the window is minimized,
    ''' so minimizing does not recompute the zoom.
    ''' </summary>
    Private Sub OnTextControlResize(ByVal d1 As Object, ByVal e1 As System.EventArgs) Handles textControl1.Resize

        If _isInitialized = True Then
            If Me.WindowState <> FormWindowState.Minimized Then
                If PageFit = _PageFit.FitToWidth Or PageFit = _PageFit.FitToWindow Then
                    ApplyPageFitZoom()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every edit marks the document dirty and updates the save state first. When ProcNotRunning is
    ''' True, it refreshes the page label and, if the navigation panel is showing, rebuilds the tree
    ''' only when the target names changed. Documents over 30 pages hand that rebuild to
    ''' RefreshTimer's 2-second tick instead of rebuilding on each edit.
    ''' </summary>
    Sub OnDocumentChanged(ByVal d1 As Object, ByVal e1 As EventArgs) Handles textControl1.Changed
        _fileHandler.DocumentDirty = True
        UpdateSaveState()
        If ProcNotRunning = True Then
            VerticalScrollEvents()
            If ContentSplitter.Panel1Collapsed = False Then
                ' CheckTargetChanged also stores the current names as the new baseline. It must
                ' therefore run once per change, because a second call with no edit in between
                ' returns False.
                TargetChangedFlag = CheckTargetChanged()
                If TargetChangedFlag Then
                    If textControl1.Pages > 30 Then
                        RefreshTimer.Dispose()
                        RefreshTimer.Enabled = True
                        RefreshTimer.Interval = 2000
                    Else
                        TreeView_Init()
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Handles caret moves by arming AutoSaveTimer at 100 ms. OnInputPositionStopped then runs
    ''' InputPositionEvents, which keeps the tree search out of the caret event itself.
    ''' </summary>
    Private Sub OnDelayedRefreshTick(ByVal d2 As Object, ByVal e2 As System.EventArgs) Handles textControl1.InputPositionChanged
        AutoSaveTimer.Dispose()
        AutoSaveTimer.Enabled = True
        AutoSaveTimer.Interval = 100
    End Sub

    ''' <summary>
    ''' Records the change only after initialization, so page setup applied while the form loads
    ''' does not set PageFormatChanged.
    ''' </summary>
    Private Sub OnPageFormatChanged(ByVal d1 As Object, ByVal e1 As System.EventArgs) Handles textControl1.PageFormatChanged
        If _isInitialized = True Then
            PageFormatChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Cursor.Position is in screen coordinates. PointToClient converts it so the menu opens at the
    ''' pointer, relative to the form.
    ''' </summary>
    Private Sub OnImageRightClick(ByVal d3 As Object, ByVal e3 As ImageEventArgs) Handles textControl1.ImageRightClicked
        Me.EditContextMenu.Show(Me, Me.PointToClient(Cursor.Position))
    End Sub
    Private Sub OnExportImageRequested(ByVal d1 As Object, ByVal e1 As System.EventArgs) Handles textControl1.ImageDoubleClicked
        ExportPageImage()
    End Sub

    Private Sub OnDocumentLinkClick(ByVal d3 As Object, ByVal e3 As DocumentLinkEventArgs)
        Dim bol As Boolean
        bol = e3.DocumentLink.ScrollTo()
    End Sub

    ''' <summary>
    ''' Only targets that begin with lowercase "www" are passed to Process.Start. Any other target,
    ''' such as one starting with "http", is ignored here.
    ''' </summary>
    Private Sub OnHypertextLinkClick(ByVal d3 As Object, ByVal e3 As HypertextLinkEventArgs)
        Dim p As Process
        If e3.HypertextLink.Target.StartsWith("www") Then
            p = Process.Start(e3.HypertextLink.Target)
        End If
    End Sub
    ''' <summary>
    ''' Scrolling arms RefreshTimer2 at 100 ms. OnScrollStopped then updates the page label and
    ''' turns the timer off.
    ''' </summary>
    Private Sub OnVerticalScrollTick(ByVal d1 As Object, ByVal e1 As System.EventArgs) Handles textControl1.VScroll
        RefreshTimer2.Dispose()
        RefreshTimer2.Enabled = True
        RefreshTimer2.Interval = 100
    End Sub
    ''' <summary>
    ''' Fires for the delayed rebuild that OnDocumentChanged arms for long documents, then disables
    ''' itself.
    ''' </summary>
    Private Sub OnTargetCheckTick(ByVal d5 As Object, ByVal e5 As System.EventArgs) Handles RefreshTimer.Tick
        TreeView_Init()
        RefreshTimer.Enabled = False
    End Sub
    Private Sub OnScrollStopped(ByVal d6 As Object, ByVal e6 As System.EventArgs) Handles RefreshTimer2.Tick
        VerticalScrollEvents()
        RefreshTimer2.Enabled = False
    End Sub
    ''' <summary>
    ''' Runs the caret highlight for this arming and switches AutoSaveTimer off again.
    ''' </summary>
    Private Sub OnInputPositionStopped(ByVal d7 As Object, ByVal e7 As System.EventArgs) Handles AutoSaveTimer.Tick
        InputPositionEvents()
        AutoSaveTimer.Enabled = False
    End Sub
    ''' <summary>
    ''' Highlights the navigation node for the section that holds the caret. The caret is first
    ''' moved to the end of its line, then the last target starting at or before that point is
    ''' chosen. The loop depends on DocumentTargets being listed in document order. Example: with
    ''' targets at 10, 50 and 90 and the line ending at 60, the target at 50 is chosen, and a caret
    ''' before 10 chooses the first target. Nothing happens if ProcNotRunning is False, the tree is
    ''' empty, or no target or node matches.
    ''' </summary>
    Public Sub InputPositionEvents()
        Dim xInputPos As Integer
        Dim CurrentTarget As DocumentTarget = Nothing
        If ProcNotRunning = True Then
            If Me.NavigationTree.Nodes.Count > 0 Then
                ' A caret on the document's last character uses that character. Otherwise the
                ' first line whose last character lies past the caret supplies its end position.
                If textControl1.InputPosition.TextPosition = textControl1.Lines(textControl1.Lines.Count).Start + textControl1.Lines(textControl1.Lines.Count).Length - 1 Then
                    xInputPos = textControl1.Lines(textControl1.Lines.Count).Start + textControl1.Lines(textControl1.Lines.Count).Length - 1
                Else
                    For Each l As Line In textControl1.Lines
                        If l.Start + l.Length - 1 > textControl1.InputPosition.TextPosition Then
                            xInputPos = l.Start + l.Length
                            Exit For
                        End If
                    Next
                End If
                ' NumTargets stays 0 until a target at or before xInputPos has been seen, which
                ' lets the first target win when the caret comes before all of them.
                Dim NumTargets As Integer = 0
                Dim PreviousWord As Color
                Dim CurrentWord As Color
                ' PreviousWord is the highlight colour. CurrentWord is the colour used to clear
                ' the previously highlighted node.
                PreviousWord = NodeBackColor
                CurrentWord = Color.White
                For Each t As DocumentTarget In textControl1.DocumentTargets
                    If xInputPos < t.Start Then
                        If NumTargets = 0 Then
                            CurrentTarget = t
                        End If
                        Exit For
                    Else
                        CurrentTarget = t
                        NumTargets += 1
                    End If
                Next
                If CurrentTarget Is Nothing Then
                    Exit Sub
                End If
                Dim objHitTestedNodes() As System.Windows.Forms.TreeNode
                objHitTestedNodes = NavigationTree.Nodes.Find(CurrentTarget.TargetName, True)
                Dim TName As String
                ' If the level digit is not 2 and nothing matched, the search is retried with the
                ' first letter swapped: "d" becomes "i", and any other first letter becomes "d".
                ' Example: "i1x" is retried as "d1x".
                If Val(CurrentTarget.TargetName(1)) <> 2 Then
                    If objHitTestedNodes.Length = 0 Then
                        TName = CurrentTarget.TargetName
                        Dim NewThing As String = Microsoft.VisualBasic.Left(TName, 1)
                        Dim NewThing2 As String = Microsoft.VisualBasic.Right(TName, TName.Length - 1)
                        If NewThing = "d" Then
                            NewThing = "i"
                        Else
                            NewThing = "d"
                        End If
                        TName = NewThing & NewThing2
                        objHitTestedNodes = NavigationTree.Nodes.Find(TName, True)
                    End If
                End If
                If objHitTestedNodes.Length = 0 Then Exit Sub
                ' PreviousNode persists between calls as the single painted node, so its highlight
                ' is cleared before a new one is set.
                If PreviousNode Is Nothing Then
                Else
                    PreviousNode.BackColor = CurrentWord
                End If
                ' Several nodes can share a name, so the match is the node whose Tag equals the
                ' target's start position.
                For Each m As TreeNode In objHitTestedNodes
                    If m.Tag = CurrentTarget.Start Then
                        ' Title nodes are the tree's roots. Their names start with a hidden string-table
                        ' prefix, so the root test stands for the name's level digit.
                        If m.Parent Is Nothing Then
                            m.BackColor = PreviousWord
                            PreviousNode = m
                        Else
                            ' A child under a collapsed parent cannot be seen, so the parent is
                            ' highlighted and remembered instead.
                            If m.Parent.IsExpanded Then
                                m.BackColor = PreviousWord
                                PreviousNode = m
                            Else
                                m.Parent.BackColor = PreviousWord
                                PreviousNode = m.Parent
                            End If
                        End If
                        Exit For
                    End If
                Next

                If PreviousNode Is Nothing Then
                Else
                    ' EnsureVisible expands and scrolls the tree so the highlighted node is on
                    ' screen.
                    If PreviousNode.IsVisible = False Then
                        PreviousNode.EnsureVisible()
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the page at the scroll position, in print layout only. One page span is the page
    ''' height times 72/5 plus the 567-twip gap. CInt rounds to the nearest value, so the label
    ''' moves on past the midpoint of a span. Example: a height of 1000 gives a span of 14967, and a
    ''' Y of 30000 gives 2.004 + 1, shown as page 3. The result is clamped to 1 through Pages.
    ''' </summary>
    Public Sub VerticalScrollEvents()
        Dim LabelCurrentPage As Integer
        Dim ncurpg As Double
        Dim Spaceval As Integer = 567 'Twips
        If textControl1.ViewMode = TXTextControl.ViewMode.PrintLayout Then

            ncurpg = textControl1.ScrollLocation.Y / ((textControl1.PageSize.Height * (72 / 5) + Spaceval))
            LabelCurrentPage = CInt(ncurpg + 1)

            If LabelCurrentPage < 1 Then
                LabelCurrentPage = 1
            End If
            If LabelCurrentPage > textControl1.Pages Then LabelCurrentPage = textControl1.Pages

            TitleLabel.Text = "Page " & LabelCurrentPage & " of " & textControl1.Pages
        Else
            TitleLabel.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Shows the image from Images.GetItem at original size in a BigPicFrm, using a .gif name for
    ''' metafiles and a .jpg name otherwise. With SaveMode set to URL, saving the document to the
    ''' temp .tx2 file stores the image by URL instead of embedding it. The picture box is then
    ''' loaded from FName, which must exist by then because FileMode.Open throws on a missing file.
    ''' SaveMode goes back to Embedded afterwards, and the slot is marked as taken.
    ''' </summary>
    Private Sub ExportPageImage()
        Dim FName As String
        Dim ImageCount As Integer
        ImageCount = FindFreeImageSlot()
        Dim newImage As TXTextControl.Image = textControl1.Images.GetItem
        If ReportPrinter.IsMetafile(newImage.FileName) Then
            newImage.ExportFileName = StringTable.GetString(327720) & ImageCount & "OriginalSize.gif"
            newImage.ExportFilterIndex = 3
            FName = ReportSettings.OutputPath & "BigImg" & ImageCount & "OriginalSize.gif"
        Else
            newImage.ExportFileName = StringTable.GetString(327720) & ImageCount & "OriginalSize.jpg"
            newImage.ExportFilterIndex = 5
            FName = ReportSettings.OutputPath & "BigImg" & ImageCount & "OriginalSize.jpg"
        End If
        Dim Psav As New SaveSettings
        Psav.ImageSavePath = ReportSettings.OutputPath & StringTable.GetString(162435)
        newImage.SaveMode = ImageSaveMode.URL
        Dim newTextForm As New BigPicFrm
        newTextForm.CopyFName = FName
        newTextForm.Show()

        textControl1.Save(ReportSettings.TempFolder & "\AnimatedImage.tx2", StreamType.InternalFormat, Psav)
        Dim fs As New System.IO.FileStream(FName, IO.FileMode.Open)
        newTextForm.LogoPictureBox.BackgroundImage = Drawing.Image.FromStream(fs)
        fs.Close()
        newTextForm.LogoPictureBox.Tag = ImageCount
        newTextForm.HeightandWidth()
        ReportSettings.ImageClosed(ImageCount) = True
        newImage.SaveMode = ImageSaveMode.Embedded
    End Sub
    ''' <summary>
    ''' Returns the first slot from 1 to 1000 whose ImageClosed entry is not True. If all 1000
    ''' entries are True, the loop never assigns FreeSlot, so 0 is returned.
    ''' </summary>
    Private Function FindFreeImageSlot() As Integer
        Dim CurrCount As Integer
        Dim FreeSlot As Integer
        For CurrCount = 1 To 1000
            If ReportSettings.ImageClosed(CurrCount) = True Then
            Else
                FreeSlot = CurrCount
                Exit For
            End If
        Next
        Return FreeSlot
    End Function

    ''' <summary>
    ''' Reports whether the ordered list of target names differs from the last one seen, and makes
    ''' the current list the baseline when it does. The first call always returns True. Example: a
    ''' baseline of A,B against a current A,C differs at index 1 and returns True, and the same list
    ''' again returns False. A document with no targets gives an empty array, because ReDim with -1
    ''' creates zero elements.
    ''' </summary>
    Public Function CheckTargetChanged() As Boolean
        Dim CurrentTargetIndex As Integer = 0
        Dim aTarget As DocumentTarget
        ReDim CurrentTargets(textControl1.DocumentTargets.Count - 1)
        For Each aTarget In textControl1.DocumentTargets
            CurrentTargets(CurrentTargetIndex) = aTarget.TargetName
            CurrentTargetIndex += 1
        Next
        If PreviousTargets Is Nothing Then
            CheckTargetChanged = True
        Else
            CheckTargetChanged = False
            If CurrentTargets.Length <> PreviousTargets.Length Then
                CheckTargetChanged = True
            Else
                For CurrentTargetIndex = 0 To textControl1.DocumentTargets.Count - 1
                    If CurrentTargets(CurrentTargetIndex) <> PreviousTargets(CurrentTargetIndex) Then
                        CheckTargetChanged = True
                        Exit For
                    End If
                Next
            End If
        End If
        If CheckTargetChanged = True Then
            ReDim PreviousTargets(textControl1.DocumentTargets.Count - 1)
            ' Clone gives the baseline its own array, separate from CurrentTargets.
            PreviousTargets = CType(CurrentTargets.Clone(), String())
        End If
    End Function


    ''' <summary>
    ''' Writes LineText at the selection as plain black text. InStr returns 0 when "Target#" is
    ''' absent. Text that contains it also gets a DocumentTarget named after the trimmed text with
    ''' the current time appended, while Name keeps only the trimmed text. The caret steps back one
    ''' character so the target is added inside the text just written, then returns to where writing
    ''' continues.
    ''' </summary>
    Public Sub WriteNewLine(ByVal NumTexts As Long, ByVal LineText As String)
        Dim newImage As New TXTextControl.Image
        Dim d As DateTime = DateTime.Now
        textControl1.Selection.Bold = False
        textControl1.Selection.ForeColor = Color.Black
        textControl1.Selection.Text = LineText
        Dim newTarget As DocumentTarget
        Dim texttofind As String
        Dim TargetFound As Integer
        texttofind = LineText.Trim
        TargetFound = InStr(texttofind, "Target#")
        If TargetFound > 0 Then
            newTarget = New DocumentTarget(texttofind & d)
            newTarget.Name = texttofind
            newTarget.ID = 2
            Dim xinputpos As Integer
            xinputpos = textControl1.InputPosition.TextPosition
            textControl1.InputPosition = New TXTextControl.InputPosition(xinputpos - 1)
            Dim TargetAdded As Boolean = textControl1.DocumentTargets.Add(newTarget)
            textControl1.InputPosition = New TXTextControl.InputPosition(xinputpos)
        End If
    End Sub

    Public Sub WritePageBreak()
        textControl1.Selection.Text = vbFormFeed
    End Sub

    ''' <summary>
    ''' Uses the same target handling as WriteNewLine, with the colour and boldness chosen by the
    ''' caller.
    ''' </summary>
    Public Sub WriteNewLineColor(ByVal NumTexts As Long, ByVal LineText As String, ByVal Color1 As Color, ByVal Bold1 As Boolean)
        Dim d As DateTime = DateTime.Now
        textControl1.Selection.Bold = Bold1
        textControl1.Selection.ForeColor = Color1
        textControl1.Selection.Text = LineText
        Dim newTarget As DocumentTarget
        Dim texttofind As String
        Dim TargetFound As Integer
        texttofind = LineText.Trim
        TargetFound = InStr(texttofind, "Target#")
        If TargetFound > 0 Then
            newTarget = New DocumentTarget(texttofind & d)
            newTarget.Name = texttofind
            newTarget.ID = 2
            Dim xinputpos As Integer
            xinputpos = textControl1.InputPosition.TextPosition
            textControl1.InputPosition = New TXTextControl.InputPosition(xinputpos - 1)
            Dim TargetAdded As Boolean = textControl1.DocumentTargets.Add(newTarget)
            textControl1.InputPosition = New TXTextControl.InputPosition(xinputpos)
        End If
    End Sub


    ''' <summary>
    ''' Inserts an embedded image at location, scaled by DisplayRatio. In the second branch, each
    ''' axis is multiplied by the Metafile's pixel size divided by the inserted size in pixels. That
    ''' correction reads insertImage.Size, so it comes after Images.Add. Example: a Metafile 400
    ''' pixels wide against an inserted width of 200 doubles the horizontal scaling.
    ''' </summary>
    Public Sub WriteNewEMFImage(ByVal NewImage As String, ByVal location As Integer, DisplayRatio As Double, PictureHeight As Double, PictureWidth As Double)
        Dim insertImage As New TXTextControl.Image
        Dim emfimage As Metafile
        insertImage.SaveMode = ImageSaveMode.Embedded
        insertImage.FileName = NewImage
        insertImage.VerticalScaling = CInt(insertImage.VerticalScaling * DisplayRatio)
        insertImage.HorizontalScaling = CInt(insertImage.HorizontalScaling * DisplayRatio)
        If ReportPrinter.IsMetafile(NewImage) = True Then
            insertImage.FilterIndex = 4
            textControl1.Images.Add(insertImage, location)
        Else
            emfimage = New Metafile(NewImage)
            insertImage.FilterIndex = 7
            textControl1.Images.Add(insertImage, location)
            insertImage.HorizontalScaling = CInt(insertImage.HorizontalScaling * (emfimage.Width / ProgressReporter.TwipsToPixelsX(insertImage.Size.Width)))
            insertImage.VerticalScaling = CInt(insertImage.VerticalScaling * (emfimage.Height / ProgressReporter.TwipsToPixelsY(insertImage.Size.Height)))
            emfimage.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' The Boolean from Add is not checked, and the text plus a trailing tab goes into whatever
    ''' header GetItem returns.
    ''' </summary>
    Public Sub WriteHeader(ByVal HeaderText1 As String, ByVal bold As Boolean, ByVal location As Integer)
        Dim xbool As Boolean
        xbool = textControl1.HeadersAndFooters.Add(HeaderFooterType.Header)
        textControl1.HeadersAndFooters.GetItem(HeaderFooterType.Header).Selection.Text = HeaderText1 & vbTab
    End Sub

    ''' <summary>
    ''' Writes "Page " into the header, followed by a page-number field in Arabic numerals that
    ''' starts at 1.
    ''' </summary>
    Public Sub WriteHeaderPage()
        Dim xbool As Boolean
        xbool = textControl1.HeadersAndFooters.Add(HeaderFooterType.Header)
        Dim pageNumber As New PageNumberField
        pageNumber.NumberFormat = NumberFormat.ArabicNumbers
        pageNumber.StartNumber = 1
        textControl1.HeadersAndFooters.GetItem(HeaderFooterType.Header).Selection.Text = "Page "
        xbool = textControl1.HeadersAndFooters.GetItem(HeaderFooterType.Header).PageNumberFields.Add(pageNumber)
    End Sub

End Class

End Namespace
