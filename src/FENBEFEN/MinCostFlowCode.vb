Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 369: the minimum-cost (with check box 9, maximum) flow through the arcs of the panel
''' (NetworkArcs: from 2 to 3, cost a unit 1, capacity 4 where its column holds one) that sends
''' each node's supply (node variable 15, supply variable 16; a demand is a negative supply),
''' solved by SolverMath.SolveMinimumCostFlow. Supply beyond the demands stays where it is. The
''' report: each arc's flow and cost (6), and each node's supply, inflow and outflow (5).
''' </summary>
Friend NotInheritable Class MinCostFlowCode

    Friend Sub RunFlowAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Solve(procedureId, cells, panel, 4)
    End Sub

    ''' <summary>The flow and its report; capacityCell 0 leaves the arcs without limit (transshipment).</summary>
    Friend Shared Sub Solve(ByVal procedureId As Integer, ByVal cells() As ReportTypes.CellRecord, ByVal panel As PanelFrm, ByVal capacityCell As Integer)
        Try
            Dim arcs As New NetworkArcs
            If Not arcs.Load(procedureId, cells, capacityCell) Then Exit Sub
            Dim supplies() As Double = arcs.Supplies(cells)
            Dim n As Integer = arcs.Names.Count
            Dim sign As Double = If(NetworkArcs.Checked(cells, 9), -1, 1)
            ' A node beyond the others takes, at no cost, what the supplies hold beyond the demands.
            Dim excess As Double = supplies.Sum()
            Dim sources = Enumerable.Range(1, n).Where(Function(node) supplies(node) > 0).ToList()
            Dim m As Integer = arcs.Count + If(excess > 0, sources.Count, 0)
            Dim tails(m) As Integer, heads(m) As Integer, costs(m) As Double, capacities(m) As Double, flows() As Double = Nothing
            For a As Integer = 1 To arcs.Count
                tails(a) = arcs.Tails(a)
                heads(a) = arcs.Heads(a)
                costs(a) = sign * arcs.Values(a)
                capacities(a) = If(capacityCell > 0, arcs.Extra(a), -1)
            Next
            Dim needs(n + 1) As Double
            Array.Copy(supplies, needs, n + 1)
            If excess > 0 Then
                For k As Integer = 0 To sources.Count - 1
                    tails(arcs.Count + k + 1) = sources(k)
                    heads(arcs.Count + k + 1) = n + 1
                    capacities(arcs.Count + k + 1) = -1
                Next
                needs(n + 1) = -excess
            End If
            If Not SolverMath.SolveMinimumCostFlow(If(excess > 0, n + 1, n), m, tails, heads, costs, capacities, needs, flows, panel) Then
                MsgBox("No flow through the arcs meets the demands.")
                Exit Sub
            End If

            Dim rows = Enumerable.Range(1, arcs.Count).Select(Function(a) New Object() {arcs.Names(tails(a) - 1), arcs.Names(heads(a) - 1), arcs.Values(a), flows(a), arcs.Values(a) * flows(a)}).ToList()
            rows.Add(New Object() {"Total", "", "", Enumerable.Range(1, arcs.Count).Sum(Function(a) flows(a)), Enumerable.Range(1, arcs.Count).Sum(Function(a) arcs.Values(a) * flows(a))})
            arcs.BeginReport(panel)
            If NetworkArcs.Checked(cells, 6) Then arcs.WriteTable("Flows", New Object() {"From", "To", "Cost", "Flow", "Total cost"}, rows)
            If NetworkArcs.Checked(cells, 5) Then
                arcs.WriteTable("Nodes", New Object() {"Node", "Supply", "Inflow", "Outflow"},
                    Enumerable.Range(1, n).Select(Function(node) New Object() {arcs.Names(node - 1), supplies(node),
                        Enumerable.Range(1, arcs.Count).Where(Function(a) heads(a) = node).Sum(Function(a) flows(a)),
                        Enumerable.Range(1, arcs.Count).Where(Function(a) tails(a) = node).Sum(Function(a) flows(a))}))
            End If
            arcs.EndReport(panel)
        Catch ex As Exception
            NetworkArcs.Fail()
        End Try
    End Sub

End Class
End Namespace
