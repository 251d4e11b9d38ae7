' Builds the panel form's tabbed layout and its per-field controls from the current procedure's
' field definitions. Panel_Init is the entry point: it loads the field definitions and tab
' captions, derives the tab count, removes a spacer caption and remembers where it was, then
' creates a layout panel, curved button panel, tab button and spacer panels for each tab. It then
' sizes the per-field control arrays, computes a tab order from each field's column and vertical
' position, builds every field row, places shrink checkboxes and attaches tooltips.
' ClearTextSelections and AddLabel work on the per-field and per-tab arrays that Panel_Init
' allocates, so they need those arrays in place first.
Imports RENLEVO1
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits Form

#Region "Global variables"
#End Region
#Region "Panel variables"
#End Region

    ''' <summary>
    ''' Walks the 1-based per-field arrays; each field has its own Try, so a missing or failing
    ''' control is skipped and the loop carries on with the next index.
    ''' </summary>
    Private Sub ClearTextSelections()
        '-------------------------------------------------------------------------------
        'ClearTextSelections
        '
        'This prevents spaces from being pasted over selected text.
        '-------------------------------------------------------------------------------
        Dim i As Integer

        For i = 1 To NumFields
            Try
                If Not Textbox1(i) Is Nothing Then
                    If Textbox1(i).Visible Then
                        If Textbox1(i).SelectionLength > 0 Then
                            Textbox1(i).SelectionLength = 0
                        End If
                    End If
                End If
                If Not Combobox1(i) Is Nothing Then
                    If Combobox1(i).Visible Then
                        If Combobox1(i).SelectionLength > 0 Then
                            Combobox1(i).SelectionLength = 0
                        End If
                    End If
                End If

            Catch ex As Exception

            End Try
        Next i

    End Sub

    ''' <summary>
    ''' The order of steps matters: tab captions and count come first, then the tab panels, then the
    ''' field arrays, then the tab order, and only after that are field rows built and positioned.
    ''' </summary>
    Public Sub Panel_Init()
        '-------------------------------------------------------------------------------
        'Panel_Init
        '
        'This routine passes control to the appropriate subroutine.
        '-------------------------------------------------------------------------------
        Dim i, j, ii As Integer
        Dim NumericGroup() As Double
        Dim StringGroup() As Double
        ' When BlankPanel_UsingIDE is nonzero, dispatch and tab counting are skipped, and
        ' everything below uses the values NumFields, ControlDefs and NumTabs already hold.
        If ReportSettings.BlankPanel_UsingIDE = 0 Then
            ButtonMetrics.DispatchRecord(ProcIdNum, NumFields, ControlDefs, ITabCaption, Model)
            If NumFields > 0 Then
                NumTabs = StringSplitter.Tab_NumCalculate(ITabCaption, StringTable.GetString(233995), _tabCaptions)
                ' The tab captions are one hidden string-table entry, which splits into one part;
                ' the fields' tab numbers give the panel's tabs.
                For i = 1 To NumFields
                    ' Field tab numbers are zero-based, so the count is raised to the highest
                    ' TabNumber plus one; fields on tabs 0 and 2 give at least three tabs.
                    If ControlDefs(i).TabNumber + 1 > NumTabs Then NumTabs = ControlDefs(i).TabNumber + 1
                Next i
                ' Preserve keeps the split captions; any added slot holds Nothing, so a tab
                ' without a caption gets a blank button.
                ReDim Preserve _tabCaptions(NumTabs)
                ' One past the last tab means no spacer: the extra 9-pixel offset and the
                ' separator never apply unless a spacer caption is found below.
                _spacerTabIndex = NumTabs + 1
                For i = 1 To NumTabs
                    ' Only the first spacer caption is handled. Captions A, spacer, B with NumTabs
                    ' 3 become A, B with NumTabs 2 and _spacerTabIndex 1, so the separator follows
                    ' tab 1.
                    If _tabCaptions(i) = StringTable.GetString(62892) Then
                        _spacerTabIndex = i - 1
                        NumTabs = NumTabs - 1
                        For j = i To NumTabs
                            _tabCaptions(j) = _tabCaptions(j + 1)
                        Next j
                        Exit For
                    End If
                Next i
                System.Windows.Forms.Application.DoEvents()
                GetCaptionLabel().Text = StringTable.GetString(336941) & ProcIdNum
                GetSubtitleLabel().Text = StringTable.GetString(336964) & ReportSettings.Procs(ProcIdNum).ProcName
            End If
        End If

        ' Tab arrays are 1-based up to NumTabs; index 0 is allocated but never filled.
        ReDim LayoutPanel1(NumTabs), TabButtonPanel1(NumTabs), TabButton1(NumTabs), TabSpacerSilver1(NumTabs),
            TabSpacerSilverInside1(NumTabs), TabSpacerWhite1(NumTabs)

        For j = 1 To NumTabs
            ' Every tab's layout panel fills the same host panel, so the tabs share one area and
            ' clicking one calls OnPanelEnter.
            LayoutPanel1(j) = New PanelNC
            With LayoutPanel1(j)
                .BackColor = Color.Transparent
                .AutoScroll = True
                .Dock = DockStyle.Fill
                GetHostPanel().Controls.Add(LayoutPanel1(j))
                AddHandler .Click, AddressOf OnPanelEnter
            End With

            'The TabButtonPanel takes the place of the GroupBox borders.
            'Surrounds the button and is outside of the LayoutPanel that is around the OptionsPanel
            'OptionsPanel is the full size of the form

            TabButtonPanel1(j) = New PanelCurvedNC
            With TabButtonPanel1(j)
                .Visible = True
                .BackColor = GetCurvedPanelBottom().BackColor
                .BackColor2 = GetCurvedPanelBottom().BackColor2
                ' Tab panels stack one template height plus 2 apart, and tabs after the spacer
                ' move down 9 more; with template Top 10, Height 30, j 3 and spacer 1, Top is 10 +
                ' 32*2 + 9 = 83.
                .Top = GetCurvedPanelBottom().Top + (GetCurvedPanelBottom().Height + 2) * (j - 1) + If(j > _spacerTabIndex, 9, 0)
                .Left = GetCurvedPanelBottom().Left
                .Height = GetCurvedPanelBottom().Height
                .Width = GetCurvedPanelBottom().Width
                .Curvature = GetCurvedPanelBottom().Curvature
                .CurveMode = GetCurvedPanelBottom().CurveMode
                .BorderColor = GetCurvedPanelBottom().BorderColor
                .BorderStyle = BorderStyle.None
            End With

            'Set up the tab buttons
            TabButton1(j) = New ButtonNC
            ' Every tab button copies the template nav button's look; TabStop False keeps keyboard
            ' tabbing off the tab buttons, while TabIndex still records the tab number.
            With TabButton1(j)
                .Text = _tabCaptions(j)
                .TabIndex = j
                .TabStop = False
                .Dock = GetNavButton().Dock
                .Font = GetNavButton().Font
                .TextAlign = GetNavButton().TextAlign
                .AutoSize = GetNavButton().AutoSize
                .BackColor = GetNavButton().BackColor

                .FlatStyle = GetNavButton().FlatStyle
                .FlatAppearance.BorderSize = GetNavButton().FlatAppearance.BorderSize
                .FlatAppearance.BorderColor = GetNavButton().FlatAppearance.BorderColor
                .FlatAppearance.MouseDownBackColor = GetNavButton().FlatAppearance.MouseDownBackColor
                .FlatAppearance.MouseOverBackColor = GetNavButton().FlatAppearance.MouseOverBackColor

                TabButtonPanel1(j).Controls.Add(TabButton1(j))

                AddHandler .MouseDown, AddressOf TabButton_MouseDown
                AddHandler .MouseEnter, AddressOf OnTabHoverEnter
                AddHandler .MouseLeave, AddressOf OnTabHoverLeave
                AddHandler .LostFocus, AddressOf OnTabFocusLeave
                AddHandler .GotFocus, AddressOf OnTabFocusEnter
            End With
            GetHeaderPanel().Controls.Add(TabButtonPanel1(j))
            ' The separator is placed only once, 5 pixels under the panel of the tab at the spacer
            ' index.
            If j = _spacerTabIndex Then
                With _tabSeparator
                    .Height = 1
                    .BackColor = System.Drawing.Color.Silver
                    .Top = TabButtonPanel1(j).Bottom + 5
                    .Width = GetFooterPanel2().Width - 15
                    .Left = TabButton1(j).Left + 5
                End With
                GetHeaderPanel().Controls.Add(_tabSeparator)
            End If
            'The spacer between the tabs is actually three panels: a panel to set the space between the two tabs,
            'the tabs panel, and another panel to set the space between the first tab panel and the
            'layout panel. The reason is that we want the space between tabs to be just like the
            'space between the layout panel and the tabs panel.
            'Add the spacer between the tabs
            'First get the one between the two tabs
            TabSpacerSilverInside1(j) = New PanelNC

            With TabSpacerSilverInside1(j)
                .Visible = True
                .BackColor = GetCurvedPanelLeft().BackColor

                .Dock = DockStyle.Fill
                GetCurvedPanelLeft().Controls.Add(TabSpacerSilver1(j))
            End With

            'Now get the one between the tabs and the layout panel
            TabSpacerSilver1(j) = New PanelNC
            ' Starts hidden; the 1-pixel top and bottom padding leaves a silver edge around the
            ' inside panel docked in it, and its Top lines up with the tab panel, offset by the
            ' footer height and the right panel's top padding.
            With TabSpacerSilver1(j)
                .Visible = False
                .BackColor = System.Drawing.Color.Silver
                .Padding = New Padding(0, 1, 0, 1)
                .Height = TabButtonPanel1(j).Height
                .Width = DpiScaler.ScaleX(25)
                .Top = TabButtonPanel1(j).Top + GetFooterPanel3().Height + GetCurvedPanelRight().Padding.Top
                .Left = DpiScaler.ScaleX(-2)
                .Controls.Add(TabSpacerSilverInside1(j))

                GetCurvedPanelLeft().Controls.Add(TabSpacerSilver1(j))

            End With

            TabSpacerWhite1(j) = New PanelNC
            ' A 1-pixel white strip, hidden at first, brought to the front of the splitter's first
            ' panel so that no sibling covers it.
            With TabSpacerWhite1(j)
                .Visible = False
                .BackColor = System.Drawing.Color.White
                .Height = TabButtonPanel1(j).Height - DpiScaler.ScaleY(2)
                .Width = DpiScaler.ScaleX(1)
                .Top = TabButtonPanel1(j).Top + GetFooterPanel3().Height + DpiScaler.ScaleY(1)
                .Left = DpiScaler.ScaleX(0)
                GetMainSplitter().Panel1.Controls.Add(TabSpacerWhite1(j))
                .BringToFront()
            End With
        Next j

        ' The right panel reaches the bottom of the last tab plus twice its bottom padding; a last
        ' bottom of 120 with padding 4 gives 128, and the preview panel gets 126.
        GetCurvedPanelRight().Height = TabButtonPanel1(NumTabs).Bottom + 2 * GetCurvedPanelRight().Padding.Bottom
        GetPreviewPanel().Height = GetCurvedPanelRight().Height - 2

        GetPreviewPanel().Top = GetCurvedPanelRight().Top + GetFooterPanel3().Height + 1
        GetPreviewPanel().SendToBack()

        ' Reallocating drops any controls the arrays held before; all are indexed by field number
        ' from 1 to NumFields.
        ReDim Textbox1(NumFields), Checkbox1(NumFields), Combobox1(NumFields)
        ReDim HeadingPanel1(NumFields), HeadingPanel2(NumFields)
        ReDim Listbox1(NumFields), CheckedListbox1(NumFields), Picturebox1(NumFields)
        ReDim Label1(NumFields)
        ReDim Button1(NumFields), Button2(NumFields), Button3(NumFields), Button4(NumFields)
        ReDim RadioButton1(NumFields)
        ReDim PanelBlue1(NumFields), SpreadsheetPanel(NumFields), Spreadsheet(NumFields)

        ReDim DateTime1(NumFields)
        ReDim _visibleFieldIndexes(NumFields), NumericGroup(NumFields), StringGroup(NumFields)
        For i = 1 To NumFields
            With ControlDefs(i)
                ' Visible fields exclude types -1 and 6. _visibleFieldIndexes maps a visible
                ' position to its field number, NumericGroup holds the vertical key Top plus
                ' TopOffset and StringGroup holds the column key.
                If .ControlType <> -1 And .ControlType <> 6 Then 'ibuCntrlType is not labelcntrl or radio button
                    _visibleFieldCount = _visibleFieldCount + 1
                    _visibleFieldIndexes(_visibleFieldCount) = i
                    NumericGroup(_visibleFieldCount) = .Top + .TopOffset
                    StringGroup(_visibleFieldCount) = .Column
                End If
            End With
        Next i
        ' Trim the three lists to the visible count so the sorter sees only filled entries.
        ReDim Preserve _visibleFieldIndexes(_visibleFieldCount)
        ReDim Preserve NumericGroup(_visibleFieldCount)
        ReDim Preserve StringGroup(_visibleFieldCount)
        For i = 1 To _visibleFieldCount
            ' For a wrapped field, its parent's column key takes the wrapped field's column, so
            ' both sort in one column; a child in column 3 moves a parent from column 1 to 3. A
            ' parent that is not visible is not changed.
            Select Case Model.KindFor(CType(ControlDefs(_visibleFieldIndexes(i)).ControlType, Enums._ButtonType))
                Case ButtonMetrics.ButtonCategory.Wrapped
                    For j = 1 To _visibleFieldCount
                        If _visibleFieldIndexes(j) = ControlDefs(_visibleFieldIndexes(i)).ParentField Then
                            StringGroup(j) = StringGroup(i)
                            Exit For
                        End If
                    Next j
            End Select
        Next i

        ArraySorter.TabOrderNextPrevious(_visibleFieldCount, StringGroup, NumericGroup, _sortedOrder)
        For i = 1 To Model.BorderWidth
            RestoreIdOrder(Model.Notes(i).Ids)
        Next i

        'Sort the original field numbers into tab order
        For i = 1 To _visibleFieldCount
            ' _sortedOrder gives positions in the visible list; if _sortedOrder(1) is 3 and
            ' _visibleFieldIndexes(3) is 7, field 7 gets TabOrder 1.
            ControlDefs(_visibleFieldIndexes(_sortedOrder(i))).TabOrder = i
        Next i
        For i = 1 To NumFields
            With ControlDefs(i)
                If .ControlType = -1 Then Continue For  'don't build a label control
                ' Tab number is passed one-based to match the tab arrays, and Top is shifted up by
                ' 8; type 6 fields are built here even though they got no tab order.
                BuildFieldRow((.TabNumber + 1), .ControlType, i, .Caption, .Column, .Top - 8, .TopOffset, .Left, .Width)
            End With
        Next i

        For i = 1 To NumFields
            ' Blue backing panels go behind their siblings, while type 29 checkboxes come to the
            ' front so that they stay clickable.
            If Not PanelBlue1(i) Is Nothing Then PanelBlue1(i).SendToBack()
            If ControlDefs(i).ControlType = 29 Then Checkbox1(i).BringToFront()
        Next i

        InitializeNavButtons()

        InitializeAllButtons()

        DpiScaler.FormComboAutoFill(Me, False)

        For i = 1 To NumFields
            ' This runs after the rows and buttons are built, so Button1 positions exist; the
            ' checkbox goes 3 scaled pixels inside the top-right corner of the first child field's
            ' button, and stays put if no field names it as parent.
            If ControlDefs(i).ControlType = 29 Then  '29 is the field type for the Panel button for a plot proc
                For ii = 1 To NumFields
                    If ControlDefs(ii).ParentField = i Then
                        'Set the location of the checkbox (shrink button) to the parameter button (control center)
                        Checkbox1(i).Left = Button1(ii).Right - Checkbox1(i).Width - DpiScaler.ScaleX(3)
                        Checkbox1(i).Top = Button1(ii).Top + DpiScaler.ScaleY(3)
                        Exit For
                    End If
                Next ii
            End If
        Next i
        InitializeTemplateNotes()

        NoteWriter.ToolTipsOnForm(Me)
        ' The tooltip is filled by the helper and then handed back through SetToolTip.
        Dim ToolTips As ToolTip = GetToolTip()
        ToolTipHelper.Panel_SetToolTips(ToolTips, Me)
        SetToolTip(ToolTips)

        SeriesBuilder.ShowWaitCursor()

    End Sub

    ''' <summary>
    ''' Index is the field number into ControlDefs and Label1, and the label is added to
    ''' LayoutPanel1(iTab), so Panel_Init must have created that tab panel first.
    ''' </summary>
    Private Sub AddLabel(ByVal iTab As Integer, ByVal Index As Integer, ByVal ParentCopy As String, ByVal TabIndex As Integer, ByVal j As Integer, ByVal xTop As Integer, ByVal xLeft As Integer)
        '-------------------------------------------------------------------------------
        'AddLabel
        '
        'This routine creates a label.
        '-------------------------------------------------------------------------------
        Dim ButtonCaption As ReportTypes.TextBuffer
        Dim Style As FontStyle
        Style = Nothing
        Label1(Index) = New LabelNC
        With Label1(Index)
            .Font = GetTitleLabel().Font
            SetControlTop(Enums._ButtonType.Label_6, Index, TabIndex, ParentCopy)

            .Left = j
            .Height = 17

            ' Fills the caption text and bold flag from the field definition.
            SeriesBuilder.ParseHeaderInfo(ControlDefs(Index), ButtonCaption)

            ' A ColorNumber of zero leaves the title font's default fore color.
            If ControlDefs(Index).ColorNumber <> 0 Then  'ColorNumber
                .ForeColor = ButtonMetrics.GetStatusColor(ControlDefs(Index).ColorNumber)
            End If

            .Text = ButtonCaption.Caption
            ' Bold is set only when the flag is -1; otherwise Style stays 0, which is
            ' FontStyle.Regular, and the font is rebuilt from the title font with that style.
            If ButtonCaption.Bold = -1 Then Style = FontStyle.Bold
            .Font = New Font(.Font, Style)
            .AutoSize = True

            .Visible = True

            ' An EnabledState of 1 shows the label disabled; every other value leaves it enabled.
            If ControlDefs(Index).EnabledState = 1 Then Label1(Index).Enabled = False

            LayoutPanel1(iTab).Controls.Add(Label1(Index))

        End With
    End Sub

End Class
End Namespace
