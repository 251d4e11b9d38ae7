' Connects the panel form's help menu and navigation buttons to their actions, and toggles two
' display flags that are kept in settings. Clicks are routed by comparing the sender's Name
' against known controls. Most navigation buttons forward to an existing menu item through
' PerformClick, so the menu's own handler does the work. InitializeNavButtons and
' InitializeAllButtons attach handlers with AddHandler and pass button images through
' DpiScaler.ApplyOpacity; each call adds handlers again. The toggle methods flip ReportSettings
' values between 0 and 1 and save them with DpiScaler.SaveSetting.
Imports RENLEVO1
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeNavButtons sends this button's clicks to
    ''' MenuSetup.HandleDropDownButtonOrangeSelected.
    ''' </summary>
    Public WithEvents CurrentButton As DropDownButtonOrange
    ''' <summary>
    ''' OnNavButtonClick triggers these window menu items with PerformClick.
    ''' </summary>
    Public WithEvents Menu_Window_PASSHome As ToolStripMenuItem
    Public WithEvents Menu_Window_Output As ToolStripMenuItem
    Public WithEvents Menu_Window_OutputGallery As ToolStripMenuItem
    Public WithEvents Menu_Window_Spreadsheet As ToolStripMenuItem

    ''' <summary>
    ''' Routes a help menu click by the sender's Name; a name that matches no Case does nothing. The
    ''' three GuideMe items differ only in the string-table command they pass to ApplyGuideCommand.
    ''' </summary>
    Private Sub HelpMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim Name As String = CType(sender, ToolStripMenuItem).Name
        Select Case Name
            Case Menu_Help_GuideMe_Start.Name
                ApplyGuideCommand(StringTable.GetString(328985))
            Case Menu_Help_GuideMe_Forward.Name
                ApplyGuideCommand(StringTable.GetString(234415))
            Case Menu_Help_GuideMe_Backward.Name
                ApplyGuideCommand(StringTable.GetString(338987))
            Case Menu_Help_LoadExample.Name
                GetLoadExampleMenu().PerformClick()
            Case Menu_Help_ThisProc.Name
                HelpLauncher.ShowRecordHelp(ProcIdNum, HelpLauncher.DisplayMode.Plain)
            Case Menu_Help_Videos_ThisProcVideo.Name
                ' The video topic comes from the current procedure's entry in
                ' ReportSettings.Procs, indexed by ProcIdNum.
                MenuSetup.OpenHelpTopic(ReportSettings.Procs(ProcIdNum).Topic)
            Case Menu_Help_ProcWindow.Name
                HelpLauncher.ShowHelp(StringTable.GetString(339004), 0)
        End Select
    End Sub

    Private Sub OnToggleVisibilityClick(ByVal sender As Object, ByVal e As EventArgs)
        ToggleVisibility()
    End Sub
    Private Sub OnToggleOptionClick(ByVal sender As Object, ByVal e As EventArgs)
        ToggleOptionFlag()
    End Sub
    Private Sub OnToggleCollapseClick(ByVal sender As Object, ByVal e As EventArgs)
        ToggleCollapse()
    End Sub
    Private Sub OnNoOpClick(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    Private Sub OnShowTutorialClick(ByVal sender As Object, ByVal e As EventArgs)
        Tutorials.ShowTutorial()
    End Sub

    ''' <summary>
    ''' MenuActivate and MenuDeactivate work as a pair, so ToolTipHelper.MenuActive is True only
    ''' while MenuStrip1 is open.
    ''' </summary>
    Private Sub OnMenuStripActivate(ByVal sender As Object, ByVal e As EventArgs) Handles MenuStrip1.MenuActivate
        ToolTipHelper.MenuActive = True
    End Sub
    Private Sub OnMenuStripDeactivate(ByVal sender As Object, ByVal e As EventArgs) Handles MenuStrip1.MenuDeactivate
        ToolTipHelper.MenuActive = False
    End Sub

    ''' <summary>
    ''' Flips ViewValues and relabels the toggle button or buttons that belong to the current
    ''' procedure's group. Only a value of exactly 1 becomes 0; any other value, such as 0 or 2,
    ''' becomes 1.
    ''' </summary>
    Private Sub ToggleProcButtonText()
        Select Case ProcIdNum
            Case 157, 158, 159, 373, 427
                If ReportSettings.ViewValues = 1 Then
                    ReportSettings.ViewValues = 0
                    Button1(33).Text = StringTable.GetString(131239)
                Else
                    ReportSettings.ViewValues = 1
                    Button1(33).Text = StringTable.GetString(28140)
                End If
            ' These procedures share Button1(66). The next group also relabels Button1(163) with
            ' the same text. For example, ProcIdNum 386 with ViewValues 1 sets ViewValues to 0 and
            ' gives both buttons the 131239 label.
            Case 160, 383, 384, 161, 162, 421, 422, 423, 381, 390
                If ReportSettings.ViewValues = 1 Then
                    ReportSettings.ViewValues = 0
                    Button1(66).Text = StringTable.GetString(131239)
                Else
                    ReportSettings.ViewValues = 1
                    Button1(66).Text = StringTable.GetString(28140)
                End If
            Case 386, 389
                If ReportSettings.ViewValues = 1 Then
                    ReportSettings.ViewValues = 0
                    Button1(66).Text = StringTable.GetString(131239)
                    Button1(163).Text = StringTable.GetString(131239)
                Else
                    ReportSettings.ViewValues = 1
                    Button1(66).Text = StringTable.GetString(28140)
                    Button1(163).Text = StringTable.GetString(28140)
                End If
            Case 201, 202, 203
                If ReportSettings.ViewValues = 1 Then
                    ReportSettings.ViewValues = 0
                    Button1(170).Text = StringTable.GetString(131239)
                Else
                    ReportSettings.ViewValues = 1
                    Button1(170).Text = StringTable.GetString(28140)
                End If
        End Select
        ' This save runs even when ProcIdNum matches no Case. In that case ViewValues is unchanged
        ' but is written again.
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Settings, StringTable.GetString(163172), StringTable.GetString(249595), ReportSettings.ViewValues.ToString(), True)

    End Sub
    ''' <summary>
    ''' Follows the same 1-to-0, otherwise-to-1 flip for ViewLabel. The UI is updated before the new
    ''' value is saved.
    ''' </summary>
    Private Sub ToggleOptionFlag()
        If ReportSettings.ViewLabel = 1 Then
            ReportSettings.ViewLabel = 0
        Else
            ReportSettings.ViewLabel = 1
        End If
        UpdateOptionVisibility()
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Settings, StringTable.GetString(163172), StringTable.GetString(249570), ReportSettings.ViewLabel.ToString(), True)
    End Sub
    ''' <summary>
    ''' Keeps the side panel's visibility and the menu check mark in step with ViewLabel. Only 1
    ''' shows the panel; any other value hides it.
    ''' </summary>
    Private Sub UpdateOptionVisibility()
        If ReportSettings.ViewLabel = 1 Then
            GetSidePanel2().Visible = True
            GetSaveMenuItem().Checked = True
        Else
            GetSidePanel2().Visible = False
            GetSaveMenuItem().Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Processes the records for the given temp id, then refreshes the panel lists from the same
    ''' ControlDefs and NumFields, then appends a note that quotes the id.
    ''' </summary>
    Private Sub SaveNotes(ByVal cTmpProcID As String)
        ButtonMetrics.ProcessRecords(cTmpProcID, NumFields, ProcIdNum, ControlDefs)

        'Refresh the lists in the panels
        ButtonMetrics.FillPanelControls(ControlDefs, NumFields, Me)

        NoteWriter.AppendText(RichTextBox_Notes, StringTable.GetString(336857) & ValueFormatter.Quote(cTmpProcID, False) & StringTable.GetString(336876))
        ' TempID is cleared and the cursor is reset only after the records and notes are done.
        TempID = ""
        Cursor.Current = Cursors.Default
        ' A nonzero license number records the command ProcIdNum + 8000; for example, ProcIdNum
        ' 157 records 8157.
        If ReportSettings.DocumentInfo.LicenseNumber <> 0 Then
            ReportSettings.DocumentInfo.CurrentTempId = cTmpProcID
            CommandDispatcher.RecordCommand(ProcIdNum + 8000)
        End If
        ' When PublicRelease is 0, the current procedure id is set from the temp id, and the id is
        ' added to the recent list.
        If ReportSettings.DocumentInfo.PublicRelease = 0 Then
            ReportSettings.CurrentProcId = FileHelper.TrueProcIdFromTempId(cTmpProcID)
            ButtonMetrics.AddRecent(cTmpProcID, ProcIdNum)
        End If

    End Sub


    ''' <summary>
    ''' Only direct children of the main panel are scanned, so buttons inside nested containers get
    ''' no OnNavButtonClick handler from this loop.
    ''' </summary>
    Private Sub InitializeNavButtons()
        Dim tmpform As Button
        For Each ctl As Control In GetMainPanel2().Controls
            If TypeOf ctl Is Button Then
                AddHandler ctl.Click, AddressOf OnNavButtonClick
                tmpform = CType(ctl, Button)
                If tmpform.Image IsNot Nothing Then
                    tmpform.Image = DpiScaler.ApplyOpacity(tmpform.Image, 1, True)
                End If
            End If
        Next

        ' The Recent, Favorites and Current drop-down buttons get their click handlers from
        ' MenuSetup, not from OnNavButtonClick.
        RecentButton.Image = DpiScaler.ApplyOpacity(RecentButton.Image, 1, True)
        FavoritesButton.Image = DpiScaler.ApplyOpacity(FavoritesButton.Image, 1, True)
        CurrentButton.Image = DpiScaler.ApplyOpacity(CurrentButton.Image, 1, True)
        AddHandler RecentButton.Click, AddressOf MenuSetup.HandleRecentDropDown
        AddHandler FavoritesButton.Click, AddressOf MenuSetup.HandleFavoritesDropDown
        AddHandler CurrentButton.Click, AddressOf MenuSetup.HandleDropDownButtonOrangeSelected
        GetButtonOrangeO().Image = DpiScaler.ApplyOpacity(GetButtonOrangeO().Image, 1, True)
        GetButtonOrangeN().Image = DpiScaler.ApplyOpacity(GetButtonOrangeN().Image, 1, True)
        GetButtonOrangeM().Image = DpiScaler.ApplyOpacity(GetButtonOrangeM().Image, 1, True)
        GetCancelButton().Image = DpiScaler.ApplyOpacity(GetCancelButton().Image, 1, True)
        ' The L button is shown only when not licensed; OnNavButtonClick maps it to the
        ' purchase-info menu item.
        GetButtonOrangeL().Visible = Not ReportSettings.Licensing.IsLicensed
        GetButtonOrangeL().Image = DpiScaler.ApplyOpacity(GetButtonOrangeL().Image, 1, True)
        GetButtonOrangeM().Image = DpiScaler.ApplyOpacity(GetButtonOrangeM().Image, 1, True)

        Dim mainPanel As Panel = GetMainPanel2()
        DpiScaler.ScaleControls(mainPanel)
        ' The cast throws InvalidCastException if the main panel is not a PanelNC.
        SetMainPanel(CType(mainPanel, PanelNC))
        AddHandler GetGreenButton().Click, AddressOf OnNavButtonClick
        ' Button A gets collapse handling for mouse down, key down, and mouse enter and leave, not
        ' a click handler.
        AddHandler GetButtonA().MouseDown, AddressOf OnCollapseButtonMouseDown
        AddHandler GetButtonA().KeyDown, AddressOf OnCollapseButtonKeyDown
        AddHandler GetButtonA().MouseEnter, AddressOf OnCollapseButtonEnter
        AddHandler GetButtonA().MouseLeave, AddressOf OnCollapseButtonLeave
        AddHandler GetRedButton().Click, AddressOf OnNavButtonClick
        AddHandler GetCancelButton().Click, AddressOf OnNavButtonClick
        AddHandler GetButtonOrangeL().Click, AddressOf OnNavButtonClick
        AddHandler GetButtonOrangeM().Click, AddressOf OnNavButtonClick
        ' Outside the Home topic, button M reuses button A's tooltip text.
        If ReportSettings.Procs(ProcIdNum).Topic <> MenuSetup.HelpTopic.Home Then
            GetToolTip().SetToolTip(GetButtonOrangeM(), GetToolTip().GetToolTip(GetButtonOrangeA()))
        End If

        AddHandler GetButtonOrangeN().Click, AddressOf OnNavButtonClick
        AddHandler GetButtonOrangeO().Click, AddressOf OnNavButtonClick

        ' The checkbox is checked only when SortColumnScreen is exactly 1.
        GetSelectionCheckBox().Checked = ReportSettings.SortColumnScreen = 1

    End Sub

    ''' <summary>
    ''' Does nothing unless UseDpiScaling is True. Otherwise it maps the clicked button's Name to a
    ''' menu item and calls PerformClick on it. CType throws if the sender is not a Button.
    ''' </summary>
    Private Sub OnNavButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        If UseDpiScaling = True Then
            Select Case CType(sender, Button).Name
                Case GetGreenButton().Name
                    GetAboutMenu().PerformClick()
                Case GetRedButton().Name
                    GetAbortMenu().PerformClick()
                Case GetSaveButton().Name
                    GetEditMenu().PerformClick()
                Case GetOpenButton().Name
                    GetHelpMenu().PerformClick()
                Case GetExportButton().Name
                    Menu_Window_PASSHome.PerformClick()
                Case GetHelpButton().Name
                    Menu_Window_Output.PerformClick()
                Case GetButtonOrangeN().Name
                    Menu_Help_ThisProc.PerformClick()
                Case GetButtonOrangeM().Name
                    GetSecondaryMenuItem().PerformClick()
                Case GetButtonOrangeO().Name
                    GetOpenMenuItem().PerformClick()
                Case GetPrintButton().Name
                    Menu_Window_Spreadsheet.PerformClick()
                Case GetSettingsButton().Name
                    Menu_Window_OutputGallery.PerformClick()
                Case GetCloseButton().Name
                    GetViewMenu().PerformClick()
                ' The cancel button is the one case that calls a method directly instead of
                ' clicking a menu item.
                Case GetCancelButton().Name
                    AddProcedureId()
                Case GetButtonOrangeL().Name
                    Menu_Help_PurchaseInfo.PerformClick()
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Scans PanelC's direct children and one level inside child Panels; buttons nested deeper are
    ''' not wired. Each button found gets OnHelpButtonClick for clicks and EmptyHandler for
    ''' MouseEnter.
    ''' </summary>
    Private Sub InitializeAllButtons()
        Dim tmpButton As Button
        For Each ctl As Control In GetPanelC().Controls
            If TypeOf ctl Is Button Then
                AddHandler ctl.Click, AddressOf OnHelpButtonClick
                AddHandler ctl.MouseEnter, AddressOf EmptyHandler
                tmpButton = CType(ctl, Button)
                If tmpButton.Image IsNot Nothing Then
                    tmpButton.Image = DpiScaler.ApplyOpacity(tmpButton.Image, 1, True)
                End If
            ElseIf TypeOf ctl Is Panel Then
                For Each innerCtl As Control In ctl.Controls
                    If TypeOf innerCtl Is Button Then
                        AddHandler innerCtl.Click, AddressOf OnHelpButtonClick
                        AddHandler innerCtl.MouseEnter, AddressOf EmptyHandler
                        tmpButton = CType(innerCtl, Button)
                        If tmpButton.Image IsNot Nothing Then
                            tmpButton.Image = DpiScaler.ApplyOpacity(tmpButton.Image, 1, True)
                        End If
                    End If
                Next
            End If
        Next
        GetButtonOrangeI().Visible = Not (ReportSettings.Procs(ProcIdNum).HasCompareSetting = 0)
        GetButtonOrangeJ().Visible = Not (ReportSettings.Procs(ProcIdNum).HasSortVar = 0)
        GetButtonOrangeA().Visible = Not (ReportSettings.Procs(ProcIdNum).Topic = MenuSetup.HelpTopic.Home)
    End Sub

End Class

End Namespace
