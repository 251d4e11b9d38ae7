' Fits log-linear submodels for the report in one of two ways, chosen by _model.Shift. With Shift
' = 0 it fits the model with every X, can first refit once per term with that term's Xs left out,
' and then marks all Xs as included. Otherwise it runs a forward search of up to _model.Window
' steps, each adding the ready term whose fit raises the log likelihood most; with Shift = 2 it
' also tries swapping included terms. All fits go through ModelFitter.Fit. The working candidate
' lives in _secondarySubModel and the best fit so far in _tertiarySubModel, and each step is
' logged in _detailRows and _poissonSummaries before the best model is refit into _subModel.
Namespace Reporting

    Partial Friend NotInheritable Class ReportWriter

        Private Sub RunStepwiseSearch()
            'This code in this section is a translation of the the FORTRAN code
            '  in PR. It uses a classic expand-the-submodel algorithm instead
            '  of the algorithm normally used by RENLEVO. The loop, GO TO
            '  structure was chosen to make the FORTRAN to VB translation.

            If _model.Shift = 0 Then
                ReDim _model.XIncludedInSub(_model.ModelType.NumXs)
                ' Only the count of active Xs is set here; the X list already held in
                ' _subModel.IXD is used as it stands.
                _subModel.NumActiveXs = _model.ModelType.NumXs

                If _writeTermSections <> 0 Then
                    ' The loop starts after the intercept term, so the intercept is never left
                    ' out.
                    For TermIndex = 1 + _model.ModelType.Intercept To _model.ModelType.NumTerms
                        ProgressReporter.DoEvents()
                        ' The clone lets each leave-one-term-out fit change its own copy without
                        ' touching _subModel.
                        _secondarySubModel = CType(_subModel.Clone(), FENBEFEN.PRSubModelType)
                        ReDim _secondarySubModel.IXD(_model.ModelType.NumXs)
                        ColumnIndex = 0
                        For ActiveIndex = 1 To _model.ModelType.NumXs
                            ' IXD keeps every X not owned by this term. For example, with 6 Xs
                            ' where Xs 3 and 4 belong to term 2, pass 2 gives IXD = 1, 2, 5, 6 and
                            ' NumActiveXs = 4.
                            If _model.ModelType.df(ActiveIndex).Term <> TermIndex Then
                                ColumnIndex = ColumnIndex + 1
                                _secondarySubModel.IXD(ColumnIndex) = ActiveIndex
                            End If
                        Next
                        _secondarySubModel.NumActiveXs = ColumnIndex
                        ModelFitter.Fit(_model, _secondarySubModel, Rows, _panelForm)

                        _model.ModelType.Terms(TermIndex).LogLike = _secondarySubModel.LogLike
                    Next
                End If

                ModelFitter.Fit(_model, _subModel, Rows, _panelForm)
                ' A non-empty _model.Model after the fit ends the routine before any results are
                ' copied into _model.
                If (Len(_model.Model) > 0) Then
                    Exit Sub
                End If
                _model.Iterations2 = _subModel.Iterations
                _model.Lower = _subModel.LogLike
                Call SetupColumns()
                If (Len(_model.Model) > 0) Then
                    Exit Sub
                End If
                ReDim _model.XIncludedInSub(_model.ModelType.NumXs)
                For ActiveIndex = 1 To _model.ModelType.NumXs
                    _model.XIncludedInSub(ActiveIndex) = 1
                Next

            Else
                'In FORTRAN there is no need to redim the ISUB vector.
                '  Fortran has a feature not available in VB.Net, Dimensions with constants like:
                '  Dim ISUB(0:S.NumTerms). The index of zero is available but is not in the array.
                ReDim _model.XIncludedInSub(_model.ModelType.NumTerms)
                ' The search cannot take more steps than there are terms, and Window also sets the
                ' size of _poissonSummaries.
                If (_model.Window > _model.ModelType.NumTerms) Then
                    _model.Window = _model.ModelType.NumTerms
                End If

                ' _detailRows starts with room for 100 steps and grows by 50 whenever _stepCount
                ' passes its capacity.
                _detailCapacity = 100
                _stepCount = 0
                ReDim _detailRows(_detailCapacity)
                ReDim _poissonSummaries(_model.Window + 1)

                _secondarySubModel = CType(_subModel.Clone(), FENBEFEN.PRSubModelType)
                ' The intercept is always in the submodel, and its summary takes _model.Variance
                ' as its log likelihood.
                If (_model.ModelType.Intercept <> 0) Then
                    _model.XIncludedInSub(1) = 1
                    _subModel.IXD(1) = 1

                    _poissonSummaries(1).NumTerms = 1
                    _poissonSummaries(1).NumXs = 1
                    _poissonSummaries(1).LogLike = _model.Variance
                End If

                ' _bestLogLike is not reset between steps, so a term is added only if its fit
                ' beats every earlier fit. That is what stops the search once no candidate
                ' improves it.
                _bestLogLike = -1.7E+308
                For _rowOffset = _model.ModelType.Intercept + 1 To _model.Window
                    _columnCount = 0

                    ' IXD is rebuilt from the terms already included, and each candidate's Xs are
                    ' written after position _endRow.
                    Call LogLinearModelHelpers.CollectDfVariables(_model.ModelType, _secondarySubModel.IXD, _model.XIncludedInSub, _endRow)
                    _selectedIndex = 0
                    For TermIndex = _model.ModelType.Intercept + 1 To _model.ModelType.NumTerms

                        If (LogLinearModelHelpers.IsTermReadyToAdd(TermIndex, _model.PeriodNumber, _model.ModelType, _model.XIncludedInSub) = 1) Then

                            ColumnIndex = _endRow

                            ' The slots used by the previous candidate are cleared first. If that
                            ' candidate had 3 dfs and this one has 1, slots _endRow+2 and
                            ' _endRow+3 would otherwise keep stale X indices.
                            If (_selectedIndex > 0) Then
                                For _dfIndex = 1 To _selectedIndex
                                    ColumnIndex = ColumnIndex + 1
                                    _secondarySubModel.IXD(ColumnIndex) = 0
                                Next
                            End If

                            ColumnIndex = _endRow
                            _selectedIndex = _model.ModelType.Terms(TermIndex).NumDF
                            For _dfIndex = 1 To _selectedIndex
                                ColumnIndex = ColumnIndex + 1
                                _secondarySubModel.IXD(ColumnIndex) = _model.ModelType.Terms(TermIndex).df(_dfIndex)
                            Next
                            _secondarySubModel.NumActiveXs = ColumnIndex
                            Call ModelFitter.Fit(_model, _secondarySubModel, Rows, _panelForm)

                            ' After the first fit, an intercept-only entry is written once as
                            ' detail row 1, so later steps start at row 2.
                            If (_model.ModelType.Intercept = 1) Then
                                If (_stepCount = 0) Then
                                    _stepCount = 1
                                    _detailRows(_stepCount).Action = 1
                                    _detailRows(_stepCount).Varin = 1
                                    _detailRows(_stepCount).LogLike = _model.Variance
                                    _detailRows(_stepCount).MX = 1
                                    _detailRows(_stepCount).NumTerms = 1

                                    _poissonSummaries(1).LogLike = _model.Variance
                                    _poissonSummaries(1).NumTerms = 1
                                    _poissonSummaries(1).NumXs = 1
                                End If
                            End If

                            ' Each improving candidate is snapshotted into _tertiarySubModel, and
                            ' its summary is stored in slot _rowOffset.
                            If (_bestLogLike < _secondarySubModel.LogLike) Then
                                _bestLogLike = _secondarySubModel.LogLike
                                _columnCount = TermIndex

                                _poissonSummaries(_rowOffset).LogLike = _secondarySubModel.LogLike
                                _poissonSummaries(_rowOffset).NumTerms = _rowOffset
                                _poissonSummaries(_rowOffset).NumXs = _secondarySubModel.NumActiveXs

                                _tertiarySubModel = CType(_secondarySubModel.Clone(), FENBEFEN.PRSubModelType)
                            End If
                        End If
                    Next

                    ' No ready term improved the best log likelihood, so the search ends early
                    ' with the best fit so far.
                    If (_columnCount = 0) Then
                        _secondarySubModel = CType(_tertiarySubModel.Clone(), FENBEFEN.PRSubModelType)
                        Exit For
                    End If

                    ' Add the X that most increases the log likelihood to the submodel
                    _stepCount = _stepCount + 1
                    If (_stepCount > _detailCapacity) Then
                        _detailCapacity = _detailCapacity + 50
                        ReDim Preserve _detailRows(_detailCapacity)
                    End If
                    ' Action 1 marks an added term. NumTerms is the step index, which counts the
                    ' intercept when there is one.
                    _detailRows(_stepCount).Action = 1
                    _detailRows(_stepCount).Varin = _columnCount
                    _detailRows(_stepCount).LogLike = _bestLogLike
                    _detailRows(_stepCount).MX = _tertiarySubModel.NumActiveXs
                    _detailRows(_stepCount).NumTerms = _rowOffset

                    _rowCount = _columnCount
                    ' Marking the winner included lets the helper calls treat it as part of the
                    ' submodel on the next step.
                    _model.XIncludedInSub(_columnCount) = 1

                    _secondarySubModel = CType(_tertiarySubModel.Clone(), FENBEFEN.PRSubModelType)
                    ' The swap search runs only when Shift is 2 and the submodel has more than the
                    ' intercept plus one X.
                    If (_secondarySubModel.NumActiveXs > _model.ModelType.Intercept + 1) And _model.Shift = 2 Then
                        Do
                            _repeatSearch = 0
                            For _gridLines = _model.ModelType.Intercept + 1 To _model.ModelType.NumTerms
                                If (LogLinearModelHelpers.IsTermSplittable(_gridLines, _model.PeriodNumber, _model.ModelType, _model.XIncludedInSub) = 1) Then
                                    _secondTermEntered = 0 ' Set this flag to indicate that a second X was not entered.
                                    ' The term is dropped on trial; it is put back further down
                                    ' unless a replacement is kept.
                                    _model.XIncludedInSub(_gridLines) = 0  'Just dropped the X
                                    For _recordIndex = _model.ModelType.Intercept + 1 To _model.ModelType.NumTerms
                                        ' Every other ready term is tried in place of the dropped
                                        ' one, with IXD rebuilt from the whole inclusion list.
                                        If (LogLinearModelHelpers.IsTermReadyToAdd(_recordIndex, _model.PeriodNumber, _model.ModelType, _model.XIncludedInSub) = 1 And _recordIndex <> _gridLines) Then
                                            _model.XIncludedInSub(_recordIndex) = 1
                                            Call LogLinearModelHelpers.CollectDfVariables(_model.ModelType, _secondarySubModel.IXD, _model.XIncludedInSub, _endRow)
                                            _secondarySubModel.NumActiveXs = _endRow
                                            Call ModelFitter.Fit(_model, _secondarySubModel, Rows, _panelForm)

                                            ' A replacement is kept only if it beats the best log
                                            ' likelihood. It is logged as Action 2, and Exit For
                                            ' moves on to the next droppable term.
                                            If (_bestLogLike < _secondarySubModel.LogLike) Then
                                                ' Store new best two X result
                                                _tertiarySubModel = CType(_secondarySubModel.Clone(), FENBEFEN.PRSubModelType)

                                                _bestLogLike = _secondarySubModel.LogLike
                                                _secondTermEntered = _recordIndex
                                                _repeatSearch = 1

                                                _poissonSummaries(_rowOffset).LogLike = _secondarySubModel.LogLike
                                                _poissonSummaries(_rowOffset).NumTerms = _rowOffset
                                                _poissonSummaries(_rowOffset).NumXs = _secondarySubModel.NumActiveXs

                                                _stepCount = _stepCount + 1
                                                If (_stepCount > _detailCapacity) Then
                                                    _detailCapacity = _detailCapacity + 50
                                                    ReDim Preserve _detailRows(_detailCapacity)
                                                End If
                                                _detailRows(_stepCount).Action = 2
                                                _detailRows(_stepCount).Varin = _recordIndex
                                                _detailRows(_stepCount).VarOut = _gridLines
                                                _detailRows(_stepCount).LogLike = _secondarySubModel.LogLike
                                                _detailRows(_stepCount).MX = _secondarySubModel.NumActiveXs
                                                _detailRows(_stepCount).NumTerms = _rowOffset
                                                Exit For
                                            End If

                                            ' The failed candidate is undone, and the working
                                            ' submodel goes back to the best one.
                                            _model.XIncludedInSub(_recordIndex) = 0
                                            _secondarySubModel = CType(_tertiarySubModel.Clone(), FENBEFEN.PRSubModelType)
                                        End If
                                    Next
                                    ' No replacement was kept, so the dropped term is restored.
                                    If (_secondTermEntered = 0) Then
                                        _model.XIncludedInSub(_gridLines) = 1
                                    End If
                                End If
                            Next
                        Loop Until (_repeatSearch <> 1)

                    End If
                    ' The best log likelihood reached in this step is stored with the working
                    ' submodel.
                    _secondarySubModel.LLBest = _bestLogLike
                Next

                ' The best submodel is refit, and that fit becomes _subModel. Its iterations and
                ' log likelihood go into _model.
                _secondarySubModel = CType(_tertiarySubModel.Clone(), FENBEFEN.PRSubModelType)
                Call ModelFitter.Fit(_model, _secondarySubModel, Rows, _panelForm)
                _subModel = CType(_secondarySubModel.Clone(), FENBEFEN.PRSubModelType)
                _subModel.LLBest = _bestLogLike

                _model.Iterations2 = _subModel.Iterations
                _model.Lower = _subModel.LogLike
                If (_model.Variance < _model.Sigma) Then
                    ' This measures how much of the gap between Variance and Sigma the best fit
                    ' covers. For example, Variance = -120, Sigma = -100 and LLBest = -105 give 15
                    ' / 20 = 0.75.
                    _model.Maximum = Math.Abs((_subModel.LLBest - _model.Variance) / Math.Abs(_model.Sigma - _model.Variance))
                Else
                    _model.Maximum = 0
                End If

            End If
        End Sub

    End Class

End Namespace
