' Fits Poisson log-linear submodels in one of two modes, chosen by Data.Shift. With Shift 0 it
' fits the full model, first refitting once per non-intercept term with that term's columns left
' out when TrialCount is nonzero, then configures the table and flags every column as included.
' Otherwise it runs a forward selection over terms up to Data.Window, adding at each size the
' ready term that most raises the log-likelihood, and with Shift 2 it also tries one-for-one term
' exchanges until none helps. TertiaryModel carries the best fit and SecondaryModel is the scratch
' copy refitted for each candidate, while Data.XIncludedInSub holds the inclusion flags read and
' written through the LogLinearModelHelpers calls.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder13

    Private Sub FitModel()

        'This codes all poisson subhmodels of types 1 and 2.  Type 1 is the saturated
        'model and type 2 contains all possible terms that have one less cell than
        'a saturated model.

        If Data.Shift = 0 Then

            'First loop, do saturated model
            ReDim Data.XIncludedInSub(Data.ModelType.NumXs)
            ' In this branch XIncludedInSub is indexed by column, not by term, and every column is
            ' active in the main fit.
            _subModel.NumActiveXs = Data.ModelType.NumXs
            If TrialCount <> 0 Then
                ' Starting at 1 + Intercept keeps the intercept term from being dropped, so each
                ' pass measures the fit without one real term.
                For _termIndex = 1 + Data.ModelType.Intercept To Data.ModelType.NumTerms
                    ProgressReporter.DoEvents()
                    SecondaryModel = CType(_subModel.Clone(), FENBEFEN.PRSubModelType)
                    ' IXD is rebuilt from scratch so that only the columns whose df entry belongs
                    ' to another term are listed, packed from index 1 upward.
                    ReDim SecondaryModel.IXD(Data.ModelType.NumXs)
                    DrawCount = 0
                    For ColumnIndex = 1 To Data.ModelType.NumXs
                        If Data.ModelType.df(ColumnIndex).Term <> _termIndex Then
                            DrawCount = DrawCount + 1
                            SecondaryModel.IXD(DrawCount) = ColumnIndex
                        End If
                    Next ColumnIndex
                    SecondaryModel.NumActiveXs = DrawCount
                    ' The reduced fit's log-likelihood is stored on the left-out term, so
                    ' comparing it with the full fit below shows that term's contribution.
                    Call ModelFitter.Fit(Data, SecondaryModel, GridRecords, MainPanel)
                    Data.ModelType.Terms(_termIndex).LogLike = SecondaryModel.LogLike
                Next _termIndex
            End If
            ' The full fit comes after the drop-one fits, so _subModel is left holding the
            ' complete model when Iterations2 and Lower are read.
            Call ModelFitter.Fit(Data, _subModel, GridRecords, MainPanel)
            ' A nonempty Data.Model after a fit or after ConfigureTable stops the method before
            ' the later steps run.
            If Len(Data.Model) > 0 Then Exit Sub
            Data.Iterations2 = _subModel.Iterations
            Data.Lower = _subModel.LogLike
            Call ConfigureTable()
            If Len(Data.Model) > 0 Then Exit Sub

            'Initialize XLevels
            ReDim Data.XIncludedInSub(Data.ModelType.NumXs)
            ' Every column is flagged as included, which marks the saturated model as the current
            ' submodel.
            For ColumnIndex = 1 To Data.ModelType.NumXs
                Data.XIncludedInSub(ColumnIndex) = 1
            Next ColumnIndex

        Else

            'Second loop, one less cell than saturated
            ReDim Data.XIncludedInSub(Data.ModelType.NumTerms)
            ' Window is the largest model size, counted in terms, that the forward search will
            ' reach, so it cannot exceed the number of terms.
            If Data.Window > Data.ModelType.NumTerms Then Data.Window = Data.ModelType.NumTerms
            ' DetectionTypes starts with room for 100 step records and grows by 50 whenever
            ' ReplicateIndex passes its bound.
            DegreesFreedom = 100
            ReplicateIndex = 0
            ReDim DetectionTypes(DegreesFreedom)
            ReDim SumTypes(Data.Window + 1)

            ' SecondaryModel is the scratch model refitted for every candidate, so _subModel stays
            ' untouched until the final copy.
            SecondaryModel = CType(_subModel.Clone(), FENBEFEN.PRSubModelType)

            'Initialize Sum of Squares
            If Data.ModelType.Intercept <> 0 Then
                ' With an intercept, term 1 and column 1 are already in place, and size 1 is
                ' scored with Data.Variance as the intercept-only log-likelihood.
                Data.XIncludedInSub(1) = 1
                _subModel.IXD(1) = 1
                SumTypes(1).NumTerms = 1
                SumTypes(1).NumXs = 1
                SumTypes(1).LogLike = Data.Variance
            End If

            'Do one more variable next best for each number of variables
            MeanValue = -1.7E+308
            ' MeanValue is not reset between sizes, so a term is added only if its fit beats the
            ' best fit found at every earlier size.
            For RowOffset = Data.ModelType.Intercept + 1 To Data.Window
                SeedValue = 0
                ' IXD is refilled with the columns of the terms already included, and ModelOrder
                ' returns how many there are, so candidate columns go after that position.
                LogLinearModelHelpers.CollectDfVariables(Data.ModelType, SecondaryModel.IXD, Data.XIncludedInSub, ModelOrder)
                ChainLength = 0
                For _termIndex = Data.ModelType.Intercept + 1 To Data.ModelType.NumTerms
                    If LogLinearModelHelpers.IsTermReadyToAdd(_termIndex, Data.PeriodNumber, Data.ModelType, Data.XIncludedInSub) = 1 Then
                        DrawCount = ModelOrder
                        ' The previous candidate's columns are zeroed first. For example, with
                        ' ModelOrder 3 and a prior 2-df term, slots 4 and 5 are cleared, and a
                        ' 1-df term then writes only slot 4.
                        If ChainLength > 0 Then
                            For IterationLimit = 1 To ChainLength
                                DrawCount = DrawCount + 1
                                SecondaryModel.IXD(DrawCount) = 0
                            Next IterationLimit
                        End If
                        'Now add in terms in this model
                        DrawCount = ModelOrder
                        ChainLength = Data.ModelType.Terms(_termIndex).NumDF
                        For IterationLimit = 1 To ChainLength
                            DrawCount = DrawCount + 1
                            SecondaryModel.IXD(DrawCount) = Data.ModelType.Terms(_termIndex).df(IterationLimit)
                        Next IterationLimit
                        SecondaryModel.NumActiveXs = DrawCount
                        Call ModelFitter.Fit(Data, SecondaryModel, GridRecords, MainPanel)
                        ' Only the first candidate fit with an intercept reaches this block. It
                        ' logs the intercept-only model as step 1, so later steps number from 2.
                        If Data.ModelType.Intercept = 1 AndAlso ReplicateIndex = 0 Then
                            'If intercept is fit, add the intercept model to the best subset info
                            ReplicateIndex = 1
                            DetectionTypes(ReplicateIndex).Action = 1
                            DetectionTypes(ReplicateIndex).Varin = 1
                            DetectionTypes(ReplicateIndex).LogLike = Data.Variance
                            DetectionTypes(ReplicateIndex).MX = 1
                            DetectionTypes(ReplicateIndex).NumTerms = 1
                            'Initialize sum of squares
                            SumTypes(1).LogLike = Data.Variance
                            SumTypes(1).NumTerms = 1
                            SumTypes(1).NumXs = 1
                        End If
                        ' A strictly higher log-likelihood is needed, so on ties the earlier term
                        ' index is kept.
                        If MeanValue < SecondaryModel.LogLike Then
                            MeanValue = SecondaryModel.LogLike
                            SeedValue = _termIndex
                            'Get Best ss for all models with NumUsed variables
                            SumTypes(RowOffset).LogLike = SecondaryModel.LogLike
                            SumTypes(RowOffset).NumTerms = RowOffset
                            SumTypes(RowOffset).NumXs = SecondaryModel.NumActiveXs
                            TertiaryModel = CType(SecondaryModel.Clone(), FENBEFEN.PRSubModelType)
                        End If
                    End If
                Next _termIndex
                ' No ready term improved the fit, so the search stops early with the best model
                ' restored into SecondaryModel.
                If SeedValue = 0 Then
                    SecondaryModel = CType(TertiaryModel.Clone(), FENBEFEN.PRSubModelType)
                    Exit For
                End If
                ' Action 1 records an addition: Varin is the added term, MX its column count, and
                ' NumTerms the model size.
                ReplicateIndex = ReplicateIndex + 1
                If ReplicateIndex > DegreesFreedom Then
                    DegreesFreedom = DegreesFreedom + 50
                    ReDim Preserve DetectionTypes(DegreesFreedom)
                End If
                DetectionTypes(ReplicateIndex).Action = 1
                DetectionTypes(ReplicateIndex).Varin = SeedValue
                DetectionTypes(ReplicateIndex).LogLike = MeanValue
                DetectionTypes(ReplicateIndex).MX = TertiaryModel.NumActiveXs
                DetectionTypes(ReplicateIndex).NumTerms = RowOffset
                SampleCount = SeedValue
                ' The chosen term is flagged as included, so the next CollectDfVariables call
                ' places its columns into the base set.
                Data.XIncludedInSub(SeedValue) = 1
                SecondaryModel = CType(TertiaryModel.Clone(), FENBEFEN.PRSubModelType)

                'This next loop checks running exchanges to get a better model.
                If SecondaryModel.NumActiveXs > Data.ModelType.Intercept + 1 And Data.Shift = 2 Then
                    ' Each pass tries to swap one included term for one excluded term, and passes
                    ' repeat while any swap raised the log-likelihood.
                    Do
                        StartIndex = 0
                        For LastRowIndex = Data.ModelType.Intercept + 1 To Data.ModelType.NumTerms
                            If LogLinearModelHelpers.IsTermSplittable(LastRowIndex, Data.PeriodNumber, Data.ModelType, Data.XIncludedInSub) = 1 Then
                                EndIndex = 0
                                ' The term under test is taken out first, so IsTermReadyToAdd
                                ' judges each replacement against the model without it.
                                Data.XIncludedInSub(LastRowIndex) = 0
                                ' The first improving replacement is kept at once (Exit For), and
                                ' the scan moves on to the next term to remove.
                                For Flags = Data.ModelType.Intercept + 1 To Data.ModelType.NumTerms
                                    If LogLinearModelHelpers.IsTermReadyToAdd(Flags, Data.PeriodNumber, Data.ModelType, Data.XIncludedInSub) = 1 And Flags <> LastRowIndex Then
                                        Data.XIncludedInSub(Flags) = 1
                                        Call LogLinearModelHelpers.CollectDfVariables(Data.ModelType, SecondaryModel.IXD, Data.XIncludedInSub, ModelOrder)
                                        SecondaryModel.NumActiveXs = ModelOrder
                                        Call ModelFitter.Fit(Data, SecondaryModel, GridRecords, MainPanel)
                                        ' An accepted swap is logged as Action 2 with Varin in and
                                        ' VarOut out, and the size RowOffset stays the same,
                                        ' because one term replaces another.
                                        If MeanValue < SecondaryModel.LogLike Then
                                            TertiaryModel = CType(SecondaryModel.Clone(), FENBEFEN.PRSubModelType)
                                            MeanValue = SecondaryModel.LogLike
                                            EndIndex = Flags
                                            StartIndex = 1
                                            SumTypes(RowOffset).LogLike = SecondaryModel.LogLike
                                            SumTypes(RowOffset).NumTerms = RowOffset
                                            SumTypes(RowOffset).NumXs = SecondaryModel.NumActiveXs
                                            ReplicateIndex = ReplicateIndex + 1
                                            If ReplicateIndex > DegreesFreedom Then
                                                DegreesFreedom = DegreesFreedom + 50
                                                ReDim Preserve DetectionTypes(DegreesFreedom)
                                            End If
                                            DetectionTypes(ReplicateIndex).Action = 2
                                            DetectionTypes(ReplicateIndex).Varin = Flags
                                            DetectionTypes(ReplicateIndex).VarOut = LastRowIndex
                                            DetectionTypes(ReplicateIndex).LogLike = SecondaryModel.LogLike
                                            DetectionTypes(ReplicateIndex).MX = SecondaryModel.NumActiveXs
                                            DetectionTypes(ReplicateIndex).NumTerms = RowOffset
                                            Exit For
                                        End If
                                        ' A rejected replacement is undone in both the flags and
                                        ' the model, so later candidates start from the best fit.
                                        Data.XIncludedInSub(Flags) = 0
                                        SecondaryModel = CType(TertiaryModel.Clone(), FENBEFEN.PRSubModelType)
                                    End If
                                Next Flags
                                ' EndIndex stays 0 when no replacement helped, and then the
                                ' removed term is put back.
                                If EndIndex = 0 Then
                                    Data.XIncludedInSub(LastRowIndex) = 1
                                End If
                            End If
                        Next LastRowIndex
                    Loop While StartIndex = 1
                End If
                ' The best log-likelihood so far. The refit below replaces this model, so _subModel
                ' takes the final value for R2Ad there.
                SecondaryModel.LLBest = MeanValue
            Next RowOffset
            'Fit the model as updated to get all the values necessary for output
            SecondaryModel = CType(TertiaryModel.Clone(), FENBEFEN.PRSubModelType)
            ' The best model is refitted once more, so every output value comes from that one fit
            ' and not from a candidate left over in the search.
            Call ModelFitter.Fit(Data, SecondaryModel, GridRecords, MainPanel)
            _subModel = CType(SecondaryModel.Clone(), FENBEFEN.PRSubModelType)
            _subModel.LLBest = MeanValue
            Data.Iterations2 = _subModel.Iterations
            Data.Lower = _subModel.LogLike
            ' The ratio is taken only when Sigma exceeds Variance, which avoids a zero divisor.
            ' For example, with Variance -120, Sigma -80 and LLBest -90, it gives 30 / 40 = 0.75.
            If Data.Variance < Data.Sigma Then
                Data.Maximum = Math.Abs((_subModel.LLBest - Data.Variance) / Math.Abs(Data.Sigma - Data.Variance))
            Else
                Data.Maximum = 0
            End If
        End If

    End Sub

End Class
End Namespace
