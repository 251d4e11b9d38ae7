' Implements the output window's File, View, Zoom and Edit menus around the text control
' textControl1. Click handlers dispatch on the sender's Name to methods that open, clear, save,
' export and print through _fileHandler, which holds the document file name and dirty flag. After
' each of these steps they refresh the save state, the window title and
' Reporting.DocumentMaintenance.RefreshAll. _currentView picks one of two paths: in the Wide state
' saving goes through Save As, no save prompt appears, and different command numbers are recorded.
' UpdateWindowTitle sets _statusText, which PromptForSave later puts into its message.
Namespace FENBEFEN
Partial Public NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form

#Region "Private Variables"

#End Region

#Region " Initialization "


#End Region

#Region " File Menu "

    ''' <summary>
    ''' Handles every File menu item. It casts sender to ToolStripMenuItem, so it must only receive
    ''' such items. Select Case takes the first Case whose Name matches, so each handled item needs
    ''' a distinct Name.
    ''' </summary>
    Private Sub OnFileMenuClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Menu_File_Clear.Click, Menu_File_Open.Click, Menu_File_NewWindow.Click, OpenInNewWindowMenuItem.Click, Menu_File_OutputToGallery.Click, Menu_File_AutoAddToGallery.Click, SaveItem.Click, Menu_File_SaveAs.Click, Menu_File_Export.Click, Menu_File_Print.Click, Menu_File_PrintPreview.Click, Menu_File_PageSetup.Click, Menu_File_CreatePageBreaks.Click, Menu_File_OutputOptions.Click, Menu_File_CloseWindow.Click, ExitMenuItem.Click

        ' Pending window messages are processed before any command runs.
        System.Windows.Forms.Application.DoEvents()
        Dim itemName As String = CType(sender, ToolStripMenuItem).Name
        Select Case itemName

            'File Menu
            Case GetClearMenuItem().Name
                ' Passing False lets Clear ask about unsaved changes outside the Wide view.
                Clear(False)
            Case Menu_File_Open.Name
                ' An empty document name is handed to the handler as it stands. The save prompt is
                ' shown first unless the view is Wide.
                Dim opened As Boolean = FileOpen("", False)
                UpdateSaveState()
                ' LastOpenedFile is copied from the handler whatever FileOpen returned, so a
                ' failed or cancelled open still records the handler's current name.
                Reporting.ReportSettings.DocumentInfo.LastOpenedFile = _fileHandler.DocumentFileName
                Reporting.CommandDispatcher.RecordCommand(5014)
            Case GetNewWindowMenuItem().Name
                ' Passing False here and True for the next item is the only difference between the
                ' two new-window commands. Only this one also refreshes all documents.
                Dim newForm As Integer = Reporting.ReportPrinter.AddOutputForm(False)
                Reporting.DocumentMaintenance.RefreshAll()
            Case OpenInNewWindowMenuItem.Name
                Dim newForm As Integer = Reporting.ReportPrinter.AddOutputForm(True)
            Case GetOutputToGalleryMenuItem().Name
                SaveOutput(_currentView)
                Reporting.CommandDispatcher.RecordCommand(5013)
            Case GetAutoAddToGalleryMenuItem().Name
                ' The checkbox sync is skipped until the form has finished initializing.
                If _isInitialized Then
                    SyncCheckBoxes()
                End If
            Case SaveItem.Name
                FileSave()
                UpdateSaveState()
            Case Menu_File_SaveAs.Name
                FileSaveAs()
                UpdateSaveState()
            Case Menu_File_Export.Name
                FileExport()
            Case Menu_File_Print.Name
                Print()
            Case Menu_File_PrintPreview.Name
                PrintPreview()
            Case GetPageSetupMenuItem().Name
                ' The section format dialog is opened for section 0, and its result is not used.
                Dim dgrRes As System.Windows.Forms.DialogResult = textControl1.SectionFormatDialog(0)
            Case GetCreatePageBreaksMenuItem().Name
                ' Toggles RenameOutput between 0 and 1: Abs(0 - 1) = 1 and Abs(1 - 1) = 0. Any
                ' other starting value, such as 3, becomes Abs(3 - 1) = 2 and does not toggle. The
                ' new value is then written to the current user's configuration store as text.
                Reporting.ReportSettings.RenameOutput = Math.Abs(Reporting.ReportSettings.RenameOutput - 1)
                Reporting.DpiScaler.SetRegistryValue(Reporting.DpiScaler.ConfigStore.CurrentUser, _
                                                Reporting.StringTable.GetString(46966),
                                                                Reporting.StringTable.GetString(248855), Reporting.ReportSettings.RenameOutput.ToString, True)
            Case Menu_File_OutputOptions.Name
                ' The options dialog is centered on this window and opened on tab index 2.
                ' ShowingOptions stays True only while the modal dialog is up.
                Reporting.ProgressReporter.PositionDialog(Reporting.ProgressReporter.DialogKind.CenterOwner, Me, Reporting.AppContext.ActiveDocument.OptionsForm)
                Reporting.AppContext.ActiveDocument.OptionsForm.OptionsTabControl.SelectedIndex = 2
                Reporting.ReportSettings.ShowingOptions = True
                Dim dgrRes As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.OptionsForm.ShowDialog()
                ' The options form is disposed right after its modal session, before
                ' ShowingOptions is reset.
                Reporting.AppContext.ActiveDocument.OptionsForm.Dispose()
                Reporting.ReportSettings.ShowingOptions = False

            Case GetCloseWindowMenuItem().Name
                Close()

            Case ExitMenuItem.Name
                Reporting.ConfigLoader.ExitApplication()

        End Select
    End Sub

    ''' <summary>
    ''' Saves the report and updates the window title.
    ''' </summary>
    Public Sub FileSave()

        ' Any exception from the handler or from the later refresh is shown as a message box
        ' instead of propagating to the menu handler.
        Try
            Dim dgrRes As System.Windows.Forms.DialogResult
            ' Outside the Wide view this is a plain save that records LastSavedFile. In the Wide
            ' view it always goes through Save As and records LastSavedAsFile and a different
            ' command number.
            If _currentView <> Reporting.DpiScaler.MenuState.Wide Then
                dgrRes = _fileHandler.FileSave(False)
                UpdateSaveState()
                Reporting.ReportSettings.DocumentInfo.LastSavedFile = _fileHandler.DocumentFileName
                Reporting.CommandDispatcher.RecordCommand(5015)
            Else
                dgrRes = _fileHandler.FileSaveAs()
                Reporting.ReportSettings.DocumentInfo.LastSavedAsFile = _fileHandler.DocumentFileName
                Reporting.CommandDispatcher.RecordCommand(5010)
            End If
            ' The title is updated on both paths, because a save can change the document file
            ' name.
            UpdateWindowTitle()

            Reporting.DocumentMaintenance.RefreshAll()
        Catch ex As Exception
            Dim dgrResult As System.Windows.Forms.DialogResult = MessageBox.Show(ex.Message, Reporting.StringTable.GetString(327035))
        End Try

    End Sub

    ''' <summary>
    ''' Handles creating a save as dialog box
    ''' </summary>
    Public Sub FileSaveAs()

        ' Save As always runs through the handler first. The view then only decides which
        ' last-file field and command number are recorded. The Wide view returns early, so
        ' LastSavedFile is left untouched.
        Try
            Dim dgrRes As System.Windows.Forms.DialogResult = _fileHandler.FileSaveAs()
            UpdateWindowTitle()
            Reporting.DocumentMaintenance.RefreshAll()
            If _currentView = Reporting.DpiScaler.MenuState.Wide Then
                Reporting.ReportSettings.DocumentInfo.LastSavedAsFile = _fileHandler.DocumentFileName
                Reporting.CommandDispatcher.RecordCommand(5010)
                Exit Sub
            End If
            Reporting.ReportSettings.DocumentInfo.LastSavedFile = _fileHandler.DocumentFileName
            Reporting.CommandDispatcher.RecordCommand(5015)
        Catch ex As Exception
            Dim dgrResult As System.Windows.Forms.DialogResult = MessageBox.Show(ex.Message, Reporting.StringTable.GetString(327035))
        End Try

    End Sub


    Public Sub FileExport()

        Try
            ' Export failures are shown to the user in the same way as save failures.
            _fileHandler.Export()
        Catch ex As Exception
            Dim dgrResult As System.Windows.Forms.DialogResult = MessageBox.Show(ex.Message, Reporting.StringTable.GetString(327035))
        End Try

    End Sub

    ''' <summary>
    ''' Clears the document.
    ''' </summary>
    Public Sub Clear(ByVal inBackground As Boolean)

        ' dlgRes starts at the default DialogResult value. In the Wide view with inBackground
        ' False no prompt is shown, the value is not Cancel, and the clear goes ahead.
        Dim dlgRes As System.Windows.Forms.DialogResult
        If inBackground Then
            dlgRes = System.Windows.Forms.DialogResult.OK
        Else
            If _currentView <> Reporting.DpiScaler.MenuState.Wide Then
                dlgRes = PromptForSave()
            End If
        End If

        ' Only Cancel stops the clear. A Yes whose save succeeded, a No, or an unprompted clear
        ' all continue.
        If dlgRes = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        ' Undo is switched off around ResetContents so the reset is not recorded for undo, then
        ' switched back on.
        textControl1.AllowUndo = False
        ' The file name is emptied before the reset, so the title built below shows the no-file
        ' text.
        _fileHandler.DocumentFileName = ""
        textControl1.ResetContents()
        textControl1.AllowUndo = True

        ' The navigation tree is rebuilt only when it already has nodes.
        If NavigationTree.Nodes.Count > 0 Then
            TreeView_Init()
        End If
        ' The dirty flag is cleared after the reset so the emptied document is not reported as
        ' changed.
        _fileHandler.DocumentDirty = False

        UpdateSaveState()
        UpdateWindowTitle()
        Reporting.DocumentMaintenance.RefreshAll()
        If _currentView = Reporting.DpiScaler.MenuState.Wide Then
            Reporting.CommandDispatcher.RecordCommand(5011)
        Else
            Reporting.CommandDispatcher.RecordCommand(5016)
        End If
    End Sub


    '''<summary>
    ''' Handles opening a file of the selected type.
    ''' </summary>
    Public Function FileOpen(ByVal Document As String, ByVal inBackground As Boolean) As Boolean

        ' dlgRes starts at None, so a foreground open in the Wide view skips the prompt and still
        ' proceeds.
        Dim dlgRes As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.None
        ' The function returns False unless the handler's open succeeds.
        FileOpen = False

        If Not inBackground Then
            If _currentView <> Reporting.DpiScaler.MenuState.Wide Then
                dlgRes = PromptForSave()
            End If
        Else
            dlgRes = System.Windows.Forms.DialogResult.OK
        End If

        If dlgRes = System.Windows.Forms.DialogResult.Cancel Then Exit Function

        ' The requested name is stored on the handler before the open, so the handler's FileOpen
        ' works from it.
        _fileHandler.DocumentFileName = Document
        FileOpen = _fileHandler.FileOpen(inBackground)
        If FileOpen Then
            ' On success the title and global refresh run only outside the Wide view, but the save
            ' state and the tree are always updated.
            If _currentView <> Reporting.DpiScaler.MenuState.Wide Then
                UpdateWindowTitle()
                Reporting.DocumentMaintenance.RefreshAll()
            End If
            UpdateSaveState()
            TreeView_Init()
        End If
    End Function

    Public Sub Print()
        ' Prints and previews under the same job name taken from the string table. Print records a
        ' command number that depends on the view; preview records none.
        textControl1.Print(Reporting.StringTable.GetString(327058))
        If _currentView = Reporting.DpiScaler.MenuState.Wide Then
            Reporting.CommandDispatcher.RecordCommand(5012)
        Else
            Reporting.CommandDispatcher.RecordCommand(5050)
        End If
    End Sub

    Public Sub PrintPreview()
        textControl1.PrintPreview(Reporting.StringTable.GetString(327058))
    End Sub

#End Region

#Region " File Dialogs "

    ''' <summary>
    ''' Prompts the user to Save, Don't Save, or Cancel on an unsaved document.
    ''' </summary>
    Public Function PromptForSave() As System.Windows.Forms.DialogResult

        ' Returns the default DialogResult value when the document is not dirty, so callers carry
        ' on without asking.
        If _fileHandler.DocumentDirty Then

            ' The message embeds _statusText, so it reflects the last UpdateWindowTitle call.
            PromptForSave = MessageBox.Show(Reporting.StringTable.GetString(327099) + _statusText + Reporting.StringTable.GetString(233983), _
                              Reporting.StringTable.GetString(327132), MessageBoxButtons.YesNoCancel)

            Select Case PromptForSave
                Case System.Windows.Forms.DialogResult.Yes
                    ' On Yes the result becomes whatever FileSave returns. A cancelled save
                    ' therefore reaches the caller as that result, and only Cancel stops Clear or
                    ' FileOpen.
                    PromptForSave = _fileHandler.FileSave(False)
                Case System.Windows.Forms.DialogResult.No
                    ' On No the dirty flag is dropped, so the document is not reported as changed
                    ' again.
                    _fileHandler.DocumentDirty = False
            End Select
        End If
    End Function

    ''' <summary>
    ''' Rebuilds _statusText and the window caption from _currentView. For a view state not listed
    ''' below, both keep their previous values.
    ''' </summary>
    Public Sub UpdateWindowTitle()
        'Update Window Title
        Select Case _currentView
            Case Reporting.DpiScaler.MenuState.Wide
                ' In the Wide view the caption is just the trimmed status text with the edition
                ' name, and the file name is not shown.
                _statusText = Trim(Reporting.StringTable.GetString(327157) + Reporting.ReportSettings.Licensing.EditionName)
                Me.Text = _statusText
            Case Reporting.DpiScaler.MenuState.Standard
                _statusText = Reporting.StringTable.GetString(327182)
                If _fileHandler.DocumentFileName <> "" Then
                    ' With a file, the caption is status text, prefix, display name and suffix.
                    ' The display name comes from the file name and _outputIndex.
                    Me.Text = _statusText + Reporting.StringTable.GetString(327211) & Reporting.FileHelper.GetDisplayName(_fileHandler.DocumentFileName, _outputIndex) & Reporting.StringTable.GetString(327220)
                Else
                    Me.Text = _statusText + Reporting.StringTable.GetString(327223)
                End If
            Case Reporting.DpiScaler.MenuState.Compact
                ' The Compact view's status text ends with _pageNumber, so the caption must be
                ' rebuilt whenever that number changes.
                _statusText = Reporting.StringTable.GetString(327250) & _pageNumber
                If _fileHandler.DocumentFileName <> "" Then
                    Me.Text = _statusText + Reporting.StringTable.GetString(327211) & Reporting.FileHelper.GetDisplayName(_fileHandler.DocumentFileName, _outputIndex) & Reporting.StringTable.GetString(327220)
                Else
                    Me.Text = _statusText + Reporting.StringTable.GetString(327223)
                End If
        End Select
    End Sub

