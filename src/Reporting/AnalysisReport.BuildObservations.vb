' Turns each data row that passes the filter into a modelling observation for a categorical
' target, then merges those observations into weighted covariate patterns. Each row is checked for
' missing X, target and weight values and counted in the summary. It also gets level indices for
' the target and each categorical variable, and its raw numeric values widen the tracked ranges.
' After the level and range checks, each observation gets a score built from its covariate values
' so that rows with the same pattern sort together. Runs of equal score share a pattern weight Mj,
' and rows with equal score and equal target level merge into one record that drives coding,
' tallying, per-row lookups and group ratios. Each failed check stores a message in
' Parameters2.ErrorMessage and returns early, so callers must inspect it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.CompilerServices
Namespace Reporting
    Partial Friend NotInheritable Class AnalysisReport
        ''' <summary>
        ''' Fills Observations row by row, scores and groups them, and leaves the merged records in
        ''' _observations, with Parameters2.Nobs set to their count.
        ''' </summary>
        Private Sub BuildObservations()
            Dim ratioText As String
            Dim tmpJ() As Integer, lookup() As Integer
            Dim refText As String
            Dim ObsIndex, RowIndex2, activeCount, IsMissing, YMissingFlag, FMissingFlag, FilteredRowCount As Integer
            Dim SortedOrder() As Integer
            Dim GroupScores(), RandomValues(), MinX2(), MaxX2() As Double
            Dim RunningWeight, SumWeights As Double
            Dim RowValues() As Object
            RichTextHelper.AppendNote(_panelForm.RichTextBox_Notes, ResourceStrings.GetText(798081))
            ' Total is the source row count; it also sizes the per-row lookup arrays at the end,
            ' which are indexed by original row number.
            Parameters2.Summary.Total = DataReader.GetCount()
            If Parameters2.Summary.Total < 1 Then
                Parameters2.ErrorMessage = ResourceStrings.GetText(1108433)
                Exit Sub
            End If
            ReDim MinX2(Parameters2.ReportData.NumXVars)
            ReDim MaxX2(Parameters2.ReportData.NumXVars)
            SumWeights = 0
            ReDim RowValues(Flag)
            ObsIndex = 0
            'Dimension the structure that will hold the data.
            ReDim Observations(Parameters2.Summary.Total)
            ' Cat(0) holds the target's levels and Cat(1) to Cat(numZVars) hold the categorical
            ' variables' levels; all are filled as rows are read.
            ReDim Parameters2.ReportData.Cat(Parameters2.numZVars)
            Parameters2.GroupCount = 0
            'Read the data.
            For RowIndex2 = 1 To Parameters2.Summary.Total
                ' Every 20 rows (20, 40, 60, and so on) this yields to the message loop and posts
                ' progress.
                If RowIndex2 Mod 20 = 0 Then
                    ProgressReporter.DoEvents()
                    RichTextHelper.AppendNote(_panelForm.RichTextBox_Notes, ResourceStrings.GetText(920181) & RowIndex2)
                End If
                If FilterEngine.IsRowAllowed(RowIndex2) Then
                    CellWriter.ReadRecord(RowIndex2, Parameters2.totalVars, Readings, RowValues, FilteredRowCount)
                    IsMissing = 0
                    YMissingFlag = 0
                    FMissingFlag = 0
                    ' When the reader returns zero in FilteredRowCount, the missing checks are
                    ' skipped and all three flags stay 0.
                    If FilteredRowCount <> 0 Then
                        ' A missing X rejects the whole row, while a missing target or weight only
                        ' flags it, so that row is still kept and counted.
                        For VarIndex = 1 To Parameters2.ReportData.NumXVars
                            'A missing X variable rejects the row
                            If Readings(VarIndex).IsMissing Then
                                IsMissing = 1
                                Exit For
                            End If
                        Next VarIndex
                        If IsMissing = 0 Then
                            'If the Y variable is missing then set the Y missing flag
                            If Readings(Parameters2.targetVarIndex).IsMissing <> 0 Then
                                YMissingFlag = 1
                            End If
                            'If missing weight set the F missing flag
                            If Parameters2.paramTotal > 0 AndAlso Readings(Parameters2.paramTotal).IsMissing <> 0 Then
                                FMissingFlag = 1
                            End If
                        End If
                    End If
                    If IsMissing = 0 Then
                        ObsIndex = ObsIndex + 1
                        With Observations(ObsIndex)
                            ' With no extraOrder variable every row is a training row; otherwise
                            ' only rows whose value of that variable equals 1 are, and the rest
                            ' become validation rows.
                            If Parameters2.extraOrder = 0 Then
                                .Validate = 1
                            ElseIf RowValues(Parameters2.ReportData.Vars(Parameters2.extraOrder).Var.VarNo) = 1 Then
                                .Validate = 1
                            Else
                                .Validate = 0
                            End If

                            .Row = RowIndex2
                            .YMissing = YMissingFlag
                            ' .FMissing is captured before the weight check below, so a
                            ' non-positive weight raises FMissingFlag for the summary count but
                            ' leaves .FMissing unchanged.
                            .FMissing = FMissingFlag
                            ReDim .CI(Parameters2.numZVars)
                            ReDim .X(Parameters2.numYVars)
                            'Get the categorical index values
                            If YMissingFlag = 0 And FMissingFlag = 0 Then
                                ' The target value is registered against Cat(0)'s level list and
                                ' the returned level index goes into CI(0); a 0 in CI(0) marks
                                ' rows whose target or weight was missing.
                                LogLinearModelHelpers.AddUniqueObject(RowValues(Parameters2.ReportData.Vars(Parameters2.targetVarIndex).Var.VarNo), Parameters2.ReportData.Vars(Parameters2.targetVarIndex).Var.DataType, Parameters2.ReportData.Cat(0).NumC, Parameters2.ReportData.Cat(0).C, Observations(ObsIndex).CI(0))
                            Else
                                .CI(0) = 0
                            End If
                            'Get the weight
                            If Parameters2.numInteractions = 0 Then
                                .Weight = 1
                            Else
                                If Not (Readings(Parameters2.paramTotal).IsMissing) Then
                                    .Weight = CDbl(RowValues(Parameters2.ReportData.Vars(Parameters2.paramTotal).Var.VarNo))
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
                            ' Each kept row lands in exactly one summary bucket, tested in this
                            ' order: target missing, weight missing, validation, used. A
                            ' validation row with a missing target, for example, counts only as
                            ' YMissing.
                            If YMissingFlag = 1 Then
                                Parameters2.Summary.YMissing = Parameters2.Summary.YMissing + 1
                            ElseIf FMissingFlag = 1 Then
                                'Frequency Missing Check
                                Parameters2.Summary.FMissing = Parameters2.Summary.FMissing + 1
                            ElseIf .Validate = 0 Then
                                Parameters2.Summary.Validation = Parameters2.Summary.Validation + 1
                            Else
                                Parameters2.Summary.Used = Parameters2.Summary.Used + 1
                            End If
                            ' Validation rows carry zero weight, so they add nothing to the
                            ' pattern totals below even though they are still stored.
                            If .Validate = 0 Then
                                .Weight = 0
                            End If
                            SumWeights = SumWeights + .Weight
                            'Get Min and Max of X one at a time, then get the categorical variable
                            'number and check its range
                            If Parameters2.numYVars > 0 Then
                                For ColIndex = 1 To Parameters2.numYVars
                                    Baseline = CDbl(RowValues(Parameters2.ReportData.Vars(ColIndex).Var.VarNo))
                                    .X(ColIndex) = Baseline
                                    ' The first kept observation seeds min and max and later ones
                                    ' widen them; these ranges scale the numeric values during
                                    ' scoring.
                                    If ObsIndex > 1 Then
                                        If Baseline < MinX2(ColIndex) Then MinX2(ColIndex) = Baseline
                                        If Baseline > MaxX2(ColIndex) Then MaxX2(ColIndex) = Baseline
                                    Else
                                        MinX2(ColIndex) = Baseline
                                        MaxX2(ColIndex) = Baseline
                                    End If
                                Next ColIndex
                            End If
                            If Parameters2.numZVars > 0 Then
                                For ColIndex = 1 To Parameters2.numZVars
                                    ' Categorical variables follow the numeric ones in Vars, so
                                    ' categorical variable j sits at position numYVars + j.
                                    Padding = ColIndex + Parameters2.numYVars
                                    LogLinearModelHelpers.AddUniqueObject(RowValues(Parameters2.ReportData.Vars(Padding).Var.VarNo), Parameters2.ReportData.Vars(Padding).Var.DataType, Parameters2.ReportData.Cat(ColIndex).NumC, Parameters2.ReportData.Cat(ColIndex).C, Observations(ObsIndex).CI(ColIndex))
                                Next
                            End If
                        End With
                    Else
                        Parameters2.Summary.XMissing = Parameters2.Summary.XMissing + 1
                    End If
                Else
                    Parameters2.Summary.Filtered = Parameters2.Summary.Filtered + 1
                End If
            Next RowIndex2

            ' At this point Nobs counts kept rows, before any merging.
            Parameters2.Nobs = ObsIndex
            If ObsIndex < 1 Then
                Parameters2.ErrorMessage = ResourceStrings.GetText(1108460)
                Exit Sub
            End If
            ' A target seen at fewer than two levels is padded to two with an extra level 0, which
            ' also becomes its reference; GroupCount then equals the target's level count.
            If Parameters2.ReportData.Cat(0).NumC < 2 Then
                ReDim Preserve Parameters2.ReportData.Cat(0).C(2)
                Parameters2.ReportData.Cat(0).NumC = 2
                Parameters2.ReportData.Cat(0).C(2) = 0
                Parameters2.ReportData.Vars(Parameters2.targetVarIndex).Ref = 0
                Parameters2.ReportData.Vars(Parameters2.targetVarIndex).RefFlag = 1
            End If
            'Set the number of groups equal to the levels of the target variable
            Parameters2.GroupCount = Parameters2.ReportData.Cat(0).NumC
            If Parameters2.ReportData.Cat(0).NumC < 2 Then
                Parameters2.ErrorMessage = ResourceStrings.GetText(1108545)
                Exit Sub
            End If
            'The min and max of an X variable cannot be equal for all observations
            For xIndex = 1 To Parameters2.numYVars
                If MinX2(xIndex) = MaxX2(xIndex) Then
                    Parameters2.ErrorMessage = ResourceStrings.GetText(1108614) & Parameters2.ReportData.VLab(xIndex) & ResourceStrings.GetText(1108691)
                    Exit Sub
                End If
            Next xIndex
            'Each categorical variable needs at least two levels
            For xIndex = 0 To Parameters2.numZVars
                If Parameters2.ReportData.Cat(xIndex).NumC < 2 Then
                    Parameters2.ErrorMessage = ResourceStrings.GetText(148286) & Parameters2.ReportData.VLab(xIndex + Parameters2.numYVars) & ResourceStrings.GetText(1108716)
                    Exit Sub
                End If
            Next xIndex
            ' The target's Var entry is at targetVarIndex and categorical j's is at numYVars + j.
            ' TabulateCategories fills CI and CIS for each level list, and CIS is used below to
            ' remap each observation's stored level index.
            For xIndex = 0 To Parameters2.numZVars
                If xIndex = 0 Then
                    activeCount = Parameters2.targetVarIndex
                Else
                    activeCount = xIndex + Parameters2.numYVars
                End If
                ColumnWriter.TabulateCategories(Parameters2.ReportData.Cat(xIndex).NumC, Parameters2.ReportData.Cat(xIndex).C, Parameters2.ReportData.Cat(xIndex).CI, Parameters2.ReportData.Cat(xIndex).CIS, Parameters2.ReportData.Vars(activeCount).Var)
                Parameters2.ReportData.Vars(activeCount).NumLevels = Parameters2.ReportData.Cat(xIndex).NumC
            Next xIndex
            ' Each variable position gets one random multiplier, and these mix the scaled values
            ' into a single score per observation.
            ReDim RandomValues(Parameters2.targetVarIndex)
            For xIndex = 0 To Parameters2.targetVarIndex
                RandomValues(xIndex) = RandomSource.NextRandom()
            Next xIndex
            ReDim SortedOrder(Parameters2.Nobs)
            ReDim GroupScores(Parameters2.Nobs)
            ' Example: Nobs = 10 with 3 target levels gives MeanValue 1000 and VarianceValue 3 *
            ' 1000 + 1000 = 4000. Usable rows score from 1000 upward, while excluded rows score
            ' 4000 + ObsIndex plus their numeric terms (4007 plus those terms for observation 7),
            ' which keeps each excluded row apart from the usable ones.
            MeanValue = Parameters2.Nobs * 100
            VarianceValue = Parameters2.ReportData.Cat(0).NumC * MeanValue + MeanValue
            'Compute a score for each observation so that equal observations sort together
            For ObsIndex = 1 To Parameters2.Nobs
                With Observations(ObsIndex)
                    ' Only rows with a known target and weight and Validate = 1 can share scores.
                    ' The target level itself is not in the score, so rows with the same
                    ' covariates but different outcomes tie.
                    If .CI(0) > 0 Then
                        For xIndex = 0 To Parameters2.numZVars
                            If xIndex > 0 Then
                                .CI(xIndex) = Parameters2.ReportData.Cat(xIndex).CIS(.CI(xIndex))
                                ' Level L of a variable with N levels adds (L - 1) / (N - 1) times
                                ' its multiplier; for example, level 3 of 5 adds half of it.
                                StdDeviation = (.CI(xIndex) - 1) / (Parameters2.ReportData.Cat(xIndex).NumC - 1) * RandomValues(Parameters2.numYVars + xIndex)
                                GroupScores(ObsIndex) = GroupScores(ObsIndex) + StdDeviation
                            Else
                                .CI(0) = Parameters2.ReportData.Cat(0).CIS(.CI(0))
                                GroupScores(ObsIndex) = MeanValue
                            End If
                        Next xIndex
                        If .Validate = 0 Then
                            GroupScores(ObsIndex) = VarianceValue + ObsIndex
                        End If
                    Else
                        ' Rows kept out of grouping still need their categorical indices remapped,
                        ' since the merged records carry them forward.
                        For xIndex = 1 To Parameters2.numZVars
                            .CI(xIndex) = Parameters2.ReportData.Cat(xIndex).CIS(.CI(xIndex))
                        Next xIndex
                        GroupScores(ObsIndex) = VarianceValue + ObsIndex
                    End If
                    For xIndex = 1 To Parameters2.numYVars
                        Shift = MaxX2(xIndex) - MinX2(xIndex)
                        If Shift <> 0 Then
                            ' Each numeric value is scaled to its observed range before weighting;
                            ' for example, 15 in a range of 10 to 30 contributes 0.25 times its
                            ' multiplier.
                            StdDeviation = (.X(xIndex) - MinX2(xIndex)) / Shift * RandomValues(xIndex)
                        Else
                            'The min and max values for that variable are the same
                            StdDeviation = 0
                        End If
                        GroupScores(ObsIndex) = GroupScores(ObsIndex) + StdDeviation
                    Next xIndex
                End With
            Next ObsIndex
            ' SortedOrder receives observation indices ranked by score, so equal scores end up
            ' adjacent.
            ArraySorter.RankIndices(Parameters2.Nobs, GroupScores, SortedOrder)
            ReDim _observations(Parameters2.Nobs)
            ObsIndex = 0
            RunningWeight = 0
            ' Walks runs of equal score. RunningWeight sums each run's weights into Mj, the total
            ' weight of that covariate pattern, and Replicate ends at the run's last position; the
            ' loop stops once a run ends at or past Nobs.
            Do
                ObsIndex = ObsIndex + 1
                RowIndex2 = SortedOrder(ObsIndex)
                RunningWeight = Observations(RowIndex2).Weight
                Replicate = ObsIndex
                For InnerIndex = ObsIndex + 1 To Parameters2.Nobs
                    Bin = SortedOrder(InnerIndex)
                    If GroupScores(RowIndex2) <> GroupScores(Bin) Then
                        Exit For
                    End If
                    RunningWeight = RunningWeight + Observations(Bin).Weight
                    Replicate = InnerIndex
                Next
                ' Inside a tied run, entries are reordered by target level. tmpJ first holds each
                ' entry's CI(0) and lookup receives their order; tmpJ is then reused to hold the
                ' run's observation indices, so SortedOrder can be rewritten through lookup.
                If Replicate > ObsIndex Then
                    Digits = Replicate - ObsIndex + 1
                    ReDim tmpJ(Digits)
                    ReDim lookup(Digits)
                    For SortIndex = 1 To Digits
                        tmpJ(SortIndex) = Observations(SortedOrder(SortIndex + ObsIndex - 1)).CI(0)
                    Next
                    ArraySorter.SortIndices(0, Digits, tmpJ, lookup)
                    For SortIndex = ObsIndex To Replicate
                        tmpJ(SortIndex - ObsIndex + 1) = SortedOrder(SortIndex)
                    Next
                    For SortIndex = ObsIndex To Replicate
                        RandomSeed = SortIndex - ObsIndex + 1
                        SortedOrder(SortIndex) = tmpJ(lookup(RandomSeed))
                    Next
                End If
                ' Every member of the run gets the same Mj, which later passes into the merged
                ' record.
                For InnerIndex = ObsIndex To Replicate
                    Bin = SortedOrder(InnerIndex)
                    Observations(Bin).Mj = RunningWeight
                Next
                RunningWeight = 0
                ObsIndex = Replicate
            Loop Until ObsIndex >= Parameters2.Nobs
            'Combine the observations that can be summed together
            RowIndex2 = 0
            ' Adjacent observations merge when both score and target level match the first
            ' observation of the current record, held in Channel. The merged record sums the
            ' weights and keeps each source row's number, weight and validation flag.
            For ObsIndex = 1 To Parameters2.Nobs
                Bin = SortedOrder(ObsIndex)
                ' A new record starts from the first observation's fields, and its Rows, Weights
                ' and Vld arrays are then allocated afresh with a single entry.
                If ObsIndex = 1 Then
                    RowIndex2 = 1
                    _observations(RowIndex2) = Observations(Bin)
                    With _observations(RowIndex2)
                        .Nrows = 1
                        ReDim .Rows(.Nrows)
                        ReDim .Weights(.Nrows)
                        ReDim .Vld(.Nrows)
                        .Rows(.Nrows) = Observations(Bin).Row
                        .Weights(.Nrows) = Observations(Bin).Weight
                        .Vld(.Nrows) = Observations(Bin).Validate
                        .Mj = Observations(Bin).Mj
                    End With
                    Channel = Bin
                ElseIf GroupScores(Bin) = GroupScores(Channel) And Observations(Bin).CI(0) = Observations(Channel).CI(0) Then
                    With _observations(RowIndex2)
                        .Weight = .Weight + Observations(Bin).Weight
                        .Nrows = .Nrows + 1
                        ReDim Preserve .Rows(.Nrows)
                        ReDim Preserve .Weights(.Nrows)
                        ReDim Preserve .Vld(.Nrows)
                        .Rows(.Nrows) = Observations(Bin).Row
                        .Weights(.Nrows) = Observations(Bin).Weight
                        .Vld(.Nrows) = Observations(Bin).Validate
                        .Mj = Observations(Bin).Mj
                    End With
                Else
                    RowIndex2 = RowIndex2 + 1
                    _observations(RowIndex2) = Observations(Bin)
                    With _observations(RowIndex2)
                        .Nrows = 1
                        ReDim .Rows(.Nrows)
                        ReDim .Weights(.Nrows)
                        ReDim .Vld(.Nrows)
                        .Rows(.Nrows) = Observations(Bin).Row
                        .Weights(.Nrows) = Observations(Bin).Weight
                        .Vld(.Nrows) = Observations(Bin).Validate
                        .Mj = Observations(Bin).Mj
                    End With
                    Channel = Bin
                End If
            Next

            'The number of combined observations is now set by RowIndex2
            Parameters2.Nobs = RowIndex2
            ' From here on Nobs is the merged record count and Observations is released, leaving
            ' only _observations.
            Erase Observations
            ReDim Preserve _observations(RowIndex2)

            ' Category coding, term building and contrast building run on ReportData in this
            ' order. FormError is checked after coding and again after terms, and a target whose
            ' reference matched no level (RefIndex 0) is reported together with that reference
            ' value.
            ModelBuilder2.SetCategoryCoding(0, Parameters2.numYVars, Parameters2.numZVars, Parameters2.targetVarIndex, CategoryKind, Parameters2.ReportData)
            If Len(Parameters2.ReportData.FormError) > 0 Then
                Parameters2.ErrorMessage = Parameters2.ReportData.FormError
                Exit Sub
            End If
            LogLinearModelHelpers.BuildTerms(Parameters2.ReportData)
            If Parameters2.ReportData.Vars(Parameters2.targetVarIndex).RefIndex = 0 Then
                refText = CStr(Parameters2.ReportData.Vars(Parameters2.targetVarIndex).Ref)
                Parameters2.ErrorMessage = ResourceStrings.GetText(1108783) & refText & ResourceStrings.GetText(1108842)
                Exit Sub
            End If
            If Len(Parameters2.ReportData.FormError) > 0 Then
                Parameters2.ErrorMessage = Parameters2.ReportData.FormError
                Exit Sub
            End If
            ModelBuilder2.BuildContrasts(Parameters2.numYVars, Parameters2.numZVars, Parameters2.ReportData)
            ' TallyObservations works from the merged records, and any error it leaves stops the
            ' build.
            LogLinearModelHelpers.TallyObservations(Parameters2, _observations)
            If Len(Parameters2.ErrorMessage) > 0 Then
                Exit Sub
            End If
            ' Every X term starts active, with ActiveIndex(k) = k.
            _subModel.NumActiveXs = Parameters2.ReportData.NumXs
            ReDim _subModel.ActiveIndex(_subModel.NumActiveXs)
            For xIndex = 1 To _subModel.NumActiveXs
                _subModel.ActiveIndex(xIndex) = xIndex
            Next xIndex
            ' These arrays are indexed by original row number: frequencies holds the row's merged
            ' record index, ObsWeights its own weight and flags its validation flag. Rows that
            ' were filtered or dropped keep 0 in all three.
            ReDim Parameters2.frequencies(Parameters2.Summary.Total)
            ReDim Parameters2.ObsWeights(Parameters2.Summary.Total)
            ReDim Parameters2.flags(Parameters2.Summary.Total)
            For ObsIndex = 1 To Parameters2.Nobs
                With _observations(ObsIndex)
                    For RowIndex2 = 1 To .Nrows
                        Parameters2.frequencies(.Rows(RowIndex2)) = ObsIndex
                        Parameters2.ObsWeights(.Rows(RowIndex2)) = .Weights(RowIndex2)
                        Parameters2.flags(.Rows(RowIndex2)) = .Vld(RowIndex2)
                    Next RowIndex2
                End With
            Next ObsIndex
            ratioText = ""
            ' Option 49 selects the ratio source. Values 0 and 1 use fixed texts; any other value
            ' passes option 53's value to a late-bound Strings member named in the resource table,
            ' and writes the argument back if the call changed it.
            Select Case OptionTable(49).ParagraphValues(0)
                Case 0
                    ratioText = ResourceStrings.GetText(1108911)
                    Parameters2.StatusText = ResourceStrings.GetText(811560)
                Case 1
                    ratioText = ResourceStrings.GetText(1108922)
                    Parameters2.StatusText = ResourceStrings.GetText(1108931)
                Case Else
                    Dim args() As Object = {OptionTable(53).ParagraphValues(0)}
                    Dim copyBack() As Boolean = {True}
                    Dim converted As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), ResourceStrings.GetText(488537), args, Nothing, Nothing, copyBack)
                    If copyBack(0) Then
                        OptionTable(53).ParagraphValues(0) = args(0)
                    End If
                    ratioText = Trim(CStr(converted))
                    Parameters2.StatusText = Trim(CStr(OptionTable(53).ParagraphValues(0)))
            End Select
            ' When the ratio text contains the marker text, each group ratio is Weights(k) /
            ' Weights(0), for example 50 / 200 = 0.25, and if Weights(0) is not positive every
            ' ratio stays 0. Otherwise WriteRatios turns the text into GroupCount ratios, and its
            ' outcome is checked through ErrorMessage.
            If InStr(ratioText, ResourceStrings.GetText(191240)) > 0 Then
                Parameters2.UseRatios = 0
                ReDim Parameters2.Ratios2(Parameters2.GroupCount)
                For xIndex = 1 To Parameters2.GroupCount
                    If Parameters2.Weights(0) > 0 Then
                        Parameters2.Ratios2(xIndex) = Parameters2.Weights(xIndex) / Parameters2.Weights(0)
                    End If
                Next xIndex
            Else
                Parameters2.UseRatios = 1
                ModelSolver.WriteRatios(ratioText, Parameters2.GroupCount, Parameters2.Ratios2, Parameters2.ErrorMessage)
            End If
            If Len(Parameters2.ErrorMessage) > 0 Then
                Exit Sub
            End If

        End Sub

    End Class
End Namespace
