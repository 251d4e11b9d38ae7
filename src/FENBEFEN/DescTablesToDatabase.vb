Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 397: the descriptive statistics summary list, one row a variable of the panel
''' (cell 1): count, mean, standard deviation, minimum, quartiles and median
''' (Medians.PercentileValue by the method of cell 2) and maximum.
''' </summary>
Friend NotInheritable Class DescTablesToDatabase

    ''' <summary>
    ''' Filled by ValueTools.LoadLabels for the procedure; Labels(1) titles the report.
    ''' </summary>
    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildTables(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim values() As Double = Nothing
        ' Any runtime error below jumps to Failed, skipping the rest of the report.
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
        ' With no variable in cell 1 the user gets a message and no report is begun.
        If count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim method As Integer = CInt(MathHelper.ReadDouble(cells(2).Values(0)))
        Dim valueFormat As String = ValueFormatter.GetFormat(cells(3).Values(0), 0)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "", "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Variable", "N", "Mean", "Std Dev", "Minimum", "Q1", "Median", "Q3", "Maximum"}, HeData)
        For v As Integer = 1 To count
            Dim n As Integer = ProcedureSteps.ReadSample(variables(v).Var.VarNo, values)
            ' The minimum and maximum are read as values(1) and values(n), and the percentiles
            ' from the same array, so they rely on this sort.
            ArraySorter.Sort(n, values)
            Dim sample As New Boundaries.MeanType
            sample.N = n
            ' The mean is summed as values(k)/n; for 2, 4, 6 that gives 2/3 + 4/3 + 6/3 = 4.
            For k As Integer = 1 To n
                sample.Mean += values(k) / n
            Next k
            For k As Integer = 1 To n
                sample.SumSquares += (values(k) - sample.Mean) ^ 2
            Next k
            ' Sample deviation with n - 1; for 2, 4, 6 SumSquares is 8, so sqrt(8 / 2) = 2. With
            ' one value StdDev keeps its initial value.
            If n > 1 Then sample.StdDev = Math.Sqrt(sample.SumSquares / (n - 1))
            Dim row As New List(Of Object) From {ProcedureSteps.VariableName(variables(v).Var.VarNo), n}
            ' An empty sample writes only the name and a count of 0, so values(1) and values(n)
            ' are never read for it.
            If n > 0 Then
                For Each statistic As Double In {sample.Mean, sample.StdDev, values(1),
                        Medians.PercentileValue(method, 0.25, n, values), Medians.PercentileValue(method, 0.5, n, values), Medians.PercentileValue(method, 0.75, n, values), values(n)}
                    row.Add(ValueFormatter.FormatValue(statistic, valueFormat))
                Next statistic
            End If
            ProcedureSteps.WriteCells(row.ToArray(), HeData)
        Next v
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

' Resets the cursor, reports the error and refreshes the page display.
Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
