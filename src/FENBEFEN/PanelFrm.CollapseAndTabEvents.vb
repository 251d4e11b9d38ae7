' Event handlers for the panel form: help buttons that fire menu commands, a collapsible
' split-container pane, a toggled report panel, tab switching with hover and focus styling, and
' commit of textbox and date edits. Each control is found by its position in its control array,
' and that position is also the index into ControlDefs. An edit goes from the control into
' ControlDefs(Index).ParagraphValues(0), then to SeriesBuilder.HandleKeyAction when that
' definition has actions. _flagH holds the collapse state, _flagF the report-panel state, and
' ActiveTabIndex and _isLayoutDirty the tab state.
Imports RENLEVO1
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm

	Inherits System.Windows.Forms.Form

#Region " Panel Code "

	''' <summary>
	''' Fired by the GetButtonOrangeE help button through PerformClick; WithEvents lets Handles
	''' clauses attach to it.
	''' </summary>
	Public WithEvents Menu_Help_MoreHelp_QuickStart As ToolStripMenuItem

#Region " Keys "

	''' <summary>
	''' Sends a help-button click to the matching menu command by comparing the sender's Name
	''' against each button's Name, so the buttons need distinct names; the first matching Case wins
	''' and a name with no match does nothing.
	''' </summary>
	Private Sub OnHelpButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

		If UseDpiScaling Then
			Dim ObjName As String = DirectCast(sender, Button).Name
			Select Case ObjName
				Case GetButtonOrangeK().Name
					Menu_Help_ThisProc.PerformClick()
				Case GetButtonOrangeA2().Name, GetButtonOrangeD().Name
					Menu_Help_GuideMe_Start.PerformClick()
				Case GetButtonOrangeB2().Name
					Menu_Help_GuideMe_Forward.PerformClick()
				Case GetButtonOrangeC2().Name
					Menu_Help_GuideMe_Backward.PerformClick()
				Case GetButtonOrangeJ().Name
					HelpLauncher.ShowRecordHelp(ProcIdNum, HelpLauncher.DisplayMode.Numbered)
				Case GetButtonOrangeI().Name
					HelpLauncher.ShowRecordHelp(ProcIdNum, HelpLauncher.DisplayMode.Dated)
				Case GetButtonOrangeH().Name
					Menu_Help_LoadExample.PerformClick()
				Case GetButtonOrangeC().Name
					' This command is fired on the home form of the active document, not on this
					' form.
					Reporting.AppContext.ActiveDocument.GetHomeForm().Menu_File_OpenExample.PerformClick()
				Case GetButtonOrangeA().Name
					Menu_Help_Videos_ThisProcVideo.PerformClick()
				Case GetButtonOrangeG().Name
					GetMenuItemB().PerformClick()
				Case GetButtonOrangeB().Name
					GetMenuItemF().PerformClick()
				Case GetButtonOrangeF().Name
					GetMenuItemC().PerformClick()
				Case GetButtonOrangeE().Name
					Menu_Help_MoreHelp_QuickStart.PerformClick()
			End Select
			' Focus goes back to panel C so it does not stay on the help button that was just
			' clicked.
			GetPanelC().Focus()
		End If

	End Sub

#End Region

	Private Sub EmptyHandler(ByVal sender As Object, ByVal e As System.EventArgs)
	End Sub

	Private Sub OnCollapseButtonEnter(ByVal sender As Object, ByVal e As System.EventArgs)

		ApplyCollapseButtonStyle(True)

	End Sub

	Private Sub OnCollapseButtonLeave(ByVal sender As Object, ByVal e As System.EventArgs)

		ApplyCollapseButtonStyle(False)

	End Sub
#Region " Tab Button Bar Collapse Expand "

	Private Sub OnCollapseButtonMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

		' Only the left button toggles; right and middle clicks are ignored.
		If e.Button = Windows.Forms.MouseButtons.Left Then ToggleCollapse()

	End Sub

	Private Sub OnCollapseButtonKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		' Space and Enter build a synthetic left-click so keyboard and mouse use the same toggle
		' path.
		If e.KeyData = Keys.Space Or e.KeyData = Keys.Enter Then OnCollapseButtonMouseDown(sender, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
	End Sub

	''' <summary>
	''' Flips the state held in _flagH; SetCollapsed is the only place shown that writes it.
	''' </summary>
	Private Sub ToggleCollapse()

		If _flagH Then
			SetCollapsed(False)
		Else
			SetCollapsed(True)
		End If

	End Sub

	''' <summary>
	''' When Collapse is True, Panel1 is shown and the split container joins the tab order; the menu
	''' check and _flagH follow the same value.
	''' </summary>
	Private Sub SetCollapsed(ByVal Collapse As Boolean)

		GetSplitContainerA().Panel1Collapsed = Not Collapse
		GetSplitContainerA().TabStop = Collapse
		_flagH = Collapse
		GetClickMenuItemE().Checked = Collapse

		If Collapse Then
			' UseDpiScaling picks the light or dark icon, unlike ApplyCollapseButtonStyle, which
			' picks by hover state.
			If UseDpiScaling Then GetButtonA().Image = DpiScaler.ApplyOpacity(Icons.Panel_Collapse_Light, 1, True)
			If Not UseDpiScaling Then GetButtonA().Image = DpiScaler.ApplyOpacity(Icons.Panel_Collapse_Dark, 1, True)
			GetPanelCurvedD().Height = DpiScaler.ScaleValue(37)
			GetPanelI().Height = GetPanelCurvedD().Height - DpiScaler.ScaleValue(6)
		Else
			If UseDpiScaling Then GetButtonA().Image = DpiScaler.ApplyOpacity(Icons.Panel_Expand_Light, 1, True)
			If Not UseDpiScaling Then GetButtonA().Image = DpiScaler.ApplyOpacity(Icons.Panel_Expand_Dark, 1, True)
			GetPanelCurvedD().Height = DpiScaler.ScaleValue(32)
			GetPanelI().Height = GetPanelCurvedD().Height + DpiScaler.ScaleValue(5)
		End If

		Dim Tip As ToolTip = GetToolTip()
		Dim Target As Control = GetButtonA()
		' The tooltip text switches with the state. Button and tooltip are then written back
		' through their setters.
		ToolTipHelper.SetToolTip(Tip, Target, CStr(If(Collapse, 45, 44)))
		SetButtonA(DirectCast(Target, ButtonNC))
		SetToolTip(Tip)

	End Sub

	''' <summary>
	''' Called with True when the pointer enters the button and False when it leaves. True gives
	''' white text on dark gray with light icons, False gives navy text on gainsboro with dark
	''' icons. The icon shape still follows _flagH.
	''' </summary>
	Private Sub ApplyCollapseButtonStyle(ByVal Normal As Boolean)

		Dim O As ButtonNC = GetButtonA()

		If Normal Then
			O.ForeColor = Color.White
			GetPanelCurvedD().BackColor = Color.DarkGray
			GetPanelCurvedD().BackColor2 = Color.DarkGray
			If _flagH Then
				O.Image = DpiScaler.ApplyOpacity(Icons.Panel_Collapse_Light, 1, True)
			Else
				O.Image = DpiScaler.ApplyOpacity(Icons.Panel_Expand_Light, 1, True)
			End If
		Else
			O.ForeColor = Color.FromArgb(27, 63, 112)
			GetPanelCurvedD().BackColor = Color.Gainsboro
			GetPanelCurvedD().BackColor2 = Color.Gainsboro
			If _flagH Then
				O.Image = DpiScaler.ApplyOpacity(Icons.Panel_Collapse_Dark, 1, True)
			Else
				O.Image = DpiScaler.ApplyOpacity(Icons.Panel_Expand_Dark, 1, True)
			End If
		End If
		O = Nothing

	End Sub

#End Region

#Region " Report View "

	''' <summary>
	''' Flips the report panel's visibility held in _flagF.
	''' </summary>
	Private Sub ToggleVisibility()
		If _flagF Then
			SetVisible(False)
		Else
			SetVisible(True)
		End If
	End Sub

	Private Sub SetVisible(ByVal Switch As Boolean)

		' Visibility, _flagF and the menu check always change together, so the menu state matches
		' the panel.
		GetMainPanel2().Visible = Switch
		_flagF = Switch
		GetOpenMenuItem().Checked = Switch
		Dim O As Panel
		If Switch Then
			O = GetMainPanel2()
			' The panel is scaled and stored back only when it is shown; hiding it skips this.
			DpiScaler.ScalePanel(O)
			SetMainPanel(DirectCast(O, PanelNC))
			GetButtonOrangeO().Image = DpiScaler.ApplyOpacity(Icons.Panel_Collapse_Dark, 1, True)
		Else
			GetButtonOrangeO().Image = DpiScaler.ApplyOpacity(Icons.Panel_Expand_Dark, 1, True)
		End If
		Dim Tip As ToolTip = GetToolTip()
		Dim Target As Control = GetButtonOrangeO()
		ToolTipHelper.SetToolTip(Tip, Target, If(Switch, StringTable.GetString(327484), StringTable.GetString(327449)))
		SetButtonOrangeO(DirectCast(Target, ButtonOrange))
		SetToolTip(Tip)

	End Sub

