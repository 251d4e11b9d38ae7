Namespace Reporting
''' <summary>
''' Names under which the multiple regression reports call the steps of RowPredictor and ModelBuilder2.
''' </summary>
Module RegressionEngine2

    Sub ComputePrediction(ByRef rowNum As Integer, ByRef rec As PoissonModels.ObservationRecord, ByRef model As BootSettings.MRType)
        RowPredictor.ComputePrediction(rowNum, rec, model)
    End Sub

    Sub BuildReportHeader(ByRef tableId As Integer, ByRef style As Integer, ByRef he As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType, ByRef labels() As String, ByRef model As BootSettings.MRType)
        RowPredictor.LayoutReportPage(tableId, style, he, rulers, labels, model)
    End Sub

    Sub LoadDataRows(ByRef model As BootSettings.MRType, ByRef panel As FENBEFEN.PanelFrm)
        ModelBuilder2.ReadObservations(model, panel)
    End Sub

    Sub ComputeFitStatistics(ByRef model As BootSettings.MRType, ByRef panel As FENBEFEN.PanelFrm)
        ModelBuilder2.ComputeStatistics(model, panel)
    End Sub

    ''' <summary>Fresh result matrices and the centered cross products of the used rows.</summary>
    Sub InitializeWorkspace(ByRef model As BootSettings.MRType, ByRef panel As FENBEFEN.PanelFrm)
        RowPredictor.AccumulateCrossProducts(model, panel)
    End Sub

    Sub BuildCorrelations(ByRef model As BootSettings.MRType, ByRef panel As FENBEFEN.PanelFrm)
        RowPredictor.BuildCorrelationMatrix(model, panel)
    End Sub

End Module
End Namespace
