Namespace Reporting

''' <summary>
''' Gamma distribution fit (procedure 100): its panel's times, censoring and groups are fitted by
''' the distribution-fit report that also serves the beta fit (WeibullReportBuilder2).
''' </summary>
Friend NotInheritable Class WeibullReport

    Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Call New WeibullReportBuilder2().LoadReport(procedureId, cells, panel)
    End Sub

End Class

End Namespace
