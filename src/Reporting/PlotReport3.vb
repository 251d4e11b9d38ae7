Namespace Reporting
''' <summary>
''' Procedure 41: Winters' exponential smoothing of level, trend and season (constants alpha, beta
''' and gamma, cells 8 to 10; the season of cells 3 to 6), reported as the smoothing procedures'
''' report of ReportChartBuilder says.
''' </summary>
Friend NotInheritable Class PlotReport3

    Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Call New ReportChartBuilder().Smooth(procedureId, cells, panel, 3)
    End Sub

End Class
End Namespace
