' Sets up the main pass window and handles its menu, keyboard and resize events. Load builds
' tooltips, menus, the tree, lists and buttons, then applies DPI scaling and restores two registry
' settings: the list mode and the side-panel flag. Closing writes the window position and both
' settings back under the same keys. The list mode is one of three SettingsState values; buttons
' and View menu items switch it through SetListSource once load has finished. Resizing hides
' top-right-anchored controls that would crowd the controls to their left.
Imports RENLEVO1
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PassForm
    Inherits Form

    ''' <summary>
    ''' Layout stays suspended for the whole setup, so the many size and position changes are
    ''' applied in one pass at ResumeLayout. _isLoaded is set only at the end, which keeps the
    ''' view-switch click handlers from acting while setup runs.
    ''' </summary>
    Private Sub HandleFormLoad(d As Object, e As EventArgs) Handles MyBase.Load
        Me.SuspendLayout()
        Dim Setting As SettingsState
        Dim tip As ToolTip = GetToolTip()
        ToolTipHelper.ResetToolTip(tip, Me)
        SetToolTip(CType(tip, ToolTipNC))

        ' ButtonCats is reset to a single slot, index 0, before the buttons are built.
        ReDim ButtonCats(0)

        WireMenuClicks()
        BuildNodes()
        BuildTree()
        LoadComboItems()
        InitializeMenus()
        InitializeButtons()

        RecentList.Font = MenuWindowSubItem.Font
        FavoritesList.Font = MenuWindowSubItem.Font
        CurrentsList.Font = MenuWindowSubItem.Font

        DpiScaler.SetScaling(Me, False)

        'Startup Splitter Size
        SplitContainer1.SplitterDistance = DpiScaler.pScaleX(300)

        DpiScaler.SetLocation(Me, 1130, 886, 830, 530, "")

        ' The side panel becomes a square set inside the right end of the combo with a 1-pixel
        ' inset; for a 24-pixel combo it is 22x22, one pixel below its top and one pixel left of
        ' its right edge.
        GetSidePanel().Top = CboNavigateCats.Top + 1
        GetSidePanel().Height = CboNavigateCats.Height - 2
        GetSidePanel().Width = GetSidePanel().Height
        GetSidePanel().Left = CboNavigateCats.Right - GetSidePanel().Width - 1

        btnTextSearch.Padding = New Padding(0, 0, 1, 1)
        btnTextSearch.Image = DpiScaler.ApplyOpacity(btnTextSearch.Image, 0.95, True)

        ' The stored list mode is read with "2" as the default and applied through SetListSource,
        ' which also checks the matching View menu item and disables that mode's button.
        Setting = CType(DpiScaler.LoadSetting(DpiScaler.ConfigStore.Registry, Me.Name, StringTable.GetString(348326), CStr(2), 500), SettingsState)
        _searchText = CStr(2)
        SetListSource(Setting)

        'Setup Treeview Image Circles
        With TV1
            .ItemHeight = DpiScaler.pScaleY(24)
            .ImageList = New ImageList

            .ImageList.ColorDepth = ColorDepth.Depth32Bit
            .ImageList.TransparentColor = Color.WhiteSmoke
            ' At exactly 96 DPI tree images stay 16x16; at any other scale both sides become
            ' pScaleX/pScaleY of 22.
            If ReportSettings.ImageScaling.CurrentResolutionScale <> 96.0F Then
                .ImageList.ImageSize = New Size(DpiScaler.pScaleX(22), DpiScaler.pScaleY(22))
            Else
                .ImageList.ImageSize = New Size(16, 16)
            End If

            ' Image keys 0 to 3 are the four circle colours, and ImageIndex 1 makes light blue the
            ' default for nodes that set no image.
            .ImageList.Images.Add(0, Icons.TreeCircle_Gold)
            .ImageList.Images.Add(1, Icons.TreeCircle_LightBlue)
            .ImageList.Images.Add(2, Icons.TreeCircle_DarkBlue)
            .ImageList.Images.Add(3, Icons.TreeCircle_Blue)
            .ImageIndex = 1
        End With

        ' Side-panel visibility is restored from the registry, defaulting to True when nothing is
        ' stored.
        SetPanelVisible(CBool(DpiScaler.LoadSetting(DpiScaler.ConfigStore.Registry, Me.Name, StringTable.GetString(325994), CStr(True), 500)))

        Text = StringTable.GetString(348343)
        _isLoaded = True
        _isClosing = True
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Writes under the same two registry keys that load reads, so the stored list mode carries
    ''' over to the next start.
    ''' </summary>
    Private Sub HandleFormClosing(d As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'Save Setting
        DpiScaler.SaveWindowPosition(Me)
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Registry, Me.Name, StringTable.GetString(348326), CStr(_settings), True)
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Registry, Me.Name, StringTable.GetString(325994), _isDirty.ToString, True)

        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A minimized window is skipped, so its collapsed size leaves control visibility unchanged.
    ''' </summary>
    Private Sub HandleResize(d As Object, e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Exit Sub
        End If

        For Each Ctrl As Control In ContentPanel.Controls
            If Ctrl.Anchor = (AnchorStyles.Top Or AnchorStyles.Right) Then
                ' A control is hidden once its left edge comes within 10 scaled pixels of the OK
                ' button's right edge; with OK ending at 200 and the control starting at 205 at 96
                ' DPI, 200 > 195 hides it.
                If GetOkButton().Right > Ctrl.Left - DpiScaler.pScaleX(10) Then
                    Ctrl.Visible = False
                Else
                    Ctrl.Visible = True
                End If
            Else
                Ctrl.Visible = True
            End If
        Next
        ' The help link follows the same 10-pixel gap rule against the filter label.
        If FilterLbl.Right > PASSHelpLinkLbl.Left - DpiScaler.pScaleX(10) Then
            PASSHelpLinkLbl.Visible = False
        Else
            PASSHelpLinkLbl.Visible = True
        End If
        UpdateControlVisibility()

        DpiScaler.PANELFitTextInTextBox(ContentPanel)
        ContentPanel.Refresh()
        Panel2.Refresh()
    End Sub

    ''' <summary>
    ''' Applies the resize gap rule to the top panel, measured against LinkLabel, and keeps button B
    ''' hidden unless _isUpdating is set.
    ''' </summary>
    Private Sub UpdateControlVisibility()
        For Each Ctrl As Control In MainTopPnl.Controls
            If Ctrl.Anchor = (AnchorStyles.Top Or AnchorStyles.Right) Then
                If LinkLabel.Right > Ctrl.Left - DpiScaler.pScaleX(10) Then
                    Ctrl.Visible = False
                Else
                    Ctrl.Visible = True
                End If
            Else
                Ctrl.Visible = True
            End If
        Next

        If Not _isUpdating Then
            GetClickButtonB().Visible = False
        End If

        MainTopPnl.Refresh()
    End Sub

    Private Sub HandleShown(d As Object, e As EventArgs) Handles Me.Shown
        DpiScaler.PANELFitTextInTextBox(ContentPanel)
    End Sub

    ''' <summary>
    ''' Handles Enter in the category combo and Enter or Space in the tree; every other key, and
    ''' these keys anywhere else, fall through to the base form.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Dim handled As Boolean = False
        If CboNavigateCats.Focused Then
            Select Case keyData
                Case Keys.Return
                    btnTextSearch.PerformClick()
                    handled = True
            End Select
        ElseIf TV1.Focused Then
            Select Case keyData
                Case Keys.Return, Keys.Space
                    ' Reuses the mouse-selection handler with the current SelectedNode, so the
                    ' keyboard and the mouse choose a node the same way.
                    OnTreeNodeMouseSelect(TV1, New TreeViewEventArgs(TV1.SelectedNode, TreeViewAction.ByMouse))
                    handled = True
            End Select
        End If
        If Not handled Then
            handled = MyBase.ProcessCmdKey(msg, keyData)
        End If
        Return handled
    End Function

    ''' <summary>
    ''' Does nothing when the mode is already current. Otherwise all three mode buttons are enabled,
    ''' and then the button for the new mode is disabled and its View menu item checked, so exactly
    ''' one mode reads as active.
    ''' </summary>
    Private Sub SetListSource(ByVal oMode As SettingsState)
        If _settings <> oMode Then
            _settings = oMode

            cmdBack.Enabled = True
            cmdFwd.Enabled = True
            cmdCurrents.Enabled = True

            UncheckMenuItems()
            Select Case oMode
                Case SettingsState.Primary
                    cmdBack.Enabled = False
                    Menu_View_List.Checked = True
                Case SettingsState.Secondary
                    cmdFwd.Enabled = False
                    Menu_View_Tiles.Checked = True
                Case SettingsState.Tertiary
                    cmdCurrents.Enabled = False
                    Menu_View_Icons.Checked = True
            End Select
            ' Reselects the node for _searchText after each mode change.
            SelectNode(_searchText)
        End If
    End Sub

    ''' <summary>
    ''' Copies size, alignment, colour, padding and text-image layout from a template button picked
    ''' by mode. The image comes from the ReportSettings.Procs entry whose index is the button's
    ''' integer Tag: the icon image for Primary, half opacity for Secondary, full opacity for
    ''' Tertiary.
    ''' </summary>
    Private Sub StyleButton(ByRef rButton As Windows.Forms.Button, ByVal oMode As SettingsState)
        Dim iButton As New ButtonOrange

        Select Case oMode
            Case SettingsState.Primary
                iButton = GetCloseButton()
                rButton.Image = ReportSettings.Procs(CInt(rButton.Tag)).IconImage
            Case SettingsState.Secondary
                iButton = btnFavorites
                rButton.Image = DpiScaler.ApplyOpacity(ReportSettings.Procs(CInt(rButton.Tag)).Image, 0.5, True)
            Case SettingsState.Tertiary
                iButton = btnCategories
                rButton.Image = DpiScaler.ApplyOpacity(ReportSettings.Procs(CInt(rButton.Tag)).Image, 1, True)
        End Select

        With iButton
            rButton.Height = .Height
            rButton.Width = .Width
            rButton.TextAlign = .TextAlign
            rButton.ForeColor = .ForeColor
            rButton.Padding = New Padding(.Padding.Left, .Padding.Top, .Padding.Right, .Padding.Bottom)
            rButton.ImageAlign = .ImageAlign
            rButton.TextImageRelation = .TextImageRelation
        End With
    End Sub

    ''' <summary>
    ''' Toggles ButtonCat in ReportSettings.FavoriteIds, whose slot 0 holds the count and whose
    ''' slots from 1 up hold ids, then saves the selection.
    ''' </summary>
    Private Sub UpdateRecentFiles(ByVal ButtonCat As Integer)

        ' Only ids from 1 to ProcCount are acted on.
        If ButtonCat <= ReportSettings.ProcCount And ButtonCat > 0 Then
            ' When LinkLabel starts with this text, ButtonCat is removed by shifting the other ids
            ' down. For example, removing 5 from {2,5,7} copies 7 into slot 1, trims the array to
            ' {2,7} and lowers the count to 1.
            If Strings.Left(LinkLabel.Text, 19) = StringTable.GetString(348382) Then
                Dim ii As Integer
                Dim index As Integer = 0
                For ii = 1 To ReportSettings.FavoriteIds.Length - 1
                    If ButtonCat <> ReportSettings.FavoriteIds(ii) Then
                        index += 1
                        ReportSettings.FavoriteIds(index) = ReportSettings.FavoriteIds(ii)
                    End If
                Next
                ReDim Preserve ReportSettings.FavoriteIds(index)
                ReportSettings.FavoriteIds(0) -= 1
                DocumentMaintenance.SaveFavoriteSelections()
            Else
                Dim ii As Integer
                Dim index As Integer = 0
                ' Otherwise the id is appended only if it is absent. Adding 7 to {1,5} grows the
                ' array to three slots, stores 7 in the last one and raises the count to 2.
                For ii = 1 To ReportSettings.FavoriteIds.Length - 1
                    If ButtonCat = ReportSettings.FavoriteIds(ii) Then
                        index = 1
                        Exit For
                    End If
                Next
                If index = 0 Then
                    ReDim Preserve ReportSettings.FavoriteIds(ReportSettings.FavoriteIds.Length)
                    ReportSettings.FavoriteIds(ReportSettings.FavoriteIds.Length - 1) = ButtonCat
                    ReportSettings.FavoriteIds(0) += 1
                    DocumentMaintenance.SaveFavoriteSelections()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' MnuWindow is sized to slots 0 to 16 before MenuSetup fills the menus. Window and Help items
    ''' then get the shared click handlers.
    ''' </summary>
    Private Sub InitializeMenus()
        MainMenu.ImageScalingSize = New Size(16, 16)
        ReDim MnuWindow(16)
        MenuSetup.InitializeMenus(Me)
        Menu_Window_PASSHome.Visible = False
        AddHandler Menu_Help_PASSHomeHelp.Click, AddressOf HelpMenuClick
        GridForm.AddMenuHandler(Menu_Window.DropDownItems, AddressOf MenuSetup.HandleWindowMenuClick)
        GridForm.AddMenuHandler(Menu_Help.DropDownItems, AddressOf MenuSetup.HandleHelpMenuClick)
        ' Menu item A shows only when the licence status is Ok, and the purchase and video items
        ' show only while the product is unlicensed.
        GetMenuItemA().Visible = (ReportSettings.Licensing.Status = Edition.StatusCode.Ok)
        Menu_Help_PurchaseInfo.Visible = Not ReportSettings.Licensing.IsLicensed
        Menu_Help_DemoVideo.Visible = Not ReportSettings.Licensing.IsLicensed
        Menu_Help_FeaturesVideo.Visible = Not ReportSettings.Licensing.IsLicensed
    End Sub

    Private Sub HelpMenuClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Application.DoEvents()
        Select Case CType(sender, ToolStripMenuItem).Name
            Case Menu_Help_PASSHomeHelp.Name
                Dim link As String = StringTable.GetString(348421)
                HelpLauncher.ShowHelp(link, 0)
        End Select

    End Sub

    ''' <summary>
    ''' The options form is shown modally and disposed once it closes.
    ''' </summary>
    Private Sub ShowOptionsDialog(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Home_Options.Click
        Application.DoEvents()
        Dim OptionType As Integer = 1
        ProgressReporter.PlaceOptionsDialog(OptionType, Me, AppContext.ActiveDocument.OptionsFrm)

        Dim dresult As DialogResult = AppContext.ActiveDocument.OptionsFrm.ShowDialog()
        AppContext.ActiveDocument.OptionsFrm.Dispose()
    End Sub

    Private Sub HandleExitClick(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Home_Exit.Click
        Application.DoEvents()
        ' _isInitialized is cleared before the application exits.
        _isInitialized = False
        ConfigLoader.ExitApp()
    End Sub

    Private Sub HandleToolBarClick(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_View_ToolBar.Click
        Application.DoEvents()
        TogglePanel()
    End Sub

    ''' <summary>
    ''' These three handlers map the Back, Forward and Currents buttons and their View menu items to
    ''' the Primary, Secondary and Tertiary modes; _isLoaded holds them inert until load completes.
    ''' </summary>
    Private Sub HandleRecentClick(d As Object, e As EventArgs) Handles cmdBack.Click, Menu_View_List.Click
        If _isLoaded Then
            SetListSource(SettingsState.Primary)
        End If
    End Sub

    Private Sub HandleFavoritesClick(d As Object, e As EventArgs) Handles cmdFwd.Click, Menu_View_Tiles.Click
        If _isLoaded Then
            SetListSource(SettingsState.Secondary)
        End If
    End Sub

    Private Sub HandleCurrentsClick(d As Object, e As EventArgs) Handles cmdCurrents.Click, Menu_View_Icons.Click
        If _isLoaded Then
            SetListSource(SettingsState.Tertiary)
        End If
    End Sub

    Private Sub HandleExpandClick(d As Object, e As System.EventArgs) Handles Menu_View_Expand.Click
        TV1.ExpandAll()
    End Sub

    Private Sub HandleCollapseClick(d As Object, e As System.EventArgs) Handles Menu_View_Collapse.Click
        TV1.CollapseAll()
    End Sub

    Private Sub HandleTogglePanelClick(d As Object, e As System.EventArgs)
        TogglePanel()
    End Sub

    Private Sub HandleCheckClick(d As Object, e As System.EventArgs)
        Dim opened As Boolean = SeriesBuilder.OpenEntryForm(66)
    End Sub

End Class
End Namespace
