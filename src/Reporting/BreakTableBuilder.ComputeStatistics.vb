' Computes contingency-table statistics from InputGrid into the class's fields: Pearson,
' continuity-corrected and likelihood-ratio chi-square with p-values, a symmetry test for square
' tables, phi and Cramér's V, Goodman–Kruskal lambdas, and pair-based measures (tau-a, tau-b,
' tau-c, gamma). The data cell (r, c) sits at grid position (r + 1, c). Row totals are in column
' LastColumn and column totals in grid row RowTotal + 1, with the grand total where they meet.
' Skipped label rows and columns move the start of the data range, and data rows or columns that
' sum to zero are left out of the degrees of freedom. Two-row or two-column tables are also copied
' into ValueMatrix with margins and passed to Options for extra results. When the grand total or
' degrees of freedom are not positive, the statistics get the -1.7E+308 sentinel instead.
Namespace Reporting

    Partial Friend NotInheritable Class BreakTableBuilder

        Private Sub ComputeStatistics()
            'REM     Check to see if the left or upper margins are blank
            RightMargin = 0 : TopMargin = 0 : BottomMargin = 0
            GutterWidth = 1 : HeaderHeight = 1 : FooterHeight = 1
            ' FileName collects a small-count warning, so it must start empty for each run.
            FileName = ""
            ' Rank and Order are the last data column and row indices; the next grid column and
            ' row hold the totals.
            Rank = LastColumn - 1
            Order = RowTotal - 1
            ' Repeat and LineCount are the numbers of leading label columns and rows to skip,
            ' chosen by SelectInt from whether a header cell is empty; Kind 1 takes them from
            ' Precision and Right instead.
            Repeat = BreakVariableLoader.SelectInt(CInt(InputGrid(1, 1) = ""), 1, 0)
            LineCount = BreakVariableLoader.SelectInt(CInt(InputGrid(2, 0) = ""), 1, 0)
            If Kind = 1 Then Repeat = Precision : LineCount = Right
            [Step] = 0 : Group = 0
            ' Variant and Stage are the first data row and column, just past the skipped labels.
            [Variant] = 1 + LineCount
            Stage = 1 + Repeat
            ' Group counts data rows whose cells sum to zero; they are dropped from the degrees of
            ' freedom and from the row count used by Cramér's V and tau-c.
            For rowIndex = [Variant] To Order
                Offset = 0
                For colIndex = Stage To Rank
                    Offset = Offset + InputGrid(rowIndex + 1, colIndex + 1 - 1)
                Next colIndex
                If Offset = 0 Then Group = Group + 1
            Next rowIndex
            ' Step counts all-zero data columns in the same way.
            For colIndex = Stage To Rank
                Offset = 0
                For rowIndex = [Variant] To Order
                    Offset = Offset + InputGrid(rowIndex + 1, colIndex + 1 - 1)
                Next rowIndex
                If Offset = 0 Then [Step] = [Step] + 1
            Next colIndex
            Weight = InputGrid(RowTotal + 1, LastColumn + 1 - 1)
            ' A square table enables the symmetry test, which pairs cell (r, c) with cell (c, r).
            If Order = Rank Then IsDirty = True Else IsDirty = False
            If Tick <> 0 Then
                SampleSize = 0
                ' Two data rows give SampleSize 1 and a matrix sized by the column count; two
                ' columns give SampleSize 2 sized by the row count. The column test runs second,
                ' so a 2×2 table ends as SampleSize 2 with DecimalPlaces 2.
                SpanWidth = Rank - Stage + 1
                SpanHeight = Order - [Variant] + 1
                If SpanHeight = 2 Then SampleSize = 1
                If SpanWidth = 2 Then SampleSize = 2
                If SampleSize > 0 Then
                    If SampleSize = 1 Then
                        DecimalPlaces = SpanWidth
                    Else
                        DecimalPlaces = SpanHeight
                    End If
                    If DecimalPlaces >= 2 Then
                        ' Index 0 in each dimension holds the margins and the grand total, so the
                        ' data occupy indices 1 to 2 and 1 to DecimalPlaces.
                        ValueMatrix = New Double(2, DecimalPlaces) {}
                        LabelNames = New String(DecimalPlaces) {}
                    Else
                        SampleSize = 0
                    End If
                End If
            Else
                SampleSize = 0
            End If
            ProgressReporter.DoEvents()
            ' CShort(True) is -1 in Visual Basic, so a skipped label row or column takes one more
            ' off its factor. Example: LineCount 1, Repeat 1, Order 4, Rank 5 and no empty lines
            ' give (4−1−0−1)·(5−1−0−1) = 2·3 = 6.
            Variance = CShort(Order - 1 - Group + CShort(LineCount > 0 <> 0)) * CShort(Rank - 1 - [Step] + CShort(Repeat > 0 <> 0))
            If Weight > 0.0# And Variance > 0.0# Then
                X = 0.0#
                Y = 0.0#
                Dim usedPairTotal As Double = 0.0#
                For rowIndex = [Variant] To Order
                    For colIndex = Stage To Rank
                        ' The matrix is filled cell by cell with row, column and grand margins.
                        ' SampleSize 2 stores it transposed, so the two-valued dimension always
                        ' comes first.
                        If SampleSize > 0 Then
                            Sequence = rowIndex - [Variant] + 1
                            Level = colIndex - Stage + 1
                            If SampleSize = 1 Then
                                ValueMatrix(Sequence, Level) = InputGrid(rowIndex + 1, colIndex + 1 - 1)
                                ValueMatrix(Sequence, 0) = ValueMatrix(Sequence, 0) + ValueMatrix(Sequence, Level)
                                ValueMatrix(0, Level) = ValueMatrix(0, Level) + ValueMatrix(Sequence, Level)
                                ValueMatrix(0, 0) = ValueMatrix(0, 0) + ValueMatrix(Sequence, Level)
                                LabelNames(Level) = CStr(InputGrid(1, Level))
                            Else
                                ValueMatrix(Level, Sequence) = InputGrid(rowIndex + 1, colIndex + 1 - 1)
                                ValueMatrix(Level, 0) = ValueMatrix(Level, 0) + ValueMatrix(Level, Sequence)
                                ValueMatrix(0, Sequence) = ValueMatrix(0, Sequence) + ValueMatrix(Level, Sequence)
                                ValueMatrix(0, 0) = ValueMatrix(0, 0) + ValueMatrix(Level, Sequence)
                                LabelNames(Sequence) = CStr(InputGrid(rowIndex + 1, 0))
                            End If
                        End If
                        ' A cell that has an observed count below 5 sets a warning. The
                        ' expected-count check below runs later and can replace that message.
                        If InputGrid(rowIndex + 1, colIndex + 1 - 1) < 5 Then FileName = StringTable.GetString(1339975)
                        If Weight > 0.0# Then
                            ' Expected count is row total × column total / N; for example 20 · 30
                            ' / 100 = 6.
                            Ceiling = (InputGrid(rowIndex + 1, LastColumn + 1 - 1) * InputGrid(RowTotal + 1, colIndex + 1 - 1)) / Weight
                        Else
                            Ceiling = 0.0#
                        End If
                        If Ceiling < 5.0# Then FileName = StringTable.GetString(1340078)
                        If Ceiling > 0.0# Then
                            Mean = ((InputGrid(rowIndex + 1, colIndex + 1 - 1) - Ceiling) * (InputGrid(rowIndex + 1, colIndex + 1 - 1) - Ceiling)) / Ceiling
                            RightMargin = RightMargin + Mean
                            ' Yates correction subtracts 0.5 from |O − E|, with a floor of zero.
                            ' For O = 9 and E = 6 the term is 2.5² / 6 ≈ 1.04, while the Pearson
                            ' term is 9 / 6 = 1.5.
                            StdDev = MathHelper.Max(0.0#, Math.Abs(CDbl(InputGrid(rowIndex + 1, colIndex + 1 - 1)) - Ceiling) - 0.5)
                            StdDev = StdDev ^ 2.0# / Ceiling
                            TopMargin = TopMargin + StdDev
                            ' Zero cells are skipped because Log(0) is negative infinity; they
                            ' count as 0 in G².
                            If InputGrid(rowIndex + 1, colIndex + 1 - 1) > 0.0# Then
                                Median = InputGrid(rowIndex + 1, colIndex + 1 - 1) * Math.Log(InputGrid(rowIndex + 1, colIndex + 1 - 1) / Ceiling)
                                BottomMargin = BottomMargin + Median
                            End If
                        End If
                        ' r < c visits each off-diagonal pair once. Y counts the pairs that have a
                        ' nonzero sum and becomes the test's degrees of freedom.
                        If (IsDirty AndAlso rowIndex < colIndex) Then
                            Ratio = InputGrid(rowIndex + 1, colIndex + 1 - 1) + InputGrid(colIndex + 1, rowIndex + 1 - 1)
                            If Ratio <> 0.0# Then
                                X = X + (((InputGrid(rowIndex + 1, colIndex + 1 - 1) - InputGrid(colIndex + 1, rowIndex + 1 - 1)) ^ 2.0#) / Ratio)
                                Y = Y + 1
                                usedPairTotal = usedPairTotal + Ratio
                            End If
                        End If
                    Next colIndex
                Next rowIndex
                ' Doubling completes G² = 2 Σ O·ln(O / E).
                BottomMargin = 2.0# * BottomMargin
                ' Each p-value is the upper tail of chi-square with Variance degrees of freedom.
                GutterWidth = 1.0# - NormalDistribution.ChiSquareCdf(RightMargin, Variance)
                HeaderHeight = 1.0# - NormalDistribution.ChiSquareCdf(TopMargin, Variance)
                FooterHeight = 1.0# - NormalDistribution.ChiSquareCdf(BottomMargin, Variance)
                ProgressReporter.DoEvents()
                ' The remaining measures are computed only when at least one of Tick, Inner or
                ' Spacing is set.
                If Tick = 0 And Inner = 0 And Spacing = 0 Then Exit Sub
                If (Spacing <> 0) Then
                    If IsDirty Then
                        If (Y > 0.0#) Then
                            Z = 1.0# - NormalDistribution.ChiSquareCdf(X, Y)
                            ' With a single pair, ScaleX adds the Binomial(n, 0.5) point
                            ' probabilities, each taken as a difference of cumulative values at k
                            ' and k − 1, for every outcome at least as extreme as the observed X.
                            ' Example: counts 8 and 2 give n = 10 and X = 3.6, so k ≤ 2 or k ≥ 8
                            ' qualify.
                            If Y = 1.0# Then
                                ' Uses the two off-diagonal cells of the only pair with a nonzero
                                ' count.
                                Dim pairTotal As Double = usedPairTotal
                                Dim upperProbability As Double = 0.0#
                                Dim lowerProbability As Double = 0.0#
                                ScaleX = 0.0#
                                SequentialProbability.Initialize(pairTotal)
                                Dim probabilityMode As Integer
                                For successCount As Integer = 0 To pairTotal
                                    If (successCount - (pairTotal - successCount)) ^ 2.0# / pairTotal >= X Then
                                        probabilityMode = 0
                                        upperProbability = SequentialProbability.CumulativeProbability(probabilityMode, successCount, pairTotal, 0.5)
                                        probabilityMode = 0
                                        lowerProbability = SequentialProbability.CumulativeProbability(probabilityMode, successCount - 1, pairTotal, 0.5)
                                        ScaleX = ScaleX + (upperProbability - lowerProbability)
                                    End If
                                Next successCount
                            End If
                        Else
                            Z = 1.0#
                        End If
                    End If
                End If
                If (Tick <> 0) Then
                    If SampleSize > 0 Then
                        ' Indices 1 to 3 are used, and all three share one title and caption
                        ' before Options fills in their statistics.
                        ResultItems = New Options.ReportRow(3) {}
                        If SampleSize = 1 Then
                            ResultItems(1).Title = StringTable.GetString(1340201) & InputGrid(1, 0)
                            ResultItems(1).Caption = CStr(InputGrid(3, 0))
                        Else
                            ResultItems(1).Title = StringTable.GetString(1340201) & ColumnHeadingText
                            ResultItems(1).Caption = CStr(InputGrid(1, 2))
                        End If
                        ResultItems(2).Title = ResultItems(1).Title
                        ResultItems(2).Caption = ResultItems(1).Caption
                        ResultItems(3).Title = ResultItems(1).Title
                        ResultItems(3).Caption = ResultItems(1).Caption
                        If Column <> 0 Then Options.AnalyzeTable(DecimalPlaces, LabelNames, ValueMatrix, ResultItems(1), False)
                        If Line <> 0 Then Options.AnalyzeTable(DecimalPlaces, LabelNames, ValueMatrix, ResultItems(2), True)
                        If Outer <> 0 Then Options.AnalyzeAgreement(DecimalPlaces, ValueMatrix, ResultItems(3))
                    End If
                End If
                ' Slope is phi, √(χ² / N).
                If Weight > 0.0# Then Slope = Math.Sqrt(RightMargin / Weight) Else Slope = 0.0#
                ' FirstSection is m, the smaller of the non-empty data row and column counts.
                ' Cramér's V is then √(phi² / (m − 1)). Example: χ² = 12, N = 100 and m = 3 give V
                ' = √(0.12 / 2) ≈ 0.245; m ≤ 1 gives 0.
                FirstSection = Order - LineCount - Group
                If (Rank - Repeat - [Step]) < FirstSection Then FirstSection = Rank - Repeat - [Step]
                If FirstSection - 1 > 0 Then LeftMargin = Slope * Slope / (FirstSection - 1) Else LeftMargin = 0.0#
                LeftMargin = Math.Sqrt(LeftMargin)
                ' Alpha becomes the largest row total and Beta the sum of each row's largest cell.
                Alpha = InputGrid([Variant] + 1, LastColumn + 1 - 1)
                Beta = 0.0#
                For rowIndex = [Variant] To Order
                    If Alpha < InputGrid(rowIndex + 1, LastColumn + 1 - 1) Then Alpha = InputGrid(rowIndex + 1, LastColumn + 1 - 1)
                    Pitch = InputGrid(rowIndex + 1, Stage + 1 - 1)
                    For colIndex = Stage To Rank
                        If Pitch < InputGrid(rowIndex + 1, colIndex + 1 - 1) Then Pitch = InputGrid(rowIndex + 1, colIndex + 1 - 1)
                    Next colIndex
                    Beta = Beta + Pitch
                Next rowIndex
                ' Upper becomes the largest column total and Density the sum of each column's
                ' largest cell.
                Upper = InputGrid(RowTotal + 1, Stage + 1 - 1)
                Density = 0.0#
                For colIndex = Stage To Rank
                    If Upper < InputGrid(RowTotal + 1, colIndex + 1 - 1) Then Upper = InputGrid(RowTotal + 1, colIndex + 1 - 1)
                    Intercept = InputGrid([Variant] + 1, colIndex + 1 - 1)
                    For rowIndex = [Variant] To Order
                        If Intercept < InputGrid(rowIndex + 1, colIndex + 1 - 1) Then Intercept = InputGrid(rowIndex + 1, colIndex + 1 - 1)
                    Next rowIndex
                    Density = Density + Intercept
                Next colIndex
                If (Weight - Alpha) <> 0.0# Then
                    ' The three ratios are Goodman–Kruskal lambdas: rows predicted from columns,
                    ' columns predicted from rows, and the symmetric form. Example: Density 60,
                    ' Alpha 40 and N 100 give (60 − 40) / (100 − 40) ≈ 0.333.
                    MinValue = (Density - Alpha) / (Weight - Alpha)
                Else
                    MinValue = 0.0#
                End If
                If (Weight - Upper) <> 0.0# Then
                    Threshold = (Beta - Upper) / (Weight - Upper)
                Else
                    Threshold = 0.0#
                End If
                If ((Weight + Weight) - Upper - Alpha) <> 0.0# Then
                    Scale = (Density + Beta - Upper - Alpha) / ((Weight + Weight) - Upper - Alpha)
                Else
                    Scale = 0.0#
                End If
                Sigma = 0.0#
                Radius = 0.0#
                ' Phi and Skew start at N(N − 1) and subtract the ordered pairs that share a row
                ' or a column. What is left is the pairs not tied on that variable, used in tau-b.
                Phi = Weight * (Weight - 1.0#)
                Skew = Phi
                For rowIndex = [Variant] To Order
                    Sum = InputGrid(rowIndex + 1, LastColumn + 1 - 1)
                    Phi = Phi - Sum * (Sum - 1.0#)
                Next rowIndex
                For colIndex = Stage To Rank
                    Bias = InputGrid(RowTotal + 1, colIndex + 1 - 1)
                    Skew = Skew - Bias * (Bias - 1.0#)
                Next colIndex
                ' Rows covers only earlier rows, so Mu is always -1. A pair is concordant (Sigma)
                ' when the earlier row's cell is also in an earlier column, and discordant
                ' (Radius) when it is in a later column; same-column pairs count in neither. Cost
                ' grows with the square of the cell count.
                For rowIndex = [Variant] To Order
                    For colIndex = Stage To Rank
                        ItemTotal = rowIndex - 1
                        For Rows = [Variant] To ItemTotal
                            For Stride = Stage To Rank
                                Mu = 0.0#
                                Theta = 0.0#
                                Angle = 0.0#
                                If rowIndex > Rows Then Mu = -1.0#
                                If colIndex > Stride Then Theta = -1.0#
                                If colIndex < Stride Then Angle = -1.0#
                                If ((Mu + Theta) = -2.0#) Then Sigma = Sigma + (InputGrid(rowIndex + 1, colIndex + 1 - 1) * InputGrid(Rows + 1, Stride + 1 - 1))
                                If (Mu + Angle) = -2.0# Then Radius = Radius + (InputGrid(rowIndex + 1, colIndex + 1 - 1) * InputGrid(Rows + 1, Stride + 1 - 1))
                            Next Stride
                        Next Rows
                    Next colIndex
                Next rowIndex
                If Weight > 1.0# Then
                    ' Epsilon is tau-a: (C − D) divided by the N(N − 1) / 2 unordered pairs.
                    Epsilon = (2.0# * (Sigma - Radius)) / (Weight * (Weight - 1.0#))
                Else
                    Epsilon = 0.0#
                End If
                If (Phi * Skew) > 0.0# Then
                    ' Delta is tau-b, where C − D is scaled by the geometric mean of the untied
                    ' pair counts.
                    Delta = (Sigma - Radius) / Math.Sqrt(Math.Abs(Phi * Skew / 4.0#))
                Else
                    Delta = 0.0#
                End If
                ' Cutoff scales C − D by 2m / (N²(m − 1)), with m the smaller of the non-empty row
                ' and column counts.
                ExtraCount = Rank - Repeat - [Step]
                ' Example: C − D = 500, N = 100 and m = 3 give 2·3·500 / (10000·2) = 0.15.
                If (ExtraCount > Order - LineCount - Group) Then ExtraCount = Order - LineCount - Group
                If (Weight * Weight * (ExtraCount - 1)) <> 0.0# Then
                    Cutoff = (2 * ExtraCount * (Sigma - Radius)) / (Weight * Weight * (ExtraCount - 1))
                Else
                    Cutoff = 0.0#
                End If
                If (Sigma + Radius) <> 0.0# Then
                    ' Gamma ignores ties: (C − D) / (C + D).
                    Gamma = (Sigma - Radius) / (Sigma + Radius)
                Else
                    Gamma = 0.0#
                End If
            Else
                ' -1.7E+308 is the sentinel for a statistic that was not computed. The degrees of
                ' freedom, Y and the counts are zeroed instead.
                RightMargin = -1.7E+308
                TopMargin = -1.7E+308
                BottomMargin = -1.7E+308
                GutterWidth = -1.7E+308
                HeaderHeight = -1.7E+308
                FooterHeight = -1.7E+308
                Variance = 0
                For itemIndex = 1 To 3
                    With ResultItems(itemIndex)
                        .Statistic = -1.7E+308
                        .Probability = -1.7E+308
                        .DegreesOfFreedom = -1.7E+308
                        .LowerLimit = -1.7E+308
                        .UpperLimit = -1.7E+308
                        .StandardError = -1.7E+308
                        .Count = 0.0#
                        .Title = ""
                        .Caption = ""
                    End With
                Next itemIndex
                Z = -1.7E+308
                X = -1.7E+308
                Y = 0.0#
                ScaleX = -1.7E+308
                Slope = -1.7E+308
                LeftMargin = -1.7E+308
                MinValue = -1.7E+308
                Threshold = -1.7E+308
                Scale = -1.7E+308
                Epsilon = -1.7E+308
                Delta = -1.7E+308
                Cutoff = -1.7E+308
                Gamma = -1.7E+308
            End If
        End Sub

    End Class

End Namespace
