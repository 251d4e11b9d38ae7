Namespace Reporting
''' <summary>
''' Procedure 305: Cochran's Q test that k dichotomous variables (cell 1; a nonzero value is a
''' success) of the same subjects have one success rate: the rows the filter allows with all k
''' values present, Q = (k - 1)(k sum Cj^2 - N^2) / (k N - sum Ri^2) with column totals Cj, row
''' totals Ri and N successes, on k - 1 degrees of freedom.
''' </summary>
Friend NotInheritable Class ItemAnalysisReport

    ''' <summary>
    ''' Labels(1) is the report title written below; it is filled by ValueTools.LoadLabels at the
    ''' start of each run.
    ''' </summary>
    Private Labels() As String
    ''' <summary>
    ''' HeData and Rulers are handed to every ProcedureSteps and ReportPrinter call between
    ''' BeginReport and EndReport, so they carry the report's layout across those calls.
    ''' </summary>
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        ' Any runtime error from here on jumps to Failed, including one midway through writing,
        ' which can leave a partly written report.
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
        ' Cochran's Q needs at least two variables. With fewer, a message is shown and no report
        ' is started.
        If count < 2 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim valueFormat As String = ValueFormatter.GetFormat(cells(2).Values(0), 0)

        ' The arrays are sized count so that indices 1 to count match the variables; index 0 is
        ' unused.
        Dim columnTotals(count) As Double
        Dim subjects, successes, rowSquares As Double
        ' Each variable gets one value descriptor, reused for every row with only Row changed
        ' before each read.
        Dim values(count) As DataTypes.ValueType
        For j As Integer = 1 To count
            values(j).VarNo = variables(j).Var.VarNo
            values(j).InternalType = FENBEFEN.Enums._InternalType.Numeric
        Next j
        For row As Integer = 1 To CellWriter.GetCount()
            If FilterEngine.IsRowAllowed(row) Then
                Dim scores(count) As Double
                Dim complete As Boolean = True
                For j As Integer = 1 To count
                    values(j).Row = row
                    Dim value As Object = CellWriter.GetValue(values(j))
                    ' Deletion is listwise: one missing or non-numeric value drops the whole row,
                    ' and any scores already set for it are discarded with complete = False.
                    If values(j).IsMissing OrElse Not IsNumeric(value) Then complete = False : Exit For
                    ' Any nonzero value counts as a success, so 2.5 and -1 both score 1 and only 0
                    ' scores 0.
                    scores(j) = If(CDbl(value) <> 0, 1, 0)
                Next j
                If complete Then
                    Dim rowTotal As Double = 0
                    For j As Integer = 1 To count
                        columnTotals(j) += scores(j)
                        rowTotal += scores(j)
                    Next j
                    subjects += 1
                    successes += rowTotal
                    rowSquares += rowTotal * rowTotal
                End If
            End If
        Next row
        Dim columnSquares As Double = 0
        For j As Integer = 1 To count
            columnSquares += columnTotals(j) ^ 2
        Next j
        Dim q As Double = CellWriter.MissingValue
        Dim prob As Double = CellWriter.MissingValue
        ' The denominator k N - sum Ri^2 is zero when every complete row is all successes or all
        ' failures, and then Q and Prob stay missing. For example, k = 3 with rows 110, 100, 111,
        ' 000 gives C = 3, 2, 1, N = 6 and sum Ri^2 = 14, so Q = 2 × (42 - 36) / (18 - 14) = 3 on
        ' 2 DF.
        If count * successes - rowSquares > 0 Then
            q = (count - 1) * (count * columnSquares - successes * successes) / (count * successes - rowSquares)
            prob = 1 - NormalDistribution.ChiSquareCdf(q, count - 1)
        End If

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "", "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Variable", "N", "Successes", "Proportion"}, HeData)
        For j As Integer = 1 To count
            ' N is the same complete-row count for every variable. The proportion is missing when
            ' no row was complete.
            ProcedureSteps.WriteCells(New Object() {ProcedureSteps.VariableName(variables(j).Var.VarNo), subjects, columnTotals(j),
                ValueFormatter.FormatValue(If(subjects > 0, columnTotals(j) / subjects, CellWriter.MissingValue), valueFormat)}, HeData)
        Next j
        ReportPrinter.WriteBlankLine(HeData)
        ProcedureSteps.WriteHeading(New Object() {"", "Q", "DF", "Prob"}, HeData)
        ProcedureSteps.WriteCells(New Object() {"Cochran's Q", ValueFormatter.FormatValue(q, valueFormat), count - 1, ValueFormatter.FormatValue(prob, valueFormat)}, HeData)
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        ' The cursor is restored before the fatal error is shown, and the page display is
        ' refreshed so that whatever was written stays visible.
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
