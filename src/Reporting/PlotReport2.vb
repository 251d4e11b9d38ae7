Namespace Reporting
''' <summary>
''' Procedure 40: Holt's exponential smoothing of level and trend (constants alpha and beta,
''' cells 8 and 9), reported as the smoothing procedures' report of ReportChartBuilder says.
''' </summary>
Friend NotInheritable Class PlotReport2

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Call New ReportChartBuilder().Smooth(procedureId, cells, panel, 2)
    End Sub

End Class
End Namespace
