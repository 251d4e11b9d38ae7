Namespace Reporting
''' <summary>
''' Procedure 50, item response analysis: the items (cell 1) of the rows the filter allows with
''' every item present, each row's score the sum of its items (stored in the column of cell 19).
''' The rows are split into the number of score groups in cell 5 (by rank, as evenly as ties
''' allow; one group a score when no number is given). Check box 10 prints each item's mean,
''' standard deviation and correlation with the total of the other items; 11 each item's
''' responses as percents of the rows of each score group.
''' </summary>
Friend NotInheritable Class FitEngine

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub RunFit(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim count, outputCount As Integer
        Dim items() As Factors.FactorType = Nothing
        Dim output() As Factors.FactorType = Nothing
        Dim cases As List(Of Double()) = Nothing
        Dim unused As List(Of Object) = Nothing
        Try
            ValueTools.LoadLabels(procedureId, Labels)
            CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, items)
            If count < 2 Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            Dim varNos() As Integer = items.Skip(1).Take(count).Select(Function(f) f.Var.VarNo).ToArray()
            Dim rowNumbers As New List(Of Integer)
            Dim n As Integer = ProcedureSteps.ReadCases(varNos, 0, cases, unused, rowNumbers)
            If n < 2 Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            Dim scores() As Double = cases.Select(Function(c) c.Sum()).ToArray()

            ' Score groups: rows ranked by score, cut into equal shares, a tie kept in one group.
            Dim groupCount As Integer = CInt(Math.Max(MathHelper.ReadDouble(cells(5).Values(0)), 0))
            Dim distinct As List(Of Double) = scores.Distinct().OrderBy(Function(s) s).ToList()
            Dim groupOf As New Dictionary(Of Double, Integer)
            If groupCount < 2 Then
                groupCount = distinct.Count
                For k As Integer = 0 To distinct.Count - 1
                    groupOf(distinct(k)) = k
                Next k
            Else
                Dim below As Integer = 0
                For Each score As Double In distinct
                    groupOf(score) = Math.Min(below * groupCount \ n, groupCount - 1)
                    below += scores.Count(Function(s) s = score)
                Next score
            End If
            Dim groups() As Integer = scores.Select(Function(s) groupOf(s)).ToArray()

            Dim columns(1, 1) As Integer
            Dim counts(1) As Integer
            CellWriter.ReadVariables(CStr(cells(19).Values(0)), 0, 0, outputCount, output)
            If outputCount > 0 Then
                counts(1) = 1
                columns(1, 1) = output(1).Var.VarNo
                For r As Integer = 0 To n - 1
                    CellWriter.WriteStorageValue(scores(r), 1, 1, rowNumbers(r), counts, columns)
                Next r
            End If

            ProcedureSteps.BeginReport(panel, HeData, Rulers)
            If CInt(cells(10).Values(0)) <> 0 Then
                ProcedureSteps.WriteTitle(Labels(1), "Item statistics", "", HeData, Rulers)
                ProcedureSteps.WriteHeading(New Object() {"Item", "Count", "Mean", "Std Dev", "Item-Rest R"}, HeData)
                For j As Integer = 0 To count - 1
                    Dim item As Integer = j
                    Dim values() As Double = cases.Select(Function(c) c(item)).ToArray()
                    Dim rest() As Double = cases.Select(Function(c) c.Sum() - c(item)).ToArray()
                    ProcedureSteps.WriteCells(New Object() {ProcedureSteps.VariableName(varNos(j)), n, values.Average(),
                        MathNet.Numerics.Statistics.Statistics.StandardDeviation(values), MathNet.Numerics.Statistics.Correlation.Pearson(values, rest)}, HeData)
                Next j
                ReportPrinter.WriteBlankLine(HeData)
            End If
            If CInt(cells(11).Values(0)) <> 0 Then
                Dim groupSizes() As Integer = Enumerable.Range(0, groupCount).Select(Function(g) groups.Count(Function(x) x = g)).ToArray()
                For j As Integer = 0 To count - 1
                    Dim item As Integer = j
                    ' A row holds nine cells: the groups go eight to a table.
                    For first As Integer = 0 To groupCount - 1 Step 8
                        Dim shown() As Integer = Enumerable.Range(first, Math.Min(8, groupCount - first)).ToArray()
                        ProcedureSteps.WriteTitle(Labels(1), "Responses by score group", ProcedureSteps.VariableName(varNos(j)), HeData, Rulers)
                        ReportPrinter.ApplyFormatting(HeData, 1, 1)
                        ReportPrinter.WriteSectionTitle("Responses by score group " & ProcedureSteps.VariableName(varNos(j)), 0, HeData)
                        ProcedureSteps.WriteHeading(New Object() {"Response"}.Concat(shown.Select(Function(g) CObj("Group " & (g + 1)))).ToArray(), HeData)
                        For Each response As Double In cases.Select(Function(c) c(item)).Distinct().OrderBy(Function(v) v)
                            Dim value As Double = response
                            ProcedureSteps.WriteCells(New Object() {value}.Concat(shown.Select(Function(g) CObj(100.0# * Enumerable.Range(0, n).Count(Function(r) groups(r) = g AndAlso cases(r)(item) = value) / Math.Max(groupSizes(g), 1)))).ToArray(), HeData)
                        Next response
                        ProcedureSteps.WriteCells(New Object() {"N"}.Concat(shown.Select(Function(g) CObj(groupSizes(g)))).ToArray(), HeData)
                        ReportPrinter.WriteBlankLine(HeData)
                    Next first
                Next j
            End If
            ReportPrinter.WriteSectionBreaks(HeData)
            ProcedureSteps.EndReport(panel, HeData)
        Catch
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ReportPrinter.RefreshPageDisplay(True)
        End Try
    End Sub

End Class
End Namespace