#End Region

#Region " Zoom "

    ''' <summary>
    ''' Menu checks are derived from the state of other controls: the view mode compared against two
    ''' fixed ViewMode values, and each fit mode checked when its matching button is disabled.
    ''' </summary>
    Private Sub UpdateViewMenuChecks(ByVal sender As Object, ByVal e As System.EventArgs)

        'Set Menu Options
        Menu_View_Normal.Checked = (textControl1.ViewMode = CType(512, TXTextControl.ViewMode))
        Menu_View_PageLayout.Checked = (textControl1.ViewMode = CType(256, TXTextControl.ViewMode))

        'Set Page Fit Checks
        Menu_View_Maintain.Checked = Not (SettingsButton.Enabled)
        Menu_View_FittoWidth.Checked = Not (BackButton.Enabled)
        GetFitToWidthHeightMenuItem().Checked = Not (ZoomInButton.Enabled)

    End Sub
    ''' <summary>
    ''' Handles every View menu item by dispatching on the sender's Name, which must belong to a
    ''' ToolStripMenuItem.
    ''' </summary>
    Private Sub NavigateMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Menu_View_ToolBar.Click, Menu_View_StatusBar.Click, Menu_View_NavPane.Click, Menu_View_HorizontalRuler.Click, Menu_View_Normal.Click, Menu_View_PageLayout.Click, Menu_View_Maintain.Click, Menu_View_FittoWidth.Click, Menu_View_FittoWidthHeight.Click, Menu_View_PrevPage.Click, Menu_View_NextPage.Click, Menu_View_ExpandTreeview.Click, Menu_View_CollapseTreeview.Click


        Select Case CType(sender, System.Windows.Forms.ToolStripMenuItem).Name
            Case Menu_View_ToolBar.Name
                TogglePanel()
            Case Menu_View_StatusBar.Name
                ToggleOptions()
            Case Menu_View_NavPane.Name
                ToggleTreeView()
            Case Menu_View_HorizontalRuler.Name
                ToggleDetails()
                textControl1.Focus()
            Case Menu_View_Normal.Name
                ' ApplyViewMode is given 1 for Normal and 0 for Page Layout.
                ApplyViewMode(1)
            Case Menu_View_PageLayout.Name
                ApplyViewMode(0)
            Case Menu_View_Maintain.Name
                ' True is passed here, unlike in ZoomItemClick, which passes False.
                SetPageFitState(_PageFit.Normal, True)
            Case Menu_View_FittoWidth.Name
                SetPageFitState(_PageFit.FitToWidth, True)
            Case GetFitToWidthHeightMenuItem().Name
                SetPageFitState(_PageFit.FitToWindow, True)

            Case Menu_View_PrevPage.Name
                textControl1.Focus()
                ' The caret moves to the start of the previous page. On page 1 it stays on page 1,
                ' so the command never goes below the first page.
                Dim intNextPage As Integer = textControl1.InputPosition.Page
                If intNextPage > 1 Then
                    intNextPage = intNextPage - 1
                End If
                textControl1.InputPosition = New TXTextControl.InputPosition(intNextPage, 1, 0)
                ' Pending messages are processed after the caret moves and before its location is
                ' read for scrolling.
                System.Windows.Forms.Application.DoEvents()
                ' The scroll target uses a fixed X and the caret's Y less a fixed offset, so the
                ' new page's top lands inside the view.
                textControl1.ScrollLocation = New System.Drawing.Point(-700, textControl1.InputPosition.Location.Y - 1200)

                System.Windows.Forms.Application.DoEvents()

            Case Menu_View_NextPage.Name
                textControl1.Focus()
                Dim intPrevPage As Integer = textControl1.InputPosition.Page
                ' The page stops at textControl1.Pages. On the last page the caret returns to the
                ' start of that same page.
                If intPrevPage < textControl1.Pages Then
                    intPrevPage = intPrevPage + 1
                End If
                textControl1.InputPosition = New TXTextControl.InputPosition(intPrevPage, 1, 0)
                System.Windows.Forms.Application.DoEvents()

                textControl1.ScrollLocation = New System.Drawing.Point(-700, textControl1.InputPosition.Location.Y - 1200)

                System.Windows.Forms.Application.DoEvents()

            Case GetExpandTreeviewMenuItem().Name
                NavigationTree.ExpandAll()

            Case GetCollapseTreeviewMenuItem().Name
                NavigationTree.CollapseAll()

        End Select

    End Sub

    ''' <summary>
    ''' Only one zoom item can be checked at a time, and none is checked when the zoom factor is a
    ''' value not in this list, such as 90.
    ''' </summary>
    Private Sub UpdateZoomMenuChecks(ByVal sender As Object, ByVal e As System.EventArgs)

        'Set Zoom Menu Options
        Menu_View_Zoom_25.Checked = (textControl1.ZoomFactor = 25)
        Zoom50MenuItem.Checked = (textControl1.ZoomFactor = 50)
        Zoom75MenuItem.Checked = (textControl1.ZoomFactor = 75)
        Zoom100MenuItem.Checked = (textControl1.ZoomFactor = 100)
        Zoom125MenuItem.Checked = (textControl1.ZoomFactor = 125)
        Zoom150MenuItem.Checked = (textControl1.ZoomFactor = 150)
        Zoom200MenuItem.Checked = (textControl1.ZoomFactor = 200)

    End Sub

    Private Sub ZoomItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Menu_View_Zoom_25.Click, Zoom50MenuItem.Click, Zoom75MenuItem.Click, Zoom100MenuItem.Click, Zoom125MenuItem.Click, Zoom150MenuItem.Click, Zoom200MenuItem.Click

        ' The zoom value comes from the clicked item's caption text, trimmed with a string from
        ' the table.
        Dim s As String = CType(sender, System.Windows.Forms.ToolStripMenuItem).Text
        Dim p As String = (Reporting.StringTable.GetString(29085))
        Reporting.ValueFormatter.TrimText(s, p)
        ' A zoom chosen here drops any fit mode, and the slider and the zoom box follow it.
        SetPageFitState(_PageFit.Normal, False)
        ' CType throws InvalidCastException unless s holds a whole number here, so zoom item
        ' captions must convert to integers.
        UpdateZoomControls(CType(s, Integer))
    End Sub

