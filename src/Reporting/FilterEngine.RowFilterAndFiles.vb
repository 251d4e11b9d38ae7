' Tests report rows against filter settings and saves or loads filter definitions to files chosen
' by the user. IsRowAllowed reads a sheet row's Tag while the filter is active, and
' PassesRowFilter builds on it to apply report options for all, selected or custom rows.
' MatchesListValue and IsWithinRange test one variable's cell against a list of values or bounds.
' ImportFilter and ExportFilter show file dialogs and hand the open FileListReader to
' LoadFilterState or SaveFilterState, which must read and write fields in the same order.
' PromptSaveChanges asks whether to activate a changed filter and always clears the change flag.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Partial Module FilterEngine

''' <summary>
''' Acts only when FilterChanged is set; an already active filter gets no question. Yes marks the
''' filter active and calls SetFilterEnabled(TRUE, FALSE), while No calls SetFilterEnabled(FALSE,
''' FALSE).
''' </summary>
Public Sub PromptSaveChanges()
	
	With AppContext.ActiveDocument.GetForm()
		If .DocumentState.FilterChanged = TRUE Then
			If NOT .DocumentState.Active Then
				'Combine DB Selected=FALSE And FILTER into one active filter array
				If MessageBox.Show(StringTable.GetString(1345246), StringTable.GetString(1345398), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
					.DocumentState.Active = TRUE
					SetFilterEnabled(TRUE, FALSE)
				Else
					SetFilterEnabled(FALSE, FALSE)
				End If
			End If
			' Cleared on every path, including the already active one, so the prompt does not come
			' back until the filter changes again.
			.DocumentState.FilterChanged = FALSE
		End If
	End With
End Sub

''' <summary>
''' R is one-based but sheet Rows is zero-based, so R=3 reads Rows(2).Tag. While the filter is
''' active, a row whose Tag is TRUE is excluded; when inactive, every row is allowed.
''' </summary>
Public Function IsRowAllowed(ByRef R As Integer, ByRef S As FarPoint.Win.Spread.SheetView, ByRef Filter1 As ImportModels.ViewStateInfo) As Boolean
	
	'This function checks is the row is active
	If Filter1.Active Then
		If S.Rows(R - 1).Tag = TRUE Then
			IsRowAllowed = FALSE
		Else
			IsRowAllowed = TRUE
		End If
	Else
		IsRowAllowed = TRUE
	End If
End Function

''' <summary>
''' Same test as the overload above, but it uses the active document form's own state and sheet
''' instead of arguments.
''' </summary>
Public Function IsRowAllowed(ByRef R As Integer) As Boolean
	
	'This function checks is the row is active
	If AppContext.ActiveDocument.GetForm().DocumentState.Active Then
		If AppContext.ActiveDocument.GetForm().GetSheet().Rows(R - 1).Tag = TRUE Then
			IsRowAllowed = FALSE
		Else
			IsRowAllowed = TRUE
		End If
	Else
		IsRowAllowed = TRUE
	End If
End Function

''' <summary>
''' The list is one-based, List(1) to List(L). With no variable (VarNo &lt;= 0) it returns TRUE.
''' Otherwise the row's value is converted through a late-bound Strings call and compared as a
''' string to each entry. Missing values and L=0 give FALSE. Example: List = {"A","B"}, L=2, cell
''' "B" matches at pI=2.
''' </summary>
Public Function MatchesListValue(ByRef R As Integer, ByRef V As DataTypes.ValueType, ByRef L As Integer, ByRef List() As String) As Boolean
	Dim pI As Integer
	Dim C As Object
	
	MatchesListValue = FALSE
	
	If V.VarNo > 0 Then
		' Setting Row before VarValue chooses which row is read; because V is ByRef, the caller's
		' V keeps row R afterwards.
		V.Row = R
		C = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {CellWriter.VarValue(V)}, Nothing, Nothing, Nothing)
		With V
			If Not .IsMissing Then
				If L > 0 Then
					MatchesListValue = FALSE
					For pI = 1 To L
						If List(pI) = C Then
							MatchesListValue = TRUE
							Exit For
						End If
					Next pI
				End If
			Else
				MatchesListValue = FALSE
			End If
		End With
	Else
		MatchesListValue = TRUE
	End If
End Function

''' <summary>
''' A bound applies only when its flag L1 or L2 equals exactly 1, and both bounds are inclusive:
''' with V1=2 and V2=5, a value of 5 passes and 5.5 fails. Missing values and a missing variable
''' pass.
''' </summary>
Public Function IsWithinRange(ByRef R As Integer, ByRef V As DataTypes.ValueType, ByRef V1 As Double, ByRef L1 As Integer, ByRef V2 As Double, ByRef L2 As Integer) As Boolean
	Dim C As Object
	
	IsWithinRange = TRUE
	
	If V.VarNo > 0 Then
		V.Row = R
		With V
			C = CellWriter.VarValue(V)
			If Not .IsMissing Then
				If L1 = 1 Then
					If C < V1 Then IsWithinRange = FALSE
				End If
				If L2 = 1 Then
					If C > V2 Then IsWithinRange = FALSE
				End If
			Else
				IsWithinRange = TRUE
			End If
		End With
	Else
		IsWithinRange = TRUE
	End If
