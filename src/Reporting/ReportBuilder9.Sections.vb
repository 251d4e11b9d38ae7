Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9

    ''' <summary>
    ''' One response: the part factor gives the rows of the study and the operator factor
    ''' (entry 6, when one was chosen) the columns of _values; without it there is one column.
    ''' </summary>
    Private Sub ReadOneResponse()
        ReadStudyData(Number109 > 0)
    End Sub

    ''' <summary>Several responses: each response column is one operator (column of _values).</summary>
    Private Sub ReadSeveralResponses()
        ReadStudyData(False)
    End Sub

    ''' <summary>
    ''' Reads the rows the filter allows: the part of each row into _cells, its measurements into
    ''' _values(operator, row) (-1.7E+308 where a row has none), the levels of the part (and
    ''' operator) factor into Grid04, _labels and _dimensions, and sizes the cell arrays the fit
    ''' indexes: cell = part + (parts + 1) * operator (Indices07), counted from 1 (Indices13), and
    ''' the cell's levels (Indices11).
    ''' </summary>
    Private Sub ReadStudyData(ByVal byOperator As Boolean)
        Dim factorCount As Integer = If(byOperator, 2, 1)
        Dim columns As Integer = If(byOperator, 0, Number110)
        Dim valueTypes(factorCount + Number110) As DataTypes.ValueType
        Dim record() As Object
        Dim missing, capacity, row, k, maxVarNo As Integer
        For k = 1 To factorCount
            valueTypes(k) = _factors(k).Var
        Next k
        For k = 1 To Number110
            valueTypes(factorCount + k) = Factors01(k).Var
        Next k
        For k = 1 To factorCount + Number110
            maxVarNo = Math.Max(maxVarNo, valueTypes(k).VarNo)
        Next k
        ReDim record(maxVarNo)
        capacity = 20
        ReDim Grid04(2, capacity)
        For row = 1 To _rowCount
            If FilterEngine.IsRowAllowed(row) Then
                CellWriter.ReadRecord(row, factorCount, valueTypes, record, missing)
                If missing = 0 Then TableBuilder.UpdateVariableValues(factorCount, capacity, _factors, _dimensions, record, Grid04)
            End If
        Next row
        If byOperator Then columns = _dimensions(2)
        _dimensions(2) = columns

        ReDim _cells(_rowCount)
        ReDim _values(columns, _rowCount)
        ReDim _labels(2, Math.Max(_dimensions(1), columns))
        For k = 1 To _dimensions(1)
            _labels(1, k) = CStr(Grid04(1, k))
        Next k
        For k = 1 To columns
            _labels(2, k) = If(byOperator, CStr(Grid04(2, k)), ColumnWriter.FormatFactor(Factors01(k), Number112, 0))
        Next k
        CurrentItem.TotalCount = 0
        For row = 1 To _rowCount
            For k = 1 To columns
                _values(k, row) = -1.7E+308
            Next k
            If FilterEngine.IsRowAllowed(row) Then
                CellWriter.ReadRecord(row, factorCount + Number110, valueTypes, record, missing)
                _cells(row) = record(valueTypes(1).VarNo)
                If TableBuilder.FindValue(_cells(row), _dimensions(1), 1, _factors(1).Var.DataType, Grid04) = 0 Then Continue For
                For k = 1 To Number110
                    Dim value As Object = record(Factors01(k).Var.VarNo)
                    Dim column As Integer = If(byOperator, TableBuilder.FindValue(record(valueTypes(2).VarNo), columns, 2, _factors(2).Var.DataType, Grid04), k)
                    If column > 0 AndAlso IsNumeric(value) AndAlso CDbl(value) <> -1.7E+308 Then
                        _values(column, row) = CDbl(value)
                        CurrentItem.TotalCount += 1
                    End If
                Next k
            End If
        Next row
        CurrentItem.ValidCount = CurrentItem.TotalCount
        CurrentItem.ItemCount = Number88
        CurrentItem.NumGroupVars = CurrentItem.FactorCount

        Indices07(2) = _dimensions(1) + 1
        ReDim Indices13(CurrentItem.FactorCount)
        ReDim Indices11(CurrentItem.FactorCount)
        Indices13(2) = _dimensions(1)
        Indices13(1) = -_dimensions(1)
        Number36 = (_dimensions(1) + 1) * (_dimensions(2) + 1)
        ReDim Indices19(Number36)
    End Sub

    ''' <summary>
    ''' The run summary: the part and operator factors with their level counts, the number of
    ''' measurements and the replicates per cell.
    ''' </summary>
    Private Sub WriteStandardSectionsPage()
        ReportSettings.PageLayout.OutputWidth = 9
        CurrentHeight.TitleRuler = Rulers(1)
        ReportPrinter.WriteTitleBlock(CurrentHeight)
        ReportPrinter.ApplyTabStops(Rulers(1), CurrentHeight)
        ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
        CurrentHeight.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(Labels06(5), 0, CurrentHeight)
        ReportPrinter.AddSectionEntry(5, 5, Number74, SectionLists)
        ReportPrinter.ApplyFormatting(CurrentHeight, 0, 0)
        ReportPrinter.ApplyTabStops(Rulers(2), CurrentHeight)
        ReportPrinter.WriteCells(Labels06(30), 0, Text15, 0, "", 0, _dimensions(1), Number95, CurrentHeight)
        ReportPrinter.WriteCells("", 0, Text16, 0, "", 0, _dimensions(2), Number95, CurrentHeight)
        ReportPrinter.WriteCells(Labels06(43), 0, CurrentItem.TotalCount, Number95, "", 0, _dimensions(3), Number95, CurrentHeight)
        ReportPrinter.WriteBlankLine(CurrentHeight)
    End Sub

    ''' <summary>
    ''' The variance components: for each source of BuildSectionTable its variance estimate with
    ''' its (1 - Real30) confidence limits and its share of the total variance.
    ''' </summary>
    Private Sub WriteVarianceComponents()
        Dim sources() As String = {Text15, StringTable.GetString(1070504), StringTable.GetString(1070316), StringTable.GetString(1070375), StringTable.GetString(1070406), StringTable.GetString(1070433), StringTable.GetString(1070448)}
        Dim lower() As Double = {Samples08(1), Samples08(2), Samples08(3), Real23, Samples08(4), Real20, Real14}
        Dim estimate() As Double = {Samples02(1), Samples02(2), Samples02(3), Real24, Samples02(4), Real21, Real15}
        Dim upper() As Double = {Samples09(1), Samples09(2), Samples09(3), Real22, Samples09(4), Real19, Real13}
        ReportSettings.PageLayout.OutputWidth = 9
        CurrentHeight.TitleRuler = Rulers(1)
        ReportPrinter.WriteTitleBlock(CurrentHeight)
        ReportPrinter.ApplyTabStops(Rulers(8), CurrentHeight)
        ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
        CurrentHeight.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(Labels06(4), 0, CurrentHeight)
        ReportPrinter.AddSectionEntry(4, 4, Number74, SectionLists)
        ReportPrinter.WriteRow(Labels06(30), 0, StringTable.GetString(416322) & CStr(100 * (1 - Real30)) & StringTable.GetString(29085), 0, StringTable.GetString(670495), 0, StringTable.GetString(416393) & CStr(100 * (1 - Real30)) & StringTable.GetString(29085), 0, StringTable.GetString(804509), 0, CurrentHeight)
        ReportPrinter.ApplyFormatting(CurrentHeight, 0, 0)
        For k As Integer = 0 To sources.GetUpperBound(0)
            ReportPrinter.WriteRow(sources(k), 0, ValueFormatter.FormatValue(lower(k), Labels01(1)), Number95, ValueFormatter.FormatValue(estimate(k), Labels01(1)), Number95, ValueFormatter.FormatValue(upper(k), Labels01(1)), Number95, ValueFormatter.FormatValue(100 * estimate(k) / Real15, Labels01(2)), Number95, CurrentHeight)
        Next k
        ReportPrinter.WriteBlankLine(CurrentHeight)
    End Sub

End Class
End Namespace