#End Region

#Region "Edit Menu"

    ''' <summary>
    ''' Edit menu state is taken from textControl1 at the moment it runs, so it must run again
    ''' before the menu is shown to stay current.
    ''' </summary>
    Private Sub UpdateEditMenuState(ByVal sender As Object, ByVal e As System.EventArgs)
        'Enable / Disable Undo / Cut /Copy / Paste
        UndoItem.Enabled = textControl1.CanUndo
        RedoItem.Enabled = textControl1.CanRedo
        CutItem.Enabled = textControl1.CanCopy
        Menu_Edit_Copy.Enabled = textControl1.CanCopy
        Menu_Edit_Paste.Enabled = textControl1.CanPaste
        'Load UNDO / REDO Names into Menu
        UndoItem.Text = (Reporting.StringTable.GetString(327265)) + textControl1.UndoActionName
        RedoItem.Text = (Reporting.StringTable.GetString(327278)) + textControl1.RedoActionName

        ' The image-related item and its separator are shown or hidden together, depending on
        ' whether Images.GetItem returns an object.
        If textControl1.Images.GetItem() IsNot Nothing Then

            GetMenuItem57().Visible = True
            GetSeparator73().Visible = True

        Else

            GetMenuItem57().Visible = False
            GetSeparator73().Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Applies the same rules as UpdateEditMenuState to the context menu items. Its CancelEventArgs
    ''' parameter is not used.
    ''' </summary>
    Private Sub UpdateContextMenuState(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        'Enable / Disable Undo / Cut /Copy / Paste
        GetMenuItem69().Enabled = textControl1.CanUndo
        GetMenuItem72().Enabled = textControl1.CanRedo
        CutMenuItem.Enabled = textControl1.CanCopy
        CopyMenuItem.Enabled = textControl1.CanCopy
        PasteMenuItem.Enabled = textControl1.CanPaste
        'Load UNDO / REDO Names into Menu
        GetMenuItem69().Text = (Reporting.StringTable.GetString(327265)) + textControl1.UndoActionName
        GetMenuItem72().Text = (Reporting.StringTable.GetString(327278)) + textControl1.RedoActionName

        If textControl1.Images.GetItem() IsNot Nothing Then

            GetSecondMenuItem().Visible = True
            GetSeparator8().Visible = True

        Else

            GetSecondMenuItem().Visible = False
            GetSeparator8().Visible = False
        End If

    End Sub

#End Region

End Class
End Namespace
