Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 166: the frequency table of each variable of the panel (cell 1): its values in
''' order (numbers by size, then texts), each with its count, cumulative count, percent and
''' cumulative percent of the rows the filter allows that hold a value, and the count of rows
''' that hold none.
''' </summary>
Friend NotInheritable Class FreqTables9

    Private Labels() As String
    ''' <summary>
    ''' HeData and Rulers are the report state. BeginReport fills them, each page and row write goes
    ''' through them, and EndReport takes HeData at the end.
    ''' </summary>
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildTables(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        ' Cell 1 holds the variable list. ReadVariables sets count and fills variables from index
        ' 1, which the loop below relies on.
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
        If count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        ' Cell 2 holds the format used for both percent columns.
        Dim percentFormat As String = ValueFormatter.GetFormat(cells(2).Values(0), 0)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        For v As Integer = 1 To count
            Dim cell As DataTypes.ValueType
            cell.VarNo = variables(v).Var.VarNo
            cell.InternalType = Enums._InternalType.TextOrNumeric
            ' Keys are ordered by CompareValues, so iterating counts yields the values in table
            ' order. A number and a text with the same digits stay separate keys.
            Dim counts As New SortedDictionary(Of Object, Integer)(Comparer(Of Object).Create(AddressOf CompareValues))
            Dim total As Integer = 0, missing As Integer = 0
            For row As Integer = 1 To CellWriter.GetCount()
                If FilterEngine.IsRowAllowed(row) Then
                    cell.Row = row
                    Dim value As Object = CellWriter.GetValue(cell)
                    ' Rows without a value count only as missing. They are kept out of total, so
                    ' the percents are of rows holding a value.
                    If cell.IsMissing Then
                        missing += 1
                    Else
                        counts(value) = If(counts.ContainsKey(value), counts(value), 0) + 1
                        total += 1
                    End If
                End If
            Next row

            ProcedureSteps.NextPage(v, HeData)
            ProcedureSteps.WriteTitle(Labels(1), ProcedureSteps.VariableName(cell.VarNo), "", HeData, Rulers)
            ProcedureSteps.WriteHeading(New Object() {"Value", "Count", "Cumulative count", "Percent", "Cumulative percent"}, HeData)
            Dim cumulative As Integer = 0
            For Each level As KeyValuePair(Of Object, Integer) In counts
                ' For example, counts 2 and 3 give total 5. The rows then read 40 and 40 percent,
                ' then 60 and 100 percent. With every row missing, counts is empty and no percent
                ' is computed.
                cumulative += level.Value
                ProcedureSteps.WriteCells(New Object() {level.Key, level.Value, cumulative,
                    ValueFormatter.FormatValue(100.0 * level.Value / total, percentFormat), ValueFormatter.FormatValue(100.0 * cumulative / total, percentFormat)}, HeData)
            Next level
            ProcedureSteps.WriteCells(New Object() {"Total", total}, HeData)
            ProcedureSteps.WriteCells(New Object() {"Missing", missing}, HeData)
            ReportPrinter.WriteSectionBreaks(HeData)
        Next v
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

' On a failure, EndReport is not reached; only the cursor and page display are reset.
Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>Numbers by size before texts, texts in character order.</summary>
    Private Shared Function CompareValues(ByVal first As Object, ByVal second As Object) As Integer
        ' Only Double values sort as numbers; anything else is compared as its text.
        Dim firstIsNumber As Boolean = TypeOf first Is Double, secondIsNumber As Boolean = TypeOf second Is Double
        If firstIsNumber And secondIsNumber Then Return CDbl(first).CompareTo(CDbl(second))
        If firstIsNumber <> secondIsNumber Then Return If(firstIsNumber, -1, 1)
        ' Ordinal order puts "B" before "a".
        Return String.CompareOrdinal(CStr(first), CStr(second))
    End Function

End Class
End Namespace
