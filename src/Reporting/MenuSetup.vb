' Sets up the menus of a window object that is reached only through late binding, and routes
' clicks on menu items. InitializeMenus gets each menu through CallByName, styles its items, fills
' an indexed list of 17 window-menu entries and attaches HandleWindowMenuClick to them, then
' registers menu groups for that object and for the active document's grid window. Most click
' handlers find the clicked item by comparing its Name or Text with items on
' AppContext.ActiveDocument's windows, or read a number from its Tag or name and pass it to
' SeriesBuilder.OpenEntryForm. Help items end in OpenHelpTopic, which maps a HelpTopic to a
' string-table entry and passes that entry to Process.Start.
Namespace Reporting
Module MenuSetup

    ''' <summary>
    ''' d is taken as Object, and every member of it is read or written by CallByName with a name
    ''' from StringTable. Because of that, one routine can serve any window that exposes members
    ''' under those names. The steps run in a fixed order: style the menus, fill the indexed
    ''' entries, attach handlers to them, set images, then register and finish the menu groups.
    ''' </summary>
    Public Sub InitializeMenus(d As Object)
        ' The member names are hidden in the string table, so each lookup fails and the window's
        ' other steps still run.
        On Error Resume Next

        ' In each of the first two menus, every drop-down item gets the Default style. Its padding
        ' is also set to zero, but only when toolbar images are on; the later menus never get the
        ' padding change.
        For Each e As ToolStripItem In CType(CallByName(d, StringTable.GetString(259226), CallType.Get), ToolStripMenuItem).DropDownItems
            Call MenuState.ApplyStyle(e, MenuState.MenuActions.Default)
            If ReportSettings.ImageScaling.ShowToolbarImages Then
                With e
                    .Padding = New Padding(0)
                End With
            End If
        Next

        For Each e As ToolStripItem In CType(CallByName(d, StringTable.GetString(303921), CallType.Get), ToolStripMenuItem).DropDownItems
            Call MenuState.ApplyStyle(e, MenuState.MenuActions.Default)
            If ReportSettings.ImageScaling.ShowToolbarImages Then
                With e
                    .Padding = New Padding(0)
                End With
            End If
        Next

        ' The next two menus get the Default style only, whatever the image setting.
        For Each e As ToolStripItem In CType(CallByName(d, StringTable.GetString(320067), CallType.Get), ToolStripMenuItem).DropDownItems
            Call MenuState.ApplyStyle(e, MenuState.MenuActions.Default)
        Next

        For Each e As ToolStripItem In CType(CallByName(d, StringTable.GetString(320680), CallType.Get), ToolStripMenuItem).DropDownItems
            Call MenuState.ApplyStyle(e, MenuState.MenuActions.Default)
        Next

        For Each e As ToolStripItem In CType(CallByName(d, StringTable.GetString(322529), CallType.Get), ToolStripMenuItem).DropDownItems
            ' Left returns the whole name when the name is shorter than two characters. So only
            ' items whose first two characters equal this string-table value keep the Default
            ' style, and every other item in this menu gets Alternate.
            If Left(e.Name, 2) = StringTable.GetString(459837) Then
                Call MenuState.ApplyStyle(e, MenuState.MenuActions.Default)
            Else
                Call MenuState.ApplyStyle(e, MenuState.MenuActions.Alternate)
            End If
        Next

        ' This menu is not styled item by item here; the whole ToolStripMenuItem is handed to
        ' LoadMacroMenu.
        Call CommandDispatcher.LoadMacroMenu(CType(CallByName(d, StringTable.GetString(322627), CallType.Get), ToolStripMenuItem))

        ' Items in this menu get the Window style instead of Default.
        For Each e As ToolStripItem In CType(CallByName(d, StringTable.GetString(44817), CallType.Get), ToolStripMenuItem).DropDownItems
            Call MenuState.ApplyStyle(e, MenuState.MenuActions.Window)
        Next

        ' Slots 0 to 16 of an indexed property on d are filled, each with another member of d. The
        ' loop further down reads these same slots to attach click handlers, so they must be
        ' filled before it runs.
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 0, CallByName(d, StringTable.GetString(323315), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 1, CallByName(d, StringTable.GetString(322805), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 2, CallByName(d, StringTable.GetString(322857), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 3, CallByName(d, StringTable.GetString(322721), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 4, CallByName(d, StringTable.GetString(322984), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 5, CallByName(d, StringTable.GetString(323042), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 6, CallByName(d, StringTable.GetString(323100), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 7, CallByName(d, StringTable.GetString(323158), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 8, CallByName(d, StringTable.GetString(323216), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 9, CallByName(d, StringTable.GetString(323397), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 10, CallByName(d, StringTable.GetString(323481), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 11, CallByName(d, StringTable.GetString(323598), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 12, CallByName(d, StringTable.GetString(323644), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 13, CallByName(d, StringTable.GetString(323690), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 14, CallByName(d, StringTable.GetString(323736), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 15, CallByName(d, StringTable.GetString(323782), CallType.Get))
        Call CallByName(d, StringTable.GetString(543920), CallType.Let, 16, CallByName(d, StringTable.GetString(323828), CallType.Get))

        ' These two members of d are also stored in slots 10 and 9 above. Each of them gets one
        ' property set from a further member of d.
        Call CallByName(CallByName(d, StringTable.GetString(323481), CallType.Get), StringTable.GetString(1356702), CallType.Let, CallByName(d, StringTable.GetString(543724), CallType.Get))
        Call CallByName(CallByName(d, StringTable.GetString(323397), CallType.Get), StringTable.GetString(1356702), CallType.Let, CallByName(d, StringTable.GetString(543697), CallType.Get))

        Dim o As Integer
        ' A slot that is still Nothing, because its lookup failed above, is skipped. Every filled
        ' slot then sends its Click to HandleWindowMenuClick.
        For o = 0 To 16
            If CallByName(d, StringTable.GetString(543920), CallType.Get, o) IsNot Nothing Then
                AddHandler CType(CallByName(d, StringTable.GetString(543920), CallType.Get, o), ToolStripMenuItem).Click, AddressOf HandleWindowMenuClick
            End If
        Next

        Dim Item As ToolStripItem

        ' Each item is read, given an icon by SetItemImage with a per-item third argument, and
        ' written back under the same member name. Four of these six items were placed in the
        ' indexed slots earlier.
        Item = CType(CallByName(d, StringTable.GetString(323315), CallType.Get), ToolStripItem)
        Call MenuState.SetItemImage(Item, Icons.Procs_Loaded, 0.8)
        Call CallByName(d, StringTable.GetString(323315), CallType.Let, Item)

        Item = CType(CallByName(d, StringTable.GetString(322805), CallType.Get), ToolStripItem)
        Call MenuState.SetItemImage(Item, Icons.Window_Output, 0.6)
        Call CallByName(d, StringTable.GetString(322805), CallType.Let, Item)

        Item = CType(CallByName(d, StringTable.GetString(322857), CallType.Get), ToolStripItem)
        Call MenuState.SetItemImage(Item, Icons.Window_Gallery, 0.6)
        Call CallByName(d, StringTable.GetString(322857), CallType.Let, Item)

        Item = CType(CallByName(d, StringTable.GetString(322721), CallType.Get), ToolStripItem)
        Call MenuState.SetItemImage(Item, Icons.DataSheet, 0.7)
        Call CallByName(d, StringTable.GetString(322721), CallType.Let, Item)

        Item = CType(CallByName(d, StringTable.GetString(323397), CallType.Get), ToolStripItem)
        Call MenuState.SetItemImage(Item, Icons.Procs_Favorites, 0.6)
        Call CallByName(d, StringTable.GetString(323397), CallType.Let, Item)

        Item = CType(CallByName(d, StringTable.GetString(323481), CallType.Get), ToolStripItem)
        Call MenuState.SetItemImage(Item, Icons.Procs_Recent, 0.6)
        Call CallByName(d, StringTable.GetString(323481), CallType.Let, Item)

        ' Three groups are registered explicitly for d. The grid window, by contrast, gets every
        ' value of MenuGroup through the loop below.
        Call DocumentMaintenance.RegisterMenu(DocumentMaintenance.MenuGroup.Primary, d, True)
        Call DocumentMaintenance.RegisterMenu(DocumentMaintenance.MenuGroup.Secondary, d, True)
        Call DocumentMaintenance.RegisterMenu(DocumentMaintenance.MenuGroup.Tertiary, d, True)
        ' The drop-down buttons' handlers below open the entries of the main window's lists, which
        ' are kept filled as every window's.
        For Each group As DocumentMaintenance.MenuGroup In [Enum].GetValues(GetType(DocumentMaintenance.MenuGroup))
            Call DocumentMaintenance.RegisterMenu(group, AppContext.ActiveDocument.GridWindow, True)
        Next
        ' FinishMenus runs for each target only after all of that target's RegisterMenu calls:
        ' first for the grid window, then for d.
        DocumentMaintenance.FinishMenus(AppContext.ActiveDocument.GridWindow)

        DocumentMaintenance.FinishMenus(d)

    End Sub

    ''' <summary>
    ''' SelectedIndex picks an entry of the grid window's CurrentsList. That list item is passed on
    ''' as the sender, so OpenItemByTag reads the number from that entry's Tag.
    ''' </summary>
    Public Sub HandleDropDownButtonOrangeSelected(d As Object, e As EventArgs)
        Dim i As Integer
        i = CType(d, RENLEVO1.DropDownButtonOrange).SelectedIndex
        Call OpenItemByTag(AppContext.ActiveDocument.GridWindow.CurrentsList.Items(i), e)
    End Sub

    ''' <summary>
    ''' Application.DoEvents processes pending window messages before the wait cursor is shown. The
    ''' sender's Tag is converted with CInt and used as the number for OpenEntryForm; the Boolean it
    ''' returns is held in c.
    ''' </summary>
    Public Sub OpenItemByTag(d As Object, e As EventArgs)

        Call Application.DoEvents()
        Call SeriesBuilder.ShowWaitCursor()

        Dim Tagii As Integer

        Dim tag_ As Object
        tag_ = CType(d, ToolStripMenuItem).Tag
        Tagii = CInt(tag_)

        Dim c As Boolean = SeriesBuilder.OpenEntryForm(Tagii)

    End Sub

    ''' <summary>
    ''' SelectedIndex -1 opens the favorites editor. Any other index clicks the matching entry of
    ''' the grid window's FavoritesList, so that entry's own Click handlers do the work.
    ''' </summary>
    Public Sub HandleFavoritesDropDown(d As Object, e As EventArgs)
        Dim i As Integer
        i = CType(d, RENLEVO1.DropDownButtonOrange).SelectedIndex
        If i = -1 Then
            Call AppContext.ActiveDocument.FavoritesWindow.EditFavorites()
        Else
            Call AppContext.ActiveDocument.GridWindow.FavoritesList.Items(i).PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' SelectedIndex -1 does nothing. Any other index clicks the matching entry of the grid
    ''' window's RecentList.
    ''' </summary>
    Public Sub HandleRecentDropDown(d As Object, e As EventArgs)
        Dim i As Integer
        i = CType(d, RENLEVO1.DropDownButtonOrange).SelectedIndex
        If i = -1 Then Exit Sub
        AppContext.ActiveDocument.GridWindow.RecentList.Items(i).PerformClick()
    End Sub

    ''' <summary>
    ''' The Tag selects one of three actions. A positive tag opens that entry form; for example, tag
    ''' 4 calls OpenEntryForm(4).
    ''' </summary>
    Public Sub HandleProcMenuClick(d As Object, e As EventArgs)

        Call Application.DoEvents()
        Call SeriesBuilder.ShowWaitCursor()

        Dim Tagii As Integer

        Tagii = CInt(CType(d, ToolStripMenuItem).Tag)
        ' A tag of -1 opens the favorites editor. Any other tag, 0 or below -1, runs the shortcut
        ' at its absolute value; for example, tag -3 runs Shortcuts(3), and tag 0 runs
        ' Shortcuts(0).
        If Tagii > 0 Then
            Dim c As Boolean = SeriesBuilder.OpenEntryForm(Tagii)
        ElseIf Tagii = -1 Then
            Call AppContext.ActiveDocument.FavoritesWindow.EditFavorites()
        Else
            ReportSettings.Shortcuts(Math.Abs(Tagii)).Execute()
        End If

    End Sub

    ''' <summary>
    ''' Same steps as OpenItemByTag, but with the Tag converted straight from the cast.
    ''' </summary>
    Public Sub OpenTaggedItem(d As Object, e As EventArgs)

        Call Application.DoEvents()
        Call SeriesBuilder.ShowWaitCursor()

        Dim Tagii As Integer

        Tagii = CInt(CType(d, ToolStripMenuItem).Tag)
        Dim c As Boolean = SeriesBuilder.OpenEntryForm(Tagii)

    End Sub

    ''' <summary>
    ''' The item is told apart by its Name. Either Options item on the grid window opens the pass
    ''' form, and any other name is parsed into a number for OpenEntryForm.
    ''' </summary>
    Public Sub HandleMacroMenuItem(d As Object, e As EventArgs)

        Call Application.DoEvents()
        Call SeriesBuilder.ShowWaitCursor()

        Dim Itemname As String
        Itemname = CType(d, ToolStripMenuItem).Name

        Select Case Itemname

            ' Case values are read from the active document at click time. So both the OptionsSub
            ' item and the Options item match by Name, even when the click comes from another
            ' window's item with the same name.
            Case AppContext.ActiveDocument.GridWindow.Menu_Tools_OptionsSub.Name, AppContext.ActiveDocument.GridWindow.Menu_Tools_Options.Name

                Call ShowPassForm()

            Case Else

                Dim Tagi As Integer

                Tagi = ParseItemValue(Itemname)
                Dim c As Boolean = SeriesBuilder.OpenEntryForm(Tagi)

        End Select

    End Sub


    ''' <summary>
    ''' The string is split on a string-table separator, and the piece at index 2 is read as the
    ''' number. For example, if the split gives pieces whose index-2 piece is "7", the result is 7.
    ''' </summary>
    Public Function ParseItemValue(d As String) As FENBEFEN.Enums.ReportKind
        Dim i As Integer
        Dim Parts() As String = Nothing
        i = StringSplitter.SplitText(d, StringTable.GetString(77094), Parts)
        Dim Pi As Integer
        ' If the count SplitText returns is below 2, or the index-2 piece is not numeric, the
        ' result is 0.
        If i >= 2 Then
            If IsNumeric(Parts(2)) Then
                Pi = CInt(Parts(2))
            Else
                Pi = 0
            End If
        Else
            Pi = 0
        End If
        ' Pi is cast to ReportKind without checking that the value is one of its members.
        Return CType(Pi, FENBEFEN.Enums.ReportKind)
    End Function


    ''' <summary>
    ''' The clicked item is matched by Name against fixed items on the main window. Each of those
    ''' cases does its action and exits. If no case matches, the item's Text is compared with
    ''' procedure titles.
    ''' </summary>
    Public Sub HandleWindowMenuClick(d As Object, e As EventArgs)

        Call Application.DoEvents()
        Call SeriesBuilder.ShowWaitCursor()

        Dim Button As String

        Button = CType(d, ToolStripMenuItem).Name

        Dim i As Integer
        Dim t As String
        Dim m As Integer

        Select Case Button

            Case AppContext.ActiveDocument.MainWindow.Menu_Window_PASSHome.Name

                Call ShowPassForm()
                Exit Sub

            Case AppContext.ActiveDocument.MainWindow.Menu_Window_Output.Name

                Call MenuState.ShowOutput()
                Exit Sub

            Case AppContext.ActiveDocument.MainWindow.Menu_Window_OutputGallery.Name

                Call MenuState.ShowOutputGallery()
                Exit Sub

            Case AppContext.ActiveDocument.MainWindow.Menu_Window_Spreadsheet.Name

                With AppContext.ActiveDocument
                    Call ProgressReporter.DisplayForm(.GridWindow)
                End With
                Exit Sub

            ' For the five saved-output items, the saved outputs are searched from index 1 by
            ' Text, and the first match is shown. If nothing matches, the click still ends here
            ' and never reaches the title search.
            Case AppContext.ActiveDocument.MainWindow.Menu_Window_OutputSaved1.Name, _
                 AppContext.ActiveDocument.MainWindow.Menu_Window_OutputSaved2.Name, _
                 AppContext.ActiveDocument.MainWindow.Menu_Window_OutputSaved3.Name, _
                 AppContext.ActiveDocument.MainWindow.Menu_Window_OutputSaved4.Name, _
                 AppContext.ActiveDocument.MainWindow.Menu_Window_OutputSaved5.Name

                For i = 1 To ReportSettings.SavedOutputs.Length - 1
                    If ReportSettings.SavedOutputs(i).Text = CType(d, ToolStripMenuItem).Text Then
                        Call ProgressReporter.DisplayForm(ReportSettings.SavedOutputs(i))
                        Exit Sub
                    End If
                Next

                Exit Sub

        End Select

        ' The title search runs only for names not listed above. Procs is scanned from 1 to
        ' ProcCount, and the first equal title opens entry form m; if no title matches, nothing
        ' happens.
        t = CType(d, ToolStripMenuItem).Text
        For m = 1 To ReportSettings.ProcCount
            If t = ReportSettings.Procs(m).Title Then
                Call SeriesBuilder.OpenEntryForm(m)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Errors raised here, including any from HandleMacroMenuItem, are caught and shown in a
    ''' message box.
    ''' </summary>
    Public Sub HandleToolsMenuClick(d As Object, e As EventArgs)

        Dim Botoni As String
        Try
            Call Application.DoEvents()
            Call SeriesBuilder.ShowWaitCursor()
            Botoni = CType(d, System.Windows.Forms.ToolStripMenuItem).Name
            ' Only the grid window's Play item is handled directly. Every other Tools item goes to
            ' HandleMacroMenuItem, which handles Options or parses a number from the name.
            Select Case Botoni
                Case AppContext.ActiveDocument.GridWindow.Menu_Tools_Macros_Play.Name

                    Call CommandDispatcher.PlayMacro()
                Case Else
                    Call HandleMacroMenuItem(d, e)
            End Select
        Catch f As Exception
            Call MsgBox(f.Message, MsgBoxStyle.OkOnly)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Help items are matched by Name. Most cases list both the grid window's item and the main
    ''' window's item, so the two menus act alike. Some items exist on only one window.
    ''' </summary>
    Public Sub HandleHelpMenuClick(d As Object, e As EventArgs)

        Dim Botoni As String
        Try
            Call Application.DoEvents()
            Botoni = CType(d, ToolStripMenuItem).Name
            ' The Case expressions are evaluated in order at click time, and the first equal name
            ' wins. If one expression throws, for example because a window property is Nothing,
            ' the Catch shows the message and no later case is tried.
            Select Case Botoni
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_MoreHelp_QuickStart.Name, _
                     AppContext.ActiveDocument.MainWindow.Menu_Help_MoreHelp_QuickStart.Name
                    Call HelpLauncher.ShowHelp(StringTable.GetString(182649), 0)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_MoreHelp_References.Name, _
                     AppContext.ActiveDocument.MainWindow.Menu_Help_MoreHelp_References.Name
                    Call HelpLauncher.ShowHelp(StringTable.GetString(1356719), 0)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_LicenseKey.Name, _
                     AppContext.ActiveDocument.MainWindow.Menu_Help_LicenseKey.Name
                    Call AppContext.ActiveDocument.LicenseWindow.ShowLicense()
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_PurchaseInfo.Name, _
                     AppContext.ActiveDocument.MainWindow.Menu_Help_PurchaseInfo.Name
                    Call OpenHelpTopic(HelpTopic.PurchaseInfo)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Citation.Name
                    Call AppContext.ActiveDocument.CitationWindow.ShowCitation()
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_SystemInfo.Name
                    Call AppContext.ActiveDocument.SystemInfoWindow.ShowInfo()
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Support.Name, _
                     AppContext.ActiveDocument.MainWindow.Menu_Help_Support.Name
                    Call OpenHelpTopic(HelpTopic.Support)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Updates.Name, _
                     AppContext.ActiveDocument.MainWindow.Menu_Help_Updates.Name
                    Call OpenHelpTopic(HelpTopic.Updates)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_About.Name, _
                     AppContext.ActiveDocument.MainWindow.Menu_Help_About.Name
                    Call AppContext.ActiveDocument.AboutWindow.ShowAbout()
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Tips.Name
                    Call AppContext.ActiveDocument.TipsWindow.ShowTips()
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_GettingStarted.Name, _
                     AppContext.ActiveDocument.MainWindow.Menu_Help_GettingStarted.Name, _
                     AppContext.ActiveDocument.PassWindow.Menu_Help_GettingStartedWindow.Name

                    ' The owner form is set before DisplayForm runs. It is found by walking up
                    ' from the clicked item, so it is the window whose menu was used.
                    With AppContext.ActiveDocument.GettingStartedWindow
                        ._ownerForm = FindOwnerForm(CType(d, ToolStripMenuItem))
                        With AppContext.ActiveDocument
                            Call ProgressReporter.DisplayForm(.GettingStartedWindow)
                        End With

                    End With
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Examples.Name, _
                     AppContext.ActiveDocument.MainWindow.Menu_Help_Examples.Name
                    Call OpenHelpTopic(HelpTopic.Examples)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_TipsPage.Name, _
                     AppContext.ActiveDocument.MainWindow.Menu_Help_TipsPage.Name
                    Call OpenHelpTopic(HelpTopic.Tips)
                Case AppContext.ActiveDocument.MainWindow.Menu_Help_DemoVideo.Name
                    Call OpenHelpTopic(HelpTopic.DemoVideo)
                Case AppContext.ActiveDocument.MainWindow.Menu_Help_FeaturesVideo.Name
                    Call OpenHelpTopic(HelpTopic.FeaturesVideo)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Samples.Name
                    Call OpenHelpTopic(HelpTopic.Samples)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Community.Name
                    Call OpenHelpTopic(HelpTopic.Community)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Contact.Name
                    Call OpenHelpTopic(HelpTopic.Contact)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Webinars.Name
                    Call OpenHelpTopic(HelpTopic.Webinars)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Sitemap.Name
                    Call OpenHelpTopic(HelpTopic.Sitemap)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Index.Name
                    Call OpenHelpTopic(HelpTopic.Index)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Newsletter.Name
                    Call OpenHelpTopic(HelpTopic.Newsletter)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Training.Name
                    Call OpenHelpTopic(HelpTopic.Training)
                Case AppContext.ActiveDocument.GridWindow.Menu_Help_Privacy.Name
                    Call OpenHelpTopic(HelpTopic.Privacy)
                Case AppContext.ActiveDocument.MainWindow.Menu_Help_Custom.Name
                    ' For the custom item, a nonzero Tag is taken as a HelpTopic value; for
                    ' example, tag 20 opens Examples. A zero tag falls back to HelpTopic.Custom.
                    If CType(d, ToolStripMenuItem).Tag <> 0 Then
                        Call OpenHelpTopic(CType(d, ToolStripMenuItem).Tag)
                    Else
                        Call OpenHelpTopic(HelpTopic.Custom)
                    End If
                Case AppContext.ActiveDocument.MainWindow.Menu_Help_Terms.Name
                    Call OpenHelpTopic(HelpTopic.Terms)
                Case AppContext.ActiveDocument.MainWindow.Menu_Help_Accessibility.Name
                    Call OpenHelpTopic(HelpTopic.Accessibility)
                Case AppContext.ActiveDocument.MainWindow.Menu_Help_Trademarks.Name
                    Call OpenHelpTopic(HelpTopic.Trademarks)
                Case AppContext.ActiveDocument.MainWindow.Menu_Help_Credits.Name
                    Call OpenHelpTopic(HelpTopic.Credits)
                Case AppContext.ActiveDocument.MainWindow.Menu_Help_Changelog.Name
                    Call OpenHelpTopic(HelpTopic.Changelog)
                Case AppContext.ActiveDocument.MainWindow.Menu_Help_Roadmap.Name
                    Call OpenHelpTopic(HelpTopic.Roadmap)
                ' Release notes are matched against an item on ReportSettings.EditorHost, and
                ' feedback against the item returned by the pass window's GetMenuItemTwo. Neither
                ' is on the active document's grid or main window.
                Case ReportSettings.EditorHost.Menu_Help_ReleaseNotes.Name
                    Call OpenHelpTopic(HelpTopic.ReleaseNotes)
                Case AppContext.ActiveDocument.PassWindow.GetMenuItemTwo().Name
                    Call OpenHelpTopic(HelpTopic.Feedback)
            End Select

        Catch f As Exception
            ' As in the Tools handler, any failure here ends the click with a message box.
            Call MsgBox(f.Message, MsgBoxStyle.OkOnly)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Shows the citation window directly with Show, not through ProgressReporter.DisplayForm.
    ''' </summary>
    Public Sub ShowDefaultForm()
        Call AppContext.ActiveDocument.CitationWindow.Show()
    End Sub

    ''' <summary>
    ''' The topic is mapped to one string-table entry, and Process.Start is given that entry, with
    ''' no check of its form. A value with no case, such as Forums or any number outside the enum,
    ''' leaves s as Nothing and passes it on as is.
    ''' </summary>
    Public Sub OpenHelpTopic(d As HelpTopic)

        Dim s As String = Nothing
        Select Case d
            Case HelpTopic.Home
                s = StringTable.GetString(129998)
            Case HelpTopic.Support
                s = StringTable.GetString(129543)
            Case HelpTopic.Updates
                s = StringTable.GetString(1356736)
            Case HelpTopic.PurchaseInfo
                s = StringTable.GetString(1356837)
            Case HelpTopic.Licensing
                s = StringTable.GetString(1356912)
            Case HelpTopic.Manual
                s = StringTable.GetString(1356995)
            Case HelpTopic.Tips
                s = StringTable.GetString(1357052)
            Case HelpTopic.DemoVideo
                s = StringTable.GetString(1357135)
            Case HelpTopic.FeaturesVideo
                s = StringTable.GetString(1357250)
            Case HelpTopic.Examples
                s = StringTable.GetString(1357357)
            Case HelpTopic.Samples
                s = StringTable.GetString(1357472)
            Case HelpTopic.ReleaseNotes
                s = StringTable.GetString(1357587)
            Case HelpTopic.Feedback
                s = StringTable.GetString(1357706)
            Case HelpTopic.Custom
                s = StringTable.GetString(1357838)
            Case HelpTopic.Contact
                s = StringTable.GetString(1357963)
            Case HelpTopic.Webinars
                s = StringTable.GetString(1358074)
            Case HelpTopic.Training
                s = StringTable.GetString(1358191)
            Case HelpTopic.Community
                s = StringTable.GetString(1358290)
            Case HelpTopic.Newsletter
                s = StringTable.GetString(1358407)
            Case HelpTopic.Sitemap
                s = StringTable.GetString(1358522)
            Case HelpTopic.Index
                s = StringTable.GetString(1358631)
            Case HelpTopic.Privacy
                s = StringTable.GetString(1358738)
            Case HelpTopic.Terms
                s = StringTable.GetString(1358851)
            Case HelpTopic.Accessibility
                s = StringTable.GetString(1358978)
            Case HelpTopic.Trademarks
                s = StringTable.GetString(1359116)
            Case HelpTopic.Credits
                s = StringTable.GetString(1359250)
            Case HelpTopic.Changelog
                s = StringTable.GetString(1359382)
            Case HelpTopic.Roadmap
                s = StringTable.GetString(1359491)
            Case HelpTopic.Contents
                s = StringTable.GetString(1359621)
            Case HelpTopic.Search
                s = StringTable.GetString(1359738)
            Case HelpTopic.Tutorial
                s = StringTable.GetString(1359855)
            Case HelpTopic.Shortcuts
                s = StringTable.GetString(1359999)
            Case HelpTopic.Keyboard
                s = StringTable.GetString(1360122)
            Case HelpTopic.Macros
                s = StringTable.GetString(1360252)
            Case HelpTopic.Charts
                s = StringTable.GetString(1360386)
            Case HelpTopic.Tables
                s = StringTable.GetString(1360507)
            Case HelpTopic.Formulas
                s = StringTable.GetString(1360618)
            Case HelpTopic.Functions
                s = StringTable.GetString(1360750)
            Case HelpTopic.Templates
                s = StringTable.GetString(1360863)
            Case HelpTopic.Options
                s = StringTable.GetString(1361001)
            Case HelpTopic.Printing
                s = StringTable.GetString(1361133)
            Case HelpTopic.Export
                s = StringTable.GetString(1361265)
            Case HelpTopic.Import
                s = StringTable.GetString(1361405)
        End Select

        ' Any exception from Process.Start is caught. The user then sees a string-table message
        ' with s, formatted by ValueFormatter, appended.
        Try
            System.Diagnostics.Process.Start(s)
        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox(StringTable.GetString(1361549) & ValueFormatter.FormatMessage(s, False), MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' The values are grouped with gaps, not numbered in sequence. Tags and callers hold these
    ''' exact numbers, so changing a value changes which topic an existing tag opens.
    ''' </summary>
    Public Enum HelpTopic As Integer
        Home = 0
        Support = 1
        Updates = 2
        PurchaseInfo = 3
        Licensing = 4
        ''' <summary>
        ''' Forums is the only member with no case in OpenHelpTopic.
        ''' </summary>
        Forums = 5
        Manual = 6
        Tips = 10
        DemoVideo = 11
        FeaturesVideo = 12
        Examples = 20
        Samples = 30
        ReleaseNotes = 31
        Feedback = 32
        Custom = 33
        Contact = 40
        Webinars = 41
        Training = 42
        Community = 43
        Newsletter = 44
        Sitemap = 45
        Index = 46
        Privacy = 47
        Terms = 50
        Accessibility = 51
        Trademarks = 52
        Credits = 53
        Changelog = 54
        Roadmap = 55
        Contents = 100
        Search = 101
        Tutorial = 102
        Shortcuts = 103
        Keyboard = 104
        Macros = 105
        Charts = 106
        Tables = 107
        Formulas = 108
        Functions = 109
        Templates = 110
        Options = 111
        Printing = 112
        Export = 113
        Import = 114
    End Enum

    ''' <summary>
    ''' The pass window is shown through ProgressReporter.DisplayForm, as the spreadsheet and
    ''' getting-started windows are.
    ''' </summary>
    Public Sub ShowPassForm()
        With AppContext.ActiveDocument
            Call ProgressReporter.DisplayForm(.PassWindow)
        End With
    End Sub

    ''' <summary>
    ''' Climbs from a menu item to the form that holds its menu. If the item's owning strip finds a
    ''' form, that form is returned; if the item has no owner, the result is Nothing.
    ''' </summary>
    Friend Function FindOwnerForm(ByRef d As ToolStripMenuItem) As Form
        If d.Owner IsNot Nothing Then
            If d.Owner.FindForm IsNot Nothing Then
                Return d.Owner.FindForm
            Else
                ' When the owner finds no form, it is taken as a drop-down, and the search repeats
                ' from the item that opened that drop-down. For example, a submenu item climbs to
                ' its parent item, whose strip is on the form.
                Dim e As ToolStripDropDown = d.Owner
                Return FindOwnerForm(e.OwnerItem)
            End If
        Else
            Return Nothing
        End If
    End Function

End Module
End Namespace
