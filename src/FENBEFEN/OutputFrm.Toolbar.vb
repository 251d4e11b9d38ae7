' Lays out the form's toolbar for the current view mode and routes toolbar clicks to the matching
' menu items, so a button and its menu entry share one code path. ApplyToolbarLayout rescales the
' button images, then moves, resizes, relabels or hides controls for the Compact, Wide or other
' view. The Set... methods each store their state in a private flag, show or hide panels, and keep
' a menu check mark and icon in step. The matching Toggle... methods read that flag and call the
' setter with the opposite value. SyncCheckBoxes flips the shared ShowGrid setting and pushes it
' to the output and editor hosts.
Imports RENLEVO1
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class OutputFrm
   Inherits Form

   ''' <summary>
   ''' Declared WithEvents so that Handles clauses in this class can attach to these controls;
   ''' OnToolbarButtonClick clicks the menu items.
   ''' </summary>
   Public WithEvents CurrentButton As DropDownButtonOrange
   Public WithEvents Menu_Help_PurchaseInfo As ToolStripMenuItem
   Public WithEvents Menu_Window_PASSHome As ToolStripMenuItem
   Public WithEvents Menu_Window_Output As ToolStripMenuItem
   Public WithEvents Menu_Window_OutputGallery As ToolStripMenuItem
   Public WithEvents Menu_Window_Spreadsheet As ToolStripMenuItem

   Private Sub ApplyToolbarLayout()

      If ReportSettings.ImageScaling.ShowToolbarImages Then
         ' Each image is passed through ApplyOpacity with opacity 1 and written back, so this
         ' should run once per layout pass.
         RecentButton.Image = DpiScaler.ApplyOpacity(RecentButton.Image, 1, True)
         FavoritesButton.Image = DpiScaler.ApplyOpacity(FavoritesButton.Image, 1, True)
         CurrentButton.Image = DpiScaler.ApplyOpacity(CurrentButton.Image, 1, True)
         CollapseButton.Image = DpiScaler.ApplyOpacity(CollapseButton.Image, 1, True)
         ApplyButton.Image = DpiScaler.ApplyOpacity(ApplyButton.Image, 1, True)
         CancelButton.Image = DpiScaler.ApplyOpacity(CancelButton.Image, 1, True)
         ClearButton.Image = DpiScaler.ApplyOpacity(ClearButton.Image, 1, True)
         SaveButton.Image = DpiScaler.ApplyOpacity(SaveButton.Image, 1, True)
         PrintButton.Image = DpiScaler.ApplyOpacity(PrintButton.Image, 1, True)
         CopyButton.Image = DpiScaler.ApplyOpacity(CopyButton.Image, 1, True)
         RefreshButton.Image = DpiScaler.ApplyOpacity(RefreshButton.Image, 1, True)
         OutputHelpButton.Image = DpiScaler.ApplyOpacity(OutputHelpButton.Image, 1, True)
         BrowseButton.Image = DpiScaler.ApplyOpacity(BrowseButton.Image, 1, True)
         NextButton.Image = DpiScaler.ApplyOpacity(NextButton.Image, 1, True)
         ResetButton.Image = DpiScaler.ApplyOpacity(ResetButton.Image, 1, True)
         BackButton.Image = DpiScaler.ApplyOpacity(BackButton.Image, 1, True)
         SettingsButton.Image = DpiScaler.ApplyOpacity(SettingsButton.Image, 1, True)
         ZoomInButton.Image = DpiScaler.ApplyOpacity(ZoomInButton.Image, 1, True)
         NextPageButton.Image = DpiScaler.ApplyOpacity(NextPageButton.Image, 1, True)
         PrevPageButton.Image = DpiScaler.ApplyOpacity(PrevPageButton.Image, 1, True)
         GetButton().Image = DpiScaler.ApplyOpacity(GetButton().Image, 1, True)
         GetFirstButton().Image = DpiScaler.ApplyOpacity(GetFirstButton().Image, 1, True)
         GetSecondButton().Image = DpiScaler.ApplyOpacity(GetSecondButton().Image, 1, True)
         ExitButton.BackgroundImage = DpiScaler.ApplyOpacity(ExitButton.BackgroundImage, 1, True)
         HelpButton.BackgroundImage = DpiScaler.ApplyOpacity(HelpButton.BackgroundImage, 1, True)
         LogoPictureBox.BackgroundImage = DpiScaler.ApplyOpacity(LogoPictureBox.BackgroundImage, 1, True)

         ' The toolbar panel is sized to the apply button plus 3 pixels, but only when toolbar
         ' images are shown.
         MainPanel.Height = ApplyButton.Height + 3
         PurchaseButton.Image = DpiScaler.ApplyOpacity(PurchaseButton.Image, 1, True)
         ShortcutButton.Image = DpiScaler.ApplyOpacity(ShortcutButton.Image, 1, True)

      End If


      ' The purchase button shows only while the licence check reports unlicensed.
      PurchaseButton.Visible = Not ReportSettings.Licensing.IsLicensed

      Dim mOffset As Integer
      If _currentView = DpiScaler.MenuState.Compact Then
         ShowGridCheckBox.Visible = False

         ' Compact view swaps one string-table fragment for another in the caption, then enlarges
         ' the button to fit the changed text.
         NextPageButton.Text = Replace(NextPageButton.Text, StringTable.GetString(326178), StringTable.GetString(327409))
         NextPageButton.Height = CopyButton.Height
         NextPageButton.Width += DpiScaler.ScaleWidthByDpi(30)
         PrevPageButton.Visible = True
         GetButton().Visible = True
      Else
         ' The offset is the gap between GetButton's right edge and PrevPageButton's right edge.
         ' For example, GetButton at Left 400 with Width 40 and PrevPageButton.Right 380 give an
         ' offset of 60, and each of the listed controls moves 60 to the right.
         mOffset = GetButton().Width + GetButton().Left - PrevPageButton.Right
         BrowseButton.Left += mOffset
         RefreshButton.Left += mOffset
         FavoritesButton.Left += mOffset
         RecentButton.Left += mOffset
         CurrentButton.Left += mOffset
         PrevPageButton.Left += mOffset
         If _currentView = DpiScaler.MenuState.Wide Then
            ApplyButton.Text = StringTable.GetString(327432)
            ' Wide view gives the apply button a longer caption and 14 scaled pixels more width.
            ' Every control to its right moves by the same amount so none overlaps.
            ApplyButton.Width += DpiScaler.ScaleWidthByDpi(14)
            CancelButton.Left += DpiScaler.ScaleWidthByDpi(14)
            ClearButton.Left += DpiScaler.ScaleWidthByDpi(14)
            CopyButton.Left += DpiScaler.ScaleWidthByDpi(14)
            RulerPanel.Left += DpiScaler.ScaleWidthByDpi(14)
            NextPageButton.Left += DpiScaler.ScaleWidthByDpi(14)
            ShowGridCheckBox.Left += DpiScaler.ScaleWidthByDpi(14)
            PrevPageButton.Visible = False
            ' GetButton takes the slot of the hidden previous-page button, so no gap is left.
            GetButton().Location = PrevPageButton.Location
         Else
            GetButton().Visible = False
         End If
         ' In the non-compact views the check box shows the stored grid setting.
         ShowGridCheckBox.Checked = ReportSettings.ShowGrid
      End If

      ' Runs after all the moves and resizes, so the panel's fonts are scaled against the final
      ' layout.
      DpiScaler.ResizeFontPanel(MainPanel)

   End Sub

   Private Sub OnToolbarButtonClick(ByVal pSender As Object, ByVal pEventArgs As EventArgs) Handles ApplyButton.Click, CancelButton.Click, ClearButton.Click, SaveButton.Click, PrintButton.Click, CopyButton.Click, RefreshButton.Click, OutputHelpButton.Click, PurchaseButton.Click, ShortcutButton.Click, BrowseButton.Click, NextButton.Click, ResetButton.Click, PreviewButton.Click, OkButton.Click, BackButton.Click, SettingsButton.Click, ZoomInButton.Click, NextPageButton.Click, PrevPageButton.Click, Button.Click, FirstButton.Click, SecondButton.Click

      ' Throws an InvalidCastException if the sender is not a Button. Dispatch is by control name,
      ' and the first case whose name matches wins.
      Dim mClickedOn As String = CType(pSender, Button).Name

      Select Case mClickedOn

         Case ApplyButton.Name
            ' Matches the caption change in ApplyToolbarLayout: in Wide view the button performs
            ' Save As, otherwise Save.
            If _currentView <> DpiScaler.MenuState.Wide Then
               SaveItem.PerformClick()
            Else
               Menu_File_SaveAs.PerformClick()
            End If

         Case CancelButton.Name
            Menu_File_Print.PerformClick()

         Case ClearButton.Name
            ' Focus moves to the text control first, so the copy acts on that control.
            textControl1.Focus()
            Menu_Edit_Copy.PerformClick()

         Case SaveButton.Name
            Menu_View_PrevPage.PerformClick()

         Case PrintButton.Name
            Menu_View_NextPage.PerformClick()

         Case CopyButton.Name
            Menu_Edit_Find.PerformClick()

         Case RefreshButton.Name
            Menu_Window_PASSHome.PerformClick()

         Case OutputHelpButton.Name
            Menu_Help_OutputHelp.PerformClick()

         Case PurchaseButton.Name
            Menu_Help_PurchaseInfo.PerformClick()

         Case ShortcutButton.Name
            ShortcutMenuItem.PerformClick()

         Case BrowseButton.Name
            Menu_Window_Spreadsheet.PerformClick()

         ' Menu_View_NavPane is the item whose check mark SetTreeViewExpanded keeps, so these two
         ' buttons switch the tree view.
         Case NextButton.Name, ResetButton.Name
            Menu_View_NavPane.PerformClick()

         Case PreviewButton.Name
            GetExpandTreeviewMenuItem().PerformClick()

         Case OkButton.Name
            GetCollapseTreeviewMenuItem().PerformClick()

         Case BackButton.Name
            Menu_View_FittoWidth.PerformClick()

         Case SettingsButton.Name
            Menu_View_Maintain.PerformClick()

         Case ZoomInButton.Name
            GetFitToWidthHeightMenuItem().PerformClick()

         Case NextPageButton.Name
            GetOutputToGalleryMenuItem().PerformClick()

         Case PrevPageButton.Name
            Menu_Window_Output.PerformClick()

         ' These cases call the accessor each time, so they compare against the button's current
         ' name.
         Case GetButton().Name
            Menu_Window_OutputGallery.PerformClick()

         Case GetFirstButton().Name
            Menu_View_PageLayout.PerformClick()

         Case GetSecondButton().Name
            Menu_View_Normal.PerformClick()

      End Select
   End Sub

   ''' <summary>
   ''' Goes through the toolbar menu item, which keeps the menu and the panel state on one path.
   ''' </summary>
   Private Sub OnExpandButtonClick(ByVal pSender As Object, ByVal pEventArgs As EventArgs)
      Menu_View_ToolBar.PerformClick()
   End Sub

   Private Sub OnAutoAddToGalleryClick(ByVal pSender As Object, ByVal pEventArgs As EventArgs)
      GetAutoAddToGalleryMenuItem().PerformClick()
   End Sub

   Private Sub SyncCheckBoxes()

      ' The IsSyncing flag blocks re-entry while the new value is pushed out. If setting Checked
      ' below calls back into this method, the nested call does nothing instead of flipping
      ' ShowGrid a second time.
      If Not ReportSettings.IsSyncing Then
         ReportSettings.IsSyncing = True
         ' The setting is flipped once and then copied to the check box and menu item of both
         ' hosts, so all four always show the same value.
         ReportSettings.ShowGrid = Not ReportSettings.ShowGrid
         ReportSettings.OutputHost.ShowGridCheckBox.Checked = ReportSettings.ShowGrid
         ReportSettings.OutputHost.GetAutoAddToGalleryMenuItem().Checked = ReportSettings.ShowGrid
         ReportSettings.EditorHost.ShowGridCheckBox.Checked = ReportSettings.ShowGrid
         ReportSettings.EditorHost.GetAutoAddToGalleryMenuItem().Checked = ReportSettings.ShowGrid
         ReportSettings.IsSyncing = False
      End If

   End Sub

   Private Sub TogglePanel()

      ' _isPageChanging holds the panel's expanded state as stored by SetPanelExpanded, so this
      ' call always inverts it.
      If _isPageChanging Then
         SetPanelExpanded(False)
      Else
         SetPanelExpanded(True)
      End If

   End Sub

   Private Sub SetPanelExpanded(ByVal pExpanded As Boolean)

      _isPageChanging = pExpanded
      MainPanel.Visible = pExpanded
      ' The menu check mark follows the panel, so the menu and toolbar toggles agree.
      Menu_View_ToolBar.Checked = pExpanded

      If pExpanded Then
         DpiScaler.ResizeFontPanel(MainPanel)

         ' The icon shows the action the next click will take: collapse when expanded, expand when
         ' collapsed.
         CollapseButton.Image = DpiScaler.ApplyOpacity(Icons.Panel_Collapse_Dark, 1, True)

      Else
         CollapseButton.Image = DpiScaler.ApplyOpacity(Icons.Panel_Expand_Dark, 1, True)

      End If


      'now change tooltip
      ToolTipHelper.SetToolTip(HintToolTip, CollapseButton, If(pExpanded, StringTable.GetString(327484), StringTable.GetString(327449)))

   End Sub

   Private Sub ToggleTreeView()

      ' _isZoomChanging holds the tree view's visible state as stored by SetTreeViewExpanded.
      If _isZoomChanging Then
         SetTreeViewExpanded(False)
      Else
         SetTreeViewExpanded(True)
      End If

   End Sub

   Private Sub SetTreeViewExpanded(ByVal pDisplay As Boolean)

      _isZoomChanging = pDisplay
      ContentSplitter.Panel1Collapsed = Not pDisplay
      ' The splitter distance is reset to 300 scaled pixels on every call, in both states.
      ContentSplitter.SplitterDistance = DpiScaler.ScaleWidthByDpi(300)
      ' The reset button and the logo show only while the tree pane is hidden. The expand/collapse
      ' menu items and their separator show only while it is visible.
      ResetButton.Visible = Not pDisplay
      LogoPictureBox.Visible = Not pDisplay
      Menu_View_NavPane.Checked = pDisplay
      GetExpandTreeviewMenuItem().Visible = pDisplay
      GetCollapseTreeviewMenuItem().Visible = pDisplay
      GetWindowSeparatorFour().Visible = pDisplay


      If pDisplay Then
         ' The side panel narrows to 10 scaled pixels while the tree is shown and widens to 31
         ' while it is hidden. The tree is reinitialised each time it is shown.
         CommentPanel.Width = DpiScaler.ScaleWidthByDpi(10)
         TreeView_Init()

      Else
         CommentPanel.Width = DpiScaler.ScaleWidthByDpi(31)

      End If

      ' Re-fits the page zoom after the content area's width has changed.
      ApplyPageFitZoom()

   End Sub

   Private Sub ToggleOptions()

      ' _isScrolling holds the status-area visibility as stored by SetOptionsVisible.
      If _isScrolling Then
         SetOptionsVisible(False)
      Else
         SetOptionsVisible(True)
      End If

   End Sub

   Private Sub SetOptionsVisible(ByVal pOn As Boolean)

      SearchPanel.Visible = pOn
      NavigationPanel.Visible = pOn
      FooterPanel2.Visible = pOn
      _isScrolling = pOn
      ' The search, navigation and footer panels show and hide together under the status-bar menu
      ' item.
      Menu_View_StatusBar.Checked = pOn

   End Sub

   Private Sub ToggleDetails()

      ' Calls SetTreeVisible with the opposite of the current _isRefreshing value.
      If _isRefreshing Then
         SetTreeVisible(False)
      Else
         SetTreeVisible(True)
      End If

   End Sub

End Class
End Namespace
