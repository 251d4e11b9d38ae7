Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

    ''' <summary>
    ''' Procedure 401, which no menu item opens: the group-sequential analysis of two means on data.
    ''' Its panel is procedure 400's (ButtonMetrics builds the same layout for both) and this class
    ''' repeats most of TwoMeansGS's steps under names of its own; the run hands the panel's cells
    ''' to TwoMeansGS.ComputeDesign, whose copy is the one the program runs.
    ''' </summary>
    Friend Sub BuildDesignAndReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim design As New TwoMeansGS
        design.ComputeDesign(procedureId, cells, panel)
    End Sub

End Class
End Namespace
