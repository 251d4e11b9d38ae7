Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder12

    ''' <summary>
    ''' The layout the observation reader and the fit read, from the slots LoadModel fills: the X
    ''' variables (NvX) before the categorical ones (NumCatVar), the response (YCol), the frequency
    ''' variable (WCol, WeightVar) and the validation variable (ValidationCol), TableColumns per row;
    ''' the search (slot 26), its term limit (slot 125), the reference group (slot 7), and the cutoff
    ''' counts wanted when the row table or its plots are asked for.
    ''' </summary>
    Private Sub InitializeModel()
        _dataSet.NvX = _dataSet.FactorMissingCount
        _dataSet.NumCatVar = _dataSet.CovariateCount
        _dataSet.CIOffset = _dataSet.NvX
        _dataSet.YCol = _dataSet.ResponseIndex
        _dataSet.WeightVar = _dataSet.BlockCount
        _dataSet.WCol = If(_dataSet.BlockCount > 0, _dataSet.BlockIndex, 0)
        _dataSet.ValidationCol = _dataSet.RandomIndex
        _dataSet.TableColumns = _dataSet.TotalFactors
        _dataSet.SearchMethod = _dataSet.ModelOption
        _dataSet.MaxTerms = _dataSet.ManualOverride
        _dataSet.ReferenceGroup = _dataSet.NullsOption
        _dataSet.ReferenceIndex = _dataSet.NullsOption
        _dataSet.StoreResults = _dataSet.PlotFlag
    End Sub

    ''' <summary>
    ''' The full fit's statistics: the classification tables of the fitted rows and of the rows held
    ''' out for validation (observed by predicted group, margins in row and column 0), the deviance
    ''' and its degrees of freedom, the likelihood ratio test against the intercept-only model, and
    ''' the log-likelihoods the term tables compare.
    ''' </summary>
    Private Sub CalculateStatistics()
        Dim groups As Integer = _dataSet.GroupCount
        ReDim _dataSet.ClassificationTable1(groups, groups)
        ReDim _dataSet.ClassificationTable2(groups, groups)
        For obs As Integer = 1 To _dataSet.Nobs
            With _observations(obs)
                If .CI(0) < 1 OrElse .PredGroup < 1 Then Continue For
                For k As Integer = 1 To .Nrows
                    If .Vld(k) <> 0 Then
                        AddClassified(_dataSet.ClassificationTable1, .CI(0), .PredGroup, .Weights(k))
                    Else
                        AddClassified(_dataSet.ClassificationTable2, .CI(0), .PredGroup, .Weights(k))
                    End If
                Next
            End With
        Next
        _dataSet.LogLikeFull = _dataSet.LogLike
        _dataSet.LKDev = _dataSet.LogLike
        _dataSet.LKDevI = _dataSet.LogLikeNull
        _dataSet.LowLike = _dataSet.LogLikeNull
        _dataSet.SatLike = _dataSet.LogLikeSat
        _dataSet.Deviance = 2 * (_dataSet.LogLikeSat - _dataSet.LogLike)
        _dataSet.DegreesOfFreedom = _dataSet.Nobs * (groups - 1) - _subModel.NumBs
        _dataSet.ChiSquare = 2 * (_dataSet.LogLike - _dataSet.LogLikeNull)
        _dataSet.ChiSquareDf = _subModel.NumBs - _dataSet.ReportData.Intercept * (groups - 1)
        _dataSet.FitStatistic = _dataSet.RSquared
        _dataSet.ScaleStatistic = If(_dataSet.DegreesOfFreedom > 0, _dataSet.Deviance / _dataSet.DegreesOfFreedom, -1.7E+308)
        _dataSet.LogLikeResidual = _dataSet.LogLikeSat - _dataSet.LogLike
        _dataSet.ResidualFraction = _dataSet.RSquared
    End Sub

    Private Shared Sub AddClassified(ByRef table(,) As Double, ByVal observed As Integer, ByVal predicted As Integer, ByVal weight As Double)
        table(observed, predicted) += weight
        table(observed, 0) += weight
        table(0, predicted) += weight
        table(0, 0) += weight
    End Sub

    ''' <summary>
    ''' The mean predicted probability of each group, by observed group, over the rows ModelType
    ''' selects as WriteInfluenceDiagnostics does (1 every row, 2 the misclassified rows, 3 the rows
    ''' without a response), under that section's title.
    ''' </summary>
    Private Sub StorePredictions()
        LogLinearModelHelpers.WriteGroupPredictions(_dataSet, _observations, _dataSet.ReportData.VLab(_dataSet.ResponseIndex), YFormat, DoubleFlag, _report, _rulers)
    End Sub

    ''' <summary>
    ''' A plot of each row's value of design column against, for each group but the reference:
    ''' kind 0 its predicted probability, 1 its residual (indicator less probability), 2 the
    ''' Pearson residual, 3 the log odds against the reference group. The plot settings are slot
    ''' settingsSlot, the editing switch slot editSlot; the picture is counted in _bootstrapCount.
    ''' </summary>
    Private Sub WritePredictionPlot(ByVal column As Integer, ByVal kind As Integer, ByVal settingsSlot As Integer, ByVal editSlot As Integer, ByVal titleSlot As Integer)
        LogLinearModelHelpers.WritePredictionPlot(_dataSet, _observations, column, kind, _noteLines(titleSlot), _dataSet.ReportData.VLab(_dataSet.ResponseIndex), CInt(_bandItems(editSlot).ParagraphValues(0)), _bandItems(settingsSlot).ParagraphValues(0), _bootstrapCount, _plotLabels, _panelForm)
    End Sub

    ''' <summary>The ROC curve of each group: sensitivity against 1 - specificity over the cutoffs.</summary>
    Private Sub WriteRocCurve()
        CutoffPlot(Function(sensitivity, specificity, cutoff) 1 - specificity, Function(sensitivity, specificity) {sensitivity})
    End Sub

    ''' <summary>Sensitivity and specificity of each group against the cutoff.</summary>
    Private Sub WriteSensitivitySpecificityPlot()
        CutoffPlot(Function(sensitivity, specificity, cutoff) cutoff, Function(sensitivity, specificity) {sensitivity, specificity})
    End Sub

    ''' <summary>The sum of sensitivity and specificity of each group against the cutoff.</summary>
    Private Sub WriteSensitivitySumPlot()
        CutoffPlot(Function(sensitivity, specificity, cutoff) cutoff, Function(sensitivity, specificity) {sensitivity + specificity})
    End Sub

    ''' <summary>
    ''' A plot over the cutoffs of the row table (BuildCurveReport): for each group, the points
    ''' (x, y) of its counts at each cutoff, one line per group and value.
    ''' </summary>
    Private Sub CutoffPlot(ByVal x As Func(Of Double, Double, Double, Double), ByVal values As Func(Of Double, Double, Double()))
        LogLinearModelHelpers.WriteCutoffPlot(_dataSet, x, values, _dataSet.ReportData.VLab(_dataSet.ResponseIndex), _bootstrapCount, _plotLabels)
    End Sub

End Class
End Namespace
