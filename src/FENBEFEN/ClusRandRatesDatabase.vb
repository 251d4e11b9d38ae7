Imports Reporting

Namespace FENBEFEN

''' <summary>
''' Cluster-randomized trial of rates (procedure 426): the events (cell 1) over the exposure (cell
''' 6, person-time) in clusters (cell 3) of two groups (cell 2), read as the trial of means reads
''' them (ClusRandMeansDatabase.ReadTrial). It reports each group's clusters, events, exposure and
''' rate, the mean of its cluster rates and Hayes and Bennett's coefficient of variation between
''' clusters (k^2 = (s^2 - mean rate x mean of 1 / exposure) / mean rate^2, s^2 the variance of the
''' cluster rates), the rate ratio, and the t tests of the cluster rates at the confidence level of
''' cell 4.
''' </summary>
Friend NotInheritable Class ClusRandRatesDatabase

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub RunReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim groups() As String = Nothing
        Dim arms() As List(Of ClusRandMeansDatabase.ClusterSum) = Nothing
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, Labels)
        If Not ClusRandMeansDatabase.ReadTrial(cells, 6, groups, arms) Then Exit Sub
        Dim valueFormat As String = ValueFormatter.GetFormat(cells(5).Values(0), 0)
        Dim alpha As Double = 1 - MathHelper.ReadDouble(cells(4).Values(0)) / 100

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), ProcedureSteps.VariableName(SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))), "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Group", "Clusters", "Events", "Exposure", "Rate", "Mean cluster rate", "k"}, HeData)
        Dim rates(2) As Double
        For g As Integer = 1 To 2
            rates(g) = arms(g).Sum(Function(c) c.Sum) / arms(g).Sum(Function(c) c.Size)
            Dim clusterRates() As Double = arms(g).Select(Function(c) c.Sum / c.Size).ToArray()
            Dim mean As Double = clusterRates.Average()
            Dim variance As Double = clusterRates.Sum(Function(r) (r - mean) ^ 2) / (clusterRates.Length - 1)
            Dim k As Double = Math.Sqrt(Math.Max(0, variance - mean * arms(g).Average(Function(c) 1 / c.Size))) / mean
            ProcedureSteps.WriteCells(New Object() {groups(g), arms(g).Count, arms(g).Sum(Function(c) c.Sum), arms(g).Sum(Function(c) c.Size),
                ValueFormatter.FormatValue(rates(g), valueFormat), ValueFormatter.FormatValue(mean, valueFormat), ValueFormatter.FormatValue(k, valueFormat)}, HeData)
        Next
        ReportPrinter.WriteBlankLine(HeData)
        ReportPrinter.WriteCells("Rate ratio", 0, ValueFormatter.FormatValue(rates(1) / rates(2), valueFormat), 0, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        ClusRandMeansDatabase.WriteClusterTest("Cluster rates", arms, Function(c) c.Sum / c.Size, alpha, valueFormat, HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class

End Namespace
