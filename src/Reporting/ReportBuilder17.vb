Namespace Reporting
''' <summary>
''' K-means clustering (procedure 8, menu item KCluster): the rows of the variables in cell 1
''' (labelled by the variable in cell 2), scaled by their standard deviations when cell 5 is
''' checked, are split into the clusters of cell 3. The clusters start at rows far apart
''' (ClusterSteps.FarthestRows); each row then goes to its nearest cluster mean and the means are
''' taken again, until no row moves or the iterations of cell 4 are spent. The report gives the
''' sums of squares, the clusters' means (cell 6) and each row's cluster and distance to its
''' mean (cell 7), numbers in the decimals of cell 8.
''' </summary>
Friend NotInheritable Class ReportBuilder17

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells
        Dim owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Partition(settings, owner))
    End Sub

    Private Sub Partition(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = Nothing, data(,) As Double = Nothing, labels() As String = Nothing
        Dim n As Integer = ClusterSteps.ReadPanelRows(cells, 2, 5, variables, data, labels)
        If n < 1 Then Exit Sub
        Dim p As Integer = variables.Length - 1
        Dim model As ClusterModel.ClusterType
        Dim d(,) As Double = ClusterSteps.Distances(data, 0, model)
        Dim k As Integer = Math.Max(1, Math.Min(n, CInt(Val(cells(3).Values(0)))))
        Dim start() As Integer = ClusterSteps.FarthestRows(d, k, model)
        Dim means(k, p) As Double
        For c As Integer = 1 To k
            For j As Integer = 1 To p
                means(c, j) = data(start(c), j)
            Next
        Next
        Dim group(n), size(k) As Integer
        Dim iterations As Integer = 0
        Dim moved As Boolean = True
        Do While moved AndAlso iterations < Math.Max(1, CInt(Val(cells(4).Values(0))))
            iterations += 1
            moved = False
            For i As Integer = 1 To n
                Dim best As Integer = 1
                For c As Integer = 2 To k
                    If SquaredDistance(data, i, means, c) < SquaredDistance(data, i, means, best) Then best = c
                Next
                If best <> group(i) Then moved = True
                group(i) = best
            Next
            ReDim size(k)
            Dim sums(k, p) As Double
            For i As Integer = 1 To n
                size(group(i)) += 1
                For j As Integer = 1 To p
                    sums(group(i), j) += data(i, j)
                Next
            Next
            For c As Integer = 1 To k
                If size(c) = 0 Then Continue For
                For j As Integer = 1 To p
                    means(c, j) = sums(c, j) / size(c)
                Next
            Next
        Loop
        ' The sums of squares about the overall mean and about each cluster's mean.
        Dim total As Double = 0, within(k) As Double
        For j As Integer = 1 To p
            Dim mean As Double = 0
            For i As Integer = 1 To n
                mean += data(i, j) / n
            Next
            For i As Integer = 1 To n
                total += (data(i, j) - mean) ^ 2
            Next
        Next
        For i As Integer = 1 To n
            within(group(i)) += SquaredDistance(data, i, means, group(i))
        Next
        model.ObjFn = within.Sum()
        Dim decimals As Object = cells(8).Values(0)
        Dim report As New PlotTableReport()
        report.WriteTable("K-means clustering", "", {"Item", "Value"}, New List(Of Object()) From {
            New Object() {"Rows", CStr(n)},
            New Object() {"Variables", CStr(p)},
            New Object() {"Clusters", CStr(k)},
            New Object() {"Iterations", CStr(iterations)},
            New Object() {"Total sum of squares", ClusterSteps.Number(total, decimals)},
            New Object() {"Within clusters", ClusterSteps.Number(model.ObjFn, decimals)},
            New Object() {"Between clusters", ClusterSteps.Number(total - model.ObjFn, decimals)},
            New Object() {"Percent between", ClusterSteps.Number(If(total > 0, 100 * (total - model.ObjFn) / total, 0), decimals)}})
        If CInt(cells(6).Values(0)) <> 0 Then
            Dim table As New List(Of Object())
            For c As Integer = 1 To k
                Dim line As New List(Of Object) From {CStr(c), CStr(size(c)), ClusterSteps.Number(within(c), decimals)}
                For j As Integer = 1 To p
                    line.Add(ClusterSteps.Number(means(c, j), decimals))
                Next
                table.Add(line.ToArray())
            Next
            Dim heads As New List(Of String) From {"Cluster", "Rows", "Within"}
            heads.AddRange(variables.Skip(1).Select(Function(v) ColumnWriter.FormatFactor(v, 0, 0)))
            report.WriteTable("Cluster means", "", heads.ToArray(), table)
        End If
        If CInt(cells(7).Values(0)) <> 0 Then
            Dim table As New List(Of Object())
            For i As Integer = 1 To n
                table.Add(New Object() {labels(i), CStr(group(i)), ClusterSteps.Number(Math.Sqrt(SquaredDistance(data, i, means, group(i))), decimals)})
            Next
            report.WriteTable("Cluster membership", "", {"Row", "Cluster", "Distance to mean"}, table)
        End If
        report.Finish(panel)
    End Sub

    Private Shared Function SquaredDistance(ByVal data(,) As Double, ByVal i As Integer, ByVal means(,) As Double, ByVal c As Integer) As Double
        Dim total As Double = 0
        For j As Integer = 1 To data.GetUpperBound(1)
            total += (data(i, j) - means(c, j)) ^ 2
        Next
        Return total
    End Function

End Class
End Namespace
