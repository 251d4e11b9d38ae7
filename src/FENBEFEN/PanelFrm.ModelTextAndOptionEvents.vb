' Builds model text for the panel form's text fields and keeps the form's control definitions in
' step with its check boxes, radio buttons and combo boxes. The handlers find the sender's
' position in its control array with Array.IndexOf and use that same position to index
' ControlDefs, so each control array and ControlDefs must stay aligned. A handled change writes
' into ParagraphValues(0), goes on to SeriesBuilder.HandleKeyAction when the definition's
' intensity is positive, and then runs follow-up steps chosen by ProcIdNum. LoadValues and
' UpdateSubsets share one pattern: ModelBuilder2 builds text from several ControlDefs entries,
' SpecParser.ProtectTokens processes it, and the result goes into one field's definition and text
' box.
Imports RENLEVO1
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the model-text field for the current procedure, and runs again from
    ''' CheckBox_CheckStateChanged when check box 242 changes under procedure 427.
    ''' </summary>
    Private Sub LoadValues()
        Dim s As String
        Dim fieldnum As Integer
        ' ProcIdNum picks the ControlDefs indexes passed to ModelBuilder2 and the target field.
        ' Any procedure not listed leaves every field unchanged.
        Select Case ProcIdNum
            Case 157, 158, 159, 373
                s = ""
                fieldnum = 30
                Try
                    ' ModelBuilder2 builds the text into s from the given ControlDefs entries. The
                    ' target field number is passed as well, and the result is written back to
                    ' that same index.
                    ModelBuilder2.SetupModel(ControlDefs, 204, 205, 247, 243, fieldnum, 244, s)
                    s = SpecParser.ProtectTokens(s)
                    ControlDefs(fieldnum).ParagraphValues(0) = s
                    Textbox1(fieldnum).Text = s
                Catch ex As Exception
                    ' On any exception the text box shows a fixed message from the string table,
                    ' and ParagraphValues(0) keeps its previous value.
                    Textbox1(fieldnum).Text = StringTable.GetString(339372)
                End Try
                ' Clears s so the next branch starts from empty text.
                s = ""
            Case 427
                s = ""
                fieldnum = 30
                Try
                    ' This variant also passes index 242, the same check box whose change reruns
                    ' LoadValues for procedure 427.
                    ModelBuilder2.SetupModelFromRows(ControlDefs, 204, 205, 247, 243, 242, fieldnum, 244, s)
                    s = SpecParser.ProtectTokens(s)
                    ControlDefs(fieldnum).ParagraphValues(0) = s
                    Textbox1(fieldnum).Text = s
                Catch ex As Exception
                    Textbox1(fieldnum).Text = StringTable.GetString(339372)
                End Try
                s = ""
            Case 429, 430
                s = ""
                fieldnum = 30
                Try
                    ModelBuilder2.SetupModelFromRows(ControlDefs, 204, 205, 247, 243, 243, fieldnum, 244, s) 'input varlist to fieldnum str(0)
                    s = SpecParser.ProtectTokens(s)
                    ' After protection, one string-table token is swapped for another. Here the
                    ' result is only shown in the text box and is not written to ControlDefs.
                    s = Replace(s, StringTable.GetString(198178), StringTable.GetString(339469))
                    Textbox1(fieldnum).Text = s
                Catch ex As Exception
                    Textbox1(fieldnum).Text = StringTable.GetString(339372)
                End Try
                s = ""
            Case 160, 383, 384
                s = ""
                fieldnum = 67
                Try
                    ModelBuilder2.SetupModel(ControlDefs, 1, 3, 98, 110, fieldnum, 128, s)
                    s = SpecParser.ProtectTokens(s)
                    ControlDefs(fieldnum).ParagraphValues(0) = s
                    Textbox1(fieldnum).Text = s
                Catch ex As Exception
                    Textbox1(fieldnum).Text = StringTable.GetString(339372)
                End Try
                s = ""

            Case 386, 389
                s = ""
                fieldnum = 67
                Try
                    ModelBuilder2.SetupModel(ControlDefs, 1, 3, 98, 110, fieldnum, 128, s)
                    s = SpecParser.ProtectTokens(s)
                    ControlDefs(fieldnum).ParagraphValues(0) = s
                    Textbox1(fieldnum).Text = s
                Catch ex As Exception
                    Textbox1(fieldnum).Text = StringTable.GetString(339372)
                End Try
                s = ""

            Case 161, 390
                s = ""
                fieldnum = 67
                Try
                    ModelBuilder2.SetupModel(ControlDefs, 1, 3, 21, 22, fieldnum, 24, s)
                    s = SpecParser.ProtectTokens(s)
                    ControlDefs(fieldnum).ParagraphValues(0) = s
                    Textbox1(fieldnum).Text = s
                Catch ex As Exception
                    Textbox1(fieldnum).Text = StringTable.GetString(339372)
                End Try
                s = ""

            Case 162, 421, 422, 423
                s = ""
                fieldnum = 67
                Try
                    ModelBuilder2.SetupModel(ControlDefs, 1, 9, 10, 110, fieldnum, 128, s)
                    s = SpecParser.ProtectTokens(s)
                    ControlDefs(fieldnum).ParagraphValues(0) = s
                    Textbox1(fieldnum).Text = s
                Catch ex As Exception
                    Textbox1(fieldnum).Text = StringTable.GetString(339372)
                End Try
                s = ""

            Case 381
                s = ""
                fieldnum = 67
                Try
                    ModelBuilder2.SetupModel(ControlDefs, 4, 9, 10, 110, fieldnum, 128, s)
                    s = SpecParser.ProtectTokens(s)
                    ControlDefs(fieldnum).ParagraphValues(0) = s
                    Textbox1(fieldnum).Text = s
                Catch ex As Exception
                    Textbox1(fieldnum).Text = StringTable.GetString(339372)
                End Try
                s = ""

            Case 201, 202
                ' Fields 167 to 169 are filled only in advanced mode. Otherwise the field keeps
                ' whatever it already holds.
                If AdvancedMode = True Then
                    s = ""
                    fieldnum = 168

                    ' The two arrays are passed as parallel lists of ControlDefs indexes. Position
                    ' 0 pairs 27 with 28.
                    Dim prevIndexes1() As Integer = {27, 130, 60, 149, 150, 151, 152}
                    Dim prevIndexes2() As Integer = {28, 148, 203, 205, 211, 216, 220}
                    Try
                        ModelBuilder2.SetupModelFromLists(ControlDefs, 0, 1, prevIndexes1, prevIndexes2, 167, fieldnum, 169, 100, s, 0)
                        s = SpecParser.ProtectTokens(s)
                        ControlDefs(fieldnum).ParagraphValues(0) = s
                        Textbox1(fieldnum).Text = s
                    Catch ex As Exception
                        Textbox1(fieldnum).Text = StringTable.GetString(339372)
                    End Try
                    s = ""
                End If
            Case 203
                If AdvancedMode = True Then
                    s = ""
                    fieldnum = 168

                    Dim prevIndexes1() As Integer = {27, 130, 60, 149, 150, 151, 152}
                    ' Identical to the 201/202 branch except that the first entry of the second
                    ' list is negated (-28 instead of 28).
                    Dim prevIndexes2() As Integer = {-28, 148, 203, 205, 211, 216, 220}
                    Try
                        ModelBuilder2.SetupModelFromLists(ControlDefs, 0, 1, prevIndexes1, prevIndexes2, 167, fieldnum, 169, 100, s, 0)
                        s = SpecParser.ProtectTokens(s)
                        ControlDefs(fieldnum).ParagraphValues(0) = s
                        Textbox1(fieldnum).Text = s
                    Catch ex As Exception
                        Textbox1(fieldnum).Text = StringTable.GetString(339372)
                    End Try
                    s = ""
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Same build, protect and store pattern as LoadValues, applied to field 165 for procedures 386
    ''' and 389.
    ''' </summary>
    Private Sub UpdateSubsets()
        'put into this procedure all of the special code to format subsets variables from their data check textboxes
        Select Case ProcIdNum
            Case 386, 389
                Dim s As String
                Dim fieldnum As Integer
                s = ""
                fieldnum = 165
                Try
                    ModelBuilder2.SetupModel(ControlDefs, 1, 70, 71, 161, fieldnum, 162, s)
                    s = SpecParser.ProtectTokens(s)
                    ControlDefs(fieldnum).ParagraphValues(0) = s
                    Textbox1(fieldnum).Text = s
                Catch ex As Exception
                    Textbox1(fieldnum).Text = StringTable.GetString(339372)
                End Try
                s = ""
        End Select
    End Sub

    Private Sub ColorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim j As Integer = Array.IndexOf(Me.Button1, sender)
    End Sub
    Private Sub PictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim j As Integer = Array.IndexOf(Me.Picturebox1, sender)
    End Sub
    Private Sub CheckBox_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim chk As CheckBoxNC
        Dim i As Integer = Array.IndexOf(Me.Checkbox1, sender)
        ' CheckState converts to 0 when unchecked, 1 when checked and 2 when indeterminate, so the
        ' stored value is one of those three numbers.
        ControlDefs(i).ParagraphValues(0) = Math.Abs(CInt(Checkbox1(i).CheckState))
        If ControlDefs(i).type = 29 Then
            chk = Checkbox1(i)
            ' Definitions of type 29 draw their own check image, so it is swapped to match the new
            ' Checked state.
            chk.Image = If(chk.Checked, DpiScaler.ApplyOpacity(Icons.Checkbox_True, 1.0, True), DpiScaler.ApplyOpacity(Icons.Checkbox_False, 1.0, True))
        End If
        ' Only definitions with positive intensity pass the change to SeriesBuilder, and a
        ' disabled box does not pass it on.
        If ControlDefs(i).intensity > 0 Then
            If Checkbox1(i).Enabled Then
                SeriesBuilder.HandleKeyAction(3, i, ControlDefs, Me)
            End If
        End If

        Select Case ProcIdNum
            Case 201, 202, 203
                'make sure if a row cont option is chosen for a char tab, then do not allow any other row cont char tabs
                Select Case i
                    ' Boxes 161 to 166 act as one exclusive group. Checking one clears the stored
                    ' value of every other box in the group, while unchecking one exits at once.
                    Case 161, 162, 163, 164, 165, 166
                        If ControlDefs(i).ParagraphValues(0) = 0 Then Exit Select
                        Dim j As Integer
                        Dim iChecked As Integer = 0
                        For j = 161 To 166
                            If j = i Then Continue For
                            If ControlDefs(j).ParagraphValues(0) = 1 Then
                                ControlDefs(j).ParagraphValues(0) = 0
                                iChecked = j
                            End If
                        Next j
                        If iChecked > 0 Then
                            ' Unchecking the box on screen raises this handler again for that box.
                            ' Its stored value is already 0, so that nested call exits at the zero
                            ' check.
                            Checkbox1(iChecked).CheckState = CheckState.Unchecked
                        End If
                End Select
            Case 393
                Select Case i
                    Case 2, 7
                        If ControlDefs(i).ParagraphValues(0) = 1 Then
                            ' A suffix from the string table is appended while the box is checked
                            ' and removed again when it is unchecked, before the tables are
                            ' refreshed.
                            Checkbox1(i).Text &= StringTable.GetString(233986)
                        Else
                            Checkbox1(i).Text = Replace(Checkbox1(i).Text, StringTable.GetString(233986), "")
                        End If
                        RefreshTables()
                End Select

            Case 427
                Select Case i
                    Case 242
                        LoadValues()
                End Select
                ' Resets the cursor after the possibly slow LoadValues call.
                Cursor.Current = Cursors.Default
        End Select
    End Sub
    Private Sub RadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim j As Integer = Array.IndexOf(Me.RadioButton1, sender)
        ' CheckedChanged fires for both the button turned off and the one turned on in a group, so
        ' each one records its own 0 or 1.
        Select Case RadioButton1(j).Checked
            Case False
                ControlDefs(j).ParagraphValues(0) = 0
            Case True
                ControlDefs(j).ParagraphValues(0) = 1
        End Select
        If ControlDefs(j).intensity > 0 Then
            If RadioButton1(j).Enabled Then
                SeriesBuilder.HandleKeyAction(16, j, ControlDefs, Me)
            End If
        End If
    End Sub
    Private Sub ComboBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' While the form is laying out, text changes are not stored and do not reach
        ' SeriesBuilder.
        If _isLayingOut = False Then
            Dim j As Integer = Array.IndexOf(Me.Combobox1, sender)
            ControlDefs(j).ParagraphValues(0) = Combobox1(j).Text
            If ControlDefs(j).intensity > 0 Then
                If Combobox1(j).Enabled = True Then
                    SeriesBuilder.HandleKeyAction(1, j, ControlDefs, Me)
                End If
            End If
        End If

        ' This block runs even during layout, so the label refreshes for these procedures happen
        ' on every text change.
        Select Case ProcIdNum
            Case 332, 335, 336 To 338
                RefreshResultLabels()
            Case 339, 351, 349, 350
                RefreshLabels()
            Case 164
                If _isLayingOut = True Then Exit Select
                ' For procedures 164, 166 and 401, only specific combo boxes drive the row and
                ' column layout. After that, unless updates are suppressed, the active field's
                ' stored text is rebuilt.
                Dim fb As Integer = Array.IndexOf(Me.Combobox1, sender)
                Select Case fb
                    Case 124
                        UpdateRowLayout(True)
                    Case 125
                        UpdateColumnLayout(True)
                End Select
                If SuppressUpdates = True Then Exit Select
                ControlDefs(_activeIndex).ParagraphValues(0) = BuildClipboardText(_activeIndex)
            Case 166
                If _isLayingOut = True Then Exit Select
                Dim fb As Integer = Array.IndexOf(Me.Combobox1, sender)
                Select Case fb
                    Case 105
                        UpdateRowLayout(True)
                    Case 106
                        UpdateColumnLayout(True)
                End Select
                If SuppressUpdates = True Then Exit Select
                ControlDefs(_activeIndex).ParagraphValues(0) = BuildClipboardText(_activeIndex)
            Case 401
                If _isLayingOut = True Then Exit Select
                Dim fb As Integer = Array.IndexOf(Me.Combobox1, sender)
                Select Case fb
                    Case 54
                        UpdateColumnLayout(True)
                End Select
                If SuppressUpdates = True Then Exit Select
                ControlDefs(_activeIndex).ParagraphValues(0) = BuildClipboardText(_activeIndex)
        End Select
    End Sub
    Private Sub Combobox1_ClickEventEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim j As Integer = Array.IndexOf(Me.Combobox1, sender)
        ' Reruns the text-changed handler for this combo box, so its value is stored and its
        ' refreshes happen even when the text itself has not changed.
        ComboBox_TextChanged(Me.Combobox1(j), New System.EventArgs())
    End Sub
End Class
End Namespace
