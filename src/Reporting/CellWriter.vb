Imports FarPoint.Win.Spread

Namespace Reporting
''' <summary>
''' Reads and writes the active document's data sheet, one column a variable and one row a case,
''' and its variable sheet, one column a variable and one row a property (the row is the value of
''' ImportModels.ChartColumnCodes). Rows and columns are 1-based here; -1.7E+308 is a missing
''' number, and a missing number is an empty cell on the sheet.
''' </summary>
Partial Module CellWriter

    Friend Const MissingValue As Double = -1.7E+308

    Private ReadOnly Property DataSheet As SheetView
        Get
            Return AppContext.ActiveDocument.Grid.DataSheet
        End Get
    End Property

    Private ReadOnly Property VariableSheet As SheetView
        Get
            Return AppContext.ActiveDocument.Grid.VariableSheet
        End Get
    End Property

    Private Function IsBlank(ByVal value As Object) As Boolean
        Return value Is Nothing OrElse IsDBNull(value) OrElse (TypeOf value Is String AndAlso Trim(CStr(value)) = "")
    End Function

    '---------------------------------------------------------------- cells of any sheet

    Function GetCell(ByVal sheet As SheetView, ByVal row As Integer, ByVal column As Integer) As Object
        If row < 1 OrElse column < 1 Then Return Nothing
        Return sheet.GetValue(row - 1, column - 1)
    End Function

    Function GetCellValue(ByVal sheet As SheetView, ByVal row As Integer, ByVal column As Integer) As Object
        Return GetCell(sheet, row, column)
    End Function

    Function CellContents(ByVal sheet As SheetView, ByVal row As Integer, ByVal column As Integer) As Object
        Return GetCell(sheet, row, column)
    End Function

    ''' <summary>
    ''' Writes a value to the data sheet, growing the sheet to hold it. Text is read as if typed,
    ''' so numeric text becomes a number; Nothing, "" and the missing number empty the cell.
    ''' </summary>
    Private Sub PutCell(ByVal value As Object, ByVal row As Integer, ByVal column As Integer)
        If row < 1 OrElse column < 1 Then Exit Sub
        Dim sheet As SheetView = DataSheet
        If row > sheet.RowCount Then sheet.RowCount = row
        If column > sheet.ColumnCount Then sheet.ColumnCount = column
        If IsBlank(value) OrElse (IsNumeric(value) AndAlso Not TypeOf value Is String AndAlso CDbl(value) = MissingValue) Then
            sheet.SetValue(row - 1, column - 1, Nothing)
        ElseIf TypeOf value Is String Then
            sheet.SetText(row - 1, column - 1, CStr(value))
        Else
            sheet.SetValue(row - 1, column - 1, value)
        End If
    End Sub

    '---------------------------------------------------------------- counts

    ''' <summary>The number of case rows: one past the last row of the data sheet that holds a value.</summary>
    Function GetCount() As Integer
        Return DataSheet.NonEmptyRowCount
    End Function

    ''' <summary>The last row, up to rowLimit, that holds a value in column varNo of the data sheet.</summary>
    Function CountObservations(ByVal varNo As Integer, ByVal rowLimit As Integer) As Integer
        Return CountObservations(DataSheet, varNo, rowLimit)
    End Function

    ''' <summary>The last row that holds a value in the given column of a sheet.</summary>
    Function CountObservations(ByVal sheet As SheetView, ByVal column As Integer) As Integer
        Return CountObservations(sheet, column, sheet.NonEmptyRowCount)
    End Function

    Private Function CountObservations(ByVal sheet As SheetView, ByVal column As Integer, ByVal rowLimit As Integer) As Integer
        If column < 1 Then Return 0
        For row As Integer = Math.Min(rowLimit, sheet.NonEmptyRowCount) To 1 Step -1
            If Not IsBlank(sheet.GetValue(row - 1, column - 1)) Then Return row
        Next
        Return 0
    End Function

    '---------------------------------------------------------------- variable names and properties

    ''' <summary>
    ''' Reads the variable names from the variable sheet into ReportSettings: SheetColumnCount is the
    ''' number of data sheet columns, Columns the names (C and the number where none is typed),
    ''' LevelNames the names upper-cased, and SortOrder the variables longest name first.
    ''' </summary>
    Sub RefreshNames()
        Dim count As Integer = DataSheet.ColumnCount
        ReportSettings.SheetColumnCount = count
        ReDim ReportSettings.Columns(count)
        ReDim ReportSettings.LevelNames(count)
        ReDim ReportSettings.SortOrder(count)
        For varNo As Integer = 1 To count
            Dim name As String = Trim(CStr(If(GetCell(VariableSheet, 1, varNo), "")))
            If name = "" Then name = "C" & varNo
            ReportSettings.Columns(varNo) = name
            ReportSettings.LevelNames(varNo) = UCase(name)
            ReportSettings.SortOrder(varNo) = varNo
        Next
        Array.Sort(ReportSettings.SortOrder, 1, count, Comparer(Of Integer).Create(
            Function(a, b) If(Len(ReportSettings.Columns(b)) <> Len(ReportSettings.Columns(a)), Len(ReportSettings.Columns(b)).CompareTo(Len(ReportSettings.Columns(a))), a.CompareTo(b))))
    End Sub

    Private Function ReadProperty(ByVal code As ImportModels.ChartColumnCodes, ByVal varNo As Integer) As String
        Return Trim(CStr(If(GetCell(VariableSheet, code + 1, varNo), "")))
    End Function

    ''' <summary>Writes one property of a variable; a new name also heads its data sheet column.</summary>
    Sub WriteVarInfo(ByVal value As Object, ByVal code As ImportModels.ChartColumnCodes, ByVal varNo As Integer)
        If varNo < 1 Then Exit Sub
        Dim sheet As SheetView = VariableSheet
        If varNo > sheet.ColumnCount Then sheet.ColumnCount = varNo
        If code >= sheet.RowCount Then sheet.RowCount = code + 1
        If TypeOf value Is [Enum] Then value = CInt(value)
        sheet.SetValue(code, varNo - 1, If(IsBlank(value), Nothing, CStr(value)))
        If code = ImportModels.ChartColumnCodes.Name Then
            If varNo > DataSheet.ColumnCount Then DataSheet.ColumnCount = varNo
            DataSheet.SetColumnLabel(0, varNo - 1, CStr(If(value, "")))
            RefreshNames()
        End If
    End Sub

    Sub SetColumnProperty(ByVal value As Object, ByVal code As ImportModels.ChartColumnCodes, ByVal varNo As Integer)
        WriteVarInfo(value, code, varNo)
    End Sub

    ''' <summary>
    ''' Fills info with the properties of variable varNo. SaveTempFilter reads the filter saved
    ''' aside in place of the current one.
    ''' </summary>
    Sub GetVarInfo(ByVal code As ImportModels.ChartColumnCodes, ByVal varNo As Integer, ByRef info As ImportModels.VarInfoType)
        info.Name = ReadProperty(ImportModels.ChartColumnCodes.Name, varNo)
        info.Transform = ReadProperty(ImportModels.ChartColumnCodes.Type2, varNo)
        info.Format = ReadProperty(ImportModels.ChartColumnCodes.FormatDefinition, varNo)
        info.ValueLabel = ReadProperty(ImportModels.ChartColumnCodes.Labels, varNo)
        info.Note = ReadProperty(ImportModels.ChartColumnCodes.Notes, varNo)
        info.AdvancedFilter = ReadProperty(ImportModels.ChartColumnCodes.AdvancedFilter, varNo)
        info.Filter = ReadProperty(If(code = ImportModels.ChartColumnCodes.SaveTempFilter, code, ImportModels.ChartColumnCodes.Filter), varNo)
    End Sub

    Sub GetVariableInfo(ByVal code As ImportModels.ChartColumnCodes, ByVal varNo As Integer, ByRef info As ImportModels.VarInfoType)
        GetVarInfo(code, varNo, info)
    End Sub

    Sub ReadVarInfo(ByVal code As ImportModels.ChartColumnCodes, ByVal varNo As Integer, ByRef info As ImportModels.VarInfoType)
        GetVarInfo(code, varNo, info)
    End Sub

    Sub LookupVariable(ByVal code As ImportModels.ChartColumnCodes, ByVal varNo As Integer, ByRef info As ImportModels.VarInfoType)
        GetVarInfo(code, varNo, info)
    End Sub

    ''' <summary>Writes the field of info that code names.</summary>
    Sub PutVarInfo(ByVal code As ImportModels.ChartColumnCodes, ByVal varNo As Integer, ByRef info As ImportModels.VarInfoType)
        Select Case code
            Case ImportModels.ChartColumnCodes.Name : WriteVarInfo(info.Name, code, varNo)
            Case ImportModels.ChartColumnCodes.Type2 : WriteVarInfo(info.Transform, code, varNo)
            Case ImportModels.ChartColumnCodes.FormatDefinition : WriteVarInfo(info.Format, code, varNo)
            Case ImportModels.ChartColumnCodes.Labels : WriteVarInfo(info.ValueLabel, code, varNo)
            Case ImportModels.ChartColumnCodes.Notes : WriteVarInfo(info.Note, code, varNo)
            Case ImportModels.ChartColumnCodes.AdvancedFilter : WriteVarInfo(info.AdvancedFilter, code, varNo)
            Case ImportModels.ChartColumnCodes.Filter, ImportModels.ChartColumnCodes.SaveTempFilter : WriteVarInfo(info.Filter, code, varNo)
        End Select
    End Sub

    Sub SetColumnInfo(ByVal code As ImportModels.ChartColumnCodes, ByVal varNo As Integer, ByRef info As ImportModels.VarInfoType)
        PutVarInfo(code, varNo, info)
    End Sub

    Sub WriteVariableInfo(ByVal code As ImportModels.ChartColumnCodes, ByVal varNo As Integer, ByRef info As ImportModels.VarInfoType)
        PutVarInfo(code, varNo, info)
    End Sub

    Sub SetVariableInfo(ByVal code As ImportModels.ChartColumnCodes, ByVal varNo As Integer, ByRef info As ImportModels.VarInfoType)
        PutVarInfo(code, varNo, info)
    End Sub

    ''' <summary>Names column varNo on the variable sheet and heads it on the data sheet.</summary>
    Sub SetColumnName(ByVal varNo As Integer, ByVal updateSheet As Boolean, ByVal isLabel As Boolean, ByVal name As String, ByVal refresh As Boolean)
        WriteVarInfo(name, If(isLabel, ImportModels.ChartColumnCodes.Label3, ImportModels.ChartColumnCodes.Name), varNo)
    End Sub

    Sub SetColumnHeader(ByVal varNo As Integer, ByVal updateSheet As Boolean, ByVal isLabel As Boolean, ByVal name As String, ByVal refresh As Boolean)
        SetColumnName(varNo, updateSheet, isLabel, name, refresh)
    End Sub

    ''' <summary>The variable number of a name (any case), 0 when no variable has it.</summary>
    Function GetVariableNumber(ByVal name As String) As Integer
        RefreshNames()
        Return Math.Max(0, Array.IndexOf(ReportSettings.LevelNames, UCase(Trim(name)), 1))
    End Function

    ''' <summary>
    ''' The name of variable varNo as nameOption asks: 1 its label (the name where it has none),
    ''' 2 the name with the label in brackets, any other value the name. With nameOption -1 it is
    ''' the power transformation (power, addConstant) written around x.
    ''' </summary>
    Function GetVariableName(ByVal nameOption As Integer, ByVal addConstant As Double, ByVal power As Integer, ByVal varNo As Integer) As String
        If nameOption = -1 Then Return TransformLabel(power, addConstant, "x")
        If varNo < 1 Then Return ""
        If ReportSettings.Columns Is Nothing OrElse varNo > UBound(ReportSettings.Columns) Then RefreshNames()
        If varNo > UBound(ReportSettings.Columns) Then Return ""
        Dim name As String = ReportSettings.Columns(varNo)
        Dim label As String = GetVarLabel(varNo)
        Select Case nameOption
            Case 1 : Return If(label <> "", label, name)
            Case 2 : Return If(label <> "", name & StringTable.GetString(49370) & label & StringTable.GetString(36888), name)
            Case Else : Return name
        End Select
    End Function

    Function GetVarLabel(ByVal varNo As Integer) As String
        If varNo < 1 Then Return ""
        Return ReadProperty(ImportModels.ChartColumnCodes.Label3, varNo)
    End Function

    Function LabelFromVarNo(ByVal varNo As Integer) As String
        Return GetVarLabel(varNo)
    End Function

    Function VariableLabel(ByVal varNo As Integer) As String
        Return GetVarLabel(varNo)
    End Function

    Function GetLabel(ByVal varNo As Integer) As String
        Return GetVarLabel(varNo)
    End Function

    ''' <summary>The display format typed for variable varNo ("" for none).</summary>
    Function GetVfmt(ByVal varNo As Integer) As String
        If varNo < 1 Then Return ""
        Return ReadProperty(ImportModels.ChartColumnCodes.FormatDefinition, varNo)
    End Function

    Function GetFormat(ByVal varNo As Integer) As String
        Return GetVfmt(varNo)
    End Function

    ''' <summary>
    ''' The kind of data in column varNo: the kind stored on the variable sheet, else Number when
    ''' every filled cell is numeric and Text otherwise.
    ''' </summary>
    Function GetDataType(ByVal varNo As Integer) As DataTypes.DataKind
        If varNo < 1 Then Return DataTypes.DataKind.Number
        Dim stored As String = ReadProperty(ImportModels.ChartColumnCodes.ConfigKey, varNo)
        If IsNumeric(stored) Then Return CType(CInt(stored), DataTypes.DataKind)
        For row As Integer = 1 To CountObservations(varNo, GetCount())
            Dim value As Object = GetCell(DataSheet, row, varNo)
            If Not IsBlank(value) AndAlso Not IsNumeric(value) Then Return DataTypes.DataKind.Text
        Next
        Return DataTypes.DataKind.Number
    End Function

    Function GetDataKind(ByVal varNo As Integer) As DataTypes.DataKind
        Return GetDataType(varNo)
    End Function

    Function GetVariableDataType(ByVal varNo As Integer) As DataTypes.DataKind
        Return GetDataType(varNo)
    End Function

    Function VariableDataType(ByVal varNo As Integer) As DataTypes.DataKind
        Return GetDataType(varNo)
    End Function

    Function V_Type_Val(ByVal varNo As Integer) As DataTypes.DataKind
        Return GetDataType(varNo)
    End Function

    Function FindDataType(ByVal varNo As Integer) As DataTypes.DataKind
        Return GetDataType(varNo)
    End Function

    Function GetVarDataType(ByVal varNo As Integer) As DataTypes.DataKind
        Return GetDataType(varNo)
    End Function

    Function GetVariableType(ByVal varNo As Integer) As DataTypes.DataKind
        Return GetDataType(varNo)
    End Function

End Module
End Namespace
