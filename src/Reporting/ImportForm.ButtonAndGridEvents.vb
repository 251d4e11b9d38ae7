' Drives a multi-step import wizard from its buttons and from edits in the FarPoint Spread preview
' grid. One click handler changes CurrentStep, hides every panel and shows the ones for the new
' step; the layout depends on whether SourceFile is CSV, fixed-width, delimited or another type.
' The final step turns the preview columns' Tag settings into SourceFile's index arrays, then
' calls LoadFile and reports the result. The row-setting and grid-edit handlers write straight to
' SourceFile or to column state and set IsDirty. A later step or an update button then calls
' ImportFile and ApplySheetLayout to refresh the preview.
Imports System.Windows.Forms
Imports FarPoint.Win.Spread
Imports FarPoint.Win
Imports System.IO
Imports System

Namespace Reporting
Partial Friend NotInheritable Class ImportForm
	Inherits Form

    ''' <summary>
    ''' Every handled event is a button click. The sender's Name is compared with each button's Name
    ''' to choose the action. Help, Save and the two update buttons return early, so only Reset,
    ''' Apply and Cancel go on to redraw the wizard for CurrentStep.
    ''' </summary>
    Private Sub HandleButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles ResetButton.Click, ApplyButton.Click, CancelButton.Click, HelpButton.Click, SaveButton.Click, FixedUpdateBtn.Click, TablesUpdateBtn.Click
        Dim i As Integer
        Dim msg As String
        Dim col As Integer
        Dim varNames() As String
        Dim selected() As Integer
        Dim v, idx, varIdx As Integer
        Dim note, header As String
        Dim buttonName As String = CType(sender, Button).Name

        ' Closes with DialogResult.Cancel before any step or panel state is touched.
        If buttonName = HelpButton.Name Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Exit Sub
        End If

        ' The button named ResetButton moves one step forward, ApplyButton one step back, and
        ' CancelButton jumps straight to the final step 4 with DialogResult.OK.
        If buttonName = ResetButton.Name Then
            CurrentStep += 1
        ElseIf buttonName = ApplyButton.Name Then
            CurrentStep -= 1
        ElseIf buttonName = CancelButton.Name Then
            Me.DialogResult = DialogResult.OK
            CurrentStep = 4
        Else
            If buttonName = SaveButton.Name Then
                ' Selects every entry in ItemList and scrolls back to the top; the wizard step
                ' does not change.
                With ItemList
                    For i = 0 To .Items.Count - 1
                        .SetSelected(i, True)
                    Next
                    .TopIndex = 0
                End With
                Exit Sub
            End If
            ' Re-reads the file with the current settings and redraws the preview. The button is
            ' then disabled and IsDirty cleared until another setting change marks the preview
            ' stale again.
            If buttonName = FixedUpdateBtn.Name Then
                ImportFile()
                ApplySheetLayout(False)
                FixedUpdateBtn.Enabled = False
                IsDirty = False
                Exit Sub
            End If
            If buttonName = TablesUpdateBtn.Name Then
                ImportFile()
                ApplySheetLayout(False)
                TablesUpdateBtn.Enabled = False
                IsDirty = False
                Exit Sub
            End If
        End If

        ' The back and forward buttons are re-enabled from the new step. At MinStep or MaxStep the
        ' matching button is greyed out, so CurrentStep cannot leave that range by those buttons.
        If CurrentStep > MinStep Then
            ApplyButton.Enabled = True
        Else
            ApplyButton.Enabled = False
        End If
        If CurrentStep < MaxStep Then
            ResetButton.Enabled = True
        Else
            ResetButton.Enabled = False
        End If

        ' Every step panel is hidden first, so each Case below only has to show its own panels.
        SidePanel.Visible = False
        SubheadingPanel.Visible = False
        RightPanel.Visible = False
        LeftPanel.Visible = False
        GB_DataPreview.Visible = False
        GB_ImportInfo.Visible = False
        HeadingPanel.Visible = False
        FooterPanel.Visible = False
        GB_Progress.Visible = False
        GB_Encoding.Visible = False

        Select Case CurrentStep
            Case 1
                ' Fixed-width and delimited files show SidePanel. CSV has no such panel, disables
                ' the back button and sets a subheading. Any other type gets only the shared
                ' heading panels.
                Select Case SourceFile.Type
                    Case DataTypes._FileList.ASCII_Fixed, DataTypes._FileList.ASCII_Delimited
                        TopLabelPanel.LabelText = StringTable.GetString(473793)
                        SidePanel.Visible = True
                    Case DataTypes._FileList.ASCII_CSV
                        TopLabelPanel.LabelText = StringTable.GetString(473848)
                        ApplyButton.Enabled = False
                        SubheadingPanel.LabelText = StringTable.GetString(473417)
                End Select
                SubheadingPanel.Visible = True
                HeadingPanel.Visible = True
                HeadingPanel.Dock = DockStyle.Fill
                Me.AcceptButton = ResetButton

            Case 2
                GB_DataPreview.LabelText = StringTable.GetString(472709) & ValueFormatter.FormatName(SourceFile.Name(6), False) & StringTable.GetString(472732)
                Panel_DataPreviewHeading.Visible = False
                Label_DataPreviewNotes.Visible = False
                Select Case SourceFile.Type
                    ' Text-based files take this branch. Delimited files show LeftPanel and
                    ' fixed-width files show RightPanel, each above the preview in a 200-unit
                    ' heading scaled for DPI. CSV only changes the top label.
                    Case DataTypes._FileList.ASCII_CSV, DataTypes._FileList.ASCII_Fixed, DataTypes._FileList.ASCII_Delimited
                        TopLabelPanel.LabelText = StringTable.GetString(473921)
                        If SourceFile.Type = DataTypes._FileList.ASCII_Delimited Then
                            LeftPanel.Visible = True
                            HeadingPanel.Visible = True
                            HeadingPanel.Height = DpiScaler.ScaleValue(200)
                            HeadingPanel.Dock = DockStyle.Top
                            GB_DataPreview.LabelText = StringTable.GetString(473980)
                        ElseIf SourceFile.Type = DataTypes._FileList.ASCII_Fixed Then
                            ' Disabled on entry so it only lights up once a later setting change
                            ' calls for a refresh.
                            FixedUpdateBtn.Enabled = False
                            RightPanel.Visible = True
                            HeadingPanel.Visible = True
                            HeadingPanel.Height = DpiScaler.ScaleValue(200)
                            HeadingPanel.Dock = DockStyle.Top
                            GB_DataPreview.LabelText = StringTable.GetString(474116)
                        Else
                            TopLabelPanel.LabelText = StringTable.GetString(474260)
                        End If
                        ' Re-imports only when a row setting has changed since the last read, so
                        ' moving back and forth does not re-read an unchanged file. IsDirty is not
                        ' cleared here.
                        If IsDirty Then
                            ImportFile()
                        End If
                    Case Else
                        ' Files with tables or sheets disable the table refresh button. The footer
                        ' holding it is shown only when _importMode is above 1.
                        If SourceFile.HasTables Or SourceFile.HasSheets Then
                            If _importMode > 1 Then
                                FooterPanel.Visible = True
                            End If
                            TablesUpdateBtn.Enabled = False
                        End If
                        TopLabelPanel.LabelText = StringTable.GetString(473454)
                End Select
                GB_Encoding.Visible = SourceFile.NeedsEncoding
                GB_DataPreview.Visible = True
                Me.AcceptButton = ResetButton
                ApplySheetLayout(False)

            Case 3
                Select Case SourceFile.Type
                    Case DataTypes._FileList.ASCII_CSV, DataTypes._FileList.ASCII_Fixed, DataTypes._FileList.ASCII_Delimited
                        TopLabelPanel.LabelText = StringTable.GetString(474321)
                    Case Else
                        TopLabelPanel.LabelText = StringTable.GetString(474410)
                End Select
                ' Makes sure the final preview matches the current settings before the user
                ' confirms. IsDirty is cleared here so step 2 will not import again.
                If IsDirty Then
                    ImportFile()
                    ApplySheetLayout(False)
                    IsDirty = False
                End If
                GB_DataPreview.LabelText = StringTable.GetString(474499) & ValueFormatter.FormatName(SourceFile.Name(6), False) & StringTable.GetString(472732)
                Panel_DataPreviewHeading.Visible = True
                Label_DataPreviewNotes.Visible = True
                GB_DataPreview.Visible = True
                GB_ImportInfo.Visible = True
                Me.AcceptButton = CancelButton
                ' Step 3 is the only place the layout is applied with True, and it also shows the
                ' preview heading and notes; steps 2 and the update buttons pass False.
                ApplySheetLayout(True)

            Case 4
                TopLabelPanel.LabelText = StringTable.GetString(474590)
                GB_Progress.Dock = DockStyle.Fill
                GB_Progress.Visible = True
                BackPanel.Padding = New Padding(5)
                ContentPanel.Visible = False
                Me.Height = DpiScaler.ScaleValue(250)

                ' ImportVar is used from index 1. Example: _varCount = 5 with columns 2 and 4
                ' excluded gives ImportVar(1..3) = 1, 3, 5 and NumVarsToImport = 3, after which
                ' the array is cut down to that count.
                ReDim SourceFile.ImportVar(_varCount)
                SourceFile.NumVarsToImport = 0
                For col = 1 To _varCount
                    ' Variables past the sheet's last column are never counted as imported, even
                    ' when _varCount is larger.
                    If col <= FPSPreview_Sheet1.ColumnCount Then
                        If CellWriter.IsIncluded(CStr(FPSPreview_Sheet1.Columns(col - 1).Tag)) Then
                            SourceFile.NumVarsToImport += 1
                            SourceFile.ImportVar(SourceFile.NumVarsToImport) = col
                        End If
                    End If
                Next
                ReDim Preserve SourceFile.ImportVar(SourceFile.NumVarsToImport)

                ' An import list is built only when some columns are left out. varNames holds "1"
                ' to "N" from index 1, and selected holds zero-based positions; with the example
                ' above that is 0, 2, 4. When every column is kept the list string is empty.
                If SourceFile.NumVarsToImport <> _varCount Then
                    ReDim varNames(_varCount)
                    For v = 1 To _varCount
                        varNames(v) = CStr(v)
                    Next
                    ReDim selected(SourceFile.NumVarsToImport)
                    For idx = 1 To SourceFile.NumVarsToImport
                        selected(idx - 1) = SourceFile.ImportVar(idx) - 1
                    Next
                    SourceFile.ImportListString = ValueFormatter.BuildListString(SourceFile.NumVarsToImport, varNames, selected, False, False)
                Else
                    SourceFile.ImportListString = ""
                End If

                ' From here on _varCount holds the number of imported variables, not the number of
                ' columns in the file.
                _varCount = SourceFile.NumVarsToImport
                ReDim SourceFile.SDTNewVarNo(_varCount)
                ReDim SourceFile.SDTOrigVarNo(_varCount)
                ReDim SourceFile.SDTDataType(_varCount)
                SourceFile.NumSpecialDataTypes = 0
                ' Records each imported column whose kind is not Number. SDTNewVarNo is its
                ' position among the imported variables and SDTOrigVarNo its column in the file.
                ' Example: if column 3 above is text, entry 1 is new 2, original 3.
                For varIdx = 1 To _varCount
                    ' Stops at the first imported column past the sheet's width, so later entries
                    ' are not checked.
                    If SourceFile.ImportVar(varIdx) > FPSPreview_Sheet1.ColumnCount Then
                        Exit For
                    End If
                    If CellWriter.GetDataKind(CStr(FPSPreview_Sheet1.Columns(SourceFile.ImportVar(varIdx) - 1).Tag)) <> DataTypes.DataKind.Number Then
                        SourceFile.NumSpecialDataTypes += 1
                        SourceFile.SDTNewVarNo(SourceFile.NumSpecialDataTypes) = varIdx
                        SourceFile.SDTOrigVarNo(SourceFile.NumSpecialDataTypes) = SourceFile.ImportVar(varIdx)
                        SourceFile.SDTDataType(SourceFile.NumSpecialDataTypes) = CellWriter.GetDataKind(CStr(FPSPreview_Sheet1.Columns(SourceFile.ImportVar(varIdx) - 1).Tag))
                    End If
                Next
                ' Shrinks the three arrays to the special-type count while keeping their values.
                ' As with ImportVar, index 0 stays unused.
                ReDim Preserve SourceFile.SDTNewVarNo(SourceFile.NumSpecialDataTypes)
                ReDim Preserve SourceFile.SDTOrigVarNo(SourceFile.NumSpecialDataTypes)
                ReDim Preserve SourceFile.SDTDataType(SourceFile.NumSpecialDataTypes)

                ' Lets the progress box paint before the load starts, and lets the hide take
                ' effect before the message box appears.
                ProgressReporter.DoEvents()
                LoadFile(False)
                Me.Hide()
                ProgressReporter.DoEvents()

                ' HasError after LoadFile decides between a success summary and a failure message.
                ' When encoding is needed and errors were counted, an error-icon message replaces
                ' the success one.
                If Not HasError Then
                    header = StringTable.GetString(459048) & ValueFormatter.FormatName(SourceFile.Name(3), False) & StringTable.GetString(474645)
                    note = StringTable.GetString(474700)
                    If SourceFile.NeedsEncoding Then
                        If SourceFile.NumEncodingErrors > 0 Then
                            msg = StringTable.GetString(474892) & ValueFormatter.FormatName(SourceFile.Name(3), False) & StringTable.GetString(475019)
                            msg &= StringTable.GetString(475024)
                            msg &= StringTable.GetString(475147)
                            msg &= StringTable.GetString(475329)
                            MessageBox.Show(AppContext.ActiveDocument.GetOwnerWindow(), msg, StringTable.GetString(469820), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Else
                            msg = header
                            msg = msg & StringTable.GetString(196811) & note
                            msg &= StringTable.GetString(475501)
                            msg &= StringTable.GetString(475526)
                            msg &= StringTable.GetString(475768)
                            MessageBox.Show(AppContext.ActiveDocument.GetOwnerWindow(), msg, StringTable.GetString(476050), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        End If
                    Else
                        msg = header
                        ' ExtraNote is placed between the header and the note only when it is not
                        ' empty.
                        If ExtraNote <> "" Then
                            msg = msg & StringTable.GetString(476085) & ExtraNote & StringTable.GetString(476174)
                        End If
                        msg = msg & StringTable.GetString(196811) & note
                        MessageBox.Show(AppContext.ActiveDocument.GetOwnerWindow(), msg, StringTable.GetString(476050), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End If
                Else
                    msg = StringTable.GetString(476259) & ValueFormatter.FormatName(SourceFile.Name(3), False) & StringTable.GetString(198807)
                    MessageBox.Show(AppContext.ActiveDocument.GetOwnerWindow(), msg, StringTable.GetString(476346), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
                ' The form closes on every outcome of step 4, after the message box has been
                ' shown.
                Me.Close()
        End Select
    End Sub

    Private Sub OnRowSettingsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChoiceBox.TextChanged, SecondChoiceBox.TextChanged
        ' Row settings are stored on SourceFile right away. The preview is only marked stale when
        ' the file has a header row. A typed number is read as it is; a chosen entry, whose text is
        ' hidden, by its place in the list (lines 1, 2, ...; names row none, 1, 2, ...).
        SourceFile.LinesPerObs = CInt(MathHelper.ParseValue(ChoiceBox.Text, Math.Max(ChoiceBox.SelectedIndex, 0) + 1))
        SourceFile.VarNamesRow = CInt(MathHelper.ParseValue(SecondChoiceBox.Text, Math.Max(SecondChoiceBox.SelectedIndex, 0)))
        If _hasHeaderRow Then
            IsDirty = True
            HighlightSelectedLine()
        End If
    End Sub

    ''' <summary>
    ''' _isDelimited is True only while the two column handlers run for the selected range's first
    ''' column, and is set back to False right after.
    ''' </summary>
    Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles FPSPreview.SelectionChanged
        _isDelimited = True
        Me.OnActiveColumnChanged(e.Range.Column)
        Me.OnColumnSelectionChanged(e.Range.Column)
        _isDelimited = False
    End Sub

    Private Sub OnEditorNotify(ByVal sender As Object, ByVal e As EditorNotifyEventArgs) Handles FPSPreview.EditChange
        ' Only edits in rows 0 and 1 of a file with a header row are handled, and only when the
        ' editor is a combo box; other edits change no column state.
        If _hasHeaderRow Then
            If e.Row <= 1 Then
                If TypeOf e.EditingControl Is FpCombo Then
                    Dim index As Integer = DirectCast(e.EditingControl, FpCombo).SelectedIndex
                    ' The combo's SelectedIndex is cast directly to DataKind, so the combo items
                    ' must stay in enum order. e.Column is 0-based, ApplyColumnImportState takes a 1-based
                    ' column, and the column's current include flag is kept.
                    Me.ApplyColumnImportState(e.Column + 1, CellWriter.IsIncluded(CStr(FPSPreview_Sheet1.Columns(e.Column).Tag)), CType(index, DataTypes.DataKind), True)
                End If
            End If
        End If
    End Sub
End Class
End Namespace
