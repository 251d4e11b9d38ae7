Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 368: the maximum flow from the source node named in cell 11 to the sink named in
''' cell 12 through the arcs of the panel (NetworkArcs: from 2 to 3, capacity 1), solved as the
''' minimum-cost flow (SolverMath.SolveMinimumCostFlow) of the network closed by an arc from the
''' sink back to the source that earns 1 a unit. The report: each arc's flow (6) and the arcs of
''' the minimum cut, those leaving the nodes the source still reaches (5).
''' </summary>
Friend NotInheritable Class MaxFlowCode

    Friend Sub RunMaxFlow(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Try
            Dim arcs As New NetworkArcs
            If Not arcs.Load(procedureId, cells, 0) Then Exit Sub
            Dim source As Integer = arcs.Node(CStr(If(cells(11).Values(0), "")))
            Dim sink As Integer = arcs.Node(CStr(If(cells(12).Values(0), "")))
            If source = 0 OrElse sink = 0 OrElse source = sink Then
                MsgBox("The source and sink must be two nodes of the arcs.")
                Exit Sub
            End If
            Dim m As Integer = arcs.Count + 1
            Dim tails(m) As Integer, heads(m) As Integer, costs(m) As Double, capacities(m) As Double, flows() As Double = Nothing
            For a As Integer = 1 To arcs.Count
                tails(a) = arcs.Tails(a)
                heads(a) = arcs.Heads(a)
                capacities(a) = arcs.Values(a)
            Next
            tails(m) = sink
            heads(m) = source
            costs(m) = -1
            capacities(m) = -1
            SolverMath.SolveMinimumCostFlow(arcs.Names.Count, m, tails, heads, costs, capacities, New Double(arcs.Names.Count) {}, flows, panel)

            ' The nodes the source reaches through arcs with room left or flow to send back.
            Dim reached(arcs.Names.Count) As Boolean
            reached(source) = True
            Dim grown As Boolean = True
            Do While grown
                grown = False
                For a As Integer = 1 To arcs.Count
                    If reached(tails(a)) AndAlso Not reached(heads(a)) AndAlso flows(a) < capacities(a) Then reached(heads(a)) = True : grown = True
                    If reached(heads(a)) AndAlso Not reached(tails(a)) AndAlso flows(a) > 0 Then reached(tails(a)) = True : grown = True
                Next
            Loop
            Dim rows = Enumerable.Range(1, arcs.Count).Select(Function(a) New Object() {arcs.Names(tails(a) - 1), arcs.Names(heads(a) - 1), capacities(a), flows(a)}).ToList()
            rows.Add(New Object() {"Maximum flow", "", "", flows(m)})
            arcs.BeginReport(panel)
            If NetworkArcs.Checked(cells, 6) Then arcs.WriteTable("Flows", New Object() {"From", "To", "Capacity", "Flow"}, rows)
            If NetworkArcs.Checked(cells, 5) Then
                arcs.WriteTable("Minimum cut", New Object() {"From", "To", "Capacity"},
                    Enumerable.Range(1, arcs.Count).Where(Function(a) reached(tails(a)) AndAlso Not reached(heads(a))).Select(Function(a) New Object() {arcs.Names(tails(a) - 1), arcs.Names(heads(a) - 1), capacities(a)}))
            End If
            arcs.EndReport(panel)
        Catch ex As Exception
            NetworkArcs.Fail()
        End Try
    End Sub

End Class
End Namespace
