Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Namespace Reporting
Partial Module CellWriter

    '---------------------------------------------------------------- case counts

    Function GetRowCount() As Integer
        Return GetCount()
    End Function

    Function CountRows() As Integer
        Return GetCount()
    End Function

    Function GetRowNum() As Integer
        Return GetCount()
    End Function

    Function GetRecordCount() As Integer
        Return GetCount()
    End Function

    ''' <summary>
    ''' Asks, under title, whether to go on when variable varNo has no values in rows 1 to
    ''' rowLimit, and returns the answer (No is 7); Yes when the variable has values or none is
    ''' chosen.
    ''' </summary>
    Function CheckVariable(ByVal varNo As Integer, ByVal rowLimit As Integer, ByVal title As String) As Integer
        If varNo < 1 OrElse CountObservations(varNo, rowLimit) > 0 Then Return MsgBoxResult.Yes
        Return MsgBox(GetVariableName(0, 0, 0, varNo), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, title)
    End Function

    ''' <summary>The names of the variables indices(1 To count) as nameOption asks, in a list.</summary>
    Function BuildVariableList(ByVal count As Integer, ByRef indices() As Integer, ByVal nameOption As Integer, ByVal addConstant As Integer, ByVal power As Integer) As String
        Dim names As New List(Of String)
        For i As Integer = 1 To Math.Min(count, UBound(indices))
            names.Add(GetVariableName(nameOption, addConstant, power, indices(i)))
        Next
        Return String.Join(", ", names)
    End Function

    ''' <summary>The visible case rows out of all case rows, as the status bar shows them.</summary>
    Function GetRowSummary() As String
        Dim total As Integer = GetCount()
        Dim shown As Integer = 0
        For row As Integer = 0 To total - 1
            If DataSheet.Rows(row).Visible Then shown += 1
        Next
        Return shown & StringTable.GetString(325985) & total
    End Function

    '---------------------------------------------------------------- writing cases

    ''' <summary>Writes a result to the data sheet at row and column (1-based); -1.7E+308 empties the cell.</summary>
    Sub WriteNumber(ByVal value As Double, ByVal row As Integer, ByVal column As Integer)
        PutCell(value, row, column)
    End Sub

    Sub SetValue(ByVal value As Object, ByVal row As Integer, ByVal column As Integer)
        PutCell(value, row, column)
    End Sub

    Sub AddText(ByVal text As String, ByVal row As Integer, ByVal column As Integer)
        PutCell(text, row, column)
    End Sub

    Sub SetCell(ByVal text As String, ByVal row As Integer, ByVal column As Integer)
        PutCell(text, row, column)
    End Sub

    Sub WriteCell(ByVal text As String, ByVal row As Integer, ByVal column As Integer)
        PutCell(text, row, column)
    End Sub

    Sub WriteText(ByVal text As String, ByVal row As Integer, ByVal column As Integer)
        PutCell(text, row, column)
    End Sub

    Sub AddString(ByVal text As String, ByVal row As Integer, ByVal column As Integer)
        PutCell(text, row, column)
    End Sub

    Sub WriteCategory(ByVal value As Object, ByVal row As Integer, ByVal column As Integer)
        PutCell(value, row, column)
    End Sub

    Sub WriteLabel(ByVal value As Object, ByVal row As Integer, ByVal column As Integer)
        PutCell(value, row, column)
    End Sub

    Sub AddCode(ByVal value As Object, ByVal row As Integer, ByVal column As Integer)
        PutCell(value, row, column)
    End Sub

    '---------------------------------------------------------------- storage columns

    ''' <summary>
    ''' Reads the storage columns typed for result item (a variable list) into counts(item) and
    ''' columns(item, 1 To counts(item)), widening columns when the list is longer.
    ''' </summary>
    Sub ParseColumnList(ByVal item As Integer, ByVal spec As String, ByRef counts() As Integer, ByRef columns(,) As Integer)
        Dim found As Integer = 0
        Dim numbers() As Integer = Nothing
        RefreshNames()
        SpecParser.ParseIndexList(0, spec, ReportSettings.SheetColumnCount, found, numbers, False, "")
        counts(item) = found
        If found > UBound(columns, 2) Then ReDim Preserve columns(UBound(columns, 1), found)
        For j As Integer = 1 To found
            columns(item, j) = numbers(j)
        Next
    End Sub

    Sub ParseIndexList(ByVal item As Integer, ByVal spec As String, ByRef counts() As Integer, ByRef columns(,) As Integer)
        ParseColumnList(item, spec, counts, columns)
    End Sub

    Sub ReadColumnRange(ByVal item As Integer, ByVal spec As String, ByRef counts() As Integer, ByRef columns(,) As Integer)
        ParseColumnList(item, spec, counts, columns)
    End Sub

    ''' <summary>Writes value at row in the index-th storage column of result item, when one is set.</summary>
    Sub WriteStorageValue(ByVal value As Double, ByVal item As Integer, ByVal index As Integer, ByVal row As Integer, ByRef counts() As Integer, ByRef columns(,) As Integer)
        If item > UBound(counts) OrElse index > counts(item) OrElse index > UBound(columns, 2) Then Exit Sub
        If columns(item, index) > 0 Then PutCell(value, row, columns(item, index))
    End Sub

    '---------------------------------------------------------------- whole columns

    ''' <summary>The column that keeps a copy of a column: the first one after every filled column.</summary>
    Function GetSaveCol(ByVal column As Integer) As Integer
        Return Math.Max(DataSheet.NonEmptyColumnCount, VariableSheet.NonEmptyColumnCount) + 1
    End Function

    ''' <summary>Copies the cases and the name of column source to column target.</summary>
    Sub CopyCol(ByVal source As Integer, ByVal target As Integer)
        Dim rows As Integer = CountObservations(DataSheet, source)
        For row As Integer = 1 To Math.Max(rows, CountObservations(DataSheet, target))
            PutCell(If(row <= rows, GetCell(DataSheet, row, source), Nothing), row, target)
        Next
        WriteVarInfo(GetCell(VariableSheet, 1, source), ImportModels.ChartColumnCodes.Name, target)
    End Sub

    ''' <summary>Lets a number column's cells take typed numbers as numbers (no cell type of their own).</summary>
    Sub ResetColumnFormat(ByVal varNo As Integer)
        If varNo < 1 Then Exit Sub
        If varNo > DataSheet.ColumnCount Then DataSheet.ColumnCount = varNo
        DataSheet.Columns(varNo - 1).CellType = Nothing
    End Sub

    '---------------------------------------------------------------- saving cells to a file and the clipboard

    ''' <summary>Writes a value as two lines: its VarType code, then its text.</summary>
    Sub WriteObject(ByVal file As ReportModel.FileListReader, ByVal value As Object)
        file.Write(CInt(VarType(value)))
        If TypeOf value Is Date Then value = CDate(value).ToOADate()
        file.Write(value)
    End Sub

    ''' <summary>Reads a value written by WriteObject into the cell at row and column (1-based) of sheet.</summary>
    Sub ReadCellValue(ByVal file As ReportModel.FileListReader, ByVal row As Integer, ByVal column As Integer, ByVal sheet As SheetView)
        Dim kind As VariantType = CType(file.ReadInteger(), VariantType)
        Dim text As String = file.ReadString()
        Dim value As Object
        Dim invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Select Case kind
            Case VariantType.Empty, VariantType.Null, VariantType.Object : value = Nothing
            Case VariantType.String, VariantType.Char : value = text
            Case VariantType.Boolean : value = Boolean.Parse(text)
            Case VariantType.Date : value = Date.FromOADate(Double.Parse(text, invariant))
            Case VariantType.Integer, VariantType.Short, VariantType.Long, VariantType.Byte : value = Long.Parse(text, invariant)
            Case Else : value = Double.Parse(text, invariant)
        End Select
        sheet.SetValue(row - 1, column - 1, value)
    End Sub

    ''' <summary>Puts a block of a sheet on the clipboard as tab-separated lines.</summary>
    Sub CopyRangeToClipboard(ByVal sheet As SheetView, ByVal range As CellRange)
        Dim lines As New List(Of String)
        For row As Integer = range.Row To range.Row + range.RowCount - 1
            Dim texts As New List(Of String)
            For column As Integer = range.Column To range.Column + range.ColumnCount - 1
                texts.Add(sheet.GetText(row, column))
            Next
            lines.Add(String.Join(vbTab, texts))
        Next
        If lines.Count > 0 Then Clipboard.SetText(String.Join(vbCrLf, lines))
    End Sub

    ''' <summary>Widens range to take in the whole of every spanned cell it starts.</summary>
    Sub ExpandToMergedCells(ByVal sheet As SheetView, ByRef range As CellRange)
        Dim lastColumn As Integer = range.Column + range.ColumnCount - 1
        For row As Integer = range.Row To range.Row + range.RowCount - 1
            For column As Integer = range.Column To range.Column + range.ColumnCount - 1
                lastColumn = Math.Max(lastColumn, column + sheet.Cells(row, column).ColumnSpan - 1)
            Next
        Next
        range = New CellRange(range.Row, range.Column, range.RowCount, lastColumn - range.Column + 1)
    End Sub

    '---------------------------------------------------------------- the sheets' windows

    ''' <summary>Shows text in the status bar of the data window, and lets it paint when refresh is set.</summary>
    Sub ShowStatus(ByVal text As String, ByVal isError As Boolean, ByVal refresh As Boolean)
        AppContext.ActiveDocument.GridWindow.SetStatusPanel(0, text)
        If refresh Then Application.DoEvents()
    End Sub

    Sub GlobalStatus(ByVal text As String, ByVal isError As Boolean, ByVal refresh As Boolean)
        ShowStatus(text, isError, refresh)
    End Sub

    Sub ShowProgress(ByVal text As String, ByVal isError As Boolean, ByVal refresh As Boolean)
        ShowStatus(text, isError, refresh)
    End Sub

    Sub WriteStatus(ByVal text As String, ByVal isError As Boolean, ByVal refresh As Boolean)
        ShowStatus(text, isError, refresh)
    End Sub

    Sub ShowMessage(ByVal text As String, ByVal isError As Boolean, ByVal refresh As Boolean)
        ShowStatus(text, isError, refresh)
    End Sub

    ''' <summary>Holds the data grid's layout while it is filled (True) and lets it lay out again (False).</summary>
    Sub SpreadLock(ByVal locked As Boolean)
        If locked Then
            AppContext.ActiveDocument.GridWindow.SpreadControl.SuspendLayout()
        Else
            AppContext.ActiveDocument.GridWindow.SpreadControl.ResumeLayout()
        End If
    End Sub

    Sub SetDatasheetVisible(ByVal shown As Boolean)
        AppContext.ActiveDocument.GridWindow.SpreadControl.Visible = shown
    End Sub

    ''' <summary>The width in pixels that shows every filled cell of column (1-based) and, with header set, its label.</summary>
    Function ColSize(ByVal sheet As SheetView, ByVal column As Integer, ByVal header As Boolean, ByVal cells As Boolean, ByVal minimum As Integer) As Integer
        Dim width As Integer = minimum
        Using font As New Font(SystemFonts.DefaultFont.FontFamily, SystemFonts.DefaultFont.Size)
            If header Then width = Math.Max(width, TextRenderer.MeasureText(CStr(If(sheet.ColumnHeader.Cells(0, column - 1).Value, "")), font).Width)
            If cells Then
                For row As Integer = 0 To sheet.NonEmptyRowCount - 1
                    width = Math.Max(width, TextRenderer.MeasureText(sheet.GetText(row, column - 1), font).Width)
                Next
            End If
        End Using
        Return width
    End Function

    Function GetColPixels(ByVal sheet As SheetView, ByVal column As Integer, ByVal header As Boolean, ByVal cells As Boolean, ByVal minimum As Integer) As Integer
        Return ColSize(sheet, column, header, cells, minimum)
    End Function

    ''' <summary>Readies a panel's grid: clipboard keys on, no undo of its own unless allowUndo.</summary>
    Sub SetupGenericSpreadsheet(ByVal spread As FpSpread, ByVal allowUndo As Boolean)
        spread.AutoClipboard = True
        spread.AllowUndo = allowUndo
        spread.AllowUserZoom = False
    End Sub

    ''' <summary>Grows a panel sheet to the rows it holds.</summary>
    Sub SetMaxRows(ByVal sheet As SheetView)
        sheet.RowCount = Math.Max(sheet.RowCount, sheet.NonEmptyRowCount)
    End Sub

    ''' <summary>Puts back a saved panel cell at row and column (1-based) as if typed.</summary>
    Sub LoadPanelSave(ByVal sheet As SheetView, ByVal row As Integer, ByVal column As Integer, ByVal text As String)
        sheet.SetText(row - 1, column - 1, text)
    End Sub

    ''' <summary>
    ''' Lets the user pick a file of the given kind, starting from fileName; fileName takes the
    ''' choice when the answer is OK, and clean is set to 1 then.
    ''' </summary>
    Function FileListSelect(ByRef fileName As String, ByRef clean As Integer, ByVal kind As DataTypes._FileList) As DialogResult
        Using dialog As New OpenFileDialog With {.FileName = fileName, .CheckFileExists = False}
            Dim answer As DialogResult = dialog.ShowDialog()
            If answer = DialogResult.OK Then fileName = dialog.FileName : clean = 1
            Return answer
        End Using
    End Function

    '---------------------------------------------------------------- the import preview's column tags

    ''' <summary>Splits a preview column's tag, "import flag, separator, data kind code".</summary>
    Private Function TagPart(ByVal tag As String, ByVal index As Integer) As String
        Dim parts() As String = Strings.Split(If(tag, ""), StringTable.GetString(233995))
        Return If(index < parts.Length, Trim(parts(index)), "")
    End Function

    ''' <summary>True unless the tag marks its column as not imported.</summary>
    Function IsIncluded(ByVal tag As String) As Boolean
        Dim flag As String = TagPart(tag, 0)
        Dim included As Boolean
        Return Not Boolean.TryParse(flag, included) OrElse included
    End Function

    Function IsImportColumn(ByVal tag As String) As Boolean
        Return IsIncluded(tag)
    End Function

    ''' <summary>The data kind code in a preview column's tag (0, a number, when it has none).</summary>
    Function GetDataTypeCode(ByVal tag As String) As FENBEFEN.Enums._DataType
        Dim code As String = TagPart(tag, 1)
        Return CType(If(IsNumeric(code), CInt(code), 0), FENBEFEN.Enums._DataType)
    End Function

    Function GetDataKind(ByVal tag As String) As DataTypes.DataKind
        Return CType(GetDataTypeCode(tag), DataTypes.DataKind)
    End Function

    Function GetColumnKind(ByVal tag As String) As DataTypes.DataKind
        Return GetDataKind(tag)
    End Function

    '---------------------------------------------------------------- text tests

    Function IsDateValue(ByVal value As Object) As Boolean
        Return TypeOf value Is Date OrElse (TypeOf value Is String AndAlso IsDate(value))
    End Function

    Function IsDateTime(ByVal value As Object) As Boolean
        Return IsDateValue(value)
    End Function

    Function IsValidDate(ByVal text As String) As Boolean
        Return IsDate(text)
    End Function

    ''' <summary>True for text a list condition takes as one value: a number, or text in quotes.</summary>
    Function IsListValue(ByVal text As String) As Boolean
        Dim t As String = Trim(text)
        Return IsNumeric(t) OrElse (Len(t) >= 2 AndAlso t.StartsWith("""") AndAlso t.EndsWith(""""))
    End Function

    ''' <summary>Text with every blank (spaces and tabs) replaced by replacement.</summary>
    Function RemoveBlanks(ByVal text As String, ByVal replacement As String) As String
        Return Replace(Replace(text, " ", replacement), vbTab, replacement)
    End Function

    Function CleanText(ByVal text As String, ByVal replacement As String) As String
        Return RemoveBlanks(text, replacement)
    End Function

    ''' <summary>
    ''' Makes text fit one line of a filter file (toFile) or takes it back: line breaks travel as
    ''' the escape \n and a backslash as \\. List values are trimmed of blanks around each line.
    ''' </summary>
    Function ListArray(ByVal text As String, ByVal toFile As Boolean, ByVal isList As Boolean) As String
        If text Is Nothing Then Return ""
        If toFile Then
            If isList Then text = String.Join(vbLf, text.Replace(vbCrLf, vbLf).Split(ChrW(10)).Select(Function(s) Trim(s)))
            Return text.Replace("\", "\\").Replace(vbCrLf, "\n").Replace(vbLf, "\n")
        End If
        Dim result As New Text.StringBuilder
        Dim i As Integer = 0
        While i < text.Length
            If text(i) = "\"c AndAlso i + 1 < text.Length Then
                result.Append(If(text(i + 1) = "n"c, vbCrLf, text(i + 1).ToString()))
                i += 2
            Else
                result.Append(text(i))
                i += 1
            End If
        End While
        Return result.ToString()
    End Function

End Module
End Namespace
