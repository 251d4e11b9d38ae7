' Handles clicks on the form's page buttons by finding the clicked control's position in Button1
' and then branching on the form's current ProcIdNum and that position. Most branches tick or
' untick a fixed group of checkbox ids through SetCheckbox and ClearCheckbox, giving each
' procedure its own clear-all, select-all and preset buttons. Other branches call
' ToggleProcButtonText and then LoadValues, or build a selection text with a ModelBuilder2 routine
' from several control definitions. That text is passed through SpecParser.ProtectTokens, stored
' in the target definition's first paragraph value and shown in the matching Textbox1 entry. While
' ReportSettings.LockLevel is nonzero nothing happens, and a button index not listed for the
' current ProcIdNum is ignored.
Option Strict Off
Option Explicit On
Namespace FENBEFEN
Partial Public Class PanelFrm
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' d is the clicked control and is looked up by identity in Button1; e is not read.
  ''' </summary>
  Private Sub OnPageButtonClick(ByVal d As System.Object, ByVal e As System.EventArgs)
    ' Array.IndexOf gives -1 when d is not an element of Button1, and -1 matches no inner Case
    ' below, so such a click does nothing.
    Dim buttonIndex As Integer = Array.IndexOf(Me.Button1, d)
    ' Any nonzero lock level, positive or negative, blocks every action below, including the
    ' toggle-and-reload buttons; the index computed above is simply discarded.
    If Reporting.ReportSettings.LockLevel <> 0 Then Exit Sub
    Select Case Me.ProcIdNum
      ' ProcIdNum 74 is listed with an empty body, so its clicks behave like those of any unlisted
      ' procedure and do nothing.
      Case 74
      ' These four procedures share one button layout; only buttons 12 and 21 pick a different id
      ' set per ProcIdNum.
      Case 157, 158, 159, 373
        ' Buttons 10 and 11 clear two whole groups, 13 and 14 tick the same two groups, and every
        ' other set button ticks a subset of one of them; presets only add ticks and never clear
        ' the rest first.
        Select Case buttonIndex
          Case 10
            Dim ids As Integer() = {67, 68, 113, 116, 119, 198, 199, 201, 212, _
              213, 214, 215, 216, 217, 218, 219, 220, 221, 222, 223, 224, 225, 226, 227, 228, _
              229, 230, 242, 255, 256, 257, 258, 288}
            ' Count here is the LINQ extension over the array and equals its length, so the loop
            ' visits each listed id once.
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          Case 11
            Dim ids As Integer() = {3, 157, 231, 232, 233, 234, 235, 236, 237, 238, 239}
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          ' Example: with ProcIdNum 158 this ticks the ten ids 67, 68, 113, 116, 119, 212, 214,
          ' 215, 242 and 257, leaving the other checkboxes as they were.
          Case 12
            ' ids starts as Nothing and is filled only by the inner Select; a ProcIdNum added to
            ' the outer Case must also get a set here, or the loop below fails on Nothing.
            Dim ids As Integer()
            Select Case Me.ProcIdNum
              Case 157, 373
                ids = New Integer() {67, 68, 116, 119, 198, 199, 212, 214, 215, _
                  216, 221, 223, 224, 242, 255, 257, 288}
              Case 158
                ids = New Integer() {67, 68, 113, 116, 119, 212, 214, 215, 242, _
                  257}
              Case 159
                ids = New Integer() {198, 199, 212, 213, 214, 215, 223, 242, 255, _
                  257, 288}
            End Select
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          ' Same pattern as button 12 but over the second group; 158 and 159 both tick only id
          ' 234.
          Case 21
            Dim ids As Integer()
            Select Case Me.ProcIdNum
              Case 157, 373
                ids = New Integer() {157, 231, 232, 235, 234}
              Case 158
                ids = New Integer() {234}
              Case 159
                ids = New Integer() {234}
            End Select
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 13
            Dim ids As Integer() = {67, 68, 113, 116, 119, 198, 199, 201, 212, _
              213, 214, 215, 216, 217, 218, 219, 220, 221, 222, 223, 224, 225, 226, 227, 228, _
              229, 230, 242, 255, 256, 257, 258, 288}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 14
            Dim ids As Integer() = {3, 157, 231, 232, 233, 234, 235, 236, 237, 238, 239}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          ' Buttons 15 to 18 preset subsets of the first group and 22, 23, 26 and 27 subsets of
          ' the second; each ticks on top of the current state.
          Case 15
            Dim ids As Integer() = {116, 119, 198, 214, 216, 257}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 22
            Dim ids As Integer() = {231, 235}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 16
            Dim ids As Integer() = {113, 198, 222, 223, 224, 230, 255, 256, _
              257, 258}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 23
            Dim ids As Integer() = {231, 232, 234, 235, 236}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 17
            Dim ids As Integer() = {198, 199, 213, 215, 216, 257, 288}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 26
            Dim ids As Integer() = {231, 232, 234}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 18
            Dim ids As Integer() = {198, 199, 214, 217, 218, 225, 226, 227, 257}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 27
            Dim ids As Integer() = {234}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          ' Button 31 reloads values without toggling and exists only for this procedure group.
          Case 31
            Me.LoadValues()
          ' Here and in the other toggle branches, the button text is toggled before LoadValues
          ' runs.
          Case 33
            Me.ToggleProcButtonText()
            Me.LoadValues()
          ' Builds a selection text from the definitions at 204, 205, 247, 243 and 244 and routes
          ' it to definition 245 and its text box.
          Case 246
            Dim selectionText As String = ""
            Dim targetIndex As Integer = 245
            ' selectionText starts empty and whatever SetupModel leaves in it is used below.
            Reporting.ModelBuilder2.SetupModel(Me.ControlDefs, 204, 205, 247, 243, targetIndex, 244, selectionText)
            ' The protected form is what gets both stored and displayed, so the model and the text
            ' box hold the same string.
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            ' Stored outside the Try, so the definition keeps the new text even when the display
            ' update below fails.
            Me.ControlDefs(targetIndex).ParagraphValues(0) = selectionText
            ' If Textbox1 at the target index is not a TextBox the cast throws, the exception is
            ' swallowed and the box keeps its previous text.
            Try
              CType(Me.Textbox1(targetIndex), TextBox).Text = selectionText
            Catch ex As Exception
            End Try
            selectionText = ""
        End Select
      ' Procedure 427 offers only the toggle and a row-based builder, which takes the extra
      ' argument 242 before the target index.
      Case 427
        Select Case buttonIndex
          Case 33
            Me.ToggleProcButtonText()
            Me.LoadValues()
          Case 246
            Dim selectionText As String = ""
            Dim targetIndex As Integer = 245
            Reporting.ModelBuilder2.SetupModelFromRows(Me.ControlDefs, 204, 205, 247, 243, 242, targetIndex, 244, selectionText)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(targetIndex).ParagraphValues(0) = selectionText
            Try
              CType(Me.Textbox1(targetIndex), TextBox).Text = selectionText
            Catch ex As Exception
            End Try
            selectionText = ""
        End Select
      ' Buttons 71 and 72 clear and tick the same fifteen ids, 73 ticks eleven of them, and 75 and
      ' 76 clear and tick a second group of six.
      Case 160
        Select Case buttonIndex
          Case 71
            Dim ids As Integer() = {19, 20, 21, 23, 24, 25, 26, 27, 28, 29, 30, 31, 196, 197, 198}
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          Case 72
            Dim ids As Integer() = {19, 20, 21, 23, 24, 25, 26, 27, 28, 29, 30, 31, 196, 197, 198}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 73
            Dim ids As Integer() = {19, 20, 21, 23, 24, 26, 30, 31, 196, 197, 198}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 75
            Dim ids As Integer() = {37, 33, 32, 34, 35, 36}
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          Case 76
            Dim ids As Integer() = {37, 33, 32, 34, 35, 36}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 66
            Me.ToggleProcButtonText()
            Me.LoadValues()
          ' Builder output for this layout goes to definition 148, drawing on definitions 1, 3,
          ' 98, 110 and 128.
          Case 191
            Dim selectionText As String = ""
            Dim targetIndex As Integer = 148
            Reporting.ModelBuilder2.SetupModel(Me.ControlDefs, 1, 3, 98, 110, targetIndex, 128, selectionText)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(targetIndex).ParagraphValues(0) = selectionText
            Try
              CType(Me.Textbox1(targetIndex), TextBox).Text = selectionText
            Catch ex As Exception
            End Try
            selectionText = ""
        End Select
      ' Like 160 but with no 71 to 73 buttons, id 36 left out of the 75 and 76 group, both 66 and
      ' 163 toggling, and a second builder button.
      Case 386, 389
        Select Case buttonIndex
          Case 75
            Dim ids As Integer() = {37, 33, 32, 34, 35}
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          Case 76
            Dim ids As Integer() = {37, 33, 32, 34, 35}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 66, 163
            Me.ToggleProcButtonText()
            Me.LoadValues()
          Case 191
            Dim selectionText As String = ""
            Dim targetIndex As Integer = 148
            Reporting.ModelBuilder2.SetupModel(Me.ControlDefs, 1, 3, 98, 110, targetIndex, 128, selectionText)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(targetIndex).ParagraphValues(0) = selectionText
            Try
              CType(Me.Textbox1(targetIndex), TextBox).Text = selectionText
            Catch ex As Exception
            End Try
            selectionText = ""
          ' A second builder targeting definition 164 from definitions 1, 70, 71, 161 and 162,
          ' with the same protect, store and display steps.
          Case 167
            Dim selectionText As String = ""
            Dim targetIndex As Integer = 164
            Reporting.ModelBuilder2.SetupModel(Me.ControlDefs, 1, 70, 71, 161, targetIndex, 162, selectionText)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(targetIndex).ParagraphValues(0) = selectionText
            Try
              CType(Me.Textbox1(targetIndex), TextBox).Text = selectionText
            Catch ex As Exception
            End Try
            selectionText = ""
        End Select
      ' Same as 386 and 389 except that buttons 163 and 167 do nothing here.
      Case 383
        Select Case buttonIndex
          Case 75
            Dim ids As Integer() = {37, 33, 32, 34, 35}
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          Case 76
            Dim ids As Integer() = {37, 33, 32, 34, 35}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 66
            Me.ToggleProcButtonText()
            Me.LoadValues()
          Case 191
            Dim selectionText As String = ""
            Dim targetIndex As Integer = 148
            Reporting.ModelBuilder2.SetupModel(Me.ControlDefs, 1, 3, 98, 110, targetIndex, 128, selectionText)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(targetIndex).ParagraphValues(0) = selectionText
            Try
              CType(Me.Textbox1(targetIndex), TextBox).Text = selectionText
            Catch ex As Exception
            End Try
            selectionText = ""
        End Select
      ' Button 73 ticks the first fourteen of the seventeen ids cleared and ticked by 71 and 72,
      ' leaving out 43, 45 and 46.
      Case 161
        Select Case buttonIndex
          Case 71
            Dim ids As Integer() = {36, 37, 12, 127, 33, 34, 35, 188, 38, 168, 20, 166, 5, 42, 43, 45, 46}
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          Case 72
            Dim ids As Integer() = {36, 37, 12, 127, 33, 34, 35, 188, 38, 168, 20, 166, 5, 42, 43, 45, 46}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 73
            Dim ids As Integer() = {36, 37, 12, 127, 33, 34, 35, 188, 38, 168, 20, 166, 5, 42}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 66
            Me.ToggleProcButtonText()
            Me.LoadValues()
          ' The builder here writes to definition 23, drawing on definitions 1, 3, 21, 22 and 24.
          Case 25
            Dim selectionText As String = ""
            Dim targetIndex As Integer = 23
            Reporting.ModelBuilder2.SetupModel(Me.ControlDefs, 1, 3, 21, 22, targetIndex, 24, selectionText)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(targetIndex).ParagraphValues(0) = selectionText
            Try
              CType(Me.Textbox1(targetIndex), TextBox).Text = selectionText
            Catch ex As Exception
            End Try
            selectionText = ""
        End Select
      ' Identical to 161 except that id 187 is added to each checkbox group.
      Case 390
        Select Case buttonIndex
          Case 71
            Dim ids As Integer() = {36, 37, 12, 127, 33, 34, 35, 188, 187, 38, 168, 20, 166, 5, 42, 43, 45, 46}
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          Case 72
            Dim ids As Integer() = {36, 37, 12, 127, 33, 34, 35, 188, 187, 38, 168, 20, 166, 5, 42, 43, 45, 46}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 73
            Dim ids As Integer() = {36, 37, 12, 127, 33, 34, 35, 188, 187, 38, 168, 20, 166, 5, 42}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 66
            Me.ToggleProcButtonText()
            Me.LoadValues()
          Case 25
            Dim selectionText As String = ""
            Dim targetIndex As Integer = 23
            Reporting.ModelBuilder2.SetupModel(Me.ControlDefs, 1, 3, 21, 22, targetIndex, 24, selectionText)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(targetIndex).ParagraphValues(0) = selectionText
            Try
              CType(Me.Textbox1(targetIndex), TextBox).Text = selectionText
            Catch ex As Exception
            End Try
            selectionText = ""
        End Select
      ' Like 160 with a different first group, id 16 and 48 in the 75 and 76 group, and a builder
      ' that reads definitions 9 and 10 instead of 3 and 98.
      Case 162
        Select Case buttonIndex
          Case 71
            Dim ids As Integer() = {19, 23, 24, 25, 26, 27, 28, 29, 30, 31, 34, 196, 197, 198}
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          Case 72
            Dim ids As Integer() = {19, 23, 24, 25, 26, 27, 28, 29, 30, 31, 34, 196, 197, 198}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 73
            ' A seven-id preset; every id also belongs to the group that 71 and 72 clear and tick.
            Dim ids As Integer() = {19, 30, 31, 23, 24, 197, 198}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 75
            Dim ids As Integer() = {16, 32, 33, 35, 36, 37, 48}
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          Case 76
            Dim ids As Integer() = {16, 32, 33, 35, 36, 37, 48}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 66
            Me.ToggleProcButtonText()
            Me.LoadValues()
          Case 191
            Dim selectionText As String = ""
            Dim targetIndex As Integer = 148
            Reporting.ModelBuilder2.SetupModel(Me.ControlDefs, 1, 9, 10, 110, targetIndex, 128, selectionText)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(targetIndex).ParagraphValues(0) = selectionText
            Try
              CType(Me.Textbox1(targetIndex), TextBox).Text = selectionText
            Catch ex As Exception
            End Try
            selectionText = ""
        End Select
      ' Same as 162 except that id 101 is added to the first group and to the 73 preset.
      Case 421, 422, 423
        Select Case buttonIndex
          Case 71
            Dim ids As Integer() = {19, 23, 24, 25, 26, 27, 28, 29, 30, 31, 34, 101, 196, 197, 198}
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          Case 72
            Dim ids As Integer() = {19, 23, 24, 25, 26, 27, 28, 29, 30, 31, 34, 101, 196, 197, 198}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 73
            Dim ids As Integer() = {19, 30, 31, 23, 24, 101, 197, 198}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 75
            Dim ids As Integer() = {16, 32, 33, 35, 36, 37, 48}
            For i As Integer = 0 To ids.Count - 1
              Me.ClearCheckbox(ids(i))
            Next
          Case 76
            Dim ids As Integer() = {16, 32, 33, 35, 36, 37, 48}
            For i As Integer = 0 To ids.Count - 1
              Me.SetCheckbox(ids(i))
            Next
          Case 66
            Me.ToggleProcButtonText()
            Me.LoadValues()
          Case 191
            Dim selectionText As String = ""
            Dim targetIndex As Integer = 148
            Reporting.ModelBuilder2.SetupModel(Me.ControlDefs, 1, 9, 10, 110, targetIndex, 128, selectionText)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(targetIndex).ParagraphValues(0) = selectionText
            Try
              CType(Me.Textbox1(targetIndex), TextBox).Text = selectionText
            Catch ex As Exception
            End Try
            selectionText = ""
        End Select
      ' Procedure 381 lists the checkbox buttons explicitly with no action, keeping only the
      ' toggle and the builder.
      Case 381
        Select Case buttonIndex
          Case 72, 73, 75, 76
            'do nothing
          Case 66
            Me.ToggleProcButtonText()
            Me.LoadValues()
          Case 191
            Dim selectionText As String = ""
            Dim targetIndex As Integer = 148
            ' Differs from the 162 builder call only in its second argument, 4 instead of 1.
            Reporting.ModelBuilder2.SetupModel(Me.ControlDefs, 4, 9, 10, 110, targetIndex, 128, selectionText)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(targetIndex).ParagraphValues(0) = selectionText
            Try
              CType(Me.Textbox1(targetIndex), TextBox).Text = selectionText
            Catch ex As Exception
            End Try
            selectionText = ""
        End Select
      ' For these procedures button 170 toggles and reloads and 171 builds the message text into
      ' definition 8.
      Case 201, 202
        Select Case buttonIndex
          Case 170
            Me.ToggleProcButtonText()
            Me.LoadValues()
          Case 171
            Dim selectionText As String = ""
            ' msgIndex names both the definition and the Textbox1 entry that receive the built
            ' text.
            Dim msgIndex As Integer = 8
            Dim procPart As Integer
            ' lst1 and lst both hold seven entries and are passed side by side to
            ' SetupModelFromLists.
            Dim lst1 As Integer() = {27, 130, 60, 149, 150, 151, 152}
            Dim lst As Integer() = {28, 148, 203, 205, 211, 216, 220}
            ' procPart is passed without an initial value and is not read again in this handler.
            Reporting.ModelBuilder2.SetupModelFromLists(Me.ControlDefs, 0, 1, lst1, lst, 167, msgIndex, 169, 100, selectionText, procPart)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(msgIndex).ParagraphValues(0) = selectionText
            ' Unlike the other builder branches, a failed display update is not silent: the catch
            ' retries the same cast and writes StringTable.GetString(339372) instead, while the
            ' stored paragraph value still holds selectionText.
            Try
              CType(Me.Textbox1(msgIndex), TextBox).Text = selectionText
            Catch ex As Exception
              CType(Me.Textbox1(msgIndex), TextBox).Text = Reporting.StringTable.GetString(339372)
            End Try
            selectionText = ""
        End Select
      ' Identical to 201 and 202 except that the first entry of lst is -28 instead of 28.
      Case 203
        Select Case buttonIndex
          Case 170
            Me.ToggleProcButtonText()
            Me.LoadValues()
          Case 171
            Dim selectionText As String = ""
            Dim msgIndex As Integer = 8
            Dim procPart As Integer
            Dim lst1 As Integer() = {27, 130, 60, 149, 150, 151, 152}
            Dim lst As Integer() = {-28, 148, 203, 205, 211, 216, 220}
            Reporting.ModelBuilder2.SetupModelFromLists(Me.ControlDefs, 0, 1, lst1, lst, 167, msgIndex, 169, 100, selectionText, procPart)
            selectionText = Reporting.SpecParser.ProtectTokens(selectionText)
            Me.ControlDefs(msgIndex).ParagraphValues(0) = selectionText
            Try
              CType(Me.Textbox1(msgIndex), TextBox).Text = selectionText
            Catch ex As Exception
              CType(Me.Textbox1(msgIndex), TextBox).Text = Reporting.StringTable.GetString(339372)
            End Try
            ' selectionText is local to this branch, so clearing it has no effect outside the
            ' handler.
            selectionText = ""
        End Select
    End Select
  End Sub
End Class
End Namespace
