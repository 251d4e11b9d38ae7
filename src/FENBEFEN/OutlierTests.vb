Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 311: Grubbs' test (the extreme studentized deviate) of each variable of the panel
''' (cell 1), two-sided, of the smallest or of the largest value (cell 2: 0, 1, 2), repeated on
''' what is left after each flagged value is taken off (OutlierTestsSubs.GrubbsCalc and
''' GrubbsUpdate) for as many steps as cell 3 asks, each judged at the level of cell 4.
''' </summary>
Friend NotInheritable Class OutlierTests

    ''' <summary>
    ''' Runs repeated Grubbs steps on each variable chosen in the panel and writes one table per
    ''' variable, with one row per step. For each variable, AnalyzeOutliers reads the sample
    ''' together with its data rows. At each step GrubbsCalc gives the extreme value, its statistic,
    ''' its probability and its position, and that position is then removed from both the values and
    ''' the row numbers before the next step. Steps stop after the number asked for, when fewer than
    ''' three values remain, or when no position comes back.
    ''' </summary>
    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub AnalyzeOutliers(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim values() As Double = Nothing
        Dim rows() As Integer = Nothing
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
        If count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim alternative As Integer = CInt(MathHelper.ReadDouble(cells(2).Values(0)))
        Dim steps As Integer = CInt(MathHelper.ReadDouble(cells(3).Values(0)))
        Dim alpha As Double = MathHelper.ReadDouble(cells(4).Values(0))
        Dim valueFormat As String = ValueFormatter.GetFormat(cells(5).Values(0), 0)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        For v As Integer = 1 To count
            Dim n As Integer = ProcedureSteps.ReadSample(variables(v).Var.VarNo, values, rows)
            ' The data rows are copied into a Double array so they can go through GrubbsUpdate in
            ' the same way as the values.
            Dim rowNumbers(n) As Double
            For k As Integer = 1 To n
                rowNumbers(k) = rows(k)
            Next k
            ProcedureSteps.NextPage(v, HeData)
            ProcedureSteps.WriteTitle(Labels(1), ProcedureSteps.VariableName(variables(v).Var.VarNo), "", HeData, Rulers)
            ProcedureSteps.WriteHeading(New Object() {"Step", "N", "Row", "Value", "G", "Prob", "Outlier"}, HeData)
            ' A steps value of 0 or less writes no rows. The extreme value is removed whether or
            ' not it is flagged, so with steps 3 and n 10 the steps see 10, 9 and 8 values.
            For [step] As Integer = 1 To steps
                If n < 3 Then Exit For
                Dim extreme, g, prob As Double
                Dim index As Integer = 0
                OutlierTestsSubs.GrubbsCalc(alternative, n, values, extreme, g, prob, index)
                If index < 1 Then Exit For
                ProcedureSteps.WriteCells(New Object() {[step], n, rowNumbers(index), ValueFormatter.FormatValue(extreme, valueFormat),
                    ValueFormatter.FormatValue(g, valueFormat), ValueFormatter.FormatValue(prob, valueFormat), If(prob < alpha, "Yes", "No")}, HeData)
                ' rest takes the count for the rowNumbers call, so any change GrubbsUpdate makes
                ' to its count reaches n only once, through the values call. Both arrays lose the
                ' same index, which keeps rowNumbers aligned with values.
                Dim rest As Integer = n
                OutlierTestsSubs.GrubbsUpdate(rest, rowNumbers, index)
                OutlierTestsSubs.GrubbsUpdate(n, values, index)
            Next [step]
            ReportPrinter.WriteBlankLine(HeData)
            ReportPrinter.WriteCells("Alpha", 0, alpha, 0, HeData)
            ReportPrinter.WriteSectionBreaks(HeData)
        Next v
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