#End Region

#Region " Tab Buttons "

	''' <summary>
	''' Makes the clicked tab active. The old tab loses its bold font, white fill, border and
	''' spacers, and the new tab gains them. The new tab's layout panel is enabled, brought to front
	''' and focused, and every other layout panel is disabled.
	''' </summary>
	Public Sub TabButton_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

		If e.Button = Windows.Forms.MouseButtons.Left Then
			Dim Index As Int32 = Array.IndexOf(TabButton1, sender)
			' A mouse click clears the dirty flag, so OnTabFocusEnter will not underline the tab
			' that gets focus from this click.
			_isLayoutDirty = False

			If Index <> Me.ActiveTabIndex Then

				' Make previously active tab button inactive
				If Me.ActiveTabIndex > 0 Then
					Me.TabButton1(Me.ActiveTabIndex).TabStop = False
					TabButton1(Me.ActiveTabIndex).Font = New Font(GetCurvedPanelBottom().Font, System.Drawing.FontStyle.Regular)
					TabButtonPanel1(Me.ActiveTabIndex).BackColor = Color.Transparent
					TabButtonPanel1(Me.ActiveTabIndex).BackColor2 = Color.Transparent
					TabButtonPanel1(Me.ActiveTabIndex).BorderStyle = BorderStyle.None
					Me.TabSpacerSilverInside1(Me.ActiveTabIndex).BackColor = GetCurvedPanelLeft().BackColor
					TabSpacerSilverInside1(Me.ActiveTabIndex).Refresh()
					TabSpacerWhite1(Me.ActiveTabIndex).Refresh()
					Me.TabSpacerSilver1(Me.ActiveTabIndex).Visible = False
					Me.TabSpacerWhite1(Me.ActiveTabIndex).Visible = False
					TabButtonPanel1(Me.ActiveTabIndex).Refresh()
				End If

				' Make the new tab active
				Me.TabButton1(Index).TabStop = True
				TabButton1(Index).Font = New Font(GetCurvedPanelBottom().Font, System.Drawing.FontStyle.Bold)
				TabButtonPanel1(Index).BackColor = Color.White
				TabButtonPanel1(Index).BackColor2 = Color.White
				TabButtonPanel1(Index).BorderStyle = BorderStyle.FixedSingle
				Me.TabSpacerSilverInside1(Index).BackColor = Color.White
				TabSpacerSilverInside1(Index).Refresh()
				TabSpacerWhite1(Index).Refresh()
				Me.TabSpacerSilver1(Index).Visible = True
				Me.TabSpacerWhite1(Index).Visible = True
				TabButtonPanel1(Index).Refresh()
				' ActiveTabIndex is updated only after the old tab has been restyled, because the
				' restyling block reads the old value.
				Me.ActiveTabIndex = Index
				Me._activeTabButton = TabButton1(Index)

				Me.LayoutPanel1(Index).Enabled = True
				Me.LayoutPanel1(Index).BringToFront()
				Me.LayoutPanel1(Index).Focus()

				GetStatusLabel2().Text = TabButton1(Index).Text

				' Layout panels are taken as numbered 1 to NumTabs; only the active one stays
				' enabled.
				For N As Int32 = 1 To NumTabs
					If N <> Index Then Me.LayoutPanel1(N).Enabled = False
				Next

			End If

			' Pumps pending messages so the restyled tabs and panels repaint before the handler
			' returns.
			Application.DoEvents()

		End If

	End Sub

	''' <summary>
	''' Hover highlight for tabs that are not active; the active tab keeps its white styling.
	''' </summary>
	Private Sub OnTabHoverEnter(ByVal sender As Object, ByVal e As EventArgs)

		Dim N As Int32 = Array.IndexOf(TabButton1, sender)

		If N <> Me.ActiveTabIndex Then
			With TabButtonPanel1(N)
				.BackColor = Color.WhiteSmoke
				.BorderStyle = BorderStyle.FixedSingle
			End With
			With Me.TabSpacerSilver1(N)
				.Visible = True
			End With
			With TabSpacerSilverInside1(N)
				.BackColor = Color.WhiteSmoke
			End With
		End If

	End Sub

	''' <summary>
	''' Undoes the hover highlight, again leaving the active tab alone.
	''' </summary>
	Private Sub OnTabHoverLeave(ByVal sender As Object, ByVal e As System.EventArgs)

		Dim N As Int32 = Array.IndexOf(TabButton1, sender)

		If N <> Me.ActiveTabIndex Then
			With TabButtonPanel1(N)
				.BackColor = Color.Transparent
				.BorderStyle = BorderStyle.None
			End With
			With TabSpacerSilver1(N)
				.Visible = False
			End With
			With TabSpacerSilverInside1(N)
				.BackColor = Color.Transparent
			End With
		End If

	End Sub

#Region " Keyboard "

	Private Sub OnTabFocusEnter(ByVal sender As Object, ByVal e As System.EventArgs)

		Dim N As Int32 = Array.IndexOf(TabButton1, sender)
		' While _isLayoutDirty is set, a focused tab shows as bold and underlined on the active
		' tab button, whichever tab raised the event.
		If _isLayoutDirty Then TabButton1(Me.ActiveTabIndex).Font = New Font(TabButton1(Me.ActiveTabIndex).Font, FontStyle.Bold Or FontStyle.Underline)

	End Sub

	Private Sub OnTabFocusLeave(ByVal sender As Object, ByVal e As System.EventArgs)
		' Removes the underline and keeps the bold style of the active tab.
		TabButton1(Me.ActiveTabIndex).Font = New Font(TabButton1(Me.ActiveTabIndex).Font, FontStyle.Bold)
	End Sub

#End Region

#End Region

	Private Sub OnTextboxLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)

		' This static guard holds across calls and blocks re-entry while the text is being
		' rewritten.
		Static _pendingCount As Int32
		Dim Index As Int32 = Array.IndexOf(Me.Textbox1, sender)

		If _pendingCount = 0 Then
			_pendingCount = 1

			Dim TextCurrent As String = Me.Textbox1(Index).Text

			' Only single-line boxes are trimmed; multi-line boxes that accept Return keep their
			' text unchanged.
			If Not Me.Textbox1(Index).AcceptsReturn Then
				Dim Temp1 As String = StringTable.GetString(327846)
				ValueFormatter.TrimText(TextCurrent, Temp1)
				Temp1 = StringTable.GetString(339021)
				ValueFormatter.TrimText(TextCurrent, Temp1)
			End If

			Me.Textbox1(Index).Text = TextCurrent

			_pendingCount = 0

			' The edited text becomes the first paragraph value of the matching control
			' definition, before any key action runs.
			ControlDefs(Index).ParagraphValues(0) = Me.Textbox1(Index).Text
			If ControlDefs(Index).ActionCount > 0 Then
				If CInt(Me.Textbox1(Index).Enabled) <> 0 Then
					Dim Position As Short = CShort(Index)
					' Action code 4 marks a textbox commit. Position is passed so the builder can
					' work on this control's definition.
					SeriesBuilder.HandleKeyAction(4, Position, ControlDefs, Me)
					Index = Position
				End If
			End If

		End If

		' The label refresh runs on every leave, even when the guard skipped the commit above.
		Select Case Me.ProcIdNum
			Case 332, 335, 336, 337, 338
				RefreshResultLabels()
			Case 339, 349, 350, 351
				RefreshLabels()
		End Select

	End Sub

	Private Sub OnDateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

		' Same re-entry guard as OnTextboxLeave, kept separately for the date pickers.
		Static _dateGuard As Int32
		Dim Index As Int32 = Array.IndexOf(Me.DateTime1, sender)

		If _dateGuard = 0 Then
			_dateGuard = 1

			Dim TextCurrent As String = Me.DateTime1(Index).Text
			Me.DateTime1(Index).Text = TextCurrent

			_dateGuard = 0

			' The date is stored as an OLE Automation double, not as text, so code that reads this
			' value gets a number.
			ControlDefs(Index).ParagraphValues(0) = Me.DateTime1(Index).Value.ToOADate()
			If ControlDefs(Index).ActionCount > 0 Then
				If CInt(Me.DateTime1(Index).Enabled) <> 0 Then
					Dim Position As Short = CShort(Index)
					' Action code 19 marks a date commit.
					SeriesBuilder.HandleKeyAction(19, Position, ControlDefs, Me)
					Index = Position
				End If
			End If

		End If

	End Sub

#Region " File Selection "

	''' <summary>
	''' Opens the file-list picker for chosen procedures and textbox positions, starting from the
	''' value already stored in ControlDefs. On OK the chosen file replaces the textbox text; on
	''' cancel the box is left as it was.
	''' </summary>
	Private Sub OnFileBrowseClick(ByVal sender As Object, ByVal e As System.EventArgs)

		Dim ResponseFile As String
		Dim Index As Int32 = Array.IndexOf(Me.Textbox1, sender)
		Dim CleanFile As Int32

		Select Case ProcIdNum
			Case 260
				Select Case Index
					Case 1
						ResponseFile = CStr(ControlDefs(1).ParagraphValues(0))
						CleanFile = 0
						' ResponseFile is passed in with the current value and read back as the
						' selection.
						Dim ListFileCheck As DialogResult = CellWriter.FileListSelect(ResponseFile, CleanFile, DataTypes._FileList.RENLEVO_8)
						If ListFileCheck <> Windows.Forms.DialogResult.OK Then Exit Sub
						' ControlDefs is not written here; OnTextboxLeave copies the textbox text
						' into it.
						Me.Textbox1(Index).Text = ResponseFile
					Case 3
						ResponseFile = CStr(ControlDefs(3).ParagraphValues(0))
						CleanFile = 0
						Dim ListFileCheck As DialogResult = CellWriter.FileListSelect(ResponseFile, CleanFile, DataTypes._FileList.RENLEVO_8)
						If ListFileCheck <> Windows.Forms.DialogResult.OK Then Exit Sub
						Me.Textbox1(Index).Text = ResponseFile
					Case 5
						ResponseFile = CStr(ControlDefs(5).ParagraphValues(0))
						CleanFile = 0
						Dim ListFileCheck As DialogResult = CellWriter.FileListSelect(ResponseFile, CleanFile, DataTypes._FileList.RENLEVO_8)
						If ListFileCheck <> Windows.Forms.DialogResult.OK Then Exit Sub
						Me.Textbox1(Index).Text = ResponseFile

					Case Else
						ResponseFile = ""
				End Select
			Case 397
				Select Case Index
					Case 6
						ResponseFile = CStr(ControlDefs(6).ParagraphValues(0))
						CleanFile = 0
						If CellWriter.FileListSelect(ResponseFile, CleanFile, DataTypes._FileList.RENLEVO_8) = Windows.Forms.DialogResult.OK Then
							Me.Textbox1(Index).Text = ResponseFile
						End If
					Case Else
						ResponseFile = ""
				End Select
			Case 424
				Select Case Index
					Case 6
						ResponseFile = CStr(ControlDefs(6).ParagraphValues(0))
						CleanFile = 0
						If CellWriter.FileListSelect(ResponseFile, CleanFile, DataTypes._FileList.RENLEVO_8) = Windows.Forms.DialogResult.OK Then
							Me.Textbox1(Index).Text = ResponseFile
						End If
					Case Else
						ResponseFile = ""
				End Select
			Case 425
				Select Case Index
					Case 6
						ResponseFile = CStr(ControlDefs(6).ParagraphValues(0))
						CleanFile = 0
						If CellWriter.FileListSelect(ResponseFile, CleanFile, DataTypes._FileList.RENLEVO_8) = Windows.Forms.DialogResult.OK Then
							Me.Textbox1(Index).Text = ResponseFile
						End If
					Case Else
						ResponseFile = ""
				End Select
			Case 426
				Select Case Index
					Case 6
						ResponseFile = CStr(ControlDefs(6).ParagraphValues(0))
						CleanFile = 0
						If CellWriter.FileListSelect(ResponseFile, CleanFile, DataTypes._FileList.RENLEVO_8) = Windows.Forms.DialogResult.OK Then
							Me.Textbox1(Index).Text = ResponseFile
						End If
					Case Else
						ResponseFile = ""
				End Select
		End Select

	End Sub

#End Region

#End Region

End Class
End Namespace
