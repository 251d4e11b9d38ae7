Namespace Reporting
''' <summary>
''' The steps of the multiple regression reports: the design rows, the fit and each row's
''' prediction and diagnostics, and the names under which they call the steps of RowPredictor and
''' ModelBuilder2. The index layout is RegressionSolver's.
''' </summary>
Module RegressionEngine2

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


    Private Const Missing As Double = -1.7E+308

    ''' <summary>The rulers the regression tables set their tab stops from.</summary>
    Sub LoadRulerTable(ByRef rulers() As ReportTypes.RulerType)
        ReportPrinter.SetStandardRulers(rulers, 26)
    End Sub

    ''' <summary>The level (1 To NumC, in the sorted order of Mdl.Cat) of a categorical value; 0 when it is not a level.</summary>
    Private Function CategoryLevel(ByRef mr As BootSettings.MRType, ByVal category As Integer, ByVal value As Object) As Integer
        Dim kind As Integer = mr.Mdl.Vars(mr.NumNXVars + category).Var.DataType
        Dim converted As Object = ColumnWidthCalculator.ConvertValue(value, kind)
        With mr.Mdl.Cat(category)
            For level As Integer = 1 To .NumC
                If DataTypeComparer.AreEqual(kind, converted, .C(level)) Then Return level
            Next
        End With
        Return 0
    End Function

    ''' <summary>
    ''' The design row of data row |row|: Xd(0) = 1, Xd(1 To NX) the design columns (the product
    ''' over a column's variables of the numeric value or the contrast of the row's level),
    ''' Xd(MCY) the response, -1.7E+308 where a value is missing; Weight is the frequency (1
    ''' without one). A row outside the data is missing throughout.
    ''' </summary>
    Sub BuildObservation(ByVal row As Integer, ByRef mr As BootSettings.MRType, ByRef obs As PoissonModels.MLObsType)
        Dim r As Integer = Math.Abs(row)
        obs = New PoissonModels.MLObsType
        obs.Row = r
        obs.Weight = 1.0#
        ReDim obs.Xd(mr.MCY)
        For k As Integer = 1 To mr.MCY
            obs.Xd(k) = Missing
        Next
        obs.Xd(0) = 1.0#
        If r < 1 OrElse r > mr.NumRows.Total Then Return
        Dim missingCount As Integer
        CellWriter.ReadRecord(r, mr.NumVars, mr.Vt, mr.XObs, missingCount)
        If Not mr.Vt(mr.YPos).IsMissing Then obs.Xd(mr.MCY) = CDbl(mr.XObs(mr.Vt(mr.YPos).VarNo))
        If mr.FreqPos > 0 Then obs.Weight = If(mr.Vt(mr.FreqPos).IsMissing, 0.0#, CDbl(mr.XObs(mr.Vt(mr.FreqPos).VarNo)))
        Dim x(mr.NumNXVars) As Double, level(mr.NumCXVars) As Integer
        For k As Integer = 1 To mr.NumNXVars
            If mr.Vt(k).IsMissing Then Return
            x(k) = CDbl(mr.XObs(mr.Vt(k).VarNo))
        Next
        For k As Integer = 1 To mr.NumCXVars
            If mr.Vt(mr.NumNXVars + k).IsMissing Then Return
            level(k) = CategoryLevel(mr, k, mr.XObs(mr.Vt(mr.NumNXVars + k).VarNo))
            If level(k) = 0 Then Return
        Next
        For c As Integer = 1 To mr.NX
            Dim value As Double = 1.0#
            With mr.Mdl.df(c + mr.Mdl.Intercept)
                For v As Integer = 1 To .NumVars
                    Dim id As Integer = .VarId(v)
                    If id <= mr.NumNXVars Then
                        value *= x(id)
                    Else
                        value *= mr.Mdl.Vars(id).Contrast(.Lvl(v), level(id - mr.NumNXVars))
                    End If
                Next
            End With
            obs.Xd(c) = value
        Next
    End Sub

    ''' <summary>
    ''' The fitted value (Row.Yhat) and leverage (Row.Hat) of a design row: 1 / SumWeights plus
    ''' the quadratic form of C in the row's deviations from the means with an intercept, of C
    ''' in the row itself without one. Both are missing when a column in the fit is.
    ''' </summary>
    Sub ComputeInfluence(ByVal row As Integer, ByRef mr As BootSettings.MRType, ByRef obs As PoissonModels.MLObsType)
        Dim yhat As Double = If(mr.Mdl.NoInt = 0, mr.Mat.Beta(0), 0.0#)
        Dim hat As Double = If(mr.Mdl.NoInt = 0 AndAlso mr.SumWeights > 0, 1.0# / mr.SumWeights, 0.0#)
        Dim d(mr.NAX) As Double
        For k As Integer = 1 To mr.NAX
            Dim j As Integer = mr.i(k)
            If obs.Xd(j) = Missing Then
                mr.Row.Yhat = Missing
                mr.Row.Hat = Missing
                Return
            End If
            yhat += mr.Mat.Beta(j) * obs.Xd(j)
            d(k) = obs.Xd(j) - If(mr.Mdl.NoInt = 0, mr.Mat.Mean(j), 0.0#)
        Next
        For a As Integer = 1 To mr.NAX
            For b As Integer = 1 To mr.NAX
                hat += d(a) * mr.Mat.C(mr.IR(mr.i(a), mr.i(b)), mr.IC(mr.i(a), mr.i(b))) * d(b)
            Next
        Next
        mr.Row.Yhat = yhat
        mr.Row.Hat = hat
    End Sub

    ''' <summary>
    ''' One row of a least-squares fit: its design row and response, fitted value, leverage, the
    ''' limits of the mean and of a new response, and for a row in the fit (rowNum above 0) with a
    ''' response its residual, standardized and deleted (RStudent) residuals, PRESS residual,
    ''' Cook's distance, DFFITS, covariance ratio, the residual's variance MSE (1 - h), the
    ''' DFBETAS (when DfBetasFlag is set) and its weight in a robust fit.
    ''' </summary>
    Sub ComputePrediction(ByRef rowNum As Integer, ByRef rec As PoissonModels.ObservationRecord, ByRef model As BootSettings.MRType)
        BuildObservation(rowNum, model, rec.Obs)
        ComputeInfluence(rowNum, model, rec.Obs)
        Dim fit As New PoissonModels.RowFitType
        With fit
            .Yhat = model.Row.Yhat
            .Leverage = model.Row.Hat
            .Residual = Missing : .StdResidual = Missing : .RStudent = Missing : .PressResidual = Missing
            .CooksD = Missing : .Dffits = Missing : .CovRatio = Missing : .Variance = Missing
            .MeanLimits.Value = .Yhat : .MeanLimits.SE = Missing : .MeanLimits.Lower = Missing : .MeanLimits.Upper = Missing
            .PredLimits = .MeanLimits
            ReDim .DfBetas(model.MC)
            For j As Integer = 0 To model.MC
                .DfBetas(j) = Missing
            Next
        End With
        rec.ActualY = rec.Obs.Xd(model.MCY)
        rec.RobustWeight = 1.0#
        If fit.Yhat = Missing Then
            rec.Pred = fit
            Return
        End If
        Dim h As Double = fit.Leverage
        If model.MSE >= 0 Then
            fit.MeanLimits.SE = Math.Sqrt(model.MSE * h)
            fit.PredLimits.SE = Math.Sqrt(model.MSE * (1.0# + h))
            fit.MeanLimits.Lower = fit.Yhat - model.TTValue * fit.MeanLimits.SE
            fit.MeanLimits.Upper = fit.Yhat + model.TTValue * fit.MeanLimits.SE
            fit.PredLimits.Lower = fit.Yhat - model.TTValue * fit.PredLimits.SE
            fit.PredLimits.Upper = fit.Yhat + model.TTValue * fit.PredLimits.SE
        End If
        If rec.ActualY <> Missing Then
            Dim e As Double = rec.ActualY - fit.Yhat
            fit.Residual = e
            If model.Rob.Active <> 0 AndAlso model.Rob.iter > 0 Then rec.RobustWeight = RegressionSolver.RobustRowWeight(model, rec.Obs, model.Rob.iter - 1)
            If rowNum > 0 AndAlso h < 1.0# AndAlso model.MSE > 0 Then
                Dim p As Double = model.NAX + model.Mdl.Intercept
                fit.Variance = model.MSE * (1.0# - h)
                fit.StdResidual = e / Math.Sqrt(fit.Variance)
                fit.PressResidual = e / (1.0# - h)
                fit.CooksD = e * e * h / (p * model.MSE * (1.0# - h) ^ 2)
                If model.DFe > 1 Then
                    Dim deleted As Double = (model.DFe * model.MSE - e * e / (1.0# - h)) / (model.DFe - 1)
                    If deleted > 0 Then
                        fit.RStudent = e / Math.Sqrt(deleted * (1.0# - h))
                        fit.Dffits = fit.RStudent * Math.Sqrt(h / (1.0# - h))
                        fit.CovRatio = (deleted / model.MSE) ^ p / (1.0# - h)
                        If model.DfBetasFlag <> 0 Then StoreDfBetas(model, rec.Obs, e / ((1.0# - h) * Math.Sqrt(deleted)), fit.DfBetas)
                    End If
                End If
            End If
        End If
        rec.Pred = fit
    End Sub

    ''' <summary>
    ''' DFBETAS of a row: the change in each coefficient when the row is left out, (X'X)^-1 x e /
    ''' (1 - h), over its deleted standard error; scaled is e / ((1 - h) times the deleted root
    ''' mean square).
    ''' </summary>
    Private Sub StoreDfBetas(ByRef mr As BootSettings.MRType, ByRef obs As PoissonModels.MLObsType, ByVal scaled As Double, ByRef dfBetas() As Double)
        Dim u(mr.NAX) As Double
        Dim meanPart As Double = 0
        For a As Integer = 1 To mr.NAX
            For b As Integer = 1 To mr.NAX
                Dim jb As Integer = mr.i(b)
                u(a) += mr.Mat.C(mr.IR(mr.i(a), jb), mr.IC(mr.i(a), jb)) * (obs.Xd(jb) - If(mr.Mdl.NoInt = 0, mr.Mat.Mean(jb), 0.0#))
            Next
            Dim ja As Integer = mr.i(a)
            Dim cjj As Double = mr.Mat.C(mr.IR(ja, ja), mr.IC(ja, ja))
            If cjj > 0 Then dfBetas(ja) = u(a) * scaled / Math.Sqrt(cjj)
            meanPart += mr.Mat.Mean(ja) * u(a)
        Next
        If mr.Mdl.NoInt = 0 AndAlso mr.C00 > 0 AndAlso mr.SumWeights > 0 Then dfBetas(0) = (1.0# / mr.SumWeights - meanPart) * scaled / Math.Sqrt(mr.C00)
    End Sub

    ''' <summary>Checks the data before the fit: ErrorSpec is 1 when no row was accumulated. A robust fit then weights the rows by their robust weights.</summary>
    Sub PrepareNormalEquations(ByRef model As BootSettings.MRType, ByRef panel As FENBEFEN.PanelFrm)
        model.ErrorSpec = If(model.BuiltFlag = 1, 0, 1)
        If model.ErrorSpec = 0 AndAlso model.Rob.Active <> 0 AndAlso model.Rob.iter > 0 Then RegressionSolver.RobustCrossProducts(model)
    End Sub

    ''' <summary>The fit on the columns i(1 To NAX) (RegressionSolver.SolveNormalEquations).</summary>
    Sub SweepAndSolve(ByRef model As BootSettings.MRType)
        RegressionSolver.SolveNormalEquations(model)
    End Sub

    ''' <summary>
    ''' The iteratively reweighted fits of a robust regression: fit, then the residuals' scale
    ''' and the rows' weights for the next fit, until the largest relative change of a
    ''' coefficient falls under Rob.MinBetaChng (never at iteration 0) or Rob.MaxIters is passed.
    ''' Rob.iter ends one past the last fit.
    ''' </summary>
    Sub RunRobustIterations(ByRef model As BootSettings.MRType, ByRef panel As FENBEFEN.PanelFrm)
        With model.Rob
            ReDim .MAD(.MaxIters)
            ReDim .R25(.MaxIters)
            ReDim .R50(.MaxIters)
            ReDim .R75(.MaxIters)
            ReDim .R100(.MaxIters)
            ReDim .RobustLimit(.MaxIters)
            ReDim .MaxChange(.MaxIters)
            ReDim .Beta(.MaxIters, model.NX)
            ReDim .LastBeta(model.NX)
        End With
        For model.Rob.iter = 0 To model.Rob.MaxIters
            RegressionSolver.FitRobustModel(model, panel)
            RegressionSolver.ComputeRobustStatistics(model, panel)
            If model.Rob.MaxChange(model.Rob.iter) < model.Rob.MinBetaChng And model.Rob.iter > 0 Then
                model.Rob.iter = model.Rob.iter + 1
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The results a regression can store on the data sheet (slots 1 To 19: fitted values,
    ''' residuals, limits, diagnostics, DFBETAS, the inverse and covariance matrices, the design
    ''' columns). Which of them a panel asks for is not among the cells its callers read, so none
    ''' is stored (NumSVC 0).
    ''' </summary>
    Sub InitSpecification(ByRef model As BootSettings.MRType, ByRef labels() As String, ByRef cells() As ReportTypes.CellRecord)
        model.S.NumSV = 19
        ReDim model.S.SV(model.S.NumSV)
        ReDim model.S.NCols(model.S.NumSV)
        model.S.NumSVC = 0
    End Sub

End Module
End Namespace
