' Fits a log-linear model either on a fixed set of terms or by a stepwise search that adds terms
' one at a time, then stores the fit's log-likes, R-square and status in Data. With SearchMethod 0
' the working SubModel is fitted once and, when StyleIndex is set, refitted with each term dropped
' to record per-term log-likes. Otherwise candidate fits run on the SecondarySubModel clone, the
' best so far is held in TertiarySubModel, and each accepted step is logged in DetailRows and
' SummaryRows, with swap passes added when SearchMethod is 2. The chosen model is refitted with
' results saved, and binned weights follow when ShowReport is 1.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class BestSubsetSelector
    Private Sub FitBestSubset()
        Dim i As Integer

        Call ModelUtilities2.AssignFactorLabels(i, Data.FactorCount, Data.LevelCount, Data.ReportData)

        If Data.SearchMethod = 0 Then
            ' The single full fit keeps predictions, Hessian and coefficients, which the
            ' statistics and report steps read afterwards.
            SubModel.SavePred = 1 : SubModel.SaveHessian = 1
            SubModel.SaveBeta = 1 : SubModel.Model = StringTable.GetString(1108940)
            Call LogLinearModelHelpers.FitModel(ObservationHistory, Data, SubModel, ParentPanel)
            If Len(Data.ErrorMessage) > 0 Then Exit Sub
            Data.Iterations = SubModel.Iterations
            Data.LogLike = SubModel.LogLike
            Data.LogLikeSat = SubModel.LogLikeSat
            ' R-square is the share of the gap between the null and saturated log-likes that the
            ' model closes; for example null -120, model -100, saturated -80 gives 20 / 40 = 0.5.
            ' A model no better than null gets 0.
            If Data.LogLike > Data.NullLogLike Then
                Data.Rsquare = Abs(Data.NullLogLike - Data.LogLike) / Abs(Data.LogLikeSat - Data.NullLogLike)
            Else
                Data.Rsquare = 0#
            End If
            Data.TheDF = SubModel.ConEps
            Data.Message = SubModel.Message
            Data.IError = SubModel.IError
            Call ComputeModelStatistics()
            If Len(Data.ErrorMessage) > 0 Then Exit Sub

            If StyleIndex Then
                'Drop one term at a time to get log-likes for each term
                For Phase2 = 1 + Data.ReportData.Intercept To Data.ReportData.NumTerms
                    Call ProgressReporter.DoEvents()
                    ' Each drop-one fit works on a clone with saving turned off, so SubModel keeps
                    ' its saved full-model results and only the log-like is taken.
                    SecondarySubModel = SubModel.Clone
                    ReDim SecondarySubModel.IXD(Data.ReportData.NumXs)
                    ' IXD lists every column except those of term Phase2; with 4 columns where
                    ' columns 2 and 3 belong to the term, IXD becomes 1, 4 and NumActiveXs is 2.
                    FirstIndex = 0 : For Width = 1 To Data.ReportData.NumXs
                        If Data.ReportData.df(Width).Term = Phase2 Then
                        Else
                            FirstIndex += 1 : SecondarySubModel.IXD(FirstIndex) = Width
                        End If
                    Next Width
                    SecondarySubModel.NumActiveXs = FirstIndex
                    SecondarySubModel.SavePred = 0 : SecondarySubModel.SaveHessian = 0
                    SecondarySubModel.SaveBeta = 0 : SecondarySubModel.Model = StringTable.GetString(1108979) & Data.ReportData.Terms(Phase2).Name
                    Call LogLinearModelHelpers.FitModel(ObservationHistory, Data, SecondarySubModel, ParentPanel)
                    Data.ReportData.Terms(Phase2).LogLike = SecondarySubModel.LogLike
                Next Phase2
            End If

            ' After a fixed fit every column is flagged active.
            ReDim Data.ActiveX(Data.ReportData.NumXs)
            For Width = 1 To Data.ReportData.NumXs : Data.ActiveX(Width) = 1 : Next Width

        Else
            ReDim Data.ActiveX(Data.ReportData.NumTerms)
            If Data.MaxTerms > Data.ReportData.NumTerms Then Data.MaxTerms = Data.ReportData.NumTerms
            ' DetailRows starts with 100 rows and grows by 50 when full; SummaryRows holds one row
            ' per model size up to MaxTerms.
            MaxCount = 100 : MaxValue = 0 : ReDim DetailRows(MaxCount) : ReDim SummaryRows(Data.MaxTerms + 1)
            SecondarySubModel = SubModel.Clone : SecondarySubModel.SavePred = 0 : SecondarySubModel.SaveHessian = 0 : SecondarySubModel.SaveBeta = 0
            ' The intercept is active from the start, which is why every term loop begins at 1 +
            ' Intercept.
            If Data.ReportData.Intercept = 1 Then SummaryRows(1).NumTerms = 1 : SummaryRows(1).NumXs = 1 : Data.ActiveX(1) = 1
            ' LowerBound is the best log-like seen so far and is not reset between sizes, so a
            ' term is added only if it beats the best model of any earlier size.
            LowerBound = (-1.7E+308)
            For Mode = 1 + Data.ReportData.Intercept To Data.MaxTerms
                SampleCount = 0
                ' The active terms' columns are written to the front of IXD and their count
                ' returned in PreviousIndex; each candidate's columns go after them.
                Call LogLinearModelHelpers.CollectDfVariables(Data.ReportData, SecondarySubModel.IXD, Data.ActiveX, PreviousIndex)
                GroupIndex = 0
                For Phase2 = 1 + Data.ReportData.Intercept To Data.ReportData.NumTerms
                    If LogLinearModelHelpers.IsTermReadyToAdd(Phase2, Data.Valid, Data.ReportData, Data.ActiveX) = 1 Then
                        FirstIndex = PreviousIndex
                        ' The previous candidate's slots are zeroed before the next is written;
                        ' with PreviousIndex 3 and a two-column candidate before, slots 4 and 5
                        ' are cleared, and a one-column candidate then fills slot 4 with
                        ' NumActiveXs 4.
                        If GroupIndex > 0 Then
                            For ColumnIndex = 1 To GroupIndex : FirstIndex += 1 : SecondarySubModel.IXD(FirstIndex) = 0 : Next ColumnIndex
                        End If
                        FirstIndex = PreviousIndex : GroupIndex = Data.ReportData.Terms(Phase2).NumDF
                        For ColumnIndex = 1 To GroupIndex : FirstIndex += 1 : SecondarySubModel.IXD(FirstIndex) = Data.ReportData.Terms(Phase2).df(ColumnIndex) : Next ColumnIndex
                        SecondarySubModel.NumActiveXs = FirstIndex
                        Call LogLinearModelHelpers.FitModel(ObservationHistory, Data, SecondarySubModel, ParentPanel)
                        ' On the very first fit the intercept-only model is logged once as detail
                        ' row 1, using NullLogLike rather than a fitted value.
                        If Data.ReportData.Intercept = 1 AndAlso MaxValue = 0 Then MaxValue = 1 : DetailRows(MaxValue).Action = 1 : DetailRows(MaxValue).Varin = 1 : DetailRows(MaxValue).LogLike = Data.NullLogLike : DetailRows(MaxValue).MX = 1 : DetailRows(MaxValue).NumTerms = 1 : SummaryRows(1).LogLike = Data.NullLogLike : SummaryRows(1).NumTerms = 1 : SummaryRows(1).NumXs = 1
                        If LowerBound < SecondarySubModel.LogLike Then
                            LowerBound = SecondarySubModel.LogLike : SampleCount = Phase2
                            SummaryRows(Mode).LogLike = SecondarySubModel.LogLike
                            SummaryRows(Mode).NumTerms = Mode : SummaryRows(Mode).NumXs = SecondarySubModel.NumActiveXs
                            TertiarySubModel = SecondarySubModel.Clone
                        End If
                    End If
                Next Phase2
                ' SampleCount stays 0 when no candidate improved on LowerBound; the best model is
                ' restored and the search stops.
                If SampleCount = 0 Then
                    SecondarySubModel = TertiarySubModel.Clone : Exit For
                End If
                ' When MaxValue passes MaxCount, for example reaching 101, the array grows to 150
                ' rows.
                MaxValue += 1 : If MaxValue > MaxCount Then MaxCount += 50 : ReDim Preserve DetailRows(MaxCount)
                ' Action 1 marks an addition; flagging the term active makes the next size's
                ' column list include it.
                DetailRows(MaxValue).Action = 1 : DetailRows(MaxValue).Varin = SampleCount : DetailRows(MaxValue).LogLike = LowerBound : DetailRows(MaxValue).MX = TertiarySubModel.NumActiveXs : DetailRows(MaxValue).NumTerms = Mode : Data.ActiveX(SampleCount) = 1

                SecondarySubModel = TertiarySubModel.Clone
                ' Swap passes run only for SearchMethod 2 once the model has more columns than the
                ' intercept plus one.
                If SecondarySubModel.NumActiveXs > Data.ReportData.Intercept + 1 And Data.SearchMethod = 2 Then
                    ' Passes repeat while the last pass accepted a swap, which sets Repetitions to
                    ' 1.
                    Do
                        Repetitions = 0
                        For MinValue = 1 + Data.ReportData.Intercept To Data.ReportData.NumTerms
                            If LogLinearModelHelpers.IsTermSplittable(MinValue, Data.Valid, Data.ReportData, Data.ActiveX) = 1 Then
                                ' MinValue is dropped for the trial, and each other term that can
                                ' be added is tried in its place.
                                Sequence = 0 : Data.ActiveX(MinValue) = 0
                                For Generation = 1 + Data.ReportData.Intercept To Data.ReportData.NumTerms
                                    If LogLinearModelHelpers.IsTermReadyToAdd(Generation, Data.Valid, Data.ReportData, Data.ActiveX) = 1 And Generation <> MinValue Then
                                        Data.ActiveX(Generation) = 1
                                        Call LogLinearModelHelpers.CollectDfVariables(Data.ReportData, SecondarySubModel.IXD, Data.ActiveX, PreviousIndex)
                                        SecondarySubModel.NumActiveXs = PreviousIndex : Call LogLinearModelHelpers.FitModel(ObservationHistory, Data, SecondarySubModel, ParentPanel)
                                        ' The first swap that improves the log-like is kept and
                                        ' logged as Action 2 with both terms, and the inner loop
                                        ' exits, leaving MinValue out and Generation in.
                                        If LowerBound < SecondarySubModel.LogLike Then
                                            TertiarySubModel = SecondarySubModel.Clone : LowerBound = SecondarySubModel.LogLike
                                            Sequence = Generation : Repetitions = 1 : SummaryRows(Mode).LogLike = SecondarySubModel.LogLike
                                            SummaryRows(Mode).NumTerms = Mode : SummaryRows(Mode).NumXs = SecondarySubModel.NumActiveXs
                                            MaxValue += 1
                                            If MaxValue > MaxCount Then MaxCount += 50 : ReDim Preserve DetailRows(MaxCount)
                                            DetailRows(MaxValue).Action = 2 : DetailRows(MaxValue).Varin = Generation : DetailRows(MaxValue).VarOut = MinValue : DetailRows(MaxValue).LogLike = SecondarySubModel.LogLike : DetailRows(MaxValue).MX = SecondarySubModel.NumActiveXs : DetailRows(MaxValue).NumTerms = Mode
                                            Exit For
                                        End If
                                        ' A rejected swap is undone and the working model reset to
                                        ' the best so far before the next candidate.
                                        Data.ActiveX(Generation) = 0 : SecondarySubModel = TertiarySubModel.Clone
                                    End If
                                Next Generation
                                ' With no improving swap, MinValue goes back into the model.
                                If Sequence = 0 Then Data.ActiveX(MinValue) = 1
                            End If
                        Next MinValue
                    Loop While Repetitions = 1
                End If
                SecondarySubModel.LLBest = LowerBound
            Next Mode
            ' The search fits ran without saving results, so the best model is refitted once with
            ' predictions, Hessian and coefficients kept.
            SecondarySubModel = TertiarySubModel.Clone : SecondarySubModel.SavePred = 1 : SecondarySubModel.SaveHessian = 1 : SecondarySubModel.SaveBeta = 1
            Call LogLinearModelHelpers.FitModel(ObservationHistory, Data, SecondarySubModel, ParentPanel)
            SubModel = SecondarySubModel.Clone()
            Data.Iterations = SubModel.Iterations
            Data.LogLike = SubModel.LogLike
            Data.LogLikeSat = SubModel.LogLikeSat
            ' Same R-square rule as the fixed fit, comparing against the null log-like.
            If Data.NullLogLike < Data.LogLike Then
                Data.Rsquare = Abs(Data.NullLogLike - Data.LogLike) / Abs(Data.LogLikeSat - Data.NullLogLike)
            Else
                Data.Rsquare = 0.0#
            End If
            Data.TheDF = SubModel.ConEps
            Data.Message = SubModel.Message
            Data.IError = SubModel.IError
        End If

        If Data.ShowReport = 1 Then
            ' The tolerance comes from the first paragraph value of layer item 148, converted to
            ' Integer, before the binned weights are computed from the final SubModel.
            Data.Toler = CInt(MathHelper.ReadDouble(LayerItems(148).ParagraphValues(0)))
            Call LogLinearModelHelpers.ComputeBinnedWeights(Data, SubModel, ObservationHistory, ParentPanel)
        End If

    End Sub

End Class
End Namespace
