' Builds the controls for one field of the panel form from its definition in
' ControlDefs(Current_Item), choosing a control kind by ButtonType. It places them with pixel
' arithmetic from Left1, FirstVariable, FieldWidth and FieldHeight, and adds them to
' LayoutPanel1(DimCount). Kinds include labelled text boxes, combo boxes, a checked list, a date
' picker, a spreadsheet, colour swatches, headings, page buttons and plot buttons. Each control is
' kept in a form-level array slot indexed by Current_Item and wired to shared form handlers. Tab
' order comes from the definition's YLocation, while the vertical position is left to
' SetControlTop, which runs after every branch. A DisabledFlag of 1 disables the item's controls
' in every branch that reads it.
Imports FarPoint.Win.Spread
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lays out one field's controls. DimCount picks the target LayoutPanel1 and Current_Item
    ''' indexes ControlDefs and every control array. Caption and Tab_Order feed AddLabel and
    ''' SetControlTop. Left1 is the row's left edge, and FirstVariable, when nonzero, replaces the
    ''' fixed 280-pixel offset of the input column. FieldHeight and FieldWidth size the main
    ''' control. Left1 is passed ByVal, so the 10-pixel shift made below stays inside this call.
    ''' </summary>
    Private Sub BuildFieldRow(ByVal DimCount As Integer, ByVal ButtonType As Integer, ByVal Current_Item As Integer, ByVal Caption As String, ByVal Tab_Order As Integer, ByVal Left1 As Integer, ByVal FirstVariable As Integer, ByVal FieldHeight As Integer, ByVal FieldWidth As Integer)
        ' ButtonHeight is used only in the Max height calls. The find and side buttons
        ' use literal heights.
        Const ButtonHeight As Integer = 24
        ' Pixel gap between the right edge of a field and its side button. With a shifted Left1 of
        ' 40, FieldWidth 200 and FirstVariable 0, the field spans 320 to 520 and the button starts
        ' at 40 + 200 + 3 + 280 = 523.
        Const ButtonSpacer As Integer = 3
        ' Multiplier that turns the definition's YLocation into a TabIndex, and the amount some
        ' branches subtract from Tab_Order before passing it to AddLabel. YLocation 3 gives the
        ' field TabIndex 60, its first side button 61 and a second one 62, so rows never collide
        ' in tab order.
        Dim Spacing As Integer
        ' Default distance from the shifted Left1 to the input column, used whenever FirstVariable
        ' is 0. A nonzero FirstVariable takes its place, so a caller can align a row's inputs to
        ' its own column.
        Dim ContinuousTermWidth As Integer
        ' Applied twice: it is subtracted once from Left1 before any branch runs, and it also
        ' feeds HorzSpacer.
        Dim AdditionalVariableSpacing As Integer
        ' Assigned only in the 43/44 branch, where it is set to 0 and subtracted from the combo
        ' width and the button position.
        Dim ButtonWidthOffset As Integer
        ' Starts as Regular on every call. Only a parsed BoldFlag of -1 switches it to Bold, so no
        ' branch inherits boldness from an earlier field.
        Dim NewTFont As FontStyle = FontStyle.Regular
        ' Caption data for the branches that draw their own caption instead of calling AddLabel.
        ' Those branches read its Variable_Caption, TextColor and BoldFlag right after passing it
        ' to SeriesBuilder.ParseHeaderInfo.
        Dim CaptionInfo As ReportTypes.TextBuffer
        ' Sheet view created and configured only for ButtonType 101.
        Dim ss As SheetView
        ' Holds the form's tooltip between GetToolTip and SetToolTip in the image-button and
        ' plot-button branches.
        Dim tip As ToolTip

        ' Only the underlined heading of ButtonType 36 reads it, widening that heading beyond
        ' FieldWidth.
        Dim HorzSpacer As Integer

        'Set up overall spacing
        Spacing = 20

        ' With FirstVariable at 0, an input control's Left is the shifted Left1 plus this value.
        ' For example, a Left1 of 60 becomes 50, and the field then starts at 330.
        ContinuousTermWidth = 280

        AdditionalVariableSpacing = 10

        ' Works out to 10 + 5 = 15 pixels. A FieldWidth of 300 therefore gives the ButtonType 36
        ' underline a width of 315.
        HorzSpacer = AdditionalVariableSpacing + 5
        'Shift everything to the left some before applying any additional spacing
        Left1 = Left1 - AdditionalVariableSpacing

        ' Only the first matching Case runs. A ButtonType that matches no Case creates no control
        ' here, but SetControlTop still runs after the Select. Every branch below sees Left1
        ' already reduced by AdditionalVariableSpacing.
        Select Case ButtonType
            ' Multi-line watermark text box with a caption label from AddLabel and a find button
            ' to its right. Types 0, 30 and 99 share this layout exactly.
            Case 0, 30, 99
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)
                ' The watermark text comes from the definition. A control left in this slot from
                ' an earlier call for the same item is replaced in the array, and nothing here
                ' removes it from the panel.
                Textbox1(Current_Item) = New RENLEVO1.TextBoxWatermarkNC(ControlDefs(Current_Item).Variable_Watermark)
                ' Only some branches set Displayed. The text box, combo and checked-list branches
                ' that set it are listed in the overview; for example, the 3/33, 4/41, 7 and 32
                ' branches leave it unchanged.
                ControlDefs(Current_Item).Displayed = 1
                With Textbox1(Current_Item)
                    .Multiline = True
                    .Font = GetSearchTextBox().Font
                    ' Column choice shared by every labelled input in this method. A FirstVariable
                    ' of 0 uses the fixed 280-pixel offset, and any other value is taken as the
                    ' offset itself, so FirstVariable 150 with a shifted Left1 of 40 puts the
                    ' field at 190.
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    ' The height comes from MathHelper.Max with ButtonHeight (24). CInt
                    ' rounds the result, sending a .5 fraction to the nearest even number.
                    .Height = CInt(MathHelper.Max(FieldHeight, ButtonHeight))
                    .Width = FieldWidth
                    ' The control's Tag carries the definition's ButtonName, so code that holds
                    ' only the control can read which definition it belongs to.
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .Visible = True
                    .ScrollBars = ScrollBars.Vertical

                    ' The TabIndex is YLocation times 20. Side buttons add 1 or 2 to the same base
                    ' so they follow their field when tabbing.
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    ' In a single-line If, every statement joined by a colon belongs to the
                    ' condition. Both the disabling and the grey back colour therefore apply only
                    ' when DisabledFlag is 1.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.SystemColors.Control
                    ' The control joins the layout panel only after all its properties are set.
                    ' Its vertical position is still unset at this point and is decided later by
                    ' SetControlTop.
                    LayoutPanel1(DimCount).Controls.Add(Textbox1(Current_Item))
                    ' This handler set matches the one in the 5/13/31/49 branch except for
                    ' TextChanged and DoubleClick. The file-style text boxes of types 3/33, 15 and
                    ' 32 use a different set.
                    AddHandler .TextChanged, AddressOf Me.TextBox_Validated
                    AddHandler .DoubleClick, AddressOf Me.OnFieldChanged
                    AddHandler .Enter, AddressOf OnFieldEntered
                    AddHandler .Leave, AddressOf Me.OnFieldLeaveReset
                    AddHandler .MouseDown, AddressOf Me.OnFieldMouseUp
                    AddHandler .MouseUp, AddressOf OnFieldMouseDown
                End With

                'Add find button
                Button1(Current_Item) = New RENLEVO1.ButtonNC
                ' The find button sits at the field's right edge plus ButtonSpacer, using the same
                ' FirstVariable-or-280 offset as the field. This keeps the two aligned whichever
                ' column rule applies.
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font

                    If FirstVariable = 0 Then
                        ' Worked example: with a shifted Left1 of 40, FieldWidth 200 and
                        ' FirstVariable 0, the button's Left is 40 + 200 + 3 + 280 = 523, three
                        ' pixels right of the field's edge at 520.
                        .Left = Left1 + FieldWidth + ButtonSpacer + ContinuousTermWidth
                    Else
                        .Left = Left1 + FieldWidth + ButtonSpacer + FirstVariable
                    End If

                    ' The button has a fixed 27 by 26 size, independent of FieldHeight, so a
                    ' taller field does not stretch its button.
                    .Width = 27
                    .Height = 26
                    .Visible = True
                    ' Unlike the field, the button's Tag is a fixed number rather than ButtonName.
                    ' The single-line variant of types 5/13/31/49 uses the same number, icon and
                    ' click handler.
                    .Tag = 754
                    ' Adding 1 to the field's TabIndex puts the button directly after its text box
                    ' in tab order.
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        ' Only Enabled is turned off for the button. The grey back colour used for
                        ' disabled fields is not applied to buttons.
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))
                    ' Every icon in this method passes through DpiScaler.ApplyOpacity with the
                    ' arguments 1 and True before it is assigned.
                    .Image = DpiScaler.ApplyOpacity(Icons.Variable_Selection_Button, 1, True)

                    ' HandleButtonClick is shared by the find buttons of many types and by the
                    ' image buttons of types 24/48. The handler can tell them apart only through
                    ' sender and its Tag.
                    AddHandler .Click, AddressOf HandleButtonClick
                End With

            ' Checked list box with four side buttons. Its label is given Tab_Order minus 3 rather
            ' than Tab_Order, shifting the label relative to the list.
            Case 102
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order - 3, Left1, FieldHeight, FieldWidth)
                CheckedListbox1(Current_Item) = New CheckedListBox
                ControlDefs(Current_Item).Displayed = 1
                With CheckedListbox1(Current_Item)
                    ' With IntegralHeight on, the list snaps its height to whole item rows, so the
                    ' shown height can come out less than the value set below.
                    .IntegralHeight = True
                    .MultiColumn = True
                    ' CheckOnClick toggles an item's check on the first click instead of the first
                    ' click only selecting it.
                    .CheckOnClick = True
                    .ScrollAlwaysVisible = False
                    .Font = GetCheckedListBox().Font
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    ' The list is held at least 24 pixels high; for example, a FieldHeight of 18
                    ' becomes 24, while a FieldHeight of 60 is kept.
                    .Height = CInt(MathHelper.Max(FieldHeight, ButtonHeight))
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .Visible = True
                    ' The list gets the base TabIndex, and all four buttons below get base + 1.
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                        .BackColor = System.Drawing.SystemColors.Control
                    End If

                    LayoutPanel1(DimCount).Controls.Add(CheckedListbox1(Current_Item))

                    ' Selection changes reach CheckedListItemChanged. Check-state changes are not
                    ' wired to a separate event here.
                    AddHandler .SelectedIndexChanged, AddressOf CheckedListItemChanged

                End With

                ' All four buttons get the same Left, computed like the find button's, and the
                ' same TabIndex. This method sets no Top for them, so their vertical arrangement
                ' is decided after the Select.
                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)

                    .Font = GetApplyButton().Font

                    If FirstVariable = 0 Then
                        .Left = Left1 + FieldWidth + ButtonSpacer + ContinuousTermWidth
                    Else
                        .Left = Left1 + FieldWidth + ButtonSpacer + FirstVariable
                    End If

                    .Width = 27
                    .Height = 27
                    .Visible = True
                    ' Each of the four buttons gets its own fixed Tag number, which lets the
                    ' buttons be told apart.
                    .Tag = 2346
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))
                    .Image = DpiScaler.ApplyOpacity(Icons.Check_All, 1, True)

                    ' Wired to CheckAllItems, which the icon pairs with checking every entry of
                    ' the list.
                    AddHandler .Click, AddressOf CheckAllItems
                End With

                Button2(Current_Item) = New RENLEVO1.ButtonNC
                With Button2(Current_Item)

                    .Font = GetApplyButton().Font

                    If FirstVariable = 0 Then
                        .Left = Left1 + FieldWidth + ButtonSpacer + ContinuousTermWidth
                    Else
                        .Left = Left1 + FieldWidth + ButtonSpacer + FirstVariable
                    End If

                    .Width = 27
                    .Height = 27
                    .Visible = True
                    .Tag = 2347
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button2(Current_Item))
                    .Image = DpiScaler.ApplyOpacity(Icons.Uncheck_All, 1, True)

                    ' Wired to UncheckAllItems, which the icon pairs with clearing every entry of
                    ' the list.
                    AddHandler .Click, AddressOf UncheckAllItems
                End With

                Button3(Current_Item) = New RENLEVO1.ButtonNC
                With Button3(Current_Item)

                    .Font = GetApplyButton().Font

                    If FirstVariable = 0 Then
                        .Left = Left1 + FieldWidth + ButtonSpacer + ContinuousTermWidth
                    Else
                        .Left = Left1 + FieldWidth + ButtonSpacer + FirstVariable
                    End If

                    .Width = 27
                    .Height = 26
                    .Visible = True
                    .Tag = 2348
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button3(Current_Item))
                    .Image = DpiScaler.ApplyOpacity(Icons.Variable_Up, 1, True)

                    ' Wired to SetSelectedItemsChecked, which the name and icon pair with checking
                    ' the selected entries.
                    AddHandler .Click, AddressOf SetSelectedItemsChecked
                End With

                Button4(Current_Item) = New RENLEVO1.ButtonNC
                With Button4(Current_Item)
                    .Font = GetApplyButton().Font

                    If FirstVariable = 0 Then
                        .Left = Left1 + FieldWidth + ButtonSpacer + ContinuousTermWidth
                    Else
                        .Left = Left1 + FieldWidth + ButtonSpacer + FirstVariable
                    End If

                    .Width = 27
                    .Height = 26
                    .Visible = True
                    .Tag = 2349
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button4(Current_Item))
                    .Image = DpiScaler.ApplyOpacity(Icons.Variable_Down, 1, True)

                    ' Wired to SetSelectedItemsUnchecked, the counterpart of the previous button
                    ' for clearing the selected entries.
                    AddHandler .Click, AddressOf SetSelectedItemsUnchecked
                End With

            ' Fixed-choice combo box with a label. Types 1, 40 and 42 share this branch.
            Case 1, 40, 42
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)

                ControlDefs(Current_Item).Displayed = 1
                Combobox1(Current_Item) = New RENLEVO1.ComboBoxNC
                With Combobox1(Current_Item)
                    .Font = GetFilterComboBox().Font
                    ' DropDownList lets the user only pick an existing item, not type text. That
                    ' is why this branch listens to SelectedIndexChanged while the editable combos
                    ' of 4/41, 43/44 and 45 listen to TextChanged.
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    ' Combo height is not run through the 24-pixel minimum the text boxes use. A
                    ' standard ComboBox also sizes itself to its font, so this value may not be
                    ' the height that shows.
                    .Height = FieldHeight
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .Visible = True
                    ' Same single-line If as elsewhere: disabling and the system Control back
                    ' colour both depend on DisabledFlag.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.SystemColors.Control
                    LayoutPanel1(DimCount).Controls.Add(Combobox1(Current_Item))

                    AddHandler .SelectedIndexChanged, AddressOf OnComboChanged
                End With
                ' Runs after the combo is on the panel and its handler is attached. If the setup
                ' changes the selection, OnComboChanged already receives that event.
                Call ProgressReporter.SetupAutoCompleteCombobox(Combobox1(Current_Item), ControlDefs(Current_Item).Connect_With_START_BUTTON)

            ' Same combo as types 1/40/42, plus a bold label and a full-width coloured band behind
            ' the row.
            Case 100
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)

                ' AddLabel must run first because this restyles the Label1 slot it fills. The
                ' label's font is the title label's font in bold, and its back colour matches
                ' panel A so it blends with the band.
                Label1(Current_Item).Font = New Font(GetTitleLabel().Font, FontStyle.Bold)
                Label1(Current_Item).BackColor = GetPanelA().BackColor
                ControlDefs(Current_Item).Displayed = 1
                Combobox1(Current_Item) = New RENLEVO1.ComboBoxNC
                With Combobox1(Current_Item)
                    .Font = GetFilterComboBox().Font
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    .Height = FieldHeight
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .Visible = True
                    ' A disabled combo here takes panel A's back colour instead of the system
                    ' Control colour the other combos use, so it stays in keeping with the band.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = GetPanelA().BackColor
                    LayoutPanel1(DimCount).Controls.Add(Combobox1(Current_Item))

                    AddHandler .SelectedIndexChanged, AddressOf OnComboChanged
                End With
                Call ProgressReporter.SetupAutoCompleteCombobox(Combobox1(Current_Item), ControlDefs(Current_Item).Connect_With_START_BUTTON)

                'Add the blue background panel
                PanelBlue1(Current_Item) = New RENLEVO1.PanelNC
                ' The band is created after the label and combo, and its height is FieldHeight.
                ' Dock Top stretches it across the whole width of LayoutPanel1(DimCount), whatever
                ' Left1 says.
                With PanelBlue1(Current_Item)
                    .BackColor = GetPanelA().BackColor
                    .Dock = DockStyle.Top
                    .Height = FieldHeight
                    LayoutPanel1(DimCount).Controls.Add(PanelBlue1(Current_Item))

                End With

            ' Stand-alone check box. It draws its own parsed caption, so AddLabel is not called.
            Case 2
                Checkbox1(Current_Item) = New RENLEVO1.CheckBoxNC
                With Checkbox1(Current_Item)
                    .Font = GetEnabledCheckBox().Font
                    .Left = Left1
                    .Width = FieldWidth
                    ' Everything read next from CaptionInfo comes from this call, which the same
                    ' pattern repeats in every self-captioned branch.
                    Call SeriesBuilder.ParseHeaderInfo(ControlDefs(Current_Item), CaptionInfo)
                    .Text = CaptionInfo.Variable_Caption
                    .Tag = ControlDefs(Current_Item).ButtonName
                    ' TextColor indexes ReportSettings.TextColors, and the stored integer is
                    ' turned into a Color with FromArgb.
                    .ForeColor = Color.FromArgb(ReportSettings.TextColors(CaptionInfo.TextColor))
                    .BackColor = Color.Transparent
                    If CaptionInfo.BoldFlag = -1 Then NewTFont = FontStyle.Bold
                    ' Rebuilding the font keeps the check-box font's family and size and swaps
                    ' only the style. It is either Regular or Bold per the parsed flag.
                    .Font = New Font(.Font, NewTFont)
                    .AutoSize = True
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    ' A disabled check box gets a fixed ARGB back colour in place of Transparent.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.Color.FromArgb(&H8000000F)
                    LayoutPanel1(DimCount).Controls.Add(Checkbox1(Current_Item))

                    ' CheckBox_CheckStateChanged serves the check boxes of types 2, 29, 14/21 and
                    ' 38 alike.
                    AddHandler .CheckStateChanged, AddressOf CheckBox_CheckStateChanged
                End With

            ' Check box drawn as a push button, showing an image with optional text.
            Case 29
                Checkbox1(Current_Item) = New RENLEVO1.CheckBoxNC
                With Checkbox1(Current_Item)
                    .Appearance = Appearance.Button
                    .Font = GetEnabledCheckBox().Font
                    .ImageAlign = ContentAlignment.MiddleCenter
                    .TextAlign = ContentAlignment.MiddleCenter
                    ' It starts with the Checkbox_False icon. No other image is assigned in this
                    ' method.
                    .Image = DpiScaler.ApplyOpacity(Icons.Checkbox_False, 1, True)
                    .Left = Left1
                    .Width = FieldWidth
                    Call SeriesBuilder.ParseHeaderInfo(ControlDefs(Current_Item), CaptionInfo)
                    .Text = CaptionInfo.Variable_Caption
                    ' With caption text, the image sits before it. With an empty caption, the
                    ' image is overlaid and centred, so a text-less toggle shows just the icon.
                    If .Text <> "" Then
                        .TextImageRelation = TextImageRelation.ImageBeforeText
                    Else
                        .TextImageRelation = TextImageRelation.Overlay
                    End If
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .ForeColor = Color.FromArgb(ReportSettings.TextColors(CaptionInfo.TextColor))
                    .BackColor = Color.Transparent
                    If CaptionInfo.BoldFlag = -1 Then NewTFont = FontStyle.Bold
                    .Font = New Font(.Font, NewTFont)
                    .AutoSize = True
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.Color.FromArgb(&H8000000F)
                    LayoutPanel1(DimCount).Controls.Add(Checkbox1(Current_Item))

                    AddHandler .CheckStateChanged, AddressOf CheckBox_CheckStateChanged
                End With

            ' Labelled text box without a find button. Type 33 adds a vertical scroll bar and type
            ' 3 has none.
            Case 3, 33
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)

                Textbox1(Current_Item) = New RENLEVO1.TextBoxNC
                With Textbox1(Current_Item)
                    ' Read-only boxes get a near-white back colour. If DisabledFlag is also 1, the
                    ' later line replaces it with the system Control colour, so disabled wins.
                    If ControlDefs(Current_Item).ReadOnly_Flag = 1 Then
                        .ReadOnly = True
                        .BackColor = System.Drawing.Color.FromArgb(251, 251, 251)
                    End If
                    If ControlDefs(Current_Item).Allow_A_Space = 1 Then
                        ' In a multi-line box, AcceptsReturn makes Enter insert a new line instead
                        ' of pressing the form's accept button.
                        .AcceptsReturn = True
                    End If
                    .Multiline = True
                    .Font = GetSearchTextBox().Font
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    .Height = CInt(MathHelper.Max(FieldHeight, ButtonHeight))
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .Visible = True

                    ' The only difference between the two types sharing this branch is whether a
                    ' vertical scroll bar is shown.
                    If ButtonType = 33 Then
                        .ScrollBars = ScrollBars.Vertical
                    Else
                        .ScrollBars = ScrollBars.None
                    End If

                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.SystemColors.Control
                    LayoutPanel1(DimCount).Controls.Add(Textbox1(Current_Item))

                    ' This handler set is shared with types 15 and 32, and the TextChanged and
                    ' DoubleClick pair also with 8 to 12.
                    AddHandler .TextChanged, AddressOf Me.OnTextboxLeave
                    AddHandler .DoubleClick, AddressOf Me.OnFileBrowseClick
                    AddHandler .Enter, AddressOf OnFieldFocused
                    AddHandler .Leave, AddressOf Me.OnFieldDeselected
                    AddHandler .MouseDown, AddressOf Me.OnFieldPointerUp
                    AddHandler .MouseUp, AddressOf OnFieldPointerDown
                End With

            ' Labelled date picker in the short date format, placed in the same input column as
            ' the text fields.
            Case 98
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)
                DateTime1(Current_Item) = New DateTimePicker

                With DateTime1(Current_Item)
                    ' For the picker, ReadOnly_Flag only changes the back colour here. No ReadOnly
                    ' property is set on it.
                    If ControlDefs(Current_Item).ReadOnly_Flag = 1 Then .BackColor = System.Drawing.Color.FromArgb(251, 251, 251)
                    .Font = GetSearchTextBox().Font
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    .Height = CInt(MathHelper.Max(FieldHeight, ButtonHeight))
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .Visible = True
                    .Format = DateTimePickerFormat.[Short]
                    ' DisabledFlag is tested after ReadOnly_Flag, so its fixed ARGB colour
                    ' replaces the read-only colour when both apply.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.Color.FromArgb(&H8000000F)
                    LayoutPanel1(DimCount).Controls.Add(DateTime1(Current_Item))
                    ' Date edits reach OnDateChanged through the picker's TextChanged event.
                    AddHandler .TextChanged, AddressOf OnDateChanged
                End With

            ' Spreadsheet field: a FarPoint FpSpread with one sheet, framed by a bordered panel,
            ' plus an apply button anchored to its bottom-right side.
            Case 101

                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)

                Spreadsheet(Current_Item) = New FpSpread
                ss = New SheetView
                With Spreadsheet(Current_Item)
                    ' Form-level state: after this call _activeIndex holds the item number of the
                    ' most recently built spreadsheet.
                    _activeIndex = Current_Item
                    .Tag = ControlDefs(Current_Item).ButtonName

                    ' Dock Fill makes the spread take the full size of the bordered panel built
                    ' below. The panel's Left, Height and Width are what position and size the
                    ' grid.
                    .Dock = System.Windows.Forms.DockStyle.Fill
                    .ContextMenuStrip = GetContextMenuStrip()

                    .Font = New System.Drawing.Font(StringTable.GetString(261), 7.6!)
                    ' The sheet is added before the generic setup runs, so that setup already sees
                    ' it.
                    .Sheets.Add(ss)

                    AddHandler .GotFocus, AddressOf SpreadEnter
                    AddHandler .LostFocus, AddressOf SpreadLeave
                    AddHandler .EditChange, AddressOf EditorNotified
                    AddHandler .EditModeOn, AddressOf EditStarted
                    AddHandler .EditModeOff, AddressOf ClearEditValue
                    AddHandler .ColumnWidthChanged, AddressOf ColumnWidthChanged
                End With

                ' Generic setup runs before ConfigureSheet, so the item-specific configuration is
                ' applied last and takes effect wherever the two set the same thing.
                CellWriter.SetupGenericSpreadsheet(Spreadsheet(Current_Item), False)

                With ss
                    ConfigureSheet(Current_Item, ss)
                    ' The sheet carries the same ButtonName Tag as the spread, so a handler that
                    ' gets only the sheet can still find its definition.
                    .Tag = ControlDefs(Current_Item).ButtonName
                    ' Cell edits are reported through the sheet's CellChanged, while focus,
                    ' edit-mode and column-width events are wired on the spread itself.
                    AddHandler .CellChanged, AddressOf SheetCellChanged
                End With

                ' The bordered panel takes the position and size the other input fields get
                ' directly, including the 24-pixel minimum height.
                SpreadsheetPanel(Current_Item) = New RENLEVO1.PanelBlueBorder
                With SpreadsheetPanel(Current_Item)
                    .Dock = DockStyle.None
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    .Height = CInt(MathHelper.Max(FieldHeight, ButtonHeight))
                    .Width = FieldWidth
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .Visible = True

                End With

                ' The spread goes inside the frame, and then the frame goes onto the layout panel.
                ' The grid is reached through SpreadsheetPanel, not directly from LayoutPanel1.
                SpreadsheetPanel(Current_Item).Controls.Add(Spreadsheet(Current_Item))
                LayoutPanel1(DimCount).Controls.Add(SpreadsheetPanel(Current_Item))

                ' Assigned after the spread is placed, using the renderer held by DataTypes.
                Spreadsheet(Current_Item).FocusRenderer = DataTypes.FocusRenderer

                ' A 100-wide button whose right edge lines up with the grid's right edge.
                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font

                    .Width = 100
                    .Height = 26

                    If FirstVariable = 0 Then
                        ' Worked example: with a shifted Left1 of 40, FieldWidth 300 and
                        ' FirstVariable 0, the grid spans 320 to 620. The button's Left is 40 +
                        ' 300 + 3 + 280 - 100 - 2 = 521, so its right edge is at 621.
                        .Left = Left1 + FieldWidth + ButtonSpacer + ContinuousTermWidth - .Width - 2
                    Else
                        .Left = Left1 + FieldWidth + ButtonSpacer + FirstVariable - .Width - 2
                    End If

                    .Visible = True
                    .Tag = 2298
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1
                    ' The caption comes from the string table by id, as other fixed texts in this
                    ' method do.
                    .Text = StringTable.GetString(336977)
                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    ' ApplyButtonClick handles the click, and the button's Tag is a fixed number.
                    AddHandler .Click, AddressOf ApplyButtonClick
                End With

            ' Editable combo box with a label. Without DropDownList the user may type, and changes
            ' reach ComboBox_TextChanged. Displayed is not set here.
            Case 4, 41

                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)

                Combobox1(Current_Item) = New RENLEVO1.ComboBoxNC
                With Combobox1(Current_Item)
                    .Font = GetFilterComboBox().Font
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    .Height = FieldHeight
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .Visible = True
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.SystemColors.Control
                    LayoutPanel1(DimCount).Controls.Add(Combobox1(Current_Item))

                    AddHandler .TextChanged, AddressOf ComboBox_TextChanged
                End With

                ' The same auto-complete setup as the fixed-choice combos, fed by the definition's
                ' Connect_With_START_BUTTON.
                Call ProgressReporter.SetupAutoCompleteCombobox(Combobox1(Current_Item), ControlDefs(Current_Item).Connect_With_START_BUTTON)

            ' Single-line watermark text box with a find button, identical in layout to types
            ' 0/30/99 apart from Multiline. Type 13 also gets a hidden extra button.
            Case 5, 13, 31, 49
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)

                Textbox1(Current_Item) = New RENLEVO1.TextBoxWatermarkNC(ControlDefs(Current_Item).Variable_Watermark)
                ControlDefs(Current_Item).Displayed = 1

                With Textbox1(Current_Item)
                    ' Single-line mode means Enter and scroll bars don't apply. A standard TextBox
                    ' in this mode also sizes its height to its font.
                    .Multiline = False
                    .Font = GetSearchTextBox().Font
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    .Height = CInt(MathHelper.Max(FieldHeight, ButtonHeight))
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.SystemColors.Control
                    LayoutPanel1(DimCount).Controls.Add(Textbox1(Current_Item))

                    ' TextChanged and DoubleClick go to different handlers than the multi-line
                    ' variant's. Enter, Leave and the mouse events share that variant's handlers.
                    AddHandler .TextChanged, AddressOf Me.OnVariableFieldTextChanged
                    AddHandler .DoubleClick, AddressOf Me.OnFieldActivated
                    AddHandler .Enter, AddressOf OnFieldEntered
                    AddHandler .Leave, AddressOf Me.OnFieldLeaveReset
                    AddHandler .MouseDown, AddressOf Me.OnFieldMouseUp
                    AddHandler .MouseUp, AddressOf OnFieldMouseDown
                End With

                'Add find button
                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font

                    If FirstVariable = 0 Then
                        .Left = Left1 + FieldWidth + ButtonSpacer + ContinuousTermWidth
                    Else
                        .Left = Left1 + FieldWidth + ButtonSpacer + FirstVariable
                    End If

                    .Width = 27
                    .Height = 26
                    .Visible = True
                    .Tag = 754
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1
                    ' Here the icon is set before the button joins the panel, the reverse of the
                    ' multi-line variant. The result is the same image.
                    .Image = DpiScaler.ApplyOpacity(Icons.Variable_Selection_Button, 1, True)
                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    AddHandler .Click, AddressOf HandleButtonClick
                End With

                ' Only type 13 gets this second button.
                If ButtonType = 13 Then
                    Button2(Current_Item) = New RENLEVO1.ButtonNC
                    With Button2(Current_Item)
                        .Font = GetApplyButton().Font
                        ' Its Left is Left1 + FieldWidth + 29 with no column offset, unlike the
                        ' field and find button. It is created with Visible False, and nothing in
                        ' this method shows it.
                        .Left = Left1 + FieldWidth + 29
                        .Width = 21
                        .Height = 21
                        .Visible = False
                        .Tag = 775
                        ' Uses TabIndex base + 2, after the find button at base + 1.
                        .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 2

                        'Disable button if disabled flag is set.
                        If ControlDefs(Current_Item).DisabledFlag = 1 Then
                            .Enabled = False
                        End If

                        LayoutPanel1(DimCount).Controls.Add(Button2(Current_Item))

                        ' Its fixed Tag matches the side button of type 15, and both go to
                        ' OnButtonClicked.
                        AddHandler .Click, AddressOf OnButtonClicked
                    End With
                End If

            ' Caption-only label with no input, drawn from the parsed caption. Types 6 and 27 are
            ' built alike.
            Case 6, 27
                Label1(Current_Item) = New RENLEVO1.LabelNC
                With Label1(Current_Item)
                    .Font = GetTitleLabel().Font
                    .Left = Left1
                    ' Height 17 is set first, but AutoSize turns on a few lines later and then
                    ' decides the final size from the text and font.
                    .Height = 17
                    Call SeriesBuilder.ParseHeaderInfo(ControlDefs(Current_Item), CaptionInfo)
                    ' A StatusColor of 0 keeps the title label's colour, and any other value is
                    ' mapped to a colour by ButtonMetrics.GetStatusColor.
                    If ControlDefs(Current_Item).StatusColor <> 0 Then
                        .ForeColor = ButtonMetrics.GetStatusColor(ControlDefs(Current_Item).StatusColor)
                    End If
                    .Text = CaptionInfo.Variable_Caption
                    If CaptionInfo.BoldFlag = -1 Then NewTFont = FontStyle.Bold
                    .Font = New Font(.Font, NewTFont)
                    .AutoSize = True
                    .Visible = True
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        ' A disabled label is only greyed out, and no back colour is set for it.
                        Label1(Current_Item).Enabled = False
                    End If
                    LayoutPanel1(DimCount).Controls.Add(Label1(Current_Item))

                    ' Names that are empty are skipped. Otherwise the first three characters of
                    ' ButtonName, or the whole name if it is shorter, are compared with a
                    ' string-table entry.
                    If ControlDefs(Current_Item).ButtonName > "" Then
                        If Mid(ControlDefs(Current_Item).ButtonName, 1, 3) = StringTable.GetString(38301) Then
                            ' A matching label takes panel A's colour and is brought to the front,
                            ' so it draws over any sibling it overlaps in the layout panel.
                            Label1(Current_Item).BackColor = GetPanelA().BackColor
                            .BringToFront()
                        End If
                    End If
                End With

            ' Labelled multi-line text box with no button and only a TextChanged handler,
            ' OnFieldTrimmed.
            Case 7
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)

                Textbox1(Current_Item) = New RENLEVO1.TextBoxNC

                With Textbox1(Current_Item)
                    .Multiline = True
                    .Font = GetSearchTextBox().Font
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    .Height = CInt(MathHelper.Max(FieldHeight, ButtonHeight))
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .Visible = True
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.SystemColors.Control
                    LayoutPanel1(DimCount).Controls.Add(Textbox1(Current_Item))

                    AddHandler .TextChanged, AddressOf Me.OnFieldTrimmed
                End With

            ' Small-field layout for types 8 to 12. The text box sits at Left1 itself with no
            ' column offset, and the label is moved 3 pixels left and given Tab_Order minus 20.
            ' For example, a Tab_Order of 100 reaches AddLabel as 80.
            Case 8, 9, 10, 11, 12

                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order - Spacing, Left1 - 3, FieldHeight, FieldWidth)

                Textbox1(Current_Item) = New RENLEVO1.TextBoxNC
                With Textbox1(Current_Item)
                    .Multiline = True
                    .Font = GetSearchTextBox().Font
                    .Left = Left1
                    .Height = CInt(MathHelper.Max(FieldHeight, ButtonHeight))
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .Visible = True
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.SystemColors.Control
                    LayoutPanel1(DimCount).Controls.Add(Textbox1(Current_Item))

                    AddHandler .TextChanged, AddressOf Me.OnTextboxLeave
                    AddHandler .DoubleClick, AddressOf Me.OnFileBrowseClick
                End With

                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font
                    ' A 21 by 21 button placed 4 pixels right of the field's right edge, so a
                    ' FieldWidth of 120 at Left1 40 puts it at 164.
                    .Left = Left1 + FieldWidth + 4
                    .Width = 21
                    .Height = 21
                    .Visible = True
                    ' This fixed Tag number differs from the find buttons', though the click still
                    ' goes to HandleButtonClick.
                    .Tag = 228
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    AddHandler .Click, AddressOf HandleButtonClick
                End With

            ' Check box paired with a colour swatch and a swatch button. The check box and the
            ' swatch both start at Left1.
            Case 14, 21
                Checkbox1(Current_Item) = New RENLEVO1.CheckBoxNC
                With Checkbox1(Current_Item)
                    .Font = GetEnabledCheckBox().Font
                    .Left = Left1
                    .Height = 16
                    .Width = FieldWidth
                    Call SeriesBuilder.ParseHeaderInfo(ControlDefs(Current_Item), CaptionInfo)
                    .Text = CaptionInfo.Variable_Caption
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .ForeColor = Color.FromArgb(ReportSettings.TextColors(CaptionInfo.TextColor))
                    If CaptionInfo.BoldFlag = -1 Then NewTFont = FontStyle.Bold
                    .Font = New Font(.Font, NewTFont)
                    ' AutoSize turns on after Height and Width are set, so the check box's final
                    ' size comes from its caption and font.
                    .AutoSize = True
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.Color.FromArgb(&H8000000F)
                    LayoutPanel1(DimCount).Controls.Add(Checkbox1(Current_Item))

                    AddHandler .CheckStateChanged, AddressOf CheckBox_CheckStateChanged
                End With

                Picturebox1(Current_Item) = New RENLEVO1.PictureBoxNC
                With Picturebox1(Current_Item)
                    .Font = GetPictureBox().Font
                    ' The swatch gets a fixed Tag number rather than ButtonName, the same number
                    ' the swatches of types 19, 20 and 38 use. Types 23, 34 and 39 use it only
                    ' when ButtonName is empty.
                    .Tag = 777
                    .Left = Left1
                    .Height = 24
                    .Width = 36
                    .Visible = True
                    ' Swatches are not disabled by DisabledFlag anywhere in this method. Only
                    ' their buttons are.
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1
                    ' Each swatch type starts with its own fixed colour. Nothing in this method
                    ' reads the definition to choose it.
                    .BackColor = Color.Firebrick

                    LayoutPanel1(DimCount).Controls.Add(Picturebox1(Current_Item))

                    AddHandler .Click, AddressOf PictureBox_Click
                End With

                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font
                    ' The swatch is 36 wide at Left1, so a button at Left1 + 40 leaves a 4-pixel
                    ' gap. Types 23 and 38 use the same swatch width.
                    .Left = Left1 + 40
                    .Width = 21
                    .Height = 21
                    .Visible = True
                    .Tag = 778
                    ' Base + 2, since the swatch took base + 1 and the check box the base.
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 2

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    ' ColorButton_Click serves every swatch button in this method, from types
                    ' 14/21, 16, 18, 19, 20, 23, 38 and 39.
                    AddHandler .Click, AddressOf ColorButton_Click
                End With

            ' Text box at Left1 with a side button 4 pixels past its right edge. The label uses
            ' the small-field offsets: Tab_Order minus 20 and Left1 minus 3.
            Case 15
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order - Spacing, Left1 - 3, FieldHeight, FieldWidth)

                Textbox1(Current_Item) = New RENLEVO1.TextBoxNC
                ControlDefs(Current_Item).Displayed = 1
                With Textbox1(Current_Item)
                    .Multiline = True
                    .Font = GetSearchTextBox().Font
                    .Left = Left1
                    .Height = CInt(MathHelper.Max(FieldHeight, ButtonHeight))
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.SystemColors.Control
                    LayoutPanel1(DimCount).Controls.Add(Textbox1(Current_Item))

                    ' The same handler set as types 3/33 and 32.
                    AddHandler .TextChanged, AddressOf Me.OnTextboxLeave
                    AddHandler .DoubleClick, AddressOf Me.OnFileBrowseClick
                    AddHandler .Enter, AddressOf OnFieldFocused
                    AddHandler .Leave, AddressOf Me.OnFieldDeselected
                    AddHandler .MouseDown, AddressOf Me.OnFieldPointerUp
                    AddHandler .MouseUp, AddressOf OnFieldPointerDown
                End With

                Button2(Current_Item) = New RENLEVO1.ButtonNC
                With Button2(Current_Item)
                    .Font = GetApplyButton().Font
                    .Left = Left1 + FieldWidth + 4
                    .Width = 21
                    .Height = 21
                    .Visible = True
                    ' This fixed Tag number is shared with type 13's hidden button, and both go to
                    ' OnButtonClicked.
                    .Tag = 775
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button2(Current_Item))

                    AddHandler .Click, AddressOf OnButtonClicked
                End With

            ' Labelled swatch 31 pixels square with a button 36 pixels right of Left1, leaving a
            ' 5-pixel gap. Both take ButtonName as their Tag.
            Case 16
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1 - 3, FieldHeight, FieldWidth)

                Picturebox1(Current_Item) = New RENLEVO1.PictureBoxNC
                With Picturebox1(Current_Item)
                    .Font = GetPictureBox().Font
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .Left = Left1
                    .Height = 31
                    .Width = 31
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .BackColor = Color.HotPink

                    LayoutPanel1(DimCount).Controls.Add(Picturebox1(Current_Item))

                    AddHandler .Click, AddressOf PictureBox_Click
                End With

                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font
                    .Left = Left1 + 36
                    .Width = 21
                    .Height = 21
                    .Visible = True
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    AddHandler .Click, AddressOf ColorButton_Click
                End With

            ' Stand-alone command button, 29 high and FieldWidth wide, with no label. Its text,
            ' colour and weight come from the parsed caption.
            Case 17
                Button2(Current_Item) = New RENLEVO1.ButtonNC

                With Button2(Current_Item)
                    .Font = GetApplyButton().Font
                    .Left = Left1
                    .Height = 29
                    .Width = FieldWidth

                    .Text = Caption
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .Visible = True
                    Call SeriesBuilder.ParseHeaderInfo(ControlDefs(Current_Item), CaptionInfo)
                    ' The parsed caption replaces the text set from the Caption argument, so that
                    ' argument's text does not remain on the button.
                    .Text = CaptionInfo.Variable_Caption

                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .ForeColor = Color.FromArgb(ReportSettings.TextColors(CaptionInfo.TextColor))
                    If CaptionInfo.BoldFlag = -1 Then NewTFont = FontStyle.Bold
                    ' A disabled definition is not checked in this branch, so the button stays
                    ' enabled whatever DisabledFlag holds.
                    .Font = New Font(.Font, NewTFont)
                    LayoutPanel1(DimCount).Controls.Add(Button2(Current_Item))
                    AddHandler .Click, AddressOf OnButtonClicked
                End With

            ' Labelled 42 by 25 swatch with a button at Left1 + 46, leaving 4 pixels between them.
            ' The swatch takes ButtonName as its Tag.
            Case 18
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1 - 3, FieldHeight, FieldWidth)

                Picturebox1(Current_Item) = New RENLEVO1.PictureBoxNC
                With Picturebox1(Current_Item)
                    .Font = GetPictureBox().Font
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .Left = Left1
                    .Height = 25
                    .Width = 42
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .BackColor = Color.DarkGreen

                    LayoutPanel1(DimCount).Controls.Add(Picturebox1(Current_Item))

                    AddHandler .Click, AddressOf PictureBox_Click
                End With

                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font
                    .Left = Left1 + 46
                    .Width = 21
                    .Height = 21
                    .Visible = True
                    .Tag = 778
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    AddHandler .Click, AddressOf ColorButton_Click
                End With

            ' Same 42 by 25 swatch and button layout as type 18, but with a fixed swatch Tag and a
            ' different starting colour.
            Case 19
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1 - 3, FieldHeight, FieldWidth)

                Picturebox1(Current_Item) = New RENLEVO1.PictureBoxNC
                With Picturebox1(Current_Item)
                    .Font = GetPictureBox().Font
                    .Tag = 777
                    .Left = Left1
                    .Height = 25
                    .Width = 42
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .BackColor = Color.DodgerBlue

                    LayoutPanel1(DimCount).Controls.Add(Picturebox1(Current_Item))

                    AddHandler .Click, AddressOf PictureBox_Click
                End With

                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font
                    .Left = Left1 + 46
                    .Width = 21
                    .Height = 21
                    .Visible = True
                    .Tag = 778
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    AddHandler .Click, AddressOf ColorButton_Click
                End With

            ' Builds the same controls, sizes, Tags and starting colour as type 19.
            Case 20
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1 - 3, FieldHeight, FieldWidth)

                Picturebox1(Current_Item) = New RENLEVO1.PictureBoxNC
                With Picturebox1(Current_Item)
                    .Font = GetPictureBox().Font
                    .Tag = 777
                    .Left = Left1
                    .Height = 25
                    .Width = 42
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .BackColor = Color.DodgerBlue

                    LayoutPanel1(DimCount).Controls.Add(Picturebox1(Current_Item))

                    AddHandler .Click, AddressOf PictureBox_Click
                End With

                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font
                    .Left = Left1 + 46
                    .Width = 21
                    .Height = 21
                    .Visible = True
                    .Tag = 778
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    AddHandler .Click, AddressOf ColorButton_Click
                End With

            ' Matched but builds nothing, so the Select ends and only SetControlTop runs for this
            ' type.
            Case 22

            ' Labelled 36 by 24 swatch with a button at Left1 + 40.
            Case 23
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1 - 3, FieldHeight, FieldWidth)

                Picturebox1(Current_Item) = New RENLEVO1.PictureBoxNC
                With Picturebox1(Current_Item)
                    .Font = GetPictureBox().Font
                    ' An empty ButtonName falls back to the fixed swatch Tag, and any other name
                    ' becomes the Tag itself.
                    If ControlDefs(Current_Item).ButtonName = "" Then
                        .Tag = 777
                    Else
                        .Tag = ControlDefs(Current_Item).ButtonName
                    End If
                    .Left = Left1
                    .Height = 24
                    .Width = 36
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .BackColor = Color.Brown

                    LayoutPanel1(DimCount).Controls.Add(Picturebox1(Current_Item))

                    AddHandler .Click, AddressOf PictureBox_Click
                End With

                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font
                    .Left = Left1 + 40
                    .Width = 21
                    .Height = 21
                    .Visible = True
                    .Tag = 778
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    AddHandler .Click, AddressOf ColorButton_Click
                End With

            ' Image button sized by FieldWidth and FieldHeight with no label. Its icon is chosen
            ' by matching the definition's ButtonCaption against string-table entries.
            Case 24, 48
                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font
                    .Left = Left1
                    .Width = FieldWidth
                    .Height = FieldHeight
                    .Visible = True
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)

                    ' Or evaluates both tests. A caption equal to the first entry, or containing
                    ' the second, gets the spreadsheet icon and 4 extra pixels of width.
                    If ControlDefs(Current_Item).ButtonCaption = StringTable.GetString(337000) Or InStr(ControlDefs(Current_Item).ButtonCaption, StringTable.GetString(337011)) > 0 Then
                        .Image = DpiScaler.ApplyOpacity(Icons.Spreadsheet, 1, True)
                        .Width = .Width + 4
                    Else
                        ' Captions matching none of the listed entries leave the button without an
                        ' image.
                        Select Case ControlDefs(Current_Item).ButtonCaption
                            Case StringTable.GetString(337034), StringTable.GetString(337039), StringTable.GetString(337088)
                                .Image = DpiScaler.ApplyOpacity(Icons.Calculator_ChiSquare, 1, True)
                            Case StringTable.GetString(337153), StringTable.GetString(198185), StringTable.GetString(337158)
                                .Image = DpiScaler.ApplyOpacity(Icons.Calculator_Props, 1, True)
                            Case StringTable.GetString(337231), StringTable.GetString(337236), StringTable.GetString(337277)
                                .Image = DpiScaler.ApplyOpacity(Icons.Calculator_Survival, 1, True)
                            Case StringTable.GetString(337346)
                                .Image = DpiScaler.ApplyOpacity(Icons.Calculator_Sm, 1, True)
                            Case StringTable.GetString(337401), StringTable.GetString(337406), StringTable.GetString(337431)
                                .Image = DpiScaler.ApplyOpacity(Icons.Calculator_SD, 1, True)
                        End Select
                    End If

                    ' Overlay centres the image over any text. The button's text is never set
                    ' here, so only the image shows.
                    .TextImageRelation = TextImageRelation.Overlay
                    .ForeColor = Color.Black

                    ' The form's tooltip is read, the caption is attached to this button, and the
                    ' tooltip is written back through SetToolTip.
                    tip = GetToolTip()
                    ' The full ButtonCaption becomes the tooltip, which is the only place this
                    ' caption appears for the user.
                    ToolTipHelper.AttachToolTip(tip, Button1(Current_Item), ControlDefs(Current_Item).ButtonCaption)
                    SetToolTip(tip)

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))
                    AddHandler .Click, AddressOf HandleButtonClick
                    ' Brought to the front so the button draws over siblings it overlaps in the
                    ' layout panel.
                    Button1(Current_Item).BringToFront()
                End With

            ' Page button whose size rules depend on which of FieldWidth and FieldHeight are zero.
            ' It sits 1 pixel left of Left1.
            Case 97
                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font
                    .Left = Left1 - 1
                    Call SeriesBuilder.ParseHeaderInfo(ControlDefs(Current_Item), CaptionInfo)
                    .Text = CaptionInfo.Variable_Caption
                    ' Zero means "fit the text". With both zero, AutoSize with a minimum height of
                    ' 26. With only width zero, AutoSize with height held at FieldHeight. With
                    ' only height zero, AutoSize at least FieldWidth wide and 26 high, so 120 and
                    ' 0 give a minimum of 120 by 26. Otherwise the button keeps exactly FieldWidth
                    ' by FieldHeight.
                    If FieldWidth = 0 And FieldHeight = 0 Then
                        .AutoSize = True
                        .MinimumSize = New Size(0, 26)
                    ElseIf FieldWidth = 0 Then
                        .AutoSize = True
                        .MinimumSize = New Size(0, FieldHeight)
                        .Height = FieldHeight
                    ElseIf FieldHeight = 0 Then
                        .AutoSize = True
                        .MinimumSize = New Size(FieldWidth, 26)
                        .Width = FieldWidth
                    Else
                        .Width = FieldWidth
                        .Height = FieldHeight
                    End If
                    .Visible = True
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))
                    ' OnPageButtonClick is used only by this button type.
                    AddHandler .Click, AddressOf OnPageButtonClick
                    Button1(Current_Item).BringToFront()
                End With

            ' Radio button with a parsed caption. WinForms groups radio buttons by parent
            ' container, so all of them added to the same LayoutPanel1(DimCount) act as one
            ' exclusive group.
            Case 25
                RadioButton1(Current_Item) = New RENLEVO1.RadioButtonNC
                With RadioButton1(Current_Item)
                    .Font = GetEnabledCheckBox().Font
                    .Left = Left1
                    .Width = FieldWidth
                    Call SeriesBuilder.ParseHeaderInfo(ControlDefs(Current_Item), CaptionInfo)
                    .Text = CaptionInfo.Variable_Caption
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .ForeColor = Color.FromArgb(ReportSettings.TextColors(CaptionInfo.TextColor))
                    .BackColor = Color.Transparent
                    If CaptionInfo.BoldFlag = -1 Then NewTFont = FontStyle.Bold
                    .Font = New Font(.Font, NewTFont)
                    .AutoSize = True
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.Color.FromArgb(&H8000000F)
                    LayoutPanel1(DimCount).Controls.Add(RadioButton1(Current_Item))

                    ' CheckedChanged fires both for the button being checked and for the one being
                    ' cleared.
                    AddHandler .CheckedChanged, AddressOf RadioButton_CheckedChanged
                End With

            ' Labelled watermark text box with a file-open button. It uses the same column rule as
            ' the find-button fields but does not set Displayed.
            Case 32
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)

                Textbox1(Current_Item) = New RENLEVO1.TextBoxWatermarkNC(ControlDefs(Current_Item).Variable_Watermark)

                With Textbox1(Current_Item)
                    .Font = GetSearchTextBox().Font
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    .Height = CInt(MathHelper.Max(FieldHeight, ButtonHeight))
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .Visible = True
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.SystemColors.Control
                    LayoutPanel1(DimCount).Controls.Add(Textbox1(Current_Item))

                    AddHandler .TextChanged, AddressOf Me.OnTextboxLeave
                    AddHandler .DoubleClick, AddressOf Me.OnFileBrowseClick
                    AddHandler .Enter, AddressOf OnFieldFocused
                    AddHandler .Leave, AddressOf Me.OnFieldDeselected
                    AddHandler .MouseDown, AddressOf Me.OnFieldPointerUp
                    AddHandler .MouseUp, AddressOf OnFieldPointerDown
                End With

                'Add find button
                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font

                    If FirstVariable = 0 Then
                        .Left = Left1 + FieldWidth + ButtonSpacer + ContinuousTermWidth
                    Else
                        .Left = Left1 + FieldWidth + ButtonSpacer + FirstVariable
                    End If

                    .Width = 27
                    .Height = 26
                    .Visible = True
                    ' A fixed Tag number distinct from the find button's, while the click still
                    ' goes to HandleButtonClick.
                    .Tag = 2114
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1
                    .Image = DpiScaler.ApplyOpacity(Icons.File_OpenSmall, 1, True)
                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    AddHandler .Click, AddressOf HandleButtonClick
                End With

            ' Swatch only, 36 by 19, with no button. The label uses the small-field offsets of
            ' Tab_Order minus 20 and Left1 minus 3.
            Case 34
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order - Spacing, Left1 - 3, FieldHeight, FieldWidth)

                Picturebox1(Current_Item) = New RENLEVO1.PictureBoxNC

                With Picturebox1(Current_Item)

                    .Font = GetPictureBox().Font
                    If ControlDefs(Current_Item).ButtonName = "" Then
                        .Tag = 777
                    Else
                        .Tag = ControlDefs(Current_Item).ButtonName
                    End If
                    .Left = Left1

                    .Height = 19
                    .Width = 36
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .BackColor = Color.Orange

                    LayoutPanel1(DimCount).Controls.Add(Picturebox1(Current_Item))

                    AddHandler .Click, AddressOf PictureBox_Click
                End With

            ' Swatch only, 42 by 25, with no button, taking ButtonName as its Tag even when it is
            ' empty.
            Case 35
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order - Spacing, Left1 - 3, FieldHeight, FieldWidth)

                Picturebox1(Current_Item) = New RENLEVO1.PictureBoxNC

                With Picturebox1(Current_Item)
                    .Font = GetPictureBox().Font
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .Left = Left1
                    .Height = 25
                    .Width = 42
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .BackColor = Color.Lavender

                    LayoutPanel1(DimCount).Controls.Add(Picturebox1(Current_Item))

                    AddHandler .Click, AddressOf PictureBox_Click
                End With

            ' Section heading. A Caption containing a given string-table entry gets an underlined
            ' heading, and any other caption gets a dotted-line heading.
            Case 36
                If InStr(Caption, StringTable.GetString(336934)) <> 0 Then
                    HeadingPanel1(Current_Item) = New RENLEVO1.HeadingUnderline
                    With HeadingPanel1(Current_Item)
                        ' The underline runs 15 pixels wider than FieldWidth from Left1 + 5. A
                        ' FieldWidth of 300 at a shifted Left1 of 40 spans 45 to 360.
                        .Width = FieldWidth + HorzSpacer
                        .Left = Left1 + 5
                        Call SeriesBuilder.ParseHeaderInfo(ControlDefs(Current_Item), CaptionInfo)
                        .LabelText = CaptionInfo.Variable_Caption
                        .LabelColor = Color.FromArgb(38, 89, 158)
                        LayoutPanel1(DimCount).Controls.Add(HeadingPanel1(Current_Item))
                        .LineColor = Color.FromArgb(134, 173, 226)
                    End With
                Else
                    HeadingPanel2(Current_Item) = New RENLEVO1.HeadingLine
                    With HeadingPanel2(Current_Item)
                        ' InStr returns 0 when the entry is absent, giving a black label. A
                        ' Caption that contains it gets the blue label colour.
                        If InStr(Caption, StringTable.GetString(337488)) = 0 Then
                            .LabelColor = Color.Black
                        Else
                            .LabelColor = Color.FromArgb(51, 117, 206)
                        End If
                        .Width = FieldWidth
                        .Left = Left1
                        Call SeriesBuilder.ParseHeaderInfo(ControlDefs(Current_Item), CaptionInfo)
                        .LabelText = CaptionInfo.Variable_Caption
                        .LineColor = Color.FromArgb(199, 217, 241)
                        .LineStyle = System.Drawing.Drawing2D.DashStyle.Dot
                        If CaptionInfo.BoldFlag = -1 Then NewTFont = FontStyle.Bold
                        ' Only the dotted heading honours the bold flag, and it keeps the label
                        ' font's family and size.
                        .LabelFont = New Font(.LabelFont, NewTFont)
                        LayoutPanel1(DimCount).Controls.Add(HeadingPanel2(Current_Item))
                    End With
                End If

            ' Matched but builds nothing, the same as type 22.
            Case 37

            ' A 16-pixel check box drawn over a 29 by 29 swatch, plus a swatch button. It is the
            ' only branch here that sets a control's Top directly.
            Case 38
                Checkbox1(Current_Item) = New RENLEVO1.CheckBoxNC
                With Checkbox1(Current_Item)
                    .Font = GetEnabledCheckBox().Font
                    ' Left1 + 6 puts the small check box inside the swatch that starts at Left1.
                    .Left = Left1 + 6
                    .Height = 16
                    .Width = 16
                    Call SeriesBuilder.ParseHeaderInfo(ControlDefs(Current_Item), CaptionInfo)
                    .Text = CaptionInfo.Variable_Caption
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .ForeColor = Color.FromArgb(ReportSettings.TextColors(CaptionInfo.TextColor))
                    If CaptionInfo.BoldFlag = -1 Then NewTFont = FontStyle.Bold
                    .Font = New Font(.Font, NewTFont)
                    .AutoSize = True
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.Color.FromArgb(&H8000000F)
                    LayoutPanel1(DimCount).Controls.Add(Checkbox1(Current_Item))

                    AddHandler .CheckStateChanged, AddressOf CheckBox_CheckStateChanged
                End With

                Picturebox1(Current_Item) = New RENLEVO1.PictureBoxNC
                With Picturebox1(Current_Item)
                    .Font = GetPictureBox().Font
                    .Tag = 777
                    .Left = Left1
                    .Height = 29
                    .Width = 29
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1
                    .BackColor = Color.Cyan

                    LayoutPanel1(DimCount).Controls.Add(Picturebox1(Current_Item))

                    AddHandler .Click, AddressOf PictureBox_Click
                End With

                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font
                    ' The button's Top is set from Tab_Order plus 52. SetControlTop still runs for
                    ' type 38 after the Select.
                    .Top = Tab_Order + 52
                    .Left = Left1 + 4
                    .Width = 21
                    .Height = 21
                    .Visible = True
                    .Tag = 778
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 2

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    AddHandler .Click, AddressOf ColorButton_Click
                End With

            ' Swatch sized from FieldWidth and FieldHeight with a button inside the same width.
            Case 39
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order - Spacing, Left1 - 3, FieldHeight, FieldWidth)

                Picturebox1(Current_Item) = New RENLEVO1.PictureBoxNC

                With Picturebox1(Current_Item)
                    If ControlDefs(Current_Item).ButtonName = "" Then
                        .Tag = 777
                    Else
                        .Tag = ControlDefs(Current_Item).ButtonName
                    End If
                    .Left = Left1
                    .Height = FieldHeight
                    ' The swatch ends 25 pixels short of FieldWidth and the button starts 22
                    ' short. With FieldWidth 200 at Left1 40, the swatch spans 40 to 215 and the
                    ' button 218 to 239, leaving a 3-pixel gap.
                    .Width = FieldWidth - 25
                    .Visible = True
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .BackColor = Color.PaleGreen

                    LayoutPanel1(DimCount).Controls.Add(Picturebox1(Current_Item))

                    AddHandler .Click, AddressOf PictureBox_Click
                End With

                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font

                    .Left = Left1 + FieldWidth - 22
                    .Width = 21
                    .Height = 21
                    .Visible = True

                    .Tag = 778

                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    AddHandler .Click, AddressOf ColorButton_Click
                End With

            ' Editable combo with a find button. Types 43 and 44 share this branch.
            Case 43, 44
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)

                ' With the offset at 0, the combo keeps the full FieldWidth. The button sits
                ' FieldWidth + 1 past the column start, one pixel from the combo instead of the
                ' usual ButtonSpacer of 3.
                ButtonWidthOffset = 0
                Combobox1(Current_Item) = New RENLEVO1.ComboBoxNC
                With Combobox1(Current_Item)
                    .Font = GetFilterComboBox().Font
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    .Height = FieldHeight
                    .Width = FieldWidth - ButtonWidthOffset
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .Visible = True
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.SystemColors.Control
                    LayoutPanel1(DimCount).Controls.Add(Combobox1(Current_Item))

                    AddHandler .TextChanged, AddressOf ComboBox_TextChanged
                End With

                Call ProgressReporter.SetupAutoCompleteCombobox(Combobox1(Current_Item), ControlDefs(Current_Item).Connect_With_START_BUTTON)

                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    If FirstVariable = 0 Then
                        ' Worked example: a shifted Left1 of 40, FieldWidth 200 and FirstVariable
                        ' 0 put the combo at 320 to 520 and the button at 40 + 200 + 1 + 280 - 0 =
                        ' 521.
                        .Left = Left1 + FieldWidth + 1 + ContinuousTermWidth - ButtonWidthOffset
                    Else
                        .Left = Left1 + FieldWidth + 1 + FirstVariable - ButtonWidthOffset
                    End If
                    .Width = 27
                    .Height = 26
                    .Visible = True

                    If ButtonType = 43 Then
                        .Tag = 2745
                    Else
                        .Tag = 2745
                    End If
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing) + 1

                    .Image = DpiScaler.ApplyOpacity(Icons.Variable_Selection_Button, 1, True)
                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item))

                    AddHandler .Click, AddressOf HandleButtonClick
                End With

            ' Editable combo like types 4/41. The value that feeds auto-complete is first stored
            ' on the form.
            Case 45
                Call AddLabel(DimCount, Current_Item, Caption, Tab_Order, Left1, FieldHeight, FieldWidth)

                Combobox1(Current_Item) = New RENLEVO1.ComboBoxNC

                With Combobox1(Current_Item)
                    .Font = GetFilterComboBox().Font
                    If FirstVariable = 0 Then
                        .Left = Left1 + ContinuousTermWidth
                    Else
                        .Left = Left1 + FirstVariable
                    End If
                    .Height = FieldHeight
                    .Width = FieldWidth
                    .Tag = ControlDefs(Current_Item).ButtonName
                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    .Visible = True
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then .Enabled = False : .BackColor = System.Drawing.SystemColors.Control
                    LayoutPanel1(DimCount).Controls.Add(Combobox1(Current_Item))

                    AddHandler .TextChanged, AddressOf ComboBox_TextChanged
                End With

                ' Form-level state: after this call _sheetCells keeps the
                ' Connect_With_START_BUTTON of the last type-45 item built, and the same value is
                ' handed to the auto-complete setup.
                _sheetCells = ControlDefs(Current_Item).Connect_With_START_BUTTON
                ProgressReporter.SetupAutoCompleteCombobox(Combobox1(Current_Item), _sheetCells)

            ' Underlined heading with white text and a light grey line. Unlike type 36, it is
            ' FieldWidth wide without HorzSpacer and starts at Left1 + 2.
            Case 51
                HeadingPanel1(Current_Item) = New RENLEVO1.HeadingUnderline
                With HeadingPanel1(Current_Item)
                    .Width = FieldWidth
                    .Left = (Left1 + 2)
                    Call SeriesBuilder.ParseHeaderInfo(ControlDefs(Current_Item), CaptionInfo)
                    .LabelText = CaptionInfo.Variable_Caption
                    .LabelColor = Color.White
                    LayoutPanel1(DimCount).Controls.Add(HeadingPanel1(Current_Item))
                    .LineColor = System.Drawing.Color.LightGray
                End With

            ' Plot-picker button. Types 97, 98 and 102 are caught by earlier Cases, so they never
            ' reach this range. Every listed type has its own inner Case for the icon.
            Case 46, 47, 50, 52, 53, 54, 56 To 75, 77 To 86, 94, 95, 96, 103 To 107
                Button1(Current_Item) = New RENLEVO1.ButtonNC
                With Button1(Current_Item)
                    .Font = GetApplyButton().Font

                    .Left = Left1
                    .Width = FieldWidth
                    .Height = FieldHeight
                    ' The layout's width and height of a plot button are hidden numbers (read as 0):
                    ' the button grows to hold its image.
                    .AutoSize = True

                    .Visible = True

                    .Tag = ControlDefs(Current_Item).ButtonName

                    .TabIndex = (ControlDefs(Current_Item).YLocation * Spacing)
                    ' Dock None keeps the Left set above. The layout panel does not stretch or
                    ' move the button.
                    .Dock = DockStyle.None

                    .BackColor = Color.Transparent

                    ' The icon comes from ButtonType, and for several types also from the
                    ' definition's Graphic value. A Graphic with no inner Case leaves the button
                    ' without an image, except for type 46, whose Case Else falls back to the
                    ' scatterplot icon.
                    Select Case ButtonType
                        Case 46
                            ' Graphic values 1, 3 and 6 get the residual icon without a line, and
                            ' 2, 4, 5, 27 and 29 get the one with a line. Any value not listed,
                            ' such as 0, gets the plain scatterplot icon.
                            Select Case ControlDefs(Current_Item).Graphic
                                Case 13
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_LinePlot_Multiple, 1, True)
                                Case 24
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_LagPlot, 1, True)
                                Case 22
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_BoxCox, 1, True)
                                Case 2, 4, 5, 27, 29
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Residuals, 1, True)
                                Case 1, 3, 6
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Residuals_NoLine, 1, True)
                                Case 34
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_ScatterGroupsWithLines, 1, True)
                                Case 35
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_ScatterTwoGroupsWithLines, 1, True)
                                Case 36
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_ScatterGroupsNoLine, 1, True)
                                Case Else
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Scatterplot, 1, True)
                            End Select
                        Case 54
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Scatterplot, 1, True)
                        Case 47
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Histogram, 1, True)
                        Case 50
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential, 1, True)
                        Case 52
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_3DScatter, 1, True)
                        Case 53
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Surface, 1, True)
                        Case 56
                            ' Three Graphic values map to three icons. Any other value, for
                            ' example 3, leaves the button without an image.
                            Select Case ControlDefs(Current_Item).Graphic
                                Case 0
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_3DBar, 1, True)
                                Case 2
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_3DLine, 1, True)
                                Case 1
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_DotScatter_4, 1, True)
                            End Select

                        Case 57
                            ' Same three-value pattern as type 56 with the second icon set.
                            ' Graphic values other than 0, 1 and 2 give no image.
                            Select Case ControlDefs(Current_Item).Graphic
                                Case 0
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_3DBar_2, 1, True)
                                Case 2
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_3DLine_2, 1, True)
                                Case 1
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_DotScatter_3, 1, True)
                            End Select
                        Case 58
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Deming_Reg, 1, True)
                        Case 59
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Bland_Altman, 1, True)
                        Case 60
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_ProbPlot, 1, True)
                        Case 61
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_BoxPlot, 1, True)
                        Case 62
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_BoxPlot_2, 1, True)
                        Case 63 'Density
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Density, 1, True)
                        Case 64 'Density
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Density_2, 1, True)
                        Case 65
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_DotScatter11, 1, True)
                        Case 66
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_DotScatter_2, 1, True)
                        Case 67
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_ErrorBar, 1, True)
                        Case 68
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_ErrorBar_2, 1, True)
                        Case 103
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_MeansPlot_OneFactor, 1, True)
                        Case 104
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_MeansPlot_TwoFactors, 1, True)
                        Case 105
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_MCPlot_OneFactor, 1, True)
                        Case 106
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_MCPlot_TwoFactors, 1, True)
                        Case 107
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_CIPlot, 1, True)
                        Case 69
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Percentile, 1, True)
                        Case 70
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Percentile_2, 1, True)
                        Case 71
                            ' Graphic 0 picks the bar chart, 2 the line plot and 1 the dot-scatter
                            ' icon. Other values leave the button empty.
                            Select Case ControlDefs(Current_Item).Graphic
                                Case 0
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_BarChart, 1, True)
                                Case 2
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_LinePlot, 1, True)
                                Case 1
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_DotScatter_4, 1, True)
                            End Select

                        Case 72
                            ' Same pattern as type 71 with the second-variant icons. Values
                            ' outside 0 to 2 give no image.
                            Select Case ControlDefs(Current_Item).Graphic
                                Case 0
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_BarChart_2, 1, True)
                                Case 2
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_MeansPlot, 1, True)
                                Case 1
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_DotScatter_3, 1, True)
                            End Select
                        Case 73
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Pareto, 1, True)
                        Case 74
                            ' The nine icons repeat for Graphic 1 to 9, 10 to 18 and 19 to 27, so
                            ' the icon follows (Graphic - 1) mod 9. For example, 14 gives the
                            ' fifth icon, like 5 and 23. Values of 0 or above 27 give no image.
                            Select Case ControlDefs(Current_Item).Graphic
                                Case 1
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_1_Efficacy, 1, True)
                                Case 2
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_2_Efficacy2, 1, True)
                                Case 3
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_3_Efficacy2Asym, 1, True)
                                Case 4
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_4_Eff_Fut, 1, True)
                                Case 5
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_5_Eff_Fut2, 1, True)
                                Case 6
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_6_Eff_Fut2Asym, 1, True)
                                Case 7
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_7_Futility, 1, True)
                                Case 8
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_8_Futility2, 1, True)
                                Case 9
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_9_Futility2Asym, 1, True)
                                Case 10
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_1_Efficacy, 1, True)
                                Case 11
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_2_Efficacy2, 1, True)
                                Case 12
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_3_Efficacy2Asym, 1, True)
                                Case 13
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_4_Eff_Fut, 1, True)
                                Case 14
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_5_Eff_Fut2, 1, True)
                                Case 15
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_6_Eff_Fut2Asym, 1, True)
                                Case 16
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_7_Futility, 1, True)
                                Case 17
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_8_Futility2, 1, True)
                                Case 18
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_9_Futility2Asym, 1, True)
                                Case 19
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_1_Efficacy, 1, True)
                                Case 20
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_2_Efficacy2, 1, True)
                                Case 21
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_3_Efficacy2Asym, 1, True)
                                Case 22
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_4_Eff_Fut, 1, True)
                                Case 23
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_5_Eff_Fut2, 1, True)
                                Case 24
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_6_Eff_Fut2Asym, 1, True)
                                Case 25
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_7_Futility, 1, True)
                                Case 26
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_8_Futility2, 1, True)
                                Case 27
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_GroupSequential_9_Futility2Asym, 1, True)
                            End Select

                        Case 75
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_DoubleDendrogram, 1, True)
                        Case 77
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_PieChart, 1, True)
                        Case 78
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Contour, 1, True)
                        Case 79
                            ' Several Graphic values share an icon; for example, 0, 4, 5, 11 and
                            ' 14 all give the survival icon, and 17 and 28 both give ROC. Graphic
                            ' values with no Case here leave the button without an image.
                            Select Case ControlDefs(Current_Item).Graphic
                                Case 0
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Survival, 1, True)
                                Case 1
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_CumHazard, 1, True)
                                Case 2
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_HazardRate, 1, True)
                                Case 3
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_CumIncidence, 1, True)
                                Case 4
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Survival, 1, True)
                                Case 11
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Survival, 1, True)
                                Case 12
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_CumHazard, 1, True)
                                Case 13
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_HazardRate, 1, True)
                                Case 5
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Survival, 1, True)
                                Case 6
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_CumHazard, 1, True)
                                Case 7
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Survival_Fit, 1, True)
                                Case 8
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Survival_Fit, 1, True)
                                Case 9
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_CumHazard_Fit, 1, True)
                                Case 10
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_HazardRate_Fit, 1, True)
                                Case 14
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Survival, 1, True)
                                Case 15
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_CumHazard, 1, True)
                                Case 16
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Survival_Fit, 1, True)
                                Case 17, 28
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_ROC, 1, True)
                                Case 29
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_PropCorrVsCutoff, 1, True)
                                Case 18
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_FunctionPlot, 1, True)
                                Case 19
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Autocorrelation, 1, True)
                                Case 20
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Forecast, 1, True)
                                Case 21
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_DataPlot, 1, True)
                                Case 22
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Spectrum, 1, True)
                                Case 23
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_CrossCorr, 1, True)
                                Case 24
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Forecast2, 1, True)
                                Case 25
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Decomp_Ratio, 1, True)
                                Case 26
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Forecast_Residual, 1, True)
                                Case 27
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Nondetects, 1, True)
                                Case 30
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_RunsPlot, 1, True)
                            End Select
                        Case 80
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Rose, 1, True)
                        Case 81
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Histogram_1, 1, True)
                        Case 82
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Histogram_2, 1, True)
                        Case 83
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Dendrogram, 1, True)
                        Case 84
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Forest, 1, True)
                        Case 85
                            ' Only Graphic 0 to 5, 7 and 9 to 12 get an icon, and 9 to 12 share
                            ' the attribute-chart icon. Values such as 6 or 8 leave the button
                            ' without an image.
                            Select Case ControlDefs(Current_Item).Graphic
                                Case 0
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Xbar, 1, True)
                                Case 1
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_EWMAXbar, 1, True)
                                Case 2
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_MovingAvgXbar, 1, True)
                                Case 3
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Cusum, 1, True)
                                Case 4
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Rchart, 1, True)
                                Case 5
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_EWMARchart, 1, True)
                                Case 9, 10, 11, 12
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_AttributeChart, 1, True)
                                Case 7
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_LeveyJennings, 1, True)
                            End Select
                        Case 86
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Mosaic, 1, True)
                        Case 94
                            ' Graphic is cast to the plot sub-type enum. Only MichaelisMenten gets
                            ' its own icon, and every other value falls back to the curve-fitting
                            ' icon.
                            Select Case CType(ControlDefs(Current_Item).Graphic, Enums._PlotSubType)
                                Case Enums._PlotSubType.MichaelisMenten
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_Michaelis_Menten, 1, True)
                                Case Else
                                    .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_CurveFitting, 1, True)
                            End Select
                        Case 95
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_ComboPlot, 1, True)
                        Case 96
                            .Image = DpiScaler.ApplyOpacity(Icons.PlotSetup_ComboPlot_2, 1, True)
                    End Select

                    ' The same read, attach and write-back of the form's tooltip as the image
                    ' buttons of types 24/48, using the definition's ButtonCaption as the tip.
                    tip = GetToolTip()
                    ToolTipHelper.AttachToolTip(tip, Button1(Current_Item), ControlDefs(Current_Item).ButtonCaption)
                    SetToolTip(tip)

                    'Disable button if disabled flag is set.
                    If ControlDefs(Current_Item).DisabledFlag = 1 Then
                        .Enabled = False
                    End If

                    ' Any exception from adding the button to the panel is swallowed. The method
                    ' carries on, and the click handler is still attached to the button either
                    ' way.
                    Try : LayoutPanel1(DimCount).Controls.Add(Button1(Current_Item)) : Catch : End Try
                    ' OnGraphButtonClick serves every plot button type in this branch.
                    AddHandler .Click, AddressOf OnGraphButtonClick
                End With

        End Select

        ' Runs after every branch, including the empty ones and unmatched types. It receives
        ' ButtonType, the item, Tab_Order and Caption for the vertical placement the branches
        ' above leave unset.
        Call SetControlTop(ButtonType, Current_Item, Tab_Order, Caption)

    End Sub
End Class
End Namespace
