Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.CompilerServices
Namespace Reporting
    Partial Friend NotInheritable Class AnalysisReport
        Private Sub BuildObservations()
            Dim ratioText As String
            Dim tmpJ() As Integer, lookup() As Integer
            Dim refText As String
            RichTextHelper.AppendNote(_panelForm.RichTextBox_Notes, ResourceStrings.GetText(798081))
            RegressionData.Summary.Total = DataReader.GetCount()
            ' An empty data source stops the analysis with a message.
            If RegressionData.Summary.Total < 1 Then
                RegressionData.ErrorMessage = ResourceStrings.GetText(1108433)
                Exit Sub
            End If
            ReDim MinX2(RegressionData.ReportData.NumXVars)
            ReDim MaxX2(RegressionData.ReportData.NumXVars)
            SumWeights = 0
            ReDim RowValues(Flag)
            ObsIndex = 0
            'Dimension the structure that will hold the data.
            ReDim Observations2(RegressionData.Summary.Total)
            ' Index 0 holds the target's categories, and 1..numZVars hold the categorical
            ' variables.
            ReDim RegressionData.ReportData.Categories(RegressionData.numZVars)
            RegressionData.GroupCount = 0
            'Read the data.
            For RowIndex2 = 1 To RegressionData.Summary.Total
                ' Every 20th row resets the progress reporter and notes the row number.
                If RowIndex2 Mod 20 = 0 Then
                    ProgressReporter.Reset()
                    RichTextHelper.AppendNote(_panelForm.RichTextBox_Notes, ResourceStrings.GetText(920181) & RowIndex2)
                End If
                ' Rows rejected by the filter are only counted.
                If FilterEngine.IsRowAllowed(RowIndex2) Then
                    DataReader.Evaluate(RowIndex2, RegressionData.totalVars, Readings, RowValues, FilteredRowCount)
                    IsMissing = 0
                    YMissingFlag = 0
                    FMissingFlag = 0
                    If FilteredRowCount <> 0 Then
                        For VarIndex = 1 To RegressionData.ReportData.NumXVars
                            'A missing X variable rejects the row
                            If Readings(VarIndex).IsMissing Then
                                IsMissing = 1
                                Exit For
                            End If
                        Next VarIndex
                        If IsMissing = 0 Then
                            'If the Y variable is missing then set the Y missing flag
                            If Readings(RegressionData.targetVarIndex).IsMissing <> 0 Then
                                YMissingFlag = 1
                            End If
                            'If missing weight set the F missing flag
                            If RegressionData.paramTotal > 0 AndAlso Readings(RegressionData.paramTotal).IsMissing <> 0 Then
                                FMissingFlag = 1
                            End If
                        End If
                    End If
                    If IsMissing = 0 Then
                        ObsIndex = ObsIndex + 1
                        With Observations2(ObsIndex)
                            ' With no validation variable every row is in the fit. Otherwise only
                            ' a value of 1 puts the row in the fit, and other values make it a
                            ' validation row.
                            If RegressionData.extraOrder = 0 Then
                                .Validate = 1
                            ElseIf RowValues(RegressionData.ReportData.Vars(RegressionData.extraOrder).Var.VarNo) = 1 Then
                                .Validate = 1
                            Else
                                .Validate = 0
                            End If

                            .Row = RowIndex2
                            .YMissing = YMissingFlag
                            .FMissing = FMissingFlag
                            ReDim .CI(RegressionData.numZVars)
                            ReDim .X(RegressionData.numYVars)
                            'Get the categorical index values
                            If YMissingFlag = 0 And FMissingFlag = 0 Then
                                LogLinearModelHelpers.AddUniqueObject(RowValues(RegressionData.ReportData.Vars(RegressionData.targetVarIndex).Var.VarNo), RegressionData.ReportData.Vars(RegressionData.targetVarIndex).Var.DataType, RegressionData.ReportData.Categories(0).NumC, RegressionData.ReportData.Categories(0).C, Observations2(ObsIndex).CI(0))
                            Else
                                .CI(0) = 0
                            End If
                            'Get the weight
                            If RegressionData.numInteractions = 0 Then
                                .Weight = 1
                            Else
                                If Not (Readings(RegressionData.paramTotal).IsMissing) Then
                                    .Weight = CDbl(RowValues(RegressionData.ReportData.Vars(RegressionData.paramTotal).Var.VarNo))
                                    If .Weight <= 0 Then
                                        .Weight = 0
                                        FMissingFlag = 1
                                    End If
                                Else
                                    'Missing values are set equal to zero
                                    FMissingFlag = 1
                                    .Weight = 0
                                End If
                            End If
                            ' Each kept row is counted once, under the first that applies: missing
                            ' Y, missing weight, validation, used.
                            If YMissingFlag = 1 Then
                                RegressionData.Summary.YMissing = RegressionData.Summary.YMissing + 1
                            ElseIf FMissingFlag = 1 Then
                                'Frequency Missing Check
                                RegressionData.Summary.FMissing = RegressionData.Summary.FMissing + 1
                            ElseIf .Validate = 0 Then
                                RegressionData.Summary.Validation = RegressionData.Summary.Validation + 1
                            Else
                                RegressionData.Summary.Used = RegressionData.Summary.Used + 1
                            End If
                            ' Zeroed after counting, so validation rows add no weight to
                            ' SumWeights or to Mj.
                            If .Validate = 0 Then
                                .Weight = 0
                            End If
                            SumWeights = SumWeights + .Weight
                            'Get Min and Max of X one at a time, then get the categorical variable
                            'number and check its range
                            If RegressionData.numYVars > 0 Then
                                For ColIndex = 1 To RegressionData.numYVars
                                    Baseline = CDbl(RowValues(RegressionData.ReportData.Vars(ColIndex).Var.VarNo))
                                    .X(ColIndex) = Baseline
                                    ' The first kept observation seeds min and max. MinX2 starts
                                    ' at 0 after ReDim and would otherwise stay 0 for positive
                                    ' data.
                                    If ObsIndex > 1 Then
                                        If Baseline < MinX2(ColIndex) Then MinX2(ColIndex) = Baseline
                                        If Baseline > MaxX2(ColIndex) Then MaxX2(ColIndex) = Baseline
                                    Else
                                        MinX2(ColIndex) = Baseline
                                        MaxX2(ColIndex) = Baseline
                                    End If
                                Next ColIndex
                            End If
                            If RegressionData.numZVars > 0 Then
                                For ColIndex = 1 To RegressionData.numZVars
                                    Padding = ColIndex + RegressionData.numYVars
                                    LogLinearModelHelpers.AddUniqueObject(RowValues(RegressionData.ReportData.Vars(Padding).Var.VarNo), RegressionData.ReportData.Vars(Padding).Var.DataType, RegressionData.ReportData.Categories(ColIndex).NumC, RegressionData.ReportData.Categories(ColIndex).C, Observations2(ObsIndex).CI(ColIndex))
                                Next
                            End If
                        End With
                    Else
                        RegressionData.Summary.XMissing = RegressionData.Summary.XMissing + 1
                    End If
                Else
                    RegressionData.Summary.Filtered = RegressionData.Summary.Filtered + 1
                End If
            Next RowIndex2

            RegressionData.Nobs = ObsIndex
            ' No row survived the filter and the X-missing check.
            If ObsIndex < 1 Then
                RegressionData.ErrorMessage = ResourceStrings.GetText(1108460)
                Exit Sub
            End If
            ' A target with fewer than two levels is padded with a level of value 0, which is also
            ' made the reference. NumC is 2 afterwards.
            If RegressionData.ReportData.Categories(0).NumC < 2 Then
                ReDim Preserve RegressionData.ReportData.Categories(0).C(2)
                RegressionData.ReportData.Categories(0).NumC = 2
                RegressionData.ReportData.Categories(0).C(2) = 0
                RegressionData.ReportData.Vars(RegressionData.targetVarIndex).Ref = 0
                RegressionData.ReportData.Vars(RegressionData.targetVarIndex).RefFlag = 1
            End If
            'Set the number of groups equal to the levels of the target variable
            RegressionData.GroupCount = RegressionData.ReportData.Categories(0).NumC
            If RegressionData.ReportData.Categories(0).NumC < 2 Then
                RegressionData.ErrorMessage = ResourceStrings.GetText(1108545)
                Exit Sub
            End If
            'The min and max of an X variable cannot be equal for all observations
            For xIndex = 1 To RegressionData.numYVars
                If MinX2(xIndex) = MaxX2(xIndex) Then
                    RegressionData.ErrorMessage = ResourceStrings.GetText(1108614) & RegressionData.ReportData.VariableLabels(xIndex) & ResourceStrings.GetText(1108691)
                    Exit Sub
                End If
            Next xIndex
            'Each categorical variable needs at least two levels
            For xIndex = 0 To RegressionData.numZVars
                If RegressionData.ReportData.Categories(xIndex).NumC < 2 Then
                    RegressionData.ErrorMessage = ResourceStrings.GetText(148286) & RegressionData.ReportData.VariableLabels(xIndex + RegressionData.numYVars) & ResourceStrings.GetText(1108716)
                    Exit Sub
                End If
            Next xIndex
            ' The target sits at targetVarIndex. Categorical variable k follows the numYVars
            ' numeric ones.
            For xIndex = 0 To RegressionData.numZVars
                If xIndex = 0 Then
                    activeCount = RegressionData.targetVarIndex
                Else
                    activeCount = xIndex + RegressionData.numYVars
                End If
                ColumnWriter.TabulateCategories(RegressionData.ReportData.Categories(xIndex).NumC, RegressionData.ReportData.Categories(xIndex).C, RegressionData.ReportData.Categories(xIndex).CI, RegressionData.ReportData.Categories(xIndex).CIS, RegressionData.ReportData.Vars(activeCount).Var)
                RegressionData.ReportData.Vars(activeCount).NumLevels = RegressionData.ReportData.Categories(xIndex).NumC
            Next xIndex
            ' One random multiplier per variable position, so that different category and X
            ' combinations are unlikely to reach the same score sum.
            ReDim RandomValues(RegressionData.targetVarIndex)
            For xIndex = 0 To RegressionData.targetVarIndex
                RandomValues(xIndex) = RandomSource.NextRandom()
            Next xIndex
            ReDim SortedOrder(RegressionData.Nobs)
            ReDim GroupScores(RegressionData.Nobs)
            ' Complete fit rows start at MeanValue. Rows with a missing target, and validation
            ' rows, get VarianceValue plus their own index instead, which keeps their scores apart
            ' from each other. For example, Nobs 50 and NumC 3 give MeanValue 5000 and
            ' VarianceValue 20000.
            MeanValue = RegressionData.Nobs * 100
            VarianceValue = RegressionData.ReportData.Categories(0).NumC * MeanValue + MeanValue
            'Compute a score for each observation so that equal observations sort together
            For ObsIndex = 1 To RegressionData.Nobs
                With Observations2(ObsIndex)
                    If .CI(0) > 0 Then
                        For xIndex = 0 To RegressionData.numZVars
                            If xIndex > 0 Then
                                ' CIS maps the first-seen category index to the index produced by
                                ' TabulateCategories.
                                .CI(xIndex) = RegressionData.ReportData.Categories(xIndex).CIS(.CI(xIndex))
                                ' A level is scaled to 0..1 before its random multiplier is
                                ' applied. For example, level 3 of 4 gives 2/3 of the multiplier.
                                StdDeviation = (.CI(xIndex) - 1) / (RegressionData.ReportData.Categories(xIndex).NumC - 1) * RandomValues(RegressionData.numYVars + xIndex)
                                GroupScores(ObsIndex) = GroupScores(ObsIndex) + StdDeviation
                            Else
                                ' The target level is remapped but adds nothing to the score. Rows
                                ' that differ only in target therefore fall in the same run and
                                ' are split later by the CI(0) test.
                                .CI(0) = RegressionData.ReportData.Categories(0).CIS(.CI(0))
                                GroupScores(ObsIndex) = MeanValue
                            End If
                        Next xIndex
                        If .Validate = 0 Then
                            GroupScores(ObsIndex) = VarianceValue + ObsIndex
                        End If
                    Else
                        GroupScores(ObsIndex) = VarianceValue + ObsIndex
                    End If
                    For xIndex = 1 To RegressionData.numYVars
                        ' X is scaled by its range. For example, min 10, max 30 and value 25 give
                        ' 0.75 of RandomValues(xIndex).
                        Shift = MaxX2(xIndex) - MinX2(xIndex)
                        If Shift <> 0 Then
                            StdDeviation = (.X(xIndex) - MinX2(xIndex)) / Shift * RandomValues(xIndex)
                        Else
                            'The min and max values for that variable are the same
                            StdDeviation = 0
                        End If
                        GroupScores(ObsIndex) = GroupScores(ObsIndex) + StdDeviation
                    Next xIndex
                End With
            Next ObsIndex
            ArraySorter.RankIndices(RegressionData.Nobs, GroupScores, SortedOrder)
            ReDim _observations(RegressionData.Nobs)
            ObsIndex = 0
            RunningWeight = 0
            ' Each pass takes one run of equal scores, from ObsIndex to Replicate. Mj gets the
            ' run's total weight, so observations that share a covariate pattern share Mj across
            ' all target levels. Validation rows add nothing to it because their weight is 0.
            Do
                ObsIndex = ObsIndex + 1
                RowIndex2 = SortedOrder(ObsIndex)
                RunningWeight = Observations2(RowIndex2).Weight
                Replicate = ObsIndex
                For InnerIndex = ObsIndex + 1 To RegressionData.Nobs
                    Bin = SortedOrder(InnerIndex)
                    If GroupScores(RowIndex2) <> GroupScores(Bin) Then
                        Exit For
                    End If
                    RunningWeight = RunningWeight + Observations2(Bin).Weight
                    Replicate = InnerIndex
                Next
                If Replicate > ObsIndex Then
                    Digits = Replicate - ObsIndex + 1
                    ReDim tmpJ(Digits)
                    ReDim lookup(Digits)
                    ' Collect the target levels of the run. lookup receives the run's positions
                    ' ordered by target level.
                    For SortIndex = 1 To Digits
                        tmpJ(SortIndex) = Observations2(SortedOrder(SortIndex + ObsIndex - 1)).CI(0)
                    Next
                    ArraySorter.SortIndices(0, Digits, tmpJ, lookup)
                    ' Copy the run's entries first, because SortedOrder is overwritten in place by
                    ' the next loop.
                    For SortIndex = ObsIndex To Replicate
                        tmpJ(SortIndex - ObsIndex + 1) = SortedOrder(SortIndex)
                    Next
                    For SortIndex = ObsIndex To Replicate
                        RandomSeed = SortIndex - ObsIndex + 1
                        SortedOrder(SortIndex) = tmpJ(lookup(RandomSeed))
                    Next
                End If
                For InnerIndex = ObsIndex To Replicate
                    Bin = SortedOrder(InnerIndex)
                    Observations2(Bin).Mj = RunningWeight
                Next
                RunningWeight = 0
                ObsIndex = Replicate
            Loop Until ObsIndex >= RegressionData.Nobs
            'Combine the observations that can be summed together
            RowIndex2 = 0
            For ObsIndex = 1 To RegressionData.Nobs
                Bin = SortedOrder(ObsIndex)
                If ObsIndex = 1 Then
                    RowIndex2 = 1
                    _observations(RowIndex2) = Observations2(Bin)
                    With _observations(RowIndex2)
                        .Nrows = 1
                        ReDim .Rows(.Nrows)
                        ReDim .Weights(.Nrows)
                        ReDim .Vld(.Nrows)
                        .Rows(.Nrows) = Observations2(Bin).Row
                        .Weights(.Nrows) = Observations2(Bin).Weight
                        .Vld(.Nrows) = Observations2(Bin).Validate
                        .Mj = Observations2(Bin).Mj
                    End With
                    Channel = Bin
                ElseIf GroupScores(Bin) = GroupScores(Channel) And Observations2(Bin).CI(0) = Observations2(Channel).CI(0) Then
                    With _observations(RowIndex2)
                        .Weight = .Weight + Observations2(Bin).Weight
                        .Nrows = .Nrows + 1
                        ReDim Preserve .Rows(.Nrows)
                        ReDim Preserve .Weights(.Nrows)
                        ReDim Preserve .Vld(.Nrows)
                        .Rows(.Nrows) = Observations2(Bin).Row
                        .Weights(.Nrows) = Observations2(Bin).Weight
                        .Vld(.Nrows) = Observations2(Bin).Validate
                        .Mj = Observations2(Bin).Mj
                    End With
                Else
                    RowIndex2 = RowIndex2 + 1
                    _observations(RowIndex2) = Observations2(Bin)
                    With _observations(RowIndex2)
                        .Nrows = 1
                        ReDim .Rows(.Nrows)
                        ReDim .Weights(.Nrows)
                        ReDim .Vld(.Nrows)
                        .Rows(.Nrows) = Observations2(Bin).Row
                        .Weights(.Nrows) = Observations2(Bin).Weight
                        .Vld(.Nrows) = Observations2(Bin).Validate
                        .Mj = Observations2(Bin).Mj
                    End With
                    Channel = Bin
                End If
            Next

            'The number of combined observations is now set by RowIndex2
            RegressionData.Nobs = RowIndex2
            ' From here on only the combined observations remain, and Nobs counts them.
            Erase Observations2
            ReDim Preserve _observations(RowIndex2)

            ModelBuilder2.SetCategoryCoding(0, RegressionData.numYVars, RegressionData.numZVars, RegressionData.targetVarIndex, CategoryKind, RegressionData.ReportData)
            ' Coding errors are reported through FormError and stop the analysis.
            If Len(RegressionData.ReportData.FormError) > 0 Then
                RegressionData.ErrorMessage = RegressionData.ReportData.FormError
                Exit Sub
            End If
            LogLinearModelHelpers.BuildTerms(RegressionData.ReportData)
            ' A RefIndex of 0 means the reference value was not matched to any target level.
            If RegressionData.ReportData.Vars(RegressionData.targetVarIndex).RefIndex = 0 Then
                refText = CStr(RegressionData.ReportData.Vars(RegressionData.targetVarIndex).Ref)
                RegressionData.ErrorMessage = ResourceStrings.GetText(1108783) & refText & ResourceStrings.GetText(1108842)
                Exit Sub
            End If
            ' BuildTerms can also set FormError.
            If Len(RegressionData.ReportData.FormError) > 0 Then
                RegressionData.ErrorMessage = RegressionData.ReportData.FormError
                Exit Sub
            End If
            ModelBuilder2.BuildContrasts(RegressionData.numYVars, RegressionData.numZVars, RegressionData.ReportData)
            LogLinearModelHelpers.TallyObservations(RegressionData, _observations)
            ' TallyObservations reports failures through ErrorMessage.
            If Len(RegressionData.ErrorMessage) > 0 Then
                Exit Sub
            End If
            ' Every X column starts active, in its own order.
            _subModel.NumActiveXs = RegressionData.ReportData.NumXs
            ReDim _subModel.ActiveIndex(_subModel.NumActiveXs)
            For xIndex = 1 To _subModel.NumActiveXs
                _subModel.ActiveIndex(xIndex) = xIndex
            Next xIndex
            ' These arrays are indexed by source row number. Rows that were filtered out or had a
            ' missing X keep 0 in all three.
            ReDim RegressionData.frequencies(RegressionData.Summary.Total)
            ReDim RegressionData.ObsWeights(RegressionData.Summary.Total)
            ReDim RegressionData.flags(RegressionData.Summary.Total)
            For ObsIndex = 1 To RegressionData.Nobs
                With _observations(ObsIndex)
                    For RowIndex2 = 1 To .Nrows
                        ' Stores the index of the combined observation that holds this row.
                        RegressionData.frequencies(.Rows(RowIndex2)) = ObsIndex
                        RegressionData.ObsWeights(.Rows(RowIndex2)) = .Weights(RowIndex2)
                        RegressionData.flags(.Rows(RowIndex2)) = .Vld(RowIndex2)
                    Next RowIndex2
                End With
            Next ObsIndex
            ratioText = ""
            ' Options 0 and 1 select fixed texts. Any other value runs a Strings function, named
            ' by a resource text, late-bound on option 53's value.
            Select Case OptionTable(49).ParagraphValues(0)
                Case 0
                    ratioText = ResourceStrings.GetText(1108911)
                    RegressionData.StatusText = ResourceStrings.GetText(811560)
                Case 1
                    ratioText = ResourceStrings.GetText(1108922)
                    RegressionData.StatusText = ResourceStrings.GetText(1108931)
                Case Else
                    Dim args() As Object = {OptionTable(53).ParagraphValues(0)}
                    ' Lets a ByRef argument be written back into the option table.
                    Dim copyBack() As Boolean = {True}
                    Dim converted As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), ResourceStrings.GetText(488537), args, Nothing, Nothing, copyBack)
                    If copyBack(0) Then
                        OptionTable(53).ParagraphValues(0) = args(0)
                    End If
                    ratioText = Trim(CStr(converted))
                    RegressionData.StatusText = Trim(CStr(OptionTable(53).ParagraphValues(0)))
            End Select
            ' When the marker text is present, each group's ratio is its weight over Weights(0).
            ' Ratios stay 0 if Weights(0) is not positive.
            If InStr(ratioText, ResourceStrings.GetText(191240)) > 0 Then
                RegressionData.UseRatios = 0
                ReDim RegressionData.Ratios2(RegressionData.GroupCount)
                For xIndex = 1 To RegressionData.GroupCount
                    If RegressionData.Weights(0) > 0 Then
                        RegressionData.Ratios2(xIndex) = RegressionData.Weights(xIndex) / RegressionData.Weights(0)
                    End If
                Next xIndex
            Else
                RegressionData.UseRatios = 1
                ' Otherwise the ratios come from the text, and failures are reported in
                ' ErrorMessage.
                ModelSolver.WriteRatios(ratioText, RegressionData.GroupCount, RegressionData.Ratios2, RegressionData.ErrorMessage)
            End If
            If Len(RegressionData.ErrorMessage) > 0 Then
                Exit Sub
            End If

        End Sub

    End Class
End Namespace
