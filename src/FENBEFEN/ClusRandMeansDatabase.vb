Imports Reporting

Namespace FENBEFEN

''' <summary>
''' Cluster-randomized trial of means (procedure 424): the response (cell 1) of subjects in
''' clusters (cell 3), each cluster in one of two groups (cell 2). It reports each group's clusters,
''' subjects, mean and standard deviation, the intracluster correlation (the analysis of variance
''' estimator of clusters within groups) and the design effect 1 + (m - 1) ICC (m the
''' size-weighted mean cluster size, the sum of squared sizes over the subjects), and compares
''' the groups by the two-sample t test of the cluster means (HypothesisTests.ComputeTTest2TwoMeans)
''' at the confidence level of cell 4. The siblings 425 and 426 read their data through ReadTrial.
''' </summary>
Friend NotInheritable Class ClusRandMeansDatabase

    ''' <summary>A cluster's subjects (or exposure), and the sum and the sum of squares of its values.</summary>
    Friend Structure ClusterSum
        Dim Size As Double
        Dim Sum As Double
        Dim SumSquares As Double
    End Structure

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim groups() As String = Nothing
        Dim arms() As List(Of ClusterSum) = Nothing
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, Labels)
        If Not ReadTrial(cells, 0, groups, arms) Then Exit Sub
        Dim valueFormat As String = ValueFormatter.GetFormat(cells(5).Values(0), 0)
        Dim alpha As Double = 1 - MathHelper.ReadDouble(cells(4).Values(0)) / 100

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), ProcedureSteps.VariableName(SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))), "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Group", "Clusters", "Subjects", "Mean", "Std Dev"}, HeData)
        For g As Integer = 1 To 2
            Dim n As Double = arms(g).Sum(Function(c) c.Size), sum As Double = arms(g).Sum(Function(c) c.Sum)
            Dim variance As Double = (arms(g).Sum(Function(c) c.SumSquares) - sum * sum / n) / (n - 1)
            ProcedureSteps.WriteCells(New Object() {groups(g), arms(g).Count, n, ValueFormatter.FormatValue(sum / n, valueFormat), ValueFormatter.FormatValue(Math.Sqrt(variance), valueFormat)}, HeData)
        Next
        ReportPrinter.WriteBlankLine(HeData)
        WriteCorrelation(arms, valueFormat, HeData)
        WriteClusterTest("Cluster means", arms, Function(c) c.Sum / c.Size, alpha, valueFormat, HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>
    ''' Reads the rows the filter allows where the value (cell 1), the group (cell 2), the cluster
    ''' (cell 3) and, where exposureCell is given, the exposure are all present into the clusters of
    ''' each of the two groups (their names sorted into groups(1 To 2)); a cluster's size is its
    ''' subjects, or its total exposure; with events a value counts 1 where it is 1, else 0. Shows
    ''' the program's message and returns False where a variable is missing or the groups are not
    ''' two.
    ''' </summary>
    Friend Shared Function ReadTrial(ByVal cells() As ReportTypes.CellRecord, ByVal exposureCell As Integer, ByRef groups() As String, ByRef arms() As List(Of ClusterSum), Optional ByVal events As Boolean = False) As Boolean
        Dim value, group, cluster, exposure As DataTypes.ValueType
        value.VarNo = SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))
        group.VarNo = SpecParser.ReadFirstValue(0, CStr(cells(2).Values(0)))
        cluster.VarNo = SpecParser.ReadFirstValue(0, CStr(cells(3).Values(0)))
        If exposureCell > 0 Then exposure.VarNo = SpecParser.ReadFirstValue(0, CStr(cells(exposureCell).Values(0)))
        If value.VarNo < 1 OrElse group.VarNo < 1 OrElse cluster.VarNo < 1 OrElse (exposureCell > 0 AndAlso exposure.VarNo < 1) Then
            MsgBox(StringTable.GetString(1119044))
            Return False
        End If
        group.InternalType = Enums._InternalType.Text
        cluster.InternalType = Enums._InternalType.Text
        Dim sums As New SortedDictionary(Of String, SortedDictionary(Of String, ClusterSum))
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            value.Row = row : group.Row = row : cluster.Row = row : exposure.Row = row
            Dim y As Double = CDbl(CellWriter.GetValue(value))
            If events Then y = If(y = 1, 1, 0)
            Dim groupName As String = CStr(CellWriter.GetValue(group)), clusterName As String = CStr(CellWriter.GetValue(cluster))
            Dim size As Double = If(exposureCell > 0, CDbl(CellWriter.GetValue(exposure)), 1)
            If value.IsMissing OrElse group.IsMissing OrElse cluster.IsMissing OrElse exposure.IsMissing Then Continue For
            If Not sums.ContainsKey(groupName) Then sums(groupName) = New SortedDictionary(Of String, ClusterSum)
            Dim sum As ClusterSum = Nothing
            sums(groupName).TryGetValue(clusterName, sum)
            sum.Size += size
            sum.Sum += y
            sum.SumSquares += y * y
            sums(groupName)(clusterName) = sum
        Next
        If sums.Count <> 2 Then
            MsgBox("The group variable must hold two groups.")
            Return False
        End If
        groups = {"", sums.Keys(0), sums.Keys(1)}
        arms = {Nothing, sums.Values(0).Values.ToList(), sums.Values(1).Values.ToList()}
        Return True
    End Function

    ''' <summary>
    ''' The intracluster correlation of the values, the analysis of variance estimator of clusters
    ''' within the two groups, and the design effect 1 + (m - 1) ICC, m the sum of the squared
    ''' cluster sizes over the subjects. Returns the correlation.
    ''' </summary>
    Friend Shared Function WriteCorrelation(ByVal arms() As List(Of ClusterSum), ByVal valueFormat As String, ByRef he As ReportTypes.HeType) As Double
        Dim between, within, subjects, clusters, sizeTerm, squaredSizes As Double
        For g As Integer = 1 To 2
            Dim n As Double = arms(g).Sum(Function(c) c.Size), mean As Double = arms(g).Sum(Function(c) c.Sum) / n
            For Each c As ClusterSum In arms(g)
                between += c.Size * (c.Sum / c.Size - mean) ^ 2
                within += c.SumSquares - c.Sum * c.Sum / c.Size
                squaredSizes += c.Size * c.Size
                sizeTerm += c.Size * c.Size / n
            Next
            subjects += n
            clusters += arms(g).Count
        Next
        Dim meanSquareBetween As Double = between / (clusters - 2), meanSquareWithin As Double = within / (subjects - clusters)
        Dim m0 As Double = (subjects - sizeTerm) / (clusters - 2)
        Dim icc As Double = (meanSquareBetween - meanSquareWithin) / (meanSquareBetween + (m0 - 1) * meanSquareWithin)
        ProcedureSteps.WriteHeading(New Object() {"ICC", "Design effect"}, he)
        ProcedureSteps.WriteCells(New Object() {ValueFormatter.FormatValue(icc, valueFormat), ValueFormatter.FormatValue(1 + (squaredSizes / subjects - 1) * icc, valueFormat)}, he)
        ReportPrinter.WriteBlankLine(he)
        Return icc
    End Function

    ''' <summary>
    ''' The two-sample t tests (equal and unequal variances) of a cluster statistic between the two
    ''' groups (HypothesisTests.ComputeTTest2TwoMeans), with limits at 1 - alpha.
    ''' </summary>
    Friend Shared Sub WriteClusterTest(ByVal name As String, ByVal arms() As List(Of ClusterSum), ByVal statistic As Func(Of ClusterSum, Double), ByVal alpha As Double, ByVal valueFormat As String, ByRef he As ReportTypes.HeType)
        Dim means(2) As Boundaries.MeanType
        For g As Integer = 1 To 2
            Dim values() As Double = arms(g).Select(statistic).ToArray()
            means(g).N = values.Length
            means(g).Mean = values.Average()
            means(g).SumSquares = values.Sum(Function(v) (v - means(g).Mean) ^ 2)
            means(g).Alpha = alpha
        Next
        Dim test As Boundaries.Ttest2TwoMeansType
        HypothesisTests.ComputeTTest2TwoMeans(means(1), means(2), test, 0, alpha, 0, 0)
        ProcedureSteps.WriteHeading(New Object() {name, "Diff", "Std Err", "T", "DF", "Prob", "LCL", "UCL"}, he)
        For Each row As Boundaries.Ttest1Type In {test.Equal, test.Unequal}
            ProcedureSteps.WriteCells(New Object() {If(row.Equals(test.Equal), "Equal variances", "Unequal variances"), ValueFormatter.FormatValue(row.Diff, valueFormat),
                ValueFormatter.FormatValue(row.SE, valueFormat), ValueFormatter.FormatValue(row.TValue, valueFormat), ValueFormatter.FormatValue(row.df, valueFormat),
                ValueFormatter.FormatValue(row.TprobBoth, valueFormat), ValueFormatter.FormatValue(row.LCL, valueFormat), ValueFormatter.FormatValue(row.UCL, valueFormat)}, he)
        Next
        ReportPrinter.WriteBlankLine(he)
    End Sub

End Class

End Namespace
