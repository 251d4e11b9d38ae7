' Reads every source row into observation records and collapses them into weighted covariate
' patterns for a categorical-response model. The first pass filters rows, skips those with a
' missing predictor, codes the response and categorical predictors as level indices, and tracks
' each numeric predictor's range. Each row then gets a random-weighted key from its normalised
' values, and the rows are sorted by key. Runs of equal keys give pattern totals, and runs that
' also share a response level are merged into ObservationHistory. The model terms, the
' row-to-pattern maps and the group ratios are built last, and each stage ends the method early
' once ErrorMessage is set.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Microsoft.VisualBasic.CompilerServices
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class BestSubsetSelector
#Region "Methods"
	Private Sub BuildModel()
        Dim keys() As Integer
        Dim order() As Integer
        Call NoteWriter.AppendText(ParentPanel.RichTextBox_Notes, StringTable.GetString(798081))
        ' Total is the number of source records, which is also the upper bound of the per-row maps
        ' built near the end; with no records there is nothing to fit.
        Data.Summary.Total = CellWriter.GetCount()
        If Data.Summary.Total < 1 Then
            Data.ErrorMessage = StringTable.GetString(1108433)
            Exit Sub
        End If
        ' Despite their names, Variances ends up holding each numeric predictor's minimum and
        ' Means its maximum over the kept rows.
        ReDim Variances(Data.ReportData.NumXVars)
        ReDim Means(Data.ReportData.NumXVars)
        ' Baseline2 accumulates the training weight of rows with a present response, and later
        ' divides group weights when ratios are taken from the data.
        Baseline2 = 0
        ReDim Arguments(IterationLimit)
        DisplayHeight = 0
        ReDim Observations(Data.Summary.Total)
        ReDim Data.ReportData.Cat(Data.CatVarCount)
        Data.GroupCount = 0
        For TrialCount = 1 To Data.Summary.Total
            If TrialCount Mod 20 = 0 Then
                Call ProgressReporter.DoEvents()
                Call NoteWriter.AppendText(ParentPanel.RichTextBox_Notes, StringTable.GetString(920181) & TrialCount)
            End If
            ' Rows rejected by the filter count only toward Filtered and are never read.
            If FilterEngine.IsRowAllowed(TrialCount) Then
                Call CellWriter.ReadRecord(TrialCount, Data.LabelColumn, Values, Arguments, LoopCount)
                Bucket = 0
                Version = 0
                EndIndex = 0
                ' The missing-value flags are checked only when ReadRecord leaves LoopCount
                ' nonzero; otherwise the row is kept with all three flags clear.
                If LoopCount <> 0 Then
                    For BinCount = 1 To Data.ReportData.NumXVars
                        ' Bucket marks a missing predictor, which drops the whole row; Version and
                        ' EndIndex mark a missing response or frequency, and those rows are still
                        ' stored.
                        If Values(BinCount).IsMissing Then
                            Bucket = 1
                            Exit For
                        End If
                    Next
                    If Bucket = 0 Then
                        If Values(Data.YColumn).IsMissing Then
                            Version = 1
                        End If
                        If Data.FreqColumn > 0 AndAlso Values(Data.FreqColumn).IsMissing Then
                            EndIndex = 1
                        End If
                    End If
                End If
                If Bucket = 0 Then
                    DisplayHeight = DisplayHeight + 1
                    With Observations(DisplayHeight)
                        ' With no group column every row is a training row; otherwise only rows
                        ' whose group value is exactly 1 train and the rest are held out for
                        ' validation.
                        If Data.GroupColumn = 0 Then
                            .Validate = 1
                        ElseIf Arguments(Data.ReportData.Vars(Data.GroupColumn).Var.VarNo) = 1 Then
                            .Validate = 1
                        Else
                            .Validate = 0
                        End If
                        .Row = TrialCount
                        .YMissing = Version
                        .FMissing = EndIndex
                        ReDim .CI(Data.CatVarCount)
                        ReDim .X(Data.XVarCount)
                        If Version = 0 And EndIndex = 0 Then
                            ' The response is coded into category set 0 only when both response
                            ' and frequency are present; otherwise CI(0) stays 0, which later
                            ' marks the row as unusable for grouping.
                            Call LogLinearModelHelpers.AddUniqueObject(Arguments(Data.ReportData.Vars(Data.YColumn).Var.VarNo), Data.ReportData.Vars(Data.YColumn).Var.DataType, Data.ReportData.Cat(0).NumC, Data.ReportData.Cat(0).C, Observations(DisplayHeight).CI(0))
                        Else
                            .CI(0) = 0
                        End If
                        If Data.FreqVar = 0 Then
                            .Weight = 1
                        ElseIf Not Values(Data.FreqColumn).IsMissing Then
                            .Weight = Arguments(Data.ReportData.Vars(Data.FreqColumn).Var.VarNo)
                            ' A zero or negative frequency is treated like a missing one: weight 0
                            ' and the frequency flag raised.
                            If .Weight <= 0 Then
                                .Weight = 0
                                EndIndex = 1
                            End If
                        Else
                            EndIndex = 1
                            .Weight = 0
                        End If
                        ' Each kept row is counted in exactly one summary bucket, checked in the
                        ' order missing response, missing or bad frequency, validation, used.
                        If Version = 1 Then
                            Data.Summary.YMissing = Data.Summary.YMissing + 1
                        ElseIf EndIndex = 1 Then
                            Data.Summary.FMissing = Data.Summary.FMissing + 1
                        ElseIf .Validate = 0 Then
                            Data.Summary.Validation = Data.Summary.Validation + 1
                        Else
                            Data.Summary.Used = Data.Summary.Used + 1
                        End If
                        ' Validation rows carry zero weight, so Baseline2 sums training weight
                        ' only, of the rows whose response is present.
                        If .Validate = 0 Then
                            .Weight = 0
                        End If
                        If Version = 0 Then Baseline2 = Baseline2 + .Weight
                        If Data.XVarCount > 0 Then
                            For LastIndex = 1 To Data.XVarCount
                                Weight = Arguments(Data.ReportData.Vars(LastIndex).Var.VarNo)
                                .X(LastIndex) = Weight
                                ' The first kept row seeds both the minimum and the maximum, so
                                ' later rows only widen the range.
                                If DisplayHeight > 1 Then
                                    If Weight < Variances(LastIndex) Then Variances(LastIndex) = Weight
                                    If Weight > Means(LastIndex) Then Means(LastIndex) = Weight
                                Else
                                    Variances(LastIndex) = Weight
                                    Means(LastIndex) = Weight
                                End If
                            Next
                        End If
                        If Data.CatVarCount > 0 Then
                            For LastIndex = 1 To Data.CatVarCount
                                ' Categorical predictors follow the numeric ones in Vars, so
                                ' categorical slot k sits at position XVarCount + k.
                                ItemCount = LastIndex + Data.XVarCount
                                Call LogLinearModelHelpers.AddUniqueObject(Arguments(Data.ReportData.Vars(ItemCount).Var.VarNo), Data.ReportData.Vars(ItemCount).Var.DataType, Data.ReportData.Cat(LastIndex).NumC, Data.ReportData.Cat(LastIndex).C, Observations(DisplayHeight).CI(LastIndex))
                            Next
                        End If
                    End With
                Else
                    Data.Summary.XMissing = Data.Summary.XMissing + 1
                End If
            Else
                Data.Summary.Filtered = Data.Summary.Filtered + 1
            End If
        Next
        Data.Nobs = DisplayHeight
        If DisplayHeight < 1 Then
            Data.ErrorMessage = StringTable.GetString(1108460)
            Exit Sub
        End If
        ' A response seen at only one level is padded with an extra level of value 0 and flagged
        ' as the reference, so the model still has two response categories.
        If Data.ReportData.Cat(0).NumC < 2 Then
            ReDim Preserve Data.ReportData.Cat(0).C(2)
            Data.ReportData.Cat(0).NumC = 2
            Data.ReportData.Cat(0).C(2) = 0
            Data.ReportData.Vars(Data.YColumn).Ref = 0
            Data.ReportData.Vars(Data.YColumn).RefFlag = 1
        End If
        Data.GroupCount = Data.ReportData.Cat(0).NumC
        If Data.ReportData.Cat(0).NumC < 2 Then
            Data.ErrorMessage = StringTable.GetString(1108545)
            Exit Sub
        End If
        For Width = 1 To Data.XVarCount
            ' A numeric predictor whose minimum equals its maximum is constant across the kept
            ' rows and stops the build with an error that names it.
            If Variances(Width) = Means(Width) Then
                Data.ErrorMessage = StringTable.GetString(1108614) & Data.ReportData.VLab(Width) & StringTable.GetString(1108691)
                Exit Sub
            End If
        Next
        For Width = 0 To Data.CatVarCount
            If Data.ReportData.Cat(Width).NumC < 2 Then
                Data.ErrorMessage = StringTable.GetString(148286) & Data.ReportData.VLab(Width + Data.XVarCount) & StringTable.GetString(1108716)
                Exit Sub
            End If
        Next
        For Width = 0 To Data.CatVarCount
            If Width = 0 Then
                FirstIndex = Data.YColumn
            Else
                FirstIndex = Width + Data.XVarCount
            End If
            ' TabulateCategories fills CIS, which maps each first-seen level index to its sorted
            ' position, and the level count is copied onto the variable.
            Call ColumnWriter.TabulateCategories(Data.ReportData.Cat(Width).NumC, Data.ReportData.Cat(Width).C, Data.ReportData.Cat(Width).CI, Data.ReportData.Cat(Width).CIS, Data.ReportData.Vars(FirstIndex).Var)
            Data.ReportData.Vars(FirstIndex).NumLevels = Data.ReportData.Cat(Width).NumC
        Next
        ReDim Samples(Data.YColumn)
        For Width = 0 To Data.YColumn
            ' One random multiplier per column index gives each predictor its own weight in the
            ' pattern key, which makes unequal patterns unlikely to collide.
            Samples(Width) = RandomSource.NextRandom()
        Next
        ReDim Counts(Data.Nobs)
        ReDim Predictions(Data.Nobs)
        ' Example: with 10 rows and 3 response levels, MeanValue is 1000 and VarianceValue is
        ' 3*1000+1000 = 4000, so row 7, if held out or missing its response, starts at 4007, above
        ' every ordinary key start.
        MeanValue = Data.Nobs * 100
        VarianceValue = Data.ReportData.Cat(0).NumC * MeanValue + MeanValue
        For DisplayHeight = 1 To Data.Nobs
            With Observations(DisplayHeight)
                ' Rows with a coded response get their category slots remapped to sorted order and
                ' a key that starts at MeanValue; validation rows are then restarted at a value
                ' unique to the row so they never share a pattern.
                If .CI(0) > 0 Then
                    For Width = 0 To Data.CatVarCount
                        If Width > 0 Then
                            .CI(Width) = Data.ReportData.Cat(Width).CIS(.CI(Width))
                            ' A level's sorted position is scaled into 0..1 before weighting;
                            ' position 3 of 5 gives (3-1)/(5-1) = 0.5.
                            StdDeviation = (.CI(Width) - 1.0) / (Data.ReportData.Cat(Width).NumC - 1.0) * Samples(Data.XVarCount + Width)
                            Predictions(DisplayHeight) = Predictions(DisplayHeight) + StdDeviation
                        Else
                            .CI(0) = Data.ReportData.Cat(0).CIS(.CI(0))
                            Predictions(DisplayHeight) = MeanValue
                        End If
                    Next
                    If .Validate = 0 Then
                        Predictions(DisplayHeight) = VarianceValue + DisplayHeight
                    End If
                Else
                    ' Rows without a response still have their categorical slots remapped, but
                    ' their key is unique to the row.
                    For Width = 1 To Data.CatVarCount
                        .CI(Width) = Data.ReportData.Cat(Width).CIS(.CI(Width))
                    Next
                    Predictions(DisplayHeight) = VarianceValue + DisplayHeight
                End If
                For Width = 1 To Data.XVarCount
                    Bias = Means(Width) - Variances(Width)
                    If Bias <> 0 Then
                        ' Numeric values are scaled by their range; with a minimum of 2 and a
                        ' maximum of 10, a value of 6 adds 0.5 times that column's random
                        ' multiplier.
                        StdDeviation = (.X(Width) - Variances(Width)) / Bias * Samples(Width)
                    Else
                        StdDeviation = 0
                    End If
                    Predictions(DisplayHeight) = Predictions(DisplayHeight) + StdDeviation
                Next
            End With
        Next
        ' Counts receives the row indices ranked by key, so equal keys become adjacent runs.
        Call ArraySorter.RankIndices(Data.Nobs, Predictions, Counts)
        ReDim ObservationHistory(Data.Nobs)
        DisplayHeight = 0
        Slope = 0
        Do
            DisplayHeight = DisplayHeight + 1
            ' Each pass takes one run of equal keys, sums its weights into Slope and ends with
            ' DisplayHeight on the run's last position.
            TrialCount = Counts(DisplayHeight)
            Slope = Observations(TrialCount).Weight
            OffsetY = DisplayHeight
            For OffsetX = DisplayHeight + 1 To Data.Nobs
                SampleIndex = Counts(OffsetX)
                If Predictions(TrialCount) <> Predictions(SampleIndex) Then
                    Exit For
                End If
                Slope = Slope + Observations(SampleIndex).Weight
                OffsetY = OffsetX
            Next
            ' Within a run of several rows the members are re-sorted by response level, so rows
            ' sharing both key and level sit together for the merge below.
            If OffsetY > DisplayHeight Then
                PendingIndex = OffsetY - DisplayHeight + 1
                ReDim keys(PendingIndex)
                ReDim order(PendingIndex)
                For DisplayWidth = 1 To PendingIndex
                    keys(DisplayWidth) = Observations(Counts(DisplayWidth + DisplayHeight - 1)).CI(0)
                Next
                Call ArraySorter.SortIndices(0, PendingIndex, keys, order)
                For DisplayWidth = DisplayHeight To OffsetY
                    ' The keys array is reused to hold the run's row indices before they are
                    ' written back to Counts in the sorted order.
                    keys(DisplayWidth - DisplayHeight + 1) = Counts(DisplayWidth)
                Next
                For DisplayWidth = DisplayHeight To OffsetY
                    Columns = DisplayWidth - DisplayHeight + 1
                    Counts(DisplayWidth) = keys(order(Columns))
                Next
            End If
            For OffsetX = DisplayHeight To OffsetY
                SampleIndex = Counts(OffsetX)
                ' Mj is the total weight of every row sharing the key, whatever its response
                ' level.
                Observations(SampleIndex).Mj = Slope
            Next
            Slope = 0
            DisplayHeight = OffsetY
        Loop While DisplayHeight < Data.Nobs
        TrialCount = 0
        For DisplayHeight = 1 To Data.Nobs
            SampleIndex = Counts(DisplayHeight)
            If DisplayHeight = 1 Then
                TrialCount = 1
                ObservationHistory(TrialCount) = Observations(SampleIndex)
                With ObservationHistory(TrialCount)
                    .Nrows = 1
                    ReDim .Rows(.Nrows)
                    ReDim .Weights(.Nrows)
                    ReDim .Vld(.Nrows)
                    .Rows(.Nrows) = Observations(SampleIndex).Row
                    .Weights(.Nrows) = Observations(SampleIndex).Weight
                    .Vld(.Nrows) = Observations(SampleIndex).Validate
                    .Mj = Observations(SampleIndex).Mj
                End With
                ResultCount = SampleIndex
            ElseIf Predictions(SampleIndex) = Predictions(ResultCount) And Observations(SampleIndex).CI(0) = Observations(ResultCount).CI(0) Then
                With ObservationHistory(TrialCount)
                    .Weight = .Weight + Observations(SampleIndex).Weight
                    .Nrows = .Nrows + 1
                    ReDim Preserve .Rows(.Nrows)
                    ReDim Preserve .Weights(.Nrows)
                    ReDim Preserve .Vld(.Nrows)
                    .Rows(.Nrows) = Observations(SampleIndex).Row
                    .Weights(.Nrows) = Observations(SampleIndex).Weight
                    .Vld(.Nrows) = Observations(SampleIndex).Validate
                    .Mj = Observations(SampleIndex).Mj
                End With
            Else
                TrialCount = TrialCount + 1
                ObservationHistory(TrialCount) = Observations(SampleIndex)
                With ObservationHistory(TrialCount)
                    .Nrows = 1
                    ReDim .Rows(.Nrows)
                    ReDim .Weights(.Nrows)
                    ReDim .Vld(.Nrows)
                    .Rows(.Nrows) = Observations(SampleIndex).Row
                    .Weights(.Nrows) = Observations(SampleIndex).Weight
                    .Vld(.Nrows) = Observations(SampleIndex).Validate
                    .Mj = Observations(SampleIndex).Mj
                End With
                ResultCount = SampleIndex
            End If
        Next
        ' Nobs now counts the merged patterns rather than the kept rows, and the history array is
        ' trimmed to that count.
        Data.Nobs = TrialCount
        Observations = Nothing
        ReDim Preserve ObservationHistory(TrialCount)
        ' The level setup, term building and contrast matrices run in this order before the
        ' patterns are tallied, and each checked step can stop the build through FormError or
        ' ErrorMessage.
        Call RegressionSolver.SetCategoryLevels(0, Data.XVarCount, Data.CatVarCount, Data.YColumn, CategoryType, Data.ReportData)
        If Len(Data.ReportData.FormError) > 0 Then
            Data.ErrorMessage = Data.ReportData.FormError
            Exit Sub
        End If
        Call LogLinearModelHelpers.BuildTerms(Data.ReportData)
        If Len(Data.ReportData.FormError) > 0 Then
            Data.ErrorMessage = Data.ReportData.FormError
            Exit Sub
        End If
        Call ModelUtilities2.BuildContrastMatrices(Data.XVarCount, Data.CatVarCount, Data.ReportData)
        Call LogLinearModelHelpers.TallyObservations(Data, ObservationHistory)
        If Len(Data.ErrorMessage) > 0 Then
            Exit Sub
        End If
        ' Every model predictor starts active, with ActiveIndex as the identity mapping.
        SubModel.NumActiveXs = Data.ReportData.NumXs
        ReDim SubModel.ActiveIndex(SubModel.NumActiveXs)
        For Width = 1 To SubModel.NumActiveXs
            SubModel.ActiveIndex(Width) = Width
        Next
        ReDim Data.frequencies(Data.Summary.Total)
        ReDim Data.RowWeights(Data.Summary.Total)
        ReDim Data.flags(Data.Summary.Total)
        ' These maps let each source row be looked up by number for its pattern index, its weight
        ' and its validation flag; rows that were filtered out or dropped keep the default of 0.
        For DisplayHeight = 1 To Data.Nobs
            With ObservationHistory(DisplayHeight)
                For TrialCount = 1 To .Nrows
                    Data.frequencies(.Rows(TrialCount)) = DisplayHeight
                    Data.RowWeights(.Rows(TrialCount)) = .Weights(TrialCount)
                    Data.flags(.Rows(TrialCount)) = .Vld(TrialCount)
                Next
            End With
        Next
        Dim optionValues() As Object = LayerItems(53).ParagraphValues
        Dim callArgs() As Object = {optionValues(0)}
        Dim copyBack() As Boolean = {True}
        ' A Strings function whose name comes from the string table is called late-bound on the
        ' first option value; copyBack lets a ByRef change to that argument flow back into the
        ' option array.
        Dim callResult As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), callArgs, Nothing, Nothing, copyBack)
        If copyBack(0) Then
            optionValues(0) = callArgs(0)
        End If
        ModelName = Trim(CStr(callResult))
        ' When the option text contains the marker string, each group's ratio is its weight
        ' divided by the training weight in Baseline2; otherwise WriteRatios derives the ratios
        ' from the option text and can set ErrorMessage.
        If InStr(ModelName, StringTable.GetString(191240)) > 0 Then
            Data.UseRatios = 0
            ReDim Data.Ratios2(Data.GroupCount)
            For Width = 1 To Data.GroupCount
                Data.Ratios2(Width) = Data.Weights(Width) / Baseline2
            Next
        Else
            Data.UseRatios = 1
            Call ModelSolver.WriteRatios(ModelName, Data.GroupCount, Data.Ratios2, Data.ErrorMessage)
        End If
        If Len(Data.ErrorMessage) > 0 Then
            Exit Sub
        End If
	End Sub
#End Region
End Class
End Namespace
