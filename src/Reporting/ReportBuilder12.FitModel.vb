' Fits a log-linear model for a report, either by fitting one fixed set of terms or by a forward
' stepwise search that can also swap terms. Every fit goes through LogLinearModelHelpers.FitModel,
' using a primary sub-model plus secondary and tertiary clones that serve as the working candidate
' and the best model so far. Both paths copy the final iterations, log-likelihoods, R-squared and
' status from the chosen sub-model into the shared data set. FitModel on the helper sets
' ErrorMessage on failure, which the fixed-model path checks before going on.
Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder12

        ''' <summary>
        ''' Expects _dataSet, _subModel and _observations to be filled. In the stepwise branch it
        ''' also leaves the search trace in _detailTerms and _poissonSummaries.
        ''' </summary>
        Private Sub FitModel()
            Dim firstLabel As Integer = 0
            ' Column labels are built before any fit, so term and column metadata in ReportData
            ' are ready for the loops below.
            ModelBuilder2.BuildColumnLabels(firstLabel, _dataSet.NumFactors, _dataSet.FactorMissingCount, _dataSet.ReportData)

            ' SearchMethod 0 fits the full term set once. Any other value runs the stepwise
            ' search, and the value 2 also allows swaps.
            If _dataSet.SearchMethod = 0 Then
                ' Only this main fit keeps predictions, Hessian and coefficients. The drop-one
                ' refits below turn these off.
                _subModel.SavePred = 1
                _subModel.SaveHessian = 1
                _subModel.SaveBeta = 1
                _subModel.Model = StringTable.GetString(1108940)
                LogLinearModelHelpers.FitModel(_observations, _dataSet, _subModel, _panelForm)
                If Len(_dataSet.ErrorMessage) > 0 Then
                    Return
                End If
                _dataSet.Iterations = _subModel.Iterations
                _dataSet.LogLike = _subModel.LogLike
                _dataSet.LogLikeSat = _subModel.LogLikeSat
                ' R-squared is the share of the null-to-saturated log-likelihood gap that the
                ' model covers. For example, LogLikeNull -120, LogLike -100 and LogLikeSat -80
                ' give 20/40 = 0.5. A model no better than the null model scores 0.
                If _dataSet.LogLike > _dataSet.LogLikeNull Then
                    _dataSet.RSquared = Math.Abs(_dataSet.LogLikeNull - _dataSet.LogLike) / Math.Abs(_dataSet.LogLikeSat - _dataSet.LogLikeNull)
                Else
                    _dataSet.RSquared = 0
                End If
                _dataSet.ConEps = _subModel.ConEps
                _dataSet.Message = _subModel.Message
                _dataSet.IError = _subModel.IError
                ' Statistics run on the full fit before the drop-one refits, which overwrite
                ' _secondarySubModel but not _subModel.
                CalculateStatistics()
                If Len(_dataSet.ErrorMessage) > 0 Then
                    Return
                End If

                ' When _resultCode is nonzero, each non-intercept term is refitted without its
                ' columns, and the log-likelihood is stored on that term for later comparison.
                If _resultCode <> 0 Then
                    For _columnTotal = 1 + _dataSet.ReportData.Intercept To _dataSet.ReportData.NumTerms
                        ProgressReporter.DoEvents()
                        _secondarySubModel = CType(_subModel.Clone(), ModelTypes.MLSubModelType)
                        ' IXD is used from index 1, so it is sized NumXs+1 and slot 0 is left
                        ' unused.
                        _secondarySubModel.IXD = New Integer(_dataSet.ReportData.NumXs) {}
                        _chartRows = 0
                        ' Keeps every column whose owning term is not the dropped one. For
                        ' example, column terms [1,2,2,3] with term 2 dropped give IXD(1)=1,
                        ' IXD(2)=4 and NumActiveXs=2.
                        For _precisionDigits = 1 To _dataSet.ReportData.NumXs
                            If _dataSet.ReportData.df(_precisionDigits).Term <> _columnTotal Then
                                _chartRows = _chartRows + 1
                                _secondarySubModel.IXD(_chartRows) = _precisionDigits
                            End If
                        Next
                        ' The fit reads only the first NumActiveXs entries of IXD.
                        _secondarySubModel.NumActiveXs = _chartRows
                        _secondarySubModel.SavePred = 0
                        _secondarySubModel.SaveHessian = 0
                        _secondarySubModel.SaveBeta = 0
                        _secondarySubModel.Model = StringTable.GetString(1108979) & _dataSet.ReportData.Terms(_columnTotal).Name
                        LogLinearModelHelpers.FitModel(_observations, _dataSet, _secondarySubModel, _panelForm)
                        ' Only the log-likelihood of the reduced fit is kept. The clone is
                        ' replaced on the next term.
                        _dataSet.ReportData.Terms(_columnTotal).LogLike = _secondarySubModel.LogLike
                    Next
                End If

                ' In the fixed model every column counts as active, so ActiveTerms is indexed by
                ' column here and by term in the stepwise branch.
                _dataSet.ActiveTerms = New Integer(_dataSet.ReportData.NumXs) {}
                For _precisionDigits = 1 To _dataSet.ReportData.NumXs
                    _dataSet.ActiveTerms(_precisionDigits) = 1
                Next
            Else
                ' ActiveTerms is a 0/1 flag per term, from 1 to NumTerms. It drives
                ' CollectDfVariables and the hierarchy checks.
                _dataSet.ActiveTerms = New Integer(_dataSet.ReportData.NumTerms) {}
                ' The search cannot add more terms than exist.
                If _dataSet.MaxTerms > _dataSet.ReportData.NumTerms Then
                    _dataSet.MaxTerms = _dataSet.ReportData.NumTerms
                End If
                ' The step trace starts with room for 100 entries and grows by 50 when full.
                _categoryCount = 100
                _detailTermCount = 0
                _detailTerms = New PoissonModels.PoisSSDetType(_categoryCount) {}
                ' One summary slot per model size, from 1 to MaxTerms.
                _poissonSummaries = New PoissonModels.PoisSSSumType(_dataSet.MaxTerms + 1) {}
                _secondarySubModel = CType(_subModel.Clone(), ModelTypes.MLSubModelType)
                _secondarySubModel.SavePred = 0
                _secondarySubModel.SaveHessian = 0
                _secondarySubModel.SaveBeta = 0
                ' With an intercept, term 1 starts active as the one-term base model.
                If _dataSet.ReportData.Intercept = 1 Then
                    _poissonSummaries(1).NumTerms = 1
                    _poissonSummaries(1).NumXs = 1
                    _dataSet.ActiveTerms(1) = 1
                End If
                ' _minValue holds the best log-likelihood found so far. It starts near the lowest
                ' Double so the first fit always wins. It is not reset between steps, so a later
                ' step must beat every earlier fit.
                _minValue = -1.7E+308

                ' Each pass tries to add one term. _repeatCount is the model size in terms after
                ' the addition.
                For _repeatCount = _dataSet.ReportData.Intercept + 1 To _dataSet.MaxTerms
                    _sampleSize = 0
                    ' Writes the columns of the active terms into IXD and returns their count in
                    ' _startRow. Candidate columns are appended after that position.
                    LogLinearModelHelpers.CollectDfVariables(_dataSet.ReportData, _secondarySubModel.IXD, _dataSet.ActiveTerms, _startRow)
                    _endRow = 0
                    ' _sampleSize records the index of the best term to add in this pass, or 0 if
                    ' none improves.
                    For _columnTotal = _dataSet.ReportData.Intercept + 1 To _dataSet.ReportData.NumTerms
                        If LogLinearModelHelpers.IsTermReadyToAdd(_columnTotal, _dataSet.Hierarchy, _dataSet.ReportData, _dataSet.ActiveTerms) = 1 Then
                            _chartRows = _startRow
                            ' Clears the previous candidate's columns after _startRow. For
                            ' example, with _startRow 3 and a previous candidate of 2 df, IXD(4)
                            ' and IXD(5) become 0 before the next candidate writes its own
                            ' columns.
                            If _endRow > 0 Then
                                For _dfNumerator = 1 To _endRow
                                    _chartRows = _chartRows + 1
                                    _secondarySubModel.IXD(_chartRows) = 0
                                Next
                            End If
                            _chartRows = _startRow
                            ' _endRow remembers this candidate's width, so the next candidate can
                            ' clear it.
                            _endRow = _dataSet.ReportData.Terms(_columnTotal).NumDF
                            For _dfNumerator = 1 To _endRow
                                _chartRows = _chartRows + 1
                                _secondarySubModel.IXD(_chartRows) = _dataSet.ReportData.Terms(_columnTotal).df(_dfNumerator)
                            Next
                            _secondarySubModel.NumActiveXs = _chartRows
                            LogLinearModelHelpers.FitModel(_observations, _dataSet, _secondarySubModel, _panelForm)
                            ' On the first fit of the search, the intercept-only model is logged
                            ' as trace entry 1 and summary 1, using the null log-likelihood.
                            If _dataSet.ReportData.Intercept = 1 AndAlso _detailTermCount = 0 Then
                                _detailTermCount = 1
                                _detailTerms(_detailTermCount).Action = 1
                                _detailTerms(_detailTermCount).Varin = 1
                                _detailTerms(_detailTermCount).LogLike = _dataSet.LogLikeNull
                                _detailTerms(_detailTermCount).MX = 1
                                _detailTerms(_detailTermCount).NumTerms = 1
                                _poissonSummaries(1).LogLike = _dataSet.LogLikeNull
                                _poissonSummaries(1).NumTerms = 1
                                _poissonSummaries(1).NumXs = 1
                            End If
                            ' A candidate is kept only if it strictly beats the best so far. Its
                            ' fitted sub-model is cloned into _tertiarySubModel as the best model.
                            If _minValue < _secondarySubModel.LogLike Then
                                _minValue = _secondarySubModel.LogLike
                                _sampleSize = _columnTotal
                                _poissonSummaries(_repeatCount).LogLike = _secondarySubModel.LogLike
                                _poissonSummaries(_repeatCount).NumTerms = _repeatCount
                                _poissonSummaries(_repeatCount).NumXs = _secondarySubModel.NumActiveXs
                                _tertiarySubModel = CType(_secondarySubModel.Clone(), ModelTypes.MLSubModelType)
                            End If
                        End If
                    Next

                    ' Stops the search when no eligible term improves the log-likelihood, and
                    ' restores the best model.
                    If _sampleSize = 0 Then
                        _secondarySubModel = CType(_tertiarySubModel.Clone(), ModelTypes.MLSubModelType)
                        Exit For
                    End If

                    ' Action 1 trace entries record an addition: the term added, the
                    ' log-likelihood, the column count and the model size.
                    _detailTermCount = _detailTermCount + 1
                    If _detailTermCount > _categoryCount Then
                        _categoryCount = _categoryCount + 50
                        ReDim Preserve _detailTerms(_categoryCount)
                    End If
                    _detailTerms(_detailTermCount).Action = 1
                    _detailTerms(_detailTermCount).Varin = _sampleSize
                    _detailTerms(_detailTermCount).LogLike = _minValue
                    _detailTerms(_detailTermCount).MX = _tertiarySubModel.NumActiveXs
                    _detailTerms(_detailTermCount).NumTerms = _repeatCount
                    ' The chosen term becomes active, so the next pass's CollectDfVariables
                    ' includes its columns.
                    _dataSet.ActiveTerms(_sampleSize) = 1
                    _secondarySubModel = CType(_tertiarySubModel.Clone(), ModelTypes.MLSubModelType)

                    ' Swaps are tried only under SearchMethod 2, and only once the model has more
                    ' than the intercept plus one column.
                    If _secondarySubModel.NumActiveXs > _dataSet.ReportData.Intercept + 1 And _dataSet.SearchMethod = 2 Then
                        Do
                            ' _lagCount becomes 1 when any swap in this pass improves the model.
                            ' The pass then repeats until a full pass finds no improvement.
                            _lagCount = 0
                            For _candidateTerm = _dataSet.ReportData.Intercept + 1 To _dataSet.ReportData.NumTerms
                                ' Each active term that IsTermSplittable approves is removed in
                                ' turn and replaced by each term that is then ready to add.
                                If LogLinearModelHelpers.IsTermSplittable(_candidateTerm, _dataSet.Hierarchy, _dataSet.ReportData, _dataSet.ActiveTerms) = 1 Then
                                    _seedOffset = 0
                                    ' The candidate is switched off first, so IsTermReadyToAdd
                                    ' judges replacements against the reduced model.
                                    _dataSet.ActiveTerms(_candidateTerm) = 0
                                    For _poissonCount = _dataSet.ReportData.Intercept + 1 To _dataSet.ReportData.NumTerms
                                        ' Re-adding the removed term itself is excluded, since
                                        ' that would only restore the current model.
                                        If LogLinearModelHelpers.IsTermReadyToAdd(_poissonCount, _dataSet.Hierarchy, _dataSet.ReportData, _dataSet.ActiveTerms) = 1 And Not (_poissonCount = _candidateTerm) Then
                                            _dataSet.ActiveTerms(_poissonCount) = 1
                                            LogLinearModelHelpers.CollectDfVariables(_dataSet.ReportData, _secondarySubModel.IXD, _dataSet.ActiveTerms, _startRow)
                                            _secondarySubModel.NumActiveXs = _startRow
                                            LogLinearModelHelpers.FitModel(_observations, _dataSet, _secondarySubModel, _panelForm)
                                            ' The first improving replacement is accepted at once.
                                            ' The new term stays active, the removed one stays
                                            ' off, and an Action 2 entry records Varin as the term
                                            ' in and VarOut as the term out.
                                            If _minValue < _secondarySubModel.LogLike Then
                                                _tertiarySubModel = CType(_secondarySubModel.Clone(), ModelTypes.MLSubModelType)
                                                _minValue = _secondarySubModel.LogLike
                                                _seedOffset = _poissonCount
                                                _lagCount = 1
                                                _poissonSummaries(_repeatCount).LogLike = _secondarySubModel.LogLike
                                                _poissonSummaries(_repeatCount).NumTerms = _repeatCount
                                                _poissonSummaries(_repeatCount).NumXs = _secondarySubModel.NumActiveXs
                                                _detailTermCount = _detailTermCount + 1
                                                If _detailTermCount > _categoryCount Then
                                                    _categoryCount = _categoryCount + 50
                                                    ReDim Preserve _detailTerms(_categoryCount)
                                                End If
                                                _detailTerms(_detailTermCount).Action = 2
                                                _detailTerms(_detailTermCount).Varin = _poissonCount
                                                _detailTerms(_detailTermCount).VarOut = _candidateTerm
                                                _detailTerms(_detailTermCount).LogLike = _secondarySubModel.LogLike
                                                _detailTerms(_detailTermCount).MX = _secondarySubModel.NumActiveXs
                                                _detailTerms(_detailTermCount).NumTerms = _repeatCount
                                                Exit For
                                            End If
                                            ' A rejected replacement is switched off, and the
                                            ' working sub-model is reset from the best model.
                                            _dataSet.ActiveTerms(_poissonCount) = 0
                                            _secondarySubModel = CType(_tertiarySubModel.Clone(), ModelTypes.MLSubModelType)
                                        End If
                                    Next
                                    ' With no accepted replacement, the removed term is restored.
                                    If _seedOffset = 0 Then
                                        _dataSet.ActiveTerms(_candidateTerm) = 1
                                    End If
                                End If
                            Next
                        Loop While _lagCount = 1
                    End If
                    ' Each pass stores the best log-likelihood reached on the working sub-model.
                    _secondarySubModel.LLBest = _minValue
                Next

                ' The best model is refitted with predictions, Hessian and coefficients saved. It
                ' then becomes _subModel, so all later use sees the selected model.
                _secondarySubModel = CType(_tertiarySubModel.Clone(), ModelTypes.MLSubModelType)
                _secondarySubModel.SavePred = 1
                _secondarySubModel.SaveHessian = 1
                _secondarySubModel.SaveBeta = 1
                LogLinearModelHelpers.FitModel(_observations, _dataSet, _secondarySubModel, _panelForm)
                _subModel = CType(_secondarySubModel.Clone(), ModelTypes.MLSubModelType)
                _dataSet.Iterations = _subModel.Iterations
                _dataSet.LogLike = _subModel.LogLike
                _dataSet.LogLikeSat = _subModel.LogLikeSat
                ' This uses the same R-squared rule as the fixed-model branch.
                If _dataSet.LogLikeNull < _dataSet.LogLike Then
                    _dataSet.RSquared = Math.Abs(_dataSet.LogLikeNull - _dataSet.LogLike) / Math.Abs(_dataSet.LogLikeSat - _dataSet.LogLikeNull)
                Else
                    _dataSet.RSquared = 0
                End If
                _dataSet.ConEps = _subModel.ConEps
                _dataSet.Message = _subModel.Message
                _dataSet.IError = _subModel.IError
            End If

            ' When results are stored, the start row is read from band item 148's first paragraph
            ' value and truncated to Integer. Binned weights are then computed from the final
            ' _subModel.
            If _dataSet.StoreResults = 1 Then
                _dataSet.StoreStartRow = CInt(MathHelper.ReadDouble(_bandItems(148).ParagraphValues(0)))
                LogLinearModelHelpers.ComputeBinnedWeights(_dataSet, _subModel, _observations, _panelForm)
            End If
        End Sub

    End Class

End Namespace
