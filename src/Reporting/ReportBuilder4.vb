Namespace Reporting
''' <summary>
''' Procedure 4: one-way multivariate analysis of variance of the response variables (cell 1)
''' over the groups of the factor (cell 2), on the rows the filter allows with every value
''' present: the hypothesis (between-group) and error (within-group) cross-product matrices H and
''' E, Wilks' lambda, Pillai's trace, the Hotelling-Lawley trace and Roy's largest root of E^-1 H
''' with their F approximations (ProcedureSteps.WriteMultivariateTests), and each response's analysis of variance; decimals cell 3.
''' </summary>
Friend NotInheritable Class ReportBuilder4

    ''' <summary>
    ''' Filled from the procedure id; Labels(1) gives the report title.
    ''' </summary>
    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    ''' <summary>
    ''' Runs in a fixed order: read the lists, check the sizes, form T, E and H = T - E, then write.
    ''' Any exception goes to the Catch block, which ends the report.
    ''' </summary>
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim p, factorCount As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim factor() As Factors.FactorType = Nothing
        Dim cases As List(Of Double()) = Nothing
        Dim groups As List(Of Object) = Nothing
        Dim grandMeans() As Double = Nothing
        Try
            ValueTools.LoadLabels(procedureId, Labels)
            ' Both lists come back indexed from 1; only factor(1) is used as the grouping factor.
            CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, p, variables)
            CellWriter.ReadVariables(CStr(cells(2).Values(0)), 0, 0, factorCount, factor)
            If p < 1 Or factorCount < 1 Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            Dim varNos(p - 1) As Integer
            For k As Integer = 1 To p
                varNos(k - 1) = variables(k).Var.VarNo
            Next k
            ' Every number in the tables passes through this format, the probabilities included.
            Dim valueFormat As String = ValueFormatter.GetFormat(cells(3).Values(0), 0)
            ' ReadCases returns the number of rows kept and fills cases and groups in step, one
            ' entry per row.
            Dim total As Integer = ProcedureSteps.ReadCases(varNos, factor(1).Var.VarNo, cases, groups)
            Dim levels As List(Of String) = groups.Select(Function(v) CStr(v)).Distinct().ToList()
            ' q is the hypothesis degrees of freedom and errorDf the error ones; with 3 groups and
            ' 10 rows, q = 2 and errorDf = 7. With fewer error degrees of freedom than responses E
            ' would be singular, so the run stops there.
            Dim q As Integer = levels.Count - 1
            Dim errorDf As Integer = total - levels.Count
            If q < 1 Or errorDf < p Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            ' CrossProducts over all rows gives T; summing it over each group gives E, and H = T -
            ' E leaves the between-group part.
            Dim t = ProcedureSteps.CrossProducts(cases, p, grandMeans)
            Dim e = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(p, p)
            Dim groupMeans(q)() As Double, counts(q) As Integer
            For i As Integer = 0 To q
                Dim level As String = levels(i)
                ' The lambda reads this iteration's level and the row index, pairing each case
                ' with its group value.
                Dim members = cases.Where(Function(c, row) CStr(groups(row)) = level).ToList()
                counts(i) = members.Count
                e += ProcedureSteps.CrossProducts(members, p, groupMeans(i))
            Next i
            Dim h = t - e

            ProcedureSteps.BeginReport(panel, HeData, Rulers)
            ProcedureSteps.WriteTitle(Labels(1), "Multivariate analysis of variance", ProcedureSteps.VariableName(factor(1).Var.VarNo), HeData, Rulers)
            ProcedureSteps.WriteHeading(New Object() {"Group", "N"}.Concat(varNos.Select(Function(v) CObj(ProcedureSteps.VariableName(v)))).ToArray(), HeData)
            For i As Integer = 0 To q
                ProcedureSteps.WriteCells(New Object() {levels(i), counts(i)}.Concat(groupMeans(i).Select(Function(v) CObj(ValueFormatter.FormatValue(v, valueFormat)))).ToArray(), HeData)
            Next i
            ReportPrinter.WriteBlankLine(HeData)
            ProcedureSteps.WriteHeading(New Object() {"Effect", "Test", "Value", "F", "DF1", "DF2", "Prob"}, HeData)
            ProcedureSteps.WriteMultivariateTests(ProcedureSteps.VariableName(factor(1).Var.VarNo), h, e, q, errorDf, valueFormat, HeData)
            ReportPrinter.WriteBlankLine(HeData)
            ProcedureSteps.WriteHeading(New Object() {"Response", "Source", "DF", "Sum of Squares", "Mean Square", "F", "Prob"}, HeData)
            For k As Integer = 0 To p - 1
                ' Each response's F uses only the diagonal of H and E: with h = 12, q = 2, e = 35
                ' and errorDf = 7, F = 6 / 5 = 1.2.
                Dim f As Double = h(k, k) / q / (e(k, k) / errorDf)
                ProcedureSteps.WriteCells(New Object() {ProcedureSteps.VariableName(varNos(k)), "Between", q, ValueFormatter.FormatValue(h(k, k), valueFormat), ValueFormatter.FormatValue(h(k, k) / q, valueFormat),
                    ValueFormatter.FormatValue(f, valueFormat), ValueFormatter.FormatValue(1 - NormalDistribution.FCdf(f, q, errorDf), valueFormat)}, HeData)
                ' The Within row stops after the mean square, leaving F and Prob empty.
                ProcedureSteps.WriteCells(New Object() {"", "Within", errorDf, ValueFormatter.FormatValue(e(k, k), valueFormat), ValueFormatter.FormatValue(e(k, k) / errorDf, valueFormat)}, HeData)
            Next k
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
