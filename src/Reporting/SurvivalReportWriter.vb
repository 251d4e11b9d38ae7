Namespace Reporting

''' <summary>
''' Regression of non-detects (procedure 263): a response with values below a detection limit
''' (left-censored) on covariates, fitted by the censored regression of the life regression
''' (ScatterPlotBuilder2, procedure 103), which takes left-censored rows by their code.
''' </summary>
Friend NotInheritable Class SurvivalReportWriter

    Friend Sub WriteReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Call New ScatterPlotBuilder2().LoadReport(procedureId, cells, panel)
    End Sub

End Class

End Namespace
