' Handles keyboard focus moves and the vertical layout of a panel form whose fields are described
' by ControlDefs, one entry per field numbered 1 to NumFields. ProcessCmdKey takes over the arrow
' and Tab keys in a few focus states and passes every other key to the base form. ArrangeControls
' walks each flagged tab and gets a position for each field it places from ButtonCalc, in sorted
' order. It hands each field number to SetControlTop, which moves that field's controls in the
' form's parallel control arrays. Template loading and saving share one string-table file name,
' and each sets ReportSettings.gSendCommand before calling ButtonMetrics.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form


    'This procudure adds the logic to handle the tab button. Otherwise, the form
    'may try to display the tab character in the currently selected control.
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Handled starts False and is set True only by the branches below that move focus
        ' themselves. Anything still False is passed to the base form's ProcessCmdKey at the end,
        ' so other keys keep their normal behavior.
        Dim Handled As Boolean = False
        Dim LastHandled As Boolean

        ' Up and Down are taken over only while the active tab button has focus. They step through
        ' tabs numbered 1 to NumTabs by faking a left mouse-down at (0,0) on the neighbouring tab
        ' button, which reuses the click path.
        If (keyData = Keys.Up) Or (keyData = Keys.Down) Then
            If Me._activeTabButton.Focused Then
                Select Case keyData

                    Case Keys.Up
                        ' At tab 1 Up does nothing, and at tab NumTabs Down does nothing, yet the
                        ' key is still marked handled below, so it never reaches the base class.
                        If ActiveTabIndex > 1 Then
                            Me.TabButton_MouseDown(TabButton1(ActiveTabIndex - 1), New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 0, 0, 0))
                        End If

                    Case Keys.Down
                        If ActiveTabIndex < NumTabs Then
                            Me.TabButton_MouseDown(TabButton1(ActiveTabIndex + 1), New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 0, 0, 0))
                        End If

                End Select
                ' After the switch the layout is marked dirty and focus goes to whatever
                ' _activeTabButton holds once the mouse-down handler has run.
                _isLayoutDirty = True
                LastHandled = Me._activeTabButton.Focus()
                Handled = True
            End If

        ElseIf (keyData = Keys.Tab) Or (keyData = (Keys.Shift Or Keys.Tab)) Then
            ' Any Tab or Shift+Tab marks the layout dirty, even when neither branch below handles
            ' it. Keys.Shift Or Keys.Tab matches Shift+Tab alone, so Ctrl+Tab and other modifier
            ' combinations fall through to the base class.
            _isLayoutDirty = True
            If Me.GetButtonA().Focused Then
                ' When _flagH is set, the key is left to the base class. Otherwise Tab jumps
                ' straight to the green button, and Shift+Tab goes to the previous tab-stop
                ' control, wrapping around at the start.
                If Not (_flagH) Then
                    If keyData = Keys.Tab Then
                        LastHandled = Me.GetGreenButton().Focus()
                    Else
                        LastHandled = Me.SelectNextControl(Me.GetButtonA(), False, True, True, True)
                    End If
                    Handled = True
                End If
            ElseIf (_activeIndex > 0) Then
                ' A focused spreadsheet is left in either direction with SelectNextControl, moving
                ' focus to the next or previous tab-stop control, with wrapping.
                If Me.Spreadsheet(_activeIndex).Focused Then
                    If (keyData = Keys.Tab) Then
                        LastHandled = Me.SelectNextControl(Me.Spreadsheet(_activeIndex), True, True, True, True)
                    Else
                        LastHandled = Me.SelectNextControl(Me.Spreadsheet(_activeIndex), False, True, True, True)
                    End If
                    Handled = True
                End If
            End If

        End If
        If Handled = False Then
            Handled = MyBase.ProcessCmdKey(msg, keyData)
        End If
        Return Handled

    End Function

    Private Sub UpdateControlVisibility()
        Dim ctrl As Control
        ' Controls anchored exactly Top and Right are hidden when the open button's right edge
        ' comes within 10 scaled pixels of their left edge. For example, right edge 200 and
        ' control left 205 gives 200 > 195, so the control is hidden. Every other control is made
        ' visible.
        For Each ctrl In Me.GetMainPanel2().Controls
            If ctrl.Anchor = (AnchorStyles.Top Or AnchorStyles.Right) Then
                If Me.GetOpenButton().Right > ctrl.Left - DpiScaler.pix_frm(10) Then
                    ctrl.Visible = False
                Else
                    ctrl.Visible = True
                End If
            Else
                ctrl.Visible = True
            End If
        Next
        ' After visibility is set, text fitting runs over the same panel, which is then stored
        ' back through SetMainPanel. The CType requires GetMainPanel2 to return a
        ' RENLEVO1.PanelNC; otherwise it throws InvalidCastException.
        Dim MainPanel As Panel = Me.GetMainPanel2()
        DpiScaler.PANELFitTextInTextBox(MainPanel)
        Me.SetMainPanel(CType(MainPanel, RENLEVO1.PanelNC))
        Me.GetMainPanel2().Refresh()
    End Sub

    Private Sub NoOpHandler()
    End Sub

    Private Sub InitializeTemplateNotes()
        ' The template is loaded only when FoundEntryThisCall is 0. gSendCommand is 0 here and 1
        ' in SaveDefaultTemplate, and the same string-table entry names the file in both methods.
        If ReportSettings.FoundEntryThisCall = 0 Then
            ReportSettings.gSendCommand = 0
            Dim TemplateFile As String = StringTable.GetString(336842)
            ' The order is: copy the entries, process the template records with ControlDefs, write
            ' a note naming the file to the notes box, clear TempID, and only then fill the panel
            ' controls from ControlDefs.
            ButtonMetrics.CopyEntries(ControlDefs, NumFields)
            ButtonMetrics.ProcessRecords(TemplateFile, NumFields, ProcIdNum, ControlDefs)
            NoteWriter.AppendText(RichTextBox_Notes, StringTable.GetString(336857) & TemplateFile & StringTable.GetString(336876))
            TempID = ""
            ButtonMetrics.FillPanelControls(ControlDefs, NumFields, Me)
        End If
    End Sub

    Public Sub SaveDefaultTemplate()
        ' Writes ControlDefs to the template file read by InitializeTemplateNotes. Any exception
        ' from the lookup or the write is caught and discarded, so the method always returns
        ' normally and the caller cannot tell whether the file was written.
        Try
            ReportSettings.gSendCommand = 1
            tfilename = StringTable.GetString(336842)
            ButtonMetrics.WriteChunkedRecords(0, 1, tfilename, NumFields, ControlDefs, ProcIdNum)
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub ArrangeControls()
        ' Nothing is laid out without a model header. A tab is processed only when its cell style
        ' is both IsHidden and IsRequired.
        If Not Model.HasHeader Then Exit Sub

        Dim CurrTab, CurrPanel As Integer
        Dim NumObjects As Integer
        Dim TopLoc() As Double
        Dim CurrTop() As Double
        Dim LevelIndex() As Integer
        Dim LastButtonType As Enums._ButtonType
        Dim ButtonCalc As ButtonMetrics.ButtonWidthCalculator
        Dim CallingVarType As ButtonMetrics.ButtonCategory
        Dim ObjTop As Integer
        Dim j As Integer
        Dim NextID As Integer

        For CurrTab = 1 To NumTabs

            ' CellStyles is indexed by tab number. A tab beyond its upper bound ends the loop
            ' before that tab's IsRequired is cleared.
            If CurrTab > Model.CellStyles.GetUpperBound(0) Then Exit For
            If Model.CellStyles(CurrTab).IsHidden AndAlso Model.CellStyles(CurrTab).IsRequired Then
                With Model.CellStyles(CurrTab)
                    ' The tab's spacing, width and depth go into ButtonCalc before any width
                    ' calculation for this tab.
                    ButtonCalc.Push(.Spacing, .Width, .Depth)
                End With
                ' Both arrays are indexed by field number from 1 to NumFields, and index 0 is not
                ' filled.
                ReDim TopLoc(0 To NumFields)
                ReDim CurrTop(0 To NumFields)
                NumObjects = 0

                For CurrPanel = 1 To NumFields
                    ' PanelNum is zero-based, so PanelNum + 1 matches the one-based tab. Fields of
                    ' type 100 on this tab set ButtonCalc.Columns. If there are several, the last
                    ' one wins; if there are none, Columns keeps the value it already held.
                    If ControlDefs(CurrPanel).PanelNum + 1 = CurrTab AndAlso ControlDefs(CurrPanel).ControlType = 100 Then
                        ButtonCalc.Columns = ButtonCalc.CalculateWidth(Enums._ButtonType.SolveForList_100, 0, 0, ControlDefs(CurrPanel).MeasuredSize, True)
                    End If
                Next

                For CurrPanel = 1 To NumFields
                    With ControlDefs(CurrPanel)
                        ' Every field first gets 100000 plus its index in both arrays, which gives
                        ' distinct, large keys. Only fields on this tab whose VarTop exceeds
                        ' Columns are counted and given real values. Fields with VarTop not
                        ' greater than Columns stay out of the layout.
                        TopLoc(CurrPanel) = 100000 + CurrPanel 'Out of bounds flag!!
                        CurrTop(CurrPanel) = 100000 + CurrPanel 'Out of bounds flag!!
                        If .PanelNum + 1 = CurrTab AndAlso .VarTop > ButtonCalc.Columns Then
                            NumObjects += 1
                            TopLoc(CurrPanel) = .VarTop
                            ' The sort key is SortOrder plus SortOffset. With SortOffset 0 both
                            ' branches give the same value; for example, SortOrder 4 with offset 2
                            ' gives 6.
                            If .SortOffset = 0 Then
                                CurrTop(CurrPanel) = .SortOrder
                            Else
                                CurrTop(CurrPanel) = .SortOrder + .SortOffset
                            End If
                        End If
                    End With
                Next

                'Now bubble sort the CurrTop data array
                ArraySorter.SortFieldsByTop(NumFields, TopLoc, CurrTop, LevelIndex)

                ' SortFieldsByTop fills LevelIndex with field numbers, and only positions 1 to
                ' NumObjects are kept. The loop below reads them as this tab's fields, so the
                ' flagged fields must sort after them.
                ReDim Preserve LevelIndex(0 To NumObjects)

                For CurrPanel = 1 To NumObjects
                    With ControlDefs(LevelIndex(CurrPanel))
                        ' Fields with State -1 get no position and do not advance ButtonCalc.
                        If .State <> -1 Then
                            LastButtonType = CType(.ControlType, Enums._ButtonType)

                            Select Case LastButtonType
                                Case Enums._ButtonType.HeadingPanel_36
                                    ' A heading whose caption contains this string-table text
                                    ' counts as a sub-heading only for the width calculation and
                                    ' row grouping. SetControlTop below still receives the stored
                                    ' ControlType, so it sees HeadingPanel_36.
                                    If InStr(.Caption, StringTable.GetString(336927)) Then LastButtonType = Enums._ButtonType.SubHeadingPanel_26
                            End Select

                            ' A vertical spacer passes VarValue as its size and forces StartsNewRow
                            ' on before the calculation.
                            If LastButtonType = Enums._ButtonType.VertSpacer_28 Then
                                ButtonCalc.StartsNewRow = True
                                ObjTop = ButtonCalc.CalculateWidth(LastButtonType, 0, CInt(.VarValue(0)), 0, False)
                            Else
                                ' ObjTop is the vertical position that CalculateWidth returns for
                                ' the object. It depends on the object's measured size and on the
                                ' calculator's current state, including StartsNewRow as left by
                                ' the previous object.
                                ObjTop = ButtonCalc.CalculateWidth(LastButtonType, 0, 0, .MeasuredSize, True)
                            End If

                            If .ControlType <> 100 Then
                                ' Type 100 objects go through the calculation but are not moved.
                                ' AutoScrollPosition.Y is zero or negative when the panel is
                                ' scrolled, so adding it shifts the layout position into the
                                ' scrolled panel's coordinates. SetControlTop receives the field
                                ' number LevelIndex(CurrPanel), not the sorted position.
                                ObjTop += LayoutPanel1(CurrTab).AutoScrollPosition.Y
                                Call SetControlTop(CType(.ControlType, Enums._ButtonType), LevelIndex(CurrPanel), ObjTop, .Caption)
                            End If


                            'If the next object is different from the last object, then see if it is the same
                            'As the current object
                            If CurrPanel < NumObjects Then
                                ' CallingVarType is the category of the object just placed.
                                CallingVarType = ButtonCalc.KindFor(LastButtonType)


                                ' The scan finds the first later object whose State is not -1 and
                                ' stores its field number in NextID. Entries with State -1 are
                                ' passed over whatever CallingVarType is, because every Select
                                ' branch goes on to the next j.
                                For j = CurrPanel + 1 To NumObjects
                                    If ControlDefs(LevelIndex(j)).State <> -1 Then
                                        NextID = LevelIndex(j)
                                        Exit For
                                    End If
                                    Select Case CallingVarType
                                        Case ButtonMetrics.ButtonCategory.Underline
                                        Case ButtonMetrics.ButtonCategory.Numbered
                                        Case ButtonMetrics.ButtonCategory.Bordered
                                        Case ButtonMetrics.ButtonCategory.Divider
                                        Case Else
                                            Continue For
                                    End Select
                                    If TopLoc(LevelIndex(CurrPanel)) < TopLoc(LevelIndex(j)) + 5 And TopLoc(LevelIndex(CurrPanel)) > TopLoc(LevelIndex(j)) - 5 Then
                                    End If
                                Next j

                                ' Objects whose tops are less than 5 apart count as one row.
                                ' StartsNewRow is cleared unless the next object is bulleted or a
                                ' spacer.
                                If TopLoc(LevelIndex(CurrPanel)) < TopLoc(NextID) + 5 And TopLoc(LevelIndex(CurrPanel)) > TopLoc(NextID) - 5 Then
                                    ' For example, tops 120 and 123 differ by 3, so the two
                                    ' objects share a row. Tops 120 and 125 fail the strict test
                                    ' because 120 > 120 is false, so the next object starts a new
                                    ' row.
                                    Select Case ButtonCalc.KindFor(CType(ControlDefs(NextID).ControlType, Enums._ButtonType))
                                        Case ButtonMetrics.ButtonCategory.Bulleted, ButtonMetrics.ButtonCategory.Spacer
                                        Case Else
                                            ButtonCalc.StartsNewRow = False
                                    End Select
                                Else
                                    ButtonCalc.StartsNewRow = True
                                End If
                            End If
                        End If
                    End With
                Next
            End If

            ' IsRequired is cleared for every tab the loop reaches, laid out or not, so a tab is
            ' rearranged once per request.
            Model.CellStyles(CurrTab).IsRequired = False
        Next
    End Sub


    Private Sub SetControlTop(ByVal ButtonTypeN As Enums._ButtonType, ByVal CurrPanel As Integer, ByVal NextBtnTop As Integer, ByVal TextStr As String)
        Dim ObjHeight, SBoxTop As Integer
        Dim ButtonTopAdj As Integer
        Dim BoxBottom As Integer
        Dim ButBottom As Integer

        ' Three positions come from the incoming top after 10 is added: SBoxTop is top + 10,
        ' BoxBottom is top + 7 and ButBottom is top + 6. For example, NextBtnTop 50 gives 60, 57
        ' and 56 before any DPI scaling.
        ButtonTopAdj = 3
        NextBtnTop += 10
        ' _isLayingOut stays True while controls are being moved and is reset at the end of the
        ' method.
        _isLayingOut = True
        SBoxTop = NextBtnTop
        BoxBottom = NextBtnTop - ButtonTopAdj
        ButBottom = NextBtnTop - ButtonTopAdj - 1
        'Select the type of button
        If UseDpiScaling Then
            ' Scaling comes after the offsets are added, so the fixed 10, 3 and 1 are scaled along
            ' with the top.
            SBoxTop = DpiScaler.ScaleY(SBoxTop)
            BoxBottom = DpiScaler.ScaleY(BoxBottom)
            ButBottom = DpiScaler.ScaleY(ButBottom)
        End If
        ' CurrPanel is a field number. Each case moves that field's elements in the parallel
        ' control arrays, such as Textbox1, Button1 and Combobox1, that its type uses.
        Select Case ButtonTypeN
            Case Enums._ButtonType.TextBoxVarsMultiLine_0, Enums._ButtonType.TextBoxSingleVar_5, Enums._ButtonType.TextBoxSingleVar_13, Enums._ButtonType.TextBoxVarsMultiLine_30, Enums._ButtonType.TextBoxSingleVar_31, Enums._ButtonType.TextBoxSingleVarOutput_49, Enums._ButtonType.TextBoxVarsMultiLineOutput_99
                Textbox1(CurrPanel).Top = BoxBottom
                Button1(CurrPanel).Top = ButBottom
                If ButtonTypeN = Enums._ButtonType.TextBoxSingleVar_13 Then
                    Button2(CurrPanel).Top = SBoxTop
                End If

            Case Enums._ButtonType.CheckedListBox_102
                ' ObjHeight equals the unscaled BoxBottom and is scaled on its own. Button1 goes
                ' just above the list box, Button2 below Button1, and Buttons 3 and 4 are stacked
                ' against the list box's bottom edge. Button1 and Button3 must be placed before
                ' Button2 and Button4 read their Bottom. These pixel gaps go through ScaleY even
                ' when UseDpiScaling is off.
                ObjHeight = NextBtnTop - ButtonTopAdj '3
                If UseDpiScaling Then ObjHeight = DpiScaler.ScaleY(ObjHeight)
                CheckedListbox1(CurrPanel).Top = ObjHeight
                Button1(CurrPanel).Top = CheckedListbox1(CurrPanel).Top - DpiScaler.ScaleY(1)
                Button2(CurrPanel).Top = Button1(CurrPanel).Bottom + DpiScaler.ScaleY(2)
                Button3(CurrPanel).Top = CheckedListbox1(CurrPanel).Bottom - 2 * Button3(CurrPanel).Height - DpiScaler.ScaleY(1)
                Button4(CurrPanel).Top = Button3(CurrPanel).Bottom + DpiScaler.ScaleY(2)

            Case Enums._ButtonType.TextBox_3, Enums._ButtonType.Spin_7, Enums._ButtonType.TextBoxScroll_33
                Textbox1(CurrPanel).Top = BoxBottom

            Case Enums._ButtonType.DateTimeBox_98
                DateTime1(CurrPanel).Top = BoxBottom

            Case Enums._ButtonType.Spreadsheet_101
                SpreadsheetPanel(CurrPanel).Top = BoxBottom
                ' The button goes 3 scaled pixels below the spreadsheet panel, using the Bottom
                ' just set.
                Button1(CurrPanel).Top = SpreadsheetPanel(CurrPanel).Bottom + DpiScaler.ScaleY(3)

            Case Enums._ButtonType.TextBox_15
                Textbox1(CurrPanel).Top = SBoxTop
                Button2(CurrPanel).Top = SBoxTop

            Case Enums._ButtonType.List_1, Enums._ButtonType.List_40, Enums._ButtonType.List_42, Enums._ButtonType.SolveForList_100
                Combobox1(CurrPanel).Top = BoxBottom

            Case Enums._ButtonType.Combo_4, Enums._ButtonType.Combo_41, Enums._ButtonType.Combo_45
                ' The displayed text is saved, cleared, and written back after the move, so the
                ' combo ends at its new top with the same Text.
                Dim TextStr1 As String = Combobox1(CurrPanel).Text
                Combobox1(CurrPanel).Text = ""
                Combobox1(CurrPanel).Top = BoxBottom
                Combobox1(CurrPanel).Text = TextStr1

            Case Enums._ButtonType.ComboVarSel_43, Enums._ButtonType.ComboVarSel_44
                Dim TextStr1 As String = Combobox1(CurrPanel).Text
                Combobox1(CurrPanel).Text = ""
                Combobox1(CurrPanel).Top = BoxBottom
                Combobox1(CurrPanel).Text = TextStr1
                Button1(CurrPanel).Top = ButBottom



            Case Enums._ButtonType.CheckBox_2, Enums._ButtonType.CheckBoxButton_29
                Checkbox1(CurrPanel).Top = SBoxTop

            Case Enums._ButtonType.Label_6, Enums._ButtonType.LabelTitle_27
                Label1(CurrPanel).Top = SBoxTop

            Case Enums._ButtonType.OldTextBoxPlotStyles_8, Enums._ButtonType.OldTextBoxPlotStyles_9, Enums._ButtonType.OldTextBoxPlotStyles_10, _
                                    Enums._ButtonType.OldTextBoxPlotStyles_11, Enums._ButtonType.OldTextBoxPlotStyles_12
                Textbox1(CurrPanel).Top = SBoxTop
                Button1(CurrPanel).Top = SBoxTop

            Case Enums._ButtonType.CheckBoxPicButton_14, Enums._ButtonType.CheckBoxPicButton_21
                ' The picture and its button go 20 below the adjusted top, which is 30 below the
                ' incoming value. This is computed unscaled and then scaled.
                ObjHeight = NextBtnTop + 20
                If UseDpiScaling Then ObjHeight = DpiScaler.ScaleY(ObjHeight)
                Checkbox1(CurrPanel).Top = SBoxTop
                Picturebox1(CurrPanel).Top = ObjHeight
                Button1(CurrPanel).Top = ObjHeight

            Case Enums._ButtonType.PicBoxSymbols_16, Enums._ButtonType.PicBoxAxis_18, Enums._ButtonType.PicBoxTickGrid_19, Enums._ButtonType.PicBoxSingleColor_20, Enums._ButtonType.PicBoxLines_23, Enums._ButtonType.PicBoxButton_Blend_39
                ObjHeight = NextBtnTop + 20
                If UseDpiScaling Then ObjHeight = DpiScaler.ScaleY(ObjHeight)
                Picturebox1(CurrPanel).Top = ObjHeight
                Button1(CurrPanel).Top = ObjHeight


            Case Enums._ButtonType.ButtonTickRef_17
                Button2(CurrPanel).Top = SBoxTop

            ' Types with an empty case, and any type not listed, move no type-specific control.
            ' Only the Label1 step after the Select can still apply to them.
            Case Enums._ButtonType.OldButtonSaveStyle_22

            Case Enums._ButtonType.ButtonTools_24, Enums._ButtonType.ButtonScatterPlot_46, Enums._ButtonType.ButtonHistogram_47, _
                     Enums._ButtonType.ButtonSpreadSheet_48, Enums._ButtonType.ButtonScatterPlotGS_50, Enums._ButtonType.ButtonScatterPlot3D_52, _
                     Enums._ButtonType.ButtonSurfacePlot3D_53, Enums._ButtonType.ButtonScatterPlotError_54, _
                     Enums._ButtonType.Button3DBarChart1_56, Enums._ButtonType.Button3DBarChart2_57, Enums._ButtonType.ButtonDemingRegPlot_58, _
                     Enums._ButtonType.ButtonBlandAltman_59, Enums._ButtonType.ButtonProbPlot_60, Enums._ButtonType.ButtonBoxPlot1_61, _
                     Enums._ButtonType.ButtonBoxPlot2_62, Enums._ButtonType.ButtonDensityPlot1_63, Enums._ButtonType.ButtonDensityPlot2_64, _
                     Enums._ButtonType.ButtonDotPlot1_65, Enums._ButtonType.ButtonDotPlot2_66, Enums._ButtonType.ButtonErrorBarPlot1_67, _
                     Enums._ButtonType.ButtonErrorBarPlot2_68, Enums._ButtonType.ButtonPercentilePlot1_69, Enums._ButtonType.ButtonPercentilePlot2_70, _
                     Enums._ButtonType.ButtonBarChart1_71, Enums._ButtonType.ButtonBarChart2_72, Enums._ButtonType.ButtonParetoChart_73, _
                     Enums._ButtonType.ButtonGrpSeq_74, Enums._ButtonType.ButtonDblDendro_75, Enums._ButtonType.ButtonPieChart_77, _
                     Enums._ButtonType.ButtonContourPlot_78, Enums._ButtonType.ButtonLinePlot_79, Enums._ButtonType.ButtonRosePlot_80, _
                     Enums._ButtonType.ButtonHistogram1_81, Enums._ButtonType.ButtonHistogram2_82, Enums._ButtonType.ButtonDendrogram_83, _
                     Enums._ButtonType.ButtonForestPlot_84, Enums._ButtonType.ButtonQCPlot_85, Enums._ButtonType.ButtonMosaicPlot_86, _
                     Enums._ButtonType.ButtonCFPlot_94, Enums._ButtonType.ButtonComboPlot1_95, Enums._ButtonType.ButtonComboPlot2_96, _
                     Enums._ButtonType.ButtonErrorBarMeansPlot1_103, Enums._ButtonType.ButtonErrorBarMeansPlot2_104, Enums._ButtonType.ButtonErrorBarDiffsPlot1_105, _
                     Enums._ButtonType.ButtonErrorBarDiffsPlot2_106, Enums._ButtonType.ButtonErrorBarDiffsPlot2G1_107
                Button1(CurrPanel).Top = SBoxTop


            Case Enums._ButtonType.ButtonAction_97
                ObjHeight = NextBtnTop - 4
                If UseDpiScaling Then ObjHeight = DpiScaler.ScaleY(ObjHeight)
                Button1(CurrPanel).Top = ObjHeight

            Case Enums._ButtonType.RadioButton_25
                ObjHeight = NextBtnTop - 2
                If UseDpiScaling Then ObjHeight = DpiScaler.ScaleY(ObjHeight)
                RadioButton1(CurrPanel).Top = ObjHeight

            Case Enums._ButtonType.TextBoxDataBaseName_32
                ObjHeight = NextBtnTop - 1
                If UseDpiScaling Then ObjHeight = DpiScaler.ScaleY(ObjHeight)
                Textbox1(CurrPanel).Top = SBoxTop
                Button1(CurrPanel).Top = ObjHeight

            Case Enums._ButtonType.PicBoxSingleColorNoButton_34, Enums._ButtonType.PicBoxLines_35
                ObjHeight = NextBtnTop + 20
                If UseDpiScaling Then ObjHeight = DpiScaler.ScaleY(ObjHeight)
                Picturebox1(CurrPanel).Top = ObjHeight
            Case Enums._ButtonType.HeadingPanel_36
                ' A heading whose text contains this string-table entry uses HeadingPanel1, placed
                ' 8 above the adjusted top. Any other heading uses HeadingPanel2 at SBoxTop.
                If InStr(TextStr, StringTable.GetString(336934)) Then
                    ObjHeight = NextBtnTop - 4 - 4
                    If UseDpiScaling Then ObjHeight = DpiScaler.ScaleY(ObjHeight)
                    HeadingPanel1(CurrPanel).Top = ObjHeight
                Else
                    HeadingPanel2(CurrPanel).Top = SBoxTop
                End If

            Case Enums._ButtonType.Line_51
                ObjHeight = NextBtnTop - 4 - 4
                If UseDpiScaling Then ObjHeight = DpiScaler.ScaleY(ObjHeight)
                HeadingPanel1(CurrPanel).Top = ObjHeight
            Case Enums._ButtonType.OldShape_37 ' use 'OldShape_37' to blank out unused buttons

            Case Enums._ButtonType.CheckBoxPicBoxButton_38
                Dim ObjHeight2 As Integer
                ' The checkbox sits at SBoxTop, with the picture 18 below the adjusted top and the
                ' button 52 below it. For an incoming top of 50 these are 60, 78 and 112 before
                ' scaling.
                ObjHeight = NextBtnTop + 18
                ObjHeight2 = NextBtnTop + 52
                If UseDpiScaling Then
                    ObjHeight = DpiScaler.ScaleY(ObjHeight)
                    ObjHeight2 = DpiScaler.ScaleY(ObjHeight2)
                End If
                Checkbox1(CurrPanel).Top = SBoxTop
                Picturebox1(CurrPanel).Top = ObjHeight
                Button1(CurrPanel).Top = ObjHeight2
        End Select
        ' Every type except the two label types also moves the field's Label1, when one exists, to
        ' SBoxTop. For the label types the Select has already done this.
        If Not ButtonTypeN = Enums._ButtonType.Label_6 And Not ButtonTypeN = Enums._ButtonType.LabelTitle_27 Then
            If Not Label1(CurrPanel) Is Nothing Then
                Label1(CurrPanel).Top = SBoxTop
            End If
        End If

        _isLayingOut = False
    End Sub

End Class
End Namespace
