' Keeps the zoom of textControl1 in step with a track bar and a combo box, and builds and drives a
' navigation tree of the document's targets. Every zoom path ends in UpdateZoomControls, which
' clamps the percentage to 10–400, sets the text control, and writes the track bar and combo back.
' The track bar uses a two-part scale: 100–1000 for 10–100% and 1000–1900 for 100–400%.
' SetPageFitState records the fit mode in PageFit and, when asked, ApplyPageFitZoom derives a zoom
' from the combo text or from the control's size. The press-and-hold buttons loop on
' Application.DoEvents until their MouseUp clears TimeFlag, stepping the zoom on StopWatch timing,
' while TreeView_Init groups document targets into nodes whose Tag holds a text position used by
' selection and the context menu.
Imports TXTextControl
Imports Reporting

Namespace FENBEFEN
Partial Public Class OutputFrm
    Inherits System.Windows.Forms.Form


#Region "Class Variables"


#End Region

#Region "Forms Code"


    ''' <summary>
    ''' Shows or hides the ruler bar and keeps the View menu check mark and _isRefreshing equal to
    ''' the same flag.
    ''' </summary>
    Private Sub SetTreeVisible(ByVal d As Boolean)
        RulerBar.Visible = d
        _isRefreshing = d
        Menu_View_HorizontalRuler.Checked = d
    End Sub


    ''' <summary>
    ''' _isCtrlHeld is true only while Ctrl is held. OnCtrlZoomChanged uses it to tell a Ctrl-driven
    ''' zoom inside the text control from zoom changes made by this form.
    ''' </summary>
    Private Sub OnCtrlKeyDown(ByVal d As Object, ByVal e As KeyEventArgs) Handles textControl1.KeyDown
        ' Only the Ctrl key itself changes the flag; other keys pressed while Ctrl is down leave
        ' it set.
        If e.KeyCode = Keys.ControlKey Then _isCtrlHeld = True
    End Sub


    Private Sub OnCtrlKeyUp(ByVal d As Object, ByVal e As KeyEventArgs) Handles textControl1.KeyUp
        If e.KeyCode = Keys.ControlKey Then _isCtrlHeld = False
    End Sub


    ''' <summary>
    ''' Acts only on zoom changes that happen while Ctrl is held. The mode drops to Normal without
    ''' recalculating (False), since the control already has its new factor. UpdateZoomControls then
    ''' clamps that factor and copies it to the track bar and combo.
    ''' </summary>
    Private Sub OnCtrlZoomChanged(ByVal d As Object, ByVal e As EventArgs) Handles textControl1.Zoomed
        If _isCtrlHeld = True Then
            If PageFit <> _PageFit.Normal Then
                SetPageFitState(_PageFit.Normal, False)
            End If
            Me.UpdateZoomControls(textControl1.ZoomFactor)
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' ExitButton works as the zoom-in button here: its hover, press and release handlers swap its
    ''' image between gold, white and red versions at full opacity.
    ''' </summary>
    Private Sub OnZoomPlusLeave(ByVal d As Object, ByVal e As System.EventArgs) Handles ExitButton.MouseLeave
        ExitButton.BackgroundImage = DpiScaler.ApplyOpacity(Icons.Zoom_Plus_Gold, 1.0, True)
    End Sub


    Private Sub OnZoomPlusEnter(ByVal d As Object, ByVal e As System.EventArgs) Handles ExitButton.MouseEnter
        ExitButton.BackgroundImage = DpiScaler.ApplyOpacity(Icons.Zoom_Plus_White, 1.0, True)
    End Sub


    ''' <summary>
    ''' Releasing the button ends the hold. Clearing TimeFlag is what lets the While loop in
    ''' OnZoomPlusDown, still running through Application.DoEvents, fall out.
    ''' </summary>
    Private Sub OnZoomPlusUp(ByVal d As Object, ByVal e As System.EventArgs) Handles ExitButton.MouseUp
        ExitButton.BackgroundImage = DpiScaler.ApplyOpacity(Icons.Zoom_Plus_Gold, 1.0, True)
        'Stop Running Timer if Active
        StopWatch.Stop()
        TimeFlag = False
    End Sub


    ''' <summary>
    ''' Applies one immediate 10% step, then keeps the handler alive in a DoEvents loop so
    ''' RunZoomInSteps can repeat while the button is held.
    ''' </summary>
    Private Sub OnZoomPlusDown(ByVal d As Object, ByVal e As System.EventArgs) Handles ExitButton.MouseDown
        TimeFlag = True
        ExitButton.BackgroundImage = DpiScaler.ApplyOpacity(Icons.Zoom_Plus_Red, 1.0, True)
        'Increase Zoom and change ZoomTrackBar
        If ZoomTrackBar.Value <= 900 Then
            ' Below a track value of 900 (90%), one press adds 100 units, which is +10%.
            ZoomTrackBar.Value = ZoomTrackBar.Value + 100
        ElseIf ZoomTrackBar.Value <= 1000 Then
            ' Between 900 and 1000 the value is moved onto the upper scale as 1000 + (10 - (1000 -
            ' v)/10)*3. From 1000 this gives 1030, which is 110%; from 950 it gives 1015, about
            ' 105%, which the floor below turns back into 100%.
            ZoomTrackBar.Value = CInt(ZoomTrackBar.Value + 1000 - ZoomTrackBar.Value + (10.0 - (1000 - ZoomTrackBar.Value) / 10.0) * 3)
        ElseIf ZoomTrackBar.Value <= 1870 Then
            ' Above 100%, 30 units is one 10% step; from 1871 upward the value is capped at 1900,
            ' which is 400%.
            ZoomTrackBar.Value = ZoomTrackBar.Value + 30
        Else
            ZoomTrackBar.Value = 1900
        End If
        ' Converts the track value back to a percentage with the same two-part scale
        ' UpdateZoomControls uses.
        Dim NewZoomVal As Integer
        If ZoomTrackBar.Value <= 1000 Then
            NewZoomVal = CInt(ZoomTrackBar.Value / 10.0)
        Else
            NewZoomVal = CInt(100.0 + (ZoomTrackBar.Value - 1000) / 3.0)
        End If
        ' Rounds down to a multiple of 10 so presses land on 10% marks; for example, a track value
        ' of 650 gives 65, stored as 60.
        NewZoomVal = CInt(10.0 * Math.Floor(CDbl(NewZoomVal) / 10.0))
        ' Manual zoom cancels any fit mode. False stops ApplyPageFitZoom from re-reading the combo
        ' text, because the new value is applied directly on the next line.
        SetPageFitState(_PageFit.Normal, False)
        UpdateZoomControls(NewZoomVal)
        'Reset and start up StopWatch
        NumMilliSecs = 0
        LastTime = 0
        ' The stopwatch measures the hold so RunZoomInSteps can wait before auto-repeating;
        ' NumMilliSecs and LastTime are reset with it.
        StopWatch.Reset()
        StopWatch.Start()
        'Loop while Timer is active
        While TimeFlag = True
            Application.DoEvents()
            RunZoomInSteps()
        End While
    End Sub


    ''' <summary>
    ''' HelpButton is the zoom-out counterpart of ExitButton, with the same image swaps.
    ''' </summary>
    Private Sub OnZoomMinusLeave(ByVal d As Object, ByVal e As System.EventArgs) Handles HelpButton.MouseLeave
        HelpButton.BackgroundImage = DpiScaler.ApplyOpacity(Icons.Zoom_Minus_Gold, 1.0, True)
    End Sub


    Private Sub OnZoomMinusEnter(ByVal d As Object, ByVal e As System.EventArgs) Handles HelpButton.MouseEnter
        HelpButton.BackgroundImage = DpiScaler.ApplyOpacity(Icons.Zoom_Minus_White, 1.0, True)
    End Sub


    Private Sub OnZoomMinusUp(ByVal d As Object, ByVal e As System.EventArgs) Handles HelpButton.MouseUp
        HelpButton.BackgroundImage = DpiScaler.ApplyOpacity(Icons.Zoom_Minus_Gold, 1.0, True)
        'Stop Running Timer if Active
        StopWatch.Stop()
        TimeFlag = False
    End Sub


    ''' <summary>
    ''' Mirror of OnZoomPlusDown: one immediate 10% decrease, then RunZoomOutSteps repeats while the
    ''' button is held.
    ''' </summary>
    Private Sub OnZoomMinusDown(ByVal d As Object, ByVal e As System.EventArgs) Handles HelpButton.MouseDown
        TimeFlag = True
        HelpButton.BackgroundImage = DpiScaler.ApplyOpacity(Icons.Zoom_Minus_Red, 1.0, True)
        'Decrease Zoom and change ZoomTrackBar
        If ZoomTrackBar.Value >= 1030 Then
            ' From 1030 up, 30 units is one 10% step down on the upper scale.
            ZoomTrackBar.Value = ZoomTrackBar.Value - 30
        ElseIf ZoomTrackBar.Value >= 1000 Then
            ' Between 1000 and 1029 the value jumps to the lower scale as 900 + 10*(v - 1000)/3.
            ' From 1000 this is 900, i.e. 90%; from 1015 it is 950, about 95%, which the ceiling
            ' below makes 100%.
            ZoomTrackBar.Value = CInt(ZoomTrackBar.Value - (ZoomTrackBar.Value - 1000) - (100.0 - 10 * (ZoomTrackBar.Value - 1000) / 3.0))
        ElseIf ZoomTrackBar.Value >= 200 Then
            ' Down to 20% the step is 100 units; below a value of 200 it stops at 100, which is
            ' 10%.
            ZoomTrackBar.Value = ZoomTrackBar.Value - 100
        Else
            ZoomTrackBar.Value = 100
        End If
        Dim NewZoomVal As Integer
        If ZoomTrackBar.Value <= 1000 Then
            NewZoomVal = CInt(ZoomTrackBar.Value / 10.0)
        Else
            NewZoomVal = CInt(100 + (ZoomTrackBar.Value - 1000) / 3.0)
        End If
        ' Rounds up, the opposite of the zoom-in path, so a value between marks stops at the mark
        ' above it; 85 becomes 90.
        NewZoomVal = CInt(10.0 * Math.Ceiling(CDbl(NewZoomVal) / 10.0))
        SetPageFitState(_PageFit.Normal, False)
        UpdateZoomControls(NewZoomVal)
        'Reset and start up StopWatch
        NumMilliSecs = 0
        LastTime = 0
        StopWatch.Reset()
        StopWatch.Start()
        'Loop while Timer is active
        While TimeFlag = True
            Application.DoEvents()
            RunZoomOutSteps()
        End While
    End Sub


    ''' <summary>
    ''' Enter (character 13) applies what was typed by switching to Normal with recalculation, so
    ''' ApplyPageFitZoom parses the combo text.
    ''' </summary>
    Private Sub OnZoomComboKeyPress(ByVal d As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FormatComboBox.KeyPress
        If e.KeyChar = ChrW(13) Then
            SetPageFitState(_PageFit.Normal, True)
        End If
    End Sub


    ''' <summary>
    ''' Applies the typed value only if the combo still reports focus when Leave fires.
    ''' </summary>
    Private Sub OnZoomComboLeave(ByVal d As Object, ByVal e As System.EventArgs) Handles FormatComboBox.Leave
        If FormatComboBox.Focused Then SetPageFitState(_PageFit.Normal, True)
    End Sub


    ''' <summary>
    ''' Changes made while the bar is not focused are ignored, including the writes
    ''' UpdateZoomControls makes when another control drives the zoom. Without this check, each such
    ''' write would call UpdateZoomControls again.
    ''' </summary>
    Private Sub OnZoomTrackChanged(ByVal d As Object, ByVal e As System.EventArgs) Handles ZoomTrackBar.ValueChanged
        If ZoomTrackBar.Focused = False Then Exit Sub
        Dim NewZoomVal As Integer
        If ZoomTrackBar.Value <= 1000 Then
            NewZoomVal = CInt(ZoomTrackBar.Value / 10.0)
        Else
            NewZoomVal = CInt(100 + (ZoomTrackBar.Value - 1000) / 3.0)
        End If
        ' Dragging the bar switches to Normal without recomputation; unlike the buttons, the
        ' percentage is not rounded to a multiple of 10.
        If PageFit <> _PageFit.Normal Then SetPageFitState(_PageFit.Normal, False)
        UpdateZoomControls(NewZoomVal)
    End Sub


    ''' <summary>
    ''' Called repeatedly from the OnZoomPlusDown loop. Nothing happens for the first 600 ms of the
    ''' hold; after that, a step is taken whenever more than 20 ms have passed since the last one.
    ''' The inner While keeps stepping within the same call as long as that stays true.
    ''' </summary>
    Private Sub RunZoomInSteps()
        Dim StopFlag As Boolean = False
        If TimeFlag = False Then Exit Sub
        If ZoomTrackBar.Value < 1900 Then
            If StopWatch.ElapsedMilliseconds >= 600 Then
                NumMilliSecs = StopWatch.ElapsedMilliseconds - LastTime
                If NumMilliSecs > 20 Then
                    LastTime = StopWatch.ElapsedMilliseconds
                    StopFlag = True
                End If
            End If
        End If
        While StopFlag = True
            If ZoomTrackBar.Value <= 1890 Then
                ' Each step is 10 track units, which is +1% below 100%. Above 100%, CInt rounding
                ' and the write-back in UpdateZoomControls make it about +3%: 1030 becomes 1040,
                ' 113.33 rounds to 113, and the bar is set to 1039.
                ZoomTrackBar.Value = ZoomTrackBar.Value + 10
            Else
                ZoomTrackBar.Value = 1900
            End If
            Dim NewZoomVal As Integer
            If ZoomTrackBar.Value <= 1000 Then
                NewZoomVal = CInt(ZoomTrackBar.Value / 10.0)
            Else
                NewZoomVal = CInt(100 + (ZoomTrackBar.Value - 1000) / 3.0)
            End If
            UpdateZoomControls(NewZoomVal)
            StopFlag = False
            ' Stops as soon as the hold has ended.
            If TimeFlag = False Then Exit Sub
            If ZoomTrackBar.Value < 1900 Then
                If StopWatch.ElapsedMilliseconds >= 600 Then
                    NumMilliSecs = StopWatch.ElapsedMilliseconds - LastTime
                    If NumMilliSecs > 20 Then
                        LastTime = StopWatch.ElapsedMilliseconds
                        StopFlag = True
                    End If
                End If
            End If
        End While
    End Sub


    ''' <summary>
    ''' Zoom-out counterpart of RunZoomInSteps, with the same 600 ms delay and 20 ms spacing. It
    ''' steps down 10 units at a time to a floor of 100 (10%) and pumps messages with DoEvents after
    ''' each step.
    ''' </summary>
    Private Sub RunZoomOutSteps()
        Dim StopFlag As Boolean = False
        If TimeFlag = False Then Exit Sub
        If ZoomTrackBar.Value < 1900 Then
            If StopWatch.ElapsedMilliseconds >= 600 Then
                NumMilliSecs = StopWatch.ElapsedMilliseconds - LastTime
                If NumMilliSecs > 20 Then
                    LastTime = StopWatch.ElapsedMilliseconds
                    StopFlag = True
                End If
            End If
        End If
        While StopFlag = True
            If ZoomTrackBar.Value >= 110 Then
                ZoomTrackBar.Value = ZoomTrackBar.Value - 10
            Else
                ZoomTrackBar.Value = 100
            End If
            Dim NewZoomVal As Integer
            If ZoomTrackBar.Value <= 1000 Then
                NewZoomVal = CInt(ZoomTrackBar.Value / 10.0)
            Else
                NewZoomVal = CInt(100 + (ZoomTrackBar.Value - 1000) / 3.0)
            End If
            UpdateZoomControls(NewZoomVal)
            Application.DoEvents()
            StopFlag = False
            If TimeFlag = False Then Exit Sub
            ' Inside the loop, stepping continues only while the bar is above its 10% floor.
            If ZoomTrackBar.Value > 100 Then
                If StopWatch.ElapsedMilliseconds >= 600 Then
                    NumMilliSecs = StopWatch.ElapsedMilliseconds - LastTime
                    If NumMilliSecs > 20 Then
                        LastTime = StopWatch.ElapsedMilliseconds
                        StopFlag = True
                    End If
                End If
            End If
        End While
    End Sub


    Private Sub ApplyPageFitZoom()
        'This is Called only by the Sub SetPageFitState below.  Update the Zoom
        'TextControl, ZoomTrackBar & ComboBox values based on the FitType (this prevents
        'locking up multiple procedures calling each other multiple times)
        Dim ZoomFactorVal As Integer
        Select Case PageFit
            Case _PageFit.Normal 'Get Number entered in combo box
                Dim SelectZoom As String = FormatComboBox.Text.Trim
                If Strings.Right(SelectZoom, 1) = "%" Then
                    SelectZoom = Strings.Left(SelectZoom, SelectZoom.Length - 1)
                    SelectZoom = SelectZoom.Trim
                End If
                ' Example: combo text " 150 % " is trimmed to "150" before this test. Text that is
                ' not numeric, including an empty box, falls back to 100.
                Dim IsNum As Boolean = IsNumeric(SelectZoom)
                If IsNum Then
                    ' Clamping happens before CInt, so "1000" gives 400 and "2.5" gives 10.
                    ZoomFactorVal = CInt(Math.Max(10.0, Math.Min(400.0, CDbl(SelectZoom))))
                Else
                    ZoomFactorVal = 100
                End If
            Case _PageFit.FitToWidth
                ' Fit-to-width divides the control's width by WidthDivide, the value passed to
                ' ReportPrinter.CalculateMargins in ApplyViewMode; UpdateZoomControls still clamps
                ' the result to 10–400.
                ZoomFactorVal = CInt(textControl1.Width / WidthDivide)
            Case _PageFit.FitToWindow
                Dim FitHeight As Integer = CInt(textControl1.Height / HeightDivide)
                Dim FitWidth As Integer = CInt(textControl1.Width / WidthDivide)
                ' Fit-to-window takes the smaller of the height-based and width-based values so
                ' the result satisfies both limits.
                ZoomFactorVal = If(FitHeight < FitWidth, FitHeight, FitWidth)
        End Select
        UpdateZoomControls(ZoomFactorVal)
    End Sub


    ''' <summary>
    ''' Callers that already computed a zoom pass False and then call UpdateZoomControls themselves;
    ''' True recomputes the zoom from the current mode.
    ''' </summary>
    Public Sub SetPageFitState(ByVal FitType As _PageFit, Optional ByVal UpdateZoom As Boolean = True)
        'The Variable PageFit is referenced throughout calls to change the page Zoom in FitToWidth or FitToWindows states,
        'so that zoom parameters are automatically recalculated when necessary.
        'Note: PageFit Setting is turned to Normal whenever the Zoom Factor is manually changed

        PageFit = FitType
        ' In each mode exactly one of SettingsButton, BackButton and ZoomInButton is disabled and
        ' the other two are enabled.
        Select Case PageFit
            Case _PageFit.Normal
                SettingsButton.Enabled = False
                BackButton.Enabled = True
                ZoomInButton.Enabled = True
            Case _PageFit.FitToWidth
                SettingsButton.Enabled = True
                BackButton.Enabled = False
                ZoomInButton.Enabled = True
            Case _PageFit.FitToWindow
                SettingsButton.Enabled = True
                BackButton.Enabled = True
                ZoomInButton.Enabled = False
        End Select

        ' DoEvents lets the new zoom render before focus goes back to the text control, which
        ' happens only when ProcNotRunning is true.
        If UpdateZoom = True Then
            ApplyPageFitZoom()
            Application.DoEvents()
            If ProcNotRunning Then textControl1.Focus()
        End If
    End Sub


    ''' <summary>
    ''' The track bar and combo are set from textControl1.ZoomFactor read back after assignment, not
    ''' from the argument. Examples: 50 gives a bar value of 500, 250 gives 1000 + 150*3 = 1450, and
    ''' 500 is clamped to 400, so the bar becomes 1900 and the combo shows "400%".
    ''' </summary>
    Public Sub UpdateZoomControls(ByVal zoom As Integer)
        'Set new Zoom values for ZoomTrackBar, ComboBox and TXTextControl
        'Keep Zoom Values within allowable Range
        If zoom > 400 Then zoom = 400
        If zoom < 10 Then zoom = 10
        textControl1.ZoomFactor = zoom
        If textControl1.ZoomFactor <= 100 Then
            ZoomTrackBar.Value = textControl1.ZoomFactor * 10
        Else
            ZoomTrackBar.Value = 1000 + (textControl1.ZoomFactor - 100) * 3
        End If
        FormatComboBox.Text = CStr(textControl1.ZoomFactor) & "%"
    End Sub


    ''' <summary>
    ''' Takes the view as an integer and casts it to _PageView; a value matching neither case still
    ''' updates ViewMode but changes no controls.
    ''' </summary>
    Private Sub ApplyViewMode(ByVal d As Integer)
        ViewMode = CType(d, _PageView)

        Select Case ViewMode
            Case _PageView.PageLayout
                textControl1.ViewMode = TXTextControl.ViewMode.PageView
                ' Page layout shows the page-navigation and fit controls; Continuous hides them,
                ' so fit modes are offered only with pages.
                ZoomInButton.Visible = True
                GetFitToWidthHeightMenuItem().Visible = True
                GetFourthPanel().Visible = True
                Menu_View_PrevPage.Visible = True
                Menu_View_NextPage.Visible = True
                ContactSeparator.Visible = True
                ReportPrinter.CalculateMargins(CInt(ViewMode), WidthDivide, HeightDivide)
                Dim PageMargin As Object = New Padding(0, 0, 0, 0)
                GetFirstPanel().Padding = PageMargin
                GetSecondButton().Enabled = True
                GetFirstButton().Enabled = False
            Case _PageView.Continuous
                textControl1.ViewMode = TXTextControl.ViewMode.Normal
                ZoomInButton.Visible = False
                GetFitToWidthHeightMenuItem().Visible = False
                GetFourthPanel().Visible = False
                Menu_View_PrevPage.Visible = False
                Menu_View_NextPage.Visible = False
                ContactSeparator.Visible = False
                ReportPrinter.CalculateMargins(CInt(ViewMode), WidthDivide, HeightDivide)
                ' Continuous view gives the first panel a 20-pixel left padding, where page layout
                ' uses none.
                Dim PageMargin As Object = New Padding(20, 0, 0, 0)
                GetFirstPanel().Padding = PageMargin
                GetSecondButton().Enabled = False
                GetFirstButton().Enabled = True
        End Select
        ' Focus is returned to the text control; the Boolean result is not used.
        Dim SetFocus As Boolean = Me.textControl1.Focus()

    End Sub


    ''' <summary>
    ''' Rebuilds the tree from scratch. The tree stays hidden during the rebuild, and DoEvents lets
    ''' the status label text paint first.
    ''' </summary>
    Public Sub TreeView_Init()
        GetThirdLabel().Text = "Initializing Tree Control"
        Application.DoEvents()
        NavigationTree.Visible = False
        NavigationTree.Nodes.Clear()
        Dim GrpCounter As Integer = 0
        Dim LastNum As Integer = Me.textControl1.DocumentTargets.Count
        For Each document_target As TXTextControl.DocumentTarget In Me.textControl1.DocumentTargets
            ' The second character of each target name decides its role: Val gives 1 for "1",
            ' which starts a new top-level group, and 0 for a non-digit. Names shorter than two
            ' characters throw on this index.
            Select Case Val(document_target.TargetName(1))
                Case 1
                    Dim T As New TreeNode
                    T.Text = CType(document_target, TXTextControl.TextField).Name
                    T.Name = document_target.TargetName
                    ' Tag keeps the field's start position; selecting the node later moves the
                    ' input position there.
                    T.Tag = CType(document_target, TXTextControl.TextField).Start
                    GrpCounter += 1
                    ' nodegroup grows by one per group and index 0 is never filled, so
                    ' nodegroup(GrpCounter) is always the latest group.
                    ReDim Preserve nodegroup(GrpCounter)
                    nodegroup(GrpCounter) = T
                    Dim NewKey As Integer = NavigationTree.Nodes.Add(T)
                Case Else
                    ' Any other target becomes a child of the latest group.
                    If GrpCounter > 0 Then
                        Dim T As New TreeNode
                        T.Text = CType(document_target, TXTextControl.TextField).Name
                        T.Name = document_target.TargetName
                        T.Tag = CType(document_target, TXTextControl.TextField).Start
                        Dim TT As Integer = nodegroup(GrpCounter).Nodes.Add(T)
                    Else
                        ' A non-group target that appears before any group gets a placeholder
                        ' parent titled "Section Title" with a name prefixed "Gr_". That prefix
                        ' puts "r" in the second character, so a right-click treats the parent as
                        ' a line item.
                        Dim Parent1 As New TreeNode
                        Parent1.Text = "Section Title"
                        Parent1.Name = "Gr_" & document_target.TargetName
                        Parent1.Tag = CType(document_target, TXTextControl.TextField).Start
                        GrpCounter += 1
                        ReDim Preserve nodegroup(GrpCounter)
                        nodegroup(GrpCounter) = Parent1
                        Dim Parent1Key As Integer = NavigationTree.Nodes.Add(Parent1)
                        Dim T3 As New TreeNode
                        T3.Text = CType(document_target, TXTextControl.TextField).Name
                        T3.Name = document_target.TargetName
                        T3.Tag = CType(document_target, TXTextControl.TextField).Start
                        Dim TT2 As Integer = nodegroup(GrpCounter).Nodes.Add(T3)
                    End If
            End Select
        Next document_target

        ' After InputPositionEvents runs, only the first top-level node whose BackColor equals
        ' NodeBackColor is expanded.
        InputPositionEvents()
        For Each child_node As TreeNode In NavigationTree.Nodes
            If child_node.BackColor = NodeBackColor Then
                child_node.Expand()
                Exit For
            End If
        Next child_node
        NavigationTree.Visible = True
        GetThirdLabel().Text = ""
    End Sub


    Private Sub OnTreeMenuCloseClick(ByVal d As Object, ByVal e As System.EventArgs)
        PageContextMenu.Close()
    End Sub


    ''' <summary>
    ''' Any mouse button closes an open context menu, but only the right button goes on to select
    ''' the node under the pointer and reopen it.
    ''' </summary>
    Private Sub OnTreeMouseDown(ByVal d As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NavigationTree.MouseDown
        'Context Menu Restore or Print Option
        PageContextMenu.Close()
        If e.Button <> MouseButtons.Right Then Exit Sub
        Dim nd As TreeNode = NavigationTree.GetNodeAt(e.X, e.Y)
        ' Selecting from code gives AfterSelect an action other than ByMouse, so a right-click
        ' does not move the caret.
        NavigationTree.SelectedNode = nd
        If nd Is Nothing Then Exit Sub
        ' Uses the same second-character test as TreeView_Init: group nodes get group wording for
        ' the three edit items, and everything else gets line-item wording.
        Dim selfstat As Integer = Val(nd.Name(1))
        If selfstat = 1 Then
            HelpMenuItem.Text = "Clear Section Title"
            FitWidthMenuItem.Text = "Copy Entire Group"
            FitPageMenuItem.Text = "Clear Entire Group"
        Else
            HelpMenuItem.Text = "Cut Line Item"
            FitWidthMenuItem.Text = "Copy Line Item"
            FitPageMenuItem.Text = "Clear Line Item"
        End If
        ' The menu opens at the click point relative to the tree.
        PageContextMenu.Show(CType(d, Control), New Drawing.Point(e.X, e.Y))
    End Sub


    ''' <summary>
    ''' Only selections made with the mouse move the caret to the node's stored position; keyboard
    ''' or code selections just focus the text control.
    ''' </summary>
    Private Sub OnTreeAfterSelect(ByVal d As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles NavigationTree.AfterSelect
        Dim SetFocus As Boolean = Me.textControl1.Focus()
        If e.Action = TreeViewAction.ByMouse Then
            textControl1.InputPosition = New InputPosition(CType(e.Node.Tag, Integer))
            Application.DoEvents()
            If textControl1.Pages > 1 Then
                ' For multi-page documents the view scrolls so the caret sits 400 units below the
                ' top edge, with X fixed at -700.
                textControl1.ScrollLocation = New Point(-700, textControl1.InputPosition.Location.Y - 400)
                Application.DoEvents()
            End If

        End If
        SetFocus = Me.textControl1.Focus()
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Dispatches on the Name of the clicked menu item.
    ''' </summary>
    Private Sub OnContextMenuItemClick(ByVal d As Object, ByVal e As System.EventArgs)
        Dim selectItemName As String = CType(d, ToolStripMenuItem).Name
        Select Case selectItemName
            Case ZoomMenuItem.Name
                'Restore
                Dim SetFocus As Boolean = textControl1.Focus()
                ' Restore repeats the mouse-selection jump from OnTreeAfterSelect for the
                ' currently selected node.
                textControl1.InputPosition = New InputPosition(CType(NavigationTree.SelectedNode.Tag, Integer))
                Application.DoEvents()
                If textControl1.Pages > 1 Then
                    textControl1.ScrollLocation = New Point(-700, textControl1.InputPosition.Location.Y - 400)
                    Application.DoEvents()
                End If
                SetFocus = textControl1.Focus()
                Application.DoEvents()
            Case HelpMenuItem.Name
                ' SelectNodeTextRange runs first so that Cut, Copy and Clear act on the selection
                ' it leaves in the text control.
                SelectNodeTextRange()
                textControl1.Cut()
            Case FitWidthMenuItem.Name
                SelectNodeTextRange()
                textControl1.Copy()
            Case FitPageMenuItem.Name
                SelectNodeTextRange()
                textControl1.Clear()
            Case GetMenuItem145().Name
                ' The last two items expand or collapse the whole tree.
                NavigationTree.ExpandAll()
            Case GetMenuItem156().Name
                NavigationTree.CollapseAll()
        End Select
    End Sub

#End Region

End Class
End Namespace
