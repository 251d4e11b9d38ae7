' Runs a step-by-step guide over the panel form and handles saving, loading and updating macro
' data for its fields. ApplyGuideCommand reads a mode string and sets the guide buttons and menu
' items. It loads the guide through GuideEngine on first use, moves one step, then recolors
' controls according to the session's HighlightMode. The macro methods share tfilename, NumFields,
' ControlDefs and ProcIdNum with ButtonMetrics, which reads or writes the records and then
' repaints the panel with FillPanelControls. Loading and resetting do nothing while
' ReportSettings.MacroRunning is nonzero.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

    'This form has controls stored in an array - the following array is used to hold their dimensions.
    '
    'This type is used to hold the panel-specific variables.  These variables are resized
    'when each panel is shown. They are persistent.  They always reflect the current state
    'of the panel in terms of size, # fields, fields colored, etc.
    '
    '


    Private Sub ApplyGuideCommand(ByVal Mode As String)
        ' Never assigned, so it keeps the default Color value when passed to ColorField; menuColor
        ' below is the same and resets the menu back colors to that default.
        Dim noColor As Color
        ' Direction code passed to MoveStep: 1 for the first two modes and 2 for the third. If no
        ' mode matches, it stays 0 and a step move still happens with 0.
        Dim MinOrMax As Integer
        Mode = UCase(Mode)
        Dim menuColor As Color
        If Mode = StringTable.GetString(341008) Then
            ' The button caption serves as the guide's on/off state: while it shows this text the
            ' guide is running, so this branch stops it.
            If GetButtonOrangeA2().Text = StringTable.GetString(341019) Then 'Stop the Guide
                MinOrMax = 0
                _guideSession.HighlightMode = 0
                If _guideSession.RichTextFieldFlag = 1 Then 'Reset Special RichTextBox field
                    ' Runs before CurrentStepIndex and HighlightColor are cleared below, so the
                    ' field of the step being left can still be found and restored.
                    GuideEngine.ColorField(_guideSession.Steps(_guideSession.CurrentStepIndex).FieldIndex, _guideSession.HighlightColor, noColor, _guideSession.FieldBackColor, noColor, ControlDefs, Me)
                End If
                _guideSession.StepNumber = 0
                _guideSession.HighlightColor = Color.Empty
                _guideSession.CurrentStepIndex = 0
                GetButtonOrangeD().Visible = True
                GetPanelD().Visible = False
                GetButtonOrangeA2().Text = StringTable.GetString(328985)
                GetButtonOrangeA2().Image = DpiScaler.ApplyOpacity(Icons.GuideMe_Small, 1, True)
                GetGreenButton().BackColor = Color.Transparent
                GetGreenButton().ForeColor = Color.White
                GetAboutMenu().BackColor = menuColor
                GetRunMenu().BackColor = menuColor
                GetButtonOrangeB2().Enabled = False
                GetButtonOrangeC2().Enabled = False
                Menu_Help_GuideMe_Start.Text = StringTable.GetString(341028)
                Menu_Help_GuideMe_Start.Image = DpiScaler.ApplyOpacity(Icons.GuideMe_Small, 1, True)
                Menu_Help_GuideMe_Forward.Enabled = False
                Menu_Help_GuideMe_Backward.Enabled = False
                ' Stopping returns here, so it never loads the guide or moves a step.
                Exit Sub
            Else 'Start the Guide
                MinOrMax = 1
                GetPanelD().Visible = True
                GetButtonOrangeD().Visible = False
                GetButtonOrangeB2().Enabled = True
                GetButtonOrangeA2().Text = StringTable.GetString(341019)
                GetButtonOrangeA2().Image = DpiScaler.ApplyOpacity(Icons.GuideMe_Stop_Small, 1, True)
                Menu_Help_GuideMe_Forward.Enabled = True
                Menu_Help_GuideMe_Start.Text = StringTable.GetString(341041)
                Menu_Help_GuideMe_Start.Image = DpiScaler.ApplyOpacity(Icons.GuideMe_Stop_Small, 1, True)
            End If
        ElseIf Mode = StringTable.GetString(341052) Then
            ' StepNumber is read before MoveStep changes it, so the C2 button and the Backward
            ' item follow the step number from before the move.
            If _guideSession.StepNumber > 0 Then
                GetButtonOrangeC2().Enabled = True
                Menu_Help_GuideMe_Backward.Enabled = True
            Else
                GetButtonOrangeC2().Enabled = False
                Menu_Help_GuideMe_Backward.Enabled = False
            End If
            MinOrMax = 1
        ElseIf Mode = StringTable.GetString(341067) Then
            ' The threshold is higher in this mode: for example, StepNumber 3 enables C2 and
            ' Backward, while 2 disables them.
            If _guideSession.StepNumber > 2 Then
                GetButtonOrangeC2().Enabled = True
                Menu_Help_GuideMe_Backward.Enabled = True
            Else
                GetButtonOrangeC2().Enabled = False
                Menu_Help_GuideMe_Backward.Enabled = False
            End If
            MinOrMax = 2
        End If

        ' The guide is loaded lazily on the first command that gets this far and is not stopping.
        If _guideSession.Initialized = 0 Then
            GuideEngine.LoadGuide(Me, _guideSession)
        End If

        ' With no steps there is nothing to move; the button states set above are left as they
        ' are.
        If _guideSession.StepCount = 0 Then
            Exit Sub
        End If
        GuideEngine.MoveStep(MinOrMax, _guideSession, ControlDefs, Me)

        ' HighlightMode is read after the move. When it is 1, B2 and Forward are disabled, the
        ' menus take the active color and focus goes to the green button.
        If _guideSession.HighlightMode = 1 Then
            GetButtonOrangeB2().Enabled = False
            GetGreenButton().ForeColor = Color.Yellow
            GetAboutMenu().BackColor = _guideSession.ActiveMenuColor
            GetRunMenu().BackColor = _guideSession.ActiveMenuColor
            Dim bFocus As Boolean
            Menu_Help_GuideMe_Forward.Enabled = False
            bFocus = GetGreenButton().Focus()

            If _guideSession.RichTextFieldFlag = 1 Then 'A RichTextBox field exists

                ' Colors the field of the step that MoveStep has just made current.
                GuideEngine.ColorField(_guideSession.Steps(_guideSession.CurrentStepIndex).FieldIndex, _guideSession.HighlightColor, noColor, _guideSession.FieldBackColor, noColor, ControlDefs, Me)

            End If
        Else
            ' Otherwise the highlight colors are restored and forward movement is enabled again.
            GetGreenButton().ForeColor = Color.White
            GetAboutMenu().BackColor = menuColor
            GetRunMenu().BackColor = menuColor
            GetButtonOrangeB2().Enabled = True
            Menu_Help_GuideMe_Forward.Enabled = True
        End If
    End Sub


    Public Function MacroSaveTemplate() As Boolean

        ' MacroMode is 1 for writing here and 0 for reading in LoadMacro.
        ReportSettings.MacroMode = 1
        tfilename = System.IO.Path.Combine(ReportSettings.DocumentInfo.TemplateFolder, Trim(ReportSettings.DocumentInfo.TemplateName))
        Dim folderName As String
        Dim Dummy As Integer
        Dim fileName As String = ""
        ' Splits the path so the folder can be checked first; a missing folder gives the failure
        ' note and nothing is written.
        FileHelper.SplitPath(tfilename, folderName, fileName)
        If FileHelper.FolderExists(folderName) Then
            ' Dummy is set by the write. Only 1 gives the first note; any other value gives the
            ' same note as a missing folder, and the function returns False.
            ButtonMetrics.WriteChunkedRecords(Dummy, 2, tfilename, NumFields, ControlDefs, ProcIdNum)
            If Dummy = 1 Then
                NoteWriter.AppendText(RichTextBox_Notes, StringTable.GetString(341084))
                MacroSaveTemplate = True
            Else
                NoteWriter.AppendText(RichTextBox_Notes, StringTable.GetString(341173))
                MacroSaveTemplate = False
            End If
        Else
            NoteWriter.AppendText(RichTextBox_Notes, StringTable.GetString(341173))
            MacroSaveTemplate = False
        End If
    End Function

    Public Sub LoadMacro()
        If ReportSettings.MacroRunning = 0 Then
            ReportSettings.MacroMode = 0
            tfilename = ReportSettings.DocumentInfo.MacroFileName 'primary macro filename
            ' Fills ControlDefs and NumFields from the macro file, then repaints the panel from
            ' them. The note shows tfilename between two table strings.
            ButtonMetrics.ProcessRecords(tfilename, NumFields, ProcIdNum, ControlDefs)
            ButtonMetrics.FillPanelControls(ControlDefs, NumFields, Me)
            NoteWriter.AppendText(RichTextBox_Notes, StringTable.GetString(336857) & tfilename & StringTable.GetString(336876))
            Cursor.Current = Cursors.Default
        End If
    End Sub
    Public Sub PanelResetStuff()
        If ReportSettings.MacroRunning = 0 Then
            ' Resets the entries within ControlDefs and then repaints the panel, the same way
            ' LoadMacro does after reading.
            ButtonMetrics.CopyEntries(ControlDefs, NumFields)
            ButtonMetrics.FillPanelControls(ControlDefs, NumFields, Me)
            Cursor.Current = Cursors.Default
        End If
    End Sub

    Public Sub MacroOptionUpdate()
        'Purpose: Update a given panel's options with HISTORY information
        Dim ln1 As Integer
        Dim i As Integer

        ' The field number is 1-based and must lie within 1..NumFields; any other value leaves
        ' everything unchanged.
        ln1 = ReportSettings.DocumentInfo.FieldNumber
        If ln1 >= 1 And ln1 <= NumFields Then
            ' Values is 1-based and ParagraphValues 0-based: Values(1) goes to ParagraphValues(0).
            ' A ValueCount of 0 copies nothing but still repaints.
            For i = 1 To ReportSettings.DocumentInfo.ValueCount
                ControlDefs(ln1).ParagraphValues(i - 1) = ReportSettings.DocumentInfo.Values(i)
            Next i
            ButtonMetrics.FillPanelControls(ControlDefs, NumFields, Me)
        End If

    End Sub

    Private Sub OnGuideMeRefresh(ByVal sender As Object, ByVal e As EventArgs)

        ' ToggleAutoSave runs only when activation is not suppressed and DPI scaling is in use.
        If ReportSettings.SuppressActivate = False Then
            If UseDpiScaling = True Then
                ToggleAutoSave()
            End If
        End If
    End Sub
End Class
End Namespace
