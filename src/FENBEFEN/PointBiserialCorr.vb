Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 303: the point-biserial correlation of each numeric variable (cell 1) with a
''' dichotomous variable (cell 2): the Pearson correlation of the variable with the two-valued
''' one, the means of its two groups (the lower value first), and the t test of the correlation
''' on n - 2 degrees of freedom, which is the pooled two-sample t test of the group means.
''' </summary>
Friend NotInheritable Class PointBiserialCorr

    Private Labels() As String
    ''' <summary>
    ''' HeData and Rulers carry the report's layout state from BeginReport through the title,
    ''' heading and cell writes to EndReport, so the calls must keep that order.
    ''' </summary>
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub Calculate(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim y() As Double = Nothing
        Dim x() As Double = Nothing
        ' Any runtime error jumps to Failed, which resets the cursor and shows an error without
        ' calling EndReport.
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
        Dim dichotomous As Integer = SpecParser.ReadFirstValue(0, CStr(cells(2).Values(0)))
        ' Stops with a message before any report is begun when no variables were read or no
        ' dichotomous variable was given.
        If count < 1 Or dichotomous < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim valueFormat As String = ValueFormatter.GetFormat(cells(3).Values(0), 0)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), ProcedureSteps.VariableName(dichotomous), "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Variable", "N", "Mean 0", "Mean 1", "r", "T", "DF", "Prob"}, HeData)
        For v As Integer = 1 To count
            Dim n As Integer = ProcedureSteps.ReadPairs(variables(v).Var.VarNo, dichotomous, y, x)
            ' Group 0 is every case equal to the smallest x, and group 1 is every other value. For
            ' example, x = 2, 5, 2 gives groups 0, 1, 0.
            Dim low As Double = Double.MaxValue
            For k As Integer = 1 To n
                low = Math.Min(low, x(k))
            Next k
            Dim sum(1), counts(1) As Double
            Dim meanX As Double = 0, meanY As Double = 0, sxx As Double = 0, syy As Double = 0, sxy As Double = 0
            For k As Integer = 1 To n
                Dim g As Integer = If(x(k) = low, 0, 1)
                sum(g) += y(k)
                counts(g) += 1
                ' The means are built by adding x/n per case. The loop body runs only when n is at
                ' least 1, so n is never zero here.
                meanX += x(k) / n
                meanY += y(k) / n
            Next k
            For k As Integer = 1 To n
                sxx += (x(k) - meanX) ^ 2
                syy += (y(k) - meanY) ^ 2
                sxy += (x(k) - meanX) * (y(k) - meanY)
            Next k
            ' These stay missing when either variable has no spread, such as when all cases fall
            ' in one group.
            Dim r As Double = CellWriter.MissingValue
            Dim t As Double = CellWriter.MissingValue
            Dim prob As Double = CellWriter.MissingValue
            If sxx > 0 And syy > 0 Then
                r = sxy / Math.Sqrt(sxx * syy)
                ' |r| = 1 is skipped because 1 - r² would be zero. For example, r = 0.5 with n =
                ' 14 gives t = 0.5·√(12/0.75) = 2, and prob doubles the lower tail at -|t|.
                If n > 2 And Math.Abs(r) < 1 Then
                    t = r * Math.Sqrt((n - 2) / (1 - r * r))
                    prob = 2 * NormalDistribution.Tdist(-Math.Abs(t), n - 2)
                End If
            End If
            ' An empty group prints a missing mean. DF prints as n - 2 even when t is missing.
            ProcedureSteps.WriteCells(New Object() {ProcedureSteps.VariableName(variables(v).Var.VarNo), n,
                ValueFormatter.FormatValue(If(counts(0) > 0, sum(0) / counts(0), CellWriter.MissingValue), valueFormat),
                ValueFormatter.FormatValue(If(counts(1) > 0, sum(1) / counts(1), CellWriter.MissingValue), valueFormat),
                ValueFormatter.FormatValue(r, valueFormat), ValueFormatter.FormatValue(t, valueFormat), n - 2,
                ValueFormatter.FormatValue(prob, valueFormat)}, HeData)
        Next v
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
