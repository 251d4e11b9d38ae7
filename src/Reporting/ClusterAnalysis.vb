Namespace Reporting
''' <summary>
''' Fuzzy clustering (procedure 7, menu item FCluster): fuzzy c-means of the rows of the variables
''' in cell 1 (labelled by the variable in cell 2), scaled by their standard deviations when cell 7
''' is checked, into the clusters of cell 3 with the fuzzifier m of cell 4. The centres start at
''' rows far apart (ClusterSteps.FarthestRows); each row's membership in cluster k is
''' 1 / sum over j of (d(k) / d(j)) ^ (2 / (m - 1)), d its Euclidean distances to the centres, and
''' each centre is the mean of the rows weighted by their memberships to the power m, until no
''' membership changes by the tolerance of cell 6 or the iterations of cell 5 are spent. The report
''' gives the summary with the objective (the sum of the weighted squared distances) and Dunn's
''' partition coefficient, the centres (cell 8) and each row's memberships (cell 9), numbers in
''' the decimals of cell 10.
''' </summary>
Friend NotInheritable Class ClusterAnalysis

    Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells
        Dim owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Partition(settings, owner))
    End Sub

    Private Sub Partition(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = Nothing, data(,) As Double = Nothing, labels() As String = Nothing
        Dim n As Integer = ClusterSteps.ReadPanelRows(cells, 2, 7, variables, data, labels)
        If n < 1 Then Exit Sub
        Dim p As Integer = variables.Length - 1
        Dim model As ClusterModel.ClusterType
        Dim d(,) As Double = ClusterSteps.Distances(data, 0, model)
        model.NumClusters = Math.Max(1, Math.Min(n, CInt(Val(cells(3).Values(0)))))
        model.Fuzzifier = MathHelper.ReadDouble(cells(4).Values(0))
        If Not model.Fuzzifier > 1 Then model.Fuzzifier = 2
        model.Eps = MathHelper.ReadDouble(cells(6).Values(0))
        Dim k As Integer = model.NumClusters
        Dim start() As Integer = ClusterSteps.FarthestRows(d, k, model)
        Dim centers(k, p) As Double
        For c As Integer = 1 To k
            For j As Integer = 1 To p
                centers(c, j) = data(start(c), j)
            Next
        Next
        Dim u(n, k) As Double
        Memberships(data, centers, model, u)
        model.MaxIters = 0
        Do
            model.MaxIters += 1
            model.Fu1 = model.FU
            model.Du1 = model.Du
            For c As Integer = 1 To k
                Dim weight As Double = 0
                Dim sums(p) As Double
                For i As Integer = 1 To n
                    Dim w As Double = u(i, c) ^ model.Fuzzifier
                    weight += w
                    For j As Integer = 1 To p
                        sums(j) += w * data(i, j)
                    Next
                Next
                If weight > 0 Then
                    For j As Integer = 1 To p
                        centers(c, j) = sums(j) / weight
                    Next
                End If
            Next
            Dim previous(,) As Double = CType(u.Clone(), Double(,))
            Memberships(data, centers, model, u)
            model.Du = 0
            For i As Integer = 1 To n
                For c As Integer = 1 To k
                    model.Du = Math.Max(model.Du, Math.Abs(u(i, c) - previous(i, c)))
                Next
            Next
        Loop While model.Du >= model.Eps AndAlso model.MaxIters < Math.Max(1, CInt(Val(cells(5).Values(0))))
        Dim coefficient As Double = 0
        Dim group(n), size(k) As Integer
        For i As Integer = 1 To n
            group(i) = 1
            For c As Integer = 1 To k
                coefficient += u(i, c) * u(i, c) / n
                If u(i, c) > u(i, group(i)) Then group(i) = c
            Next
            size(group(i)) += 1
        Next
        Dim decimals As Object = cells(10).Values(0)
        Dim report As New PlotTableReport()
        report.WriteTable("Fuzzy clustering", "", {"Item", "Value"}, New List(Of Object()) From {
            New Object() {"Rows", CStr(n)},
            New Object() {"Variables", CStr(p)},
            New Object() {"Clusters", CStr(k)},
            New Object() {"Fuzzifier", ClusterSteps.Number(model.Fuzzifier, decimals)},
            New Object() {"Iterations", CStr(model.MaxIters)},
            New Object() {"Objective", ClusterSteps.Number(model.FU, decimals)},
            New Object() {"Largest membership change", ClusterSteps.Number(model.Du, decimals)},
            New Object() {"Partition coefficient", ClusterSteps.Number(coefficient, decimals)},
            New Object() {"Normalized partition coefficient", If(k > 1, ClusterSteps.Number((k * coefficient - 1) / (k - 1), decimals), "")}})
        If CInt(cells(8).Values(0)) <> 0 Then
            Dim table As New List(Of Object())
            For c As Integer = 1 To k
                Dim line As New List(Of Object) From {CStr(c), CStr(size(c))}
                For j As Integer = 1 To p
                    line.Add(ClusterSteps.Number(centers(c, j), decimals))
                Next
                table.Add(line.ToArray())
            Next
            Dim heads As New List(Of String) From {"Cluster", "Rows"}
            heads.AddRange(variables.Skip(1).Select(Function(v) ColumnWriter.FormatFactor(v, 0, 0)))
            report.WriteTable("Cluster centres", "", heads.ToArray(), table)
        End If
        If CInt(cells(9).Values(0)) <> 0 Then
            Dim table As New List(Of Object())
            For i As Integer = 1 To n
                Dim line As New List(Of Object) From {labels(i), CStr(group(i))}
                For c As Integer = 1 To k
                    line.Add(ClusterSteps.Number(u(i, c), decimals))
                Next
                table.Add(line.ToArray())
            Next
            Dim heads As New List(Of String) From {"Row", "Cluster"}
            For c As Integer = 1 To k
                heads.Add("Membership " & c)
            Next
            report.WriteTable("Memberships", "", heads.ToArray(), table)
        End If
        report.Finish(panel)
    End Sub

    ''' <summary>
    ''' Each row's memberships u(i, c) given the centres (a row on a centre belongs to it alone),
    ''' and model.FU the objective, the sum of u ^ m times the squared distances.
    ''' </summary>
    Private Shared Sub Memberships(ByVal data(,) As Double, ByVal centers(,) As Double, ByRef model As ClusterModel.ClusterType, ByVal u(,) As Double)
        Dim k As Integer = model.NumClusters
        Dim power As Double = 2 / (model.Fuzzifier - 1)
        model.FU = 0
        For i As Integer = 1 To data.GetUpperBound(0)
            Dim dist(k) As Double
            Dim zero As Integer = 0
            For c As Integer = 1 To k
                For j As Integer = 1 To data.GetUpperBound(1)
                    dist(c) += (data(i, j) - centers(c, j)) ^ 2
                Next
                dist(c) = Math.Sqrt(dist(c))
                If dist(c) = 0 AndAlso zero = 0 Then zero = c
            Next
            For c As Integer = 1 To k
                If zero > 0 Then
                    u(i, c) = If(c = zero, 1, 0)
                Else
                    Dim total As Double = 0
                    For m As Integer = 1 To k
                        total += (dist(c) / dist(m)) ^ power
                    Next
                    u(i, c) = 1 / total
                End If
                model.FU += u(i, c) ^ model.Fuzzifier * dist(c) * dist(c)
            Next
        Next
    End Sub

End Class
End Namespace
