Imports FENBEFEN.Enums

Namespace Reporting
Partial Module CellWriter

    '---------------------------------------------------------------- reading one value

    ''' <summary>
    ''' Reads the cell of variable v at row v.Row. It is missing when it is empty, matches one of
    ''' v's missing codes, is text where v is numeric, or lies outside v's power transformation;
    ''' IsMissing tells, and a missing number reads as -1.7E+308, missing text as "". Numeric
    ''' variables give Double after the transformation, Text gives text (numbers in v's format
    ''' when formatflag is set), TextOrNumeric keeps each cell's kind, and Date gives the OLE day
    ''' number. The result is kept in v.Value too.
    ''' </summary>
    Function GetValue(ByRef v As DataTypes.ValueType) As Object
        Dim raw As Object = Nothing
        If v.VarNo > 0 AndAlso v.Row > 0 Then raw = DataSheet.GetValue(v.Row - 1, v.VarNo - 1)
        v.IsMissing = IsBlank(raw) OrElse IsMissingCode(v, raw)
        Select Case v.InternalType
            Case _InternalType.Text
                If v.IsMissing Then
                    v.Value = ""
                ElseIf v.formatflag <> 0 AndAlso v.Format <> "" AndAlso IsNumeric(raw) AndAlso Not TypeOf raw Is String Then
                    v.Value = Format(raw, v.Format)
                Else
                    v.Value = Trim(CStr(raw))
                End If
            Case _InternalType.TextOrNumeric
                If v.IsMissing Then
                    v.Value = ""
                ElseIf IsNumeric(raw) Then
                    v.Value = CDbl(raw)
                Else
                    v.Value = Trim(CStr(raw))
                End If
            Case _InternalType.Date
                If Not v.IsMissing AndAlso TypeOf raw Is String AndAlso IsDate(raw) Then
                    v.Value = CDate(raw).ToOADate()
                ElseIf Not v.IsMissing AndAlso IsNumeric(raw) Then
                    v.Value = CDbl(raw)
                Else
                    v.IsMissing = True
                    v.Value = MissingValue
                End If
            Case Else
                Dim x As Double = MissingValue
                If Not v.IsMissing AndAlso IsNumeric(raw) Then
                    x = Transform(v.powertrans, v.addconstant, CDbl(raw))
                End If
                v.IsMissing = (x = MissingValue)
                v.Value = x
        End Select
        Return v.Value
    End Function

    ''' <summary>Compares a cell with v's missing codes, as numbers when both are numbers, else as text.</summary>
    Private Function IsMissingCode(ByRef v As DataTypes.ValueType, ByVal raw As Object) As Boolean
        If v.NumMissing <= 0 OrElse v.Missing Is Nothing Then Return False
        For i As Integer = 1 To Math.Min(v.NumMissing, UBound(v.Missing))
            Dim code As Object = v.Missing(i)
            If IsBlank(code) Then Continue For
            If IsNumeric(code) AndAlso IsNumeric(raw) Then
                If CDbl(code) = CDbl(raw) Then Return True
            ElseIf String.Equals(Trim(CStr(code)), Trim(CStr(raw)), StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    Function ReadValue(ByRef v As DataTypes.ValueType) As Object
        Return GetValue(v)
    End Function

    Function GetCellValue(ByRef v As DataTypes.ValueType) As Object
        Return GetValue(v)
    End Function

    Function GetCell(ByRef v As DataTypes.ValueType) As Object
        Return GetValue(v)
    End Function

    Function RetrieveCell(ByRef v As DataTypes.ValueType) As Object
        Return GetValue(v)
    End Function

    Function DataArrayValue(ByRef v As DataTypes.ValueType) As Object
        Return GetValue(v)
    End Function

    Function GetObservation(ByRef v As DataTypes.ValueType) As Object
        Return GetValue(v)
    End Function

    Function DataRetrieve(ByRef v As DataTypes.ValueType) As Object
        Return GetValue(v)
    End Function

    Function VarValue(ByRef v As DataTypes.ValueType) As Object
        Return GetValue(v)
    End Function

    Function GetVariableValue(ByRef v As DataTypes.ValueType) As Object
        Return GetValue(v)
    End Function

    Function GetDataValue(ByRef v As DataTypes.ValueType) As Object
        Return GetValue(v)
    End Function

    Function GetVal(ByRef v As DataTypes.ValueType) As Object
        Return GetValue(v)
    End Function

    Function ReadString(ByRef v As DataTypes.ValueType) As String
        Return CStr(GetValue(v))
    End Function

    '---------------------------------------------------------------- reading a case

    ''' <summary>
    ''' Reads row of every variable vars(1 To count) into values, which is indexed by variable
    ''' number, and counts in missingCount the variables missing in that row.
    ''' </summary>
    Sub ReadRecord(ByVal row As Integer, ByVal count As Integer, ByRef vars() As DataTypes.ValueType, ByRef values() As Object, ByRef missingCount As Integer)
        missingCount = 0
        For i As Integer = 1 To count
            vars(i).Row = row
            ' Variable 0 is a model's intercept: its constant column reads 1.
            values(vars(i).VarNo) = If(vars(i).VarNo = 0, 1.0#, GetValue(vars(i)))
            If vars(i).VarNo <> 0 AndAlso vars(i).IsMissing Then missingCount += 1
        Next
    End Sub

    Sub ReadRowValues(ByVal row As Integer, ByVal count As Integer, ByRef vars() As DataTypes.ValueType, ByRef values() As Object, ByRef missingCount As Integer)
        ReadRecord(row, count, vars, values, missingCount)
    End Sub

    Sub ReadRow(ByVal row As Integer, ByVal count As Integer, ByRef vars() As DataTypes.ValueType, ByRef values() As Object, ByRef missingCount As Integer)
        ReadRecord(row, count, vars, values, missingCount)
    End Sub

    ''' <summary>ReadRecord over the variables of factors(1 To count).</summary>
    Sub ReadRow(ByVal row As Integer, ByVal count As Integer, ByRef factors() As Factors.FactorType, ByRef values() As Object, ByRef missingCount As Integer)
        missingCount = 0
        For i As Integer = 1 To count
            factors(i).Var.Row = row
            values(factors(i).Var.VarNo) = GetValue(factors(i).Var)
            If factors(i).Var.IsMissing Then missingCount += 1
        Next
    End Sub

    ''' <summary>
    ''' Takes row of a subgroup table (one subgroup a row, read from the data beforehand): the
    ''' first size cells go to values, flags marks each missing one (empty or -1.7E+308), and
    ''' missingCount counts them.
    ''' </summary>
    Sub ReadSubgroup(ByVal row As Integer, ByVal size As Integer, ByRef table(,) As Object, ByRef flags() As Boolean, ByRef values() As Object, ByRef missingCount As Integer)
        missingCount = 0
        For j As Integer = 1 To Math.Min(size, UBound(table, 2))
            Dim value As Object = table(row, j)
            If j <= UBound(values) Then values(j) = value
            Dim missing As Boolean = IsBlank(value) OrElse (IsNumeric(value) AndAlso CDbl(value) = MissingValue)
            If j <= UBound(flags) Then flags(j) = missing
            If missing Then missingCount += 1
        Next
    End Sub

    Sub ReadSubgroupRow(ByVal row As Integer, ByVal size As Integer, ByRef table(,) As Object, ByRef flags() As Boolean, ByRef values() As Object, ByRef missingCount As Integer)
        ReadSubgroup(row, size, table, flags, values, missingCount)
    End Sub

    Sub ReadGridRecord(ByVal row As Integer, ByVal size As Integer, ByRef table(,) As Object, ByRef flags() As Boolean, ByRef values() As Object, ByRef missingCount As Integer)
        ReadSubgroup(row, size, table, flags, values, missingCount)
    End Sub

    Sub GetSubgroupData(ByVal row As Integer, ByVal size As Integer, ByRef table(,) As Object, ByRef flags() As Boolean, ByRef values() As Object, ByRef missingCount As Integer)
        ReadSubgroup(row, size, table, flags, values, missingCount)
    End Sub

    Sub ReadSubgroupRecord(ByVal row As Integer, ByVal size As Integer, ByRef table(,) As Object, ByRef flags() As Boolean, ByRef values() As Object, ByRef missingCount As Integer)
        ReadSubgroup(row, size, table, flags, values, missingCount)
    End Sub

    Sub PutRowInArray(ByVal row As Integer, ByVal size As Integer, ByRef table(,) As Object, ByRef flags() As Boolean, ByRef values() As Object, ByRef missingCount As Integer)
        ReadSubgroup(row, size, table, flags, values, missingCount)
    End Sub

    Sub ReadTableRow(ByVal row As Integer, ByVal size As Integer, ByRef table(,) As Object, ByRef flags() As Boolean, ByRef values() As Object, ByRef missingCount As Integer)
        ReadSubgroup(row, size, table, flags, values, missingCount)
    End Sub

    '---------------------------------------------------------------- missing codes and power transformations

    ''' <summary>Puts v's missing codes in order, numbers (as Double) before text.</summary>
    Sub SortMissing(ByRef v As DataTypes.ValueType)
        If v.NumMissing <= 1 OrElse v.Missing Is Nothing Then Exit Sub
        Dim codes As New List(Of Object)
        For i As Integer = 1 To Math.Min(v.NumMissing, UBound(v.Missing))
            codes.Add(If(IsNumeric(v.Missing(i)), CObj(CDbl(v.Missing(i))), v.Missing(i)))
        Next
        codes.Sort(Function(a, b) If(TypeOf a Is Double AndAlso TypeOf b Is Double, CDbl(a).CompareTo(CDbl(b)),
                                     If(TypeOf a Is Double, -1, If(TypeOf b Is Double, 1, String.Compare(CStr(a), CStr(b), StringComparison.OrdinalIgnoreCase)))))
        For i As Integer = 1 To codes.Count
            v.Missing(i) = codes(i - 1)
        Next
    End Sub

    ''' <summary>
    ''' The power transformation of x + addConstant: code 1 the natural log, 2 the square root,
    ''' 3 the reciprocal, 4 the square, 0 none (x itself). A value the transformation cannot take
    ''' gives -1.7E+308.
    ''' </summary>
    Private Function Transform(ByVal power As Integer, ByVal addConstant As Double, ByVal x As Double) As Double
        If x = MissingValue Then Return MissingValue
        Dim y As Double = x + addConstant
        Select Case power
            Case 1 : Return If(y > 0, Math.Log(y), MissingValue)
            Case 2 : Return If(y >= 0, Math.Sqrt(y), MissingValue)
            Case 3 : Return If(y <> 0, 1 / y, MissingValue)
            Case 4 : Return y * y
            Case Else : Return x
        End Select
    End Function

    ''' <summary>Takes a value on the transformed scale back to the scale of the data.</summary>
    Function InverseTransform(ByVal power As Integer, ByVal addConstant As Double, ByVal y As Double) As Double
        If y = MissingValue Then Return MissingValue
        Select Case power
            Case 1 : Return Math.Exp(y) - addConstant
            Case 2 : Return y * y - addConstant
            Case 3 : Return If(y <> 0, 1 / y - addConstant, MissingValue)
            Case 4 : Return If(y >= 0, Math.Sqrt(y) - addConstant, MissingValue)
            Case Else : Return y
        End Select
    End Function

    Function Untransform(ByVal power As Integer, ByVal addConstant As Double, ByVal y As Double) As Double
        Return InverseTransform(power, addConstant, y)
    End Function

    Function ReverseTransform(ByVal power As Integer, ByVal addConstant As Double, ByVal y As Double) As Double
        Return InverseTransform(power, addConstant, y)
    End Function

    ''' <summary>The transformation written around name, such as ln(x + 5) or (x)^2.</summary>
    Private Function TransformLabel(ByVal power As Integer, ByVal addConstant As Double, ByVal name As String) As String
        Dim inner As String = If(addConstant = 0, name, name & If(addConstant > 0, " + ", " - ") & CStr(Math.Abs(addConstant)))
        Select Case power
            Case 1 : Return "ln(" & inner & ")"
            Case 2 : Return "sqrt(" & inner & ")"
            Case 3 : Return "1/(" & inner & ")"
            Case 4 : Return "(" & inner & ")^2"
            Case Else : Return inner
        End Select
    End Function

    '---------------------------------------------------------------- variables of an analysis

    ''' <summary>
    ''' Reads a variable list typed on a panel (names or numbers, after the sheet's current names)
    ''' into factors(1 To count), each with its variable's number, name, label, format and kind of
    ''' data.
    ''' </summary>
    Sub ReadVariables(ByVal spec As String, ByVal listwise As Integer, ByVal defaultReference As Integer, ByRef count As Integer, ByRef factors() As Factors.FactorType)
        RefreshNames()
        SpecParser.BuildFactors(spec, listwise, defaultReference, count, factors)
        For i As Integer = 1 To count
            PrepareVariable(factors(i).Var)
        Next
    End Sub

    Sub GetList(ByVal spec As String, ByVal listwise As Integer, ByVal defaultReference As Integer, ByRef count As Integer, ByRef factors() As Factors.FactorType)
        ReadVariables(spec, listwise, defaultReference, count, factors)
    End Sub

    Sub ParseVariableList(ByVal spec As String, ByVal listwise As Integer, ByVal defaultReference As Integer, ByRef count As Integer, ByRef factors() As Factors.FactorType)
        ReadVariables(spec, listwise, defaultReference, count, factors)
    End Sub

    Sub VariablesFromTextbox(ByVal spec As String, ByVal listwise As Integer, ByVal defaultReference As Integer, ByRef count As Integer, ByRef factors() As Factors.FactorType)
        ReadVariables(spec, listwise, defaultReference, count, factors)
    End Sub

    ''' <summary>ReadVariables, every variable read through the power transformation given.</summary>
    Sub ReadColumns(ByVal spec As String, ByVal addConstant As Object, ByVal power As Object, ByRef count As Integer, ByRef factors() As Factors.FactorType)
        ReadVariables(spec, 0, 0, count, factors)
        For i As Integer = 1 To count
            factors(i).Var.powertrans = If(IsNumeric(power), CInt(power), 0)
            factors(i).Var.addconstant = If(IsNumeric(addConstant), CDbl(addConstant), 0)
        Next
    End Sub

    ''' <summary>Fills in v's format and kind of data from the variable sheet, and orders its missing codes.</summary>
    Sub PrepareVariable(ByRef v As DataTypes.ValueType)
        If v.VarNo < 1 Then Exit Sub
        If v.Format = "" Then v.Format = GetVfmt(v.VarNo)
        v.DataType = GetDataType(v.VarNo)
        SortMissing(v)
    End Sub

    ''' <summary>Readies a factor of a model: its variable as PrepareVariable does, and its name and label.</summary>
    Sub PrepareFactor(ByRef factor As Factors.FactorType)
        PrepareVariable(factor.Var)
        If factor.Var.VarNo < 1 Then Exit Sub
        If factor.VarName = "" Then factor.VarName = GetVariableName(0, 0, 0, factor.Var.VarNo)
        If factor.VarLabel = "" Then factor.VarLabel = GetVarLabel(factor.Var.VarNo)
    End Sub

    Sub InitializeFactor(ByRef factor As Factors.FactorType)
        PrepareFactor(factor)
    End Sub

    Sub LoadFactorData(ByRef factor As Factors.FactorType)
        PrepareFactor(factor)
    End Sub

    Sub InitCategoryFactor(ByRef factor As Factors.FactorType)
        PrepareFactor(factor)
    End Sub

    ''' <summary>
    ''' The text shown for a level of a factor: labelOption 1 gives its value label (the value
    ''' where it has none), 2 the value and its label, anything else the value. label receives the
    ''' value label found, Nothing when there is none.
    ''' </summary>
    Function ComputeLabel(ByVal value As Object, ByRef factor As Factors.FactorType, ByVal labelOption As Integer, ByVal width As Integer, ByVal format As String, ByRef label As Object) As Object
        If IsBlank(value) Then label = Nothing : Return value
        Dim text As String = If(TypeOf value Is String, CStr(value), ValueFormatter.FormatValue(value, If(format <> "", format, factor.Var.Format)))
        label = If(labelOption = 1 OrElse labelOption = 2, ValueLabelManager.LookupValueLabel(value, factor), Nothing)
        If IsBlank(label) Then Return If(width > 0, Left(text, width), text)
        If labelOption = 2 Then text = text & StringTable.GetString(49370) & CStr(label) & StringTable.GetString(36888) Else text = CStr(label)
        Return If(width > 0, Left(text, width), text)
    End Function

End Module
End Namespace
