Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Finds the row index of the clicked button by its position in Button1; that same index
	''' selects the matching ControlDefs entry, Textbox1 and Combobox1. The index is found before
	''' the OptSystem check, so it is looked up even when the click is then ignored.
	''' </summary>
	Private Sub HandleButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim fileName As String
		Dim I As Integer
		Dim title As String
		I = Array.IndexOf(Button1, sender)
		' The buttons do nothing unless OptSystem is 0.
		If Reporting.ReportSettings.OptSystem <> 0 Then
			Exit Sub
		End If
		' Most object types just pass the row's textbox or combobox to a shared field handler.
		' Types 8 to 12 open a dialog panel, and type 24 opens an entry form chosen by keyword.
		Select Case ControlDefs(I).ObjectType
			Case 0, 30, 99
				OnFieldChanged(Textbox1(I), New EventArgs)
			Case 43, 44
				OnFieldChanged(Combobox1(I), New EventArgs)
			Case 32
				OnFileBrowseClick(Textbox1(I), New EventArgs)
			Case 5, 13, 31
				OnFieldActivated(Textbox1(I), New EventArgs)
			Case 49
				OnFieldActivated(Textbox1(I), New EventArgs)
			Case 8, 9, 10, 11, 12
				' Each type from 8 to 12 gets its own dialog title and sets
				' ReportSettings.DialogDefault before LoadPanel runs. For example, type 11 takes
				' strings 339154 and 339215.
				Select Case ControlDefs(I).ObjectType
					Case 10
						title = Reporting.StringTable.GetString(339024)
						Reporting.ReportSettings.DialogDefault = Reporting.StringTable.GetString(339083)
					Case 12
						title = Reporting.StringTable.GetString(339088)
						Reporting.ReportSettings.DialogDefault = Reporting.StringTable.GetString(339149)
					Case 11
						title = Reporting.StringTable.GetString(339154)
						Reporting.ReportSettings.DialogDefault = Reporting.StringTable.GetString(339215)
					Case 8
						title = Reporting.StringTable.GetString(339220)
						Reporting.ReportSettings.DialogDefault = Reporting.StringTable.GetString(339295)
					' The outer case allows only 8 to 12, so this branch serves type 9 alone.
					Case Else
						title = Reporting.StringTable.GetString(339300)
						Reporting.ReportSettings.DialogDefault = Reporting.StringTable.GetString(339367)
				End Select
				' fileName is never assigned in this method before this call, so Len returns 0
				' unless it holds a non-empty value afterwards.
				Reporting.ButtonMetrics.LoadPanel(3, fileName, title, Me)
				' An empty fileName leaves the textbox text unchanged.
				If Len(fileName) > 0 Then
					Textbox1(I).Text = fileName
				End If
			Case 24
				' A keyword matching none of these strings opens no entry form.
				Select Case ControlDefs(I).Keyword
					' The strings are compared in order from the first Case down, so if a keyword
					' matched strings in two Case lines, only the first matching form would open.
					Case Reporting.StringTable.GetString(337034), Reporting.StringTable.GetString(337039), Reporting.StringTable.GetString(337088)
						Reporting.SeriesBuilder.OpenEntryForm(138)
					Case Reporting.StringTable.GetString(337153), Reporting.StringTable.GetString(198185), Reporting.StringTable.GetString(337158)
						Reporting.SeriesBuilder.OpenEntryForm(144)
					Case Reporting.StringTable.GetString(337231), Reporting.StringTable.GetString(337236), Reporting.StringTable.GetString(337277)
						Reporting.SeriesBuilder.OpenEntryForm(139)
					Case Reporting.StringTable.GetString(337401), Reporting.StringTable.GetString(337406), Reporting.StringTable.GetString(337431)
						Reporting.SeriesBuilder.OpenEntryForm(137)
				End Select
		End Select
	End Sub

	''' <summary>
	''' Also finds its row index through Button1, the same array HandleButtonClick uses. It acts
	''' only on rows of type 102, which pair that button with CheckedListbox1 at the same index.
	''' </summary>
	Private Sub CheckAllItems(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim I As Integer
		Dim j As Integer
		'HAS LISTBOX
		I = Array.IndexOf(Button1, sender)
		If Reporting.ReportSettings.OptSystem <> 0 Then
			Exit Sub
		End If
		Select Case ControlDefs(I).ObjectType
			Case 102
				' Updates stay paused while every item changes, and one UpdateCheckedItem call
				' follows. An empty list still gets that call.
				SuppressUpdates = True
				' With Count at 0 the range is 0 To -1, so the loop body never runs.
				For j = 0 To CheckedListbox1(I).Items.Count - 1
					CheckedListbox1(I).SetItemChecked(j, True)
				Next j
				SuppressUpdates = False
				UpdateCheckedItem(I)
		End Select
	End Sub

	''' <summary>
	''' Mirror of CheckAllItems, but the row index comes from Button2 and every item is set
	''' unchecked.
	''' </summary>
	Private Sub UncheckAllItems(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim I As Integer
		Dim j As Integer
		'HAS LISTBOX
		I = Array.IndexOf(Button2, sender)

		If Reporting.ReportSettings.OptSystem <> 0 Then
			Exit Sub
		End If
		Select Case ControlDefs(I).ObjectType
			Case 102
				SuppressUpdates = True
				For j = 0 To CheckedListbox1(I).Items.Count - 1
					CheckedListbox1(I).SetItemChecked(j, False)
				Next j
				SuppressUpdates = False
				UpdateCheckedItem(I)
		End Select
	End Sub


	''' <summary>
	''' The row index comes from Button3. Only the current SelectedIndex is passed to NextCheck, so
	''' at most that position is acted on here.
	''' </summary>
	Private Sub SetSelectedItemsChecked(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim I As Integer
		'HAS LISTBOX
		I = Array.IndexOf(Button3, sender)

		If Reporting.ReportSettings.OptSystem <> 0 Then
			Exit Sub
		End If
		Select Case ControlDefs(I).ObjectType
			Case 102
				SuppressUpdates = True
				' SelectedIndex is -1 when no item is selected. The last argument is 1 here and 0
				' in SetSelectedItemsUnchecked.
				Reporting.ProgressReporter.NextCheck(CheckedListbox1(I), CheckedListbox1(I).SelectedIndex, 1)
				SuppressUpdates = False
				UpdateCheckedItem(I)
		End Select
	End Sub

	''' <summary>
	''' Mirror of SetSelectedItemsChecked, with the row index taken from Button4.
	''' </summary>
	Private Sub SetSelectedItemsUnchecked(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim I As Integer
		'HAS LISTBOX
		I = Array.IndexOf(Button4, sender)
		If Reporting.ReportSettings.OptSystem <> 0 Then
			Exit Sub
		End If
		Select Case ControlDefs(I).ObjectType
			Case 102
				SuppressUpdates = True
				' The same pause and single UpdateCheckedItem call wrap NextCheck as in the other
				' list handlers, here with a last argument of 0.
				Reporting.ProgressReporter.NextCheck(CheckedListbox1(I), CheckedListbox1(I).SelectedIndex, 0)
				SuppressUpdates = False
				UpdateCheckedItem(I)
		End Select
	End Sub


End Class
End Namespace
