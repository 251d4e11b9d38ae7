' Fills the active document's grid from an import source and then sizes its columns. ImportData
' clears the workbook and suspends the spread's layout. Sheet-type sources go straight to
' ImportData(False); other sources first get per-variable header cells, then load their values by
' source type: fixed, delimited or CSV text, or table by table. ResizeColumns then sets each
' column's width on the current sheet and copies it to the output sheet. ReadImportData reads rows
' through _encodingHelper and FileApi, writing either into grid cells or into the _cellValues
' preview buffer, while HasError carries failure between the steps.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class ImportForm
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Does nothing if HasError is already set. Any exception shows a message built from the Err
	''' number and sets HasError.
	''' </summary>
	Private Sub ImportData()
		Dim I As Integer
		Dim J As Integer
		
		Try
			If Not HasError Then
				AppContext.ActiveDocument.GetGridForm().ResetWorkbook()

				CellWriter.ShowMessage(_progressText & StringTable.GetString(200052), False, True)
				ShowStatus(_progressText & StringTable.GetString(200052))

				AppContext.ActiveDocument.GetGridForm().GetSpread().SuspendLayout()

				_varCount = SourceFile.NumVarsToImport
				' Both sheet types skip the variable-count check and the header writing.
				If SourceFile.Type = DataTypes._FileList.RenlevoSheet Or SourceFile.Type = DataTypes._FileList.RenlevoCompressedSheet Then
					ImportData(False)
				Else
					' A count of zero or less aborts with a message. The jump still passes through
					' Exit_Renamed, so layout is resumed.
					If _varCount <= 0 Then
						Cursor.Current = System.Windows.Forms.Cursors.Default
						MsgBox(StringTable.GetString(476520))
						HasError = True
						GoTo Exit_Renamed
					End If

					AppContext.ActiveDocument.GetGridForm().EnsureColumnCount(_varCount, 256)
					ShowStatus(_progressText & StringTable.GetString(476674))

					For I = 1 To _varCount
						CellWriter.WriteVarInfo(Trim(Me.Rows(I).Name), ImportModels.ChartColumnCodes.Name, I)
						CellWriter.WriteVarInfo(Trim(Me.Rows(I).Description), ImportModels.ChartColumnCodes.Label3, I)
						CellWriter.WriteVarInfo(GetSpecialDataType(I), ImportModels.ChartColumnCodes.ConfigKey, I)
						CellWriter.WriteVarInfo(Trim(Me.Rows(I).Format), ImportModels.ChartColumnCodes.Labels, I)
					Next I
					' Resuming and suspending again applies the pending header layout once, while
					' the value loading that follows stays batched.
					AppContext.ActiveDocument.GetGridForm().GetSpread().ResumeLayout()
					AppContext.ActiveDocument.GetGridForm().GetSpread().SuspendLayout()
					' Both text branches jump to _5 and skip the table loop below.
					Select Case SourceFile.Type
						Case DataTypes._FileList.ASCII_Fixed
							LoadValueTable(False)
							GoTo _5
						Case DataTypes._FileList.ASCII_Delimited, DataTypes._FileList.ASCII_CSV
							LoadPreview(False)
							GoTo _5
					End Select

					_varCount = 0
					If SourceFile.HasTables Or SourceFile.HasSheets Then
						' J counts from 1 but TablesImported is zero-based, hence J - 1. A source
						' with neither tables nor sheets imports table 1.
						For J = 1 To SourceFile.NumTablesImported
							ImportData(SourceFile.TablesImported(J - 1), False)
						Next J
					Else
						ImportData(1, False)
					End If
				End If

_5:
				' A loader that sets HasError skips the resizing below.
				If HasError Then GoTo Exit_Renamed

				CellWriter.SpreadLock(True)
				CellWriter.SpreadLock(False)
				ShowStatus(_progressText & StringTable.GetString(476717))
				ResizeColumns()
				AppContext.ActiveDocument.GetGridForm().CompatibilityFlag = 1
			End If
		Catch ex As Exception
			Cursor.Current = System.Windows.Forms.Cursors.Default
			MsgBox(ReportSettings.MessageTexts(484) & StringTable.GetString(327846) & VB.Format(Err.Number) & ErrorToString(Err.Number))
			HasError = True
		End Try
