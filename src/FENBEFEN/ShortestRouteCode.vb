Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 367: the shortest route from the node named in cell 11 to the node named in cell 12
''' over the arcs of the panel (NetworkArcs: from 2 to 3, distance 1; with check box 10 each arc
''' runs both ways), by Bellman and Ford's relaxation, which takes negative distances too. The
''' report: the route's steps with their running distance (6) and every node's distance from the
''' start with the node it is reached from (5).
''' </summary>
Friend NotInheritable Class ShortestRouteCode

    Friend Sub ComputeShortestRoute(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Try
            Dim arcs As New NetworkArcs
            If Not arcs.Load(procedureId, cells, 0) Then Exit Sub
            Dim start As Integer = arcs.Node(CStr(If(cells(11).Values(0), "")))
            Dim finish As Integer = arcs.Node(CStr(If(cells(12).Values(0), "")))
            If start = 0 OrElse finish = 0 Then
                MsgBox("The start and end nodes must be nodes of the arcs.")
                Exit Sub
            End If
            Dim both As Boolean = NetworkArcs.Checked(cells, 10)
            Dim n As Integer = arcs.Names.Count
            Dim distance(n) As Double, previous(n) As Integer
            For node As Integer = 1 To n
                distance(node) = Double.PositiveInfinity
            Next
            distance(start) = 0
            For round As Integer = 1 To n
                Dim changed As Boolean = False
                For a As Integer = 1 To arcs.Count
                    For Each pair As Integer() In If(both, {({arcs.Tails(a), arcs.Heads(a)}), ({arcs.Heads(a), arcs.Tails(a)})}, {({arcs.Tails(a), arcs.Heads(a)})})
                        If distance(pair(0)) + arcs.Values(a) < distance(pair(1)) Then
                            distance(pair(1)) = distance(pair(0)) + arcs.Values(a)
                            previous(pair(1)) = pair(0)
                            changed = True
                        End If
                    Next
                Next
                If Not changed Then Exit For
                If round = n Then
                    MsgBox("The distances go round a cycle of negative length, so no route is shortest.")
                    Exit Sub
                End If
            Next

            Dim route As New List(Of Object())
            If Not Double.IsInfinity(distance(finish)) Then
                Dim path As New List(Of Integer) From {finish}
                Do While path(0) <> start
                    path.Insert(0, previous(path(0)))
                Loop
                For k As Integer = 1 To path.Count - 1
                    route.Add(New Object() {k, arcs.Names(path(k - 1) - 1), arcs.Names(path(k) - 1), distance(path(k)) - distance(path(k - 1)), distance(path(k))})
                Next
            Else
                route.Add(New Object() {"No route", arcs.Names(start - 1), arcs.Names(finish - 1)})
            End If
            arcs.BeginReport(panel)
            If NetworkArcs.Checked(cells, 6) Then arcs.WriteTable("Shortest route", New Object() {"Step", "From", "To", "Distance", "Total"}, route)
            If NetworkArcs.Checked(cells, 5) Then
                arcs.WriteTable("Distances from " & arcs.Names(start - 1), New Object() {"Node", "Distance", "From"},
                    Enumerable.Range(1, n).Select(Function(node) New Object() {arcs.Names(node - 1), If(Double.IsInfinity(distance(node)), CObj("No route"), distance(node)), If(previous(node) > 0, arcs.Names(previous(node) - 1), "")}))
            End If
            arcs.EndReport(panel)
        Catch ex As Exception
            NetworkArcs.Fail()
        End Try
    End Sub

End Class
End Namespace
