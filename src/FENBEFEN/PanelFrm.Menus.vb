' Builds and drives the menu bar of a procedure panel form, together with the Help entries
' specific to the procedure. InitializeMenus sends most menu clicks to MenuItem_Click, which tells
' items apart by their Name and branches to loading, saving, options and toggle actions; a few
' items get their own small handlers. SetEnabledState switches this form's menus and buttons
' between enabled and disabled, and its top-level call also switches the windows of other selected
' procedures. Shared state lives in ReportSettings and is indexed by ProcIdNum, so ProcIdNum must
' be set before InitializeMenus runs.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

    Public WithEvents Menu_Help_ThisProc As ToolStripMenuItem
    Public WithEvents Menu_Help_GuideMe_Start As ToolStripMenuItem
    Public WithEvents Menu_Help_GuideMe_Forward As ToolStripMenuItem
    Public WithEvents Menu_Help_GuideMe_Backward As ToolStripMenuItem
    Public WithEvents Menu_Help_LoadExample As ToolStripMenuItem
    Public WithEvents Menu_Help_ProcWindow As ToolStripMenuItem
    Public WithEvents Menu_Help_PurchaseInfo As ToolStripMenuItem
    Public WithEvents RichTextBox_Notes As RichTextBox
    Public WithEvents Menu_Help_Videos_ThisProcVideo As ToolStripMenuItem
    Public WithEvents Menu_Help_DemoVideo As ToolStripMenuItem
    Public WithEvents Menu_Help_FeaturesVideo As ToolStripMenuItem


    ''' <summary>
    ''' Adds ProcIdNum to the favorites list unless it is already there. Slot 0 of FavoriteIds holds
    ''' a running count, and the ids sit in slots 1 to UBound.
    ''' </summary>
    Friend Sub AddProcedureId()

        Dim j As Integer, FOUND As Integer

        FOUND = 0
        ' This is a linear search over slots 1 to UBound. If the array only has slot 0, the loop
        ' does not run and the id is always appended.
        For j = 1 To UBound(ReportSettings.FavoriteIds)
            If ProcIdNum = ReportSettings.FavoriteIds(j) Then
                FOUND = 1
                Exit For
            End If
        Next j
        If FOUND = 0 Then
            ' If UBound was 3, the array grows to UBound 4 and slot 4 receives the id, while slot
            ' 0 goes up by one. A duplicate id changes nothing and skips SessionEnd.
            ReDim Preserve ReportSettings.FavoriteIds(UBound(ReportSettings.FavoriteIds) + 1)
            ReportSettings.FavoriteIds(UBound(ReportSettings.FavoriteIds)) = ProcIdNum
            ReportSettings.FavoriteIds(0) = ReportSettings.FavoriteIds(0) + 1
            ' SessionEnd is called only when the list actually changed.
            DocumentMaintenance.SessionEnd()
        End If

    End Sub


    ''' <summary>
    ''' Enables or disables the controls of pnl. A call with recursive True also flips the Run/Abort
    ''' pairs and then reaches the other selected procedures through calls with recursive False, so
    ''' the recursion is only one level deep.
    ''' </summary>
    Private Sub SetEnabledState(ByRef pnl As PanelFrm, ByVal DoEnable As Boolean, ByVal recursive As Boolean)

        Dim n As Integer 'component index
        Dim mnuitem As ToolStripMenuItem

        With pnl

            ' Each top-level item of the menu strip is cast to ToolStripMenuItem. Only the top
            ' level is switched here, not the drop-down entries.
            For Each mnuitem In .MenuStrip1.Items

                ' Items named like the Run menu are skipped. Only the non-recursive branch
                ' changes the Run menu.
                If mnuitem.Name <> GetRunMenu().Name Then
                    mnuitem.Enabled = DoEnable
                End If

            Next

            ' At the top level the green/red pair and the About/Abort pair swap places. With
            ' DoEnable False, the green button and About are hidden and the red button and Abort
            ' are shown and enabled.
            If recursive = True Then
                pnl.GetGreenButton().Visible = DoEnable
                pnl.GetRedButton().Visible = Not DoEnable
                pnl.GetGreenButton().Enabled = DoEnable
                pnl.GetRedButton().Enabled = Not DoEnable
                pnl.GetAboutMenu().Visible = DoEnable
                pnl.GetAbortMenu().Visible = Not DoEnable
                pnl.GetAutoSaveSettingsMenu().Enabled = DoEnable
            Else
                ' On the other panels both buttons follow DoEnable together and nothing is hidden,
                ' and their Run menu is switched directly.
                pnl.GetGreenButton().Enabled = DoEnable
                pnl.GetRedButton().Enabled = DoEnable
                pnl.GetRunMenu().Enabled = DoEnable
            End If
            ' These controls follow DoEnable in both modes.
            pnl.GetButtonOrangeO().Enabled = DoEnable
            pnl.GetButtonOrangeN().Enabled = DoEnable
            pnl.GetButtonOrangeM().Enabled = DoEnable
            pnl.GetMainPanel2().Enabled = DoEnable
            pnl.GetButtonOrangeA2().Enabled = DoEnable
            pnl.GetButtonOrangeB2().Enabled = DoEnable
            pnl.GetButtonOrangeC2().Enabled = DoEnable
            pnl.GetCancelButton().Enabled = DoEnable

            If recursive = True Then
                ' Procedures 72, 137, 138, 144, 139 and 200 are switched through the active
                ' document's windows, not through a component panel. Any other selected procedure
                ' except this one gets its panel switched.
                For n = 1 To ReportSettings.ProcCount
                    If ReportSettings.Procs(n).Option_CompSelected <> 0 Then
                        If n <> ProcIdNum Then
                            Select Case n
                                Case 72
                                    AppContext.ActiveDocument.ProbCalcFrm().Enabled = DoEnable
                                Case 137
                                    AppContext.ActiveDocument.SigmaFrm().Enabled = DoEnable
                                Case 138
                                    AppContext.ActiveDocument.ChiSquareFrm().Enabled = DoEnable
                                Case 144
                                    AppContext.ActiveDocument.OddsRatioFrm().Enabled = DoEnable
                                Case 139
                                    AppContext.ActiveDocument.SurviveFrm().Enabled = DoEnable
                                Case 200
                                    AppContext.ActiveDocument.MacroFrm().Enabled = DoEnable
                                Case Else
                                    SetEnabledState(ReportSettings.ComponentPanels(n), DoEnable, False)
                            End Select
                        End If
                    End If
                Next n
            End If

        End With

        ' DoEvents runs only after the top-level call, so the UI repaints once after every panel
        ' has been switched.
        If recursive = True Then
            Application.DoEvents()
        End If


    End Sub

    ''' <summary>
    ''' Sets up the menu strip for the current procedure. Several items are looked up through
    ''' accessor methods, and ReportSettings.Procs(ProcIdNum) must already exist.
    ''' </summary>
    Private Sub InitializeMenus()

        Dim stemp As String
        Dim stemp2 As String
        Dim n As Integer

        MenuStrip1.ImageScalingSize = New System.Drawing.Size(16, 16)

        ' These items all share MenuItem_Click, which works out which item was clicked by
        ' comparing Names.
        AddHandler GetEditMenu().Click, AddressOf MenuItem_Click
        AddHandler GetViewMenu().Click, AddressOf MenuItem_Click
        AddHandler GetLoadExampleMenu().Click, AddressOf MenuItem_Click
        AddHandler GetCloseMenu().Click, AddressOf MenuItem_Click
        AddHandler GetHelpMenu().Click, AddressOf MenuItem_Click
        AddHandler GetMenuEntry08().Click, AddressOf MenuItem_Click
        AddHandler GetOptionsMenu().Click, AddressOf MenuItem_Click
        AddHandler GetExitMenu().Click, AddressOf MenuItem_Click

        ' Slots 1 to 20 are filled and slot 0 is left as Nothing. For example, item 3 gets a
        ' caption made of the string prefix followed by "3", and a Name made of a different prefix
        ' followed by "3".
        ReDim Me.ProcMenuItems(20)
        For n = 1 To 20
            ProcMenuItems(n) = New ToolStripMenuItem(StringTable.GetString(253749) & CStr(n))
            ProcMenuItems(n).Name = StringTable.GetString(255982) & CStr(n)
            GetRecentMenu().DropDownItems.Add(ProcMenuItems(n))
            AddHandler ProcMenuItems(n).Click, AddressOf MenuItem_Click
        Next n

        Dim s(0) As String
        Dim m As Integer
        ' CollectPageNames fills m and s for this procedure, and PopulateButtons then uses that
        ' same pair, so the two calls must run in this order.
        ButtonMetrics.CollectPageNames(m, s, ProcIdNum)
        ButtonMetrics.PopulateButtons(m, s, ProcIdNum)

        ' About and Abort both run the procedure. SetEnabledState shows only one of them at a
        ' time.
        AddHandler GetAboutMenu().Click, AddressOf OnRunClick
        AddHandler GetAbortMenu().Click, AddressOf OnRunClick

        AddHandler GetAutoSaveSettingsMenu().Click, AddressOf OnAutoSaveSettingsClick
        ' The check marks are refreshed each time the File menu opens, so they reflect the current
        ' settings.
        AddHandler Menu_File.DropDownOpening, AddressOf UpdateMenuChecks
        AddHandler GetMenuEntry14().Click, AddressOf OnToggleFlagClick

        ' Abort starts hidden, which matches the enabled state in which the About item is visible.
        GetAbortMenu().Visible = False

        ' MnuWindow is sized before MenuSetup.InitializeMenus receives the form.
        ReDim Me.MnuWindow(16)
        MenuSetup.InitializeMenus(Me)
        GridForm.AddMenuHandler(Menu_Window.DropDownItems, AddressOf MenuSetup.HandleWindowMenuClick)
        GridForm.AddMenuHandler(Menu_Help.DropDownItems, AddressOf MenuSetup.HandleHelpMenuClick)

        ' Both Help captions start with the procedure's component name followed by a string-table
        ' suffix.
        stemp = ReportSettings.Procs(ProcIdNum).ComponentName
        stemp2 = stemp & StringTable.GetString(81709)
        Menu_Help_ThisProc.Text = stemp2

        stemp2 = stemp & StringTable.GetString(338507)
        Menu_Help_Videos_ThisProcVideo.Text = stemp2

        n = ReportSettings.Procs(ProcIdNum).CompIdNum

        AddHandler Menu_Help_GuideMe_Start.Click, AddressOf HelpMenu_Click
        AddHandler Menu_Help_GuideMe_Forward.Click, AddressOf HelpMenu_Click
        AddHandler Menu_Help_GuideMe_Backward.Click, AddressOf HelpMenu_Click
        AddHandler Menu_Help_LoadExample.Click, AddressOf HelpMenu_Click
        AddHandler Menu_Help_ThisProc.Click, AddressOf HelpMenu_Click
        AddHandler Menu_Help_Videos_ThisProcVideo.Click, AddressOf HelpMenu_Click
        AddHandler Menu_Help_ProcWindow.Click, AddressOf HelpMenu_Click

        ' These three items are shown only when the product is not licensed.
        Menu_Help_PurchaseInfo.Visible = Not ReportSettings.Licensing.IsLicensed
        Menu_Help_DemoVideo.Visible = Not ReportSettings.Licensing.IsLicensed
        Menu_Help_FeaturesVideo.Visible = Not ReportSettings.Licensing.IsLicensed

        ' The video entry is hidden when the procedure's video option equals HelpTopic.Home.
        Menu_Help_Videos_ThisProcVideo.Visible = ReportSettings.Procs(ProcIdNum).Option_VideoYN <> MenuSetup.HelpTopic.Home

        ' The same video option is stored in the Tag, where handlers of that item can read it
        ' back.
        GetSecondaryMenuItem().Tag = ReportSettings.Procs(ProcIdNum).Option_VideoYN

        GetClickMenuItem().Visible = ReportSettings.Licensing.LicenseStatus = Edition.StatusCode.Ok

    End Sub

    ''' <summary>
    ''' Mirrors ToolBarControl in the check mark of entry 08: any non-zero value shows as checked.
    ''' </summary>
    Private Sub UpdateCheckedState(ByVal sender As Object, ByVal e As System.EventArgs)
        GetMenuEntry08().Checked = (ReportSettings.ToolBarControl <> 0)
    End Sub

    ''' <summary>
    ''' Shared click handler that branches on the sender's Name. The sender must be a
    ''' ToolStripMenuItem or the cast throws.
    ''' </summary>
    Private Sub MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim Response As Integer
        Dim RecallForm As ExampleLoadFrm
        Dim q As Integer
        Dim s() As String
        Dim n As Integer
        Dim row As Integer

        ' The Case values are read from the live menu items on each click, so renaming an item
        ' changes which branch it takes.
        Select Case CType(sender, ToolStripMenuItem).Name
            Case GetEditMenu().Name
                ' The entries are copied back into the panel only when EditModeControl is 0. Any
                ' other value makes this item do nothing.
                If ReportSettings.EditModeControl = 0 Then
                    ButtonMetrics.CopyEntries(ControlDefs, NumFields)
                    ButtonMetrics.FillPanelControls(ControlDefs, NumFields, Me)
                End If

            Case GetViewMenu().Name
                Dim d As OpenFileDialog = New OpenFileDialog
                With d
                    .Filter = StringTable.GetString(338522) & CStr(ProcIdNum) & StringTable.GetString(338567) & CStr(ProcIdNum)
                    .Title = StringTable.GetString(338578)
                    .InitialDirectory = ReportSettings.SavedDataLoadDir
                    If .ShowDialog() = DialogResult.OK Then
                        tfilename = .FileName
                        Me.SaveNotes(tfilename)
                    End If
                End With
            Case GetCloseMenu().Name
                Me.Close()
            Case GetOptionsMenu().Name
                ' Response starts at 1 for PlaceOptionsDialog and is then replaced by the dialog
                ' result. The options form is disposed after each showing.
                Application.DoEvents()
                Response = 1

                ProgressReporter.PlaceOptionsDialog(Response, Me, AppContext.ActiveDocument.OptionsForm)
                Response = AppContext.ActiveDocument.OptionsForm.ShowDialog()
                AppContext.ActiveDocument.OptionsForm.Dispose()

            Case GetHelpMenu().Name
                Dim d As System.Windows.Forms.SaveFileDialog
                d = New System.Windows.Forms.SaveFileDialog
                With d
                    .Filter = StringTable.GetString(338522) & CStr(ProcIdNum) & StringTable.GetString(338567) & CStr(ProcIdNum)
                    .Title = StringTable.GetString(338625)
                    ' The suggested file name ends with tfile_count. If the count is 3, the name
                    ' ends in "3", and a confirmed save raises the count to 4 for next time.
                    .FileName = StringTable.GetString(338672) & CStr(ReportSettings.tfile_count)
                    .InitialDirectory = ReportSettings.SavedDataLoadDir
                    If .ShowDialog() = DialogResult.OK Then
                        tfilename = .FileName
                        ' The chosen folder becomes the start folder for the next load or save
                        ' dialog.
                        ReportSettings.SavedDataLoadDir = FileHelper.LoadDirPath(tfilename)
                        ReportSettings.tfile_count = ReportSettings.tfile_count + 1
                        ReportSettings.tfile_YN = 1
                        Response = 0

                        ' WriteChunkedRecords reports its outcome through q, and Response goes in
                        ' as 0.
                        ButtonMetrics.WriteChunkedRecords(q, Response, tfilename, NumFields, ControlDefs, ProcIdNum)
                        If q = 1 Then 'the write was successful
                            NoteWriter.AppendText(RichTextBox_Notes, StringTable.GetString(338697))

                            If ReportSettings.DocumentInfo.RecallDataControlled <> 0 Then
                                ReportSettings.DocumentInfo.RecallDataFilename = tfilename
                                ReportSettings.DocumentInfo.RecallDataID = TempID
                                ' The recorded command code is the procedure id offset by 7000.
                                ' For example, procedure 5 records 7005.
                                Response = ProcIdNum + 7000
                                CommandDispatcher.RecordCommand(Response)
                            End If

                        Else
                            NoteWriter.AppendText(RichTextBox_Notes, StringTable.GetString(338770))
                        End If

                        ' The cursor is reset after either outcome, but only when the dialog was
                        ' confirmed.
                        Cursor.Current = Cursors.Default
                    End If
                End With

            Case GetMenuEntry08().Name
                ' Abs(x - 1) maps 0 to 1 and 1 to 0, so the setting flips. The new value is then
                ' written to the ini store.
                ReportSettings.ToolBarControl = Math.Abs(ReportSettings.ToolBarControl - 1)
                DpiScaler.WriteIniText(DpiScaler.ConfigStore.WriteText, StringTable.GetString(46966), StringTable.GetString(249467), ReportSettings.ToolBarControl.ToString, True)

            Case GetLoadExampleMenu().Name
                RecallForm = New ExampleLoadFrm(ProcIdNum)

                ' On OK the records from the chosen file replace ControlDefs, and the panel is
                ' refilled from them before the note is added.
                If RecallForm.ShowDialog() = DialogResult.OK Then
                    ButtonMetrics.ProcessRecords(RecallForm.RecallFileFullName, NumFields, ProcIdNum, ControlDefs)
                    ButtonMetrics.FillPanelControls(ControlDefs, NumFields, Me)

                    NoteWriter.AppendText(RichTextBox_Notes, StringTable.GetString(338908) & RecallForm.RichTextBox_Notes_description)
                    ' The file is added to the recent list only when Option_CompSelected of the
                    ' document is 0.
                    If ReportSettings.DocumentInfo.Option_CompSelected = 0 Then
                        ButtonMetrics.AddRecent(RecallForm.RecallFileFullName, ProcIdNum)
                    End If

                End If

                ' The form is disposed whether or not the dialog was confirmed.
                RecallForm.Dispose()


            Case GetExitMenu().Name
                ConfigLoader.OptionsDlg()


            ' Any other item is one of the recent entries. Its Name is split on a separator, and
            ' the part at the index returned by GetSubStr is checked.
            Case Else
                ReDim s(0)
                n = StringSplitter.GetSubStr(CType(sender, ToolStripMenuItem).Name, StringTable.GetString(77094), s)
                ' The first six characters are compared with the same string that prefixes the
                ' recent-item captions.
                If Strings.Left(s(n), 6) = StringTable.GetString(253749) Then
                    ' IndexOf finds the sender among slots 1 to 20. That item's ToolTipText is
                    ' then passed to SaveNotes.
                    row = Array.IndexOf(Me.ProcMenuItems, sender)
                    Me.SaveNotes(Me.ProcMenuItems(row).ToolTipText)
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Shared by both the About and Abort items.
    ''' </summary>
    Private Sub OnRunClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        RunProcedure()

    End Sub

    Private Sub OnAutoSaveSettingsClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ToggleAutoSave()

    End Sub

    Private Sub OnToggleFlagClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Flips StatusBarControl between 0 and 1 and writes the new value to the ini store, which
        ' menu entry 14 then shows as checked.
        ReportSettings.StatusBarControl = Math.Abs(ReportSettings.StatusBarControl - 1)
        DpiScaler.WriteIniText(DpiScaler.ConfigStore.WriteText, StringTable.GetString(46966), StringTable.GetString(248855), ReportSettings.StatusBarControl.ToString, True)
    End Sub

    ''' <summary>
    ''' Runs as the File menu opens. Any non-zero value shows as checked.
    ''' </summary>
    Private Sub UpdateMenuChecks(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetAutoSaveSettingsMenu().Checked = (ReportSettings.gwarnEMA <> 0)
        GetMenuEntry14().Checked = (ReportSettings.StatusBarControl <> 0)
    End Sub

End Class

End Namespace
