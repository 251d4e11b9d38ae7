Namespace Reporting
''' <summary>
''' Procedure 155: Hotelling's one-sample T-squared test that the means of the variables (cell 1)
''' are the hypothesized means (cell 2, one number a variable, 0 where none is given): the rows
''' the filter allows with every variable present, T2 = n (m - m0)' S^-1 (m - m0) and
''' F = (n - p) T2 / (p (n - 1)) on p and n - p degrees of freedom; decimals cell 3.
''' </summary>
Friend NotInheritable Class T2Reporter

    Private Labels() As String
    ''' <summary>
    ''' The report state that BeginReport sets up, which each Write call extends and EndReport hands
    ''' to the panel.
    ''' </summary>
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub Build(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim cases As List(Of Double()) = Nothing
        Dim groups As List(Of Object) = Nothing
        Dim means() As Double = Nothing
        Try
            ValueTools.LoadLabels(procedureId, Labels)
            ' ReadVariables fills variables from index 1 and sets count to the number read, so
            ' variables(1 To count) are used below.
            CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
            If count < 1 Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            Dim varNos(count - 1) As Integer
            For k As Integer = 1 To count
                varNos(k - 1) = variables(k).Var.VarNo
            Next k
            ' Numbers are split on spaces with empty entries dropped, so the k-th number is the
            ' hypothesized mean of the k-th variable.
            Dim hypothesis() As String = CStr(cells(2).Values(0)).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim valueFormat As String = ValueFormatter.GetFormat(cells(3).Values(0), 0)
            Dim n As Integer = ProcedureSteps.ReadCases(varNos, 0, cases, groups)
            ' n must exceed p, so that n - p degrees of freedom are positive and S can be
            ' inverted. Three variables need at least four complete rows.
            If n <= count Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            ' CrossProducts fills means. Dividing its matrix by n - 1 gives the sample covariance
            ' S.
            Dim covariance = ProcedureSteps.CrossProducts(cases, count, means) / (n - 1)
            ' A missing or non-numeric entry counts as 0. With "5 x" and three variables, m0 = (5,
            ' 0, 0).
            Dim difference = MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.Dense(count, Function(k) means(k) - If(k < hypothesis.Length AndAlso IsNumeric(hypothesis(k)), CDbl(hypothesis(k)), 0.0#))
            ' Solve gives S^-1 d without forming the inverse. The dot product with d then gives
            ' the quadratic form.
            Dim t2 As Double = n * difference.DotProduct(covariance.Solve(difference))
            ' With n = 10, p = 2 and T2 = 9, F = 8 * 9 / (2 * 9) = 4 on 2 and 8 degrees of
            ' freedom.
            Dim f As Double = (n - count) * t2 / (count * (n - 1))

            ProcedureSteps.BeginReport(panel, HeData, Rulers)
            ProcedureSteps.WriteTitle(Labels(1), "One-sample Hotelling T-squared", "", HeData, Rulers)
            ProcedureSteps.WriteHeading(New Object() {"Variable", "N", "Mean", "Std Dev", "H0 Mean", "Difference"}, HeData)
            For k As Integer = 0 To count - 1
                ' The standard deviation is the square root of the diagonal of S. The H0 mean is
                ' recovered as mean minus difference.
                ProcedureSteps.WriteCells(New Object() {ProcedureSteps.VariableName(varNos(k)), n, ValueFormatter.FormatValue(means(k), valueFormat),
                    ValueFormatter.FormatValue(Math.Sqrt(covariance(k, k)), valueFormat), ValueFormatter.FormatValue(means(k) - difference(k), valueFormat), ValueFormatter.FormatValue(difference(k), valueFormat)}, HeData)
            Next k
            ReportPrinter.WriteBlankLine(HeData)
            ProcedureSteps.WriteHeading(New Object() {"", "T-squared", "F", "DF1", "DF2", "Prob"}, HeData)
            ' Prob is the upper tail, 1 - FCdf, of F.
            ProcedureSteps.WriteCells(New Object() {"Hotelling", ValueFormatter.FormatValue(t2, valueFormat), ValueFormatter.FormatValue(f, valueFormat), count, n - count,
                ValueFormatter.FormatValue(1 - NormalDistribution.FCdf(f, count, n - count), valueFormat)}, HeData)
            ReportPrinter.WriteSectionBreaks(HeData)
            ProcedureSteps.EndReport(panel, HeData)
        Catch
            ' Any failure restores the cursor, shows the error and refreshes the page without
            ' ending the report.
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ReportPrinter.RefreshPageDisplay(True)
        End Try
    End Sub

End Class
End Namespace
