Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class ImportForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Reads one table through a FileApi handle in one of two modes. In mode 0 each record supplies
	''' the properties of one variable; in mode 1 each record is a row of data. With preview set,
	''' results go into Rows or _cellValues; otherwise they are written to the active document's
	''' data sheet. Failures set HasError instead of raising.
	''' </summary>
	Private Sub ImportBlock(ByVal s_file As String, ByRef file_number As Integer, ByVal mode As Integer, ByVal preview As Boolean)
		'--------------------------------------------------------------------------
		' PURPOSE: Read file s_file
		'--------------------------------------------------------------------------
		Dim hFile As Integer
		' handleCreated and fileOpened record how far setup got, so the cleanup after the Try
		' releases only what was acquired.
		Dim handleCreated As Integer
		Dim np As Integer
		Dim fileOpened As Integer
		
		Dim k As Integer
		Dim colType As Integer
		Dim readResult As Integer
		Dim j As Integer
		Dim num_col As Integer
		
		Dim dateMode As Integer
		Dim buf As String
		Dim openError As Integer
		
		Try
			handleCreated = 0
			hFile = FileApi.CreateHandle()
			FileApi.SetOpenMode(hFile, 1)
			FileApi.SetFileType(hFile, 2)
			FileApi.SetOptions(hFile, 1, 0)
			handleCreated = 1
			
			fileOpened = 0
			' A nonzero result means the open failed. The message is shown only in preview, and
			' only mode 0 marks the import as failed.
			openError = FileApi.OpenFile(hFile, 7, FileApi.ToFileName(s_file))
			If openError <> 0 Then
				System.Windows.Forms.Cursor.Current = Cursors.Default
				If preview Then
					MsgBox(StringTable.GetString(477624) & ValueFormatter.FormatFileName(s_file, False) & StringTable.GetString(477653), MsgBoxStyle.OkOnly, StringTable.GetString(477708))
				End If
				If mode = 0 Then
					HasError = True
				End If
				' Exit Try jumps to the cleanup below. fileOpened is still 0 here, so CloseFile is
				' skipped but the handle is still freed.
				Exit Try
			End If
			fileOpened = 1
			
			FileApi.SelectTable(hFile, 1)
			FileApi.SetMaxFieldLength(hFile, 255)
			num_col = FileApi.GetFieldCount(hFile)
			If num_col <= 0 Then
				System.Windows.Forms.Cursor.Current = Cursors.Default
				MsgBox(StringTable.GetString(477733), MsgBoxStyle.OkOnly)
				HasError = True
				Exit Try
			End If
			
			For j = 1 To num_col
				k = j - 1
				colType = FileApi.GetFieldType(hFile, k, 1)
			Next j
			
			FileApi.SetTextMode(hFile, 1)
			For j = 1 To num_col
				k = j - 1
				FileApi.SetFieldWidth(hFile, k, 255)
			Next j
			
			' _rowCount starts one below the value GetRecordNumber returns, and each successful
			' read below adds one.
			_rowCount = FileApi.GetRecordNumber(hFile) - 1
			FileApi.GoTop(hFile)
			
			' date text is reordered when the date check below holds
			If CDate(StringTable.GetString(477358)).ToOADate() = 36436 Then
				' dateMode 1 makes ReadText reorder three-part date text.
				dateMode = 1
			Else
				dateMode = 0
			End If
			
			' the heading block holds six columns only
			If mode = 0 Then
				' In mode 0 only the first six fields of each record are read, even if the file
				' reports more.
				num_col = 6
			End If
			
			If Not preview Then
				If mode = 1 Then
					AppContext.ActiveDocument.GetDataSheet().GetGrid().SuspendLayout()
				End If
				
				Do
					' A result of 0 means a record was read; any other value ends the loop.
					readResult = FileApi.ReadNextRecord(hFile)
					If readResult = 0 Then
						_rowCount = _rowCount + 1
						
						' Progress is shown every 100 records, and only in mode 1.
						If _rowCount Mod 100 = 0 And mode = 1 Then
							ShowStatus(_progressText & StringTable.GetString(477818) & file_number & StringTable.GetString(477847) & _rowCount)
						End If
						
						If mode = 0 And _rowCount = 1 Then
							' The first heading record holds the block count at field index 10.
							' Each block covers 256 variables, so 2 blocks give 512 variables, and
							' records past 512 end the loop.
							buf = ReadText(hFile, 10, 0)
							_blockCount = CInt(buf)
							If SourceFile.NumVarsToImport = 0 Then
								' With no variables chosen, every one is selected: ImportVar(j) =
								' j for j from 1 to blockCount * 256.
								SourceFile.NumVarsToImport = _blockCount * 256
								ReDim SourceFile.ImportVar(SourceFile.NumVarsToImport)
								For j = 1 To SourceFile.NumVarsToImport
									SourceFile.ImportVar(j) = j
								Next j
							End If
							AppContext.ActiveDocument.GetDataSheet().EnsureColumnCount(SourceFile.NumVarsToImport, 256)
						ElseIf mode = 0 AndAlso _rowCount > _blockCount * 256 Then
							Exit Do
						End If
						
						If mode = 1 Then
							AppContext.ActiveDocument.GetDataSheet().EnsureRowCount(_rowCount, 1000)
						Else
							' record this numbered row in import vars so can use it again for importing
							np = Array.IndexOf(SourceFile.ImportVar, _rowCount)
						End If
						
						' If column number we will be using then go and import it
						If SourceFile.ImportVar.Contains(_rowCount) Or mode = 1 Then
							For j = 1 To num_col
								' Each file spans 256 variables, so field j of file 2 is variable
								' 256 + j. For example, field 3 of file 2 is variable 259.
								If SourceFile.ImportVar.Contains((file_number - 1) * 256 + j) Or mode = 0 Then
									k = j - 1
									buf = ReadText(hFile, k, dateMode)
									
									If mode = 0 Then
										If j = 1 Then
											CellWriter.SetColumnProperty(buf, ImportModels.ChartColumnCodes.Name, np)
										ElseIf j = 2 Then
											CellWriter.SetColumnProperty(buf, ImportModels.ChartColumnCodes.Label3, np)
										ElseIf j = 3 Then
											CellWriter.SetColumnProperty(buf, ImportModels.ChartColumnCodes.Type2, np)
										ElseIf j = 4 Then
											' For Date2 columns, one substring of the format text
											' is replaced before it is stored.
											If GetSpecialDataType(np) = DataTypes.DataKind.Date2 Then
												buf = Replace(buf, StringTable.GetString(477064), StringTable.GetString(352819))
											End If
											CellWriter.SetColumnProperty(buf, ImportModels.ChartColumnCodes.FormatDefinition, np)
										ElseIf j = 5 Then
											CellWriter.SetColumnProperty(GetSpecialDataType(np), ImportModels.ChartColumnCodes.ConfigKey, np)
											If GetSpecialDataType(np) = DataTypes.DataKind.Number Then
												CellWriter.ResetColumnFormat(np)
											End If
										ElseIf j = 6 Then
											CellWriter.SetColumnProperty(buf, ImportModels.ChartColumnCodes.Labels, np)
										End If
									ElseIf buf <> "" Then
										' Get column number to use in the Cases array
										np = Array.IndexOf(SourceFile.ImportVar, (file_number - 1) * 256 + j)
										CellWriter.WriteCell(buf, _rowCount, np)
									End If
								End If
							Next j
						End If
					End If
				Loop While readResult = 0
				
				ShowStatus(_progressText & StringTable.GetString(477818) & file_number & StringTable.GetString(477860))
			Else
				Do
					readResult = FileApi.ReadNextRecord(hFile)
					If readResult = 0 Then
						_rowCount = _rowCount + 1
						
						If mode = 0 And _rowCount = 1 Then
							buf = ReadText(hFile, 10, 0)
							_blockCount = CInt(buf)
							' In preview, Rows gets one slot per possible variable, blockCount *
							' 256, used from index 1.
							ReDim Rows(_blockCount * 256)
						ElseIf mode = 0 AndAlso _rowCount > _blockCount * 256 Then
							Exit Do
						End If
						
						For j = 1 To num_col
							k = j - 1
							buf = ReadText(hFile, k, dateMode)
							If buf <> "" Then
								If mode = 0 Then
									If k = 0 Then
										Rows(_rowCount).Name = buf
										' Setting j to 4 makes Next move to j 5, so after the name
										' only the field at index 4 is read. That field gives the
										' data type as its number plus 10, and the record then
										' ends.
										j = 4
									ElseIf k = 4 Then
										If IsNumeric(buf) Then
											Rows(_rowCount).DataType = CType(CInt(buf) + 10, DataTypes.VariableKind)
										End If
										Exit For
									End If
								Else
									If IsNumeric(buf) Then
										_cellValues(_rowCount, (file_number - 1) * 256 + j) = buf
									Else
										_cellValues(_rowCount, (file_number - 1) * 256 + j) = buf
									End If
								End If
							End If
						Next j
					End If
				Loop While readResult = 0 And (mode = 0 OrElse _rowCount < DefaultPreviewRows)
				
				If mode = 0 Then
					' _varCount becomes the upper bound of Rows, blockCount * 256, whether or not
					' that many names were read.
					_varCount = UBound(Rows)
				Else
					' The preview row count is capped at DefaultPreviewRows.
					LoadedRows = MathHelper.MinValue(DefaultPreviewRows, _rowCount)
				End If
			End If
			
		Catch ex As Exception
			HasError = True
		End Try
		
		If fileOpened = 1 Then
			' A close result of -1 is reported and marks the import as failed.
			If FileApi.CloseFile(hFile) = -1 Then
				HasError = True
				System.Windows.Forms.Cursor.Current = Cursors.Default
				MsgBox(ReportSettings.MessageTexts(485), MsgBoxStyle.OkOnly)
			End If
		End If
		
		If handleCreated = 1 Then
			' The handle is freed on every path once it was created, including after a caught
			' error.
			FileApi.FreeHandle(hFile)
			handleCreated = 0
		End If
	End Sub
	
	''' <summary>
	''' Copies a field's bytes into a 32001-byte buffer, trims it to the count returned, then
	''' converts and cleans the text. With dateMode 1, non-numeric text that splits into three parts
	''' A, B, C becomes B, A, C, but only if IsValidDate accepts the result. No bytes gives an empty
	''' string.
	''' </summary>
	Friend Function ReadText(ByVal hFile As Integer, ByVal column As Integer, Optional ByVal dateMode As Integer = 0) As String
		Dim nout As Integer
		Dim myBuf As String
		Dim ib(32000) As Byte
		
		nout = FileApi.GetFieldBytes(hFile, column, ib)
		ReDim Preserve ib(nout - 1)
		
		If nout > 0 Then
			myBuf = FileApi.BytesToString(ib)
			myBuf = MathHelper.CleanText(myBuf)
			
			If dateMode = 1 Then
				If IsNumeric(myBuf) Then
				Else
					Dim parts(1) As String
					Dim numParts As Integer = StringSplitter.SplitText(myBuf, StringTable.GetString(233980), parts)
					If numParts = 3 Then
						Dim reordered As String
						reordered = Trim(parts(2)) & StringTable.GetString(233980) & Trim(parts(1)) & StringTable.GetString(233980) & Trim(parts(3))
						If CellWriter.IsValidDate(reordered) Then
							myBuf = reordered
						End If
					End If
				End If
			End If
		Else
			myBuf = ""
		End If
		
		Return myBuf
	End Function
	
	''' <summary>
	''' Turns TablesImportedName into TablesImported indices. Numeric names are kept as numbers when
	''' not above _columnOrder(_importMode). Other names are matched case-insensitively against
	''' TableNames through _columnOrder, and the matching position n is stored.
	''' </summary>
	Private Sub ResolveImportedTables()
		If SourceFile.NumTablesImported > 0 Then
			Dim numTables As Integer = SourceFile.NumTablesImported
			ReDim SourceFile.TablesImported(numTables - 1)
			' The count is reset and then reused as the next write position.
			SourceFile.NumTablesImported = 0
			
			For i As Integer = 1 To numTables
				If IsNumeric(SourceFile.TablesImportedName(i - 1)) Then
					If CInt(SourceFile.TablesImportedName(i - 1)) <= _columnOrder(_importMode) Then
						SourceFile.TablesImported(SourceFile.NumTablesImported) = CInt(SourceFile.TablesImportedName(i - 1))
						SourceFile.NumTablesImported = SourceFile.NumTablesImported + 1
					End If
				Else
					For n As Integer = 1 To _importMode
						' A name matching several tables appends one entry for each match.
						If UCase(TableNames(_columnOrder(n) - 1)) = UCase(SourceFile.TablesImportedName(i - 1)) Then
							SourceFile.TablesImported(SourceFile.NumTablesImported) = n
							SourceFile.NumTablesImported = SourceFile.NumTablesImported + 1
						End If
					Next n
				End If
			Next i
			
			' If nothing matched, table 1 is used, so the list is never empty.
			If SourceFile.NumTablesImported = 0 Then
				SourceFile.NumTablesImported = SourceFile.NumTablesImported + 1
				SourceFile.TablesImported(0) = 1
			End If
			
			ReDim Preserve SourceFile.TablesImported(SourceFile.NumTablesImported - 1)
		End If
	End Sub
	
	Private Sub EncodingComboChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Combo_Encoding.SelectedIndexChanged
		' A selection whose text lacks the marker string turns custom encoding on and takes its
		' name from FileApi. If _hasHeaderRow is set, the file is imported again and the layout
		' reapplied, leaving IsDirty false.
		If SourceFile.NeedsEncoding Then
			Dim selectedText As String = CType(Combo_Encoding, ComboBox).SelectedItem.ToString()
			SourceFile.UseCustomEncoding = InStr(selectedText, StringTable.GetString(63752)) = 0
			SourceFile.CustomEncoding = ""
			If SourceFile.UseCustomEncoding Then
				SourceFile.CustomEncoding = FileApi.GetEncodingName(selectedText)
			End If
			If _hasHeaderRow Then
				ImportFile()
				ApplySheetLayout(False)
				IsDirty = False
			End If
		End If
	End Sub
	
End Class
End Namespace
