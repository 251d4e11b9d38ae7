' Fits a ridge-type regression in a component basis. DesignMatrix and Weights give that basis: the
' predictor–response correlations are projected onto it and divided by Weights to get the unshrunk
' solution. Each ridge value k then shrinks component i by Weights(i)/(Weights(i)+k), and the
' result is mapped back and scored. ComputeRegression drives the work and sets CurrentGroup before
' each call to ComputeCumulativeStatistics, which fills only Results(CurrentGroup) from shared
' class fields. When IsMultiRegression is set, an iterative search estimates k, merges it into
' ChartValues and rebuilds Results(1..n) from the positive values; the group matching
' SelectedValue is then reported.
Namespace Reporting
    Partial Friend NotInheritable Class RegressionReportBuilder

#Region "   Private Routines"

        ''' <summary>
        ''' Results(0) must be filled first because every ridge group is scaled from its
        ''' Standardized values. Results must already be long enough for every positive k, since
        ''' those entries are written before the ReDim Preserve trims the array.
        ''' </summary>
        Private Sub ComputeRegression()

            '   Allocate the coefficient arrays of the first solution
            ReDim Results(0).Fitted(MaxIndex)
            ReDim Results(0).Standardized(MaxIndex)
            ReDim ResponseValues(MaxIndex)

            '   Correlations of the predictors with the response
            For RowCursor = 1 To MaxIndex
                ' Row r of the response column holds the correlation of predictor r with the
                ' response, so this copies the correlation vector.
                ResponseValues(RowCursor) = DataMatrix(RowCursor, TargetIndex)
            Next

            ReDim ScaledValues(MaxIndex)
            ' Mode 1 projects the correlations onto the components; mode 0, used later, maps
            ' component values back to predictors.
            MatrixInversion.MultiplyByMode(1, MaxIndex, MaxIndex, DesignMatrix, ResponseValues, ScaledValues)

            For RowCursor = 1 To MaxIndex
                '   Skip components with a zero weight
                If Weights(RowCursor) > ReportSettings.Epsilon Then
                    ' Components whose weight is at or below Epsilon keep a zero coefficient
                    ' rather than dividing by a near-zero value.
                    Results(0).Standardized(RowCursor) = ScaledValues(RowCursor) / Weights(RowCursor)
                End If
            Next

            CurrentGroup = 0
            ComputeCumulativeStatistics()

            '   Iterative search for the ridge value
            '------------------------------------------
            If IsMultiRegression > 0 Then
                IterationCount = 0
                PreviousStatistic = 0.0#
                ' Residual variance of the unshrunk fit, using ColumnNumber - MaxIndex - 1 degrees
                ' of freedom.
                ScaleFactor = Results(0).ResidualSS / (ColumnNumber - MaxIndex - 1)
                Tolerance = 0.0#
                ReDim Standardized(MaxIndex)
                ReDim Fitted(MaxIndex)

                For RowCursor = 1 To MaxIndex
                    Standardized(RowCursor) = Results(0).Standardized(RowCursor)
                    If Weights(RowCursor) > 0.0# Then
                        Tolerance += 1.0# / Weights(RowCursor)
                    End If
                Next

                ' The divisor counts every component, including those with zero weight. For
                ' example, weights 1 and 4 give (1 + 0.25) / 2 = 0.625, then 20 * 0.625^-1.3 ≈ 37.
                Tolerance /= MaxIndex
                If Tolerance > 0.0# Then
                    Tolerance = 20.0# * Tolerance ^ (-1.3)
                End If

                Do
                    IterationCount += 1

                    For RowCursor = 1 To MaxIndex
                        ' On the first pass PreviousStatistic is 0, so the coefficients are the
                        ' unshrunk ones.
                        If Weights(RowCursor) + PreviousStatistic > ReportSettings.Epsilon Then
                            Standardized(RowCursor) = Results(0).Standardized(RowCursor) * Weights(RowCursor) / (Weights(RowCursor) + PreviousStatistic)
                        End If
                    Next

                    MatrixInversion.MultiplyByMode(0, MaxIndex, MaxIndex, DesignMatrix, Standardized, Fitted)

                    SumSquares = 0.0#
                    For RowCursor = 1 To MaxIndex
                        SumSquares += Fitted(RowCursor) * Fitted(RowCursor)
                    Next

                    ' k = MaxIndex * variance / squared length of the current coefficients. For
                    ' example, 3 predictors, variance 0.2 and length² 1.5 give k = 0.4.
                    Statistic = MaxIndex * ScaleFactor / SumSquares
                    If Statistic > 1.0# Then
                        ' A k above 1 is replaced by half the previous value. On the first pass
                        ' this gives 0, so PreviousStatistic stays 0 and the loop runs until
                        ' MaxIterations.
                        Statistic = PreviousStatistic / 2.0#
                    End If

                    '   Relative change of the ridge value
                    If PreviousStatistic > 0.0# Then
                        Convergence = Math.Abs(Statistic - PreviousStatistic) / PreviousStatistic
                    Else
                        ' With no previous value, this large change forces at least one more pass
                        ' unless MaxIterations is reached.
                        Convergence = 10000.0#
                    End If

                    PreviousStatistic = Statistic
                Loop Until IterationCount >= MaxIterations Or Convergence < Tolerance

                '   Add the value found to the list of ridge values
                CountPlots += 1
                ' ChartValues is 1-based and grows in steps of 100 slots.
                If CountPlots > ArrayCapacity Then
                    ArrayCapacity += 100
                    ReDim Preserve ChartValues(ArrayCapacity)
                End If

                If ShowTrendFlag <> 0 Then
                    SelectedValue = Statistic
                End If

                ChartValues(CountPlots) = Statistic
                ' Only the first CountPlots entries are sorted. MaxTotal below ends as the last
                ' positive value in that order.
                ArraySorter.Sort(CountPlots, ChartValues)

                '   Keep only the positive ridge values
                MaxTotal = 0.0#
                ValidOutputRows = 0
                For CurrentRow = 1 To CountPlots
                    If ChartValues(CurrentRow) > 0.0# Then
                        ValidOutputRows += 1
                        Results(ValidOutputRows).KValue = ChartValues(CurrentRow)
                        MaxTotal = ChartValues(CurrentRow)
                    End If
                Next

                ' Results is trimmed to the positive k values, so any zero or negative estimate is
                ' dropped.
                CountPlots = ValidOutputRows
                ReDim Preserve Results(CountPlots)
            End If

            ' The k values now live only in Results(1..CountPlots).KValue.
            Array.Clear(ChartValues, 0, ChartValues.Length)

            '   Compute the solution for each ridge value
            '------------------------------------------
            BestIndex = CountPlots
            For CurrentGroup = 1 To CountPlots
                ' The match uses exact equality and the last match wins. With no match the last
                ' group is used, and with no groups Results(0) is used.
                If Results(CurrentGroup).KValue = SelectedValue Then
                    BestIndex = CurrentGroup
                End If

                ReDim Results(CurrentGroup).Standardized(MaxIndex)

                For RowCursor = 1 To MaxIndex
                    If Weights(RowCursor) + Results(CurrentGroup).KValue > ReportSettings.Epsilon Then
                        Results(CurrentGroup).Standardized(RowCursor) = Results(0).Standardized(RowCursor) * Weights(RowCursor) / (Weights(RowCursor) + Results(CurrentGroup).KValue)
                    End If
                Next

                ComputeCumulativeStatistics()
            Next

            CurrentGroup = BestIndex
            ReportTitle = StringTable.GetString(1246001) & ValueFormatter.FormatValue(Results(CurrentGroup).KValue, FormatSpecs(2))

        End Sub

        ''' <summary>
        ''' Uses CurrentGroup and its KValue; reads and writes no other Results entry.
        ''' </summary>
        Private Sub ComputeCumulativeStatistics()

            '   Coefficients of the current ridge value
            MatrixInversion.MultiplyByMode(0, MaxIndex, MaxIndex, DesignMatrix, Results(CurrentGroup).Standardized, Results(CurrentGroup).Fitted)

            '   Variance inflation factors
            '------------------------------------------
            ReDim Results(CurrentGroup).VarianceInflation(MaxIndex)

            For RowCursor = 1 To MaxIndex
                Weight = (Weights(RowCursor) + Results(CurrentGroup).KValue) ^ 2
                If Weight > 0.0# Then
                    Weight = Weights(RowCursor) / Weight
                End If

                For InnerRowIndex = 1 To MaxIndex
                    ' For each predictor this sums, over every component, the squared loading
                    ' times Weights/(Weights+k)^2. A zero denominator leaves Weight at 0.
                    Results(CurrentGroup).VarianceInflation(InnerRowIndex) = Results(CurrentGroup).VarianceInflation(InnerRowIndex) + DesignMatrix(InnerRowIndex, RowCursor) ^ 2 * Weight
                Next
            Next

            '   Regression sum of squares
            For RowCursor = 1 To MaxIndex
                ' This is the dot product of the fitted coefficients with the predictor–response
                ' correlations.
                Results(CurrentGroup).SumOfSquares += Results(CurrentGroup).Fitted(RowCursor) * DataMatrix(RowCursor, TargetIndex)
            Next

            Divisor = ColumnNumber - 1
            ' The total standardized sum of squares is ColumnNumber - 1. For example, with 10 and
            ' a dot product of 0.8, SS = 7.2, ResidualSS = 1.8 and RSquared = 0.8.
            Results(CurrentGroup).SumOfSquares = Results(CurrentGroup).SumOfSquares * Divisor
            Results(CurrentGroup).ResidualSS = Divisor - Results(CurrentGroup).SumOfSquares
            Results(CurrentGroup).RSquared = Results(CurrentGroup).SumOfSquares / Divisor
            ' Abs keeps the square root defined when RSquared exceeds 1.
            Results(CurrentGroup).StdError = Math.Sqrt(Math.Abs(ColumnWeights(TargetIndex) * (1.0# - Results(CurrentGroup).RSquared) / (ColumnNumber - TargetIndex)))

            '   Coefficients in the original scale and their standard errors
            '------------------------------------------
            ReDim Results(CurrentGroup).Coefficients(MaxIndex)
            ReDim Results(CurrentGroup).CoefStdErrors(MaxIndex)

            For RowCursor = 0 To MaxIndex
                If RowCursor = 0 Then
                    ' The intercept starts at the response mean, and each predictor then subtracts
                    ' its coefficient times its own mean.
                    Results(CurrentGroup).Coefficients(0) = ColumnMeans(TargetIndex)
                Else
                    ' This rescales the standardized coefficient by the square root of the
                    ' response's ColumnWeights over the predictor's.
                    Results(CurrentGroup).Coefficients(RowCursor) = Results(CurrentGroup).Fitted(RowCursor) * Math.Sqrt(Math.Abs(ColumnWeights(TargetIndex) / ColumnWeights(RowCursor)))
                    Results(CurrentGroup).Coefficients(0) = Results(CurrentGroup).Coefficients(0) - Results(CurrentGroup).Coefficients(RowCursor) * ColumnMeans(RowCursor)
                    ' Index 0 of CoefStdErrors is never set, so the intercept keeps a zero
                    ' standard error.
                    Results(CurrentGroup).CoefStdErrors(RowCursor) = Math.Sqrt(Results(CurrentGroup).VarianceInflation(RowCursor) / ColumnWeights(RowCursor)) * Results(CurrentGroup).StdError
                End If
            Next

        End Sub

#End Region

    End Class

End Namespace
