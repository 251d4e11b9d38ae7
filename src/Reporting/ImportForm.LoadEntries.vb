' Loads the variable entries of one sheet or table of the import source file into the form's Rows
' array, one name and one description per cell. The method gets an engine handle from FileApi,
' opens the file at _filePath, selects sheet d by zero-based position or by name from TableNames,
' then reads each cell. New entries go after the _varCount already loaded, so repeated calls
' accumulate. Failures set HasError, and cleanup closes or frees only what was actually obtained.
Namespace Reporting
Partial Friend NotInheritable Class ImportForm
	Inherits System.Windows.Forms.Form

#Region "Global Data"
#End Region

#Region "Initializing and Closing"
	Private Sub LoadEntries(ByVal d As Integer)
		' Get the data.
		' D is the relative number in the data file: 1, 2, ...

		Dim cfilenum, i, j, clen, csheetnumber, cindex As Integer
		Dim dr(255) As Byte
		Dim cstring, cname As String
		Dim creturncode, cnumrows, chasheader, cretval, cend As Integer

		Try
			cend = 0
			cfilenum = FileApi.CreateHandle()
			' From here the handle exists, so it is freed after the Try even if a later step
			' fails.
			cend = 1

			ShowStatus(_progressText & StringTable.GetString(477241))
			cretval = 0

			If FileApi.OpenFile(cfilenum, CInt(SourceFile.Type), FileApi.cPrepareFileName(_filePath)) = -1 Then
				Dim cmess As String = Space(255)
				creturncode = FileApi.cGetEngineMessage(cfilenum, cmess)
				cmess = StringSplitter.cEvalGeneralEngineReturnMessage(cmess)
				Cursor.Current = Cursors.Default
				If Len(cmess) > 0 Then
					MsgBox(cmess)
				Else
					MsgBox(StringTable.GetString(477067))
				End If
				HasError = True
				Exit Try
			End If

			' The file is now open; this flag tells the cleanup code to close it.
			cretval = 1
			If SourceFile.HasSheets Then
				csheetnumber = FileApi.cGetSheetHandle(cfilenum, d - 1)
			ElseIf _importedRowCount > 1 Then
				csheetnumber = FileApi.cGetSheetHandleByName(cfilenum, TableNames(d - 1))
			End If

			chasheader = FileApi.cGetHeaderStatus(cfilenum)
			FileApi.cSetHeaderStatus(cfilenum, 1)

			FileApi.cSetMaxLenVar(cfilenum, 255)

			cnumrows = FileApi.cGetNumCellsRow(cfilenum)
			If cnumrows > 0 Then

				' j starts at the old count and is raised before use, so with _varCount 3 and 2
				' cells the new entries fill Rows(4) and Rows(5).
				j = _varCount
				_varCount += cnumrows

				ReDim Preserve Rows(_varCount)

				For i = 1 To cnumrows
					If i Mod 20 = 0 Then ShowStatus(_progressText & StringTable.GetString(477282) & CStr(i))

					cindex = i - 1
					creturncode = FileApi.GetVariableHandle(cfilenum, cindex, 1)

					' A fresh buffer each pass keeps text from the previous cell out of this one.
					ReDim dr(255)

					clen = FileApi.cGetRowHeader(cfilenum, cindex, dr)
					cname = FileApi.cGBS(dr)
					cname = StringSplitter.cEvalGeneralEngineReturnMessage(cname)
					cname = Replace(cname, StringTable.GetString(50054), StringTable.GetString(77094))


					j += 1
					If clen > 0 Then
						Rows(j).Name = Trim(Strings.Left(cname, clen))
						' A header matching the generated pattern for local position i is
						' renumbered with the global index j, e.g. i 1 and j 4, so names stay
						' unique across sheets.
						If UCase(Rows(j).Name) = StringTable.GetString(2586) & CStr(i) Then
							Rows(j).Name = StringTable.GetString(2586) & CStr(j)
						Else
							SkipHeaderRow = True
						End If
					Else
						Rows(j).Name = StringTable.GetString(2586) & CStr(j)
					End If

					ReDim dr(32000)

					clen = FileApi.cGetRowLabel(cfilenum, cindex, dr)
					If clen > 0 Then
						cstring = FileApi.cGBS(dr)
						cstring = StringSplitter.cEvalGeneralEngineReturnMessage(cstring)
						Rows(j).Description = Trim(Strings.Left(cstring, clen))
					Else
						Rows(j).Description = ""
					End If

				Next i

			End If
		Catch ex As Exception
			HasError = True
		End Try

		' Exit Try after a failed open leaves this at 0, so no close is attempted.
		If cretval = 1 Then
			If FileApi.CloseFile(cfilenum) = -1 Then
				HasError = True
				Cursor.Current = Cursors.Default
				MsgBox(ReportSettings.MessageTexts(485))
			End If
		End If

		If cend = 1 Then
			FileApi.FreeHandle(cfilenum)
			cend = 0
		End If


	End Sub

#End Region

End Class
End Namespace
