' Builds and fills the spreadsheet panels of PanelFrm, each picked by a WhichROC index into
' Spreadsheet. ResetSheet clears a sheet and passes it to ConfigureSheet, which sizes, labels and
' formats it by ProcIdNum and sets the matching Layout limits. LoadSheetData parses a saved string
' into the shared Layout and writes its labels and column widths onto the sheet, while
' BuildClipboardText turns Layout back into such a string. RebuildSheet changes the row count of
' the active sheet and relabels it. ResetSheet, LoadSheetData and RebuildSheet set _isRunning
' while they work and then restore its earlier value.
Option Strict Off
Option Explicit On

Imports Reporting

Namespace FENBEFEN
Partial Public Class PanelFrm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Formats one sheet and sets the shared Layout limits (NumLoadROC, MaxRows, NumLoadCaps,
	''' MaxCols, Weights) for the current ProcIdNum, so the sheet and Layout must be configured
	''' together.
	''' </summary>
	Private Sub ConfigureSheet(ByVal WhichROC As Integer, ByRef TheSheet As FarPoint.Win.Spread.SheetView)
		'  ************************************************************************************************
		'  This subroutine sets up the spreadsheet with the required rows, columns, vertical and
		'  horizontal lines and formats.
		'  ************************************************************************************************
		
		Dim I, J, K, KK As Integer
		
		' This block runs for every ProcIdNum. For ids other than 164, 166 and 401, the sheet
		' stays 100 by 100 with only header sizing, and Layout is not touched.
		With TheSheet
			.RowCount = 100
			.ColumnCount = 100
			
			.ColumnHeader.Rows(0).Height = DpiScaler.ScaleY(22)
			
			.RowHeader.Columns(0).Width = ColumnWidthCalculator.RowHeaderColWidth(TheSheet, Spreadsheet(WhichROC))
			
			Call CellWriter.SetMaxRows(TheSheet)
			
			Select Case ProcIdNum
				
				Case 164
					Layout.NumLoadROC = 4
					Layout.MaxRows = 102
					Layout.NumLoadCaps = 3
					Layout.MaxCols = 101
					' ReDim without Preserve clears any earlier weights and gives indexes 0 to
					' MaxCols. BuildClipboardText later reads Weights(1) through
					' Weights(Layout.ColumnCount).
					ReDim Layout.Weights(Layout.MaxCols)
					
					Spreadsheet(WhichROC).SuspendLayout()
					Spreadsheet(WhichROC).ScrollBarShowMax = True
					
					.FrozenRowCount = 2
					.FrozenColumnCount = 1
					
					.RowCount = Layout.MaxRows
					' Rows 0 and 1 are frozen header rows and get no label, so numbering starts at
					' the third row. With RowCount 102, rows 2 to 101 are labelled "1" to "100".
					For I = 3 To .RowCount
						.SetRowLabel(I - 1, 0, CStr(I - 2))
					Next I
					
					.ColumnCount = Layout.MaxCols
					' Column 0 is the frozen label column. Columns 1 to 100 are labelled "1" to
					' "100".
					For I = 2 To .ColumnCount
						.SetColumnLabel(0, I - 1, CStr(I - 1))
					Next I
					
					.ColumnHeaderAutoText = FarPoint.Win.Spread.HeaderAutoText.Blank
					.RowHeaderAutoText = FarPoint.Win.Spread.HeaderAutoText.Blank
					
					.Rows.Default.Height = DpiScaler.ScaleY(26)
					.Columns.Default.Width = DpiScaler.ScaleY(75)
					
					.GrayAreaBackColor = System.Drawing.Color.White
					
					.Columns(0).Width = DpiScaler.ScaleY(118)
					.Columns(0).BackColor = System.Drawing.Color.FromArgb(CType(248, Byte), CType(250, Byte), CType(252, Byte))
					
					.Rows(0).BackColor = System.Drawing.Color.LightGray
					.Rows(1).BackColor = System.Drawing.Color.FromArgb(CType(248, Byte), CType(250, Byte), CType(252, Byte))
					
					.Rows(1).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold)
					.Columns(0).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold)
					' This bold font is later replaced by the bold-underline font set on the same
					' cell below, because the last assignment wins.
					.Cells(1, 0).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold)
					
					.Rows(0).CellType = New FarPoint.Win.Spread.CellType.TextCellType
					.Rows(1).CellType = New FarPoint.Win.Spread.CellType.TextCellType
					.Columns(0).CellType = New FarPoint.Win.Spread.CellType.TextCellType
					
					' One span covers row 0 from column 1 across the remaining ColumnCount - 1
					' columns (columns 1 to 100 here). It forms a single title cell above the
					' numbered columns.
					.AddSpanCell(0, 1, 1, .ColumnCount - 1)
					
					.Cells(0, 0).Locked = True
					
					.Rows(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
					.Rows(1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
					.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
					.Cells(1, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
					
					.Cells(0, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
					.Cells(0, 1).BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(243, Byte))
					
					.Cells(1, 0).BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(243, Byte))
					.Cells(1, 0).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline)
					.Cells(0, 1).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline)
					
					Spreadsheet(WhichROC).ResumeLayout()
					
				' Same pattern as 164, but with only one frozen header row. The top-left cell's
				' column header gets a text from StringTable instead of an underlined row-1 cell.
				Case 166
					Layout.NumLoadROC = 3
					Layout.MaxRows = 101
					Layout.NumLoadCaps = 2
					Layout.MaxCols = 101
					ReDim Layout.Weights(Layout.MaxCols)
					
					Spreadsheet(WhichROC).SuspendLayout()
					Spreadsheet(WhichROC).ScrollBarShowMax = True
					
					.FrozenRowCount = 1
					.FrozenColumnCount = 1
					
					.RowCount = Layout.MaxRows
					' Only row 0 is a header here, so with 101 rows, rows 1 to 100 are labelled
					' "1" to "100".
					For J = 2 To .RowCount
						.SetRowLabel(J - 1, 0, CStr(J - 1))
					Next J
					
					.ColumnCount = Layout.MaxCols
					For K = 2 To .ColumnCount
						.SetColumnLabel(0, K - 1, CStr(K - 1))
					Next K
					
					.ColumnHeaderAutoText = FarPoint.Win.Spread.HeaderAutoText.Blank
					.RowHeaderAutoText = FarPoint.Win.Spread.HeaderAutoText.Blank
					
					.Rows.Default.Height = DpiScaler.ScaleY(26)
					.Columns.Default.Width = DpiScaler.ScaleY(75)
					
					.GrayAreaBackColor = System.Drawing.Color.White
					
					.Columns(0).Width = DpiScaler.ScaleY(118)
					.Columns(0).BackColor = System.Drawing.Color.FromArgb(CType(248, Byte), CType(250, Byte), CType(252, Byte))
					
					.Rows(0).BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(243, Byte))
					
					.Rows(0).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold)
					.Columns(0).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold)
					.Rows(0).CellType = New FarPoint.Win.Spread.CellType.TextCellType
					.Columns(0).CellType = New FarPoint.Win.Spread.CellType.TextCellType
					
					.SetColumnLabel(0, 0, StringTable.GetString(236155))
					
					.Cells(0, 0).Locked = True
					.Cells(0, 0).BackColor = System.Drawing.Color.LightGray
					.Rows(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
					.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
					
					.Cells(0, 0).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline)
					
					Spreadsheet(WhichROC).ResumeLayout()
					
				' Same layout as 164, with 11 rows and 102 columns. Rows 2 to 10 are labelled "1"
				' to "9", and the title span covers columns 1 to 101.
				Case 401
					Layout.NumLoadROC = 11
					Layout.MaxRows = 11
					Layout.NumLoadCaps = 3
					Layout.MaxCols = 102
					ReDim Layout.Weights(Layout.MaxCols)
					
					Spreadsheet(WhichROC).SuspendLayout()
					Spreadsheet(WhichROC).ScrollBarShowMax = True
					
					.FrozenRowCount = 2
					.FrozenColumnCount = 1
					
					.RowCount = Layout.MaxRows
					For K = 3 To .RowCount
						.SetRowLabel(K - 1, 0, CStr(K - 2))
					Next K
					
					.ColumnCount = Layout.MaxCols
					For KK = 2 To .ColumnCount
						.SetColumnLabel(0, KK - 1, CStr(KK - 1))
					Next KK
					
					.ColumnHeaderAutoText = FarPoint.Win.Spread.HeaderAutoText.Blank
					.RowHeaderAutoText = FarPoint.Win.Spread.HeaderAutoText.Blank
					
					.Rows.Default.Height = DpiScaler.ScaleY(26)
					.Columns.Default.Width = DpiScaler.ScaleY(75)
					
					.GrayAreaBackColor = System.Drawing.Color.White
					
					.Columns(0).Width = DpiScaler.ScaleY(118)
					.Columns(0).BackColor = System.Drawing.Color.FromArgb(CType(248, Byte), CType(250, Byte), CType(252, Byte))
					
					.Rows(0).BackColor = System.Drawing.Color.LightGray
					.Rows(1).BackColor = System.Drawing.Color.FromArgb(CType(248, Byte), CType(250, Byte), CType(252, Byte))
					
					.Rows(1).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold)
					.Columns(0).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold)
					.Cells(1, 0).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold)
					
					.Rows(0).CellType = New FarPoint.Win.Spread.CellType.TextCellType
					.Rows(1).CellType = New FarPoint.Win.Spread.CellType.TextCellType
					.Columns(0).CellType = New FarPoint.Win.Spread.CellType.TextCellType
					
					.AddSpanCell(0, 1, 1, .ColumnCount - 1)
					
					.Cells(0, 0).Locked = True
					
					.Rows(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
					.Rows(1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
					.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
					.Cells(1, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
					
					.Cells(0, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
					.Cells(0, 1).BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(243, Byte))
					
					.Cells(1, 0).BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(243, Byte))
					.Cells(1, 0).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline)
					.Cells(0, 1).Font = New System.Drawing.Font(Spreadsheet(WhichROC).Font, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline)
					
					Spreadsheet(WhichROC).ResumeLayout()
			End Select
		End With
		
	End Sub
	
	''' <summary>
	''' Clears the sheet at WhichROC and rebuilds it from scratch: column widths, a skin copied from
	''' the active document's grid, the per-ProcIdNum layout, then the focus renderer.
	''' </summary>
	Friend Sub ResetSheet(ByVal WhichROC As Integer)
		'  ************************************************************************************************
		'  Set up the spreadsheet
		'  ************************************************************************************************
		
		Dim Holder As Boolean
		
		' Restoring the saved value instead of writing False keeps the flag True for a caller that
		' is already running, such as LoadSheetData calling in here.
		Holder = _isRunning
		_isRunning = True
		
		' Reset runs first because it discards earlier formatting. ConfigureSheet then applies the
		' full layout to the emptied sheet.
		Spreadsheet(WhichROC).Sheets(0).Reset()
		
		Call ColumnWidthCalculator.ColumnsSCHW(Spreadsheet(WhichROC))
		
		Spreadsheet(WhichROC).Skin = AppContext.ActiveDocument.GetGridForm().GetSpread().Skin
		
		Call ConfigureSheet(WhichROC, Spreadsheet(WhichROC).Sheets(0))
		
		Spreadsheet(WhichROC).FocusRenderer = DataTypes.FocusRenderer
		
		_isRunning = Holder
		
	End Sub
	
	''' <summary>
	''' Serializes Layout as: row count, delimiter, column count, delimiter, the labels row by row,
	''' delimiter, the count of stored widths, delimiter, then index/width pairs. Using &lt;D&gt;
	''' and &lt;C&gt; for the two delimiters, a 1x2 grid "a","b" with column 3 at width 120 gives
	''' "1&lt;D&gt;2&lt;D&gt;a&lt;C&gt;b&lt;D&gt;1&lt;D&gt;3&lt;C&gt;120".
	''' </summary>
	Friend Function BuildClipboardText(ByVal WhichROC As Integer) As String
		'  ************************************************************************************************
		'  Returns the text of the load group panel
		'  ************************************************************************************************
		
		Dim Delim As String
		Dim CellDelim As String
		Dim Txt As String
		Dim Txt2 As String
		Dim J, J2 As Integer
		
		Delim = StringTable.GetString(339476)
		CellDelim = StringTable.GetString(339479)
		
		Txt = Layout.RowCount & Delim
		Txt = Txt & Layout.ColumnCount & Delim
		
		For J = 1 To Layout.RowCount
			For J2 = 1 To Layout.ColumnCount
				Txt2 = ""
				' Adds the cell delimiter after every label except the very last one (J = RowCount
				' and J2 = ColumnCount), so the label block has no trailing separator.
				If (J < Layout.RowCount) Or (J2 < Layout.ColumnCount) Then Txt2 = CellDelim
				Txt = Txt & Layout.Labels(J, J2) & Txt2
			Next J2
		Next J
		
		Txt = Txt & Delim
		
		' Indexes and Values are 1-based here, and element 0 is left unused. Weights must hold at
		' least ColumnCount + 1 elements.
		ReDim Layout.Indexes(Layout.ColumnCount)
		ReDim Layout.Values(Layout.ColumnCount)
		Layout.ValueCount = 0
		
		' Only widths that are nonzero and differ from the sheet's default column width are
		' stored. With a default of 75, weights 0, 75 and 120 in columns 1 to 3 store only the
		' pair (3, 120).
		For J = 1 To Layout.ColumnCount
			If (Layout.Weights(J) <> 0) And (Layout.Weights(J) <> Spreadsheet(WhichROC).Sheets(0).Columns.Default.Width) Then
				Layout.ValueCount = Layout.ValueCount + 1
				Layout.Indexes(Layout.ValueCount) = J
				Layout.Values(Layout.ValueCount) = Layout.Weights(J)
			End If
		Next J
		
		
		Txt = Txt & Layout.ValueCount & Delim
		
		' The pairs are joined by the cell delimiter with no trailing one. When ValueCount is 0,
		' the text ends right after "0" and the delimiter.
		For J = 1 To Layout.ValueCount
			Txt = Txt & Layout.Indexes(J) & CellDelim
			
			Txt = Txt & Layout.Values(J)
			If J < Layout.ValueCount Then Txt = Txt & CellDelim
		Next J
		
		BuildClipboardText = Txt

	End Function 'BuildClipboardText
	
	''' <summary>
	''' Parses Temp into Layout and copies its non-empty labels and stored column widths onto the
	''' sheet. When CreateNewPanel is True, the sheet is first reset and the column and row layouts
	''' are refreshed at the end.
	''' </summary>
	Friend Sub LoadSheetData(ByVal WhichROC As Integer, ByVal Temp As String, ByVal CreateNewPanel As Boolean)
		'  ************************************************************************************************
		'  Retrieves the load group panel
		'  ************************************************************************************************
		
		Dim Holder As Boolean
		
		Holder = _isRunning
		_isRunning = True
		
		' Any exception is swallowed, which can leave the sheet partly filled, but the flag below
		' is still restored.
		Try
			' The reset must come before parsing, because ConfigureSheet re-dimensions
			' Layout.Weights and sets Layout limits. Running it afterwards would clear weights
			' that were just parsed.
			If CreateNewPanel Then
				Call ResetSheet(WhichROC)
			End If
			
			Call ButtonMetrics.LoadGridFromString(Temp, Layout, False)
			
			Dim LastCol As Integer
			' Clamps the copy to the smaller of Layout and the sheet. For example, 120 saved
			' columns on a 101-column sheet copies only columns 1 to 101.
			LastCol = MathHelper.Min(Layout.ColumnCount, Spreadsheet(WhichROC).Sheets(0).ColumnCount)
			
			Dim LastRow As Integer
			LastRow = MathHelper.Min(Layout.RowCount, Spreadsheet(WhichROC).Sheets(0).RowCount)
			
			Dim I, J As Integer
			
			For I = 1 To LastCol
				For J = 1 To LastRow
					If Layout.Labels(J, I) <> "" Then _
					   Call CellWriter.LoadPanelSave(Spreadsheet(WhichROC).Sheets(0), J, I, Layout.Labels(J, I))
				Next J
			Next I
			
			Dim J2 As Integer
			For J2 = 1 To Layout.ValueCount
				' Indexes are 1-based column numbers, so index N sets sheet column N - 1. The
				' bound check skips indexes beyond the sheet's last column.
				If Layout.Indexes(J2) <= Spreadsheet(WhichROC).Sheets(0).ColumnCount Then _
				   Spreadsheet(WhichROC).Sheets(0).Columns(Layout.Indexes(J2) - 1).Width = Layout.Values(J2)
			Next J2
			
			' These run only for a freshly reset panel, since RebuildSheet reloads data into an
			' existing sheet with CreateNewPanel False.
			If CreateNewPanel Then
				Call UpdateColumnLayout(False)
				
				Call UpdateRowLayout(False)
			End If
		Catch
		End Try
		
		_isRunning = Holder
		
	End Sub
	
	''' <summary>
	''' Resizes the active sheet to NumRows rows and can reload its saved data without resetting
	''' formatting. It then relabels the rows and fills empty cells for the three known ProcIdNum
	''' values.
	''' </summary>
	Private Sub RebuildSheet(ByVal NumRows As Integer, ByVal CreateNewPanel As Boolean)
		'  ************************************************************************************************
		'  Resets the load group panel
		'  ************************************************************************************************
		
		Dim Holder As Boolean
		
		Holder = _isRunning
		_isRunning = True
		
		With Spreadsheet(_activeIndex)
			.SuspendLayout()
			
			' The row count is set before reloading so that LoadSheetData clamps the copied labels
			' to NumRows rows.
			.Sheets(0).RowCount = NumRows
			
			If CreateNewPanel Then
				' False keeps the current formatting. The saved text comes from the first value of
				' the active control definition.
				Call LoadSheetData(_activeIndex, CStr(ControlDefs(_activeIndex).Values(0)), False)
			End If
			
			Select Case ProcIdNum
				
				Case 164
					Dim I As Integer
					
					' The label offsets match ConfigureSheet, so added rows continue the
					' numbering. For example, NumRows 5 labels rows 2, 3 and 4 as "1", "2" and
					' "3". Other ProcIdNum values get no labels and no filling.
					For I = 3 To NumRows
						.Sheets(0).SetRowLabel(I - 1, 0, CStr(I - 2))
					Next I
					Call FillEmptyCells(.Sheets(0))
					
				Case 166
					Dim J As Integer
					
					For J = 2 To NumRows
						.Sheets(0).SetRowLabel(J - 1, 0, CStr(J - 1))
					Next J
					Call FillEmptyCells(.Sheets(0))
					
				Case 401
					Dim K As Integer
					
					For K = 3 To NumRows
						.Sheets(0).SetRowLabel(K - 1, 0, CStr(K - 2))
					Next K
					Call FillEmptyCells(.Sheets(0))
					
			End Select
			
			.ResumeLayout()
		End With
		
		_isRunning = Holder
		
	End Sub

End Class
End Namespace
