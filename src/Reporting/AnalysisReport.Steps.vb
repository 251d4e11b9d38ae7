Namespace Reporting
Partial Friend NotInheritable Class AnalysisReport

    ''' <summary>The panel cells, under the name the observation reader reads them.</summary>
    Private ReadOnly Property OptionTable As ReportTypes.CellRecord()
        Get
            Return Grids
        End Get
    End Property

    ''' <summary>
    ''' The settings of the fit from the slots BuildReport read, under the names the search and
    ''' the fit read them, as ReportBuilder12.InitializeModel sets its twin's: the search (slot
    ''' 26), its term limit (slot 125), the predictions kept for the row table and its plots, the
    ''' limits' normal quantile, and the place of the first categorical variable's index in an
    ''' observation (the numeric X variables come first among the variables).
    ''' </summary>
    Private Sub PrepareData()
        Parameters2.CIOffset = Parameters2.numYVars
        Parameters2.Reduce = Parameters2.Parallel
        Parameters2.MaxXVar = Parameters2.maxTerms
        Parameters2.SavePred = Parameters2.hasExtraFlag
        Parameters2.ZValue = Parameters2.CriticalValue
    End Sub

    ''' <summary>
    ''' The full fit's log-likelihoods under the names the summary and term tables read them (the
    ''' model's, the intercept-only model's and the saturated model's), its pseudo R-squared and
    ''' its number of parameters.
    ''' </summary>
    Private Sub UpdateStats()
        Parameters2.ModelLogLike = Parameters2.LogLike
        Parameters2.FullMLogL = Parameters2.LogLike
        Parameters2.InterceptLogLike = Parameters2.LogLikeNull
        Parameters2.ModLogLike = Parameters2.LogLikeNull
        Parameters2.PerfectLogLike = Parameters2.LogLikeSat
        Parameters2.ModelRSquared = Parameters2.RSq
        Parameters2.NumParameters = _subModel.NumBs
    End Sub

    ''' <summary>The mean predicted probabilities by observed group over the rows ModelType selects.</summary>
    Private Sub WriteGroupTable()
        LogLinearModelHelpers.WriteGroupPredictions(Parameters2, _observations, Parameters2.ReportData.VLab(Parameters2.targetVarIndex), SubtitleText, Alignment, HeTestKind, _rulers)
    End Sub

    ''' <summary>
    ''' The plot of design column column against kind (0 probability, 1 residual, 2 Pearson
    ''' residual, 3 log odds) with the plot settings of slot settingsSlot, the editing switch of
    ''' slot editSlot and the title of row label titleSlot; counted in Attempts.
    ''' </summary>
    Private Sub BuildScatterPlot(ByVal column As Integer, ByVal kind As Integer, ByVal settingsSlot As Integer, ByVal editSlot As Integer, ByVal titleSlot As Integer)
        LogLinearModelHelpers.WritePredictionPlot(Parameters2, _observations, column, kind, Rows(titleSlot), Parameters2.ReportData.VLab(Parameters2.targetVarIndex), CInt(Grids(editSlot).ParagraphValues(0)), Grids(settingsSlot).ParagraphValues(0), Attempts, GroupNames, _panelForm)
    End Sub

    ''' <summary>The ROC curve of each group: sensitivity against 1 - specificity over the cutoffs.</summary>
    Private Sub WriteRocCurve()
        LogLinearModelHelpers.WriteCutoffPlot(Parameters2, Function(sensitivity, specificity, cutoff) 1 - specificity, Function(sensitivity, specificity) {sensitivity}, Parameters2.ReportData.VLab(Parameters2.targetVarIndex), Attempts, GroupNames)
    End Sub

    ''' <summary>Sensitivity and specificity of each group against the cutoff.</summary>
    Private Sub WriteSensitivitySpecificityPlot()
        LogLinearModelHelpers.WriteCutoffPlot(Parameters2, Function(sensitivity, specificity, cutoff) cutoff, Function(sensitivity, specificity) {sensitivity, specificity}, Parameters2.ReportData.VLab(Parameters2.targetVarIndex), Attempts, GroupNames)
    End Sub

    ''' <summary>The sum of sensitivity and specificity of each group against the cutoff.</summary>
    Private Sub WriteSensitivityPlusSpecificityPlot()
        LogLinearModelHelpers.WriteCutoffPlot(Parameters2, Function(sensitivity, specificity, cutoff) cutoff, Function(sensitivity, specificity) {sensitivity + specificity}, Parameters2.ReportData.VLab(Parameters2.targetVarIndex), Attempts, GroupNames)
    End Sub

End Class
End Namespace