End Function

Public Function PassesRowFilter(ByVal R As Integer) As Boolean
	Dim pI As Integer
	
	' Disabled options and unknown selection modes let every row through.
	If ReportSettings.Options.Enabled Then
		Select Case ReportSettings.Options.RowSelection
		Case ImportModels.FileSelection.All
			PassesRowFilter = TRUE
		Case ImportModels.FileSelection.Selected
			If AppContext.ActiveDocument.GetForm().DocumentState.Active Then
				PassesRowFilter = IsRowAllowed(R)
			Else
				PassesRowFilter = TRUE
			End If
		Case ImportModels.FileSelection.Custom
			If ReportSettings.Options.NumRanges > 0 Then
				For pI = 1 To ReportSettings.Options.NumRanges
					' Ranges are inclusive and any one match is enough: with ranges 1-3 and 10-12,
					' R=11 passes and R=5 fails. Zero ranges lets every row pass.
					If (R >= ReportSettings.Options.RangeLowValue(pI)) And (R <= ReportSettings.Options.RangeHighValue(pI)) Then
						PassesRowFilter = TRUE
						Exit Function
					End If
				Next pI
				PassesRowFilter = FALSE
			Else
				PassesRowFilter = TRUE
			End If
		Case Else
			PassesRowFilter = TRUE
		End Select
	Else
		PassesRowFilter = TRUE
	End If
End Function

