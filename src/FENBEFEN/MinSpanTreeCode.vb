Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 366: the minimum (with check box 9, maximum) spanning tree of the arcs of the panel
''' (NetworkArcs: first node 2, second node 3, distance 1), taken as running both ways, by
''' Kruskal's method: the arcs in order of distance, each kept unless its nodes are joined
''' already. Where the nodes fall apart the tree spans each part. The report: the tree's arcs and
''' total (6), the counts of nodes, arcs, tree arcs and parts (5).
''' </summary>
Friend NotInheritable Class MinSpanTreeCode

    Friend Sub BuildMinSpanTree(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Try
            Dim arcs As New NetworkArcs
            If Not arcs.Load(procedureId, cells, 0) Then Exit Sub
            Dim order As IEnumerable(Of Integer) = Enumerable.Range(1, arcs.Count).OrderBy(Function(a) arcs.Values(a))
            If NetworkArcs.Checked(cells, 9) Then order = order.Reverse()
            Dim part(arcs.Names.Count) As Integer
            For node As Integer = 1 To arcs.Names.Count
                part(node) = node
            Next
            Dim tree As New List(Of Object())
            Dim total As Double = 0
            For Each a As Integer In order
                Dim first As Integer = Root(part, arcs.Tails(a)), second As Integer = Root(part, arcs.Heads(a))
                If first = second Then Continue For
                part(first) = second
                tree.Add(New Object() {arcs.Names(arcs.Tails(a) - 1), arcs.Names(arcs.Heads(a) - 1), arcs.Values(a)})
                total += arcs.Values(a)
            Next
            tree.Add(New Object() {"Total", "", total})

            arcs.BeginReport(panel)
            If NetworkArcs.Checked(cells, 6) Then arcs.WriteTable("Spanning tree", New Object() {"From", "To", "Distance"}, tree)
            If NetworkArcs.Checked(cells, 5) Then
                arcs.WriteTable("Summary", New Object() {"", "Count"}, {
                    New Object() {"Nodes", arcs.Names.Count}, New Object() {"Arcs", arcs.Count},
                    New Object() {"Tree arcs", tree.Count - 1}, New Object() {"Parts", arcs.Names.Count - tree.Count + 1}})
            End If
            arcs.EndReport(panel)
        Catch ex As Exception
            NetworkArcs.Fail()
        End Try
    End Sub

    Private Shared Function Root(ByVal part() As Integer, ByVal node As Integer) As Integer
        Do While part(node) <> node
            node = part(node)
        Loop
        Return node
    End Function

End Class
End Namespace
