' Fits the Cox model either by entering every X at once or by forward stepwise selection over
' terms, and stores the fit statistics on _analysis. Both paths fit through
' CoxRegressionMethods.FitModel, then compute a pseudo R-squared, the baseline hazard and
' residuals from the final _model. The stepwise path refits the scratch clone _secondaryCoxModel
' for each candidate and keeps the best fit so far in _referenceCoxModel, which becomes _model at
' the end. Each step is logged in _stepwiseDetails and _stepwiseSummaries, and _analysis.TermIn
' marks which terms are in.
Namespace Reporting
    Partial Friend NotInheritable Class CoxReportBuilder

#Region "Methods"

        ''' <summary>
        ''' SelectionMethod 0 takes every X at once. Any other value runs forward stepwise
        ''' selection, and a value of 2 also tries swapping terms after each step.
        ''' </summary>
        Private Sub RunStepwiseSelection()
            If _analysis.SelectionMethod = 0 Then
                ' Here TermIn is indexed by X, not by term as in the stepwise branch.
                ReDim _analysis.TermIn(_analysis.DataSet.NumXs)
                _model.NumActiveXs = _analysis.DataSet.NumXs
                If _gridColumns Then
                    ' For each term, fits a model that leaves out that term's Xs and stores its
                    ' log-likelihood in Terms(term).LogLike. For example, with Xs 1 and 2 in term
                    ' 1 and Xs 3 and 4 in term 2, dropping term 1 gives XDNum(1) = 3, XDNum(2) = 4
                    ' and NumActiveXs = 2.
                    For _termIndex = 1 To _analysis.DataSet.NumTerms
                        ProgressReporter.DoEvents()
                        _secondaryCoxModel = CType(_model.Clone, Cox.CoxModelType)
                        ' ReDim gives the clone a new zeroed array, so the list built below does
                        ' not write into the array _model holds.
                        ReDim _secondaryCoxModel.XDNum(_analysis.DataSet.NumXs)
                        _catIndex = 0
                        For _currentIndex = 1 To _analysis.DataSet.NumXs
                            If _analysis.DataSet.df(_currentIndex).Term <> _termIndex Then _catIndex += 1 : _secondaryCoxModel.XDNum(_catIndex) = _currentIndex
                        Next
                        _secondaryCoxModel.NumActiveXs = _catIndex
                        CoxRegressionMethods.FitModel(_analysis, _secondaryCoxModel, _records, _panel)
                        _analysis.DataSet.Terms(_termIndex).LogLike = _secondaryCoxModel.LogLike
                    Next
                End If
                CoxRegressionMethods.FitModel(_analysis, _model, _records, _panel)
                _analysis.LogLike = _model.LogLike
                _analysis.LogLike0 = _model.LogLike0
                ' The exponent is negative only when the fit beats the null log-likelihood, so
                ' RSquared falls between 0 and 1. Otherwise it is set to 0.
                If _analysis.LogLike0 < _analysis.LogLike Then
                    ' Pseudo R-squared over n = NumDeaths + NumCensored. For example, LL0 = -100,
                    ' LL = -90 and n = 50 give 2/50 * -10 = -0.4, exp(-0.4) = 0.670, so the value
                    ' is 0.330.
                    _analysis.RSquared = 1 - Math.Exp(2.0# / (_analysis.NumDeaths + _analysis.NumCensored) * (_analysis.LogLike0 - _analysis.LogLike))
                Else
                    _analysis.RSquared = 0.0#
                End If
                CoxRegressionMethods.ComputeBaselineHazard(_analysis, _records, _model, _panel)
                CoxRegressionMethods.ComputeResiduals(_analysis, _records, _model, _panel)
                ' On an error, these early returns leave Iterations, the layout and TermIn unset.
                If Len(_analysis.ErrorMessage) > 0 Then Return
                _analysis.Iterations = _model.Iterations
                InitializeLayout()
                If Len(_analysis.ErrorMessage) > 0 Then Return
                ReDim _analysis.TermIn(_analysis.DataSet.NumXs)
                ' Every X from 1 to NumXs is marked as in, and slot 0 stays 0.
                For _currentIndex = 1 To _analysis.DataSet.NumXs : _analysis.TermIn(_currentIndex) = 1 : Next
            Else
                ReDim _analysis.TermIn(_analysis.DataSet.NumTerms)
                ' The cap keeps the step loop and _stepwiseSummaries within the number of terms.
                If _analysis.MaxTerms > _analysis.DataSet.NumTerms Then _analysis.MaxTerms = _analysis.DataSet.NumTerms
                ' The detail log starts with 100 rows and grows by 50 whenever a new row would
                ' pass that limit.
                _logCapacity = 100
                _logRowCount = 0
                ReDim _stepwiseDetails(_logCapacity)
                ReDim _stepwiseSummaries(_analysis.MaxTerms + 1)
                _secondaryCoxModel = CType(_model.Clone, Cox.CoxModelType)
                ' This starts far below any real log-likelihood, so the first fitted candidate is
                ' accepted. It is not reset between steps, so a later candidate must beat the best
                ' fit of every earlier step.
                _logLikelihood = -1.7E+308
                For _stepIndex = 1 To _analysis.MaxTerms
                    _bestTerm = 0
                    ' The Xs of terms already in fill the first _includedXCount slots, and each
                    ' candidate's Xs are appended after them.
                    LogLinearModelHelpers.CollectDfVariables(_analysis.DataSet, _secondaryCoxModel.XDNum, _analysis.TermIn, _includedXCount)
                    _candidateDfCount = 0
                    For _termIndex = 1 To _analysis.DataSet.NumTerms
                        If LogLinearModelHelpers.IsTermReadyToAdd(_termIndex, _analysis.ModelHierarchy, _analysis.DataSet, _analysis.TermIn) = 1 Then
                            ' Zeroes the slots the previous candidate wrote after the included Xs.
                            ' For example, with 3 included Xs and a previous candidate of 2 df,
                            ' slots 4 and 5 are cleared, and a new 1-df candidate then fills slot
                            ' 4, giving NumActiveXs = 4.
                            _catIndex = _includedXCount
                            If _candidateDfCount > 0 Then
                                For _dfIndex = 1 To _candidateDfCount
                                    _catIndex += 1 : _secondaryCoxModel.XDNum(_catIndex) = 0
                                Next
                            End If
                            _catIndex = _includedXCount : _candidateDfCount = _analysis.DataSet.Terms(_termIndex).NumDF
                            For _dfIndex = 1 To _candidateDfCount : _catIndex += 1 : _secondaryCoxModel.XDNum(_catIndex) = _analysis.DataSet.Terms(_termIndex).df(_dfIndex) : Next
                            _secondaryCoxModel.NumActiveXs = _catIndex
                            CoxRegressionMethods.FitModel(_analysis, _secondaryCoxModel, _records, _panel)
                            _analysis.LogLike0 = _secondaryCoxModel.LogLike0
                            ' Only the first candidate fit of the whole run records the null model
                            ' as detail row 1 with Action 0, and seeds summary 1.
                            If _logRowCount = 0 Then
                                _logRowCount = 1
                                _stepwiseDetails(_logRowCount).Action = 0 : _stepwiseDetails(_logRowCount).Varin = 0 : _stepwiseDetails(_logRowCount).LogLike = _secondaryCoxModel.LogLike0 : _stepwiseDetails(_logRowCount).MX = 0 : _stepwiseDetails(_logRowCount).NumTerms = 0
                                _stepwiseSummaries(1).LogLike = _secondaryCoxModel.LogLike0 : _stepwiseSummaries(1).NumTerms = 0 : _stepwiseSummaries(1).NumXs = 0
                            End If
                            If _logLikelihood < _secondaryCoxModel.LogLike Then
                                _logLikelihood = _secondaryCoxModel.LogLike : _bestTerm = _termIndex
                                ' The winning fit is cloned, because _secondaryCoxModel is refit
                                ' for the next candidate.
                                _stepwiseSummaries(_stepIndex).LogLike = _secondaryCoxModel.LogLike : _stepwiseSummaries(_stepIndex).NumTerms = _stepIndex : _stepwiseSummaries(_stepIndex).NumXs = _secondaryCoxModel.NumActiveXs : _referenceCoxModel = CType(_secondaryCoxModel.Clone, Cox.CoxModelType)
                            End If
                        End If
                    Next
                    ' No candidate beat the best log-likelihood, so selection stops at the
                    ' previous step's model.
                    If _bestTerm = 0 Then
                        _secondaryCoxModel = CType(_referenceCoxModel.Clone, Cox.CoxModelType)
                        Exit For
                    Else
                        _logRowCount += 1
                        ' For example, row 101 grows the array to 150 rows and keeps the existing
                        ' rows.
                        If _logRowCount > _logCapacity Then
                            _logCapacity += 50 : ReDim Preserve _stepwiseDetails(_logCapacity)
                        End If
                        _stepwiseDetails(_logRowCount).Action = 1 : _stepwiseDetails(_logRowCount).Varin = _bestTerm : _stepwiseDetails(_logRowCount).LogLike = _logLikelihood : _stepwiseDetails(_logRowCount).MX = _referenceCoxModel.NumActiveXs : _stepwiseDetails(_logRowCount).NumTerms = _stepIndex : _rowCount2 = _bestTerm : _analysis.TermIn(_bestTerm) = 1 : _secondaryCoxModel = CType(_referenceCoxModel.Clone, Cox.CoxModelType)
                        ' The swap phase runs only when the model has more than one X. Each pass
                        ' takes out one removable term and tries every ready term in its place.
                        If _secondaryCoxModel.NumActiveXs > 1 And _analysis.SelectionMethod = 2 Then
                            Do
                                _swapMade = 0
                                For _removedTerm = 1 To _analysis.DataSet.NumTerms
                                    If LogLinearModelHelpers.IsTermSplittable(_removedTerm, _analysis.ModelHierarchy, _analysis.DataSet, _analysis.TermIn) = 1 Then
                                        ' The term is marked out first, so that IsTermReadyToAdd
                                        ' judges candidates against the reduced model.
                                        _replacementTerm = 0 : _analysis.TermIn(_removedTerm) = 0
                                        For _addedTerm = 1 To _analysis.DataSet.NumTerms
                                            If LogLinearModelHelpers.IsTermReadyToAdd(_addedTerm, _analysis.ModelHierarchy, _analysis.DataSet, _analysis.TermIn) = 1 And _addedTerm <> _removedTerm Then
                                                ' Rebuilds the full X list from TermIn, with the
                                                ' added term included, before refitting.
                                                _analysis.TermIn(_addedTerm) = 1 : LogLinearModelHelpers.CollectDfVariables(_analysis.DataSet, _secondaryCoxModel.XDNum, _analysis.TermIn, _includedXCount) : _secondaryCoxModel.NumActiveXs = _includedXCount : CoxRegressionMethods.FitModel(_analysis, _secondaryCoxModel, _records, _panel)
                                                If _logLikelihood < _secondaryCoxModel.LogLike Then
                                                    ' A swap is kept only if it strictly raises the best
                                                    ' log-likelihood. The set of terms is finite, so the
                                                    ' Do loop ends once no swap can improve the fit.
                                                    _referenceCoxModel = CType(_secondaryCoxModel.Clone, Cox.CoxModelType) : _logLikelihood = _secondaryCoxModel.LogLike : _replacementTerm = _addedTerm : _swapMade = 1 : _stepwiseSummaries(_stepIndex).LogLike = _secondaryCoxModel.LogLike : _stepwiseSummaries(_stepIndex).NumTerms = _stepIndex : _stepwiseSummaries(_stepIndex).NumXs = _secondaryCoxModel.NumActiveXs
                                                    _logRowCount += 1
                                                    If _logRowCount > _logCapacity Then
                                                        _logCapacity += 50 : ReDim Preserve _stepwiseDetails(_logCapacity)
                                                    End If
                                                    _stepwiseDetails(_logRowCount).Action = 2 : _stepwiseDetails(_logRowCount).Varin = _addedTerm : _stepwiseDetails(_logRowCount).VarOut = _removedTerm : _stepwiseDetails(_logRowCount).LogLike = _secondaryCoxModel.LogLike : _stepwiseDetails(_logRowCount).MX = _secondaryCoxModel.NumActiveXs : _stepwiseDetails(_logRowCount).NumTerms = _stepIndex
                                                    Exit For
                                                End If
                                                ' The trial term is dropped and the scratch model
                                                ' reset to the best fit before the next trial.
                                                _analysis.TermIn(_addedTerm) = 0 : _secondaryCoxModel = CType(_referenceCoxModel.Clone, Cox.CoxModelType)
                                            End If
                                        Next
                                        ' With no better replacement, the removed term goes back
                                        ' in.
                                        If _replacementTerm = 0 Then _analysis.TermIn(_removedTerm) = 1
                                    End If
                                Next
                            Loop While _swapMade = 1
                        End If
                        _secondaryCoxModel.LLBest = _logLikelihood
                    End If
                Next
                ' Refits the best model found, and the copy of it becomes _model for the
                ' statistics that follow.
                _secondaryCoxModel = CType(_referenceCoxModel.Clone, Cox.CoxModelType)
                CoxRegressionMethods.FitModel(_analysis, _secondaryCoxModel, _records, _panel)
                _model = CType(_secondaryCoxModel.Clone, Cox.CoxModelType)
                _analysis.Iterations = _model.Iterations
                _analysis.LogLike = _model.LogLike
                ' LogLike0 here is the value taken from the last candidate fit.
                If _analysis.LogLike0 < _analysis.LogLike Then
                    _analysis.RSquared = 1 - Math.Exp(2.0# / (_analysis.NumDeaths + _analysis.NumCensored) * (_analysis.LogLike0 - _analysis.LogLike))
                Else
                    _analysis.RSquared = 0.0#
                End If
                CoxRegressionMethods.ComputeBaselineHazard(_analysis, _records, _model, _panel)
                CoxRegressionMethods.ComputeResiduals(_analysis, _records, _model, _panel)
            End If
        End Sub

#End Region

    End Class
End Namespace