''' <summary>
''' Same shape as PassesRowFilter, but Custom needs R to equal one of
''' AdvancedValue(1..AdvancedCount). There is no Selected case, so that mode falls to Case Else and
''' passes.
''' </summary>
Public Function PassesValueFilter(ByVal R As Integer) As Boolean
	Dim pI As Integer
	
	If ReportSettings.Options.Enabled Then
		Select Case ReportSettings.Options.ValueSelection
		Case ImportModels.FileSelection.All
			PassesValueFilter = TRUE
		Case ImportModels.FileSelection.Custom
			If ReportSettings.Options.AdvancedCount > 0 Then
				For pI = 1 To ReportSettings.Options.AdvancedCount
					If R = ReportSettings.Options.AdvancedValue(pI) Then
						PassesValueFilter = TRUE
						Exit Function
					End If
				Next pI
				PassesValueFilter = FALSE
			Else
				PassesValueFilter = TRUE
			End If
		Case Else
			PassesValueFilter = TRUE
		End Select
	Else
		PassesValueFilter = TRUE
	End If
End Function

Public Sub ImportFilter(ByRef Filter1 As ImportModels.FilterType)
	Dim SF As New OpenFileDialog
	Dim EF As New FileListReader
	
	With SF
		.InitialDirectory = ""
		.Title = StringTable.GetString(1345431)
		.Filter = StringTable.GetString(1345488)
		.DereferenceLinks = TRUE
		.AddExtension = TRUE
		.CheckFileExists = TRUE
		.AutoUpgradeEnabled = TRUE
		.FileName = ""
		' Any exception from opening or reading is caught and reported with the quoted file name.
		If .ShowDialog = Windows.Forms.DialogResult.OK Then
			Try
				'Open File
				Dim B As Boolean
				B = EF.Open(FileHelper.FileMode.Input, .FileName, FALSE)
				
				' Filter1 is overwritten field by field, so fields read before a failure stay
				' changed.
				LoadFilterState(Filter1, EF)
			Catch ex As Exception
				Dim R As DialogResult
				R = MessageBox.Show(StringTable.GetString(1345577) & ValueFormatter.Quote(.FileName, FALSE), StringTable.GetString(1345634), MessageBoxButtons.OK, MessageBoxIcon.Error)
			End Try
		End If
	End With
	' Reached even when the dialog is cancelled, so Close runs only when IsOpen is set.
	If EF.IsOpen Then
		Dim B As Boolean
		B = EF.Close
	End If
End Sub

Public Sub ExportFilter(ByRef Filter1 As ImportModels.FilterType)
	Dim WF As New SaveFileDialog
	Dim EF As New FileListReader
	
	With WF
		.InitialDirectory = ""
		.Title = StringTable.GetString(1345671)
		.Filter = StringTable.GetString(1345488)
		.DereferenceLinks = TRUE
		.AddExtension = TRUE
		.AutoUpgradeEnabled = TRUE
		.OverwritePrompt = TRUE
		.FileName = ""

		If .ShowDialog = Windows.Forms.DialogResult.OK Then
			Try
				'Save to file
				If EF.Open(FileHelper.FileMode.Output, .FileName, FALSE) Then
					SaveFilterState(Filter1, EF)
					Dim DR As DialogResult
					DR = MessageBox.Show(StringTable.GetString(1345710) & ValueFormatter.Quote(.FileName, FALSE), StringTable.GetString(1345771), MessageBoxButtons.OK, MessageBoxIcon.Information)
				Else
					Dim DR As DialogResult
					DR = MessageBox.Show(StringTable.GetString(1345796) & ValueFormatter.Quote(.FileName, FALSE) & StringTable.GetString(1345859), StringTable.GetString(1345920), MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
			Catch ex As Exception
				Dim DR As DialogResult
				DR = MessageBox.Show(StringTable.GetString(1345796) & ValueFormatter.Quote(.FileName, FALSE), StringTable.GetString(1345920), MessageBoxButtons.OK, MessageBoxIcon.Error)
			End Try
		End If
	End With
	Dim B As Boolean
	B = EF.Close
End Sub

Public Sub LoadFilterState(ByRef Filter1 As ImportModels.FilterType, ByVal EF As FileListReader)
	Dim pI As Integer
	
	With Filter1
	' The read order must mirror SaveFilterState: combine type, statement, count, then twelve
	' fields per condition. Enums are stored as integers and cast back.
	.ConditionCombineType = CType(EF.ReadInteger, ImportModels.CombineMode)
	.Statement = EF.ReadString
	.NumConditions = EF.ReadInteger
	' ReDim gives indices 0 to NumConditions, but only 1 onward are filled.
	ReDim .Conditions(.NumConditions)
	For pI = 1 To .NumConditions
		With .Conditions(pI)
			.VarName = EF.ReadString
			.ConditionType = CType(EF.ReadInteger, ImportModels.ConditionKind)
			.ListLogic = CType(EF.ReadInteger, ImportModels.LogicOperator)
			' ListArray with FALSE rebuilds an array from the stored string. The third argument is
			' TRUE only for ListValues, matching the save call.
			.ListValues = CellWriter.ListArray(EF.ReadString, FALSE, TRUE)
			.RangeLogic1 = CType(EF.ReadInteger, ImportModels.LogicOperator)
			.RangeLogic2 = CType(EF.ReadInteger, ImportModels.LogicOperator)
			.RangeValue1 = CellWriter.ListArray(EF.ReadString, FALSE, FALSE)
			.RangeValue2 = CellWriter.ListArray(EF.ReadString, FALSE, FALSE)
			.RangeCombineType = CType(EF.ReadInteger, ImportModels.CombineMode)
			.AdvancedString = CellWriter.ListArray(EF.ReadString, FALSE, FALSE)
			.ConditionString = CellWriter.ListArray(EF.ReadString, FALSE, FALSE)
			.ConditionComplete = EF.ReadBoolean
		End With
	Next pI
	End With
End Sub

''' <summary>
''' Array fields are flattened with ListArray(..., TRUE, ...), the inverse of the load. Any added
''' field needs a matching read at the same position in LoadFilterState, or later fields in a file
''' are misread.
''' </summary>
Public Sub SaveFilterState(ByRef Filter1 As ImportModels.FilterType, ByVal EF As FileListReader)
	Dim pI As Integer
	
	With Filter1
	EF.Write(.ConditionCombineType)
	EF.Write(.Statement)
	EF.Write(.NumConditions)
	For pI = 1 To .NumConditions
		With .Conditions(pI)
			EF.Write(.VarName)
			EF.Write(.ConditionType)
			EF.Write(.ListLogic)
			EF.Write(CellWriter.ListArray(.ListValues, TRUE, TRUE))
			EF.Write(.RangeLogic1)
			EF.Write(.RangeLogic2)
			EF.Write(CellWriter.ListArray(.RangeValue1, TRUE, FALSE))
			EF.Write(CellWriter.ListArray(.RangeValue2, TRUE, FALSE))
			EF.Write(.RangeCombineType)
			EF.Write(CellWriter.ListArray(.AdvancedString, TRUE, FALSE))
			EF.Write(CellWriter.ListArray(.ConditionString, TRUE, FALSE))
			EF.Write(.ConditionComplete)
		End With
	Next pI
	End With
End Sub

End Module
End Namespace
