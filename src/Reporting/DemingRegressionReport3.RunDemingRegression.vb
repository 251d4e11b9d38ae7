' Fits a robust line of Y on X for each group: the slope is the median of all pairwise slopes,
' shifted by the number of slopes below -1, and the intercept is the median of Y minus slope times
' X. RunDemingRegression reads the filtered rows twice. The first pass collects the distinct
' levels of the optional grouping column. The second pass puts each usable row into its group's X,
' Y and Y-minus-X buffers, keeping running sums and extremes. Each group with more than three
' points and varying X and Y then gets descriptive statistics, Kendall's tau, slope and intercept
' with confidence bounds, and a trend statistic. Failures are reported through ErrorMessage.
Namespace Reporting

    Partial Friend NotInheritable Class DemingRegressionReport3

        ''' <summary>
        ''' Results are stored on Analysis.Group(j), not returned. The two row passes must run in
        ''' this order because the second pass finds each row's group among the GroupingLevels built
        ''' by the first.
        ''' </summary>
        Private Sub RunDemingRegression()


            ' Each descriptor array uses element 1 for the single column in that role. The value
            ' arrays are indexed by column number (VarNo), not by role.
            Dim GVar() As DataTypes.ValueType
            Dim X_Var() As DataTypes.ValueType
            Dim Y_Var() As DataTypes.ValueType
            Dim Yvals() As Object
            Dim XVals() As Object
            Dim GVals() As Object
            Dim ErrorFound As Integer
            Dim XErrorIndex, YErrorIndex As Integer
            Dim i, iCnt As Integer
            Dim Msg As String
            Dim ii As Integer
            Dim j As Integer
            Dim k, l As Integer
            Dim temp As Double
            Dim temp2 As Double
            Dim temp4 As Double
            ' Several scratch variables are reused. t1 holds the pair count, then each pair's X
            ' difference, then the number of kept slopes. iCnt first holds the largest column
            ' number and later the count of slopes below -1.
            Dim t1, t3, t4, t5, t6 As Double
            Dim t2 As Integer
            Dim UAlpha As Double
            Dim LowerIndex, UpperIndex As Integer
            Dim MaxLevels As Integer
            Dim LevelCount() As Integer
            Dim OData(,) As Object
            Dim Sums(,) As Object
            Dim dData() As Double
            Dim dData2() As Double
            Dim DiffVals() As Double
            Dim Slopes() As Double
            Dim Resid() As Double
            Dim ResidLCL() As Double
            Dim ResidUCL() As Double

            NoteWriter.AppendText(ReportPanel.RichTextBox_Notes, StringTable.GetString(799803))

            ' Rows are 1-based and run through the count reported by CellWriter; the filter
            ' decides which of them take part.
            FirstRowIndex = 1
            RowCount = CellWriter.GetCount()
            LastRowIndex = RowCount
            ' Reserve memory for data table.

            ReDim Y_Var(Analysis.NumYVars)
            ReDim X_Var(Analysis.NumXVars)
            ReDim GVar(Analysis.NumGroupingVars)

            ReDim GVals(0)
            ReDim XVals(0)
            ReDim Yvals(0)

            'calculate the maximum size of the variable list column containers.
            iCnt = 0
            If Analysis.Y_InputType = Regression.InputKind.Column Then
                Y_Var(1).VarNo = Analysis.YVars(1).Var.VarNo
                Y_Var(1).InternalType = FENBEFEN.Enums._InternalType.Numeric
                Y_Var(1).DataType = Analysis.YVars(1).Var.DataType
                YVarName = _
                    ColumnWriter.FormatFactor _
                     (Analysis.YVars(1), GroupLevelIndex, 0)
                ' iCnt tracks the largest column number in use. For example, Y in column 3, X in 7
                ' and the grouping column in 5 give iCnt = 7.
                iCnt = MathHelper.MaxInteger(iCnt, Y_Var(1).VarNo)
            End If

            If Analysis.X_InputType = Regression.InputKind.Column Then
                X_Var(1).VarNo = Analysis.XVars(1).Var.VarNo
                X_Var(1).InternalType = FENBEFEN.Enums._InternalType.Numeric
                X_Var(1).DataType = Analysis.XVars(1).Var.DataType
                XVarName = _
                    ColumnWriter.FormatFactor _
                     (Analysis.XVars(1), GroupLevelIndex, 0)
                iCnt = MathHelper.MaxInteger(iCnt, X_Var(1).VarNo)
            End If

            If Analysis.NumGroupingVars = 1 Then
                GVar(1).VarNo = Analysis.GroupingVars(1).Var.VarNo
                GVar(1).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                GVar(1).DataType = Analysis.GroupingVars(1).Var.DataType
                GroupVarName = _
                    ColumnWriter.FormatFactor _
                     (Analysis.GroupingVars(1), GroupLevelIndex, 0)
                iCnt = MathHelper.MaxInteger(iCnt, GVar(1).VarNo)
            End If

            ' The value arrays are sized so that Yvals(VarNo) and XVals(VarNo) are valid for every
            ' column read. With iCnt = 7 they run 0..7.
            ReDim Yvals(iCnt)
            ReDim XVals(iCnt)

            If Analysis.NumGroupingVars = 1 Then

                ReDim GVals(iCnt)

                ' OData is sized for MaxLevels distinct values per grouping variable, and the same
                ' limit is passed to UpdateVariableValues.
                MaxLevels = 20
                ReDim OData(Analysis.NumGroupingVars, MaxLevels)
                ReDim LevelCount(1)
                ReDim Sums(0, 0)

                For i = FirstRowIndex To LastRowIndex
                    'Notes
                    If i Mod 100 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(ReportPanel.RichTextBox_Notes, _
                                              StringTable.GetString(998425) & i)
                    End If

                    If FilterEngine.IsRowAllowed(i) Then

                        Analysis.NumRowsProcessed += 1

                        ' In this pass XVals is the read buffer for the grouping value. It is
                        ' already sized to the largest column number, so the grouping column index
                        ' fits.
                        Call CellWriter.ReadRecord _
                             (i, 1, GVar, XVals, ErrorFound)
                        If ErrorFound = 0 Then
                            TableBuilder.UpdateVariableValues(1, MaxLevels, _
                                              Analysis.GroupingVars, LevelCount, XVals, _
                                              OData)
                        Else

                            Analysis.MissingCount += 1

                        End If
                    End If
                Next i
                ' LevelCount(1) holds the number of distinct grouping values found among the
                ' allowed, error-free rows. It becomes the group count.
                Analysis.NumGroupingLevels = LevelCount(1)

                LevelBuilder.BuildLevels _
                    (Analysis.NumGroupingLevels, Analysis.GroupingVars(1), GroupLevelIndex, OData, _
                     Analysis.GroupingLevels, Analysis.GroupingLabels, Sums)

                ' Redim the OData
                ReDim OData(0, 0)
                ReDim Sums(0, 0)
            Else

                ' Set the factors count to one and the levels to be missing.
                Analysis.NumGroupingLevels = 1
                ' Without a grouping column, all rows go to one group whose level and label both
                ' take the same string-table text.
                ReDim Analysis.GroupingLevels(Analysis.NumGroupingLevels)
                ReDim Analysis.GroupingLabels(Analysis.NumGroupingLevels)
                Analysis.GroupingLevels(1) = StringTable.GetString(28070)
                Analysis.GroupingLabels(1) = StringTable.GetString(28070)

            End If
            ReDim Analysis.Group(Analysis.NumGroupingLevels)
            For j = 1 To Analysis.NumGroupingLevels
                ' Each group is sized for every row in the table, since one group can receive all
                ' of them.
                Analysis.Group(j).Initialize(LastRowIndex, Analysis.NumYVars, Analysis.NumXVars)
            Next j
            ' The first pass already incremented these counters, so they are reset before the
            ' second pass counts them again.
            Analysis.NumRowsProcessed = 0
            Analysis.MissingCount = 0

            For ii = FirstRowIndex To LastRowIndex
                'Notes
                If ii Mod 100 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(ReportPanel.RichTextBox_Notes, _
                                          StringTable.GetString(998472) & ii)
                End If

                If FilterEngine.IsRowAllowed(ii) Then
                    ' Counted after the filter test, so only allowed rows are counted. The check
                    ' after the loop fires when no row passes the filter.
                    Analysis.NumRowsProcessed += 1

                    Call CellWriter.ReadRecord _
                         (ii, Analysis.NumGroupingVars, GVar, GVals, ErrorFound)
                    Call CellWriter.ReadRecord _
                         (ii, Analysis.NumYVars, Y_Var, Yvals, YErrorIndex)
                    Call CellWriter.ReadRecord _
                         (ii, Analysis.NumXVars, X_Var, XVals, XErrorIndex)
                    ' A row is kept when the grouping read reports no error and the Y and X error
                    ' indexes stay below the number of variables read. With one Y and one X
                    ' variable, this means both indexes must be below 1.
                    If YErrorIndex < Analysis.NumYVars And XErrorIndex < Analysis.NumXVars And _
                       ErrorFound = 0 Then
                        ' A row that passes the test above with a nonzero error index is still
                        ' added to its group but is also counted as missing.
                        If YErrorIndex > 0 Or XErrorIndex > 0 Then
                            Analysis.MissingCount += 1
                        End If

                        'find the group number to put the data into
                        If Analysis.NumGroupingLevels > 1 Then
                            ' j arrives here with its value from the earlier Initialize loop. The
                            ' With block below uses j as the group index, so this call must leave
                            ' j at the level matching the row's grouping value.
                            LogLinearModelHelpers.AddUniqueObject _
                            (GVals(Analysis.GroupingVars(1).Var.VarNo), Analysis.GroupingVars(1).Var.DataType, _
                             Analysis.NumGroupingLevels, Analysis.GroupingLevels, j)
                        Else
                            j = 1
                        End If


                        With Analysis.Group(j)
                            ' Compute counts and sums.
                            .N += 1
                            ' Every weight is 1, so SumWeights always equals N.
                            .Weights(.N) = 1
                            .SumWeights += .Weights(.N)
                            ' Row keeps the source row number for each stored point.
                            .Row(.N) = ii

                            .YData(.N) = CDbl(Yvals(Y_Var(1).VarNo))
                            .SumY += .YData(.N)

                            .XData(.N) = CDbl(XVals(X_Var(1).VarNo))
                            .SumX += .XData(.N)

                            ' Diff is Y minus X for the same row. For example, Y = 10.5 and X =
                            ' 10.0 give 0.5.
                            .Diff(.N) = _
                                .YData(.N) - .XData(.N)
                            .SumD += .Diff(.N)

                            ' The first point seeds all six extremes; later points only widen
                            ' them.
                            If .N = 1 Then
                                .XMin = .XData(.N)
                                .YMin = .YData(.N)
                                .DMinimum = .Diff(.N)

                                .XMax = .XData(.N)
                                .YMax = .YData(.N)
                                .DMaximum = .Diff(.N)
                            Else
                                If .XMin > .XData(.N) Then _
                                    .XMin = .XData(.N)
                                If .YMin > .YData(.N) Then _
                                    .YMin = .YData(.N)
                                If .DMinimum > .Diff(.N) Then _
                                    .DMinimum = .Diff(.N)

                                If .XMax < .XData(.N) Then _
                                    .XMax = .XData(.N)
                                If .YMax < .YData(.N) Then _
                                    .YMax = .YData(.N)
                                If .DMaximum < .Diff(.N) Then _
                                    .DMaximum = .Diff(.N)
                            End If
                        End With
                    Else
                        Analysis.MissingCount += 1
                    End If
                End If
            Next ii

            'All Data has been read in, if there is no data, then do not proceed with reading in more data.
            If Analysis.NumRowsProcessed = 0 Or Analysis.NumGroupingLevels = 0 Then
                ' Stops before any per-group work when no row passed the filter or no grouping
                ' level was found.
                ErrorMessage = StringTable.GetString(998875)
                Exit Sub
            End If

            'Make sure that there are values in each of the factor levels.
            If Analysis.NumGroupingLevels <= 1 Then
                ' Only the single-group case is checked for emptiness here. With several levels,
                ' an empty group is caught by the N <= 3 test below.
                If Analysis.Group(1).N = 0 Then
                    ErrorMessage = StringTable.GetString(999007)
                    Exit Sub
                End If
            End If

            Msg = StringTable.GetString(1178165)
            NoteWriter.AppendText(ReportPanel.RichTextBox_Notes, Msg)

            For j = 1 To Analysis.NumGroupingLevels
                If Analysis.NumGroupingLevels > 1 Then
                    Msg = Msg & StringTable.GetString(999224) & j
                    NoteWriter.AppendText(ReportPanel.RichTextBox_Notes, Msg)
                End If

                With Analysis.Group(j)

                    ' Make sure that there are enough data in the group to analyze
                    If .N <= 3 Or .XMin = .XMax Or .YMin = .YMax Then
                        .BetaError = True  'used to identify the first error
                        GoTo NextStat
                    End If

                    ' Working copies are used because the sorts below would otherwise reorder
                    ' XData and YData, which must stay paired for the slopes and residuals.
                    ReDim dData(.N)
                    ReDim dData2(.N)

                    'deming regression values
                    ReDim DiffVals(.N)

                    ' The means must be set before the loop below, which sums squared deviations
                    ' from them: temp for X, temp2 for Y, temp4 for the differences.
                    .YMean = .SumY / .N
                    .XMean = .SumX / .N
                    .DMean = .SumD / .N

                    temp2 = 0
                    temp = 0
                    temp4 = 0
                    For i = 1 To .N
                        dData(i) = .XData(i)
                        dData2(i) = .YData(i)
                        DiffVals(i) = .Diff(i)

                        t3 = .XData(i) - .XMean
                        t4 = .YData(i) - .YMean
                        t5 = .Diff(i) - .DMean
                        temp += t3 * t3
                        temp2 += t4 * t4
                        temp4 = temp4 + t5 * t5
                    Next i

                    'Compute Kendall's coefficient of concordance.
                    RegressionMethods.ComputeKendallTau(.N, dData, dData2, .Tau, .TauZ)

                    ' Compute the confidence interval and tests of .Tau.
                    RegressionMethods.ComputeFixedVarianceZInterval(.N, .Tau, Analysis.Alpha_CI, .TauLCL, _
                                        .TauUCL)
                    ' The p-value is two-sided for TauZ against 0. dData and dData2 went to the
                    ' tau routine before the sorts below, so X and Y were still paired then.
                    RegressionMethods.ComputeTwoTailedPValue(0, .TauZ, .TauPVal)

                    ' Calculate the median.
                    Call ArraySorter.Sort(.N, dData)
                    Call ArraySorter.Sort(.N, dData2)
                    Call ArraySorter.Sort(.N, DiffVals)
                    ' The percentiles are read from the sorted copies, so they rely on the three
                    ' sorts above having run first.
                    .XMedian = Medians.PercentileValue(1, 0.5, .N, dData)
                    .YMedian = Medians.PercentileValue(1, 0.5, .N, dData2)
                    .DMedian = Medians.PercentileValue(1, 0.5, .N, DiffVals)

                    .XQ1 = Medians.PercentileValue(1, 0.25, .N, dData)
                    .YQ1 = Medians.PercentileValue(1, 0.25, .N, dData2)
                    .DQ1 = Medians.PercentileValue(1, 0.25, .N, DiffVals)

                    .XQ3 = Medians.PercentileValue(1, 0.75, .N, dData)
                    .YQ3 = Medians.PercentileValue(1, 0.75, .N, dData2)
                    .DQ3 = Medians.PercentileValue(1, 0.75, .N, DiffVals)

                    ' This test always passes here, because groups with N <= 3 were skipped
                    ' earlier.
                    If .N > 1 Then
                        ' The standard deviations use the N - 1 divisor. Abs only guards the sign
                        ' of the ratio.
                        .SDY = System.Math.Sqrt(Math.Abs((temp2) / (.N - _
                                                                    1)))
                        .SDX = System.Math.Sqrt(Math.Abs((temp) / (.N - _
                                                                   1)))
                        .SDD = System.Math.Sqrt(Math.Abs((temp4) / (.N - _
                                                                   1)))

                        ' The standard errors divide each SD by the square root of N. For example,
                        ' SD = 2 with N = 16 gives 0.5.
                        t3 = System.Math.Sqrt(.N)

                        .StdErrX = .SDX / t3
                        .StdErrY = .SDY / t3
                        .StdErrD = .SDD / t3

                        ' Calculate the COV.
                        If System.Math.Abs(.XMean) > 0.0000000001 Then
                            .COVX = .SDX / .XMean
                        Else
                            .COVX = -1.7E+308
                        End If
                        If System.Math.Abs(.YMean) > 0.0000000001 Then
                            .COVY = .SDY / .YMean
                        Else
                            .COVY = -1.7E+308
                        End If
                        If System.Math.Abs(.DMean) > 0.0000000001 Then
                            .COVD = .SDD / .DMean
                        Else
                            .COVD = -1.7E+308
                        End If
                    End If

                    'prepare for the computing of the beta values
                    t1 = .N * (.N - 1) / 2

                    ' The slope array has one slot per pair, and groups with more than 5,000,000
                    ' pairs skip the slope step. N = 3162 gives 4,997,541 pairs and runs; N = 3163
                    ' gives 5,000,703 and is skipped without setting BetaError.
                    If t1 > 5000000 Then GoTo NextStat


                    ' Slopes is 1-based. Only the first k entries are filled, because some pairs
                    ' are dropped.
                    ReDim Slopes(CInt(t1))
                    iCnt = 0
                    k = 0
                    For i = 1 To .N - 1
                        For l = i + 1 To .N
                            t1 = .XData(i) - .XData(l)
                            t6 = .YData(i) - .YData(l)

                            ' Each pair is classified in order. Identical points are dropped, and
                            ' pairs whose slope is exactly -1 are dropped. The remaining pairs
                            ' give 0 when horizontal, ±infinity when vertical, or Y difference
                            ' over X difference. iCnt counts kept slopes below -1, including
                            ' negative infinity.
                            If t1 = 0 And t6 = 0 Then
                                ' Do nothing.
                            ElseIf t1 = -t6 Then
                                ' Do nothing.
                            ElseIf t6 = 0 And t1 <> 0 Then
                                ' A horizontal pair reaches this branch only with a nonzero X
                                ' difference, because the t1 = -t6 test above would otherwise have
                                ' caught it.
                                k += 1
                                Slopes(k) = 0
                            ElseIf t1 = 0 And t6 < 0 Then
                                k += 1
                                Slopes(k) = Double.NegativeInfinity
                                iCnt += 1
                            ElseIf t1 = 0 And t6 > 0 Then
                                k += 1
                                Slopes(k) = Double.PositiveInfinity
                            Else
                                k += 1
                                Slopes(k) = t6 / t1
                                If Slopes(k) < -1 Then iCnt += 1
                            End If
                        Next l
                    Next i
                    ' From here t1 holds k, the number of kept slopes, which is used for the sort
                    ' length, the median and the bounds.
                    t1 = k

                    ' Compute BETA.
                    ReDim .Beta(1)
                    ReDim .BetaLCL(1)
                    ReDim .BetaUCL(1)

                    ' With fewer than six kept slopes, every slope, intercept and trend result is
                    ' set to -1.7E+308.
                    If t1 < 6 Then
                        .Beta(0) = -1.7E+308
                        .BetaUCL(0) = -1.7E+308
                        .BetaLCL(0) = -1.7E+308
                        .Beta(1) = -1.7E+308
                        .BetaUCL(1) = -1.7E+308
                        .BetaLCL(1) = -1.7E+308
                        .CusumZ = -1.7E+308
                        .CusumPValue = -1.7E+308
                    Else
                        ' Sort the k slopes.
                        Call ArraySorter.Sort(CInt(t1), Slopes)

                        ' Compute the median slope.
                        If MathHelper.IsOdd(t1) Then
                            ' With an odd count, the median position is shifted up by iCnt and
                            ' clamped to 1..k. For example, k = 7 and iCnt = 2 give position 4 + 2
                            ' = 6.
                            t2 = CInt((t1 + 1) / 2 + iCnt)
                            If t2 < 1 Then t2 = 1
                            If t2 > t1 Then t2 = CInt(t1)
                            .Beta(1) = Slopes(t2)
                        Else
                            ' With an even count, the two central positions are shifted and
                            ' averaged. For example, k = 8 and iCnt = 1 average positions 5 and 6.
                            t2 = CInt(t1 / 2 + iCnt)
                            If t2 < 1 Then t2 = 1
                            If t2 > t1 Then t2 = CInt(t1)
                            t3 = t2 + 1
                            If t3 > t1 Then t3 = CInt(t1)
                            .Beta(1) = (Slopes(t2) + Slopes(CInt(t3))) / 2
                        End If


                        ' Obtain Beta
                        ' U(a/2) from normal table, u = 0, sd = 1.
                        UAlpha = NormalDistribution.ComputeNormalQuantile(1 - Analysis.Alpha_CI / 2)
                        ' The quantile is scaled by sqrt(N(N-1)(2N+5)/18). For example, N = 10 at
                        ' Alpha_CI = 0.05 gives 1.96 × sqrt(125) ≈ 21.91.
                        UAlpha *= Math.Sqrt(.N * (.N - 1) * (2 * .N + 5) / 18)
                        ' Continuing the example with k = 45: LowerIndex = Trunc((45 - 21.91) / 2)
                        ' = 11 and UpperIndex = 45 - 11 + 1 = 35.
                        LowerIndex = MathHelper.Max(MathHelper.TruncateValue((t1 - UAlpha) / 2), 1)
                        UpperIndex = CInt(MathHelper.MinDouble(t1 - LowerIndex + 1, t1))
                        ' Both bound positions are shifted by iCnt, as the median was. The lower
                        ' position is kept at least 1 and the upper at most k.
                        .BetaLCL(1) = Slopes(MathHelper.Max(LowerIndex + iCnt, 1))
                        .BetaUCL(1) = Slopes(CInt(MathHelper.MinDouble(UpperIndex + iCnt, t1)))

                        ReDim Resid(.N)
                        ReDim ResidLCL(.N)
                        ReDim ResidUCL(.N)
                        For i = 1 To .N
                            ' Residuals are Y minus slope times X for the slope and for each slope
                            ' bound. Their medians give the intercept and its bounds.
                            Resid(i) = .YData(i) - .Beta(1) * .XData(i)
                            ResidLCL(i) = .YData(i) - .BetaLCL(1) * .XData(i)
                            ResidUCL(i) = .YData(i) - .BetaUCL(1) * .XData(i)
                        Next i

                        ' Sort all the values of data.
                        Call ArraySorter.Sort(.N, Resid)
                        Call ArraySorter.Sort(.N, ResidLCL)
                        Call ArraySorter.Sort(.N, ResidUCL)

                        ' Get computed values.
                        If MathHelper.IsOdd(.N) Then
                            ' For odd N the middle residual is used, for example position 3 when N
                            ' = 5. For even N the two middle ones are averaged, for example
                            ' positions 3 and 4 when N = 6.
                            i = CInt((.N + 1) / 2)
                            .Beta(0) = Resid(i)
                            ' The intercept bounds are crossed over: the upper bound comes from
                            ' residuals using the lower slope bound, and the lower bound from the
                            ' upper slope bound.
                            .BetaUCL(0) = ResidLCL(i)
                            .BetaLCL(0) = ResidUCL(i)
                        Else
                            i = CInt(.N / 2)
                            .Beta(0) = (Resid(i) + Resid(i + 1)) / 2
                            .BetaUCL(0) = (ResidLCL(i) + ResidLCL(i + 1)) / 2
                            .BetaLCL(0) = (ResidUCL(i) + ResidUCL(i + 1)) / 2
                        End If

                        ' Compute the cusum statistic.
                        iCnt = 0
                        ' The copies were sorted for the percentiles, so the original paired X and
                        ' Y values in row order are copied back before the trend test.
                        For i = 1 To .N
                            dData(i) = .XData(i)
                            dData2(i) = .YData(i)
                        Next i
                        ' The trend test receives the fitted intercept and slope with the paired
                        ' data and fills MaxCusum, CusumZ and CusumPValue.
                        Call Me.ComputePairedTrendTest _
                            (.N, dData, dData2, .Beta(0), .Beta(1), _
                             .MaxCusum, .CusumZ, .CusumPValue)

                    End If
                End With


' Skipped groups jump here, keeping whatever fields were set before the jump.
NextStat:
            Next j

        End Sub

    End Class
End Namespace
