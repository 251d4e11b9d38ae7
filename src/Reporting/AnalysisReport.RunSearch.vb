' Fits the report's log-linear model either as one full fit or through a forward stepwise search
' over terms. When Reduce is zero, all x columns are fitted together. If Bins is set, each term is
' then dropped in turn and the log-likelihood without it is recorded. Otherwise terms are added
' one per step by best log-likelihood, with a swap pass when Reduce is 2, and the chosen model is
' refitted with predictions, Hessian and betas saved. Both paths leave the fit statistics in
' Parameters2, and binned weights follow when predictions are requested.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisReport

    Private Sub RunSearch()
        Dim P1 As Integer

        ' Column labels are built before any fit. P1 is passed in at its default value of zero.
        ModelBuilder2.BuildColumnLabels(P1, Parameters2.N, Parameters2.NIN, Parameters2.ReportData)

        If Parameters2.Reduce = 0 Then
            ' Only this full fit saves predictions, Hessian and betas. The drop-one fits below
            ' switch these off on their clones.
            _subModel.SavePred = 1 : _subModel.SaveHessian = 1
            _subModel.SaveBeta = 1
            _subModel.Model = StringTable.GetString(1108940)
            LogLinearModelHelpers.FitModel(_observations, Parameters2, _subModel, _panelForm)
            ' A failed fit leaves ErrorMessage non-empty, so the routine returns before copying
            ' any statistic from the sub-model.
            If Len(Parameters2.ErrorMessage) > 0 Then
                Return
            End If
            Parameters2.Iterations = _subModel.Iterations
            Parameters2.LogLike = _subModel.LogLike : Parameters2.LogLikeSat = _subModel.LogLikeSat

            ' RSq is the share of the null-to-saturated gap that the model closes. For example,
            ' null -200, model -150 and saturated -100 give 50/100 = 0.5. A model no better than
            ' the null scores 0.
            If Parameters2.LogLike > Parameters2.LogLikeNull Then
                Parameters2.RSq = Math.Abs(Parameters2.LogLikeNull - Parameters2.LogLike) / Math.Abs(Parameters2.LogLikeSat - Parameters2.LogLikeNull)
            Else
                Parameters2.RSq = 0.0R
            End If
            Parameters2.ConEps = _subModel.ConEps : Parameters2.Message = _subModel.Message : Parameters2.IError = _subModel.IError
            ' UpdateStats can also set ErrorMessage, so it is checked a second time before the
            ' drop-one fits.
            UpdateStats()
            If Len(Parameters2.ErrorMessage) > 0 Then
                Return
            End If
            If Bins <> 0 Then
                ' Starting at 1 + Intercept skips the intercept term, so it is never dropped. With
                ' an intercept and four terms, margins 2 to 4 are tried.
                For Margin = 1 + Parameters2.ReportData.Intercept To Parameters2.ReportData.NumTerms
                    ProgressReporter.DoEvents()
                    ' Each drop-one fit works on a clone, so _subModel keeps the full fit's saved
                    ' results.
                    SecondarySubModel = _subModel.Clone()
                    ReDim SecondarySubModel.IXD(Parameters2.ReportData.NumXs)
                    Order = 0
                    ' IXD gets every x index whose term is not Margin, packed from slot 1. With
                    ' five x columns where 3 and 4 belong to Margin, IXD becomes 1, 2, 5 and
                    ' NumActiveXs becomes 3.
                    For ItemIndex = 1 To Parameters2.ReportData.NumXs
                        If Parameters2.ReportData.df(ItemIndex).Term <> Margin Then
                            Order = Order + 1
                            SecondarySubModel.IXD(Order) = ItemIndex
                        End If
                    Next ItemIndex
                    SecondarySubModel.NumActiveXs = Order
                    SecondarySubModel.SavePred = 0 : SecondarySubModel.SaveHessian = 0 : SecondarySubModel.SaveBeta = 0
                    SecondarySubModel.Model = StringTable.GetString(1108979) & Parameters2.ReportData.Terms(Margin).Name
                    LogLinearModelHelpers.FitModel(_observations, Parameters2, SecondarySubModel, _panelForm)
                    ' This stored value is the log-likelihood of the model without this term, kept
                    ' for comparison with the full fit.
                    Parameters2.ReportData.Terms(Margin).LogLike = SecondarySubModel.LogLike
                Next Margin
            End If

            ' On this path IZ flags x columns and every one is marked in. The stepwise path sizes
            ' and uses it per term instead.
            ReDim Parameters2.IZ(Parameters2.ReportData.NumXs)
            For ItemIndex = 1 To Parameters2.ReportData.NumXs
                Parameters2.IZ(ItemIndex) = 1
            Next ItemIndex
        Else
            'Stepwise
            ReDim Parameters2.IZ(Parameters2.ReportData.NumTerms)
            ' A step cannot add more terms than exist, so the step limit is capped at NumTerms.
            If Parameters2.MaxXVar > Parameters2.ReportData.NumTerms Then Parameters2.MaxXVar = Parameters2.ReportData.NumTerms

            ' DetailRows logs each add or swap. It starts with 100 slots and grows by 50 whenever
            ' DetailCount passes the current size.
            Ordinal = 100 : DetailCount = 0
            ReDim DetailRows(Ordinal)
            ' SumRows holds one summary per step count, indexed by Repeats, so it needs MaxXVar +
            ' 1 slots.
            ReDim SumRows(Parameters2.MaxXVar + 1)
            SecondarySubModel = _subModel.Clone()
            SecondarySubModel.SavePred = 0 : SecondarySubModel.SaveHessian = 0 : SecondarySubModel.SaveBeta = 0
            ' With an intercept, term 1 is in the model from the start and counts as step 1.
            If Parameters2.ReportData.Intercept = 1 Then
                SumRows(1).NumTerms = 1 : SumRows(1).NumXs = 1
                Parameters2.IZ(1) = 1
            End If
            ' LowerBound is never reset between steps. A candidate must therefore beat the best
            ' log-likelihood reached so far, and a step that cannot improve on it adds nothing.
            LowerBound = -1.7E+308
            For Repeats = Parameters2.ReportData.Intercept + 1 To Parameters2.MaxXVar
                SampleCount = 0
                ' The x columns of terms already flagged in IZ are packed into IXD, and Sequence
                ' returns how many there are. Each candidate's columns are appended after them.
                LogLinearModelHelpers.CollectDfVariables(Parameters2.ReportData, SecondarySubModel.IXD, Parameters2.IZ, Sequence)
                Marker = 0
                For Margin = Parameters2.ReportData.Intercept + 1 To Parameters2.ReportData.NumTerms
                    If LogLinearModelHelpers.IsTermReadyToAdd(Margin, Parameters2.IDep, Parameters2.ReportData, Parameters2.IZ) = 1 Then
                        Order = Sequence
                        ' The previous candidate's columns are cleared first. If it added 3
                        ' columns and this one adds 2, slots Sequence+1 to Sequence+3 are zeroed,
                        ' then Sequence+1 and Sequence+2 are refilled.
                        If Marker > 0 Then
                            For Precision = 1 To Marker
                                Order = Order + 1
                                SecondarySubModel.IXD(Order) = 0
                            Next Precision
                        End If
                        Order = Sequence
                        Marker = Parameters2.ReportData.Terms(Margin).NumDF
                        For Precision = 1 To Marker
                            Order = Order + 1
                            SecondarySubModel.IXD(Order) = Parameters2.ReportData.Terms(Margin).df(Precision)
                        Next Precision
                        SecondarySubModel.NumActiveXs = Order
                        LogLinearModelHelpers.FitModel(_observations, Parameters2, SecondarySubModel, _panelForm)
                        ' The intercept-only null model is logged once, as detail row 1, before
                        ' the first candidate can be recorded.
                        If Parameters2.ReportData.Intercept = 1 AndAlso DetailCount = 0 Then
                            DetailCount = 1 : DetailRows(DetailCount).Action = 1 : DetailRows(DetailCount).Varin = 1 : DetailRows(DetailCount).LogLike = Parameters2.LogLikeNull
                            DetailRows(DetailCount).MX = 1 : DetailRows(DetailCount).NumTerms = 1
                            SumRows(1).LogLike = Parameters2.LogLikeNull : SumRows(1).NumTerms = 1 : SumRows(1).NumXs = 1
                        End If
                        ' The best candidate of the step is remembered by term number in
                        ' SampleCount. A snapshot is kept in TertiarySubModel so later trial fits
                        ' cannot overwrite it.
                        If LowerBound < SecondarySubModel.LogLike Then
                            LowerBound = SecondarySubModel.LogLike
                            SampleCount = Margin
                            SumRows(Repeats).LogLike = SecondarySubModel.LogLike : SumRows(Repeats).NumTerms = Repeats : SumRows(Repeats).NumXs = SecondarySubModel.NumActiveXs
                            TertiarySubModel = SecondarySubModel.Clone()
                        End If
                    End If
                Next Margin
                ' A non-zero SampleCount means some candidate improved the log-likelihood. That
                ' term is flagged in IZ and its fit becomes the base for the next step.
                If SampleCount <> 0 Then
                    DetailCount = DetailCount + 1
                    ' At the 101st row, for example, Ordinal rises to 150 and the existing rows
                    ' are preserved.
                    If DetailCount > Ordinal Then Ordinal = Ordinal + 50 : ReDim Preserve DetailRows(Ordinal)
                    DetailRows(DetailCount).Action = 1 : DetailRows(DetailCount).Varin = SampleCount : DetailRows(DetailCount).LogLike = LowerBound : DetailRows(DetailCount).MX = TertiarySubModel.NumActiveXs : DetailRows(DetailCount).NumTerms = Repeats
                    Parameters2.IZ(SampleCount) = 1
                    SecondarySubModel = TertiarySubModel.Clone()
                    ' The swap pass runs only when Reduce is 2 and the model holds more than the
                    ' intercept plus one column.
                    If SecondarySubModel.NumActiveXs > Parameters2.ReportData.Intercept + 1 And Parameters2.Reduce = 2 Then
                        'Check if a variable can be removed
                        Do
                            Quantile = 0
                            For Offset = Parameters2.ReportData.Intercept + 1 To Parameters2.ReportData.NumTerms
                                If LogLinearModelHelpers.IsTermSplittable(Offset, Parameters2.IDep, Parameters2.ReportData, Parameters2.IZ) = 1 Then
                                    ' The term is taken out of IZ on trial. Revision records which
                                    ' replacement, if any, is accepted.
                                    Revision = 0 : Parameters2.IZ(Offset) = 0
                                    For Generation = Parameters2.ReportData.Intercept + 1 To Parameters2.ReportData.NumTerms
                                        ' Each replacement is fitted with the removed term absent.
                                        ' It is accepted only if the log-likelihood beats the best
                                        ' so far.
                                        If LogLinearModelHelpers.IsTermReadyToAdd(Generation, Parameters2.IDep, Parameters2.ReportData, Parameters2.IZ) = 1 And Generation <> Offset Then
                                            Parameters2.IZ(Generation) = 1
                                            LogLinearModelHelpers.CollectDfVariables(Parameters2.ReportData, SecondarySubModel.IXD, Parameters2.IZ, Sequence)
                                            SecondarySubModel.NumActiveXs = Sequence
                                            LogLinearModelHelpers.FitModel(_observations, Parameters2, SecondarySubModel, _panelForm)
                                            If LowerBound < SecondarySubModel.LogLike Then
                                                TertiarySubModel = SecondarySubModel.Clone()
                                                LowerBound = SecondarySubModel.LogLike
                                                Revision = Generation
                                                Quantile = 1
                                                SumRows(Repeats).LogLike = SecondarySubModel.LogLike : SumRows(Repeats).NumTerms = Repeats : SumRows(Repeats).NumXs = SecondarySubModel.NumActiveXs
                                                DetailCount = DetailCount + 1
                                                If DetailCount > Ordinal Then Ordinal = Ordinal + 50 : ReDim Preserve DetailRows(Ordinal)
                                                DetailRows(DetailCount).Action = 2 : DetailRows(DetailCount).Varin = Generation : DetailRows(DetailCount).VarOut = Offset
                                                DetailRows(DetailCount).LogLike = SecondarySubModel.LogLike : DetailRows(DetailCount).MX = SecondarySubModel.NumActiveXs : DetailRows(DetailCount).NumTerms = Repeats
                                                ' The first improving swap is logged as action 2
                                                ' with both terms. The scan then moves to the next
                                                ' Offset, and a further pass is triggered through
                                                ' Quantile.
                                                Exit For 'Exit the for loop - another model has been chosen
                                            Else
                                                'Redo the model back
                                                Parameters2.IZ(Generation) = 0
                                                ' A rejected replacement is unflagged, and the model
                                                ' is restored from the last accepted snapshot.
                                                SecondarySubModel = TertiarySubModel.Clone()
                                            End If
                                        End If
                                    Next Generation
                                    ' With no accepted replacement, the removed term goes back in.
                                    ' After a swap it stays out.
                                    If Revision = 0 Then
                                        Parameters2.IZ(Offset) = 1
                                    End If
                                End If
                            Next Offset
                        Loop While Quantile = 1 'Continue when a variable is dropped
                    End If
                Else
                    ' When no candidate improves, the best model so far is restored and the search
                    ' ends early.
                    SecondarySubModel = TertiarySubModel.Clone()
                    Exit For 'Exit the num terms loop
                End If
                ' The best log-likelihood so far is carried on the working model into the next
                ' step's fits.
                SecondarySubModel.LLBest = LowerBound
            Next Repeats
            ' The final stepwise model is refitted with saving switched on, so predictions,
            ' Hessian and betas exist for it, and it then replaces _subModel.
            SecondarySubModel = TertiarySubModel.Clone()
            SecondarySubModel.SavePred = 1 : SecondarySubModel.SaveHessian = 1 : SecondarySubModel.SaveBeta = 1
            LogLinearModelHelpers.FitModel(_observations, Parameters2, SecondarySubModel, _panelForm)
            _subModel = SecondarySubModel.Clone()
            Parameters2.Iterations = _subModel.Iterations
            Parameters2.LogLike = _subModel.LogLike : Parameters2.LogLikeSat = _subModel.LogLikeSat
            ' This uses the same RSq rule as the full-fit path.
            If Parameters2.LogLikeNull < Parameters2.LogLike Then
                Parameters2.RSq = Math.Abs(Parameters2.LogLikeNull - Parameters2.LogLike) / Math.Abs(Parameters2.LogLikeSat - Parameters2.LogLikeNull)
            Else
                Parameters2.RSq = 0.0R
            End If
            Parameters2.ConEps = _subModel.ConEps : Parameters2.Message = _subModel.Message : Parameters2.IError = _subModel.IError

        End If

        If Parameters2.SavePred = 1 Then
            ' The weight setting is read from the first paragraph value of grid 148 and rounded to
            ' an integer before the binned weights are computed.
            Parameters2.WF = CInt(MathHelper.ReadDouble(Grids(148).ParagraphValues(0)))
            ' This runs after either path, using whichever model ended up in _subModel.
            LogLinearModelHelpers.ComputeBinnedWeights(Parameters2, _subModel, _observations, _panelForm)

        End If

    End Sub
End Class
End Namespace
