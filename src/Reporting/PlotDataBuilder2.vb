Namespace Reporting

''' <summary>
''' Meta-analysis of hazard ratios (procedure 181): the studies' log hazard ratios and their
''' standard errors, pooled and reported by the meta-analysis writer PlotBuilder.
''' </summary>
Friend NotInheritable Class PlotDataBuilder2

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Call New PlotBuilder().LoadReport(procedureId, cells, panel)
    End Sub

End Class

End Namespace
