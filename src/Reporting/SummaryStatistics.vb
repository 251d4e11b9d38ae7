' Computes descriptive statistics for report rows, and sorts rows into break groups and two-by-two
' tables. The two statistics routines walk the row array in the same way. Each decides from a
' row's Flags and the analysis state whether the row qualifies, reads its cells through CellWriter
' and accumulates totals in state.Summary. They then rank the collected values for the median and
' make a second pass for the spread measures. The grouping routines share ReadWeight and the
' filter check, key each row by its break values, and return 1-based arrays in which rows(i) names
' the row's group; CountCrossTable reads such a rows array.
Namespace Reporting
Module SummaryStatistics
#Region " Public Sub CalculateRowStatistics ( Frequency Format, No Stratification )"
    ''' <summary>
    ''' Produces a frequency-weighted summary of factor.Var over the qualifying rows into
    ''' state.Summary. Each row's weight comes from weightVar, or is 1 without one. Rows with a
    ''' positive weight and a present value go into 1-based work vectors. The median and spread
    ''' measures are then computed only for what state.Assignments turns on: 3 mean, 4 or 8 median,
    ''' 5/7/11 deviation, 8 dispersion, 9 minimum, 10 maximum.
    ''' </summary>
    Public Sub CalculateRowStatistics(ByRef rows() As ReportTypes.DataRow, _
                                    ByRef factor As Factors.FactorType, _
                                    ByRef weightVar As DataTypes.ValueType, _
                                    ByRef state As ClusterModel.AnalysisState, _
                                    ByRef panel As FENBEFEN.PanelFrm)
        'Summarize Variable Where Column #2 equal Specified Value


        Dim temp As Double
        Dim rowNo As Integer, index As Integer
        Dim qualifies As Integer
        Dim col As Integer
        Dim w As Double, wSave As Double
        Dim nTotal As Integer
        Dim mSum As Double
        Dim uSum As Double, uSumSq As Double
        Dim weights() As Double
        Dim wCum As Double
        Dim value As Double
        Dim values() As Double
        Dim ranks() As Integer
        Dim cumWeights() As Double

        'Initialize
        state.Summary.Count = 0
        state.Summary.Missing = 0#
        state.Summary.Sum = 0#
        Dim qA As Object
        ' Every result field is reset to qA, which is still Nothing at this point, so a statistic
        ' that is not requested or cannot be formed stays Nothing; Count, Missing and Sum start at
        ' zero because they accumulate.
        state.Summary.Mean = qA
        state.Summary.Median = qA
        state.Summary.StdDev = qA
        state.Summary.StdError = qA
        state.Summary.CoefVariation = qA
        state.Summary.CoefDispersion = qA
        state.Summary.Minimum = qA
        state.Summary.Maximum = qA

        'Size work vectors
        ReDim weights(state.ColumnCount)
        ReDim values(state.ColumnCount)

        'Find All Rows Who Qualify and Put them in the Work Vectors
        nTotal = 0
        ' Every 1000th row yields to the UI and appends a progress note ending in the row index.
        For index = 1 To state.ColumnCount
            If (index Mod 1000) = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(940896) & index)
            End If

            'Find out whether this row qualifies on the stratified columns
            If state.RowCount > 0 Then
                qualifies = BreakVariableLoader.SelectInt(CInt(rows(index).Flags(state.Seed) = state.RowCount), 1, 0)
                If (qualifies = 1) Then
                    If (state.MaxIndex = 0) Then
                        For col = 1 To state.MinIndex
                            If (state.Weights(col) = 1) Then
                                If (rows(index).Flags(col) = 1) Then
                                    qualifies = 0
                                End If
                            End If
                        Next col
                    End If
                End If
            ElseIf (state.MaxIndex = 0) Then
                qualifies = 1
                For col = 1 To state.MinIndex
                    If (state.Weights(col) = 1) Then
                        If (rows(index).Flags(col) = 1) Then
                            qualifies = 0
                        End If
                    End If
                Next col
            Else
                qualifies = 1
            End If

            If (qualifies <> 0) Then
                rowNo = rows(index).RowNumber
                ' A missing weight reads as 0 and a negative one is clamped to 0, so both fall
                ' into the missing total below; without a weight variable every row weighs 1.
                If (weightVar.VarNo > 0) Then
                    weightVar.Row = rowNo
                    qA = CellWriter.ReadValue(weightVar)
                    If Not (weightVar.IsMissing) Then
                        w = MathHelper.ReadDouble(qA)
                        If (w < 0.0#) Then w = 0.0#
                    Else
                        w = 0.0#
                    End If
                Else
                    w = 1.0#
                End If

                ' A zero-weight row adds exactly 1 to Missing, whereas a positive-weight row with
                ' a missing value adds its weight.
                If (w > 0.0#) Then
                    'Retrieve Variable Value
                    factor.Var.Row = rowNo
                    Dim qB As Object
                    qB = CellWriter.ReadValue(factor.Var)

                    'Save the data if it is not missing
                    If Not (factor.Var.IsMissing) Then
                        nTotal = nTotal + 1
                        weights(nTotal) = w
                        values(nTotal) = CDbl(qB)

                        ' Count and Sum are frequency weighted: values 4 and 10 with weights 2 and
                        ' 3 give Count 5 and Sum 38, so the mean below is 7.6.
                        state.Summary.Count = state.Summary.Count + w
                        state.Summary.Sum = state.Summary.Sum + (w * qB)
                    Else
                        state.Summary.Missing = state.Summary.Missing + w
                    End If
                Else
                    state.Summary.Missing = state.Summary.Missing + 1.0#
                End If
            End If
        Next index

        'If there are no values then skip the rest
        If (nTotal > 0) Then

            'Compute statistics
            mSum = state.Summary.Sum / state.Summary.Count

            If state.Assignments(3) Then
                state.Summary.Mean = mSum
            End If

            'Summarize mode and median
            If (state.Assignments(4) Or _
                     state.Assignments(8)) Then

                'Sort Data.
                ReDim ranks(nTotal)
                ' ranks gives the sorted order of values by index; values itself keeps its order,
                ' so it stays aligned with weights for the second pass.
                ArraySorter.RankIndices(nTotal, values, ranks)

                If (weightVar.VarNo > 0) Then
                    'Sort weight arrays
                    ReDim cumWeights(nTotal)

                    'Adjust for Frequency
                    cumWeights(1) = weights(ranks(1))

                    For col = 2 To nTotal
                        If (col Mod 1000) = 0 Then
                            ProgressReporter.DoEvents()
                            NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(570922) & col)
                        End If
                        cumWeights(col) = weights(ranks(col)) + cumWeights(col - 1)
                    Next col

                Else
                    'Equal weights - Dimension values so arrguments will exist
                    ReDim cumWeights(1)
                End If

                'Medians by rank and interpolation.
                state.Summary.Median = Medians.PercentileWithRanks(1, 0.5, nTotal, values, ranks, weightVar.VarNo, cumWeights)

            End If

            ' The second pass tracks the smallest value in wCum and the largest in wSave. It also
            ' sums the frequency-weighted squared deviations from the mean into uSum and the
            ' weighted absolute deviations from the median into uSumSq.
            If (state.Assignments(5) Or _
                state.Assignments(7) Or _
                state.Assignments(8) Or _
                state.Assignments(9) Or _
                state.Assignments(10) Or _
                state.Assignments(11)) Then

                'Compute sums on data that has been rounded to the specified number of decimals.
                uSum = 0.0#
                uSumSq = 0.0#
                For rowNo = 1 To nTotal
                    value = values(rowNo)

                    If (rowNo = 1) Then
                        wCum = value
                        wSave = value
                    Else
                        If (value < wCum) Then wCum = value
                        If (value > wSave) Then wSave = value
                    End If

                    temp = MathHelper.AddValues(value, -(mSum))
                    uSum = uSum + ((temp * temp) * weights(rowNo))
                    ' state.Summary.Median holds a computed median only when Assignments(4) or
                    ' Assignments(8) ran the ranking step above.
                    uSumSq = uSumSq + System.Math.Abs(MathHelper.AddValues(value, -(state.Summary.Median))) * weights(rowNo)
                Next rowNo

                'Coefficient of Dispersion
                If (state.Assignments(8)) Then
                    ' Dispersion is the mean absolute deviation from the median as a percent of
                    ' the median. Values 2, 4 and 9 at weight 1 give median 4 and deviations 2, 0
                    ' and 5, so (7 / 3) / 4 × 100 ≈ 58.3. A zero median leaves the field unset,
                    ' avoiding a division by zero.
                    If (state.Summary.Median <> 0) Then
                        state.Summary.CoefDispersion = (uSumSq / state.Summary.Count) / state.Summary.Median * 100.0#
                    End If
                End If

                'Compute st. dev., standard error, and coefficient of variation.
                If (state.Assignments(5) Or _
                     state.Assignments(7) Or _
                     state.Assignments(11)) Then

                    ' Sample deviation with Count - 1 in the divisor, where Count is the total
                    ' frequency. Values 2, 4 and 9 with mean 5 give uSum 26, StdDev √13 ≈ 3.61 and
                    ' StdError 3.61 / √3 ≈ 2.08. With Count at most 1, both stay unset.
                    If state.Summary.Count > 1.0# Then
                        state.Summary.StdDev = System.Math.Sqrt(System.Math.Abs(uSum / (state.Summary.Count - 1.0#)))
                        state.Summary.StdError = state.Summary.StdDev / System.Math.Sqrt(state.Summary.Count)
                    End If

                    ' Here the coefficient of variation is the plain ratio StdDev / mean, not
                    ' scaled to a percent, and it is skipped for a zero mean.
                    If (state.Assignments(7)) Then
                        If Not (mSum = 0.0#) Then
                            state.Summary.CoefVariation = state.Summary.StdDev / (mSum)
                        End If
                    End If
                End If

                'Compute minimum and maximum.
                If state.Summary.Count >= 1 Then
                    If (state.Assignments(9)) Then state.Summary.Minimum = wCum
                    If (state.Assignments(10)) Then state.Summary.Maximum = wSave
                End If

            End If

        End If

    End Sub
#End Region

#Region " Public Sub CalculateFilteredStatistics ( Frequency Format, With Stratification - With or Without Weights )"
    ''' <summary>
    ''' Summarizes per-row rates rather than raw values. For each qualifying, included row, the
    ''' summed event factors divided by the summed exposure factors, times options.RateMultiplier,
    ''' becomes one observation. Rows pass a group check and optional filter-value, date and rate
    ''' tests. The rates then give the mean with confidence limits, the median with rank limits,
    ''' spread measures, a pooled overall rate and a normality probability. A positive resultColumn
    ''' also writes each included rate back.
    ''' </summary>
    Public Sub CalculateFilteredStatistics(ByRef skipGroupCheck As Integer, _
                                     ByRef rows() As ReportTypes.DataRow, _
                                     ByRef eventCount As Integer, _
                                     ByRef eventFactors() As Factors.FactorType, _
                                     ByRef exposureCount As Integer, _
                                     ByRef exposureFactors() As Factors.FactorType, _
                                     ByRef state As ClusterModel.AnalysisState, _
                                     ByRef options As Tables.TestOptions, _
                                     ByRef resultColumn As Integer, _
                                     ByRef panel As FENBEFEN.PanelFrm)
        'Summarize Variable Where Column #2 equal Specified Value

        Dim qualifies As Integer, col As Integer, found As Integer
        Dim nTotal As Integer
        Dim w As Double, wOcc As Double
        Dim uSum As Double, uSumPosOnly As Double
        Dim temp As Double
        Dim lower As Double, lowerRank As Double, upperRank As Double, rankFlag As Double
        Dim strP As String
        Dim cstep As Double
        Dim include As Integer, valueIndex As Integer, rowNo As Integer, caseIndex As Integer, factorIndex As Integer
        Dim kStrat As Double
        Dim dayPart As Double, monthPart As Double, yearPart As Double, months As Double
        Dim margin As Double, value As Double, wilkStat As Double
        Dim wilkCode As Integer
        Dim filterValue As Object
        Dim emptyWeights() As Double
        Dim rates() As Double
        Dim sortIndex() As Integer

        'Initialize
        state.Summary.Count = 0
        state.Summary.Missing = 0#
        state.Summary.Sum = 0#
        state.Summary.TotalExposure = 0#
        state.Summary.TotalEvents = 0#
        state.Summary.Sum = 0#
        ' -1.7E+308 marks a statistic as not computed; the code below writes it back wherever a
        ' statistic cannot be formed, such as for a zero median or fewer than two rates.
        state.Summary.Mean = -1.7E+308  'Mean
        state.Summary.MeanLower = -1.7E+308  'Mean - ME 7/8/97
        state.Summary.MeanUpper = -1.7E+308  'Mean + ME
        state.Summary.Median = -1.7E+308  'Median
        state.Summary.MedianLower = -1.7E+308  'Chart Lower
        state.Summary.MedianUpper = -1.7E+308  'Chart Upper
        state.Summary.NormalityProb = -1.7E+308  'Normality
        state.Summary.StdDev = -1.7E+308  'SD
        state.Summary.StdError = -1.7E+308  'SE
        state.Summary.CoefVariation = -1.7E+308  'CV
        state.Summary.CoefDispersion = -1.7E+308  'COD
        state.Summary.Minimum = -1.7E+308  'Minimum
        state.Summary.Maximum = -1.7E+308  'Maximum
        state.Summary.CoefError = -1.7E+308  'Coffecient of Error -ME
        state.Summary.OverallRate = -1.7E+308

        ' rates has one slot per scanned row and is filled from index 1 in the order that rows are
        ' included.
        ReDim rates(state.ColumnCount)

        'Initialzie null values
        nTotal = 0
        options.FilterVar.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
        For caseIndex = 1 To state.ColumnCount
            If ((caseIndex Mod 1000) = 0) Or (caseIndex = state.ColumnCount) Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(1310554) & caseIndex & StringTable.GetString(50054) & state.RowCount)
            End If

            If state.RowCount > 0 Then

                ' A nonzero skipGroupCheck drops the comparison of Flags(state.Seed) with
                ' state.RowCount, leaving only the column flags to disqualify the row; otherwise
                ' the tests match CalculateRowStatistics.
                If (skipGroupCheck = 0) Then
                    qualifies = BreakVariableLoader.SelectInt(CInt(rows(caseIndex).Flags(state.Seed) = state.RowCount), 1, 0)
                Else
                    qualifies = 1
                End If

                If (qualifies = 1) Then
                    If (state.MaxIndex = 0) Then
                        For col = 1 To state.MinIndex
                            If (state.Weights(col) = 1) Then
                                If (rows(caseIndex).Flags(col) = 1) Then
                                    qualifies = 0
                                End If
                            End If
                        Next col
                    End If
                End If

            ElseIf (state.MaxIndex = 0) Then
                qualifies = 1
                For col = 1 To state.MinIndex
                    If (state.Weights(col) = 1) Then
                        If (rows(caseIndex).Flags(col) = 1) Then
                            qualifies = 0
                        End If
                    End If
                Next col
            Else
                qualifies = 1
            End If

            If (qualifies <> 0) Then
                rowNo = rows(caseIndex).RowNumber

                'Find out whether this row qualifies on the stratified columns
                include = 1
                ' The filter cell is passed through a Microsoft.VisualBasic Strings member whose
                ' name comes from the string table and is bound at run time. The result must equal
                ' one of FilterValues(1 To FilterValueCount). An empty list admits any present
                ' value, while a missing value excludes the row.
                If (options.FilterVar.VarNo > 0) Then
                    options.FilterVar.Row = rowNo
                    filterValue = Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {CellWriter.ReadValue(options.FilterVar)}, Nothing, Nothing, Nothing)
                    If Not (options.FilterVar.IsMissing) Then
                        If (options.FilterValueCount > 0) Then
                            found = 0
                            For valueIndex = 1 To options.FilterValueCount
                                If (options.FilterValues(valueIndex) = filterValue) Then
                                    found = 1
                                    Exit For
                                End If
                            Next valueIndex
                            If found = 0 Then include = 0
                        End If
                    Else
                        include = 0
                    End If
                End If

                'Calculate Total Days to Use even if Lower and Upper Not Being Used
                kStrat = 0
                ' kStrat stays 0 unless a date bound or the exposure adjustment needs the row's
                ' date. A missing date excludes the row whenever a date variable is set, even with
                ' no bounds. Both bounds are inclusive, so a date equal to LowerDate or UpperDate
                ' stays.
                If (options.DateVar.VarNo > 0) Then
                    options.DateVar.Row = rowNo
                    strP = CellWriter.ReadString(options.DateVar)
                    If Not (options.DateVar.IsMissing) Then
                        If (options.UseLowerDate = 1) Or (options.UseUpperDate = 1) Or Not (options.ExposureAdjustment = 0.0#) Then
                            kStrat = ProgressReporter.DateToNumber(strP, options.DateFormat)
                        End If
                        If (options.UseLowerDate = 1) Then
                            If kStrat < options.LowerDate Then
                                include = 0
                            End If
                        End If
                        If (options.UseUpperDate = 1) Then
                            If kStrat > options.UpperDate Then
                                include = 0
                            End If
                        End If
                    Else
                        include = 0
                    End If
                End If


                'Calculate Average and Median - Sum of Non Missing Weights s/b > 0 in order to continue
                'with calculations
                wOcc = 0.0#
                ' Events and exposure are each summed over their factor lists, skipping missing
                ' cells. A row needs both sums positive to yield a rate; otherwise it is neither
                ' counted nor recorded as missing.
                For factorIndex = 1 To eventCount
                    eventFactors(factorIndex).Var.Row = rowNo
                    Dim objX As Object
                    objX = CellWriter.ReadValue(eventFactors(factorIndex).Var)
                    If Not (eventFactors(factorIndex).Var.IsMissing) Then
                        wOcc = wOcc + objX
                    End If
                Next factorIndex

                w = 0.0#
                For factorIndex = 1 To exposureCount
                    exposureFactors(factorIndex).Var.Row = rowNo
                    Dim objX As Object
                    objX = CellWriter.ReadValue(exposureFactors(factorIndex).Var)

                    If Not (exposureFactors(factorIndex).Var.IsMissing) Then
                        w = w + objX
                    End If
                Next factorIndex

                If (w > 0.0#) And (wOcc > 0.0#) Then
                    'Adjust for Exposure Weight
                    '   New 12/18/00
                    If Not (options.ExposureAdjustment = 0.0#) Then
                        ' Exposure is scaled linearly by the months between the row's date and
                        ' options.ReferenceMonth, with months counted as year × 12 + month. A row
                        ' six months before the reference, with adjustment 0.01, has its exposure
                        ' multiplied by 1.06. The step is skipped while kStrat is 0.
                        If Not (kStrat = 0.0#) Then
                            ProgressReporter.SplitDate(kStrat, monthPart, dayPart, yearPart)
                            months = options.ReferenceMonth - (yearPart * 12.0# + monthPart)
                            w = w * (1.0# + months * options.ExposureAdjustment)
                        End If
                    End If

                    'Calculate Rate
                    temp = wOcc / w * options.RateMultiplier

                    'Check for Lower and Upper Rate
                    If (options.UseLowerRate = 1) Then
                        If temp < options.LowerRate Then
                            include = 0
                        End If
                    End If
                    If (options.UseUpperRate = 1) Then
                        If temp > options.UpperRate Then
                            include = 0
                        End If
                    End If

                    ' Minimum and maximum are tracked during the scan; the first included rate
                    ' seeds both, because Count is still 0 then.
                    If (include = 1) Then
                        If (state.Summary.Count = 0) Then
                            state.Summary.Minimum = temp
                            state.Summary.Maximum = temp
                        Else
                            If (temp < state.Summary.Minimum) Then
                                state.Summary.Minimum = temp
                            End If
                            If (temp > state.Summary.Maximum) Then
                                state.Summary.Maximum = temp
                            End If
                        End If

                        state.Summary.Count = state.Summary.Count + 1.0#
                        state.Summary.Sum = state.Summary.Sum + temp

                        state.Summary.TotalExposure = state.Summary.TotalExposure + w
                        state.Summary.TotalEvents = state.Summary.TotalEvents + wOcc

                        ' Count doubles as the next free index, so rates(1 To Count) holds the
                        ' included rates in row order.
                        rates(state.Summary.Count) = temp 'Save Value for Median Computation

                        ' The rate is written at caseIndex, the position in rows, not at the row's
                        ' RowNumber.
                        If resultColumn > 0 Then
                            'Save Results
                            CellWriter.WriteNumber(temp, caseIndex, resultColumn)
                        End If
                    End If
                End If
            End If
        Next caseIndex
        If (state.Summary.Count > 0#) Then
            state.Summary.Mean = state.Summary.Sum / state.Summary.Count


            ' The median is ranked without weights: VarNo 0 is passed with the one-element
            ' emptyWeights array.
            ReDim sortIndex(state.Summary.Count)
            ArraySorter.RankIndices(state.Summary.Count, rates, sortIndex)

            ReDim emptyWeights(1)

            state.Summary.Median = Medians.PercentileWithRanks(1, 0.5, state.Summary.Count, rates, sortIndex, 0, emptyWeights)

            'Compute Count at Lower Chart Limit
            lower = state.Summary.Count
            cstep = 0.5
            NormalDistribution.ComputeRankLimits(lower, cstep, options.Alpha, lowerRank, upperRank, rankFlag)

            If (lowerRank > 0.0#) And (upperRank > 0.0#) Then
                state.Summary.MedianLower = rates(sortIndex(CInt(lowerRank)))
                state.Summary.MedianUpper = rates(sortIndex(CInt(upperRank)))
            Else
                state.Summary.MedianLower = -1.7E+308
                state.Summary.MedianUpper = -1.7E+308
            End If


            'Compute Sum
            uSum = 0.0#
            uSumPosOnly = 0.0#
            For rowNo = 1 To CInt(state.Summary.Count)
                value = rates(rowNo)
                temp = MathHelper.AddValues(value, -(state.Summary.Mean))
                uSum = uSum + temp * temp
                uSumPosOnly = uSumPosOnly + System.Math.Abs(MathHelper.AddValues(value, -(state.Summary.Median)))
            Next rowNo

            'Finish Computing Coefficient of Dispersion
            If (state.Summary.Median <> 0) Then
                state.Summary.CoefDispersion = (uSumPosOnly / state.Summary.Count) / state.Summary.Median * 100.0#
            Else
                state.Summary.CoefDispersion = -1.7E+308
            End If

            If (state.Summary.Count > 1) Then

                'Compute standard deviation and confidence limits of the mean
                state.Summary.StdDev = System.Math.Sqrt(System.Math.Abs(uSum / (state.Summary.Count - 1.0#)))
                ' The margin is TQuantile(1 - Alpha / 2, Count - 1) × StdDev / √Count, so Alpha
                ' 0.05 takes the quantile at 0.975. With a single rate, StdDev becomes 0 and the
                ' limits get the marker.
                cstep = 1.0# - options.Alpha / 2.0#
                lower = state.Summary.Count - 1.0#

                margin = (NormalDistribution.TQuantile(cstep, lower) * state.Summary.StdDev) / System.Math.Sqrt(state.Summary.Count)

                state.Summary.MeanLower = state.Summary.Mean - margin
                state.Summary.MeanUpper = state.Summary.Mean + margin
            Else
                state.Summary.StdDev = 0
                state.Summary.MeanLower = -1.7E+308
                state.Summary.MeanUpper = -1.7E+308
            End If

            'Calculate Coefficient of Variation
            If (state.Summary.Mean <> 0.0#) Then
                state.Summary.CoefVariation = state.Summary.StdDev / state.Summary.Mean
                If options.CvAsPercent <> 0 Then
                    state.Summary.CoefVariation = state.Summary.CoefVariation * 100.0#
                End If
            Else
                state.Summary.CoefVariation = -1.7E+308
            End If

            'Calculate Average
            If (state.Summary.TotalExposure > 0.0#) Then
                state.Summary.OverallRate = (state.Summary.TotalEvents / state.Summary.TotalExposure) * options.RateMultiplier

                'Calculate Coefficient of Error - ME
                If (state.Summary.OverallRate <> 0) Then
                    state.Summary.CoefError = state.Summary.Mean / state.Summary.OverallRate
                Else
                    state.Summary.CoefError = -1.7E+308
                End If
            End If


            'Calculate Normality Test
            If state.Summary.Count >= 3 Then
                Sampler.ComputeWilkProb(CInt(state.Summary.Count), rates, wilkStat, state.Summary.NormalityProb, wilkCode)
            Else
                state.Summary.NormalityProb = -1.7E+308
            End If
        End If
    End Sub
#End Region

#Region " Public Sub AllocateFlagArrays ( Serial Format )"
    ''' <summary>
    ''' Gives each row from index 0 through rowCount a new Flags array with indices 0 to 2,
    ''' replacing earlier flags; rows must already reach at least index rowCount.
    ''' </summary>
    Public Sub AllocateFlagArrays(ByRef rowCount As Integer, _
                                     ByRef rows() As ReportTypes.DataRow)
        For i As Integer = 0 To rowCount
            ReDim rows(i).Flags(2)
        Next i

    End Sub
#End Region
#Region " Break groups "
    ''' <summary>
    ''' Sorts the rows the filter allows into break groups, one for each combination of the break
    ''' variables' values (breaks(1 To bp.NumBreakVars)) in the order first met; with no break
    ''' variables every row is in group 1. rows(i) is the group of row i, 0 when one of its break
    ''' values or its frequency (bp.Freq) is missing or the frequency is not positive. counts(g) is
    ''' the total frequency of group g and levels(k, g) its value of break variable k.
    ''' bp.NumBreaks is the number of groups.
    ''' </summary>
    Private Sub FindBreakGroups(ByRef bp As ReportTypes.BreakParmType, ByRef breaks() As Factors.FactorType, ByRef levels(,) As Object, ByRef counts() As Double, ByRef rows() As Integer, ByVal panel As FENBEFEN.PanelFrm)
        ' Groups are found in a single pass. A row's key joins its break values, each preceded by
        ' ChrW(1), so the values "a", "bc" and "ab", "c" give different keys. A new key appends a
        ' group and grows counts, keeping groups, found and counts aligned on 1-based group
        ' numbers.
        Dim rowCount As Integer = CellWriter.GetCount()
        Dim groups As New List(Of String)
        Dim found As New List(Of Object())
        Dim weight As Double
        ReDim rows(rowCount)
        ReDim counts(0)
        For i As Integer = 1 To rowCount
            If i Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(panel.RichTextBox_Notes, "Working on Record #" & CStr(i))
            End If
            ' Rows the filter rejects, or whose frequency is missing or not positive, are skipped
            ' and keep group 0 from the ReDim.
            If Not FilterEngine.IsRowAllowed(i) OrElse Not ReadWeight(bp, i, weight) Then Continue For
            Dim rowValues(bp.NumBreakVars) As Object
            Dim key As String = ""
            Dim missing As Boolean = False
            For k As Integer = 1 To bp.NumBreakVars
                Dim v As DataTypes.ValueType = breaks(k).Var
                v.Row = i
                rowValues(k) = CellWriter.GetVal(v)
                If v.IsMissing Then missing = True : Exit For
                key &= ChrW(1) & CStr(rowValues(k))
            Next
            If missing Then Continue For
            ' IndexOf searches linearly and returns -1 for a new key, which the + 1 turns into 0;
            ' the pass therefore grows with rows times groups.
            Dim g As Integer = groups.IndexOf(key) + 1
            If g = 0 Then
                groups.Add(key)
                found.Add(rowValues)
                g = groups.Count
                ReDim Preserve counts(g)
            End If
            rows(i) = g
            counts(g) += weight
        Next
        bp.NumBreaks = groups.Count
        ' levels gets at least one slot in each dimension, so a run with no break variables or no
        ' groups still returns an array.
        ReDim levels(Math.Max(bp.NumBreakVars, 1), Math.Max(groups.Count, 1))
        For g As Integer = 1 To groups.Count
            For k As Integer = 1 To bp.NumBreakVars
                levels(k, g) = found(g - 1)(k)
            Next
        Next
    End Sub

    ''' <summary>The frequency of row i (1 without a frequency variable); False when it is missing or not positive.</summary>
    Private Function ReadWeight(ByRef bp As ReportTypes.BreakParmType, ByVal i As Integer, ByRef weight As Double) As Boolean
        ' weight is assigned before the positivity test, so a zero or negative frequency still
        ' reaches the caller while False tells it to skip the row.
        weight = 1
        If bp.Freq.VarNo <= 0 Then Return True
        Dim f As DataTypes.ValueType = bp.Freq
        f.Row = i
        Dim value As Object = CellWriter.GetVal(f)
        ' A non-numeric cell is rejected before CDbl, so it never reaches the conversion.
        If f.IsMissing OrElse Not IsNumeric(value) Then Return False
        weight = CDbl(value)
        Return weight > 0
    End Function

    ''' <summary>
    ''' The break groups as the two-by-two tables read them: values(g) the group's break values
    ''' and labels(g) its title, each variable named as bp.VariableNames asks. See FindBreakGroups.
    ''' </summary>
    Public Sub ComputeBreakSummary(ByRef bp As ReportTypes.BreakParmType, ByRef breaks() As Factors.FactorType, ByRef values() As String, ByRef counts() As Double, ByRef labels() As String, ByRef rows() As Integer, ByVal panel As FENBEFEN.PanelFrm)
        ' values(g) joins the group's break values with ", " and labels(g) its "name = value"
        ' pairs; both start as Nothing after the ReDim, so the first append yields just the new
        ' text.
        Dim levels(,) As Object = Nothing
        FindBreakGroups(bp, breaks, levels, counts, rows, panel)
        ReDim values(bp.NumBreaks)
        ReDim labels(bp.NumBreaks)
        For g As Integer = 1 To bp.NumBreaks
            For k As Integer = 1 To bp.NumBreakVars
                Dim separator As String = If(k > 1, ", ", "")
                values(g) &= separator & CStr(levels(k, g))
                labels(g) &= separator & CellWriter.GetVariableName(bp.VariableNames, 0, 0, breaks(k).Var.VarNo) & " = " & CStr(levels(k, g))
            Next
        Next
    End Sub

    ''' <summary>
    ''' The break groups as the summary tables read them: levels(k, g) group g's value of break
    ''' variable k and labels(k, g) that value named with its variable. See FindBreakGroups.
    ''' </summary>
    Public Sub BuildBreakGroups(ByRef bp As ReportTypes.BreakParmType, ByRef breaks() As Factors.FactorType, ByRef levels(,) As Object, ByRef counts() As Double, ByRef labels(,) As Object, ByRef rows() As Integer, ByVal panel As FENBEFEN.PanelFrm)
        FindBreakGroups(bp, breaks, levels, counts, rows, panel)
        ' labels is sized like levels, at least 1 by 1, and holds one "name = value" string per
        ' variable and group.
        ReDim labels(Math.Max(bp.NumBreakVars, 1), Math.Max(bp.NumBreaks, 1))
        For g As Integer = 1 To bp.NumBreaks
            For k As Integer = 1 To bp.NumBreakVars
                labels(k, g) = CellWriter.GetVariableName(bp.VariableNames, 0, 0, breaks(k).Var.VarNo) & " = " & CStr(levels(k, g))
            Next
        Next
    End Sub

    ''' <summary>
    ''' The frequency of each combination of the levels of breaks(1 To bp.NumVars) among the rows
    ''' the filter allows, bp.NumBreaks combinations in the order first met: levels(k, g) the
    ''' level of variable k in combination g as text, order(k, g) its place among the levels (the
    ''' value, or the class number of a binned or interval factor), counts(g) the total frequency;
    ''' rows(i) is the combination of row i, 0 when a value or the frequency is missing. Text
    ''' factors take their values, binned ones the classes up to each of their upper limits and one
    ''' above the last, numeric ones NumIntervals intervals of IntervalWidth from IntervalMin (the
    ''' variable's range when these are missing).
    ''' </summary>
    Public Sub TabulateCounts(ByRef bp As ReportTypes.BreakParmType, ByRef breaks() As Factors.FactorType, ByRef levels(,) As Object, ByRef counts() As Double, ByRef order(,) As Object, ByRef rows() As Integer, ByVal panel As FENBEFEN.PanelFrm)
        ' First the class layout of each factor is fixed from its input type; then rows are
        ' classed in one pass, keyed as in FindBreakGroups. cells(1 To n) hold each level's text
        ' and cells(n + 1 To 2n) its order value. found keeps the cells of the first row met for
        ' each combination.
        Dim n As Integer = bp.NumVars
        Dim rowCount As Integer = CellWriter.GetCount()
        Dim groups As New List(Of String), found As New List(Of Object())
        Dim limits(n)() As Double, low(n) As Double, width(n) As Double, classes(n) As Integer
        Dim weight As Double, k As Integer
        For k = 1 To n
            With breaks(k)
                If .inputtype = FENBEFEN.Enums._InputType.binned Then
                    ' The code treats the number ParseValues returns as the count of limits in
                    ' limits(k), indexed from 1, and adds one class for values above the last
                    ' limit. Limits 10 and 20 give three classes: "<= 10", "<= 20" and "> 20".
                    classes(k) = StringSplitter.ParseValues(1, .UpperLimits, limits(k), -1.7E+308, 1.7E+308) + 1
                ElseIf .inputtype = FENBEFEN.Enums._InputType.Numeric Then
                    ' -1.7E+308 in IntervalMin or IntervalWidth means unset. The minimum then
                    ' comes from the variable's stored range, and the width splits low to maximum
                    ' into classes equal parts. A width that comes out zero or negative falls back
                    ' to 1.
                    low(k) = If(.IntervalMin = -1.7E+308, .Var.GVS.minimum, .IntervalMin)
                    classes(k) = Math.Max(.NumIntervals, 1)
                    width(k) = If(.IntervalWidth = -1.7E+308, (.Var.GVS.maximum - low(k)) / classes(k), .IntervalWidth)
                    If width(k) <= 0 Then width(k) = 1
                End If
            End With
        Next k
        ReDim rows(rowCount)
        ReDim counts(0)
        For i As Integer = 1 To rowCount
            If i Mod 1000 = 0 Then ProgressReporter.DoEvents()
            If Not FilterEngine.IsRowAllowed(i) OrElse Not ReadWeight(bp, i, weight) Then Continue For
            Dim cells(2 * n) As Object
            Dim key As String = ""
            Dim missing As Boolean = False
            For k = 1 To n
                Dim v As DataTypes.ValueType = breaks(k).Var
                v.Row = i
                Dim value As Object = CellWriter.GetVal(v)
                If v.IsMissing Then missing = True : Exit For
                Dim c As Integer = 0
                Select Case breaks(k).inputtype
                    Case FENBEFEN.Enums._InputType.binned
                        c = classes(k)
                        For j As Integer = 1 To classes(k) - 1
                            ' A binned value takes the first class whose upper limit it does not
                            ' exceed: with limits 10 and 20, 15 goes to class 2 and 25 to class 3.
                            If CDbl(value) <= limits(k)(j) Then c = j : Exit For
                        Next j
                        cells(k) = If(c < classes(k), "<= " & CStr(limits(k)(c)), "> " & CStr(limits(k)(classes(k) - 1)))
                        cells(n + k) = c
                    Case FENBEFEN.Enums._InputType.Numeric
                        ' The class is floor((value - low) / width) + 1, raised to at least 1 and
                        ' capped at the last class when NumIntervals is at least 1. With low 0,
                        ' width 10 and five intervals, 37 gives class 4 "[30, 40)", -5 gives class
                        ' 1 and 80 gives class 5 "[40, 50)". Without the cap, values beyond the
                        ' range form further classes.
                        c = Math.Max(CInt(Math.Floor((CDbl(value) - low(k)) / width(k))) + 1, 1)
                        If breaks(k).NumIntervals >= 1 Then c = Math.Min(c, classes(k))
                        cells(k) = "[" & CStr(low(k) + (c - 1) * width(k)) & ", " & CStr(low(k) + c * width(k)) & ")"
                        cells(n + k) = c
                    Case Else
                        ' Other factors are keyed on the value's text but keep the raw value as
                        ' their order.
                        cells(k) = CStr(value)
                        cells(n + k) = value
                End Select
                key &= ChrW(1) & CStr(cells(k))
            Next k
            If missing Then Continue For
            Dim g As Integer = groups.IndexOf(key) + 1
            If g = 0 Then
                groups.Add(key)
                found.Add(cells)
                g = groups.Count
                ReDim Preserve counts(g)
            End If
            rows(i) = g
            counts(g) += weight
        Next i
        bp.NumBreaks = groups.Count
        ReDim levels(Math.Max(n, 1), Math.Max(groups.Count, 1))
        ReDim order(Math.Max(n, 1), Math.Max(groups.Count, 1))
        For g As Integer = 1 To groups.Count
            For k = 1 To n
                levels(k, g) = found(g - 1)(k)
                order(k, g) = found(g - 1)(n + k)
            Next k
        Next g
    End Sub

    ''' <summary>
    ''' The two-by-two table of break group group: counts(r, c) is the total frequency of the
    ''' group's rows whose row variable (breaks(rowVar)) has its r-th smallest value and whose
    ''' column variable (breaks(colVar)) its c-th; rowNames and colNames hold those values. Rows
    ''' with other values or a missing one are left out.
    ''' </summary>
    Public Sub CountCrossTable(ByRef bp As ReportTypes.BreakParmType, ByRef breaks() As Factors.FactorType, ByVal colVar As Integer, ByVal rowVar As Integer, ByRef rows() As Integer, ByVal group As Integer, ByRef counts(,) As Double, ByRef rowNames() As String, ByRef colNames() As String)
        ' Only rows of the given group with a usable frequency are read, so rows must come from a
        ' grouping routine whose indices match the data rows.
        Dim cases As New List(Of Object())
        Dim weight As Double
        For i As Integer = 1 To UBound(rows)
            If rows(i) <> group OrElse Not ReadWeight(bp, i, weight) Then Continue For
            Dim r As DataTypes.ValueType = breaks(rowVar).Var
            Dim c As DataTypes.ValueType = breaks(colVar).Var
            r.Row = i
            c.Row = i
            Dim rowValue As Object = CellWriter.GetVal(r)
            Dim colValue As Object = CellWriter.GetVal(c)
            If Not r.IsMissing AndAlso Not c.IsMissing Then cases.Add(New Object() {rowValue, colValue, weight})
        Next
        ' The levels are the distinct values met, sorted by CompareLevels. Only the first two of
        ' each become headings, so rows holding a third level on either variable are left out of
        ' counts.
        Dim rowLevels As List(Of Object) = SortedLevels(cases, 0)
        Dim colLevels As List(Of Object) = SortedLevels(cases, 1)
        ' counts, rowNames and colNames are 1-based, 2 by 2; with a single level the second
        ' heading stays Nothing and its row or column stays 0.
        ReDim counts(2, 2)
        ReDim rowNames(2)
        ReDim colNames(2)
        For k As Integer = 1 To 2
            If k <= rowLevels.Count Then rowNames(k) = CStr(rowLevels(k - 1))
            If k <= colLevels.Count Then colNames(k) = CStr(colLevels(k - 1))
        Next
        For Each item As Object() In cases
            ' Each value is among the levels built from these same cases, so FindIndex always
            ' finds it and every index is at least 1.
            Dim rowIndex As Integer = rowLevels.FindIndex(Function(v) CompareLevels(v, item(0)) = 0) + 1
            Dim colIndex As Integer = colLevels.FindIndex(Function(v) CompareLevels(v, item(1)) = 0) + 1
            If rowIndex <= 2 AndAlso colIndex <= 2 Then counts(rowIndex, colIndex) += CDbl(item(2))
        Next
    End Sub

    ''' <summary>
    ''' Distinct values are found with CompareLevels rather than Equals, so the number 5 and the
    ''' text "5" form one level; the first one met is kept.
    ''' </summary>
    Private Function SortedLevels(ByVal cases As List(Of Object()), ByVal position As Integer) As List(Of Object)
        Dim levels As New List(Of Object)
        For Each item As Object() In cases
            If Not levels.Exists(Function(v) CompareLevels(v, item(position)) = 0) Then levels.Add(item(position))
        Next
        levels.Sort(AddressOf CompareLevels)
        Return levels
    End Function

    ''' <summary>Numbers in numeric order before text, text in alphabetical order.</summary>
    Private Function CompareLevels(ByVal a As Object, ByVal b As Object) As Integer
        ' For example, 9 sorts before "10" because both are numeric, and any number sorts before
        ' "abc"; text compares ordinally without case, so "apple" and "APPLE" are equal.
        Dim aNumber As Boolean = IsNumeric(a)
        Dim bNumber As Boolean = IsNumeric(b)
        If aNumber AndAlso bNumber Then Return CDbl(a).CompareTo(CDbl(b))
        If aNumber <> bNumber Then Return If(aNumber, -1, 1)
        Return String.Compare(CStr(a), CStr(b), StringComparison.OrdinalIgnoreCase)
    End Function
#End Region
End Module

End Namespace
