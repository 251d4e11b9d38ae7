Imports Reporting

Namespace FENBEFEN

''' <summary>
''' Cluster-randomized trial of proportions (procedure 425): the responses (cell 1, 1 an event) of
''' subjects in clusters (cell 3) of two groups (cell 2), read as the trial of means reads them
''' (ClusRandMeansDatabase.ReadTrial). It reports each group's clusters, subjects, events and
''' proportion, the intracluster correlation and design effect, Donner and Klar's adjusted
''' chi-square (each group's term divided by its variance inflation 1 + (m - 1) ICC) with the
''' difference of the proportions and its limits at the confidence level of cell 4, and the t
''' tests of the cluster proportions.
''' </summary>
Friend NotInheritable Class ClusRandPropsDatabase

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub RunReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim groups() As String = Nothing
        Dim arms() As List(Of ClusRandMeansDatabase.ClusterSum) = Nothing
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, Labels)
        If Not ClusRandMeansDatabase.ReadTrial(cells, 0, groups, arms, True) Then Exit Sub
        Dim valueFormat As String = ValueFormatter.GetFormat(cells(5).Values(0), 0)
        Dim alpha As Double = 1 - MathHelper.ReadDouble(cells(4).Values(0)) / 100

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), ProcedureSteps.VariableName(SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))), "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Group", "Clusters", "Subjects", "Events", "Proportion"}, HeData)
        Dim n(2), p(2), inflation(2) As Double
        For g As Integer = 1 To 2
            n(g) = arms(g).Sum(Function(c) c.Size)
            p(g) = arms(g).Sum(Function(c) c.Sum) / n(g)
            ProcedureSteps.WriteCells(New Object() {groups(g), arms(g).Count, n(g), arms(g).Sum(Function(c) c.Sum), ValueFormatter.FormatValue(p(g), valueFormat)}, HeData)
        Next
        ReportPrinter.WriteBlankLine(HeData)
        Dim icc As Double = ClusRandMeansDatabase.WriteCorrelation(arms, valueFormat, HeData)
        Dim pooled As Double = (p(1) * n(1) + p(2) * n(2)) / (n(1) + n(2))
        Dim chiSquare, variance As Double
        For g As Integer = 1 To 2
            inflation(g) = 1 + (arms(g).Sum(Function(c) c.Size * c.Size) / n(g) - 1) * icc
            chiSquare += n(g) * (p(g) - pooled) ^ 2 / (inflation(g) * pooled * (1 - pooled))
            variance += p(g) * (1 - p(g)) * inflation(g) / n(g)
        Next
        Dim z As Double = MathNet.Numerics.Distributions.Normal.InvCDF(0, 1, 1 - alpha / 2)
        ProcedureSteps.WriteHeading(New Object() {"Adjusted chi-square", "DF", "Prob", "Diff", "Std Err", "LCL", "UCL"}, HeData)
        ProcedureSteps.WriteCells(New Object() {ValueFormatter.FormatValue(chiSquare, valueFormat), 1, ValueFormatter.FormatValue(1 - MathNet.Numerics.Distributions.ChiSquared.CDF(1, chiSquare), valueFormat),
            ValueFormatter.FormatValue(p(1) - p(2), valueFormat), ValueFormatter.FormatValue(Math.Sqrt(variance), valueFormat),
            ValueFormatter.FormatValue(p(1) - p(2) - z * Math.Sqrt(variance), valueFormat), ValueFormatter.FormatValue(p(1) - p(2) + z * Math.Sqrt(variance), valueFormat)}, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        ClusRandMeansDatabase.WriteClusterTest("Cluster proportions", arms, Function(c) c.Sum / c.Size, alpha, valueFormat, HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class

End Namespace
