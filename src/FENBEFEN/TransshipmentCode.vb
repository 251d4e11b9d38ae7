Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 380: the transshipment problem, the least-cost (list 9 at 1: greatest) shipment over
''' the arcs of its panel (first node 2, second node 3, cost a unit 1) from the supplies to the
''' demands of its nodes (node variable 15, supply variable 16), with no limit on an arc: the
''' minimum-cost flow of MinCostFlowCode without capacities, reported as there (flows 6, nodes 5).
''' </summary>
Friend NotInheritable Class TransshipmentCode

    Friend Sub GenerateReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        MinCostFlowCode.Solve(procedureId, cells, panel, 0)
    End Sub

End Class
End Namespace
