Namespace Reporting
''' <summary>
''' Procedure 47: Box's M test that the groups of the group variable (cell 1) have equal
''' covariance matrices of the variables (cell 2), on the rows the filter allows with every value
''' present: M = (N - g) ln|S| - sum (ni - 1) ln|Si| with the pooled S, its chi-square and F
''' approximations (Box's scale factors). Check boxes 6-9 print the groups' counts and means,
''' each group's covariance matrix, the pooled matrix and the test.
''' </summary>
Friend NotInheritable Class ReportBuilder30

    ''' <summary>
    ''' Filled by ValueTools.LoadLabels from the procedure id; only Labels(1), the title, is read
    ''' here.
    ''' </summary>
    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    ''' <summary>
    ''' Runs in a fixed order: read both variable lists, gather the rows, build each group's and the
    ''' pooled matrix, compute M, then write the chosen sections. Any exception anywhere lands in
    ''' the Catch block and ends the report.
    ''' </summary>
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim count, groupCount As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim groupVariable() As Factors.FactorType = Nothing
        Dim cases As List(Of Double()) = Nothing
        Dim groups As List(Of Object) = Nothing
        Try
            ValueTools.LoadLabels(procedureId, Labels)
            ' ReadVariables fills the count and a list indexed from 1, which is why
            ' groupVariable(1) and variables(k) from k = 1 are read; only the first group variable
            ' is used.
            CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, groupCount, groupVariable)
            CellWriter.ReadVariables(CStr(cells(2).Values(0)), 0, 0, count, variables)
            If count < 1 Or groupCount < 1 Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            ' varNos is indexed from 0 for ReadCases, while names is indexed from 1 to match the
            ' one-based matrices given to WriteMatrix, leaving names(0) unset.
            Dim varNos(count - 1) As Integer
            Dim names(count) As String
            For k As Integer = 1 To count
                varNos(k - 1) = variables(k).Var.VarNo
                names(k) = ProcedureSteps.VariableName(varNos(k - 1))
            Next k
            ' cases and groups come back in step, one entry per row, and the indexed Where below
            ' relies on groups(r) labelling cases(r).
            ProcedureSteps.ReadCases(varNos, groupVariable(1).Var.VarNo, cases, groups)
            Dim levels As List(Of String) = groups.Select(Function(v) CStr(v)).Distinct().ToList()
            Dim g As Integer = levels.Count
            Dim n(g - 1) As Integer
            Dim means(g - 1)() As Double
            Dim covariances(g - 1) As MathNet.Numerics.LinearAlgebra.Matrix(Of Double)
            Dim pooled = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(count, count)
            For i As Integer = 0 To g - 1
                Dim level As String = levels(i)
                Dim members = cases.Where(Function(c, r) CStr(groups(r)) = level).ToList()
                n(i) = members.Count
                ' CrossProducts returns the group's cross-product matrix and fills means(i); that
                ' matrix is added into pooled and kept as the group's until both are divided
                ' below.
                Dim sums = ProcedureSteps.CrossProducts(members, count, means(i))
                pooled += sums
                covariances(i) = sums
            Next i
            Dim total As Integer = n.Sum()
            ' Every group must have more rows than there are variables, or its covariance matrix
            ' is singular and its log-determinant is minus infinity; with 3 variables each group
            ' needs 4 or more rows. This also keeps n(i) - 1 and total - g above zero for the
            ' divisions below.
            If g < 2 Or n.Min() <= count Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            pooled /= total - g
            For i As Integer = 0 To g - 1
                covariances(i) /= n(i) - 1
            Next i
            ' For example, two variables and groups of 10 and 12 rows give total - g = 20, so M
            ' starts as 20 ln|S| and then loses 9 ln|S1| and 11 ln|S2|.
            Dim m As Double = (total - g) * Math.Log(pooled.Determinant())
            Dim inverses, squares As Double
            For i As Integer = 0 To g - 1
                m -= (n(i) - 1) * Math.Log(covariances(i).Determinant())
                ' inverses and squares start at 0 and collect the sums of 1/(ni - 1) and 1/(ni -
                ' 1)^2 that Box's scale factors need.
                inverses += 1.0# / (n(i) - 1)
                squares += 1.0# / (n(i) - 1) ^ 2
            Next i
            ' In the example, inverses = 1/9 + 1/11 = 0.2020, less 1/20 gives 0.1520, times 13/18
            ' gives c1 = 0.1098; df1 below is 2*3*1/2 = 3.
            Dim c1 As Double = (inverses - 1.0# / (total - g)) * (2 * count ^ 2 + 3 * count - 1) / (6.0# * (count + 1) * (g - 1))
            Dim c2 As Double = (squares - 1.0# / (total - g) ^ 2) * (count - 1) * (count + 2) / (6.0# * (g - 1))
            Dim df1 As Double = count * (count + 1) * (g - 1) / 2.0#
            Dim df2, f As Double
            ' The sign of c2 - c1^2 picks which of Box's two F approximations applies, so that df2
            ' comes out positive.
            If c2 > c1 ^ 2 Then
                df2 = (df1 + 2) / (c2 - c1 ^ 2)
                f = m / (df1 / (1 - c1 - df1 / df2))
            Else
                df2 = (df1 + 2) / (c1 ^ 2 - c2)
                Dim scale As Double = df2 / (1 - c1 + 2 / df2)
                f = df2 * m / (df1 * (scale - m))
            End If
            Dim chiSquare As Double = m * (1 - c1)

            ProcedureSteps.BeginReport(panel, HeData, Rulers)
            If CInt(cells(6).Values(0)) <> 0 Then
                ProcedureSteps.WriteTitle(Labels(1), "Group means", ProcedureSteps.VariableName(groupVariable(1).Var.VarNo), HeData, Rulers)
                For i As Integer = 0 To g - 1
                    ProcedureSteps.WriteCells(New Object() {levels(i), n(i)}.Concat(means(i).Cast(Of Object)).ToArray(), HeData)
                Next i
                ReportPrinter.WriteBlankLine(HeData)
            End If
            If CInt(cells(7).Values(0)) <> 0 Then
                For i As Integer = 0 To g - 1
                    ProcedureSteps.WriteMatrix("Covariance matrix of group " & levels(i), names, names, ProcedureSteps.OneBased(covariances(i)), HeData, Rulers)
                Next i
            End If
            If CInt(cells(8).Values(0)) <> 0 Then ProcedureSteps.WriteMatrix("Pooled covariance matrix", names, names, ProcedureSteps.OneBased(pooled), HeData, Rulers)
            If CInt(cells(9).Values(0)) <> 0 Then
                ProcedureSteps.WriteTitle(Labels(1), "Box's M test", "", HeData, Rulers)
                ProcedureSteps.WriteHeading(New Object() {"", "M", "Statistic", "DF1", "DF2", "Prob"}, HeData)
                ' Probabilities are upper tails, one minus the distribution function at the
                ' statistic; the chi-square row leaves DF2 blank.
                ProcedureSteps.WriteCells(New Object() {"F", m, f, df1, df2, 1 - NormalDistribution.FCdf(f, df1, df2)}, HeData)
                ProcedureSteps.WriteCells(New Object() {"Chi-square", m, chiSquare, df1, "", 1 - NormalDistribution.ChiSquareCdf(chiSquare, df1)}, HeData)
                ReportPrinter.WriteBlankLine(HeData)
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
