Namespace Reporting
''' <summary>
''' The variables of an analysis as its report shows them: factor names, the levels of categorical
''' factors and of break (group-by) variables, and the data sheet columns that receive stored
''' results.
''' </summary>
Partial Module ColumnWriter

    '---------------------------------------------------------------- names

    ''' <summary>
    ''' The name of a factor's variable as nameOption asks (CellWriter.GetVariableName): 1 its label
    ''' (or name), 2 the name with the label, anything else the name.
    ''' </summary>
    Function FormatFactor(ByRef factor As Factors.FactorType, ByVal nameOption As Integer, ByVal width As Integer) As String
        Dim name As String = If(factor.VarName <> "", factor.VarName, CellWriter.GetVariableName(0, 0, 0, factor.Var.VarNo))
        Dim label As String = If(factor.VarLabel <> "", factor.VarLabel, CellWriter.GetVarLabel(factor.Var.VarNo))
        Dim text As String
        Select Case nameOption
            Case 1 : text = If(label <> "", label, name)
            Case 2 : text = If(label <> "", name & StringTable.GetString(49370) & label & StringTable.GetString(36888), name)
            Case Else : text = name
        End Select
        Return If(width > 0, Left(text, width), text)
    End Function

    Function GetFactorLabel(ByRef factor As Factors.FactorType, ByVal nameOption As Integer, ByVal width As Integer) As String
        Return FormatFactor(factor, nameOption, width)
    End Function

    Function GetFactorTitle(ByRef factor As Factors.FactorType, ByVal nameOption As Integer, ByVal width As Integer) As String
        Return FormatFactor(factor, nameOption, width)
    End Function

    Function RepFactorName(ByRef factor As Factors.FactorType, ByVal nameOption As Integer, ByVal width As Integer) As String
        Return FormatFactor(factor, nameOption, width)
    End Function

    Function FactorLabel(ByRef factor As Factors.FactorType, ByVal nameOption As Integer, ByVal width As Integer) As String
        Return FormatFactor(factor, nameOption, width)
    End Function

    ''' <summary>Fills in a factor's name, label, format and kind of data from its variable number.</summary>
    Sub ResolveVariable(ByRef factor As Factors.FactorType)
        CellWriter.PrepareFactor(factor)
    End Sub

    ''' <summary>
    ''' Appends the variables typed in cells(first To last) (just cells(first) when last is lower)
    ''' to factors(1 To count).
    ''' </summary>
    Sub LoadFactors(ByRef factors() As Factors.FactorType, ByVal first As Integer, ByVal last As Integer, ByRef count As Integer, ByRef cells() As ReportTypes.CellRecord)
        For i As Integer = first To Math.Max(first, last)
            Dim found As Integer = 0
            Dim read() As Factors.FactorType = Nothing
            CellWriter.ReadVariables(CStr(If(cells(i).Values(0), "")), 0, 0, found, read)
            If found = 0 Then Continue For
            If factors Is Nothing OrElse UBound(factors) < count + found Then ReDim Preserve factors(count + found)
            For j As Integer = 1 To found
                factors(count + j) = read(j)
            Next
            count += found
        Next
    End Sub

    Sub ReadFactors(ByRef factors() As Factors.FactorType, ByVal first As Integer, ByVal last As Integer, ByRef count As Integer, ByRef cells() As ReportTypes.CellRecord)
        LoadFactors(factors, first, last, count, cells)
    End Sub

    ''' <summary>
    ''' Makes factors(1) the group (break) variable varNo, its name and kind filled in, and gives
    ''' position 1; 0 when varNo names no variable of the sheet.
    ''' </summary>
    Sub FindGroupValue(ByRef factors() As Factors.FactorType, ByVal varNo As Integer, ByVal start As Integer, ByRef position As Integer)
        position = 0
        If CellWriter.GetVariableName(0, 0, 0, varNo) = "" Then Exit Sub
        factors(1) = New Factors.FactorType
        factors(1).Var.VarNo = varNo
        ResolveVariable(factors(1))
        position = 1
    End Sub

    '---------------------------------------------------------------- ordering values

    ''' <summary>
    ''' Orders two values of a variable: numbers by size before text, text without regard to case.
    ''' </summary>
    Private Function CompareValues(ByVal a As Object, ByVal b As Object) As Integer
        Dim aNumber As Boolean = IsNumeric(a) AndAlso Not IsNothing(a)
        Dim bNumber As Boolean = IsNumeric(b) AndAlso Not IsNothing(b)
        If aNumber AndAlso bNumber Then Return CDbl(a).CompareTo(CDbl(b))
        If aNumber <> bNumber Then Return If(aNumber, -1, 1)
        If IsDate(a) AndAlso IsDate(b) Then Return CDate(a).CompareTo(CDate(b))
        Return String.Compare(CStr(If(a, "")), CStr(If(b, "")), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>order(1 To count): the positions of values(1 To count) in ascending order.</summary>
    Sub SortValues(ByVal count As Integer, ByRef values() As Object, ByRef order() As Integer, ByRef v As DataTypes.ValueType)
        Dim sorted As List(Of Object) = values.ToList()
        Dim positions As List(Of Integer) = Enumerable.Range(1, count).ToList()
        positions.Sort(Function(a, b) If(CompareValues(sorted(a), sorted(b)) <> 0, CompareValues(sorted(a), sorted(b)), a.CompareTo(b)))
        ReDim order(count)
        For k As Integer = 1 To count
            order(k) = positions(k - 1)
        Next
    End Sub

    ''' <summary>order(1 To count): the positions of the group codes groups(1 To count) in ascending order.</summary>
    Sub SortGroups(ByVal count As Integer, ByRef groups() As Integer, ByRef order() As Integer, ByRef v As DataTypes.ValueType)
        Dim boxed() As Object = groups.Cast(Of Object)().ToArray()
        SortValues(count, boxed, order, v)
    End Sub

    Sub FactorOrder(ByVal count As Integer, ByRef groups() As Integer, ByRef order() As Integer, ByRef v As DataTypes.ValueType)
        SortGroups(count, groups, order, v)
    End Sub

    Sub SortWithIndex(ByVal count As Integer, ByRef values() As Double, ByRef order() As Integer, ByRef v As DataTypes.ValueType)
        Dim boxed() As Object = values.Cast(Of Object)().ToArray()
        SortValues(count, boxed, order, v)
    End Sub

    ''' <summary>Puts the group values(1 To count) of variable varNo in ascending order.</summary>
    Sub SortGroups(ByVal varNo As Integer, ByVal count As Integer, ByRef values() As Object)
        Dim order() As Integer = Nothing
        Dim v As New DataTypes.ValueType With {.VarNo = varNo}
        SortValues(count, values, order, v)
        Dim copy() As Object = CType(values.Clone(), Object())
        For k As Integer = 1 To count
            values(k) = copy(order(k))
        Next
    End Sub

    Sub SortGroupValues(ByVal varNo As Integer, ByVal count As Integer, ByRef values() As Object)
        SortGroups(varNo, count, values)
    End Sub

    ''' <summary>Puts the group names(1 To count) of variable varNo in ascending order of their values.</summary>
    Sub SortGroupNames(ByVal varNo As Integer, ByVal count As Integer, ByRef names() As String)
        Dim values() As Object = names.Cast(Of Object)().ToArray()
        SortGroups(varNo, count, values)
        For k As Integer = 1 To count
            names(k) = CStr(values(k))
        Next
    End Sub

    Sub SortGroupLabels(ByVal varNo As Integer, ByVal count As Integer, ByRef names() As String)
        SortGroupNames(varNo, count, names)
    End Sub

    Sub OrderGroupNames(ByVal varNo As Integer, ByVal count As Integer, ByRef names() As String)
        SortGroupNames(varNo, count, names)
    End Sub

    ''' <summary>Makes table(index, 1 To count) values of v's kind of data (numbers as Double).</summary>
    Sub StoreLevels(ByVal index As Integer, ByVal count As Integer, ByRef table(,) As Object, ByRef v As DataTypes.ValueType)
        For j As Integer = 1 To count
            table(index, j) = ColumnWidthCalculator.ConvertValue(table(index, j), v.DataType)
        Next
    End Sub

    '---------------------------------------------------------------- categories of a model

    ''' <summary>
    ''' Orders the categories values(1 To count), kept in the order first seen: order(k) is the
    ''' first-seen position of the k-th category in ascending order, and rank(p) the place of the
    ''' category first seen at p.
    ''' </summary>
    Sub SortCategories(ByVal count As Integer, ByRef values() As Object, ByVal refFlag As Integer, ByVal reference As Object, ByRef order() As Integer, ByRef rank() As Double)
        Dim v As New DataTypes.ValueType
        SortValues(count, values, order, v)
        ReDim rank(count)
        For k As Integer = 1 To count
            rank(order(k)) = k
        Next
    End Sub

    Sub OrderCategories(ByVal count As Integer, ByRef values() As Object, ByVal refFlag As Integer, ByVal reference As Object, ByRef order() As Integer, ByRef rank() As Double)
        SortCategories(count, values, refFlag, reference, order, rank)
    End Sub

    ''' <summary>
    ''' Puts the categories themselves in the order SortCategories found, as v's kind of data;
    ''' a caller that has not sorted them (order not yet set) gets them sorted here.
    ''' </summary>
    Sub TabulateCategories(ByVal count As Integer, ByRef values() As Object, ByRef order() As Integer, ByRef rank() As Double, ByRef v As DataTypes.ValueType)
        If order Is Nothing OrElse order.GetUpperBound(0) < count Then SortCategories(count, values, 0, Nothing, order, rank)
        Dim copy() As Object = CType(values.Clone(), Object())
        For k As Integer = 1 To count
            values(k) = ColumnWidthCalculator.ConvertValue(copy(order(k)), v.DataType)
        Next
    End Sub

    '---------------------------------------------------------------- break variables

    ''' <summary>
    ''' Sets up the break variables, whose numbers stand in factors(1 To MaxBreaks).Varin: they are
    ''' packed into factors(1 To NumVars), and every combination of their values found in the rows
    ''' the filter allows becomes a break group, numbered in ascending order, with its values in
    ''' levels(variable, group).
    ''' </summary>
    Sub SetupBreaks(ByRef breaks As ReportTypes.BreakParmType, ByRef factors() As Factors.FactorType, ByRef levels(,) As Object, ByVal printTable As Boolean, ByVal printCounts As Boolean, ByVal nameOption As Integer)
        breaks.NumVars = 0
        For i As Integer = 1 To breaks.MaxBreaks
            If factors(i).Varin <= 0 Then Continue For
            breaks.NumVars += 1
            Dim varNo As Integer = factors(i).Varin
            factors(breaks.NumVars).Var = New DataTypes.ValueType With {.VarNo = varNo, .InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric}
            factors(breaks.NumVars).VarName = ""
            factors(breaks.NumVars).VarLabel = ""
            CellWriter.PrepareFactor(factors(breaks.NumVars))
        Next
        breaks.NumBreakVars = breaks.NumVars
        Dim groups As New List(Of Object())
        For row As Integer = 1 To If(breaks.NumVars > 0, CellWriter.GetCount(), 0)
            Dim values() As Object = Nothing
            If Not FilterEngine.IsRowAllowed(row) OrElse Not ReadBreakValues(row, breaks, factors, values) Then Continue For
            If Not groups.Any(Function(g) SameGroup(g, values)) Then groups.Add(values)
        Next
        groups.Sort(Function(a, b) CompareGroups(a, b))
        breaks.NumBreaks = groups.Count
        ReDim levels(Math.Max(1, breaks.NumVars), Math.Max(1, groups.Count))
        For g As Integer = 1 To groups.Count
            For k As Integer = 1 To breaks.NumVars
                levels(k, g) = groups(g - 1)(k)
            Next
        Next
    End Sub

    Sub LBreaks(ByRef breaks As ReportTypes.BreakParmType, ByRef factors() As Factors.FactorType, ByRef levels(,) As Object, ByVal printTable As Boolean, ByVal printCounts As Boolean, ByVal nameOption As Integer)
        SetupBreaks(breaks, factors, levels, printTable, printCounts, nameOption)
    End Sub

    Sub FillFactors(ByRef breaks As ReportTypes.BreakParmType, ByRef factors() As Factors.FactorType, ByRef levels(,) As Object, ByVal printTable As Boolean, ByVal printCounts As Boolean, ByVal nameOption As Integer)
        SetupBreaks(breaks, factors, levels, printTable, printCounts, nameOption)
    End Sub

    Sub SetupBreaks(ByVal reference As String, ByVal sheet As String, ByRef breaks As ReportTypes.BreakParmType, ByRef factors() As Factors.FactorType, ByRef levels(,) As Object, ByVal printTable As Boolean, ByVal printCounts As Boolean, ByVal nameOption As Integer)
        SetupBreaks(breaks, factors, levels, printTable, printCounts, nameOption)
    End Sub

    Private Function ReadBreakValues(ByVal row As Integer, ByRef breaks As ReportTypes.BreakParmType, ByRef factors() As Factors.FactorType, ByRef values() As Object) As Boolean
        ReDim values(breaks.NumVars)
        For k As Integer = 1 To breaks.NumVars
            factors(k).Var.Row = row
            values(k) = CellWriter.GetValue(factors(k).Var)
            If factors(k).Var.IsMissing Then Return False
        Next
        Return True
    End Function

    Private Function SameGroup(ByVal a() As Object, ByVal b() As Object) As Boolean
        Return CompareGroups(a, b) = 0
    End Function

    Private Function CompareGroups(ByVal a() As Object, ByVal b() As Object) As Integer
        For k As Integer = 1 To UBound(a)
            Dim c As Integer = CompareValues(a(k), b(k))
            If c <> 0 Then Return c
        Next
        Return 0
    End Function

    ''' <summary>The break group of a row (0 when the row is missing a break value or there are no break variables).</summary>
    Function GetBreakGroup(ByVal row As Integer, ByRef breaks As ReportTypes.BreakParmType, ByRef factors() As Factors.FactorType, ByRef levels(,) As Object) As Integer
        Dim values() As Object = Nothing
        If breaks.NumVars = 0 OrElse Not ReadBreakValues(row, breaks, factors, values) Then Return 0
        For g As Integer = 1 To breaks.NumBreaks
            Dim match As Boolean = True
            For k As Integer = 1 To breaks.NumVars
                If CompareValues(levels(k, g), values(k)) <> 0 Then match = False : Exit For
            Next
            If match Then Return g
        Next
        Return 0
    End Function

    Function FindBreak(ByVal row As Integer, ByRef breaks As ReportTypes.BreakParmType, ByRef factors() As Factors.FactorType, ByRef levels(,) As Object) As Integer
        Return GetBreakGroup(row, breaks, factors, levels)
    End Function

    Function GetBreakLevel(ByVal row As Integer, ByRef breaks As ReportTypes.BreakParmType, ByRef factors() As Factors.FactorType, ByRef levels(,) As Object) As Integer
        Return GetBreakGroup(row, breaks, factors, levels)
    End Function

    ''' <summary>
    ''' A break group written out: each break variable (named as nameOption asks) = its value
    ''' (as labelOption asks, see CellWriter.ComputeLabel).
    ''' </summary>
    Function FormatLevels(ByVal group As Integer, ByRef breaks As ReportTypes.BreakParmType, ByRef factors() As Factors.FactorType, ByRef levels(,) As Object, ByVal nameOption As Integer, ByVal labelOption As Integer) As String
        If group < 1 OrElse group > breaks.NumBreaks Then Return ""
        Dim parts As New List(Of String)
        For k As Integer = 1 To breaks.NumVars
            Dim label As Object = Nothing
            parts.Add(FormatFactor(factors(k), nameOption, 0) & " = " & CStr(CellWriter.ComputeLabel(levels(k, group), factors(k), labelOption, 0, "", label)))
        Next
        Return String.Join(", ", parts)
    End Function

    '---------------------------------------------------------------- storage columns

    ''' <summary>
    ''' Lays out the stored results of an analysis on the data sheet. Result i is stored when the
    ''' check box in cells(DesCol + i - 1) is set; the stored results take NCols(i) columns each,
    ''' one after another from the column typed in cells(FirstCol), and each column is named
    ''' IDstr and the result's name, names(RtOffset + i). With no first column nothing is stored.
    ''' </summary>
    Sub DefineColumns(ByRef storage As SectionVariable.StorageType, ByRef names() As String, ByRef cells() As ReportTypes.CellRecord)
        storage.ErrStr = ""
        storage.NumSVC = 0
        ReDim storage.SV(storage.NumSV)
        Dim column As Integer = SpecParser.ReadFirstValue(0, CStr(If(cells(storage.FirstCol).Values(0), "")))
        For i As Integer = 1 To storage.NumSV
            Dim nameIndex As Integer = storage.RtOffset + i
            storage.SV(i).Name = storage.IDstr & If(names IsNot Nothing AndAlso nameIndex <= UBound(names), names(nameIndex), CStr(i))
            Dim flag As Object = cells(storage.DesCol + i - 1).Values(0)
            If column < 1 OrElse Not IsNumeric(flag) OrElse CInt(flag) = 0 Then Continue For
            With storage.SV(i)
                .Active = 1
                .FCol = column
                .LCol = column + Math.Max(1, storage.NCols(i)) - 1
                For c As Integer = .FCol To .LCol
                    CellWriter.SetColumnName(c, True, False, .Name & If(.LCol > .FCol, CStr(c - .FCol + 1), ""), True)
                Next
                column = .LCol + 1
            End With
            storage.NumSVC += 1
        Next
    End Sub

    Sub MapColumns(ByRef storage As SectionVariable.StorageType, ByRef names() As String, ByRef cells() As ReportTypes.CellRecord)
        DefineColumns(storage, names, cells)
    End Sub

    Sub SetupColumns(ByRef storage As SectionVariable.StorageType, ByRef names() As String, ByRef cells() As ReportTypes.CellRecord)
        DefineColumns(storage, names, cells)
    End Sub

    Sub StoreColumns(ByRef storage As SectionVariable.StorageType, ByRef names() As String, ByRef cells() As ReportTypes.CellRecord)
        DefineColumns(storage, names, cells)
    End Sub

    Sub SetupStoreColumns(ByRef storage As SectionVariable.StorageType, ByRef names() As String, ByRef cells() As ReportTypes.CellRecord)
        DefineColumns(storage, names, cells)
    End Sub

    Sub LoadColumnLocations(ByRef storage As SectionVariable.StorageType, ByRef names() As String, ByRef cells() As ReportTypes.CellRecord)
        DefineColumns(storage, names, cells)
    End Sub

    Sub AssignColumns(ByRef storage As SectionVariable.StorageType, ByRef names() As String, ByRef cells() As ReportTypes.CellRecord)
        DefineColumns(storage, names, cells)
    End Sub

End Module

''' <summary>The factor names and stored-result layout that some reports call under this name.</summary>
Module FactorFormatter

    Function FormatFactor(ByRef factor As Factors.FactorType, ByVal nameOption As Integer, ByVal width As Integer) As String
        Return ColumnWriter.FormatFactor(factor, nameOption, width)
    End Function

    Sub ResolveVariable(ByRef factor As Factors.FactorType)
        ColumnWriter.ResolveVariable(factor)
    End Sub

    Sub LoadStorageColumns(ByRef storage As SectionVariable.StorageType, ByVal names() As String, ByRef cells() As ReportTypes.CellRecord)
        ColumnWriter.DefineColumns(storage, names, cells)
    End Sub

End Module
End Namespace
