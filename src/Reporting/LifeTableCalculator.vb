' Computes actuarial life-table estimates per group over the interval boundaries in
' kmData.RelTimes, estimates permutation (randomization) probabilities for group tests and for a
' weighted regression slope, and turns the life-table cells into step-plot point lists.
' ComputeLifeTable must run first: it fills the cells array that BuildFailurePlotData and
' BuildSurvivalPlotData read, including the confidence limits and kmData axis ranges they plot.
' ComputeRandomTestProbability calls FitWeightedSlope once per shuffle, and both calls share the
' same key and order buffers. Both randomization routines count the observed data as the first
' draw, write progress to the panel's notes box and yield to the UI while they loop.
Namespace Reporting
Module LifeTableCalculator


#Region "Procedures and Functions"

    ''' <summary>
    ''' Permutation test for the group comparison. Group labels are reassigned at random across
    ''' unit-count copies of the rows, ComputeGroupStats recomputes every test statistic, and
    ''' RandProb(t) ends as the fraction of draws, the observed one included, whose Cs(t) is at
    ''' least the observed Cs(t).
    ''' </summary>
    Sub ComputeRandomizationProbabilities(ByRef kmData As ChartTypes.KMType, ByRef rows() As ChartTypes.KMRowType, ByRef panel As FENBEFEN.PanelFrm)
        Dim randData As ChartTypes.KMType
        Dim groupCounts() As Integer
        Dim numRandomizations As Double
        Dim groupIndex As Integer
        Dim groupOfRow() As Integer
        Dim randIndex As Integer
        Dim itemIndex As Integer
        Dim position As Integer
        Dim copyIndex As Integer
        Dim totalRows As Integer
        Dim shuffledRows As ChartTypes.KMRowType()
        Dim randomKeys() As Double
        Dim rankOrder() As Integer
        Dim seedValue As Single
        PlotCanvas.InitializeParams(randData.LPP)
        ' With one group or none there is nothing to permute, so RandProb is left as it was.
        If kmData.NumGroups <= 1 Then Exit Sub
        ' The generator is reseeded with a fixed zero before any shuffle is drawn.
        seedValue = 0
        RandomSource.Seed(seedValue)
        randData = CType(kmData.Clone, ChartTypes.KMType)
        ReDim groupCounts(kmData.NumGroups)
        randData.N = 0
        For groupIndex = 1 To kmData.NumGroups
            ' A group's size is its censored plus failed row weight, rounded by CInt. These sizes
            ' also determine how many labels each group contributes to the pool.
            groupCounts(groupIndex) = CInt(randData.Wg(groupIndex).SumRowsCensor + randData.Wg(groupIndex).SumRowsFail)
            randData.N += groupCounts(groupIndex)
        Next groupIndex
        ReDim groupOfRow(randData.N)
        position = 0
        ' Builds the label pool in blocks, e.g. sizes 2 and 3 give 1,1,2,2,2. The pool stays
        ' fixed; only the order in which it is read changes between shuffles.
        For groupIndex = 1 To kmData.NumGroups
            For itemIndex = 1 To groupCounts(groupIndex)
                position += 1
                groupOfRow(position) = groupIndex
            Next itemIndex
        Next groupIndex
        totalRows = randData.N
        ReDim randomKeys(totalRows), rankOrder(totalRows)
        ' Each test starts at 1 because the observed statistic counts as one draw that ties
        ' itself.
        ReDim kmData.RandProb(kmData.NumTests)
        For itemIndex = 1 To kmData.NumTests
            kmData.RandProb(itemIndex) = 1.0
        Next itemIndex
        numRandomizations = 1.0
        ' The loop starts at 2 because the observed data already fill draw 1, so NMC is the total
        ' number of draws.
        For randIndex = 2 To kmData.NMC
            If randIndex Mod 10 = 0 Then
                NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(1087690) & randIndex)
                ProgressReporter.DoEvents()
            End If
            randData.N = totalRows
            For position = 1 To totalRows
                randomKeys(position) = RandomSource.NextRandom()
            Next position
            ' Ranking uniform random keys gives a random permutation of 1..totalRows, which is
            ' then used to pick a label from groupOfRow.
            ArraySorter.RankIndices(totalRows, randomKeys, rankOrder)
            ReDim shuffledRows(totalRows)
            itemIndex = 0
            For position = 1 To kmData.N
                ' Each row is expanded into Count copies of weight 1, so a weighted row can have
                ' its copies split across groups.
                For copyIndex = 1 To CInt(rows(position).Count)
                    itemIndex = itemIndex + 1
                    shuffledRows(itemIndex) = CType(rows(position).Clone, ChartTypes.KMRowType)
                    shuffledRows(itemIndex).Count = 1.0
                    shuffledRows(itemIndex).GroupNum = groupOfRow(rankOrder(itemIndex))
                Next copyIndex
            Next position
            ' ComputeGroupStats overwrites randData's statistics, including Cs, for this shuffled
            ' arrangement.
            ReportWriter3.ComputeGroupStats(randData, shuffledRows, panel)
            For itemIndex = 1 To kmData.NumTests
                ' A shuffle counts toward the p-value when it is at least as extreme as the
                ' observed statistic; ties count.
                If randData.Cs(itemIndex) >= kmData.Cs(itemIndex) Then kmData.RandProb(itemIndex) += 1
            Next itemIndex
            numRandomizations += 1
        Next randIndex
        If numRandomizations > 0 Then
            For itemIndex = 1 To kmData.NumTests
                ' Divides the exceedance count by the number of draws. Example: NMC = 100 with 4
                ' exceeding shuffles gives (1+4)/100 = 0.05.
                kmData.RandProb(itemIndex) /= numRandomizations
            Next itemIndex
        End If
    End Sub

    ''' <summary>
    ''' Shuffles yValues against fixed xValues and weights, then returns the weighted least-squares
    ''' slope of the shuffled pairs through slope. randomKeys and order are caller-supplied work
    ''' arrays of at least count+1 elements.
    ''' </summary>
    Public Sub FitWeightedSlope(ByRef slope As Double, ByRef count As Integer, ByRef noIntercept As Integer, ByRef xValues() As Double, ByRef yValues() As Double, ByRef weights() As Double, ByRef order() As Integer, _
                                 ByRef randomKeys() As Double)

        Dim keyIndex As Integer
        Dim rowIndex As Integer
        Dim sumWeights As Double
        Dim prevSum As Double
        Dim sumXX As Double
        Dim sumXY As Double
        Dim weight As Double
        Dim xValue As Double
        Dim factor As Double
        Dim yValue As Double
        Dim meanX As Double
        Dim meanY As Double

        For keyIndex = 1 To count
            randomKeys(keyIndex) = RandomSource.NextRandom()
        Next keyIndex

        ' order(i) becomes the index of the y value paired with the i-th x, which breaks any link
        ' between x and y.
        ArraySorter.RankIndices(count, randomKeys, order)
        sumWeights = 0.0 : sumXX = 0.0 : sumXY = 0.0

        ' With an intercept, the weighted means and centred sums of squares and cross-products are
        ' updated one point at a time instead of in a second pass. Example with weights 1,1, x =
        ' 0,2 and y = 0,2: after point 2 the means are 1,1, sumXX = 2, sumXY = 2, and the slope is
        ' 1.
        If noIntercept = 0 Then
            For rowIndex = 1 To count
                weight = weights(rowIndex)
                xValue = xValues(rowIndex) : yValue = yValues(order(rowIndex))
                If rowIndex > 1 Then
                    prevSum = sumWeights : sumWeights = sumWeights + weight
                    ' factor is the new point's share of the total weight and moves each mean
                    ' toward the point.
                    factor = weight / sumWeights
                    xValue = xValue - meanX : yValue = yValue - meanY
                    meanX = meanX + xValue * factor
                    meanY = meanY + yValue * factor
                    ' The increment uses prevSum*w/sumW times the deviations from the old means.
                    ' This is the weighted centred co-moment update, so sumXX and sumXY stay equal
                    ' to the centred sums.
                    factor = prevSum * factor * xValue
                    sumXX = sumXX + factor * xValue : sumXY = sumXY + factor * yValue
                Else
                    ' The first point only seeds the means; it adds nothing to the sums of
                    ' squares.
                    sumWeights = weight : meanX = xValue : meanY = yValue
                End If
            Next rowIndex

        Else
            ' Without an intercept the fit passes through the origin, so the sums are raw: sumXY =
            ' Σ w·x·y and sumXX = Σ w·x².
            For rowIndex = 1 To count
                weight = weights(rowIndex) : xValue = xValues(rowIndex) : yValue = yValues(order(rowIndex)) : sumWeights = sumWeights + weight
                factor = weight * yValue : sumXY = sumXY + factor * xValue : sumXX = sumXX + weight * xValue * xValue
            Next rowIndex
        End If

        ' When x has no spread (sumXX at or below Epsilon) the slope is undefined, and the
        ' -1.7E+308 marker is returned for the caller to test.
        If sumXX > ReportSettings.Epsilon Then
            slope = sumXY / sumXX
        Else
            slope = -1.7E+308
        End If

    End Sub

    ''' <summary>
    ''' Two-sided permutation probability for the fitted slope Beta(1). It counts how often a
    ''' shuffled-y slope is larger in absolute value than the observed one, with the observed fit
    ''' counted as one draw in both numerator and denominator.
    ''' </summary>
    Sub ComputeRandomTestProbability(ByRef xValues() As Double, ByRef yValues() As Double, ByRef weights() As Double, ByRef regData As Regression.LinRegType, ByRef panel As FENBEFEN.PanelFrm)

        Dim slope As Double
        Dim exceedCount As Double
        Dim numRandomizations As Double
        Dim randIndex As Integer

        ' Results are preset to the marker value and zero, so an early exit leaves them unset.
        regData.ProbRand = -1.7E+308 : regData.ProbRandN = 0.0
        If regData.NRandTest <= 0 Or regData.N <= 1 Then Exit Sub
        ' Starting both counts at 1 counts the observed data as a draw. Example: NRandTest = 1000
        ' with 49 larger shuffled slopes and none undefined gives 50/1000 = 0.05.
        numRandomizations = 1.0 : exceedCount = 1.0

        ' The work arrays are allocated once and reused by every FitWeightedSlope call.
        Dim randomKeys(CInt(regData.N)) As Double, order(CInt(regData.N)) As Integer
        For randIndex = 2 To regData.NRandTest
            If randIndex Mod 200 = 0 Then
                NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(1076053) & randIndex)
                ProgressReporter.DoEvents()
            End If
            FitWeightedSlope(slope, CInt(regData.N), regData.NoInt, xValues, yValues, weights, order, randomKeys)
            ' Shuffles with an undefined slope are dropped from both counts, so ProbRandN can be
            ' smaller than NRandTest.
            If slope <> -1.7E+308 Then
                numRandomizations += 1.0
                If Math.Abs(slope) > Math.Abs(regData.Beta(1)) Then exceedCount += 1.0
            End If
        Next randIndex

        regData.ProbRand = exceedCount / numRandomizations : regData.ProbRandN = numRandomizations

    End Sub

    ''' <summary>
    ''' Builds the actuarial life table. cells(g, t) describes interval t of group g, starting at
    ''' RelTimes(t) and ending at RelTimes(t+1), and the last interval is open-ended. The routine
    ''' counts entrants, deaths and censorings per interval, chains conditional survival, and
    ''' derives the cumulative hazard, density, hazard rate and the time for survival to halve, each
    ''' with a standard error and confidence limits.
    ''' </summary>
    Sub ComputeLifeTable(ByRef kmData As ChartTypes.KMType, ByRef rows() As ChartTypes.KMRowType, ByRef cells As ChartTypes.KaplanMeierCell(,))
        Dim censor As Integer
        Dim cumHazard As Double
        Dim hazardVar As Double
        Dim rowCount As Double
        Dim startTime As Double
        Dim nextIndex As Integer
        Dim timeIndex As Integer
        Dim groupIndex As Integer
        Dim numTimes As Integer
        Dim rowIndex As Integer
        Dim numGroups As Integer
        Dim rowTime As Double
        Dim survivalDrop As Double
        Dim greenwoodSum As Double
        Dim survival As Double
        numTimes = kmData.NumRelTimes
        numGroups = kmData.NumGroups
        ' ReDim discards any earlier contents, so all counts start from zero.
        ReDim cells(numGroups, numTimes)
        For rowIndex = 1 To kmData.N
            With rows(rowIndex)
                rowTime = .Time
                censor = .Censor
                rowCount = .Count
                groupIndex = .GroupNum
            End With
            For timeIndex = 1 To numTimes
                ' A row adds to the entrant count of every interval that starts at or before its
                ' time. It is counted as a death or censoring only in the interval that contains
                ' its time.
                If (kmData.RelTimes(timeIndex) <= rowTime) Then
                    cells(groupIndex, timeIndex).NAtRiskMid += rowCount
                    If timeIndex < numTimes Then
                        If (rowTime < kmData.RelTimes(timeIndex + 1)) Then
                            ' Censor 1 counts as a death and 0 as a censoring; any other code adds
                            ' only to the at-risk count.
                            If (censor = 1) Then
                                cells(groupIndex, timeIndex).NDeaths += rowCount
                            ElseIf (censor = 0) Then
                                cells(groupIndex, timeIndex).NCensor += rowCount
                            End If
                        End If
                    Else
                        If (censor = 1) Then
                            cells(groupIndex, timeIndex).NDeaths += rowCount
                        ElseIf (censor = 0) Then
                            cells(groupIndex, timeIndex).NCensor += rowCount
                        End If
                    End If
                End If
            Next timeIndex
        Next rowIndex

        For groupIndex = 1 To numGroups
            ' Running totals for one group: survival to the start of the current interval, the
            ' Greenwood sum, the cumulative hazard and its variance.
            survival = 1.0 : greenwoodSum = 0.0 : cumHazard = 0.0 : hazardVar = 0.0
            For timeIndex = 1 To numTimes
                If (timeIndex < numTimes) Then
                    cells(groupIndex, timeIndex).ZIJ = kmData.RelTimes(timeIndex)
                    cells(groupIndex, timeIndex).ZIJP1 = kmData.RelTimes(timeIndex + 1)
                    cells(groupIndex, timeIndex).HIJ = cells(groupIndex, timeIndex).ZIJP1 - cells(groupIndex, timeIndex).ZIJ
                    cells(groupIndex, timeIndex).TBar = (cells(groupIndex, timeIndex).ZIJ + cells(groupIndex, timeIndex).ZIJP1) / 2.0
                    ' Effective number at risk is entrants minus half the censored, the actuarial
                    ' adjustment that assumes censoring happens on average mid-interval.
                    cells(groupIndex, timeIndex).LambdaHat = cells(groupIndex, timeIndex).NAtRiskMid - cells(groupIndex, timeIndex).NCensor / 2.0
                    If (cells(groupIndex, timeIndex).LambdaHat > 0) Then
                        ' MHat is the conditional probability of dying within the interval. When
                        ' nobody is effectively at risk it keeps its default and adds nothing to
                        ' the hazard totals.
                        cells(groupIndex, timeIndex).MHat = cells(groupIndex, timeIndex).NDeaths / cells(groupIndex, timeIndex).LambdaHat
                        cumHazard = cumHazard + cells(groupIndex, timeIndex).MHat
                        ReportWriter3.AccumulateTerm(kmData.HazardVarType, hazardVar, cells(groupIndex, timeIndex).NDeaths, cells(groupIndex, timeIndex).LambdaHat)
                    End If
                    cells(groupIndex, timeIndex).STSHat = 1.0 - cells(groupIndex, timeIndex).MHat
                    ' Value holds survival at the interval start, before this interval's factor is
                    ' applied. Example: conditional survivals 0.9 and 0.8 give starts of 1.0, 0.9
                    ' and 0.72.
                    cells(groupIndex, timeIndex).STSHat_SE.Value = survival
                    ' The Greenwood standard error is computed before this interval's term is
                    ' added, so it matches the start-of-interval survival.
                    cells(groupIndex, timeIndex).STSHat_SE.SE = survival * Math.Sqrt(Math.Abs(greenwoodSum))
                    cells(groupIndex, timeIndex).LambdaHatK.Value = cumHazard
                    cells(groupIndex, timeIndex).LambdaHatK.SE = Math.Sqrt(hazardVar)
                    If ((cells(groupIndex, timeIndex).HIJ > 0.0) And (cells(groupIndex, timeIndex).MHat > 0.0) And (cells(groupIndex, timeIndex).LambdaHat > 0.0)) Then
                        ' Density is survival × q / width, and the hazard rate is 2q / (width × (1
                        ' + p)), where q is MHat and p is STSHat. Both need a positive width,
                        ' death probability and effective count, otherwise they get the marker
                        ' value.
                        cells(groupIndex, timeIndex).SHat.Value = survival * cells(groupIndex, timeIndex).MHat / cells(groupIndex, timeIndex).HIJ
                        cells(groupIndex, timeIndex).AHat_R_.Value = 2.0 * cells(groupIndex, timeIndex).MHat / cells(groupIndex, timeIndex).HIJ / (1.0 + cells(groupIndex, timeIndex).STSHat)
                        cells(groupIndex, timeIndex).SHat.SE = survival * cells(groupIndex, timeIndex).MHat / cells(groupIndex, timeIndex).HIJ * Math.Sqrt(Math.Abs(greenwoodSum + cells(groupIndex, timeIndex).STSHat / cells(groupIndex, timeIndex).LambdaHat / cells(groupIndex, timeIndex).MHat))
                        cells(groupIndex, timeIndex).AHat_R_.SE = Math.Sqrt(Math.Abs(cells(groupIndex, timeIndex).LambdaHat * cells(groupIndex, timeIndex).MHat))
                        If (cells(groupIndex, timeIndex).AHat_R_.SE > 0.0) Then
                            cells(groupIndex, timeIndex).AHat_R_.SE = cells(groupIndex, timeIndex).AHat_R_.Value / cells(groupIndex, timeIndex).AHat_R_.SE * Math.Sqrt(Math.Abs(1.0 - (cells(groupIndex, timeIndex).AHat_R_.Value * cells(groupIndex, timeIndex).HIJ / 2.0) ^ 2.0))
                        Else
                            cells(groupIndex, timeIndex).AHat_R_.SE = -1.7E+308
                        End If
                    Else
                        cells(groupIndex, timeIndex).SHat.Value = -1.7E+308
                        cells(groupIndex, timeIndex).AHat_R_.Value = -1.7E+308
                        cells(groupIndex, timeIndex).SHat.SE = -1.7E+308
                        cells(groupIndex, timeIndex).AHat_R_.SE = -1.7E+308
                    End If
                    ' Greenwood term q/(n′·p); skipped when p is 0, which would divide by zero.
                    If (cells(groupIndex, timeIndex).LambdaHat > 0.0) Then
                        If (cells(groupIndex, timeIndex).STSHat > 0.0) Then
                            greenwoodSum = (greenwoodSum + (cells(groupIndex, timeIndex).MHat / cells(groupIndex, timeIndex).LambdaHat / cells(groupIndex, timeIndex).STSHat))
                        End If
                    End If
                    survival = survival * cells(groupIndex, timeIndex).STSHat
                Else
                    ' ZIJP1 is not set for the last interval, so its width is not a real interval
                    ' length. Density and hazard rate are always marked, and only counts,
                    ' cumulative hazard and survival are filled in.
                    cells(groupIndex, timeIndex).ZIJ = kmData.RelTimes(timeIndex)
                    cells(groupIndex, timeIndex).HIJ = cells(groupIndex, timeIndex).ZIJP1 - cells(groupIndex, timeIndex).ZIJ
                    cells(groupIndex, timeIndex).LambdaHat = cells(groupIndex, timeIndex).NAtRiskMid - cells(groupIndex, timeIndex).NCensor / 2.0
                    If (cells(groupIndex, timeIndex).LambdaHat > 0) Then
                        cells(groupIndex, timeIndex).MHat = cells(groupIndex, timeIndex).NDeaths / cells(groupIndex, timeIndex).LambdaHat
                        cumHazard = cumHazard + cells(groupIndex, timeIndex).MHat
                        ReportWriter3.AccumulateTerm(kmData.HazardVarType, hazardVar, cells(groupIndex, timeIndex).NDeaths, cells(groupIndex, timeIndex).LambdaHat)
                    End If
                    cells(groupIndex, timeIndex).LambdaHatK.Value = cumHazard
                    cells(groupIndex, timeIndex).LambdaHatK.SE = Math.Sqrt(hazardVar)
                    cells(groupIndex, timeIndex).STSHat = 1.0 - cells(groupIndex, timeIndex).MHat
                    cells(groupIndex, timeIndex).STSHat_SE.Value = survival
                    cells(groupIndex, timeIndex).SHat.Value = -1.7E+308
                    cells(groupIndex, timeIndex).AHat_R_.Value = -1.7E+308
                    cells(groupIndex, timeIndex).SHat.SE = -1.7E+308
                    cells(groupIndex, timeIndex).AHat_R_.SE = -1.7E+308
                    cells(groupIndex, timeIndex).STSHat_SE.SE = survival * Math.Sqrt(Math.Abs(greenwoodSum))
                    If (timeIndex > 1) Then
                        survival = survival * cells(groupIndex, timeIndex).STSHat
                    Else
                        survival = 1.0
                    End If
                End If
            Next timeIndex
            ' For each interval start this finds how long until survival falls to half its value
            ' there. It scans for the first later interval j with S_j ≥ half > S_(j+1) and
            ' interpolates linearly inside it. Example: S = 0.8 at start 0, so half = 0.4; with
            ' S_j = 0.5 at 10, S_(j+1) = 0.3 and width 5, the result is 10 + 5 × 0.1 / 0.2 = 12.5.
            For timeIndex = 1 To numTimes
                If (timeIndex = numTimes) Then
                    cells(groupIndex, timeIndex).ABar.Value = -1.7E+308
                    cells(groupIndex, timeIndex).ABar.SE = -1.7E+308
                Else
                    ' The survival variable is reused here to hold the half-survival target.
                    survival = cells(groupIndex, timeIndex).STSHat_SE.Value / 2.0
                    cells(groupIndex, timeIndex).ABar.Value = -1.7E+308
                    cells(groupIndex, timeIndex).ABar.SE = -1.7E+308
                    For nextIndex = timeIndex To numTimes - 1
                        If (cells(groupIndex, nextIndex).STSHat_SE.Value >= survival) Then
                            If (cells(groupIndex, nextIndex + 1).STSHat_SE.Value < survival) Then
                                startTime = cells(groupIndex, timeIndex).ZIJ
                                survivalDrop = cells(groupIndex, nextIndex).STSHat_SE.Value - cells(groupIndex, nextIndex + 1).STSHat_SE.Value
                                If (survivalDrop > 0.0) Then
                                    cells(groupIndex, timeIndex).ABar.Value = cells(groupIndex, nextIndex).ZIJ - startTime + cells(groupIndex, nextIndex).HIJ * (cells(groupIndex, nextIndex).STSHat_SE.Value - survival) / survivalDrop
                                    ' The SE uses the density of the interval where the halving
                                    ' occurs and is scaled below by the effective count of the
                                    ' starting interval. If no crossing is found, or the drop is
                                    ' zero, both values keep the marker.
                                    cells(groupIndex, timeIndex).ABar.SE = Math.Abs(survival / cells(groupIndex, nextIndex).SHat.Value)
                                End If
                                Exit For
                            End If
                        End If
                    Next nextIndex
                    If (cells(groupIndex, timeIndex).ABar.SE <> -1.7E+308) And (cells(groupIndex, timeIndex).LambdaHat > 0.0) Then
                        cells(groupIndex, timeIndex).ABar.SE = Math.Abs(cells(groupIndex, timeIndex).ABar.SE / Math.Sqrt(Math.Abs(cells(groupIndex, timeIndex).LambdaHat)))
                    End If
                End If
            Next timeIndex
            ' Confidence limits are attached to each estimate. The kmData minimum/maximum pairs
            ' passed to WidenRange are the ranges the plot builders below use for their axes and
            ' limit bands.
            For timeIndex = 1 To numTimes
                ReportWriter3.ComputeSurvivalLimits(kmData.CL_Type, kmData.ZAlpha, cells(groupIndex, timeIndex).STSHat_SE)
                ReportWriter3.ComputeHazardLimits(kmData.CL_Type, kmData.ZAlpha, cells(groupIndex, timeIndex).SHat)
                ReportWriter3.ComputeHazardLimits(kmData.CL_Type, kmData.ZAlpha, cells(groupIndex, timeIndex).LambdaHatK)
                MathHelper.WidenRange(cells(groupIndex, timeIndex).LambdaHatK.Value, kmData.HazardMin, kmData.HazardMax)
                MathHelper.WidenRange(cells(groupIndex, timeIndex).LambdaHatK.Lower, kmData.HazardCLMin, kmData.HazardCLMax)
                MathHelper.WidenRange(cells(groupIndex, timeIndex).LambdaHatK.Upper, kmData.HazardCLMin, kmData.HazardCLMax)
                ReportWriter3.ComputeHazardLimits(kmData.CL_Type, kmData.ZAlpha, cells(groupIndex, timeIndex).AHat_R_)
                MathHelper.WidenRange(cells(groupIndex, timeIndex).AHat_R_.Value, kmData.MinHazardRate, kmData.MaxHazardRate)
                MathHelper.WidenRange(cells(groupIndex, timeIndex).AHat_R_.Lower, kmData.MinHazardRateCL, kmData.MaxHazardRateCL)
                MathHelper.WidenRange(cells(groupIndex, timeIndex).AHat_R_.Upper, kmData.MinHazardRateCL, kmData.MaxHazardRateCL)
                ReportWriter3.ComputeHazardLimits(kmData.CL_Type, kmData.ZAlpha, cells(groupIndex, timeIndex).ABar)
            Next timeIndex
        Next groupIndex

    End Sub

    ''' <summary>
    ''' Builds a step plot of the hazard rate for one group. Each interval contributes two points at
    ''' its start time: the previous level, then the new level, which draws a vertical jump. The
    ''' result begins at (0, 0).
    ''' </summary>
    Public Sub BuildFailurePlotData(ByVal groupIndex As Integer, ByRef kmData As ChartTypes.KMType, ByRef cells As ChartTypes.KaplanMeierCell(,), ByRef plotData As ScatterPlots.LinePlotDataType)
        If (kmData.NumRelTimes < 1) Then Exit Sub
        plotData.Label = kmData.GroupLabels(groupIndex)
        plotData.XMinMax.Min = kmData.TMinFail
        plotData.XMinMax.Max = kmData.TMaxFail
        plotData.YMinMax.Min = kmData.MinHazardRate
        plotData.YMinMax.Max = kmData.MaxHazardRate
        plotData.CLMinMax.Min = kmData.MinHazardRateCL
        plotData.CLMinMax.Max = kmData.MaxHazardRateCL
        ' The point list is reset before points are added and resized to NumDataPoints at the end.
        ReDim Preserve plotData.XYData(0)
        Dim lowerLimit As Double
        Dim upperLimit As Double
        Dim startTime As Double
        Dim pointValue As Double
        Dim timeIndex As Integer
        pointValue = 0.0 : startTime = 0.0
        PlotWriter.AddPoint(startTime, pointValue, 0.0, 0.0, 0, plotData)
        For timeIndex = 1 To kmData.NumRelTimes
            ' For the first interval the leading point carries the zero level and the zero-valued
            ' limits that the local variables start with.
            PlotWriter.AddPoint(cells(groupIndex, timeIndex).ZIJ, pointValue, lowerLimit, upperLimit, 0, plotData)
            pointValue = cells(groupIndex, timeIndex).AHat_R_.Value
            upperLimit = cells(groupIndex, timeIndex).AHat_R_.Upper
            lowerLimit = cells(groupIndex, timeIndex).AHat_R_.Lower
            PlotWriter.AddPoint(cells(groupIndex, timeIndex).ZIJ, pointValue, lowerLimit, upperLimit, 0, plotData)
        Next timeIndex
        ' When the group's last censoring comes after its last failure, the final level is
        ' extended to that time, but only if points beyond the origin already exist.
        If (kmData.Wg(groupIndex).TMaxFail < kmData.Wg(groupIndex).TMaxCensor) Then
            If (plotData.NumDataPoints > 1) Then
                PlotWriter.AddPoint(kmData.Wg(groupIndex).TMaxCensor, pointValue, lowerLimit, upperLimit, 0, plotData)
            End If
        End If
        ReDim Preserve plotData.XYData(plotData.NumDataPoints)
    End Sub

    ''' <summary>
    ''' Builds a step plot of survival (starting at 1) or cumulative hazard (starting at 0) for one
    ''' group, using the same two-points-per-interval pattern as the hazard plot. Only the
    ''' cumulative-hazard case sets Y and limit ranges here; the X range is always the overall TMin
    ''' to TMax.
    ''' </summary>
    Public Sub BuildSurvivalPlotData(ByVal plotKind As PlotWriter.ChartState, ByVal groupIndex As Integer, ByRef kmData As ChartTypes.KMType, ByRef cells As ChartTypes.KaplanMeierCell(,), ByRef plotData As ScatterPlots.LinePlotDataType)
        If (kmData.NumRelTimes < 1) Then Exit Sub
        plotData.Label = kmData.GroupLabels(groupIndex)
        plotData.XMinMax.Min = kmData.TMin : plotData.XMinMax.Max = kmData.TMax
        ReDim Preserve plotData.XYData(0)
        Dim upperLimit As Double
        Dim lowerLimit As Double
        Dim startTime As Double
        Dim timeIndex As Integer
        Dim pointValue As Double
        Select Case plotKind
            Case PlotWriter.ChartState.Survival
                pointValue = 1.0 : upperLimit = 1.0 : lowerLimit = 1.0
            Case PlotWriter.ChartState.CumulativeHazard
                pointValue = 0.0 : upperLimit = 0.0 : lowerLimit = 0.0
                plotData.YMinMax.Min = kmData.HazardMin : plotData.YMinMax.Max = kmData.HazardMax
                plotData.CLMinMax.Min = kmData.HazardCLMin : plotData.CLMinMax.Max = kmData.HazardCLMax
        End Select
        startTime = 0.0
        PlotWriter.AddPoint(startTime, pointValue, lowerLimit, upperLimit, 0, plotData)
        For timeIndex = 1 To kmData.NumRelTimes
            With cells(groupIndex, timeIndex)
                ' This point at the interval start keeps the previous level, and the point added
                ' after the Select moves to the new one.
                PlotWriter.AddPoint(.ZIJ, pointValue, lowerLimit, upperLimit, 0, plotData)
                Select Case plotKind
                    Case PlotWriter.ChartState.Survival
                        pointValue = .STSHat_SE.Value : upperLimit = .STSHat_SE.Upper : lowerLimit = .STSHat_SE.Lower
                    Case PlotWriter.ChartState.CumulativeHazard
                        pointValue = .LambdaHatK.Value : upperLimit = .LambdaHatK.Upper : lowerLimit = .LambdaHatK.Lower
                End Select : PlotWriter.AddPoint(.ZIJ, pointValue, lowerLimit, upperLimit, 0, plotData)
            End With
        Next timeIndex
        ' Extends the last level out to the group's last censoring time when that time follows its
        ' last failure.
        With kmData.Wg(groupIndex)
            If .TMaxFail < .TMaxCensor Then
                If plotData.NumDataPoints > 1 Then PlotWriter.AddPoint(.TMaxCensor, pointValue, lowerLimit, upperLimit, 0, plotData)
            End If
        End With
        ReDim Preserve plotData.XYData(plotData.NumDataPoints)
    End Sub

#End Region

End Module
End Namespace
