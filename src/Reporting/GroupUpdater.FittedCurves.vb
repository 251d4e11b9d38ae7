Namespace Reporting
''' <summary>
''' The fitted curves of the curve-fit procedures: predictions with confidence limits for a
''' group (a Michaelis-Menten fit, Vmax x / (Km + x), or a model of terms), the least-squares fit
''' of a group's terms, and the plots of the data with the fitted curves.
''' </summary>
Partial Module GroupUpdater

    Private Const Missing As Double = -1.7E+308

#Region "Predictions"

    ''' <summary>
    ''' The value of a model of terms at x on the transformed scale: beta(1) plus each term's
    ''' coefficient times the term (term Model1(k - 1) for coefficient k); terms past
    ''' InnNumerLimit divide, as 1 + their sum, in a rational model. Missing when a term is.
    ''' </summary>
    Private Function ModelValue(ByVal fit As FitModels.CFitType, ByVal beta() As Double, ByVal x As Double) As Double
        If beta Is Nothing OrElse beta.Length < 2 OrElse fit.FPT.Model1 Is Nothing Then Return Missing
        Dim numerator As Double = beta(1)
        Dim denominator As Double = 1
        For parm As Integer = 2 To Math.Min(fit.FPT.NumParms, beta.Length - 1)
            Dim term As Integer = fit.FPT.Model1(parm - 1)
            Dim value As Double = TransformValue(fit.FPT.Inn(term), x, fit.FPT.Add(term), fit.FPT.Mult(term))
            If value = Missing Then Return Missing
            If fit.FPT.InnNumerLimit > 0 AndAlso term > fit.FPT.InnNumerLimit Then
                denominator += value * beta(parm)
            Else
                numerator += value * beta(parm)
            End If
        Next
        Return If(denominator <> 0, numerator / denominator, Missing)
    End Function

    ''' <summary>
    ''' The prediction of a group at x on the transformed scale, with its confidence limits at the
    ''' fit's Alpha when the variances of a Michaelis-Menten fit are known, all back on the raw
    ''' scale of Y.
    ''' </summary>
    Private Function Predict(ByVal fit As FitModels.CFitType, ByVal group As FitModels.CFGroupType, ByVal x As Double) As FitModels.PredValueType
        Dim result As FitModels.PredValueType
        result.Yhat = Missing : result.LCL = Missing : result.UCL = Missing : result.Resid = Missing
        If x = Missing Then Return result
        Dim yhat As Double = Missing
        Dim halfWidth As Double = Missing
        If group.MMCnt > 0 AndAlso group.Vmax <> Missing AndAlso group.Km <> Missing Then
            If group.Km + x = 0 Then Return result
            yhat = group.Vmax * x / (group.Km + x)
            If group.VarVmax > 0 AndAlso group.VarKm > 0 AndAlso group.MMCnt > 2 Then
                Dim dVmax As Double = x / (group.Km + x)
                Dim dKm As Double = -group.Vmax * x / ((group.Km + x) * (group.Km + x))
                Dim alpha As Double = If(fit.Alpha > 0 AndAlso fit.Alpha < 1, fit.Alpha, 0.05)
                halfWidth = Math.Abs(NormalDistribution.TQuantile(alpha / 2, group.MMCnt - 2)) * Math.Sqrt(dVmax * dVmax * group.VarVmax + dKm * dKm * group.VarKm)
            End If
        ElseIf fit.FPT.Model1 Is Nothing AndAlso Len(group.Mdl) > 0 Then
            ' A formula model (the general curve fit): its limits from the estimates' covariance
            ' (standard errors and correlations) and the formula's slopes in its parameters.
            yhat = CurveFitRoutines.FormulaValue(group.Mdl, group.Beta, x)
            If yhat <> Missing AndAlso group.StdErr IsNot Nothing AndAlso group.SumCnt > group.NumParms Then
                Dim slopes(group.NumParms) As Double
                Dim beta() As Double = CType(group.Beta.Clone(), Double())
                For j As Integer = 1 To group.NumParms
                    Dim stepSize As Double = 0.000001 * Math.Max(Math.Abs(beta(j)), 0.001)
                    beta(j) += stepSize
                    slopes(j) = (CurveFitRoutines.FormulaValue(group.Mdl, beta, x) - yhat) / stepSize
                    beta(j) = group.Beta(j)
                Next
                Dim variance As Double = 0
                For i As Integer = 1 To group.NumParms
                    For j As Integer = 1 To group.NumParms
                        variance += slopes(i) * slopes(j) * group.Corr(i, j) * group.StdErr(i) * group.StdErr(j)
                    Next
                Next
                halfWidth = Math.Abs(NormalDistribution.TCrit(group.Alpha / 2, group.SumCnt - group.NumParms)) * Math.Sqrt(Math.Max(variance, 0))
            End If
        Else
            yhat = ModelValue(fit, group.Beta, x)
        End If
        If yhat = Missing Then Return result
        result.Yhat = RawY(fit, yhat)
        If halfWidth <> Missing Then
            Dim lower As Double = RawY(fit, yhat - halfWidth)
            Dim upper As Double = RawY(fit, yhat + halfWidth)
            result.LCL = If(lower <> Missing AndAlso upper <> Missing, Math.Min(lower, upper), Missing)
            result.UCL = If(lower <> Missing AndAlso upper <> Missing, Math.Max(lower, upper), Missing)
        End If
        Return result
    End Function

    ''' <summary>A Y value on the transformed scale back on the raw scale (none: as it is).</summary>
    Private Function RawY(ByVal fit As FitModels.CFitType, ByVal y As Double) As Double
        Return If(fit.FPT.YTransNo > 0, CurveFitRoutines.Untransform(fit.FPT.YTransNo, y), y)
    End Function

    ''' <summary>An X value on the raw scale on the transformed scale (none: as it is).</summary>
    Private Function TransformedX(ByVal fit As FitModels.CFitType, ByVal x As Double) As Double
        Return If(fit.FPT.XTransNo > 0, CurveFitRoutines.TransformValue(fit.FPT.XTransNo, x), x)
    End Function

    ''' <summary>The prediction of a group at a raw x value (mode is kept for the callers).</summary>
    Sub GrXY(ByVal mode As Integer, ByVal x As Double, ByVal fit As FitModels.CFitType, ByVal group As FitModels.CFGroupType, ByRef result As FitModels.PredValueType)
        result = Predict(fit, group, TransformedX(fit, x))
    End Sub

    Sub PredictAtX(ByVal mode As Integer, ByVal x As Double, ByVal fit As FitModels.CFitType, ByVal group As FitModels.CFGroupType, ByRef result As FitModels.PredValueType)
        GrXY(mode, x, fit, group, result)
    End Sub

    ''' <summary>The prediction of a group at its observation row, and the raw residual.</summary>
    Sub CFGrpXY(ByVal row As Integer, ByVal fit As FitModels.CFitType, ByVal group As FitModels.CFGroupType, ByRef result As FitModels.PredValueType)
        result = Predict(fit, group, group.D(row).XTran)
        If result.Yhat <> Missing AndAlso group.D(row).yraw <> Missing Then result.Resid = group.D(row).yraw - result.Yhat
    End Sub

    Sub PredictAtRow(ByVal row As Integer, ByVal fit As FitModels.CFitType, ByVal group As FitModels.CFGroupType, ByRef result As FitModels.PredValueType)
        CFGrpXY(row, fit, group, result)
    End Sub

    ''' <summary>
    ''' Fits the coefficients of the model terms to a group's data on the transformed scale by
    ''' least squares (the group's Beta, NumParms, sums of squares and R2); CantCompute is set when
    ''' the terms are singular or there are too few observations.
    ''' </summary>
    Sub FitGroup(ByRef fit As FitModels.CFitType, ByRef group As FitModels.CFGroupType, ByRef panel As FENBEFEN.PanelFrm)
        Dim numParms As Integer = fit.FPT.NumParms
        Dim rows As New List(Of Double())
        Dim responses As New List(Of Double)
        For obs As Integer = 1 To group.NumObs
            Dim y As Double = group.D(obs).YTran
            If y = Missing OrElse group.D(obs).XTran = Missing Then Continue For
            Dim row(numParms - 1) As Double
            row(0) = 1
            Dim usable As Boolean = True
            For parm As Integer = 2 To numParms
                Dim term As Integer = fit.FPT.Model1(parm - 1)
                row(parm - 1) = TransformValue(fit.FPT.Inn(term), group.D(obs).XTran, fit.FPT.Add(term), fit.FPT.Mult(term))
                If row(parm - 1) = Missing Then usable = False
            Next
            If Not usable Then Continue For
            rows.Add(row)
            responses.Add(y)
        Next
        group.CantCompute = 1
        group.NumParms = numParms
        If numParms < 1 OrElse rows.Count <= numParms Then Exit Sub
        Dim design As MathNet.Numerics.LinearAlgebra.Matrix(Of Double) = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.DenseOfRowArrays(rows)
        Dim response As MathNet.Numerics.LinearAlgebra.Vector(Of Double) = MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.DenseOfEnumerable(responses)
        Dim crossProducts As MathNet.Numerics.LinearAlgebra.Matrix(Of Double) = design.TransposeThisAndMultiply(design)
        If Math.Abs(crossProducts.Determinant()) < ReportSettings.Epsilon Then Exit Sub
        Dim solution As MathNet.Numerics.LinearAlgebra.Vector(Of Double) = crossProducts.Solve(design.TransposeThisAndMultiply(response))
        ReDim group.Beta(numParms)
        For parm As Integer = 1 To numParms
            group.Beta(parm) = solution(parm - 1)
        Next
        Dim mean As Double = response.Average()
        group.SSError = (response - design * solution).DotProduct(response - design * solution)
        group.SSCTotal = (response - mean).DotProduct(response - mean)
        group.SSModel = group.SSCTotal - group.SSError
        group.R2 = If(group.SSCTotal > 0, group.SSModel / group.SSCTotal, Missing)
        group.CantCompute = 0
    End Sub

#End Region

#Region "Plots"

    ''' <summary>
    ''' Writes the curve-fit plot of rows 1 to sp.NumRows (one group per fitted group, sp.CG) into
    ''' a new metafile, with each group's fitted curve over the raw X values, on the raw Y scale
    ''' for sp.CF.FPT.FuncType 1 and the transformed one otherwise; the curve plot window edits
    ''' the settings inString first.
    ''' </summary>
    Sub UpdatePlot(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numPlots As Integer, ByRef fileNames() As String, ByRef inString As String, ByRef panel As FENBEFEN.PanelFrm)
        PlotWriter2.AddMetaFile(sp, numPlots, fileNames, "CurveFitPlot")
        Dim window As FENBEFEN.CurvePlotFrm = AppContext.ActiveDocument.CurvePlotFrm
        PlotWriter2.EditSettings(window, window.CurveSetup, sp, data, inString)
        Dim fit As FitModels.CFitType = sp.CF
        Dim groups() As FitModels.CFGroupType = sp.CG
        Dim rawScale As Boolean = fit.FPT.FuncType = 1
        PlotWriter2.DrawScatterPlot(sp, data, False,
            Function(group As Integer, x As Double) As Double
                If groups Is Nothing OrElse group >= groups.Length Then Return Missing
                Dim prediction As FitModels.PredValueType = Predict(fit, groups(group), TransformedX(fit, x))
                If rawScale OrElse prediction.Yhat = Missing OrElse fit.FPT.YTransNo <= 0 Then Return prediction.Yhat
                Return CurveFitRoutines.TransformValue(fit.FPT.YTransNo, prediction.Yhat)
            End Function)
    End Sub

    ''' <summary>
    ''' The curve-fit plot of a single fit: y against x for observations 1 to NumObs with the
    ''' fitted curve of the fit's coefficients, labelled as the fit's plot parameters say.
    ''' </summary>
    Sub DoPlot(ByRef fit As FitModels.CFitType, ByVal x() As Double, ByVal y() As Double, ByRef inString As String, ByRef panel As FENBEFEN.PanelFrm)
        If x Is Nothing OrElse y Is Nothing Then Exit Sub
        Dim sp As ScatterPlots.SpInParmsType
        Dim count As Integer = Math.Min(fit.FPT.NumObs, Math.Min(x.Length, y.Length) - 1)
        Dim points(Math.Max(count, 0)) As ScatterPlots.PlotArrayType
        For obs As Integer = 1 To count
            If x(obs) = Missing OrElse y(obs) = Missing Then Continue For
            sp.NumRows += 1
            points(sp.NumRows) = New ScatterPlots.PlotArrayType With {.X = x(obs), .Y = y(obs), .Group = 1, .F = 1, .W = 1, .Row = obs, .Text = obs.ToString}
        Next
        If sp.NumRows = 0 Then Exit Sub
        ReDim Preserve points(sp.NumRows)
        sp.CurveFitFlag = 1
        sp.CF = CType(fit.Clone, FitModels.CFitType)
        ReDim sp.CG(1)
        sp.CG(1).Beta = fit.FPT.Beta
        sp.CG(1).NumParms = fit.FPT.NumParms
        sp.Formtype = FENBEFEN.Enums._FormType.CFPlotFrm
        sp.PlotSubType = fit.FPT.PlotSubType
        sp.EditInteractive = fit.FPT.EditInteractive
        sp.NumGroups = 1
        ReDim sp.GroupName(1)
        sp.Labels = CType(fit.FPT.Labels.Clone, ScatterPlots.LabelSubstitutesType)
        UpdatePlot(sp, points, fit.FPT.NumPlots, fit.WmfName, inString, panel)
    End Sub

    Sub PlotFitResults(ByRef fit As FitModels.CFitType, ByVal x() As Double, ByVal y() As Double, ByRef inString As String, ByRef panel As FENBEFEN.PanelFrm)
        DoPlot(fit, x, y, inString, panel)
    End Sub

#End Region

End Module
End Namespace
