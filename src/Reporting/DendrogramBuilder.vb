Namespace Reporting
''' <summary>
''' Hierarchical clustering (procedure 6, menu items HCluster_1 and HCluster_2): the rows of the
''' variables in cell 1 (labelled by the variable in cell 2), scaled by their standard deviations
''' when cell 5 is checked, are joined two clusters at a time by the linkage of cell 3 (0 single,
''' 1 complete, 2 simple average, 3 group average, 4 median, 5 centroid, 6 Ward) over the distances
''' of cell 4 (0 Euclidean, 1 Manhattan). The report gives the summary with the cophenetic
''' correlation, the linkage table (cell 7), each row's cluster when the tree is cut into the
''' clusters of cell 6 (cell 8) and the dendrogram (cell 10, drawn by PlotRenderer.BuildClusterPlot),
''' numbers in the decimals of cell 9. Median, centroid and Ward linkages are worked on squared
''' distances, and their heights are the square roots.
''' </summary>
Friend NotInheritable Class DendrogramBuilder

    Friend Shared ReadOnly LinkageNames() As String = {"Single", "Complete", "Simple average", "Group average", "Median", "Centroid", "Ward"}
    Friend Shared ReadOnly DistanceNames() As String = {"Euclidean", "Manhattan"}

    Friend Sub BuildClusterPlot(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells
        Dim owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Cluster(settings, owner))
    End Sub

    Private Sub Cluster(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = Nothing, data(,) As Double = Nothing, labels() As String = Nothing
        Dim n As Integer = ClusterSteps.ReadPanelRows(cells, 2, 5, variables, data, labels)
        If n < 2 Then Exit Sub
        Dim model As ClusterModel.ClusterType
        Dim method As Integer = Math.Max(0, Math.Min(6, CInt(Val(cells(3).Values(0)))))
        Dim kind As Integer = If(CInt(Val(cells(4).Values(0))) = 1, 1, 0)
        Dim d(,) As Double = ClusterSteps.Distances(data, kind, model)
        Dim heights() As Double = Nothing, joined(,) As Integer = Nothing, members(,) As Integer = Nothing, sizes() As Integer = Nothing
        Agglomerate(d, method, heights, joined, members, sizes)
        Dim decimals As Object = cells(9).Values(0)
        Dim report As New PlotTableReport()
        report.WriteTable("Hierarchical clustering", "", {"Item", "Value"}, New List(Of Object()) From {
            New Object() {"Rows", CStr(n)},
            New Object() {"Variables", CStr(variables.Length - 1)},
            New Object() {"Linkage", LinkageNames(method)},
            New Object() {"Distance", DistanceNames(kind)},
            New Object() {"Cophenetic correlation", ClusterSteps.Number(CopheneticCorrelation(d, heights, joined), decimals)}})
        If CInt(cells(7).Values(0)) <> 0 Then WriteLinkage(report, "Linkage", heights, joined, labels, decimals)
        If CInt(cells(8).Values(0)) <> 0 Then
            Dim k As Integer = Math.Max(1, Math.Min(n, CInt(Val(cells(6).Values(0)))))
            Dim group() As Integer = CutTree(joined, members, k)
            Dim rows As New List(Of Object())
            For position As Integer = 1 To n
                Dim row As Integer = members(n - 1, position)
                rows.Add(New Object() {labels(row), CStr(group(row))})
            Next
            report.WriteTable("Cluster membership", k & " clusters", {"Row", "Cluster"}, rows)
        End If
        If CInt(cells(10).Values(0)) <> 0 Then
            Dim fileNames() As String = {"", DrawDendrogram(heights, members, sizes, labels, ProcedureSteps.VariableName(SpecParser.ReadFirstValue(0, cells(2).Values(0))), cells)}
            report.WritePictures("Dendrogram", 1, fileNames)
        End If
        report.Finish(panel)
    End Sub

    ''' <summary>
    ''' Joins the n rows of the distances d two clusters at a time, the nearest pair first, the
    ''' distances to the joined cluster updated by the linkage method's Lance-Williams formula.
    ''' Link s (1 To n - 1) joins joined(s, 1) and joined(s, 2) (a row as its negative number, an
    ''' earlier link as its number) at heights(s); members(s, 1 To sizes(s)) are its rows in the
    ''' order of the dendrogram, so members(n - 1, ...) is that order.
    ''' </summary>
    Friend Shared Sub Agglomerate(ByVal d(,) As Double, ByVal method As Integer, ByRef heights() As Double, ByRef joined(,) As Integer, ByRef members(,) As Integer, ByRef sizes() As Integer)
        Dim n As Integer = d.GetUpperBound(0)
        Dim squared As Boolean = method >= 4
        Dim w(n, n) As Double
        Dim size(n), node(n) As Integer
        Dim active(n) As Boolean
        For i As Integer = 1 To n
            For k As Integer = 1 To n
                w(i, k) = If(squared, d(i, k) * d(i, k), d(i, k))
            Next
            size(i) = 1
            node(i) = -i
            active(i) = True
        Next
        ReDim heights(n - 1), joined(n - 1, 2), members(n - 1, n), sizes(n - 1)
        For s As Integer = 1 To n - 1
            Dim a, b As Integer
            Dim best As Double = Double.MaxValue
            For i As Integer = 1 To n
                If Not active(i) Then Continue For
                For k As Integer = i + 1 To n
                    If active(k) AndAlso w(i, k) < best Then
                        best = w(i, k)
                        a = i
                        b = k
                    End If
                Next
            Next
            heights(s) = If(squared, Math.Sqrt(Math.Max(best, 0)), best)
            joined(s, 1) = node(a)
            joined(s, 2) = node(b)
            Dim na As Double = size(a), nb As Double = size(b)
            For k As Integer = 1 To n
                If Not active(k) OrElse k = a OrElse k = b Then Continue For
                Dim nk As Double = size(k)
                Dim ai, aj As Double, beta As Double = 0, gamma As Double = 0
                Select Case method
                    Case 0 : ai = 0.5 : aj = 0.5 : gamma = -0.5
                    Case 1 : ai = 0.5 : aj = 0.5 : gamma = 0.5
                    Case 3, 5 : ai = na / (na + nb) : aj = nb / (na + nb) : beta = If(method = 5, -na * nb / ((na + nb) * (na + nb)), 0)
                    Case 4 : ai = 0.5 : aj = 0.5 : beta = -0.25
                    Case 6 : ai = (na + nk) / (na + nb + nk) : aj = (nb + nk) / (na + nb + nk) : beta = -nk / (na + nb + nk)
                    Case Else : ai = 0.5 : aj = 0.5
                End Select
                w(a, k) = ai * w(a, k) + aj * w(b, k) + beta * w(a, b) + gamma * Math.Abs(w(a, k) - w(b, k))
                w(k, a) = w(a, k)
            Next
            active(b) = False
            size(a) += size(b)
            node(a) = s
            sizes(s) = size(a)
        Next
        For s As Integer = 1 To n - 1
            Dim rows As New List(Of Integer)
            AddLeaves(s, joined, rows)
            For position As Integer = 1 To rows.Count
                members(s, position) = rows(position - 1)
            Next
        Next
    End Sub

    ''' <summary>The rows under a node (a row as its negative number, a link as its number), left to right.</summary>
    Private Shared Sub AddLeaves(ByVal node As Integer, ByVal joined(,) As Integer, ByVal rows As List(Of Integer))
        If node < 0 Then
            rows.Add(-node)
        Else
            AddLeaves(joined(node, 1), joined, rows)
            AddLeaves(joined(node, 2), joined, rows)
        End If
    End Sub

    ''' <summary>
    ''' The cluster of each row when only the first n - k links are made, clusters numbered in the
    ''' order of the dendrogram.
    ''' </summary>
    Friend Shared Function CutTree(ByVal joined(,) As Integer, ByVal members(,) As Integer, ByVal k As Integer) As Integer()
        Dim n As Integer = members.GetUpperBound(1)
        Dim root(n) As Integer
        For i As Integer = 1 To n
            root(i) = i
        Next
        Dim first(n - 1) As Integer
        For s As Integer = 1 To n - k
            Dim a As Integer = If(joined(s, 1) < 0, -joined(s, 1), first(joined(s, 1)))
            Dim b As Integer = If(joined(s, 2) < 0, -joined(s, 2), first(joined(s, 2)))
            Dim ra As Integer = Find(root, a), rb As Integer = Find(root, b)
            root(rb) = ra
            first(s) = ra
        Next
        Dim group(n), numbers(n) As Integer
        Dim count As Integer = 0
        For position As Integer = 1 To n
            Dim row As Integer = members(n - 1, position)
            Dim r As Integer = Find(root, row)
            If numbers(r) = 0 Then
                count += 1
                numbers(r) = count
            End If
            group(row) = numbers(r)
        Next
        Return group
    End Function

    Private Shared Function Find(ByVal root() As Integer, ByVal i As Integer) As Integer
        Do While root(i) <> i
            i = root(i)
        Loop
        Return i
    End Function

    ''' <summary>
    ''' The correlation of the distances between the rows with their cophenetic distances (the
    ''' height of the link that first joins them).
    ''' </summary>
    Friend Shared Function CopheneticCorrelation(ByVal d(,) As Double, ByVal heights() As Double, ByVal joined(,) As Integer) As Double
        Dim n As Integer = d.GetUpperBound(0)
        Dim coph(n, n) As Double
        For s As Integer = 1 To n - 1
            Dim left As New List(Of Integer), right As New List(Of Integer)
            AddLeaves(joined(s, 1), joined, left)
            AddLeaves(joined(s, 2), joined, right)
            For Each i As Integer In left
                For Each k As Integer In right
                    coph(i, k) = heights(s)
                    coph(k, i) = heights(s)
                Next
            Next
        Next
        Dim x As New List(Of Double), y As New List(Of Double)
        For i As Integer = 1 To n
            For k As Integer = i + 1 To n
                x.Add(d(i, k))
                y.Add(coph(i, k))
            Next
        Next
        Return MathNet.Numerics.Statistics.Correlation.Pearson(x, y)
    End Function

    ''' <summary>The linkage table: each link's number, the clusters left, its height and the two clusters it joins.</summary>
    Friend Shared Sub WriteLinkage(ByVal report As PlotTableReport, ByVal title As String, ByVal heights() As Double, ByVal joined(,) As Integer, ByVal labels() As String, ByVal decimals As Object)
        Dim rows As New List(Of Object())
        Dim n As Integer = heights.Length
        For s As Integer = 1 To n - 1
            rows.Add(New Object() {CStr(s), CStr(n - s), ClusterSteps.Number(heights(s), decimals), NodeName(joined(s, 1), labels), NodeName(joined(s, 2), labels)})
        Next
        report.WriteTable(title, "", {"Link", "Clusters", "Distance", "Joined", "With"}, rows)
    End Sub

    Private Shared Function NodeName(ByVal node As Integer, ByVal labels() As String) As String
        Return If(node < 0, labels(-node), "Link " & node)
    End Function

    ''' <summary>The dendrogram of the links, drawn by PlotRenderer.BuildClusterPlot; returns its picture's file.</summary>
    Friend Shared Function DrawDendrogram(ByVal heights() As Double, ByVal members(,) As Integer, ByVal sizes() As Integer, ByVal labels() As String, ByVal labelName As String, ByVal cells() As ReportTypes.CellRecord) As String
        Dim n As Integer = heights.Length
        Dim frame As ClusterModel.ClusterType
        frame.NumRows = n
        frame.XStart = 1
        frame.XStop = n
        frame.RowsPerPlot = n
        frame.Rightspace = 1800
        frame.LabelName = labelName
        Dim plot As ScatterPlots.ScatterPlotType
        Dim plotIn As ReportTypes.ScatPlotInType
        Dim rowIndex(n) As Integer
        For i As Integer = 1 To n
            rowIndex(i) = i
        Next
        Return PlotRenderer.BuildClusterPlot(frame, plot, plotIn, cells, heights, members, sizes, rowIndex, labels)
    End Function

End Class
End Namespace
