Namespace Reporting
''' <summary>
''' Mixed models with random coefficients (procedure 203, menu item MixModRC_1): the response of
''' cell 1 of the subjects of cell 2 against the time covariate of cell 3, with the group factor of
''' cell 4 (optional). The fixed effects are the intercept, the group, the time and the group's
''' time slopes; each subject has its own random intercept and time slope with an unstructured
''' covariance, and independent residuals of one variance. Cells 5 to 8 are the method, the
''' search's iterations and tolerance and the alpha, as in the repeated-measures procedure (202),
''' whose engine fits it (DistanceReport.Fit).
''' </summary>
Friend NotInheritable Class QuasiLikelihoodReport

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim model As Analysis3.AnalysisData
        PlotDataBuilder.InitializeModel(model)
        Dim response() As Factors.FactorType = PlotTableReport.Variables(cells(1).Values(0), 997236)
        If response Is Nothing Then Exit Sub
        Dim subject() As Factors.FactorType = PlotTableReport.Variables(cells(2).Values(0), 997236)
        If subject Is Nothing Then Exit Sub
        Dim time() As Factors.FactorType = PlotTableReport.Variables(cells(3).Values(0), 997236)
        If time Is Nothing Then Exit Sub
        model.YFactor = response(1)
        model.SubjectVar = subject(1)
        CellWriter.ReadVariables(CStr(If(cells(4).Values(0), "")), 0, 0, model.MxM.NumCXVars, model.MxM.CVars)
        model.MxM.NumNXVars = 1
        model.MxM.XVars = {New Factors.FactorType, time(1)}
        ' The random intercept (the subject) and slope (time by subject), with an unstructured G.
        model.NumCovTypes = 1
        ReDim model.CovSpecs(1)
        With model.CovSpecs(1)
            .ValDim = 2
            .NumCov = 1
            .SubjectVar = subject(1).Var.VarNo
            ReDim .BetList(2)
            .BetList(1).NBet = 1
            .BetList(1).ToBet = {New Analysis3.MxM_BetVarType, New Analysis3.MxM_BetVarType With {.VarId = subject(1).Var.VarNo}}
            .BetList(2).NBet = 2
            .BetList(2).ToBet = {New Analysis3.MxM_BetVarType, New Analysis3.MxM_BetVarType With {.VarId = time(1).Var.VarNo}, New Analysis3.MxM_BetVarType With {.VarId = subject(1).Var.VarNo}}
        End With
        model.SigRegModel.MaxOrder = 3
        DistanceReport.ReadSearch(model, cells, 5)
        DistanceReport.Fit(model, procedureId, panel)
    End Sub

End Class
End Namespace
