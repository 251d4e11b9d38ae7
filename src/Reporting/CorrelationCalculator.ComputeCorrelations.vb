' Builds weighted correlation and variance figures for a set of variables, split by strata and by
' two groups, A and B, and passes the results to CrossProducts.WriteReport. ComputeCorrelations
' reads every row that FilterEngine allows and drops rows with unusable weight, type, set values
' or strata label. Each kept row becomes an entry in Series, carrying its values, weight, group (0
' or 1) and strata label. Later passes give each entry a strata index, then fill per-stratum Axes
' with simple stats, pairwise counts, A-by-B cross terms, per-entry residuals, pairwise means, SDs
' and r, and residual variances. Each pass reads totals that the pass before it finished, so the
' passes must run in this order. DefaultPointStyle's EntryCount, StrataCount, StrataLabels and
' LocalStrata are reset and refilled here, and later code reads them.
Namespace Reporting
Partial Friend NotInheritable Class CorrelationCalculator

    ''' <summary>
    ''' Returns nothing; results go into the shared fields Values, Series, Axes and AxisLabel and
    ''' into the DefaultPointStyle counters. The report is written only when at least one row
    ''' survives the filters.
    ''' </summary>
    Private Sub ComputeCorrelations()

        ' Slot 0 is unused and slots 1..VarCount each hold Clone of an input var. ReadRecord fills
        ' RawValues, and each slot's VarNo is the index used to read that var's raw value.
        ReDim Values(DefaultPointStyle.VarCount)
        For SymbolSize = 1 To DefaultPointStyle.VarCount
            Values(SymbolSize) = DefaultPointStyle.InputVars(SymbolSize).Var.Clone
        Next SymbolSize

        ' A row adds at most one entry and at most one new strata label, so RowCount bounds both
        ' arrays. The counters are zeroed so a second call starts empty.
        ReDim Series(DefaultPointStyle.RowCount)
        DefaultPointStyle.EntryCount = 0
        DefaultPointStyle.StrataCount = 0
        ReDim DefaultPointStyle.StrataLabels(DefaultPointStyle.RowCount)

        For FirstColumn = 1 To DefaultPointStyle.RowCount

            ' Every 50th row yields to ProgressReporter.DoEvents.
            If FirstColumn Mod 50 = 0 Then ProgressReporter.DoEvents()
            'Deleted rows
            If Not FilterEngine.IsRowAllowed(FirstColumn) Then Continue For

            ' Loads this row. From here on a variable's raw value is RawValues(Values(i).VarNo).
            Call CellWriter.ReadRecord(FirstColumn, DefaultPointStyle.VarCount, Values, RawValues, FirstRow)

            'Check if we have null weight
            ScaleY = 0
            ' ScaleY is the drop flag for this row: 0 keeps it and 1 drops it. With a weight var,
            ' a missing weight or a weight below 1 drops the row, so a weight of 0.5 is dropped
            ' and 2 is kept.
            If DefaultPointStyle.WeightVar > 0 Then
                If Values(DefaultPointStyle.WeightVar).IsMissing Then
                    ScaleY = 1
                Else
                    LabelOffsetY = CDbl(RawValues(Values(DefaultPointStyle.WeightVar).VarNo))
                    If LabelOffsetY < 1 Then ScaleY = 1
                End If
            Else
                ' Without a weight var every row weighs 1.
                LabelOffsetY = 1
            End If

            'if we have 0 or null weight easy, we still have the weight variable.
            If Values(DefaultPointStyle.TypeVar).IsMissing Or ScaleY = 1 Then
                ScaleY = 1
            Else
                'N as count
                If Trim(CStr(RawValues(Values(DefaultPointStyle.TypeVar).VarNo))) = FooterText Then
                    ' Group is 1 when the trimmed type text equals FooterText and 0 otherwise.
                    ' Group 0 entries feed every A sum below and group 1 entries feed every B sum.
                    LabelOffsetX = 1
                Else
                    LabelOffsetX = 0
                End If
            End If

            'This stuff will not apply if we treat it as a simple stat.
            If ScaleY = 0 Then

                ' Copies this row's SetSize values, starting at FirstVar. For example, FirstVar 4
                ' and SetSize 3 read vars 4, 5 and 6. LegendColumns counts how many of them equal
                ' -1.7E+308.
                ReDim WeightValues(DefaultPointStyle.SetSize)

                'Check if all the variables are missing.
                LegendColumns = 0
                For SymbolSize = 1 To DefaultPointStyle.SetSize
                    PlotHeight = DefaultPointStyle.FirstVar + SymbolSize - 1
                    If RawValues(Values(PlotHeight).VarNo) = -1.7E+308 Then LegendColumns = LegendColumns + 1
                    WeightValues(SymbolSize) = RawValues(Values(PlotHeight).VarNo)
                Next
                If LegendColumns = DefaultPointStyle.SetSize Then ScaleY = 1

                'if only one variable per set and all missing
                If DefaultPointStyle.StrataVar = 0 And DefaultPointStyle.SetSize > 1 Then
                    ' With no strata var and more than one variable in the set, a single -1.7E+308
                    ' value drops the row, so every entry is complete. With a strata var, partial
                    ' rows are kept and the pairwise loops skip the -1.7E+308 cells.
                    If LegendColumns > 0 Then ScaleY = 1
                End If
            End If

            'You can have no strata variables.
            '-------------------------
            If ScaleY = 0 And DefaultPointStyle.StrataVar > 0 Then
                'Get Strata variables
                ReportTitle = Trim(CStr(RawValues(Values(DefaultPointStyle.StrataVar).VarNo)))

                ' A blank strata label drops the row.
                If Len(ReportTitle) = 0 Then
                    ScaleY = 1
                Else
                    PlotWidth = 0
                    ' Case-insensitive linear search. An unseen label is appended, so StrataLabels
                    ' keeps distinct labels in first-seen order with the first casing. For
                    ' example, "North" then "north" give one stratum.
                    For MinY = 1 To DefaultPointStyle.StrataCount
                        If UCase(ReportTitle) = UCase(DefaultPointStyle.StrataLabels(MinY)) Then
                            PlotWidth = MinY
                            Exit For
                        End If
                    Next MinY
                    If PlotWidth = 0 Then
                        DefaultPointStyle.StrataCount = DefaultPointStyle.StrataCount + 1
                        DefaultPointStyle.StrataLabels(DefaultPointStyle.StrataCount) = ReportTitle
                    End If
                End If
            Else
                ' Rows with no strata var, or rows already dropped, carry an empty label.
                ReportTitle = ""
            End If

            'Find the strata in the current set.
            '---------------------------------
            If ScaleY = 0 Then
                ' A kept row becomes entry EntryCount. FirstResiduals and SecondResiduals start at
                ' zero and are filled by the residual pass further down.
                DefaultPointStyle.EntryCount = DefaultPointStyle.EntryCount + 1
                With Series(DefaultPointStyle.EntryCount)
                    ReDim .Data(DefaultPointStyle.SetSize)
                    ReDim .FirstResiduals(DefaultPointStyle.SetSize)
                    ReDim .SecondResiduals(DefaultPointStyle.SetSize)
                    .StrataLabel = ReportTitle
                    .Weight = LabelOffsetY
                    .Group = LabelOffsetX
                    For SymbolSize = 1 To DefaultPointStyle.SetSize
                        .Data(SymbolSize) = WeightValues(SymbolSize)
                    Next SymbolSize
                End With
            End If
        Next FirstColumn

        'We need to create two sets of strata, the local strata which is only used here if the 
        'StrataCount is the same as StrataVar, and the no strata variable
        'Case

        'If the 0 strata variables (strata special case), then we want a strata 1 for all entries.
        If DefaultPointStyle.StrataCount = 0 Then DefaultPointStyle.StrataCount = 1

        'If no entries;
        If DefaultPointStyle.EntryCount < 1 Then
            ' With no entries, AxisLabel takes a table string and the method returns before Axes
            ' is built, so WriteReport is not called.
            AxisLabel = StringTable.GetString(1248901)
            Exit Sub
        End If

        'Get the Local Strata
        If DefaultPointStyle.StrataVar > 0 Then
            ' SortGroupNames reorders StrataLabels using the strata var's number. Strata indices
            ' are assigned after this, so each index is a position in the sorted list. LocalStrata
            ' is StrataCount here, and SetSize when there is no strata var.
            Call ColumnWriter.SortGroupNames(Values(DefaultPointStyle.StrataVar).VarNo, DefaultPointStyle.StrataCount, DefaultPointStyle.StrataLabels)
            DefaultPointStyle.LocalStrata = DefaultPointStyle.StrataCount
        Else
            DefaultPointStyle.LocalStrata = DefaultPointStyle.SetSize
        End If


        'Now we need to create groups that are pairwise complete.
        'We can still build the variables but will either loop through the global strata size or the 
        'local stata size depending on data needs.
        '-------------------------------
        For MinX = 1 To DefaultPointStyle.EntryCount
            'This can result from using a weight variable.
            If DefaultPointStyle.StrataVar > 0 Then
                With Series(MinX)
                    For MinY = 1 To DefaultPointStyle.StrataCount
                        ' Matches the entry's label case-insensitively against the sorted list and
                        ' stores its position as StrataIndex.
                        If UCase(DefaultPointStyle.StrataLabels(MinY)) = UCase(.StrataLabel) Then
                            .StrataIndex = MinY
                            Exit For
                        End If
                    Next MinY
                End With
            Else
                ' Without a strata var every entry is in stratum 1, which matches StrataCount
                ' having been raised from 0 to 1.
                Series(MinX).StrataIndex = 1
            End If
        Next MinX

        'Initialize variables.
        ReDim Axes(DefaultPointStyle.StrataCount)
        ' Each stratum gets SetSize-square matrices for pair counts, sums of squares, correlation
        ' cells and combined variance, plus one cross mean per variable.
        For ScaleX = 1 To DefaultPointStyle.StrataCount
            With Axes(ScaleX)
                ReDim .CrossMeans(DefaultPointStyle.SetSize)
                ReDim .CombinedVariance(DefaultPointStyle.SetSize, DefaultPointStyle.SetSize)
                ReDim .CountsA(DefaultPointStyle.SetSize, DefaultPointStyle.SetSize)
                ReDim .CountsB(DefaultPointStyle.SetSize, DefaultPointStyle.SetSize)
                ReDim .SumSquaresA(DefaultPointStyle.SetSize, DefaultPointStyle.SetSize)
                ReDim .SumSquaresB(DefaultPointStyle.SetSize, DefaultPointStyle.SetSize)
                ReDim .CorrA(DefaultPointStyle.SetSize, DefaultPointStyle.SetSize)
                ReDim .CorrB(DefaultPointStyle.SetSize, DefaultPointStyle.SetSize)
            End With
        Next ScaleX
        For ScaleX = 1 To DefaultPointStyle.StrataCount
            ReDim Axes(ScaleX).Cells(DefaultPointStyle.SetSize)
            For SymbolSize = 1 To DefaultPointStyle.SetSize
                With Axes(ScaleX).Cells(SymbolSize)
                    ' A cell takes at most one value per entry, so EntryCount bounds its lists.
                    ReDim .AllValues(DefaultPointStyle.EntryCount)
                    ReDim .ValuesA(DefaultPointStyle.EntryCount)
                    ReDim .ValuesB(DefaultPointStyle.EntryCount)
                    ReDim .Groups(DefaultPointStyle.EntryCount)
                    ReDim .Weights(DefaultPointStyle.EntryCount)
                    ReDim .WeightsA(DefaultPointStyle.EntryCount)
                    ReDim .WeightsB(DefaultPointStyle.EntryCount)
                    ' With one stratum the label is just the variable name. Otherwise it joins the
                    ' variable name, the first strata var's name and this stratum's label with
                    ' table strings.
                    If DefaultPointStyle.StrataCount <= 1 Then
                        .Label = DefaultPointStyle.DataVars(SymbolSize).VarName
                        .ShortLabel = .Label
                    Else
                        With Axes(ScaleX).Cells(SymbolSize)
                            .Label = DefaultPointStyle.DataVars(SymbolSize).VarName & StringTable.GetString(926351) & DefaultPointStyle.StrataVars(1).VarName & StringTable.GetString(567839) & DefaultPointStyle.StrataLabels(ScaleX)
                            .ShortLabel = DefaultPointStyle.StrataVars(1).VarName & StringTable.GetString(567839) & DefaultPointStyle.StrataLabels(ScaleX)
                        End With
                    End If
                End With
            Next SymbolSize
        Next ScaleX

        'Get the counts, doubles.
        For FirstColumn = 1 To DefaultPointStyle.EntryCount
            ' Files each entry's values that are not -1.7E+308 under its stratum and variable:
            ' into the all-entries list, and also into list A for group 0 or list B otherwise,
            ' each with the entry's weight and group.
            ScaleX = Series(FirstColumn).StrataIndex
            For SymbolSize = 1 To DefaultPointStyle.SetSize
                'Values
                With Series(FirstColumn)
                    If .Data(SymbolSize) <> -1.7E+308 Then
                        With Axes(ScaleX).Cells(SymbolSize)
                            .Count = .Count + 1
                            .AllValues(.Count) = Series(FirstColumn).Data(SymbolSize)
                            .Groups(.Count) = Series(FirstColumn).Group
                            .Weights(.Count) = Series(FirstColumn).Weight
                            'Get the simple stats, they should be N the same, any way.
                            '-----------
                            If Series(FirstColumn).Group = 0.0R Then
                                .CountA = .CountA + 1
                                .ValuesA(.CountA) = Series(FirstColumn).Data(SymbolSize)
                                .WeightsA(.CountA) = Series(FirstColumn).Weight
                            Else
                                .CountB = .CountB + 1
                                .ValuesB(.CountB) = Series(FirstColumn).Data(SymbolSize)
                                .WeightsB(.CountB) = Series(FirstColumn).Weight
                            End If
                        End With
                    End If
                End With
            Next SymbolSize
        Next FirstColumn

        'Get the Simple Stats
        'use the existing code to get simple stats...add the N stat and H for the means.
        'I can reuse the simple stats, but I will need to combine the 
        '   Count and CountA arrays.
        '-------------------------------------------------
        For ScaleX = 1 To DefaultPointStyle.StrataCount
            For SymbolSize = 1 To DefaultPointStyle.SetSize
                ' TabulateValues runs three times per cell, over all values, group A and group B,
                ' and writes N, X, W and H for each into the cell.
                With Axes(ScaleX).Cells(SymbolSize)
                    'Get the weighted N and weighted H for the variable level. We want to pass the Count var.
                    'This is different from the mydata N, and weighted includes the weights.
                    Call ProgressReporter.TabulateValues(.Count, .AllValues, .Weights, .TotalN, .TotalX, .TotalW, .TotalH)
                    Call ProgressReporter.TabulateValues(.CountA, .ValuesA, .WeightsA, .NA, .XA, .WA, .HA)


                    'Get the weighted N and weighted H for the spotty variable level. We want to pass the Count var.
                    'This is different from the mydata N, and weighted includes the weights.
                    Call ProgressReporter.TabulateValues(.CountB, .ValuesB, .WeightsB, .NB, .XB, .WB, .HB)


                    'get the means square means and variance for the variable level
                    Call RegressionMethods.ComputeMomentCoefficients(.NA, TickSpacing, 1, .XA, .WA, 2, XValues, YValues, OwnerPanel)
                    ' ComputeMomentCoefficients fills TickSpacing, XValues and YValues. The mean
                    ' is YValues(1) and the SD is sqrt(|XValues(2)| / (TickSpacing - 1)). For
                    ' example, XValues(2) = 18 and TickSpacing = 4 give sqrt(6) ≈ 2.449. A
                    ' TickSpacing of 1 or less gives an SD of 0.
                    .StatsA.Mean = YValues(1)
                    If TickSpacing > 1 Then .StatsA.SD = Math.Sqrt(Math.Abs(XValues(2)) / (TickSpacing - 1)) Else .StatsA.SD = 0.0R
                    ' The same outputs are reused for group B, so A's mean and SD must be read
                    ' before this call.
                    Call RegressionMethods.ComputeMomentCoefficients(.NB, TickSpacing, 1, .XB, .WB, 2, XValues, YValues, OwnerPanel)
                    .StatsB.Mean = YValues(1)
                    If TickSpacing > 1 Then .StatsB.SD = Math.Sqrt(Math.Abs(XValues(2)) / (TickSpacing - 1)) Else .StatsB.SD = 0.0R
                End With
            Next SymbolSize
        Next ScaleX

        'Set bivariate stats.
        ''''''''''''''''''''''
        For MinX = 1 To DefaultPointStyle.EntryCount
            ScaleX = Series(MinX).StrataIndex
            With Series(MinX)
                For ColumnWidth = 1 To DefaultPointStyle.SetSize
                    For MaxX = ColumnWidth To DefaultPointStyle.SetSize
                        ' Adds the entry's weight to the pair count when both values are present.
                        ' Only the upper triangle is summed and then mirrored. For example, two A
                        ' entries with weights 2 and 3, both having vars 1 and 2, give
                        ' CountsA(1,2) = 5. The diagonal CountsA(j,j) is the weighted A count with
                        ' var j present.
                        If .Data(ColumnWidth) <> -1.7E+308 And .Data(MaxX) <> -1.7E+308 Then
                            If Series(MinX).Group = 0.0R Then
                                Axes(ScaleX).CountsA(ColumnWidth, MaxX) = Axes(ScaleX).CountsA(ColumnWidth, MaxX) + Series(MinX).Weight
                                If ColumnWidth <> MaxX Then
                                    Axes(ScaleX).CountsA(MaxX, ColumnWidth) = Axes(ScaleX).CountsA(ColumnWidth, MaxX)
                                End If
                            Else
                                Axes(ScaleX).CountsB(ColumnWidth, MaxX) = Axes(ScaleX).CountsB(ColumnWidth, MaxX) + Series(MinX).Weight
                                If ColumnWidth <> MaxX Then
                                    Axes(ScaleX).CountsB(MaxX, ColumnWidth) = Axes(ScaleX).CountsB(ColumnWidth, MaxX)
                                End If
                            End If
                        End If
                    Next MaxX
                Next ColumnWidth

                'Need the cross term in second pass, from above
                '------------------------------
                If Series(MinX).Group = 1.0R Then
                    ' Each B entry scans every A entry in the same stratum, so this pass is
                    ' quadratic in EntryCount. CrossMeans(j) sums PairTerm(A value, B value) times
                    ' both weights. Terms that come back as -1.7E+308 are left out.
                    For RowHeight = 1 To DefaultPointStyle.EntryCount
                        If Series(RowHeight).Group = 0.0R And ScaleX = Series(RowHeight).StrataIndex Then
                            For SymbolSize = 1 To DefaultPointStyle.SetSize
                                AxisMaximum = CrossProducts.PairTerm(DefaultPointStyle.TermType, Series(RowHeight).Data(SymbolSize), Series(MinX).Data(SymbolSize))
                                If AxisMaximum <> -1.7E+308 Then
                                    Axes(ScaleX).CrossMeans(SymbolSize) =
                                            Axes(ScaleX).CrossMeans(SymbolSize) +
                                            AxisMaximum * Series(MinX).Weight * Series(RowHeight).Weight
                                End If
                            Next SymbolSize
                        End If
                    Next RowHeight
                End If
            End With
        Next MinX

        'Calculate the Covariance matrix.
        '--------------------------
        For ScaleX = 1 To DefaultPointStyle.StrataCount
            For SymbolSize = 1 To DefaultPointStyle.SetSize
                With Axes(ScaleX)
                    If .CountsA(SymbolSize, SymbolSize) > 0.0R And .CountsB(SymbolSize, SymbolSize) > 0.0R Then
                        ' Turns the cross sum into a weighted mean over all A-by-B pairs. For
                        ' example, a sum of 12 with CountsA(j,j) = 3 and CountsB(j,j) = 2 gives 2.
                        ' If either group has no weight for var j, the cross mean is 0.
                        .CrossMeans(SymbolSize) = .CrossMeans(SymbolSize) / .CountsA(SymbolSize, SymbolSize) / .CountsB(SymbolSize, SymbolSize)
                    Else
                        .CrossMeans(SymbolSize) = 0.0R
                    End If
                End With
            Next SymbolSize
        Next ScaleX

        'Update for the second pass
        '--------------------------
        For MinX = 1 To DefaultPointStyle.EntryCount
            ScaleX = Series(MinX).StrataIndex

            ' Residuals: an A entry's FirstResiduals(j) is the weighted average of PairTerm
            ' against the B entries in its stratum, divided by CountsB(j,j). A B entry gets
            ' SecondResiduals against the A entries, divided by CountsA(j,j). The A value is
            ' always passed to PairTerm first, as in the cross-mean pass.
            If Series(MinX).Group = 0.0R Then
                For RowHeight = 1 To DefaultPointStyle.EntryCount
                    If Series(RowHeight).Group = 1.0R And ScaleX = Series(RowHeight).StrataIndex Then
                        For SymbolSize = 1 To DefaultPointStyle.SetSize
                            AxisMaximum = CrossProducts.PairTerm(DefaultPointStyle.TermType, Series(MinX).Data(SymbolSize), Series(RowHeight).Data(SymbolSize))
                            If AxisMaximum <> -1.7E+308 Then
                                Series(MinX).FirstResiduals(SymbolSize) =
                                        Series(MinX).FirstResiduals(SymbolSize) +
                                        AxisMaximum * Series(RowHeight).Weight / Axes(ScaleX).CountsB(SymbolSize, SymbolSize)
                            End If
                        Next SymbolSize
                    End If
                Next RowHeight
            Else
                For RowHeight = 1 To DefaultPointStyle.EntryCount
                    If Series(RowHeight).Group = 0.0R And ScaleX = Series(RowHeight).StrataIndex Then
                        For SymbolSize = 1 To DefaultPointStyle.SetSize
                            AxisMaximum = CrossProducts.PairTerm(DefaultPointStyle.TermType, Series(RowHeight).Data(SymbolSize), Series(MinX).Data(SymbolSize))
                            If AxisMaximum <> -1.7E+308 Then
                                Series(MinX).SecondResiduals(SymbolSize) =
                                        Series(MinX).SecondResiduals(SymbolSize) +
                                        AxisMaximum * Series(RowHeight).Weight / Axes(ScaleX).CountsA(SymbolSize, SymbolSize)
                            End If
                        Next SymbolSize
                    End If
                Next RowHeight
            End If
        Next MinX

        'Update
        For MinX = 1 To DefaultPointStyle.EntryCount
            ScaleX = Series(MinX).StrataIndex
            For ColumnWidth = 1 To DefaultPointStyle.SetSize
                For MaxX = ColumnWidth To DefaultPointStyle.SetSize
                    ' Pairwise deletion: only entries with both vars present add to a pair. This
                    ' means MeanX for pair (1,2) can differ from MeanX for pair (1,3).
                    If Series(MinX).Data(ColumnWidth) = -1.7E+308 Or Series(MinX).Data(MaxX) = -1.7E+308 Then Continue For
                    With Axes(ScaleX)
                        If Series(MinX).Group = 0.0R Then
                            .CorrA(ColumnWidth, MaxX).N = .CorrA(ColumnWidth, MaxX).N + Series(MinX).Weight
                            .CorrA(ColumnWidth, MaxX).MeanX = .CorrA(ColumnWidth, MaxX).MeanX + Series(MinX).Weight * Series(MinX).Data(ColumnWidth)
                            .CorrA(ColumnWidth, MaxX).MeanY = .CorrA(ColumnWidth, MaxX).MeanY + Series(MinX).Weight * Series(MinX).Data(MaxX)
                        Else
                            .CorrB(ColumnWidth, MaxX).N = .CorrB(ColumnWidth, MaxX).N + Series(MinX).Weight
                            .CorrB(ColumnWidth, MaxX).MeanX = .CorrB(ColumnWidth, MaxX).MeanX + Series(MinX).Weight * Series(MinX).Data(ColumnWidth)
                            .CorrB(ColumnWidth, MaxX).MeanY = .CorrB(ColumnWidth, MaxX).MeanY + Series(MinX).Weight * Series(MinX).Data(MaxX)
                        End If
                    End With
                Next MaxX
            Next ColumnWidth
        Next MinX

        'means
        For ScaleX = 1 To DefaultPointStyle.StrataCount
            For ColumnWidth = 1 To DefaultPointStyle.SetSize
                For MaxX = ColumnWidth To DefaultPointStyle.SetSize
                    With Axes(ScaleX)
                        ' Turns the weighted sums into means. A pair with no weight keeps sums of
                        ' 0.
                        If .CorrA(ColumnWidth, MaxX).N > 0 Then
                            .CorrA(ColumnWidth, MaxX).MeanX = .CorrA(ColumnWidth, MaxX).MeanX / .CorrA(ColumnWidth, MaxX).N
                            .CorrA(ColumnWidth, MaxX).MeanY = .CorrA(ColumnWidth, MaxX).MeanY / .CorrA(ColumnWidth, MaxX).N
                        End If
                        If .CorrB(ColumnWidth, MaxX).N > 0 Then
                            .CorrB(ColumnWidth, MaxX).MeanX = .CorrB(ColumnWidth, MaxX).MeanX / .CorrB(ColumnWidth, MaxX).N
                            .CorrB(ColumnWidth, MaxX).MeanY = .CorrB(ColumnWidth, MaxX).MeanY / .CorrB(ColumnWidth, MaxX).N
                        End If
                    End With
                Next MaxX
            Next ColumnWidth
        Next ScaleX

        'Get the Corr type.
        '-------------------------------
        For MinX = 1 To DefaultPointStyle.EntryCount
            ScaleX = Series(MinX).StrataIndex
            For ColumnWidth = 1 To DefaultPointStyle.SetSize
                For MaxX = ColumnWidth To DefaultPointStyle.SetSize
                    ' Second pass over the data, summing weighted squared and cross deviations
                    ' from the pair means found above. It needs those means to be final first.
                    If Series(MinX).Data(ColumnWidth) = -1.7E+308 Or Series(MinX).Data(MaxX) = -1.7E+308 Then Continue For
                    'Get the SD and Var from the SS
                    If Series(MinX).Group = 0.0R Then
                        With Axes(ScaleX)
                            MeanValue = Series(MinX).Data(ColumnWidth) - .CorrA(ColumnWidth, MaxX).MeanX
                            RangeValue = Series(MinX).Data(MaxX) - .CorrA(ColumnWidth, MaxX).MeanY
                            .CorrA(ColumnWidth, MaxX).SDX = .CorrA(ColumnWidth, MaxX).SDX + MeanValue * MeanValue * Series(MinX).Weight
                            .CorrA(ColumnWidth, MaxX).SDY = .CorrA(ColumnWidth, MaxX).SDY + RangeValue * RangeValue * Series(MinX).Weight
                            .CorrA(ColumnWidth, MaxX).SXY = .CorrA(ColumnWidth, MaxX).SXY + MeanValue * RangeValue * Series(MinX).Weight
                        End With
                    Else
                        With Axes(ScaleX)
                            MeanValue = Series(MinX).Data(ColumnWidth) - .CorrB(ColumnWidth, MaxX).MeanX
                            RangeValue = Series(MinX).Data(MaxX) - .CorrB(ColumnWidth, MaxX).MeanY
                            .CorrB(ColumnWidth, MaxX).SDX = .CorrB(ColumnWidth, MaxX).SDX + MeanValue * MeanValue * Series(MinX).Weight
                            .CorrB(ColumnWidth, MaxX).SDY = .CorrB(ColumnWidth, MaxX).SDY + RangeValue * RangeValue * Series(MinX).Weight
                            .CorrB(ColumnWidth, MaxX).SXY = .CorrB(ColumnWidth, MaxX).SXY + MeanValue * RangeValue * Series(MinX).Weight
                        End With
                    End If
                Next MaxX
            Next ColumnWidth
        Next MinX

        'Now get square means, R squared and variance.
        '--------------------------------------------
        For ScaleX = 1 To DefaultPointStyle.StrataCount
            For ColumnWidth = 1 To DefaultPointStyle.SetSize
                For MaxX = ColumnWidth To DefaultPointStyle.SetSize
                    With Axes(ScaleX)
                        ' r is SXY / sqrt(SDX * SDY). For example, SDX 8, SDY 2 and SXY 3 give 3 /
                        ' 4 = 0.75. If the product is 0, r stays 0. SDX and SDY become sample SDs
                        ' only after r is taken: 8 with N = 5 gives sqrt(2) ≈ 1.414. With N of 1
                        ' or less they keep the raw sums.
                        .CorrA(ColumnWidth, MaxX).r = Math.Sqrt(Math.Abs(.CorrA(ColumnWidth, MaxX).SDX * .CorrA(ColumnWidth, MaxX).SDY))
                        If .CorrA(ColumnWidth, MaxX).r > 0 Then .CorrA(ColumnWidth, MaxX).r = .CorrA(ColumnWidth, MaxX).SXY / .CorrA(ColumnWidth, MaxX).r
                        If .CorrA(ColumnWidth, MaxX).N > 1 Then .CorrA(ColumnWidth, MaxX).SDX = Math.Sqrt(Math.Abs(.CorrA(ColumnWidth, MaxX).SDX / (.CorrA(ColumnWidth, MaxX).N - 1)))
                        If .CorrA(ColumnWidth, MaxX).N > 1 Then .CorrA(ColumnWidth, MaxX).SDY = Math.Sqrt(Math.Abs(.CorrA(ColumnWidth, MaxX).SDY / (.CorrA(ColumnWidth, MaxX).N - 1)))

                        .CorrB(ColumnWidth, MaxX).r = Math.Sqrt(Math.Abs(.CorrB(ColumnWidth, MaxX).SDX * .CorrB(ColumnWidth, MaxX).SDY))
                        If .CorrB(ColumnWidth, MaxX).r > 0 Then .CorrB(ColumnWidth, MaxX).r = .CorrB(ColumnWidth, MaxX).SXY / .CorrB(ColumnWidth, MaxX).r
                        If .CorrB(ColumnWidth, MaxX).N > 1 Then .CorrB(ColumnWidth, MaxX).SDX = Math.Sqrt(Math.Abs(.CorrB(ColumnWidth, MaxX).SDX / (.CorrB(ColumnWidth, MaxX).N - 1)))
                        If .CorrB(ColumnWidth, MaxX).N > 1 Then .CorrB(ColumnWidth, MaxX).SDY = Math.Sqrt(Math.Abs(.CorrB(ColumnWidth, MaxX).SDY / (.CorrB(ColumnWidth, MaxX).N - 1)))

                        'fill
                        If ColumnWidth <> MaxX Then
                            ' The lower triangle takes Clone of the upper cell so both orders of a
                            ' pair read the same figures.
                            .CorrA(MaxX, ColumnWidth) = Axes(ScaleX).CorrA(ColumnWidth, MaxX).Clone()
                            .CorrB(MaxX, ColumnWidth) = Axes(ScaleX).CorrB(ColumnWidth, MaxX).Clone()
                        End If
                    End With
                Next MaxX
            Next ColumnWidth
        Next ScaleX

        'Accumulate and calculate beta1
        ''''''''''''''''''''''''''''''''''
        For MinX = 1 To DefaultPointStyle.EntryCount
            ScaleX = Series(MinX).StrataIndex
            For ColumnWidth = 1 To DefaultPointStyle.SetSize
                For MaxX = ColumnWidth To DefaultPointStyle.SetSize
                    With Axes(ScaleX)
                        ' Sums weighted products of each entry's residual deviations from
                        ' CrossMeans, A into SumSquaresA and B into SumSquaresB, upper triangle
                        ' only. Unlike the earlier pair passes, this one does not skip -1.7E+308
                        ' values.
                        If Series(MinX).Group = 0.0R Then
                            .SumSquaresA(ColumnWidth, MaxX) =
                                 .SumSquaresA(ColumnWidth, MaxX) +
                                 (Series(MinX).FirstResiduals(ColumnWidth) - .CrossMeans(ColumnWidth)) *
                                 (Series(MinX).FirstResiduals(MaxX) - .CrossMeans(MaxX)) * Series(MinX).Weight
                        Else
                            .SumSquaresB(ColumnWidth, MaxX) =
                                 .SumSquaresB(ColumnWidth, MaxX) +
                                 (Series(MinX).SecondResiduals(ColumnWidth) - .CrossMeans(ColumnWidth)) *
                                 (Series(MinX).SecondResiduals(MaxX) - .CrossMeans(MaxX)) * Series(MinX).Weight
                        End If
                    End With
                Next MaxX
            Next ColumnWidth
        Next MinX

        For ScaleX = 1 To DefaultPointStyle.StrataCount
            For ColumnWidth = 1 To DefaultPointStyle.SetSize
                For MaxX = ColumnWidth To DefaultPointStyle.SetSize
                    With Axes(ScaleX)
                        ' Each sum is divided by its weighted count minus 1, then by the count,
                        ' and the A and B parts are added. For example, A: 10 / 5 / 6 ≈ 0.333 and
                        ' B: 4 / 2 / 3 ≈ 0.667 give a combined value of 1.0. A group with weight
                        ' of 1 or less adds nothing.
                        If .CountsA(ColumnWidth, MaxX) > 1.0R Then
                            .SumSquaresA(ColumnWidth, MaxX) =
                                 .SumSquaresA(ColumnWidth, MaxX) /
                                 (.CountsA(ColumnWidth, MaxX) - 1.0R)
                            .CombinedVariance(ColumnWidth, MaxX) =
                                .SumSquaresA(ColumnWidth, MaxX) /
                                 .CountsA(ColumnWidth, MaxX)
                            If ColumnWidth <> MaxX Then
                                .CombinedVariance(MaxX, ColumnWidth) = .CombinedVariance(ColumnWidth, MaxX)
                            End If
                        End If
                        If .CountsB(ColumnWidth, MaxX) > 1.0R Then
                            .SumSquaresB(ColumnWidth, MaxX) =
                                 .SumSquaresB(ColumnWidth, MaxX) /
                                 (.CountsB(ColumnWidth, MaxX) - 1.0R)
                            ' Adds to whatever the A block left in this cell, so the A block must
                            ' run first. The value is 0 when A added nothing.
                            .CombinedVariance(ColumnWidth, MaxX) =
                                 .CombinedVariance(ColumnWidth, MaxX) +
                                 .SumSquaresB(ColumnWidth, MaxX) /
                                 .CountsB(ColumnWidth, MaxX)
                            If ColumnWidth <> MaxX Then
                                .CombinedVariance(MaxX, ColumnWidth) = .CombinedVariance(ColumnWidth, MaxX)
                            End If
                        End If
                    End With
                Next MaxX
            Next ColumnWidth
        Next ScaleX

        ' Reached only when at least one entry exists, with every Axes matrix filled and mirrored.
        Call CrossProducts.WriteReport(DefaultPointStyle, Axes, GridCells)

    End Sub

End Class
End Namespace
