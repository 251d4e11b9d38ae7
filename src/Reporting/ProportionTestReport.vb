Namespace Reporting
''' <summary>
''' Medoid partitioning (procedure 9, menu item MCluster): the rows of the variables in cell 1
''' (labelled by the variable in cell 2), scaled by their standard deviations when cell 5 is
''' checked, are split into the clusters of cell 3 around medoids over the distances of cell 4
''' (0 Euclidean, 1 Manhattan) by KMedoidsClustering.PartitionAroundMedoids, and each row's
''' silhouette is KMedoidsClustering.ComputeSilhouette's. The report gives the summary, the
''' medoids (cell 6) and each row's cluster, neighbour and silhouette (cell 7), numbers in the
''' decimals of cell 8.
''' </summary>
Friend NotInheritable Class ProportionTestReport

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells
        Dim owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Partition(settings, owner))
    End Sub

    Private Sub Partition(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = Nothing, data(,) As Double = Nothing, labels() As String = Nothing
        Dim n As Integer = ClusterSteps.ReadPanelRows(cells, 2, 5, variables, data, labels)
        If n < 1 Then Exit Sub
        Dim model As ClusterModel.ClusterType
        Dim kind As Integer = If(CInt(Val(cells(4).Values(0))) = 1, 1, 0)
        Dim d(,) As Double = ClusterSteps.Distances(data, kind, model)
        model.NumClusters = Math.Max(1, Math.Min(n, CInt(Val(cells(3).Values(0)))))
        Dim distRow(n, n), distCol(n, n) As Integer
        For i As Integer = 1 To n
            For k As Integer = 1 To n
                distRow(i, k) = i
                distCol(i, k) = k
            Next
        Next
        Dim rows(n) As ClusterModel.SolverOptions
        KMedoidsClustering.PartitionAroundMedoids(model, d, rows, distRow, distCol)
        KMedoidsClustering.ComputeSilhouette(model, d, rows, distRow, distCol)
        ' A cluster's medoid is its row with the least total distance to the others of the cluster.
        Dim medoid(model.NumClusters), size(model.NumClusters) As Integer
        Dim least(model.NumClusters), widths(model.NumClusters) As Double
        For c As Integer = 1 To model.NumClusters
            least(c) = Double.MaxValue
        Next
        For i As Integer = 1 To n
            Dim c As Integer = rows(i).MaxIterations
            Dim total As Double = 0
            For k As Integer = 1 To n
                If rows(k).MaxIterations = c Then total += d(i, k)
            Next
            If total < least(c) Then
                least(c) = total
                medoid(c) = i
            End If
            size(c) += 1
            widths(c) += rows(i).Epsilon
        Next
        model.ObjFn = 0
        For i As Integer = 1 To n
            model.ObjFn += d(i, medoid(rows(i).MaxIterations))
        Next
        Dim decimals As Object = cells(8).Values(0)
        Dim report As New PlotTableReport()
        report.WriteTable("Medoid partitioning", "", {"Item", "Value"}, New List(Of Object()) From {
            New Object() {"Rows", CStr(n)},
            New Object() {"Variables", CStr(variables.Length - 1)},
            New Object() {"Clusters", CStr(model.NumClusters)},
            New Object() {"Distance", DendrogramBuilder.DistanceNames(kind)},
            New Object() {"Distance to medoids", ClusterSteps.Number(model.ObjFn, decimals)},
            New Object() {"Distance within clusters", ClusterSteps.Number(model.SumDistance, decimals)},
            New Object() {"Average silhouette", ClusterSteps.Number(model.Sumsilhouette, decimals)}})
        If CInt(cells(6).Values(0)) <> 0 Then
            Dim table As New List(Of Object())
            For c As Integer = 1 To model.NumClusters
                table.Add(New Object() {CStr(c), labels(medoid(c)), CStr(size(c)), ClusterSteps.Number(widths(c) / Math.Max(size(c), 1), decimals)})
            Next
            report.WriteTable("Medoids", "", {"Cluster", "Medoid", "Rows", "Average silhouette"}, table)
        End If
        If CInt(cells(7).Values(0)) <> 0 Then
            Dim table As New List(Of Object())
            For i As Integer = 1 To n
                With rows(i)
                    table.Add(New Object() {labels(i), CStr(.MaxIterations), If(.MinIterations > 0, CStr(.MinIterations), ""), ClusterSteps.Number(.Tolerance, decimals), If(.MinIterations > 0, ClusterSteps.Number(.Damping, decimals), ""), ClusterSteps.Number(.Epsilon, decimals)})
                End With
            Next
            report.WriteTable("Cluster membership and silhouettes", "", {"Row", "Cluster", "Neighbour", "Within", "To neighbour", "Silhouette"}, table)
        End If
        report.Finish(panel)
    End Sub

End Class
End Namespace
