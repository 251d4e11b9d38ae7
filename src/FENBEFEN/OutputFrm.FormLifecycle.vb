' Manages the life of an output window built around a TX Text Control editor, from first hidden
' show through load, resize, close and reopen. The value of _currentView (Wide, Standard or
' Compact) drives most choices: the window's name and icon, which menu items show, whether closing
' is cancelled, and whether the Outputs slot is cleared afterwards. OnFormLoad reads UI
' preferences under the form's Name, and OnFormClosing writes them back under the same keys.
' StartOutputFrm forces Load to run off-screen, and ShowOutputFrm calls it once before revealing
' the window.
Imports Microsoft.VisualBasic.PowerPacks
Imports TXTextControl
Imports System.Text
Imports System.Runtime.InteropServices
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class OutputFrm
    Inherits Form

    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Undo stays off while setup changes the document, so those edits are not undoable; it is
        ' turned back on near the end of this method.
        textControl1.AllowUndo = False
        _fileHandler.TextControl = textControl1
        ReportPrinter.CalculateMargins(CInt(ViewMode), WidthDivide, HeightDivide)
        ' The dirty flag is cleared before UpdateSaveState, so Save and Apply start disabled,
        ' except in Wide mode, where UpdateSaveState leaves them alone.
        _fileHandler.DocumentDirty = False
        UpdateSaveState()
        ApplyToolbarLayout()
        WireButtonClicks()
        TimeFlag = False

        ' The title joins string-table text with the caret's current page and the total page
        ' count.
        TitleLabel.Text = StringTable.GetString(325972) & textControl1.InputPosition.Page & StringTable.GetString(325985) & textControl1.Pages
        GetThirdLabel().Text = StringTable.GetString(50054)
        textControl1.DocumentTargetMarkers = False
        RulerBar.Visible = True
        textControl1.ScrollLocation = New Point(1, 1)   'This takes care of the infrequent problem of the TXTextControl showing a spurious inverted selection of the document contents when the Continuous view is switched to Page view by the scroll bar.
        RulerBar.Visible = False

        InitializeMenus()

        ' Each preference falls back to a default when it has not been saved: panel, tree view and
        ' options default to True, tree visibility to False, view mode to 1 and page fit to 0.
        SetPanelExpanded(CBool(DpiScaler.GetSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(325994), CStr(True), 500)))
        SetTreeViewExpanded(CBool(DpiScaler.GetSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326009), CStr(True), 500)))
        SetOptionsVisible(CBool(DpiScaler.GetSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326038), CStr(True), 500)))
        SetTreeVisible(CBool(DpiScaler.GetSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326071), CStr(False), 500)))
        ApplyViewMode(CInt(DpiScaler.GetSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326096), CStr(1), 500)))
        FormatComboBox.Text = DpiScaler.GetSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326113), StringTable.GetString(254613), 500)
        SetPageFitState(CType(CInt(DpiScaler.GetSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326130), CStr(0), 500)), _PageFit), True)

        ToolTipHelper.ApplyToolTips(HintToolTip, Me)

        Me.textControl1.AllowUndo = True

        ' Set last, so ShowOutputFrm runs StartOutputFrm only until this Load has finished.
        _isInitialized = True
    End Sub

    Private Sub OnFormShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Layout runs again once the form is shown, so visibility is worked out at the form's real
        ' size.
        LayoutControls(Me, New EventArgs())
    End Sub

    Private Sub LayoutControls(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If WindowState <> FormWindowState.Minimized Then
            Dim ctl As Control

            'If the item is anchored at the top and Right, we have special handling
            '   We only show it if there is enough room based on the left coordinate
            For Each ctl In MainPanel.Controls
                ' A control anchored top and right is hidden when NextPageButton reaches within 10
                ' scaled pixels of it: with Right = 400 and ctl.Left = 405, 400 > 395, so it is
                ' hidden.
                If ctl.Anchor = (AnchorStyles.Top Or AnchorStyles.Right) Then
                    If NextPageButton.Right > ctl.Left - DpiScaler.ScaleValue(10) Then
                        ctl.Visible = False
                    Else
                        ctl.Visible = True
                    End If
                Else
                    ctl.Visible = True
                End If
            Next

            ' These mode-specific hides come after the loop, so they override the visibility the
            ' loop just set.
            If _currentView = DpiScaler.MenuState.Compact Then
                ShowGridCheckBox.Visible = False
            End If
            If _currentView = DpiScaler.MenuState.Wide Then
                PrevPageButton.Visible = False
            ElseIf _currentView = DpiScaler.MenuState.Standard Then
                GetButton().Visible = False
            End If

            DpiScaler.ScalePanel(MainPanel)
            MainPanel.Refresh()
            For Each ctl In FooterPanel2.Controls
                If Not ctl Is TitleLabel Then
                    ' Footer controls other than TitleLabel are hidden when the title would come
                    ' within the margin of them; the fourth panel is also hidden in Continuous
                    ' view.
                    If TitleLabel.Right > ctl.Left - DpiScaler.ScaleValue(10) Then
                        ctl.Visible = False
                    ElseIf ctl Is GetFourthPanel() And ViewMode = _PageView.Continuous Then
                        ctl.Visible = False
                    Else
                        ctl.Visible = True
                    End If
                End If
            Next

            FooterPanel2.Refresh()
        End If
    End Sub

    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Wide and Standard windows are never really closed here: the close is cancelled, but the
        ' code below still hides the form and saves its settings. Wide also stores the
        ' DevelopersVersion flag in the options store.
        If _currentView = DpiScaler.MenuState.Wide Then
            e.Cancel = True
            DpiScaler.SaveSetting(DpiScaler.ConfigStore.Options, StringTable.GetString(122224), StringTable.GetString(326145), ReportSettings.DevelopersVersion.ToString(), True)
        ElseIf _currentView = DpiScaler.MenuState.Standard Then
            e.Cancel = True
        Else
            ' Only Compact windows ask to save; choosing Cancel exits before the form is hidden or
            ' any setting is written.
            If PromptForSave() = DialogResult.Cancel Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' _isClosing becomes True once ShowOutputFrm has run.
        If _isClosing Then DpiScaler.HideForm(Me)
        Me.Visible = False

        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(325994), CStr(_isPageChanging), True)
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326009), CStr(_isZoomChanging), True)
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326038), CStr(_isScrolling), True)
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326071), CStr(_isRefreshing), True)
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326096), CStr(CInt(ViewMode)), True)
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326130), CStr(CInt(PageFit)), True)
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Settings, Me.Name, StringTable.GetString(326113), FormatComboBox.Text, True)

    End Sub

    ''' <summary>
    ''' Because OnFormClosing cancels closes in Wide and Standard, this normally runs for Compact
    ''' windows, which free their ReportSettings.Outputs slot at _pageNumber before the window list
    ''' is refreshed.
    ''' </summary>
    Private Sub OnFormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()

        If _currentView = DpiScaler.MenuState.Compact Then
            ReportSettings.Outputs(_pageNumber) = Nothing
        End If

        DocumentMaintenance.RefreshWindowList()
    End Sub


    Private Sub UpdateSaveState()
        ' Wide mode leaves Save and Apply as they are; elsewhere Apply always follows Save's
        ' enabled state.
        If _currentView <> DpiScaler.MenuState.Wide Then
            SaveItem.Enabled = _fileHandler.DocumentDirty
            ApplyButton.Enabled = SaveItem.Enabled
        End If
    End Sub

    Private Sub ApplyModeSettings()
        With Me
            Select Case _currentView
                Case DpiScaler.MenuState.Wide
                    ' Name is also the section key that OnFormLoad and OnFormClosing use for
                    ' settings, so each mode keeps its own saved preferences.
                    .Name = StringTable.GetString(122224)
                    .Icon = Icons.OutputIcon
                Case DpiScaler.MenuState.Standard
                    .Name = StringTable.GetString(326178)
                    .Icon = Icons.GalleryIcon
                Case DpiScaler.MenuState.Compact
                    .Name = StringTable.GetString(326193)
                    .Icon = Icons.OutputIcon
            End Select
            UpdateWindowTitle()


            DpiScaler.SetScaling(Me, False)
            DpiScaler.SetForm(Me, 1330, 886, 830, 530, "")
            ' Kept so that ShowOutputFrm can put the window back here after StartOutputFrm has
            ' moved it off-screen.
            _lastLocation = Location
        End With
    End Sub

    ''' <summary>
    ''' Appends the editor host's document to an output window: it saves the host text as RTF to a
    ''' temporary file under OutputPath, appends that file at the selection, then deletes it and
    ''' recalculates margins. Compact targets this form; other modes target
    ''' ReportSettings.ActiveOutput.
    ''' </summary>
    Friend Sub SaveOutput(ByVal mode As DpiScaler.MenuState)
        Dim frm As OutputFrm
        If mode = DpiScaler.MenuState.Compact Then
            frm = Me
        Else
            frm = ReportSettings.ActiveOutput
        End If
        Dim TempName As String
        With frm
            Try
                ReportSettings.EditorHost.textControl1.Save(ReportSettings.OutputPath & StringTable.GetString(326214), StreamType.RichTextFormat)
                .textControl1.Selection.Start = -1
                ' A separator is inserted only when the caret is not at text position 0, so an
                ' empty document gets no leading separator.
                If .textControl1.InputPosition.TextPosition <> 0 Then .textControl1.Selection.Text = StringTable.GetString(326237)
                .textControl1.Append(ReportSettings.OutputPath & StringTable.GetString(326214), StreamType.RichTextFormat, AppendSettings.None)
                TempName = ReportSettings.OutputPath & StringTable.GetString(326214)
                FileHelper.DeleteFile(TempName)
                ReportPrinter.CalculateMargins(CInt(.ViewMode), .WidthDivide, .HeightDivide)
            Catch ex As Exception
                Dim msg As String = StringTable.GetString(326240)
                msg = msg & StringTable.GetString(326378)
                msg = msg & StringTable.GetString(326518)
                ' Developer builds add more lines to the error message.
                If ReportSettings.DevelopersVersion Then
                    msg = msg & StringTable.GetString(326629)
                    msg = msg & StringTable.GetString(326724)
                    msg = msg & StringTable.GetString(326847)
                End If

                Dim res As DialogResult = MessageBox.Show(msg, StringTable.GetString(326898), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End With
    End Sub

    Public Sub StartOutputFrm()
        ' Showing the form at a far-off point lets Load run and create the controls without a
        ' visible flash; the form is hidden straight after.
        Me.Location = New System.Drawing.Point(5000, 5000)
        Call Show()
        Me.Visible = False
    End Sub

    Public Sub ShowOutputFrm()
        If Not _isInitialized Then
            Call StartOutputFrm()
        End If

        Visible = True
        ' On the first call _isClosing is still False, so the saved location replaces the
        ' off-screen one; later calls keep wherever the window was left.
        If Not _isClosing Then Location = _lastLocation
        If WindowState = System.Windows.Forms.FormWindowState.Minimized Then Call ProgressReporter.RestoreWindow(Me)
        BringToFront()
        Call Focus()
        _isClosing = True
    End Sub

    Private Sub InitializeMenus()
        MainMenu.ImageScalingSize = New System.Drawing.Size(16, 16)

        GetAutoAddToGalleryMenuItem().Checked = ReportSettings.DevelopersVersion

        If _currentView = DpiScaler.MenuState.Compact Then
            GetOutputToGalleryMenuItem().Text = StringTable.GetString(326947)
            GetAutoAddToGalleryMenuItem().Visible = False
            Menu_File_SaveAs.Image = Nothing
        Else
            GetCloseWindowMenuItem().Text = StringTable.GetString(327000)
            GetAutoAddToGalleryMenuItem().Checked = ReportSettings.DevelopersVersion
            If _currentView = DpiScaler.MenuState.Wide Then
                SaveItem.Visible = False
                GetSeparator4().Visible = False
                Menu_File_Open.Visible = False
                Menu_File_Recent.Visible = False
            Else
                Menu_File_SaveAs.Image = Nothing
            End If
        End If

        ' The window-menu array gets 17 slots (0 to 16) before MenuSetup.InitializeMenus receives
        ' this form.
        ReDim MnuWindow(16)

        Call MenuSetup.InitializeMenus(Me)

        ' Purchase and video help items appear only for unlicensed copies.
        Menu_Help_PurchaseInfo.Visible = Not ReportSettings.Licensing.IsLicensed
        Menu_Help_DemoVideo.Visible = Not ReportSettings.Licensing.IsLicensed
        Menu_Help_FeaturesVideo.Visible = Not ReportSettings.Licensing.IsLicensed

        If _currentView = DpiScaler.MenuState.Standard Then
            Menu_Window_OutputGallery.Visible = False
        End If
        If _currentView = DpiScaler.MenuState.Wide Then
            Menu_Window_Output.Visible = False
        End If

        AddHandler Menu_Help_OutputHelp.Click, AddressOf OnHelpMenuItemClick
        ' The Window and Help items and Macros > Play go to the program's menu handlers, as the main
        ' window's do.
        GridForm.AddMenuHandler(Menu_Window.DropDownItems, AddressOf MenuSetup.HandleWindowMenuClick)
        GridForm.AddMenuHandler(Menu_Help.DropDownItems, AddressOf MenuSetup.HandleHelpMenuClick)
        AddHandler Menu_Tools_Macros_Play.Click, AddressOf MenuSetup.HandleToolsMenuClick
    End Sub

    Private Sub OnRecentMenuOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_File_Recent.DropDownOpening
        ' The recent-files list is rebuilt each time the menu opens, and the page-breaks check
        ' mark is synced to whether RenameOutput is nonzero.
        _fileHandler.RecentFilesMenuItem = Menu_File_Recent
        _fileHandler.InitRecentFiles()
        GetCreatePageBreaksMenuItem().Checked = ReportSettings.RenameOutput <> 0
    End Sub
End Class
End Namespace
