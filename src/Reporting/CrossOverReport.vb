Namespace Reporting

    ''' <summary>
    ''' ROC curves (procedure 182) of one or more criterion variables against a condition variable,
    ''' by stratum: the one-sample ROC builder (procedure 377, ChartForm) on its panel.
    ''' </summary>
    Friend NotInheritable Class CrossOverReport

        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Dim builder As New ChartForm
            builder.BuildReport(procedureId, cells, panel)
        End Sub

    End Class

End Namespace
