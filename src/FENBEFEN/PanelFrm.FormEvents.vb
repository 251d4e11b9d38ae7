' Manages the lifecycle of a procedure panel form. On load it builds the menus and title and
' restores the stored visibility, collapsed state and splitter positions. On show it builds and
' arranges the panel controls and focuses the active tab, and on each activation it reloads
' values. On closing it saves the same settings under the keys read at load. UseDpiScaling stays
' False during load so the resize and splitter handlers do nothing until layout is finished. _intJ
' holds the cap on the main splitter distance and _intI its current value, both shared across the
' handlers.
Imports Reporting

Namespace FENBEFEN
Partial Public Class PanelFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents separatorToolStripMenuItem36b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisTTestMultivariate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_155_Hotell1_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_154_Hotell2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem137 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuMethodComparison As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBlandAltman82 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem20 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Doe2ldItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisTwoWayTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCrossTabs1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_166_FreqTables_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem93 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCochQ1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuLogLin1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuManHan1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem79b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisFindProc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem26b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuClustHeapMap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsDendrograms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHCluster2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClustHeapMap2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsHeatMaps As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClustHeapMap3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem96b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menu3DSurfacePlot3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_075_ContourPlot3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem4b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents RecentList As System.Windows.Forms.ContextMenuStrip
    Public WithEvents FavoritesList As System.Windows.Forms.ContextMenuStrip
    Public WithEvents CurrentsList As System.Windows.Forms.ContextMenuStrip

   Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Me.SuspendLayout()
      ' Keeps OnResizeLayout and OnSplitterMoved inert while the layout below is applied; it is
      ' switched back on only after the form size is set.
      UseDpiScaling = False
      AdvancedMode = False

      ActiveTabIndex = 0

      InitializeMenus()

      _guideSession.BackColor = Color.White
      _guideSession.ToolBarBackColor = Color.Yellow

      ' The title joins the procedure's short name, a separator string and the version text, then
      ' trims it; the next line substitutes one string table entry for another in that title.
      Text = Trim(ReportSettings.Procs(ProcIdNum).ShortName + StringTable.GetString(50054) + ReportSettings.Licensing.VersionText)
      Text = Replace(Text, StringTable.GetString(336772), StringTable.GetString(336781))

      ' Opening records the negated procedure id, while the last close records ProcIdNum + 6000,
      ' so for id 150 the two codes are -150 and 6150.
      Call CommandDispatcher.RecordCommand(-ProcIdNum)

      ' Selects the first tab by passing a synthetic left click through the same handler a real
      ' click uses.
      TabButton_MouseDown(TabButton1(1), New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))

      ' Because UseDpiScaling was just set False, this branch always runs during load: _intJ
      ' becomes the scaled cap (654 at 100% scaling), and _intI starts at that cap.
      If Not UseDpiScaling Then
         _intJ = DpiScaler.ScaleX(654)
         _intI = _intJ
         MainSplitter.SplitterDistance = _intJ
      End If

      ' Restores visibility, defaulting to True when nothing is stored; the same key is written
      ' from _flagF when the form closes.
      Me.SetVisible(CBool(DpiScaler.GetIniValue(DpiScaler.ConfigStore.XmlFile, Me.Name, StringTable.GetString(325994), True, 500)))

      UpdateOptionVisibility()
      CType(SplitContainerA, SplitContainer).Panel1MinSize = DpiScaler.ScaleY(92)
      CType(SplitContainerA, SplitContainer).Panel2MinSize = DpiScaler.ScaleY(310)

      ' Falls back to the scaled MaxTabHeight when no distance is stored; the minimum pane sizes
      ' are set first, and the value is saved again at closing.
      CType(SplitContainerA, SplitContainer).SplitterDistance = CInt(MathHelper.ParseNumber(DpiScaler.GetIniValue(DpiScaler.ConfigStore.XmlFile, Me.Name, StringTable.GetString(336788), DpiScaler.ScaleY(MaxTabHeight), 500)))

      Me.SetCollapsed(CBool(DpiScaler.GetIniValue(DpiScaler.ConfigStore.XmlFile, Me.Name, StringTable.GetString(336821), True, 500)))

      DpiScaler.SetFormSizeForScreenSize(Me, 1130, 886, 830, 530, "")

      UseDpiScaling = True

      DocumentMaintenance.GlobalInit()

      Me.ResumeLayout()
      ' AdvancedMode is turned on only after layout resumes.
      AdvancedMode = True
      ' Procedures 201–203 load their values immediately and reset the cursor; all other
      ' procedures get their values from the Activated handler.
      Select Case ProcIdNum
         Case 201, 202, 203
            LoadValues()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
      End Select
   End Sub

   Private Sub OnActivatedFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
      ' Runs on Shown, after Load, so the control definitions are built into the panel only once
      ' the form's layout and size are settled.
      ButtonMetrics.FillPanelControls(ControlDefs, NumFields, Me)

      ArrangeControls()

      CType(_activeTabButton, Control).Focus()

      UpdateControlVisibility()
      NoOpHandler()

      ' IsReady is set only after the controls are built, arranged and focused; procedure 393 then
      ' refreshes its tables.
      IsReady = True
      Select Case ProcIdNum
         Case 393
            RefreshTables()
      End Select
   End Sub

   Private Sub OnProcessSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
      ReportSettings.PreviousProcIdNum = ProcIdNum

      LoadValues()
      ' Error-limit formatting of text boxes is skipped entirely when IgnoreErrorLimits is set.
      If Not ReportSettings.IgnoreErrorLimits Then ButtonMetrics.FormatPanelTextBoxes(ButtonMetrics.PanelFieldKind.ErrorLimits, ProcIdNum)
   End Sub

   Private Sub OnResizeLayout(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
      ' Nothing is done while minimized or before load has enabled UseDpiScaling.
      If Me.WindowState <> FormWindowState.Minimized Then
         If UseDpiScaling Then
            ProgressReporter.SetSplitContainer(_intI, MainSplitter)
            RichTextBox_Notes.Refresh()
            UpdateControlVisibility()
            NoOpHandler()
         End If
      End If
   End Sub

   ''' <summary>
   ''' Persists window position, visibility (_flagF), collapsed state (_flagH) and splitter distance
   ''' under the keys read at load.
   ''' </summary>
   Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
      DpiScaler.SaveWindowPosition(Me)
      DpiScaler.SetIniValue(DpiScaler.ConfigStore.XmlFile, Me.Name, StringTable.GetString(325994), _flagF.ToString, True)
      DpiScaler.SetIniValue(DpiScaler.ConfigStore.XmlFile, Me.Name, StringTable.GetString(336821), _flagH.ToString, True)
      DpiScaler.SetIniValue(DpiScaler.ConfigStore.XmlFile, Me.Name, StringTable.GetString(336788), CType(SplitContainerA, SplitContainer).SplitterDistance.ToString, True)
   End Sub

   Private Sub OnFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
      ' Only when no panel forms remain open is the close recorded and the default template saved.
      If ReportSettings.NumFormsOn = 0 Then
         CommandDispatcher.RecordCommand(ProcIdNum + 6000)
         SaveDefaultTemplate()
      End If

      ReportSettings.Procs(ProcIdNum).PanelShowing = 0 'panel closed

      ' Re-initializes shared state unless the application is ending.
      If Not ReportSettings.IsEnding Then DocumentMaintenance.GlobalInit()
   End Sub

   Private Sub OnSplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs)
      If UseDpiScaling Then
         ' Clamps dragging to the load-time cap: a drop at 700 with _intJ 654 snaps back to 654,
         ' and _intI follows.
         If MainSplitter.SplitterDistance > _intJ Then MainSplitter.SplitterDistance = _intJ
         _intI = MainSplitter.SplitterDistance

         ProgressReporter.SetSplitContainer(_intI, MainSplitter)
      End If
   End Sub

   Private Sub OnPanelEnter(ByVal sender As Object, ByVal e As System.EventArgs)
      ' The sender must be a Panel, otherwise the cast throws.
      CType(sender, Panel).Focus()
   End Sub
End Class
End Namespace
