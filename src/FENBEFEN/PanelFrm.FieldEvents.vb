' Event handlers for a panel form whose fields live in parallel control arrays (Textbox1,
' Combobox1, Label1, Button2) and share one index with ControlDefs. Each handler finds its slot
' with Array.IndexOf on the sender, copies trimmed text into
' ControlDefs(Index).ParagraphValues(0), recolors the box through ButtonMetrics.SetTextBoxColor,
' and for chosen ProcIdNum and index pairs calls LoadValues, UpdateSubsets or RefreshTables.
' Picker handlers open VarSelFrm.GetVariable with the field's label as caption, and most of them
' return at once while ReportSettings.BusyState is nonzero. The focus and mouse handlers share
' _focusedIndex and _clickedIndex to decide when a box selects all its text.
Option Strict Off
Option Explicit On

Imports RENLEVO1
Imports Reporting

Namespace FENBEFEN
Partial Public Class PanelFrm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Reentrancy flag read only by TextBox_Validated; it is 1 while that handler writes the
	''' formatted text back, so a nested call of the same handler during the write skips its body.
	''' </summary>
	Private _isUpdatingText As Integer

	''' <summary>
	''' The sender must be an element of Textbox1, since the index found here is used straight away
	''' to address ControlDefs.
	''' </summary>
	Private Sub OnVariableFieldTextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim Index As Integer = System.Array.IndexOf(Me.Textbox1, eventSender)
		ControlDefs(Index).ParagraphValues(0) = Trim((Textbox1(Index).Text))
		' Only fields with a positive ResponseNextToVarNum whose box is enabled pass the edit on
		' to SeriesBuilder.HandleKeyAction, here with action code 5.
		If ControlDefs(Index).ResponseNextToVarNum > 0 Then
			If Textbox1(Index).Enabled Then
				Call SeriesBuilder.HandleKeyAction(5, Index, ControlDefs, Me)
			End If
		End If
		' The last argument pair (False, "") differs from the picker handlers, which pass True
		' after a dialog closes.
		If Not SuppressUpdates Then ButtonMetrics.SetTextBoxColor(Textbox1(Index), Index, ControlDefs, ProcIdNum, False, "")
		' For procedures 201 to 203, an edit in any listed field reloads the values; the cursor is
		' reset to default whether or not a reload ran.
		Select Case ProcIdNum
			Case 201, 202, 203
				Select Case Index
					Case 130, 60, 149, 150, 151, 152, 148, 203, 205, 211, 216, 220
						Call LoadValues()
				End Select
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Case 429, 430
				Select Case Index
					Case 205, 247
						Call LoadValues()
				End Select
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		End Select
	End Sub

	''' <summary>
	''' Works on a local copy of the box text so GetVariable can change it, then writes the result
	''' back and recolors the box; e is handed on to the picker.
	''' </summary>
	Private Sub ShowSelectionDialog(ByRef d As Short, ByRef e As String)

		Dim TempText As String


		If ReportSettings.BusyState <> 0 Then Exit Sub


		TempText = (Textbox1(d).Text)
		Call VarSelFrm.GetVariable(TempText, False, False, (Label1(CInt(d)).Text), e, Me)
		Textbox1(d).Text = TempText

		Call ButtonMetrics.SetTextBoxColor(Textbox1(d), d, ControlDefs, ProcIdNum, True, "")
	End Sub

	Private Sub OnFieldActivated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim Index As Integer = System.Array.IndexOf(Me.Textbox1, eventSender)
		Dim VarListProps As Boolean
		Dim TempText As String

		If ReportSettings.BusyState <> 0 Then Exit Sub

		Select Case ProcIdNum
			' For procedure 260, even fields 6 to 14 pass field 1's stored value to the picker and
			' odd fields 7 to 15 pass field 3's; any other field passes an empty string.
			Case 260
				Select Case Index
					Case 6, 8, 10, 12, 14
						TempText = ((ControlDefs(1).ParagraphValues(0)))
					Case 7, 9, 11, 13, 15
						TempText = ((ControlDefs(3).ParagraphValues(0)))
					Case Else
						TempText = ""
				End Select
				Call ShowSelectionDialog(Index, TempText)
			Case Else
				' ResponseType 49 switches on the picker's third flag; every other type leaves it
				' off.
				VarListProps = (ControlDefs(Index).ResponseType = 49)
				Call VarSelFrm.GetVariable(Textbox1(Index).Text, False, VarListProps, (Label1(Index).Text), TempText, Me)

				Call ButtonMetrics.SetTextBoxColor(Textbox1(Index), Index, ControlDefs, ProcIdNum, True, "")
		End Select
	End Sub

	''' <summary>
	''' Formats and commits a box's text, then runs the same key-action, recolor and reload steps as
	''' a text change, with its own per-procedure field table.
	''' </summary>
	Private Sub TextBox_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim Index As Integer = System.Array.IndexOf(Me.Textbox1, eventSender)
		Dim TempText As String
		If _isUpdatingText = 0 Then
			_isUpdatingText = 1
			TempText = Textbox1(Index).Text
			' The text passes through ValueFormatter.TrimText twice, once with each of two
			' string-table entries, before being written back.
			Call ValueFormatter.TrimText(TempText, StringTable.GetString(327846))
			Call ValueFormatter.TrimText(TempText, StringTable.GetString(339021))
			Textbox1(Index).Text = TempText
			' The flag is cleared before the stored value is updated, so the reloads below run
			' with the guard released.
			_isUpdatingText = 0
			ControlDefs(Index).ParagraphValues(0) = Trim(Textbox1(Index).Text)
			If ControlDefs(Index).ResponseNextToVarNum > 0 Then
				If Textbox1(Index).Enabled Then
					Call SeriesBuilder.HandleKeyAction(2, Index, ControlDefs, Me)
				End If
			End If
			If Not SuppressUpdates Then ButtonMetrics.SetTextBoxColor(Textbox1(Index), Index, ControlDefs, ProcIdNum, False, "")
			' Each procedure group reloads only for its own field numbers; procedures 386 and 389
			' call UpdateSubsets for fields 70 and 71, and procedure 393 refreshes tables for
			' field 75 without resetting the cursor.
			Select Case ProcIdNum
				Case 157, 158, 159, 373, 427
					Select Case Index
						Case 205, 247
							Call LoadValues()
					End Select
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				Case 160, 383, 384
					Select Case Index
						Case 3, 98
							Call LoadValues()
					End Select
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				Case 386, 389
					Select Case Index
						Case 3, 98
							Call LoadValues()
						Case 70, 71
							Call UpdateSubsets()
					End Select
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				Case 161
					Select Case Index
						Case 3, 21
							Call LoadValues()
					End Select
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				Case 162, 421, 422, 423, 381
					Select Case Index
						Case 9, 10
							Call LoadValues()
					End Select
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				Case 201, 202, 203
					Select Case Index
						Case 130, 60, 149, 150, 151, 152, 148, 203, 205, 211, 216, 220
							Call LoadValues()
					End Select
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				Case 393
					Select Case Index
						Case 75
							Call RefreshTables()
					End Select
			End Select
		End If
	End Sub

	''' <summary>
	''' Serves both combo boxes and text boxes; the sender's type picks which array supplies the
	''' index used for ControlDefs and Label1.
	''' </summary>
	Private Sub OnFieldChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim VarListProps As Boolean
		Dim TempText As String
		Dim IfText, NewText As String
		Dim Index, j As Integer
		If TypeOf eventSender Is ComboBox Then
			Index = System.Array.IndexOf(Me.Combobox1, eventSender)
		Else
			Index = System.Array.IndexOf(Me.Textbox1, eventSender)
		End If
		If ReportSettings.BusyState <> 0 Then Exit Sub
		Select Case ProcIdNum
			' For procedure 260, field 2 passes field 1's value and field 4 passes field 3's to
			' ShowTextDialog.
			Case 260
				Select Case Index
					Case 2
						TempText = ((ControlDefs(1).ParagraphValues(0)))
					Case 4
						TempText = ((ControlDefs(3).ParagraphValues(0)))
					Case Else
						TempText = ""
				End Select
				Call ShowTextDialog(Index, TempText)
			Case Else
				Select Case ControlDefs(Index).ResponseType
					Case 43, 44
						' ResponseType 43 sets the picker's second flag and 44 clears it.
						If ControlDefs(Index).ResponseType = 43 Then
							j = 1
						Else
							j = 0
						End If
						IfText = Trim(Combobox1(Index).Text)

						' A non-empty entry keeps its remainder only if it contains the
						' string-table marker, which TrimText takes out; otherwise the box is
						' cleared before the picker opens.
						If Len(IfText) > 0 Then
							If InStr(IfText, StringTable.GetString(231553)) > 0 Then
								Call ValueFormatter.TrimText(IfText, StringTable.GetString(231553))
								Combobox1(Index).Text = IfText
							Else
								Combobox1(Index).Text = ""
							End If
						End If

						Call VarSelFrm.GetVariable(Combobox1(Index).Text, (j = 1), False, (Label1(Index).Text), TempText, Me)
						Call ButtonMetrics.SetTextBoxColor(Textbox1(Index), Index, ControlDefs, ProcIdNum, True, "")
						NewText = Trim(Combobox1(Index).Text)
						' A non-empty pick is shown with the marker put in front of it, for
						' example marker followed by "X"; an empty pick restores the entry as it
						' was after the marker was removed.
						If Len(NewText) > 0 Then
							Combobox1(Index).Text = StringTable.GetString(231553) & NewText
						Else
							Combobox1(Index).Text = IfText
						End If
					Case Else
						' ResponseType 99 switches on the list flag, and an empty string is passed
						' in place of a context value.
						VarListProps = (ControlDefs(Index).ResponseType = 99)
						Call VarSelFrm.GetVariable(Textbox1(Index).Text, True, (VarListProps), (Label1(Index).Text), "", Me)
						Call ButtonMetrics.SetTextBoxColor(Textbox1(Index), Index, ControlDefs, ProcIdNum, True, "")
				End Select
		End Select

	End Sub

	''' <summary>
	''' Same as ShowSelectionDialog except that the picker's second flag is True.
	''' </summary>
	Private Sub ShowTextDialog(ByRef d As Short, ByRef e As String)
		Dim TempText As String
		If ReportSettings.BusyState <> 0 Then Exit Sub
		TempText = (Textbox1(d).Text)
		Call VarSelFrm.GetVariable(TempText, True, False, (Label1(CInt(d)).Text), e, Me)
		Textbox1(d).Text = TempText
		Call ButtonMetrics.SetTextBoxColor(Textbox1(d), d, ControlDefs, ProcIdNum, True, "")
	End Sub

	''' <summary>
	''' Records the entered box as focused; a box that ButtonMetrics.IsBlank reports as blank is
	''' emptied, otherwise its text is selected.
	''' </summary>
	Private Sub OnFieldEntered(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim Index As Integer = System.Array.IndexOf(Me.Textbox1, eventSender)
		_focusedIndex = Index
		If ButtonMetrics.IsBlank(Textbox1(Index).Text) Then
			Textbox1(Index).Text = ""
		Else
			CType(eventSender, TextBox).SelectAll()
		End If
	End Sub

	Private Sub OnFieldLeaveReset(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim Index As Integer = System.Array.IndexOf(Me.Textbox1, eventSender)
		' Leaving a box clears any pending click so the next mouse-up does not select text in
		' another box.
		_clickedIndex = -1
		ButtonMetrics.SetTextBoxColor(Textbox1(Index), Index, ControlDefs, ProcIdNum, True, "")
	End Sub

	Private Sub OnFieldMouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)
		' Selects all only when the box recorded at mouse-down differs from the focused one, then
		' clears the click so this happens once per press.
		If _focusedIndex <> _clickedIndex Then
			CType(eventSender, TextBox).SelectAll()
			_clickedIndex = -1
		End If
	End Sub

	Private Sub OnFieldMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)
		' A pressed box is recorded only while some box is marked as focused.
		If _focusedIndex <> -1 Then
			_clickedIndex = System.Array.IndexOf(Me.Textbox1, eventSender)
		Else
			_focusedIndex = -1
		End If
	End Sub

	Private Sub OnFieldFocused(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		CType(eventSender, TextBox).SelectAll()
		_focusedIndex = System.Array.IndexOf(Me.Textbox1, eventSender)
	End Sub

	Private Sub OnFieldDeselected(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim Index As Integer = System.Array.IndexOf(Me.Textbox1, eventSender)
		_clickedIndex = -1
	End Sub

	Private Sub OnFieldPointerUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)
		' Same rule as OnFieldMouseUp, working on the same two shared indices.
		If _focusedIndex <> _clickedIndex Then
			CType(eventSender, TextBox).SelectAll()
			_clickedIndex = -1
		End If
	End Sub

	Private Sub OnFieldPointerDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)
		If _focusedIndex <> -1 Then
			_clickedIndex = System.Array.IndexOf(Me.Textbox1, eventSender)
		Else
			_focusedIndex = -1
		End If
	End Sub

	''' <summary>
	''' Stores the trimmed text only, with no recolor, key action or reload.
	''' </summary>
	Private Sub OnFieldTrimmed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim Index As Integer = System.Array.IndexOf(Me.Textbox1, eventSender)
		ControlDefs(Index).ParagraphValues(0) = Trim((Textbox1(Index).Text))
	End Sub

	Private Sub OnButtonClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim State, Index As Integer
		' Button2 indices address the same ControlDefs slots as the text boxes.
		Index = System.Array.IndexOf(Me.Button2, eventSender)
		If ReportSettings.BusyState <> 0 Then Exit Sub
		State = ControlDefs(Index).ResponseType
	End Sub
End Class
End Namespace
