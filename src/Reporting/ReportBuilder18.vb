Namespace Reporting
''' <summary>
''' Procedure 154: Hotelling's two-sample T-squared test that two groups (the first two values of
''' the group variable, cell 2) have the same means of the variables (cell 1): the rows the filter
''' allows with every variable and the group present, the pooled covariance S, T2 = n1 n2 / (n1 +
''' n2) d' S^-1 d and F = (n1 + n2 - p - 1) T2 / (p (n1 + n2 - 2)) on p and n1 + n2 - p - 1
''' degrees of freedom; decimals cell 3.
''' </summary>
Friend NotInheritable Class ReportBuilder18

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim count, groupCount As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim groupVariable() As Factors.FactorType = Nothing
        Dim cases As List(Of Double()) = Nothing
        Dim groups As List(Of Object) = Nothing
        Dim means1() As Double = Nothing, means2() As Double = Nothing
        Try
            ValueTools.LoadLabels(procedureId, Labels)
            CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
            CellWriter.ReadVariables(CStr(cells(2).Values(0)), 0, 0, groupCount, groupVariable)
            ' A missing variable list or group variable exits here, before the 1-based lookups
            ' variables(1) and groupVariable(1) below.
            If count < 1 Or groupCount < 1 Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            ' Variables are read from index 1 to count, while varNos is 0-based, so variable k
            ' lands at k - 1.
            Dim varNos(count - 1) As Integer
            For k As Integer = 1 To count
                varNos(k - 1) = variables(k).Var.VarNo
            Next k
            Dim valueFormat As String = ValueFormatter.GetFormat(cells(3).Values(0), 0)
            ProcedureSteps.ReadCases(varNos, groupVariable(1).Var.VarNo, cases, groups)
            ' The levels are the first two distinct group values in case order, compared as text.
            ' For example, groups A, B, A, C give A and B, and the C rows join neither sample.
            Dim levels As List(Of String) = groups.Select(Function(g) CStr(g)).Distinct().Take(2).ToList()
            Dim first = cases.Where(Function(c, i) CStr(groups(i)) = levels(0)).ToList()
            ' The Count check stops levels(1) from being read when only one level exists. In that
            ' case second is empty and n2 = 0 is caught below.
            Dim second = cases.Where(Function(c, i) levels.Count > 1 AndAlso CStr(groups(i)) = levels(1)).ToList()
            Dim n1 As Integer = first.Count, n2 As Integer = second.Count
            ' The test requires n1 + n2 - 2 to be at least p, which also makes df2 = n1 + n2 - p -
            ' 1 at least 1. For example, p = 3, n1 = 2 and n2 = 3 just pass, giving df2 = 1.
            If n1 + n2 - 2 < count Or n2 = 0 Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            ' CrossProducts fills means1 and means2 as it runs. The two matrices it returns are
            ' summed and divided by n1 + n2 - 2.
            Dim pooled = (ProcedureSteps.CrossProducts(first, count, means1) + ProcedureSteps.CrossProducts(second, count, means2)) / (n1 + n2 - 2)
            Dim difference = MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.Dense(count, Function(k) means1(k) - means2(k))
            ' Solve yields S^-1 d without forming the inverse. For example, n1 = 10 and n2 = 15
            ' scale the quadratic form by 150 / 25 = 6.
            Dim t2 As Double = n1 * n2 / CDbl(n1 + n2) * difference.DotProduct(pooled.Solve(difference))
            Dim df2 As Integer = n1 + n2 - count - 1
            ' For example, p = 2, n1 = 10 and n2 = 15 give df2 = 22 and F = 22 T2 / 46.
            Dim f As Double = df2 * t2 / (count * (n1 + n2 - 2))

            ProcedureSteps.BeginReport(panel, HeData, Rulers)
            ProcedureSteps.WriteTitle(Labels(1), "Two-sample Hotelling T-squared", ProcedureSteps.VariableName(groupVariable(1).Var.VarNo), HeData, Rulers)
            ProcedureSteps.WriteHeading(New Object() {"Variable", "Mean " & levels(0), "Mean " & levels(1), "Difference", "Pooled SD"}, HeData)
            For k As Integer = 0 To count - 1
                ProcedureSteps.WriteCells(New Object() {ProcedureSteps.VariableName(varNos(k)), ValueFormatter.FormatValue(means1(k), valueFormat), ValueFormatter.FormatValue(means2(k), valueFormat),
                    ValueFormatter.FormatValue(difference(k), valueFormat), ValueFormatter.FormatValue(Math.Sqrt(pooled(k, k)), valueFormat)}, HeData)
            Next k
            ProcedureSteps.WriteCells(New Object() {"N", n1, n2}, HeData)
            ReportPrinter.WriteBlankLine(HeData)
            ProcedureSteps.WriteHeading(New Object() {"", "T-squared", "F", "DF1", "DF2", "Prob"}, HeData)
            ' Prob is the upper tail, 1 minus the F distribution's CDF at F.
            ProcedureSteps.WriteCells(New Object() {"Hotelling", ValueFormatter.FormatValue(t2, valueFormat), ValueFormatter.FormatValue(f, valueFormat), count, df2,
                ValueFormatter.FormatValue(1 - NormalDistribution.FCdf(f, count, df2), valueFormat)}, HeData)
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