Exit_Renamed:
		' Runs on every exit path, including the early abort and caught exceptions.
		AppContext.ActiveDocument.GetGridForm().GetSpread().ResumeLayout()
	End Sub
	
    Private Sub ResizeColumns()
        ' Pending window messages are processed before the wait cursor is set.
        System.Windows.Forms.Application.DoEvents() 'Jun 25, 1996
        Cursor.Current = Cursors.WaitCursor
        With AppContext.ActiveDocument.GetGridForm()
            Try
                .GetSpread().SuspendLayout()
                Dim ColIndex As Integer
                Dim ColWidth As Integer
                Dim NumColumns As Integer
                ' With NonEmptyColumnCount 3, indices 0 to 2 are sized. GetColPixels receives the
                ' 1-based numbers 1 to 3.
                NumColumns = .GetCurrentSheet().NonEmptyColumnCount - 1
                For ColIndex = 0 To NumColumns
                    ShowStatus(_progressText & StringTable.GetString(464169) & ColIndex + 1)
                    ColWidth = CellWriter.GetColPixels(.GetCurrentSheet(), ColIndex + 1, False, True, _autoSizeFlag)
                    .GetCurrentSheet().Columns(ColIndex).Width = ColWidth
                    .GetOutputSheet().Columns(ColIndex).Width = .GetCurrentSheet().Columns(ColIndex).Width
                Next ColIndex
                .GetSpread().ResumeLayout()

            Catch ex As Exception
                ' If sizing fails, widths and row heights are reset rather than left partly sized.
                ' Layout is resumed here because the normal resume was skipped.
                .GetCurrentSheet().Columns(0, .GetCurrentSheet().ColumnCount - 1).ResetWidth()
                .GetCurrentSheet().Rows(0, .GetCurrentSheet().RowCount - 1).ResetHeight()
                .GetOutputSheet().Columns(0, .GetOutputSheet().ColumnCount - 1).ResetWidth()
                .GetSpread().ResumeLayout()
            End Try
        End With
    End Sub
	
    Private Sub ReadImportData(ByVal preview As Boolean)

        'Read in the data...
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim L As Integer, rowIndex As Integer
        Dim val As Object
        ' The rows are counted only if no scan has happened yet, so RowCount is valid for the
        ' loops below.
        If (_encodingHelper.RowsScanned = 0) Then
            FileApi.CountRows(_encodingHelper)
        End If
        Dim FRow1 As Integer
        FRow1 = _encodingHelper.FirstColumn
        ' VL has LastColumn + 1 slots. The loops start at 1, so slot 0 is unused.
        Dim VL(_encodingHelper.LastColumn) As DataTypes.ValueType
        Dim BlankRows As Integer

        If Not (preview) Then
            For I = 1 To _encodingHelper.LastColumn
                If (I Mod DefaultPreviewRows = 0) Then
                    ShowStatus(_progressText & StringTable.GetString(476750) & I & StringTable.GetString(325985) & _encodingHelper.LastColumn)
                End If
                ' FRow1 holds FirstColumn. With FirstColumn 3, position 1 maps to file variable 3.
                J = I + FRow1 - 1
                VL(I).VarNo = J
                VL(I).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            Next I

            For L = 1 To _encodingHelper.RowCount
                ' The file row is offset the same way: with FirstRow 2, row L = 1 reads file row
                ' 2.
                K = L + _encodingHelper.FirstRow - 1
                If L Mod 100 = 0 Then ShowStatus(_progressText & StringTable.GetString(476781) & L & StringTable.GetString(325985) & _encodingHelper.RowCount)
                FileApi.FillVarsFromFile(_encodingHelper, K, _encodingHelper.LastColumn, VL, BlankRows)
                _encodingHelper.ErrorRow = 0
                For I = 1 To _encodingHelper.LastColumn
                    ' Only variables listed in ImportVar are written. Their grid column is their
                    ' index in ImportVar, so with ImportVar {2, 5}, variable 5 goes to column 1.
                    If SourceFile.ImportVar.Contains(I) Then
                        val = MathHelper.ImportCheckValue(CStr(VL(I).Value))
                        rowIndex = Array.IndexOf(SourceFile.ImportVar, I)
                        If IsNumeric(val) Then
                            ' A numeric value equal to -1.7E+308 is not written, leaving the cell
                            ' empty. Other numbers are stored as Double, and non-numeric values
                            ' are written as returned.
                            If CDbl(val) <> -1.7E+308 Then
                                Dim _obj As Object
                                _obj = CDbl(val)
                                CellWriter.SetValue(_obj, L, rowIndex)
                            End If
                        Else
                            CellWriter.SetValue(val, L, rowIndex)
                        End If
                    End If
                Next I
                _encodingHelper.ErrorRow = 1
            Next L
            ShowStatus(_progressText & StringTable.GetString(476781) & _encodingHelper.RowCount & StringTable.GetString(325985) & _encodingHelper.RowCount)
        Else
            ' Preview reads at most DefaultPreviewRows rows into _cellValues(row, variable) for
            ' every column, not just those in ImportVar.
            _rowCount = MathHelper.Minimum(DefaultPreviewRows, _encodingHelper.RowCount)
            For I = 1 To _encodingHelper.LastColumn
                J = I + FRow1 - 1
                VL(I).VarNo = J
                VL(I).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            Next I
            For L = 1 To _rowCount
                K = L + _encodingHelper.FirstRow - 1
                FileApi.FillVarsFromFile(_encodingHelper, K, _encodingHelper.LastColumn, VL, BlankRows)
                _encodingHelper.ErrorRow = 0
                For I = 1 To _encodingHelper.LastColumn
                    val = MathHelper.ImportCheckValue(CStr(VL(I).Value))
                    If IsNumeric(val) Then
                        If CDbl(val) <> -1.7E+308 Then _cellValues(L, I) = val
                    Else
                        _cellValues(L, I) = val
                    End If
                Next I
                _encodingHelper.ErrorRow = 1
            Next L
        End If
        ' Called after either mode finishes.
        FileApi.FinishImport(_encodingHelper, 1)

	End Sub
End Class
End Namespace
