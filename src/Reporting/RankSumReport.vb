Namespace Reporting
''' <summary>
''' The scatter plot matrix with curve fits (19): the matrix of VarianceReport (107), each panel
''' with the least-squares polynomial of the degree typed (1 line, 2 quadratic, 3 cubic).
''' </summary>
Friend NotInheritable Class RankSumReport

    ' Panel cells: the variables down the matrix and across it, the degree, the plots' settings
    ' and their check box (edit each plot before it is drawn).
    Private Const DegreeCell As Integer = 3
    Private Const PlotCell As Integer = 4

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        Dim degree As Integer = Math.Min(Math.Max(CInt(Val(cells(DegreeCell).Values(0))), 1), 3)
        PlotTableReport.Run(Sub() VarianceReport.Matrix(settings, Nothing, PlotCell, PlotCell + 1, degree, owner))
    End Sub

End Class
End Namespace
