' Fits the Cox regression for the report, either as one full model over every predictor column or
' by stepwise selection over terms. Both paths call CoxRegressionMethods.FitModel, which fills
' LogLike, LogLike0 and Iterations on the model it is given. Both then compute a likelihood-based
' R², the baseline hazard and the residuals from the final model held in _coxModel. The shared
' _analysis.Ss array records what is in the model: one flag per column in the full-model path, one
' flag per term in the selection path. Selection works on clones of _coxModel, keeping the best
' fit so far in _reducedModel and its log-likelihood in _yMinimum.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23

#Region " Methods "

    ''' <summary>
    ''' Runs the path chosen by ModelCode: 0 fits all columns at once, any other value runs forward
    ''' selection, and 2 also tries swapping terms after each addition.
    ''' </summary>
    Private Sub RunSelection()

        'All progressive steps to estimate/solve the regression
        If _analysis.ModelCode = 0 Then
            ' New Integer(n) {} gives n+1 slots, so columns are indexed 1 to NumXs and index 0 is
            ' left unused.
            _analysis.Ss = New Integer(_analysis.DataSet.NumXs) {}
            _coxModel.NumActiveXs = _analysis.DataSet.NumXs
            If _groupSize <> 0 Then
                ' For each term, fit the model without that term's columns and store its
                ' log-likelihood on the term, for comparison with the full model's log-likelihood.
                For _termIndex = 1 To _analysis.DataSet.NumTerms
                    Call ProgressReporter.DoEvents()
                    _currentModel = CType(_coxModel.Clone(), Cox.CoxModelType)
                    ' A fresh XDNum per pass means the column list built here is not written into
                    ' _coxModel.XDNum.
                    _currentModel.XDNum = New Integer(_analysis.DataSet.NumXs) {}
                    _colIndex = 0
                    ' Packs every column whose Term differs from the current term into XDNum from
                    ' index 1; e.g. with 5 columns where columns 2 and 3 belong to term 1, that
                    ' pass gives XDNum 1,4,5 and NumActiveXs 3.
                    For _currentX = 1 To _analysis.DataSet.NumXs
                        If _analysis.DataSet.df(_currentX).Term <> _termIndex Then
                            _colIndex += 1
                            _currentModel.XDNum(_colIndex) = _currentX
                        End If
                    Next _currentX
                    _currentModel.NumActiveXs = _colIndex
                    CoxRegressionMethods.FitModel(_analysis, _currentModel, _records, _notesPanel)
                    _analysis.DataSet.Terms(_termIndex).LogLike = _currentModel.LogLike
                Next
            End If
            CoxRegressionMethods.FitModel(_analysis, _coxModel, _records, _notesPanel)
            _analysis.LogLike = _coxModel.LogLike
            _analysis.LogLike0 = _coxModel.LogLike0
            ' Likelihood-ratio R² over all subjects, e.g. 100 subjects, LogLike0 -200 and LogLike
            ' -190 give 1 - exp(0.02 * -10) = 1 - 0.8187 = 0.1813; a fit no better than the null
            ' model gives 0.
            If _analysis.LogLike0 < _analysis.LogLike Then
                _analysis.Rhat2 = 1.0 - Math.Exp(2.0 / (_analysis.NumFailed + _analysis.NumCensored) * (_analysis.LogLike0 - _analysis.LogLike))
            Else
                _analysis.Rhat2 = 0.0
            End If
            CoxRegressionMethods.ComputeBaselineHazard(_analysis, _records, _coxModel, _notesPanel)
            CoxRegressionMethods.ComputeResiduals(_analysis, _records, _coxModel, _notesPanel)
            ' Stops before the layout if the hazard or residual step set an error, leaving
            ' Iterations unset and every column flag at 0.
            If Len(_analysis.ErrorMessage) > 0 Then
                Exit Sub
            Else
                _analysis.Iterations = _coxModel.Iterations
                Call InitializeLayout()
            End If
            ' InitializeLayout can also leave an error message, so it is checked again before the
            ' flags are filled.
            If Len(_analysis.ErrorMessage) > 0 Then
                Exit Sub
            End If
            ' Marks every column as in the model; index 0 stays 0.
            _analysis.Ss = New Integer(_analysis.DataSet.NumXs) {}
            For _currentX = 1 To _analysis.DataSet.NumXs
                _analysis.Ss(_currentX) = 1
            Next _currentX
        Else
            _analysis.Ss = New Integer(_analysis.DataSet.NumTerms) {}
            'reset to default
            If _analysis.MaxX > _analysis.DataSet.NumTerms Then _analysis.MaxX = _analysis.DataSet.NumTerms
            _logCapacity = 100
            _logRowCount = 0
            ' The detail log starts with 100 rows and grows by 50 when full; the summaries hold
            ' one row per step plus one.
            ReDim _stepwiseDetails(_logCapacity)
            ReDim _stepwiseSummaries(_analysis.MaxX + 1)
            _currentModel = CType(_coxModel.Clone(), Cox.CoxModelType)
            ' _yMinimum holds the highest log-likelihood found so far; it starts near the lowest
            ' Double so the first fit beats it, and it is never reset, so a term is added only if
            ' it beats every earlier fit, swaps included.
            _yMinimum = -1.7E+308
            For _stepIndex = 1 To _analysis.MaxX
                _bestTerm = 0
                ' Lists the columns of the terms already flagged in Ss; _includedXCount is their
                ' count, and candidate columns are written after them.
                LogLinearModelHelpers.CollectDfVariables(_analysis.DataSet, _currentModel.XDNum, _analysis.Ss, _includedXCount)
                _candidateDfCount = 0
                For _termIndex = 1 To _analysis.DataSet.NumTerms
                    ' Each term the helper reports as ready is fitted as the included columns plus
                    ' that term's columns.
                    If LogLinearModelHelpers.IsTermReadyToAdd(_termIndex, _analysis.Hierarchy, _analysis.DataSet, _analysis.Ss) = 1 Then
                        _colIndex = _includedXCount
                        'add free variable
                        If _candidateDfCount > 0 Then
                            For _dfIndex = 1 To _candidateDfCount
                                _colIndex = _colIndex + 1
                                _currentModel.XDNum(_colIndex) = 0
                            Next _dfIndex
                        End If
                        'not in model
                        'add the terms
                        _colIndex = _includedXCount
                        _candidateDfCount = _analysis.DataSet.Terms(_termIndex).NumDF
                        For _dfIndex = 1 To _candidateDfCount
                            _colIndex = _colIndex + 1
                            _currentModel.XDNum(_colIndex) = _analysis.DataSet.Terms(_termIndex).df(_dfIndex)
                        Next _dfIndex
                        _currentModel.NumActiveXs = _colIndex
                        CoxRegressionMethods.FitModel(_analysis, _currentModel, _records, _notesPanel)
                        ' LogLike0 is the null-model log-likelihood, taken from each candidate
                        ' fit; the last one is used for R² at the end.
                        _analysis.LogLike0 = _currentModel.LogLike0
                        ' The first fit of the run also records the null model as log row 1 with
                        ' Action 0 and as summary row 1; that summary row is overwritten once step
                        ' 1 picks a term.
                        If _logRowCount = 0 Then
                            _logRowCount = 1
                            _stepwiseDetails(_logRowCount).Action = 0
                            _stepwiseDetails(_logRowCount).Varin = 0
                            _stepwiseDetails(_logRowCount).LogLike = _currentModel.LogLike0
                            _stepwiseDetails(_logRowCount).MX = 0
                            _stepwiseDetails(_logRowCount).NumTerms = 0
                            _stepwiseSummaries(1).LogLike = _currentModel.LogLike0
                            _stepwiseSummaries(1).NumTerms = 0
                            _stepwiseSummaries(1).NumXs = 0
                        End If
                        ' Only a strict improvement counts, so on ties the lower-numbered term is
                        ' kept.
                        If _yMinimum < _currentModel.LogLike Then
                            _yMinimum = _currentModel.LogLike
                            _bestTerm = _termIndex
                            _stepwiseSummaries(_stepIndex).LogLike = _currentModel.LogLike
                            _stepwiseSummaries(_stepIndex).NumTerms = _stepIndex
                            _stepwiseSummaries(_stepIndex).NumXs = _currentModel.NumActiveXs
                            _reducedModel = CType(_currentModel.Clone(), Cox.CoxModelType)
                        End If
                    End If
                Next _termIndex
                ' No ready term beat the best log-likelihood, so the best model is restored and no
                ' more terms are added.
                If _bestTerm = 0 Then
                    _currentModel = CType(_reducedModel.Clone(), Cox.CoxModelType)
                    Exit For
                Else
                    'add the best term to the model
                    _logRowCount = _logRowCount + 1
                    ' The log row for an addition holds Action 1, the term added, the new best
                    ' log-likelihood, the column count and the step number.
                    If _logRowCount > _logCapacity Then
                        _logCapacity = _logCapacity + 50
                        ReDim Preserve _stepwiseDetails(_logCapacity)
                    End If
                    _stepwiseDetails(_logRowCount).Action = 1
                    _stepwiseDetails(_logRowCount).Varin = _bestTerm
                    _stepwiseDetails(_logRowCount).LogLike = _yMinimum
                    _stepwiseDetails(_logRowCount).MX = _reducedModel.NumActiveXs
                    _stepwiseDetails(_logRowCount).NumTerms = _stepIndex
                    _sampleCount = _bestTerm
                    ' Flagging the term makes CollectDfVariables include its columns on the next
                    ' step.
                    _analysis.Ss(_bestTerm) = 1
                    _currentModel = CType(_reducedModel.Clone(), Cox.CoxModelType)
                End If
                ' With ModelCode 2, each pass tries to replace every term the helper allows to be
                ' taken out with another addable term; passes repeat while any replacement was
                ' accepted, and each accepted one must strictly raise the best log-likelihood.
                If _currentModel.NumActiveXs > 1 And _analysis.ModelCode = 2 Then
                    Do
                        _swapMade = 0
                        For _removedTerm = 1 To _analysis.DataSet.NumTerms
                            If LogLinearModelHelpers.IsTermSplittable(_removedTerm, _analysis.Hierarchy, _analysis.DataSet, _analysis.Ss) = 1 Then
                                _replacementTerm = 0
                                'temporarily remove term
                                _analysis.Ss(_removedTerm) = 0
                                For _addedTerm = 1 To _analysis.DataSet.NumTerms
                                    If LogLinearModelHelpers.IsTermReadyToAdd(_addedTerm, _analysis.Hierarchy, _analysis.DataSet, _analysis.Ss) = 1 And _addedTerm <> _removedTerm Then
                                        'try the other term
                                        _analysis.Ss(_addedTerm) = 1
                                        ' Rebuilds XDNum from the flags, now without the removed
                                        ' term and with the one being tried.
                                        LogLinearModelHelpers.CollectDfVariables(_analysis.DataSet, _currentModel.XDNum, _analysis.Ss, _includedXCount)
                                        _currentModel.NumActiveXs = _includedXCount
                                        CoxRegressionMethods.FitModel(_analysis, _currentModel, _records, _notesPanel)
                                        'test for yes
                                        If _yMinimum < _currentModel.LogLike Then
                                            'reset best
                                            _reducedModel = CType(_currentModel.Clone(), Cox.CoxModelType)
                                            _yMinimum = _currentModel.LogLike
                                            _replacementTerm = _addedTerm
                                            _swapMade = 1
                                            'load the best ss sum
                                            _stepwiseSummaries(_stepIndex).LogLike = _currentModel.LogLike
                                            _stepwiseSummaries(_stepIndex).NumTerms = _stepIndex
                                            _stepwiseSummaries(_stepIndex).NumXs = _currentModel.NumActiveXs
                                            _logRowCount = _logRowCount + 1
                                            If _logRowCount > _logCapacity Then
                                                _logCapacity = _logCapacity + 50
                                                ReDim Preserve _stepwiseDetails(_logCapacity)
                                            End If
                                            ' Swap rows use Action 2 with both the term put in and
                                            ' the term taken out.
                                            _stepwiseDetails(_logRowCount).Action = 2
                                            _stepwiseDetails(_logRowCount).Varin = _addedTerm
                                            _stepwiseDetails(_logRowCount).VarOut = _removedTerm
                                            _stepwiseDetails(_logRowCount).LogLike = _currentModel.LogLike
                                            _stepwiseDetails(_logRowCount).MX = _currentModel.NumActiveXs
                                            _stepwiseDetails(_logRowCount).NumTerms = _stepIndex
                                            ' Keeps the swap: the removed term stays cleared and
                                            ' the added term stays flagged, and the next removable
                                            ' term is tried against this new model.
                                            Exit For
                                        End If
                                        'nothing better
                                        _analysis.Ss(_addedTerm) = 0
                                        ' Undoes the trial; CollectDfVariables overwrote XDNum, so
                                        ' the best model is restored from its clone.
                                        _currentModel = CType(_reducedModel.Clone(), Cox.CoxModelType)
                                    End If
                                Next _addedTerm
                                ' No replacement improved the fit, so the removed term goes back
                                ' in.
                                If _replacementTerm = 0 Then
                                    'put it back
                                    _analysis.Ss(_removedTerm) = 1
                                End If
                            End If
                        Next _removedTerm
                    Loop While _swapMade = 1
                End If
                ' Stores the best log-likelihood reached so far on the working model.
                _currentModel.LLBest = _yMinimum
            Next _stepIndex
            ' The final model is the best one found; it is fitted once more and copied into
            ' _coxModel for the hazard and residual steps.
            _currentModel = CType(_reducedModel.Clone(), Cox.CoxModelType)
            CoxRegressionMethods.FitModel(_analysis, _currentModel, _records, _notesPanel)
            _coxModel = CType(_currentModel.Clone(), Cox.CoxModelType)
            _analysis.Iterations = _coxModel.Iterations
            _analysis.LogLike = _coxModel.LogLike
            ' Same R² as the full-model path, using LogLike0 from the last candidate fit.
            If _analysis.LogLike0 < _analysis.LogLike Then
                _analysis.Rhat2 = 1.0 - Math.Exp(2.0 / (_analysis.NumFailed + _analysis.NumCensored) * (_analysis.LogLike0 - _analysis.LogLike))
            Else
                _analysis.Rhat2 = 0.0
            End If
            CoxRegressionMethods.ComputeBaselineHazard(_analysis, _records, _coxModel, _notesPanel)
            CoxRegressionMethods.ComputeResiduals(_analysis, _records, _coxModel, _notesPanel)
        End If
    End Sub

#End Region

End Class
End Namespace
