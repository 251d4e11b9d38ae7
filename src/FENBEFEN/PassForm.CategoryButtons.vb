' Turns the outline menu and the procedure list into the form's category data and a row of
' category buttons. BuildNodes walks the outline built by OutlineMenuBuilder and flattens each
' entry and link into _categoryRules through FillNode. Clicks on the buttons and on their shared
' context menu all act on _selectedIndex, which OnButtonMouseDown sets from the button's Tag.
' OnDropDownOpening and OnDropDownClosed move focus to the clicked button and back while the menu
' is open, using _isExpanded. LoadComboItems gathers the procedures' outline words into a sorted,
' de-duplicated keyword list and then removes a fixed set of string-table words.
Imports RENLEVO1
Imports System.ComponentModel
Imports FarPoint.Win.Spread.CellType
Imports TXTextControl
Imports System.Text
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports Reporting
'This file contains code for the new interface manager
Namespace FENBEFEN
Partial Public NotInheritable Class PassForm
    Inherits System.Windows.Forms.Form

    Private Sub BuildNodes()
        ' X is the current upper bound of _categoryRules; slot 0 is never filled because Cnt is
        ' incremented before each use.
        Dim X As Integer = 200
        ReDim _categoryRules(X)
        ' The outline is rebuilt first so Depth, Children and Entries reflect the current
        ' procedures before flattening.
        OutlineMenuBuilder.BuildOutlineMenu(_outputState, False)
        Dim Cnt As Integer = 0
        For I = 1 To _outputState.Depth
            For J = 1 To _outputState.Children(I).Index
                Cnt += 1
                ' Grows in steps of 100 once the count passes the bound, so the 201st node raises
                ' X to 300 and keeps the earlier nodes through Preserve.
                If Cnt > X Then
                    X += 100
                    ReDim Preserve _categoryRules(X)
                End If
                ' An entry node gets ProcNumber 0, and its description joins the group and entry
                ' titles with the same string-table text used between all titles.
                FillNode(_categoryRules(Cnt), _outputState.Children(I).Title & StringTable.GetString(352346) & _outputState.Children(I).Entries(J).Title, I, J, 0, _outputState.Children(I).Entries(J).Destination, False)
                ' Each link under the entry becomes its own node right after its entry, carrying
                ' its index K as ProcNumber.
                For K = 1 To _outputState.Children(I).Entries(J).Depth
                    Cnt += 1
                    If Cnt > X Then
                        X += 100
                        ReDim Preserve _categoryRules(X)
                    End If
                    FillNode(_categoryRules(Cnt), _outputState.Children(I).Title & StringTable.GetString(352346) & _outputState.Children(I).Entries(J).Title & StringTable.GetString(352346) & _outputState.Children(I).Entries(J).Links(K).Title, I, J, K, _outputState.Children(I).Entries(J).Links(K).Destination, False)
                Next K
            Next J
        Next I
    End Sub

    'This sub loads the data structure from TreeType to ListType
    Private Sub FillNode(ByRef List As ConfidenceLimits.CategoryRule, ByVal Description As String, ByVal GroupNumber As Integer, ByVal SubGroupNumber As Integer, ByVal ProcNumber As Integer, ByVal Location As String, ByVal AlphaOrder As Boolean)
        ' List is ByRef so these writes reach the caller's array element.
        List.Description = Description
        List.GroupNumber = GroupNumber
        List.SubGroupNumber = SubGroupNumber
        List.ProcNumber = ProcNumber
        Dim Words() As String = Nothing
        Dim SortedOrder() As Integer
        Dim i As Integer
        ' Location holds procedure numbers; Desplit returns their count and the loops read Words
        ' from index 1. For three numbers 4, 9 and 2, NumWords is 3, _recentFiles(1..3) holds the
        ' descriptions of procedures 4, 9 and 2, and OriginalOrder becomes 4, 9, 2. CInt throws if
        ' a word is not numeric.
        Dim NumWords As Integer = StringSplitter.Desplit(Location, StringTable.GetString(37148), Words)
        ReDim _recentFiles(NumWords)
        ReDim SortedOrder(NumWords)
        For i = 1 To NumWords
            _recentFiles(i) = ReportSettings.Procs(CInt(Words(i))).Description
        Next
        ' BuildNodes always passes False, so there SortedOrder is just 1..NumWords.
        If AlphaOrder Then
            ArraySorter.ShellSort(0, NumWords, _recentFiles, SortedOrder)
        Else
            For i = 1 To NumWords
                SortedOrder(i) = i
            Next
        End If
        ReDim List.OriginalOrder(NumWords)
        For i = 1 To NumWords
            List.OriginalOrder(i) = CInt(Words(i))
        Next
    End Sub

    'In the RENLEVO interface, OutlineTops can be clicked on.  If they are, you will go
    'directly to the outline page with the outline filled with the entire category.
    Public Sub ShowAllProcs()
        FillListBoxfromNode(Enums._OutLineTop.AllProcs)
    End Sub

    ' This function adds event handlers.  It must be called last in the load procedure.
    Private Sub WireMenuClicks()
        ' All three items share one handler, which dispatches on the clicked item's Name.
        AddHandler PagesMenuItem.Click, AddressOf OnMenuItemClick
        AddHandler ExportMenuItem.Click, AddressOf OnMenuItemClick
        AddHandler SourceMenuItem.Click, AddressOf OnMenuItemClick
    End Sub

    Private Sub OnDropDownOpening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripLeftButtons.Opening
        ' Opening the context menu on a button that lacks focus gives it focus and sets
        ' _isExpanded, so the Closed handler knows to hand focus back to the strip.
        If Not _selectedButton.Focused Then
            Dim i As Boolean = _selectedButton.Focus
            _isExpanded = True
        End If
    End Sub

    Private Sub OnDropDownClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles ContextMenuStripLeftButtons.Closed
        ' Focus returns to the strip only when Opening moved it, and the flag is cleared so the
        ' next close does nothing.
        If _isExpanded Then
            Dim i As Boolean = MainButtonStrip.Focus
            _isExpanded = False
        End If
    End Sub

    Private Sub OnMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ItemName As String = CType(sender, ToolStripMenuItem).Name
        Select Case ItemName
            Case PagesMenuItem.Name
                ' _selectedIndex here is the value OnButtonMouseDown stored when the button was
                ' pressed to open this menu.
                ExecuteProc(_selectedIndex)
            Case ExportMenuItem.Name
                UpdateRecentFiles(_selectedIndex)
            Case SourceMenuItem.Name
                OpenProcSource(_selectedIndex)
        End Select
    End Sub

    Private Sub OnFocusRequested(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainButtonStrip.Click
        Dim i As Boolean = MainButtonStrip.Focus
    End Sub

    Private Sub OnCategoryButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' _isSearching blocks a second click from starting ExecuteProc again while one call is
        ' still running.
        If Not _isSearching Then
            _isSearching = True
            Dim i As Boolean = MainButtonStrip.Focus
            ' The Tag holds the procedure number given to AddCategoryButton as FillerPosition.
            _selectedIndex = CInt(CType(sender, System.Windows.Forms.Button).Tag)
            ExecuteProc(_selectedIndex)
            _isSearching = False
        End If
    End Sub

    Private Sub OnButtonMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Mouse down comes before both Click and the context menu, so this is where the selected
        ' procedure and button are recorded for later menu commands.
        _selectedIndex = CInt(CType(sender, System.Windows.Forms.Button).Tag)
        _selectedButton = CType(sender, RENLEVO1.ButtonOrange)
    End Sub

    Private Sub AddCategoryButton(ByVal ButtonText As String, ByVal FillerPosition As Integer)
        'Add Buttons
        Dim AddButton As New RENLEVO1.ButtonOrange
        With AddButton
            .Visible = True
            .Text = ButtonText
            .Tag = FillerPosition
            'buttons will be scaled to screen size
            .Font = ButtonFiller.Font
            .FlatStyle = ButtonFiller.FlatStyle

            .BackColor = ButtonFiller.BackColor
            .BackgroundImageLayout = ButtonFiller.BackgroundImageLayout
            .FlatAppearance.BorderSize = ButtonFiller.FlatAppearance.BorderSize
            .FlatAppearance.BorderColor = ButtonFiller.FlatAppearance.BorderColor
            .ContextMenuStrip = ButtonFiller.ContextMenuStrip
            StyleButton(AddButton, _settings)
            MainButtonStrip.Controls.Add(AddButton)
            AddHandler .Click, AddressOf OnCategoryButtonClick
            AddHandler .MouseDown, AddressOf OnButtonMouseDown
        End With
        Dim Tip As ToolTip
        ' InStr returns a position, so any match counts as True and picks the first tooltip text;
        ' otherwise the second text is used.
        If InStr(LinkLabel.Text, StringTable.GetString(348382)) Then
            Tip = GetToolTip()
            ToolTipHelper.AddToolTip(Tip, AddButton, StringTable.GetString(352353))
            SetToolTip(CType(Tip, RENLEVO1.ToolTipNC))
        Else
            Tip = GetToolTip()
            ToolTipHelper.AddToolTip(Tip, AddButton, StringTable.GetString(352543))
            SetToolTip(CType(Tip, RENLEVO1.ToolTipNC))
        End If
        ' Grows ButtonCats by one slot and stores this button's procedure number at the end, in
        ' the same order the buttons are added.
        ReDim Preserve ButtonCats(ButtonCats.Length)
        ButtonCats(ButtonCats.Length - 1) = FillerPosition
    End Sub

    Private Sub ClearButtons()
        ' Removes every category button from the strip, hides the button from GetClickButtonB and
        ' clears _isUpdating.
        MainButtonStrip.Controls.Clear()
        GetClickButtonB().Visible = False
        _isUpdating = False
    End Sub

    Private Sub ExecuteProc(ByVal CatNumber As Integer)
        ' Numbers outside 1..ProcCount are ignored, which covers a Tag or _selectedIndex of 0; the
        ' returned flag is not used.
        If CatNumber <= ReportSettings.ProcCount And CatNumber > 0 Then
            Dim Opened As Boolean = SeriesBuilder.OpenEntryForm(CatNumber)
        End If
    End Sub

    Private Sub OpenProcSource(ByVal CatNumber As Integer)
        If CatNumber <= ReportSettings.ProcCount And CatNumber > 0 Then
            ' The help file name is the procedure's HelpName plus a fixed string-table suffix.
            Dim FileName As String = ReportSettings.Procs(CatNumber).HelpName & StringTable.GetString(352723)
            HelpLauncher.ShowHelp(FileName, 0)
        End If
    End Sub

    Private Sub LoadComboItems()
        Dim i As Integer
        Dim j As Integer
        ReDim _categoryItems(ReportSettings.ProcCount)
        For i = 1 To ReportSettings.ProcCount
            ' Each procedure's ProcOutlines is parsed into its item and then expanded, so Message
            ' holds its keywords from index 1.
            ParseParts(_categoryItems(i), ReportSettings.Procs(i).ProcOutlines)
            ExpandEntry(i, _categoryItems(i))
        Next i
        Dim Key() As String
        ReDim Key(1000)
        Dim NumWords As Integer = 1
        For i = 1 To ReportSettings.ProcCount
            If _categoryItems(i).Message.Length > 1 Then
                For j = 1 To _categoryItems(i).Message.Length - 1
                    Key(NumWords) = _categoryItems(i).Message(j)
                    NumWords += 1
                    ' Key grows by 1000 whenever NumWords reaches its last index, so the next
                    ' write always has room.
                    If NumWords = Key.Length - 1 Then
                        ReDim Preserve Key(Key.Length + 1000)
                    End If
                Next j
            End If
        Next i
        ' Unfilled slots beyond NumWords stay in the array and are sorted with the rest.
        ArraySorter.SortStrings(Key.Length - 1, Key)

        Dim ProcDescription() As Object
        ReDim ProcDescription(Key.Length)

        Dim Cnt2 As Integer = 0
        For i = 1 To Key.Length - 1
            ' After sorting, equal words sit next to each other, so a word is kept only when it
            ' differs from the one before it. For Key(1..3) = "a", "a", "b" with a different
            ' Key(0), Cnt2 ends at 2 and the list is "a", "b".
            If Key(i) <> Key(i - 1) Then
                Cnt2 += 1
                ProcDescription(Cnt2 - 1) = Key(i)
            End If
        Next
        ' Trims the list to the Cnt2 kept words; with none kept the bound is -1, giving an empty
        ' array.
        ReDim Preserve ProcDescription(Cnt2 - 1)
        ProcKeyword.Items.AddRange(ProcDescription)
        ' Each Remove drops one fixed string-table word from the list, and a word that is not in
        ' the list is simply left alone.
        ProcKeyword.Items.Remove(StringTable.GetString(352732))
        ProcKeyword.Items.Remove(StringTable.GetString(352739))
        ProcKeyword.Items.Remove(StringTable.GetString(352746))
        ProcKeyword.Items.Remove(StringTable.GetString(352751))
        ProcKeyword.Items.Remove(StringTable.GetString(352758))
        ProcKeyword.Items.Remove(StringTable.GetString(39035))
        ProcKeyword.Items.Remove(StringTable.GetString(352763))
        ProcKeyword.Items.Remove(StringTable.GetString(352768))
        ProcKeyword.Items.Remove(StringTable.GetString(352773))
        ProcKeyword.Items.Remove(StringTable.GetString(352778))
        ProcKeyword.Items.Remove(StringTable.GetString(38854))
        ProcKeyword.Items.Remove(StringTable.GetString(352789))
        ProcKeyword.Items.Remove(StringTable.GetString(352796))
        ProcKeyword.Items.Remove(StringTable.GetString(352805))
        ProcKeyword.Items.Remove(StringTable.GetString(352814))
        ProcKeyword.Items.Remove(StringTable.GetString(352819))
        ProcKeyword.Items.Remove(StringTable.GetString(352822))
        ProcKeyword.Items.Remove(StringTable.GetString(2586))
        ProcKeyword.Items.Remove(StringTable.GetString(2549))
        ProcKeyword.Items.Remove(StringTable.GetString(352827))
        ProcKeyword.Items.Remove(StringTable.GetString(352830))
        ProcKeyword.Items.Remove(StringTable.GetString(352833))
        ProcKeyword.Items.Remove(StringTable.GetString(352836))
        ProcKeyword.Items.Remove(StringTable.GetString(352839))
        ProcKeyword.Items.Remove(StringTable.GetString(180486))
        ProcKeyword.Items.Remove(StringTable.GetString(352842))
        ProcKeyword.Items.Remove(StringTable.GetString(42260))
        ProcKeyword.Items.Remove(StringTable.GetString(352845))
        ProcKeyword.Items.Remove(StringTable.GetString(352848))
        ProcKeyword.Items.Remove(StringTable.GetString(352851))
        ProcKeyword.Items.Remove(StringTable.GetString(341362))
        ProcKeyword.Items.Remove(StringTable.GetString(199631))
        ProcKeyword.Items.Remove(StringTable.GetString(2626))
        ProcKeyword.Items.Remove(StringTable.GetString(29085))
        ProcKeyword.Items.Remove(StringTable.GetString(20296))
        ProcKeyword.Items.Remove(StringTable.GetString(352854))
        ProcKeyword.Items.Remove(StringTable.GetString(352861))
        ProcKeyword.Items.Remove(StringTable.GetString(352868))
        ProcKeyword.Items.Remove(StringTable.GetString(352873))
        ProcKeyword.Items.Remove(StringTable.GetString(352880))
        ProcKeyword.Items.Remove(StringTable.GetString(352887))
    End Sub

End Class
End Namespace
