' Converts angles between degrees and the other unit types used here (radians, grads, compass
' labels, hours, days of the week, months), bins grouped angular observations for a rose diagram,
' and computes circular statistics and tests for those groups. ComputeSinCosPair is the shared
' trigonometric step: BuildRoseBins and ComputeRoseStatistics both call it to get the plain sine
' and cosine and the versions adjusted for offset and direction. ComputeRoseStatistics first
' accumulates per-group sums, then derives per-group estimates. It then passes sorted per-group
' angles to ComputeUniformityStatistic and ComputeSubsetTests, for all groups together at index 0
' and for each pair of groups after that. Results that cannot be computed stay at the marker
' -1.7E+308, which ConvertAngleFromDegrees also passes through unchanged.
Namespace Reporting
Partial Module RoseStatistics
    ''' <summary>
    ''' The result is wrapped into the closed range 0 to 360. An unknown unitType passes the value
    ''' through as degrees. For unitType 3 the numeric value is ignored and directionLabel alone
    ''' picks the angle. None of the ByRef parameters is assigned, so the caller's variables are
    ''' left unchanged.
    ''' </summary>
    Public Function ConvertAngle(ByRef value As Double, ByRef directionLabel As String, ByRef unitType As Integer) As Double
        ' This function converts a value to degrees based on the unit
        ' type and adjusts the result to lie between 0 and 360.

        Dim degrees As Double

        Select Case unitType

            ' Radians to degrees
            Case 1
                ' A radian value of 4.71238898 gives 270 degrees.
                degrees = value / 3.14159265358979 * 180

                ' Grads to degrees
            Case 2
                ' A full turn is 400 grads, so 100 grads gives 90 degrees.
                degrees = value * 0.9

                ' Compass directions to degrees
            Case 3
                ' Each Case lists the string-table labels that name one compass point, and the
                ' sixteen points are 22.5 degrees apart. A label that matches no Case gives 0, the
                ' same angle as the first point, so an unrecognised label cannot be told apart
                ' from a valid one by the result.
                Select Case directionLabel
                    Case StringTable.GetString(191240)
                        degrees = 0
                    Case StringTable.GetString(1282963), StringTable.GetString(571391), StringTable.GetString(1282970)
                        degrees = 22.5
                    Case StringTable.GetString(571386), StringTable.GetString(1282977)
                        degrees = 45
                    Case StringTable.GetString(571379), StringTable.GetString(1282982), StringTable.GetString(1282989)
                        degrees = 67.5
                    Case StringTable.GetString(554423)
                        degrees = 90
                    Case StringTable.GetString(1282996), StringTable.GetString(571398), StringTable.GetString(1283003)
                        degrees = 112.5
                    Case StringTable.GetString(571405), StringTable.GetString(1283010)
                        degrees = 135
                    Case StringTable.GetString(571410), StringTable.GetString(1283015), StringTable.GetString(1283022)
                        degrees = 157.5
                    Case StringTable.GetString(180486)
                        degrees = 180
                    Case StringTable.GetString(571417), StringTable.GetString(1283029), StringTable.GetString(1283036)
                        degrees = 202.5
                    Case StringTable.GetString(463142), StringTable.GetString(1283043)
                        degrees = 225
                    Case StringTable.GetString(1283048), StringTable.GetString(571424), StringTable.GetString(1283055)
                        degrees = 247.5
                    Case StringTable.GetString(473779)
                        degrees = 270
                    Case StringTable.GetString(1283062), StringTable.GetString(571360), StringTable.GetString(1283069)
                        degrees = 292.5
                    Case StringTable.GetString(571367), StringTable.GetString(1283076)
                        degrees = 315
                    Case StringTable.GetString(571372), StringTable.GetString(1283081), StringTable.GetString(1283088)
                        degrees = 337.5
                    Case Else
                        degrees = 0
                End Select

                ' Hours to degrees
            Case 4
                ' A full turn is 24 hours at 15 degrees each, so 6 hours gives 90.
                degrees = value * 15

                ' Days of the week to degrees
            Case 5
                ' A full turn is seven days, so 3.5 gives 180 degrees.
                degrees = value / 7 * 360

                ' Months of the year to degrees
            Case 6
                ' A full turn is twelve months at 30 degrees each, so month 3 gives 90.
                degrees = value * 30
            Case Else
                degrees = value
        End Select

        ' The first loop removes whole turns while the value is above 360, so 725 becomes 365 and
        ' then 5. Exactly 360 stays 360 instead of becoming 0. The second loop adds turns to
        ' negative values, so -30 becomes 330. Each loop pass removes or adds one turn, so very
        ' large inputs take proportionally many passes.
        Do Until (degrees <= 360)
            degrees = degrees - 360
        Loop
        Do Until (degrees >= 0)
            degrees = degrees + 360
        Loop
        ConvertAngle = degrees
    End Function
    ''' <summary>
    ''' Reverses ConvertAngle. When inputType is 0, value is taken as degrees; any other inputType
    ''' means radians. The value is wrapped to 0 to 360 and then expressed in the units chosen by
    ''' unitType. Compass type 3 and unknown types return plain degrees.
    ''' </summary>
    Public Function ConvertAngleFromDegrees(ByRef inputType As Integer, ByRef value As Double, ByRef unitType As Integer) As Double

        ' This function converts a degree or radian value to the
        ' program's unit type.

        Dim j, m As Double

        ' Check for missing values

        If value = -1.7E+308 Then
            ' The missing marker is returned before any conversion, so it is never wrapped into
            ' what looks like a real angle.
            ConvertAngleFromDegrees = -1.7E+308
            Exit Function
        End If

        ' Convert the value to degrees

        If inputType = 0 Then
            m = value
        Else
            ' A radian input of 1.5707963 gives 90 degrees before wrapping.
            m = value / 3.14159265358979 * 180
        End If

        ' This uses the same wrapping as ConvertAngle, so 360 degrees stays 360. For the hours
        ' type that returns 24 rather than 0.
        Do Until (m <= 360)
            m = m - 360
        Loop
        Do Until (m >= 0)
            m = m + 360
        Loop

        ' Convert the value to the output unit.

        Select Case unitType

            ' Degrees to radians
            Case 1
                j = m / 180 * 3.14159265358979

                ' Degrees to grads
            Case 2
                j = m / 0.9

                ' Degrees to compass degrees
            Case 3
                j = m

                ' Degrees to hours
            Case 4
                ' 90 degrees gives 6 hours.
                j = m / 15

                ' Degrees to days of the week
            Case 5
                ' 180 degrees gives 3.5 days.
                j = m * 7 / 360

                ' Degrees to months of the year
            Case 6
                ' 90 degrees gives 3 months.
                j = m / 30
            Case Else
                j = m
        End Select
        ConvertAngleFromDegrees = j
    End Function
    ''' <summary>
    ''' target changes only when mode is 0 and testType is 0 or 1. Any other combination leaves
    ''' target with its previous value. The fourth argument is not read here.
    ''' </summary>
    Public Sub CopyValueIfModeZero(ByRef mode As Integer, ByRef testType As Integer, ByRef source As Double, ByRef unused As Double, ByRef target As Double)
        ' This subroutine copies the source value to the target value
        ' for the first two test types.

        If mode <> 0 Then Exit Sub
        Select Case testType
            Case 0, 1
                target = source
        End Select
    End Sub
    ''' <summary>
    ''' Splits 360 degrees into numBins equal bins and gives every group the same bin geometry. It
    ''' then adds each observation's Count into its group's bin. Observation angles are read as
    ''' degrees, and groups are numbered 1 to numGroups. Each bin's SinOff and CosOff come from
    ''' ComputeSinCosPair, so the bin centers follow the same offset and direction rule that
    ''' DrawRosePlot applies.
    ''' </summary>
    Public Sub BuildRoseBins(ByRef numObs As Integer, ByRef numGroups As Integer, ByRef numBins As Integer, ByRef maxTotal As Integer, ByRef maxCount As Integer, ByRef scaleMode As Integer, _
            ByRef minValue As Double, ByRef maxValue As Double, ByRef data() As PoissonModels.RoseDataType, ByRef bins(,) As PoissonModels.RoseDataType, ByRef clockwise As Integer, ByRef offset As Double)
        ' This subroutine collects the individual data points and
        ' bins them by group.
        '
        ' Input variables:
        '   numObs    = Number of data points
        '   numGroups = Number of groups
        '   numBins   = Number of bins
        '   scaleMode = 1 when the maximum counts are to be rescaled
        '   data      = Array containing the observations
        '
        ' Output variables:
        '   bins      = Matrix of bins by group (row 0 holds the totals)
        '   maxTotal  = Largest bin total over all groups
        '   maxCount  = Largest bin count of a single group

        Dim Xtrac As Double
        Dim k, j2, j3, NickBin As Integer
        Dim BinRad, Ri, Diff, Degree As Double
        Dim ScaleIn, ScaleOut As Double

        ' Redimension the bin array so that it can accomodate
        ' the data set.

        ReDim bins(numGroups, numBins)

        ' Set the bin width and the scaling values.

        BinRad = 360 / numBins
        ' Ri is half a bin width and sets each bin's upper edge. Diff maps 0 to 360 degrees onto
        ' minValue to maxValue: with a minimum of 0 and a maximum of 24, Diff is 1/15, so a center
        ' at 22.5 degrees gets Value 1.5.
        Ri = BinRad / 2
        Diff = (maxValue - minValue) / 360
        ' This is the degrees-to-radians factor, pi divided by 180.
        Xtrac = 0.017453292519943278

        ' Set the bin centers.

        For k = 1 To numGroups
            If (k = 1) Then

                ' Set the Degree, Radian, Sine, and Cosine values
                ' for the first group.

                For j2 = 1 To numBins
                    With bins(k, j2)
                        ' With 8 bins, BinRad is 45 and the centers are 22.5, 67.5 and so on up to
                        ' 337.5.
                        .Degree = BinRad / 2 + (j2 - 1) * BinRad
                        .Radian = .Degree * Xtrac
                        ComputeSinCosPair(.Radian, clockwise, offset, .Sin, .Cos, .SinOff, .CosOff)
                        .Value = (.Degree * Diff) + minValue
                    End With
                Next j2
            Else

                ' Copy the bin values from the first group.

                For j2 = 1 To numBins
                    ' Later groups take their geometry from Clone of group 1's bins, so the sines,
                    ' cosines and mapped values are computed only once.
                    bins(k, j2) = CType(bins(1, j2).Clone, PoissonModels.RoseDataType)
                Next j2
            End If
        Next k

        ' Place the observed values into the bins.

        For j3 = 1 To numObs
            ' The search picks the first bin whose upper edge, center plus Ri, is at or above the
            ' angle. With 8 bins, 50 degrees is past the 45 edge but within the 90 edge, so it
            ' goes to bin 2; exactly 45 goes to bin 1. An angle above the last edge can only occur
            ' beyond 360, and it keeps the default of the last bin.
            Degree = data(j3).Degree
            ' The group number indexes the bins rows directly. It must lie in 1 to numGroups,
            ' because row 0 is reserved for the totals built below.
            k = data(j3).Group
            NickBin = numBins
            For j2 = 1 To numBins
                If Degree <= (bins(1, j2).Degree + Ri) Then
                    NickBin = j2
                    Exit For
                End If
            Next j2
            ' Count is added rather than incremented by one, so each data entry can stand for
            ' several observations at that angle.
            bins(k, NickBin).Count = bins(k, NickBin).Count + data(j3).Count
        Next j3

        ' Collect the totals in row zero and determine the
        ' largest counts.

        maxTotal = 0
        maxCount = 0
        For j2 = 1 To numBins
            For k = 1 To numGroups
                bins(0, j2).Count = bins(0, j2).Count + bins(k, j2).Count
                If bins(k, j2).Count > maxCount Then
                    maxCount = bins(k, j2).Count
                End If
            Next k
            If bins(0, j2).Count > maxTotal Then
                maxTotal = bins(0, j2).Count
            End If
        Next j2

        ' Rescale the largest counts if requested.

        If scaleMode = 1 Then
            ' Degree is reused here as scratch input to ComputeScaledValue. ScaleIn is not read
            ' afterwards, and ScaleOut is converted with CInt, which rounds to the nearest
            ' integer.
            Degree = maxCount
            IndexHelper.ComputeScaledValue(0, Degree, ScaleIn, ScaleOut, 0)
            maxCount = CInt(ScaleOut)
            Degree = maxTotal
            IndexHelper.ComputeScaledValue(0, Degree, ScaleIn, ScaleOut, 0)
            maxTotal = CInt(ScaleOut)
        End If
    End Sub
    ''' <summary>
    ''' The work runs in a fixed order: per-group sums, per-group estimates and one-sample tests,
    ''' then the tests across groups and between pairs, then the uniformity, goodness-of-fit and
    ''' Rayleigh tests, and finally the correlations between angle variables. Skewness and kurtosis
    ''' use 9999 when they are undefined; other unavailable results use -1.7E+308.
    ''' </summary>
    Public Sub ComputeRoseStatistics(ByRef rose As PoissonModels.RoseType, ByRef angleData(,) As Double, ByRef data() As PoissonModels.RoseDataType, ByRef groups() As PoissonModels.GroupStatistics, ByRef pairs(,) As PoissonModels.PairStatistics)
        ' This subroutine computes the descriptive statistics, confidence
        ' limits and tests of each group of angles, the tests comparing
        ' the groups, and the circular correlations between the angle
        ' variables.

        Dim grp, obs, k, numWithData, maxCount, testNum, g1, g2, selector As Integer
        Dim sinV, cosV, sinOff, cosOff As Double
        Dim angle, zHalf, zSquare, cosProj, aValue, chord As Double
        Dim alpha, chiLow, chiHigh, limitArg, limitDf, testVal As Double
        Dim groupTotals() As Integer
        Dim groupAngles(,) As Double
        Dim groupList() As Integer
        Dim nObs, meanDir, kappaVal As Double
        Dim scaled() As Double
        Dim meanU, maxDev, minDev, sumSq, dev, expected, sumCdf, zero As Double
        Dim cos2Sum, sin2Sum, doubled As Double
        Dim i0, a1, a2, a3, a4, varCos, covTerm, varA, varSin, zCos, zSin As Double
        Dim rBar As Double
        Dim row, y1, y2 As Integer
        Dim sinA, cosA, sinB, cosB, devA, devB As Double

        ' Set the initial values.

        ReDim groups(rose.NumGroups)
        maxCount = 0

        ' Compute the appropriate sums.

        For obs = 1 To rose.N
            ' The sums use each observation's precomputed Cos, Sin, Cos0 and Sin0. maxCount tracks
            ' the largest running group count and later sets the second dimension of groupAngles.
            grp = data(obs).Group
            With groups(grp)
                .CosSum = .CosSum + data(obs).Cos
                .SinSum = .SinSum + data(obs).Sin
                .Cos0 = .Cos0 + data(obs).Cos0
                .Sin0 = .Sin0 + data(obs).Sin0
                .Count = .Count + data(obs).Count
                If maxCount < .Count Then
                    maxCount = CInt(.Count)
                End If
                ' The doubled angle feeds the second trigonometric moment, which uses the plain
                ' sine and cosine rather than the offset-adjusted ones.
                angle = data(obs).Radian * 2
                ComputeSinCosPair(angle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                .Cos2 = .Cos2 + cosV
                .Sin2 = .Sin2 + sinV
            End With
        Next obs

        ' Compute the statistics of each group.

        numWithData = 0
        For grp = 1 To rose.NumGroups
            With groups(grp)
                ' A group with zero count is skipped and keeps the values it received from the
                ' ReDim. numWithData counts only the groups that have data.
                If .Count > 0 Then
                    numWithData = numWithData + 1

                    ' Compute the resultant vector length.

                    .ResultantLength = Math.Sqrt((.CosSum * .CosSum) + (.SinSum * .SinSum)) * rose.Factor

                    ' Keep track of the overall sums as well.

                    groups(0).CosSum = groups(0).CosSum + .CosSum
                    groups(0).SinSum = groups(0).SinSum + .SinSum
                    groups(0).Count = groups(0).Count + .Count
                    .MeanCos = .CosSum / .Count
                    .MeanSin = .SinSum / .Count
                    .Cos0 = .Cos0 / .Count
                    .Sin0 = .Sin0 / .Count
                    .ResultantLength0 = Math.Sqrt((.Cos0 * .Cos0) + (.Sin0 * .Sin0)) * rose.Factor

                    ' Compute the average direction.

                    .MeanDirection = CDbl(MathHelper.ArcTan2(.MeanSin, .MeanCos))

                    ' Keep track of the r statistics.

                    .RBar = .ResultantLength / .Count
                    .RBarCopy = .RBar
                    .CircularVariance = 1 - .RBar

                    ' Check to see if the value for r is in the valid domain.

                    If .CircularVariance < 1 Then
                        ' This equals the square root of -2 ln RBar, so RBar 0.5 gives about
                        ' 1.177. When the variance reaches 1, RBar is 0 and the logarithm is
                        ' undefined, so the value is set to 0.
                        .CircularStdDev = Math.Sqrt(Math.Abs(2 * Math.Log(1 - .CircularVariance)))
                    Else
                        .CircularStdDev = 0
                    End If
                    .Cos2 = .Cos2 / .Count
                    .Sin2 = .Sin2 / .Count
                    .ResultantLength2 = Math.Sqrt((.Cos2 * .Cos2) + (.Sin2 * .Sin2)) * rose.Factor

                    ' Compute the average doubled direction.

                    .MeanDirection2 = CDbl(MathHelper.ArcTan2(.Sin2, .Cos2))
                    .Dispersion = (1 - .ResultantLength2) / (2 * .RBar * .RBar)

                    ' Compute 100*(1-alpha) percent confidence interval for
                    ' the mean direction.

                    .DirectionLimits.SE = Math.Sqrt(Math.Abs(.Dispersion / .Count))
                    ' zHalf is the positive normal quantile at (1 - CAlpha)/2. For CAlpha 0.95
                    ' that is about 1.96.
                    angle = (1 - rose.CAlpha) / 2
                    zHalf = Math.Abs(NormalDistribution.ComputeNormalQuantile(angle))
                    zSquare = zHalf * zHalf
                    angle = .MeanDirection + .MeanDirection
                    ComputeSinCosPair(angle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)
                    cosProj = cosV * .Cos2 + sinV * .Sin2
                    ' The standard error is built from the doubled mean direction projected onto
                    ' the second moment. The limits are the mean plus or minus the arcsine of SE
                    ' times z. When that product exceeds 1 in magnitude the arcsine is undefined,
                    ' so both limits become missing.
                    aValue = .Count * (1 - cosProj) / (4 * .ResultantLength * .ResultantLength)
                    .DirectionLimits.SE = Math.Sqrt(Math.Abs(aValue + aValue))
                    chord = .DirectionLimits.SE * zHalf
                    .DirectionLimits.Value = NormalDistribution.NormalizeAngle(.MeanDirection)
                    If Math.Abs(chord) <= 1 Then
                        chord = MathHelper.ArcSin(chord)
                        angle = .MeanDirection - chord
                        .DirectionLimits.Lower = NormalDistribution.NormalizeAngle(angle)
                        angle = .MeanDirection + chord
                        .DirectionLimits.Upper = NormalDistribution.NormalizeAngle(angle)
                    Else
                        .DirectionLimits.Lower = -1.7E+308
                        .DirectionLimits.Upper = -1.7E+308
                    End If

                    ' Compute the second confidence interval for the
                    ' mean direction.

                    If .RBar <= 0.666667 Then
                        chord = (2 * .ResultantLength * .ResultantLength) - (.Count * zSquare)
                        chord = Math.Sqrt(chord / .ResultantLength / .ResultantLength / (4 * .Count - zSquare) * 2 * .Count)
                    Else
                        chord = (.Count * .Count) - ((.Count * .Count - (.ResultantLength * .ResultantLength)) * Math.Exp(zSquare / .Count))
                        chord = Math.Sqrt(Math.Abs(chord)) / .ResultantLength
                    End If
                    .DirectionLimits2.Value = .DirectionLimits.Value
                    If Math.Abs(chord) <= 1 Then
                        angle = .MeanDirection + MathHelper.ArcCos(chord)
                        .DirectionLimits2.Upper = NormalDistribution.NormalizeAngle(angle)
                        angle = .MeanDirection - MathHelper.ArcCos(chord)
                        .DirectionLimits2.Lower = NormalDistribution.NormalizeAngle(angle)
                    Else
                        .DirectionLimits2.Upper = -1.7E+308
                        .DirectionLimits2.Lower = -1.7E+308
                    End If

                    ' Estimate the concentration parameter.

                    NormalDistribution.EstimateKappa(.Count, .RBar, .Kappa, .KappaCorrected)
                    ' EstimateKappa fills both Kappa and KappaCorrected. The corrected value is
                    ' the one reported here and used in the concentration and Rayleigh tests
                    ' below.
                    .KappaLimits.Value = .KappaCorrected

                    ' Find the two limits to the concentration parameter.

                    If .KappaCorrected > 2 Then
                        alpha = 1 - rose.CAlpha
                        limitArg = alpha / 2
                        limitDf = .Count - 1
                        chiLow = .Count * (1 - .RBar) / NormalDistribution.ChiSquareQuantile(limitArg, limitDf)
                        limitArg = 1 - (alpha / 2)
                        limitDf = .Count - 1
                        chiHigh = .Count * (1 - .RBar) / NormalDistribution.ChiSquareQuantile(limitArg, limitDf)
                        .KappaLimits.Lower = (1 + Math.Sqrt(1 + (3 * chiLow))) / (4 * chiLow)
                        .KappaLimits.Upper = (1 + Math.Sqrt(1 + (3 * chiHigh))) / (4 * chiHigh)
                    Else
                        .KappaLimits.Lower = -1.7E+308
                        .KappaLimits.Upper = -1.7E+308
                    End If

                    ' Set the skewness and kurtosis statistics if they
                    ' are valid.

                    If .CircularVariance < 1 Then
                        ' The angle is the doubled mean direction minus twice the mean direction.
                        ' Skewness uses its sine and kurtosis its cosine. Both become 9999 when
                        ' the variance is 0, meaning all angles coincide, or when it is not below
                        ' 1.
                        angle = .MeanDirection2 - .MeanDirection - .MeanDirection
                        ComputeSinCosPair(angle, rose.ClockWise, rose.Offset, sinV, cosV, sinOff, cosOff)

                        ' Compute the skewness statistic

                        .Skewness = .ResultantLength2 * sinV
                        If .CircularVariance > 0 Then
                            .Skewness = .Skewness / Math.Pow(Math.Abs(.CircularVariance), 1.5)
                        Else
                            .Skewness = 9999
                        End If

                        ' Compute the kurtosis statistic

                        .Kurtosis = .ResultantLength2 * cosV - Math.Pow(.RBar, 4)
                        If .CircularVariance > 0 Then
                            .Kurtosis = .Kurtosis / (.CircularVariance * .CircularVariance)
                        Else
                            .Kurtosis = 9999
                        End If
                    Else
                        .Skewness = 9999
                        .Kurtosis = 9999
                    End If

                    ' Compute the concentration test.

                    .ConcentrationTest.Value = -1.7E+308
                    .ConcentrationTest.Prob = -1.7E+308
                    selector = 0
                    ' The test uses the ratio of the order-1 to the order-0 Bessel function at
                    ' corrected kappa. It refers Count times kappa over that ratio times Sin0
                    ' squared to a chi-square distribution with 1 degree of freedom.
                    testVal = NormalDistribution.BesselI(selector, .KappaCorrected)

                    ' Check for a zero Bessel function.

                    If testVal <> 0 Then
                        selector = 1
                        testVal = NormalDistribution.BesselI(selector, .KappaCorrected) / testVal
                        If testVal <> 0 Then
                            .ConcentrationTest.Value = .Count * .KappaCorrected / testVal * .Sin0 * .Sin0
                            .ConcentrationTest.Prob = 1 - NormalDistribution.ChiSquareCdf(.ConcentrationTest.Value, 1)
                        End If
                    End If

                    ' Compute the linear test.

                    .LinearTest.Value = -1.7E+308
                    .LinearTest.Prob = -1.7E+308
                    ' The linear test needs at least two observations and is referred to an F
                    ' distribution with 1 and Count-1 degrees of freedom.
                    If .Count > 1 Then
                        testVal = (1 - .ResultantLength0) / (.Count - 1)
                        If testVal <> 0 Then
                            testVal = (.ResultantLength0 - .Cos0) / testVal
                            If testVal > 0 Then
                                .LinearTest.Value = testVal
                                .LinearTest.Prob = 1 - NormalDistribution.FCdf(.LinearTest.Value, 1, .Count - 1)
                            End If
                        End If
                    End If

                    ' Compute the Z-Test statistic.  If the Z-Test could
                    ' not be computed, the value stays missing.

                    .ZTest.Value = -1.7E+308
                    .ZTest.Prob = -1.7E+308

                    ' Compute the Z-Test for the cases R <= 2/3 and R > 2/3.

                    If (.Cos0 <= 0.6666666666666666) Then
                        testVal = 2 - (.Cos0 * .Cos0)
                        If testVal <> 0 Then
                            .ZTest.Value = 4 * .Count * ((.ResultantLength0 * .ResultantLength0) - (.Cos0 * .Cos0)) / testVal
                            .ZTest.Prob = 1 - NormalDistribution.ChiSquareCdf(.ZTest.Value, 1)
                        End If
                    Else
                        testVal = 1 - (.ResultantLength0 * .ResultantLength0)
                        If testVal <> 0 Then
                            testVal = (1 - (.Cos0 * .Cos0)) / testVal
                            If testVal > 0 Then
                                chiHigh = .Count * .Count + 3 * .Count + .Count * .Cos0 * (.Count * .Cos0)
                                chiHigh = 2 * .Count * .Count * .Count / chiHigh
                                .ZTest.Value = chiHigh * Math.Log(testVal)
                                .ZTest.Prob = 1 - NormalDistribution.ChiSquareCdf(.ZTest.Value, 1)
                            End If
                        End If
                    End If

                    ' Compute Rayleigh's test.

                    .RayleighTest.Value = -1.7E+308
                    .RayleighTest.Prob = -1.7E+308
                    ' This needs a positive product of Count, corrected kappa and
                    ' ResultantLength0. It measures the sine of the gap between the mean direction
                    ' and rose.Theta0R.
                    testVal = .Count * .KappaCorrected * .ResultantLength0
                    If testVal > 0 Then
                        testVal = Math.Sin(.MeanDirection - rose.Theta0R) * Math.Sqrt(testVal)
                        If testVal <> 0 Then
                            .RayleighTest.Value = testVal * testVal
                            .RayleighTest.Prob = 1 - NormalDistribution.ChiSquareCdf(.RayleighTest.Value, 1)
                        End If
                    End If

                    ' Compute Watson's concentration test.

                    .WatsonTest.Value = -1.7E+308
                    .WatsonTest.Prob1 = -1.7E+308
                    .WatsonTest.Prob2 = -1.7E+308
                    ' The test runs only for a positive rose.Kappa0. Prob1 is the lower-tail
                    ' chi-square probability with Count-1 degrees of freedom, and Prob2 is its
                    ' complement.
                    If rose.Kappa0 > 0 Then
                        testVal = (1 / rose.Kappa0) + (0.375 / rose.Kappa0 / rose.Kappa0)
                        .WatsonTest.Value = 2 * .Count * (1 - .RBar) / testVal
                        .WatsonTest.Prob1 = NormalDistribution.ChiSquareCdf(.WatsonTest.Value, .Count - 1)
                        .WatsonTest.Prob2 = 1 - .WatsonTest.Prob1
                    End If
                End If
            End With
        Next grp

        ' Set up the arrays of the tests between groups.

        rose.NumPairs = CInt((numWithData * (numWithData - 1)) / 2)
        ReDim rose.USProb(rose.NumPairs)
        ReDim rose.USValue(rose.NumPairs)
        ReDim rose.KappaTest(rose.NumPairs)
        ReDim rose.KappaProb(rose.NumPairs)
        ReDim rose.FTest(rose.NumPairs)
        ReDim rose.FTestProb(rose.NumPairs)

        ' Collect the angles of each group.

        ReDim groupTotals(numWithData)
        ReDim groupAngles(numWithData, maxCount)
        For obs = 1 To rose.N
            grp = data(obs).Group
            groupTotals(grp) = groupTotals(grp) + 1
            groupTotals(0) = groupTotals(0) + 1
            groupAngles(grp, groupTotals(grp)) = data(obs).Radian
        Next obs

        ' Sort the angles of each group.

        MatrixPrinter.SortRowValues(numWithData, groupTotals, groupAngles)

        ' Compute the tests over all of the groups.

        ReDim groupList(numWithData)
        For grp = 1 To numWithData
            groupList(grp) = grp
        Next grp
        ' The all-groups tests go in index 0. groupList holds 1 to numWithData, and
        ' ComputeSubsetTests receives 0 as its result index.
        ComputeUniformityStatistic(numWithData, groupList, groupTotals, groupAngles, rose.USValue(0), rose.USProb(0))
        selector = 0
        ComputeSubsetTests(selector, numWithData, groupList, groups, rose)
        testNum = 0

        ' Compute the tests between each pair of groups.

        For g1 = 1 To numWithData - 1
            For g2 = (g1 + 1) To numWithData

                ' Adjust the test counter.

                testNum = testNum + 1
                groupList(1) = g1
                groupList(2) = g2
                selector = 2
                ComputeUniformityStatistic(selector, groupList, groupTotals, groupAngles, rose.USValue(testNum), rose.USProb(testNum))
                selector = 2
                ComputeSubsetTests(testNum, selector, groupList, groups, rose)
            Next g2
        Next g1

        ' Compute Kuiper's test and Watson's U^2 test of uniformity.

        For grp = 1 To rose.NumGroups
            ' scaled is sized from the group's Count, so filling it relies on Count equalling the
            ' number of observations that carry this group number.
            nObs = groups(grp).Count
            groups(grp).VonMisesU2 = -1.7E+308
            groups(grp).VonMisesU2Prob = -1.7E+308
            If nObs > 0 Then
                meanDir = groups(grp).MeanDirection
                kappaVal = groups(grp).Kappa

                ' Scale the angles of the group to the unit interval.

                ReDim scaled(CInt(nObs))
                k = 0
                meanU = 0
                For obs = 1 To rose.N
                    If (grp = data(obs).Group) Then
                        k = k + 1
                        ' Dividing by a full turn in radians expresses each angle as a fraction of
                        ' the circle, so pi becomes 0.5.
                        scaled(k) = data(obs).Radian / 6.28318530717958
                        meanU = meanU + scaled(k)
                    End If
                Next obs
                ArraySorter.SortAscending(CInt(nObs), scaled)
                meanU = meanU / nObs
                maxDev = -1.7E+308
                minDev = 1.7E+308
                sumSq = 0
                For k = 1 To CInt(nObs)
                    ' maxDev and minDev are the largest deviations above and below the empirical
                    ' steps k/n. Kuiper's V combines their spread plus 1/n with the size
                    ' correction applied below.
                    dev = scaled(k) - (k / nObs)
                    If maxDev < dev Then maxDev = dev
                    If minDev > dev Then minDev = dev
                    ' Subtracting meanU centers the sum, so U squared is unaffected by rotating
                    ' all the angles; the size corrections follow after the loop.
                    dev = scaled(k) - ((k - 0.5) / nObs) - meanU + 0.5
                    sumSq = sumSq + (dev * dev)
                Next k

                ' Kuiper's V test.

                groups(grp).KuiperV = (maxDev - minDev + (1 / nObs)) * (Math.Sqrt(nObs) + 0.155 + (0.24 / Math.Sqrt(nObs)))
                groups(grp).KuiperProb = NormalDistribution.KuiperProbability(groups(grp).KuiperV)

                ' Watson's modified U^2 test.

                sumSq = sumSq + (1 / (12 * nObs))
                sumSq = (sumSq - (0.1 / nObs) + (0.1 / (nObs * nObs))) * (1 + (0.8 / nObs))
                groups(grp).WatsonU2 = sumSq
                groups(grp).WatsonU2Prob = NormalDistribution.WatsonU2Probability(sumSq)
            End If
        Next grp

        ' Compute Watson's U^2 goodness-of-fit test for the
        ' von Mises distribution.

        For grp = 1 To rose.NumGroups
            nObs = groups(grp).Count
            groups(grp).VonMisesU2 = -1.7E+308
            groups(grp).VonMisesU2Prob = -1.7E+308
            If nObs > 0 Then
                meanDir = groups(grp).MeanDirection
                kappaVal = groups(grp).Kappa

                ' Center the angles of the group on the mean direction.

                ReDim scaled(CInt(nObs))
                k = 0
                For obs = 1 To rose.N
                    If (grp = data(obs).Group) Then
                        k = k + 1
                        ' The angles are centered on the group mean so that the von Mises CDF
                        ' below can use a mean of 0 together with the group's uncorrected Kappa.
                        scaled(k) = data(obs).Radian - meanDir
                    End If
                Next obs
                ArraySorter.SortAscending(CInt(nObs), scaled)

                ' Compare the fitted distribution with the uniform scores.

                sumSq = 0
                sumCdf = 0
                For k = 1 To CInt(nObs)
                    ' The expected uniform score for rank k is (2k-1)/(2n). For n = 4 the scores
                    ' are 0.125, 0.375, 0.625 and 0.875.
                    expected = ((2 * k) - 1) / (2 * nObs)
                    selector = 0
                    zero = 0
                    dev = NormalDistribution.VonMisesCdf(selector, scaled(k), zero, kappaVal)
                    sumCdf = sumCdf + dev
                    sumSq = sumSq + ((dev - expected) * (dev - expected))
                Next k
                sumCdf = sumCdf / nObs
                groups(grp).VonMisesU2 = sumSq - (nObs * (sumCdf - 0.5) * (sumCdf - 0.5)) + (1 / (12 * nObs))
                groups(grp).VonMisesU2Prob = NormalDistribution.WatsonU2VonMisesProbability(groups(grp).VonMisesU2, kappaVal)
            End If
        Next grp

        ' Compute the test of bimodality based on the doubled angles.

        For grp = 1 To rose.NumGroups
            nObs = groups(grp).Count
            groups(grp).BimodalTest = -1.7E+308
            groups(grp).BimodalProb = -1.7E+308
            If nObs > 0 Then
                meanDir = groups(grp).MeanDirection
                kappaVal = groups(grp).Kappa
                cos2Sum = 0
                sin2Sum = 0
                For obs = 1 To rose.N
                    If (grp = data(obs).Group) Then
                        ' The doubled deviations from the mean are compared with the von Mises
                        ' moments. The a values are Bessel ratios I_p/I_0 for p from 1 to 4, and
                        ' the statistic is the sum of two squared z-scores, referred to chi-square
                        ' with 2 degrees of freedom.
                        doubled = (data(obs).Radian - meanDir) * 2
                        cos2Sum = cos2Sum + Math.Cos(doubled)
                        sin2Sum = sin2Sum + Math.Sin(doubled)
                    End If
                Next obs
                selector = 0
                i0 = NormalDistribution.BesselI(selector, kappaVal)
                If i0 <> 0 Then
                    selector = 1
                    a1 = NormalDistribution.BesselI(selector, kappaVal) / i0
                    selector = 2
                    a2 = NormalDistribution.BesselI(selector, kappaVal) / i0
                    selector = 3
                    a3 = NormalDistribution.BesselI(selector, kappaVal) / i0
                    selector = 4
                    a4 = NormalDistribution.BesselI(selector, kappaVal) / i0
                    covTerm = (((a3 + a1) / 2) - (a1 * a2))
                    varA = (((a2 + 1) / 2) - (a1 * a1))

                    ' Make sure that the variances are not zero.

                    If varA <> 0 And a2 <> 0 Then
                        varCos = ((1 + a4) / 2) - (a2 * a2) - (covTerm / varA * covTerm)
                        varSin = ((a1 - a4) / 2) - (((a1 - a3) * (a1 - a3)) / (1 - a2))
                        If varSin <> 0 And varCos <> 0 Then
                            zCos = (cos2Sum - (nObs * a2)) / Math.Sqrt(Math.Abs(varCos * nObs))
                            zSin = sin2Sum / Math.Sqrt(Math.Abs(varSin * nObs))
                            groups(grp).BimodalTest = (zCos * zCos) + (zSin * zSin)
                            groups(grp).BimodalProb = 1 - NormalDistribution.ChiSquareCdf(groups(grp).BimodalTest, 2)
                        End If
                    End If
                End If
            End If
        Next grp

        ' Compute the Rayleigh Z tests.

        For grp = 1 To rose.NumGroups
            nObs = groups(grp).Count
            groups(grp).RayleighZ = -1.7E+308
            groups(grp).RayleighZProb = -1.7E+308
            groups(grp).RayleighZ2 = -1.7E+308
            groups(grp).RayleighZ2Prob = -1.7E+308
            If nObs > 0 Then
                rBar = groups(grp).RBar

                ' Compute the Rayleigh Z test.

                groups(grp).RayleighZ = 2 * nObs * rBar * rBar
                groups(grp).RayleighZProb = 1 - NormalDistribution.ChiSquareCdf(groups(grp).RayleighZ, 2)

                ' Compute the corrected Rayleigh Z test.

                groups(grp).RayleighZ2 = (groups(grp).RayleighZ * (1 - (1 / (nObs + nObs)))) + (rBar * rBar * rBar * rBar * nObs / 2)
                groups(grp).RayleighZ2Prob = 1 - NormalDistribution.ChiSquareCdf(groups(grp).RayleighZ2, 2)
            End If
        Next grp

        ' Compute the correlations between the circular variables
        ' with the mean directions removed.

        If ((rose.NRowsAll > 0) And rose.ShowCorr) Then
            ReDim pairs(rose.NumYs, rose.NumYs)
            For row = 1 To rose.NRowsAll
                For y1 = 1 To (rose.NumYs - 1)
                    If (angleData(y1, row) <> -1.7E+308) Then
                        sinA = Math.Sin(angleData(y1, row))
                        cosA = Math.Cos(angleData(y1, row))
                        For y2 = 2 To rose.NumYs
                            If (angleData(y2, row) <> -1.7E+308) Then
                                sinB = Math.Sin(angleData(y2, row))
                                cosB = Math.Cos(angleData(y2, row))
                                With pairs(y1, y2)
                                    .Count = .Count + 1
                                    .SinX = .SinX + sinA
                                    .SinY = .SinY + sinB
                                    .CosX = .CosX + cosA
                                    .CosY = .CosY + cosB
                                End With
                            End If
                        Next y2
                    End If
                Next y1
            Next row

            ' Compute the mean angles of each pair of variables.

            For y1 = 1 To (rose.NumYs - 1)
                For y2 = 2 To rose.NumYs
                    With pairs(y1, y2)
                        If .Count >= 2 Then
                            .CosX = .CosX / .Count
                            .CosY = .CosY / .Count
                            .SinX = .SinX / .Count
                            .SinY = .SinY / .Count
                            ' Each pair's means come from that pair's own complete rows and need
                            ' at least two of them. The second pass depends on these means, so it
                            ' must run after this loop.
                            .MeanX = CDbl(MathHelper.ArcTan2(.SinX, .CosX))
                            .MeanY = CDbl(MathHelper.ArcTan2(.SinY, .CosY))
                        End If
                    End With
                Next y2
            Next y1

            ' Accumulate the products of the centered sines.

            For row = 1 To rose.NRowsAll
                For y1 = 1 To (rose.NumYs - 1)
                    If angleData(y1, row) <> -1.7E+308 Then
                        For y2 = 2 To rose.NumYs
                            With pairs(y1, y2)
                                If angleData(y2, row) <> -1.7E+308 And .Count >= 2 Then
                                    devA = Math.Sin(angleData(y1, row) - .MeanX)
                                    devB = Math.Sin(angleData(y2, row) - .MeanY)
                                    .SumXY = .SumXY + devA * devB
                                    .SumXX = .SumXX + devA * devA
                                    .SumYY = .SumYY + devB * devB
                                    .SumXXYY = .SumXXYY + devA * devA * devB * devB
                                End If
                            End With
                        Next y2
                    End If
                Next y1
            Next row

            ' Compute the correlations and their tests.

            For y1 = 1 To (rose.NumYs - 1)
                For y2 = 2 To rose.NumYs
                    With pairs(y1, y2)
                        ' The correlation is the mean product of the centered sines over the root
                        ' of the product of their mean squares. Z multiplies it by the square root
                        ' of Count times both mean squares over the mean of the squared products.
                        ' Prob is the two-sided normal probability.
                        If .Count >= 2 And .SumXXYY > 0 Then
                            .Correlation = .SumXY / Math.Sqrt(.SumXXYY)
                            .SumYY = .SumYY / .Count
                            .SumXX = .SumXX / .Count
                            .SumXXYY = .SumXXYY / .Count
                            .SumXY = .SumXY / .Count
                            .Correlation = .SumXY / Math.Sqrt(.SumYY * .SumXX)
                            devA = .SumYY * .SumXX / .SumXXYY * .Count
                            devA = Math.Sqrt(Math.Abs(devA))
                            .ZValue = devA * .Correlation
                            devB = Math.Abs(.ZValue)
                            .Prob = 2 * (1 - NormalDistribution.NormalCdf(devB))
                        Else
                            .Correlation = -1.7E+308
                            .ZValue = -1.7E+308
                            .Prob = -1.7E+308
                        End If
                    End With
                Next y2
            Next y1
        End If
    End Sub
    ''' <summary>
    ''' sinValue and cosValue are always taken from the raw angle. For the offset pair,
    ''' counterclockwise adds the offset. Clockwise subtracts the offset and negates the sine
    ''' through the sine of 2 pi minus the angle, mirroring across the horizontal axis. With
    ''' clockwise set, offset 0 and angle pi/2, sinOffset is -1 and cosOffset is about 0.
    ''' </summary>
    Public Sub ComputeSinCosPair(ByRef angle As Double, ByRef clockwise As Integer, ByRef offset As Double, ByRef sinValue As Double, ByRef cosValue As Double, ByRef sinOffset As Double, ByRef cosOffset As Double)
        ' This subroutine computes the sine and cosine of an angle and
        ' of the angle adjusted for the offset and the direction.

        Dim shifted As Double

        If clockwise = 0 Then
            sinValue = Math.Sin(angle)
            cosValue = Math.Cos(angle)
            shifted = angle + offset
            sinOffset = Math.Sin(shifted)
            cosOffset = Math.Cos(shifted)
        Else
            sinValue = Math.Sin(angle)
            cosValue = Math.Cos(angle)
            shifted = angle - offset
            sinOffset = Math.Sin(6.28318530717958 - shifted)
            cosOffset = Math.Cos(shifted)
        End If
    End Sub
End Module
End Namespace
