Namespace Reporting
''' <summary>
''' Procedure 175: a binary diagnostic test of clustered units, each row a cluster (a subject)
''' with its counts (cells 1 to 4: units with the condition, of them testing positive, units
''' without it, of them testing negative). Sensitivity and specificity are the ratios of the
''' summed counts; their variance is the cluster-adjusted one of a ratio estimator (Obuchowski):
''' K / (K - 1) sum (x - p n)^2 / N^2 over the K clusters with units, its ratio to the binomial
''' variance the design effect; limits at the level of cell 5.
''' </summary>
Friend NotInheritable Class OriginRegressionReport

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim columns(4) As Integer
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.RefreshNames()
        For j As Integer = 1 To 4
            columns(j) = SpecParser.ReadFirstValue(0, CStr(cells(j).Values(0)))
            If columns(j) < 1 Then
                MsgBox(StringTable.GetString(1119044))
                Exit Sub
            End If
        Next j
        Dim alpha As Double = 1 - MathHelper.ReadDouble(cells(5).Values(0)) / 100
        Dim valueFormat As String = ValueFormatter.GetFormat(cells(6).Values(0), 0)
        Dim z As Double = Math.Abs(NormalDistribution.ComputeNormalQuantile(alpha / 2))

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "", "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"", "Clusters", "Units", "Correct", "Estimate", "Std Err", "LCL", "UCL", "Design effect"}, HeData)
        For Each measure As Integer In {1, 3}
            Dim units() As Double = Nothing
            Dim correct() As Double = Nothing
            Dim n As Integer = ProcedureSteps.ReadPairs(columns(measure), columns(measure + 1), units, correct)
            Dim totalUnits As Double = 0, totalCorrect As Double = 0, clusters As Double = 0
            For k As Integer = 1 To n
                totalUnits += units(k)
                totalCorrect += correct(k)
                If units(k) > 0 Then clusters += 1
            Next k
            Dim p As Double = totalCorrect / totalUnits
            Dim sumSquares As Double = 0
            For k As Integer = 1 To n
                If units(k) > 0 Then sumSquares += (correct(k) - p * units(k)) ^ 2
            Next k
            Dim se As Double = Math.Sqrt(clusters / (clusters - 1) * sumSquares) / totalUnits
            ProcedureSteps.WriteCells(New Object() {If(measure = 1, "Sensitivity", "Specificity"), clusters, totalUnits, totalCorrect,
                ValueFormatter.FormatValue(p, valueFormat), ValueFormatter.FormatValue(se, valueFormat),
                ValueFormatter.FormatValue(p - z * se, valueFormat), ValueFormatter.FormatValue(p + z * se, valueFormat),
                ValueFormatter.FormatValue(se * se / (p * (1 - p) / totalUnits), valueFormat)}, HeData)
        Next measure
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
