' Computes interval estimates for a sample and formats results for a report. It produces
' normal-theory limits and rank bounds on a Grid.NormFit, biweight location limits with optional
' bootstrap percentile bands on a Grid.Cell, and a text stem-and-leaf display.
' ComputeProbabilityInterval dispatches on IntervalType and calls FindBounds for the rank cases 5,
' 8 and 9. ComputeBootstrapInterval fills a Grid.BiweightInput and calls ComputeBiweightEstimate
' once on the data and once per resample, and that routine in turn calls MedianAbsoluteDeviation.
' Result fields hold -1.7E+308 as the unset marker that ResetEstimateResults writes and that
' skipped calculations leave in place, and data arrays are read from index 1.
Namespace Reporting
Module DistributionEstimators
    ''' <summary>
    ''' Scans rank offsets k and calls SequentialProbability.CumulativeProbability from 0 up to a
    ''' count that depends on k, stopping at the first k whose probability falls below 1 - Alpha.
    ''' ActualConfidence keeps the last probability that still met the target. BreakPoint is written
    ''' only when a probability falls short. fit is ByRef, so ComputeProbabilityInterval sees
    ''' BreakPoint after the call, and interval types other than 5, 8 and 9 change only
    ''' ActualConfidence.
    ''' </summary>
    Public Sub FindBounds(ByRef fit As Grid.NormFit)
        ' Stays at this value when the very first k already misses the target, because
        ' ActualConfidence is assigned only after a passing check.
        fit.ActualConfidence = -1.7E+308
        Dim k As Integer
        Dim target As Double
        Dim upper As Integer
        Dim prob, count As Double
        Dim last, start As Integer
        Select Case fit.IntervalType
            Case 5
                ' Case 5 trims k values from each end, so count = N - 2k; N = 10 gives upper 6 and
                ' counts 8, 6, 4, 2, 0, -2. For odd N, CInt rounds half to even, so N = 9 gives
                ' 5.5 → 6 and N = 11 gives 6.5 → 6.
                upper = CInt(fit.N / 2 + 1)
                target = 1 - fit.Alpha
                last = upper
                For k = 1 To last
                    count = fit.N - k - k
                    start = 0
                    prob = SequentialProbability.CumulativeProbability(start, count, fit.N, fit.Proportion)
                    ' could cutoff on "<", k-1 is the break point
                    If prob < target Then
                        ' A BreakPoint of 0 arises when k = 1 already misses, and
                        ' ComputeProbabilityInterval turns that into ranks of 0.
                        fit.BreakPoint = k - 1
                        Exit For
                    End If
                    fit.ActualConfidence = prob
                Next
            Case 8
                upper = fit.N
                target = 1 - fit.Alpha
                For k = 1 To upper
                    ' Case 8 trims k values from one end only, so count = N - k; N = 20 and k = 3
                    ' give count 17.
                    count = fit.N - k
                    start = 0
                    prob = SequentialProbability.CumulativeProbability(start, count, fit.N, fit.Proportion)
                    ' could cutoff on "<"
                    If prob < target Then
                        fit.BreakPoint = k - 1
                        Exit For
                    End If
                    fit.ActualConfidence = prob
                Next
            Case 9
                upper = fit.N
                target = 1 - fit.Alpha
                ' Case 9 walks k downward from N with count = k - 1 and records the failing k
                ' itself rather than k - 1; N = 20 failing first at k = 17 gives BreakPoint 17,
                ' which becomes UpperRank.
                For k = upper To 1 Step -1
                    count = k - 1
                    start = 0
                    prob = SequentialProbability.CumulativeProbability(start, count, fit.N, fit.Proportion)
                    ' could cutoff on "<"
                    If prob < target Then
                        fit.BreakPoint = k
                        Exit For
                    End If
                    fit.ActualConfidence = prob
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Fills the limits or ranks of fit for its IntervalType from z, the normal quantile of
    ''' Proportion, then sets Percentile = Mean + z * Sigma. Types 1–3, 6 and 7 take a noncentral t
    ''' quantile with df = N - 1 and noncentrality z * sqrt(N), divided by sqrt(N), as a multiplier
    ''' of Sigma. Type 4 uses a chi-square based factor, and types 5, 8 and 9 produce ranks through
    ''' FindBounds instead of limits.
    ''' </summary>
    Public Sub ComputeProbabilityInterval(ByRef fit As Grid.NormFit)
        ' Both limits start unset, so the types that set only one limit, and the early exits
        ' below, leave the other limit marked unset.
        fit.LowerLimit = -1.7E+308
        fit.UpperLimit = -1.7E+308
        ' Requires 0 < Proportion < 1, N >= 2 and 0 < Alpha < 0.5; otherwise both limits stay
        ' unset and Percentile is not written. A negative Sigma exits the same way, while Sigma =
        ' 0 is accepted and collapses every limit onto Mean.
        If fit.Proportion <= 0 Or fit.Proportion >= 1 Or fit.N <= 1 Or fit.Alpha <= 0 Or fit.Alpha >= 0.5 Then
            Exit Sub
        End If
        If fit.Sigma < 0 Then
            Exit Sub
        End If
        Dim chiValue, factor, lowerQuantile, upperQuantile, normalPart, ratio, df, rootN, shift As Double
        Dim z As Double = NormalDistribution.ComputeNormalQuantile(fit.Proportion)
        rootN = Math.Sqrt(fit.N)
        ' Noncentrality of the t distribution; N = 16 gives rootN 4 and a shift of 4z.
        shift = z * rootN
        df = fit.N - 1
        Select Case fit.IntervalType
            Case 1
                ' Dividing the t quantile by rootN turns it into a multiplier of Sigma, so the
                ' limit is Mean + multiplier * Sigma; the lower limit uses the Alpha / 2 quantile.
                lowerQuantile = NormalDistribution.NoncentralTQuantile(fit.Alpha / 2, df, shift) / rootN
                fit.LowerLimit = fit.Mean + lowerQuantile * fit.Sigma
            Case 2
                ' Uses the 1 - Alpha / 2 quantile, mirroring case 1; case 3 computes both limits.
                upperQuantile = NormalDistribution.NoncentralTQuantile(1 - fit.Alpha / 2, df, shift) / rootN
                fit.UpperLimit = fit.Mean + upperQuantile * fit.Sigma
            Case 3
                lowerQuantile = NormalDistribution.NoncentralTQuantile(fit.Alpha / 2, df, shift) / rootN
                fit.LowerLimit = fit.Mean + lowerQuantile * fit.Sigma
                upperQuantile = NormalDistribution.NoncentralTQuantile(1 - fit.Alpha / 2, df, shift) / rootN
                fit.UpperLimit = fit.Mean + upperQuantile * fit.Sigma
            Case 4
                If fit.N > 1 Then
                    ' The factor is |normal quantile at (1 + Proportion) / 2| * sqrt(1 + 1/N) *
                    ' sqrt(df / chi-square quantile at Alpha). It is then multiplied by sqrt(1 +
                    ' (N - 3 - chi) / (2(N + 1)^2)), giving the symmetric interval Mean ± factor *
                    ' Sigma.
                    chiValue = NormalDistribution.ChiSquareQuantile(fit.Alpha, df)
                    normalPart = Math.Abs(NormalDistribution.ComputeNormalQuantile((1 + fit.Proportion) / 2)) * Math.Sqrt(1 + 1 / fit.N)
                    ratio = Math.Sqrt(df / chiValue)
                    factor = normalPart * ratio
                    factor = factor * Math.Sqrt(1 + (fit.N - 3 - chiValue) / (2 * (fit.N + 1) * (fit.N + 1)))
                    fit.LowerLimit = fit.Mean - factor * fit.Sigma
                    fit.UpperLimit = fit.Mean + factor * fit.Sigma
                Else
                    fit.LowerLimit = -1.7E+308
                    fit.UpperLimit = -1.7E+308
                End If
            Case 5
                FindBounds(fit)
                ' BreakPoint b gives ranks b and N - b + 1, symmetric about the middle; N = 20 and
                ' b = 6 give LowerRank 6 and UpperRank 15.
                If fit.BreakPoint = 0 Then
                    fit.LowerRank = 0
                    fit.UpperRank = 0
                Else
                    fit.LowerRank = fit.BreakPoint
                    fit.UpperRank = fit.N - fit.BreakPoint + 1
                End If
            Case 6
                ' Cases 6 and 7 are one-sided and use the whole Alpha in the 1 - Alpha quantile;
                ' case 6 subtracts the multiplier for a lower limit and case 7 adds it for an
                ' upper one.
                factor = NormalDistribution.NoncentralTQuantile(1 - fit.Alpha, df, shift) / rootN
                fit.LowerLimit = fit.Mean - factor * fit.Sigma
            Case 7
                factor = NormalDistribution.NoncentralTQuantile(1 - fit.Alpha, df, shift) / rootN
                fit.UpperLimit = fit.Mean + factor * fit.Sigma
            Case 8
                FindBounds(fit)
                ' One-sided rank cases: case 8 stores BreakPoint as LowerRank and case 9 stores it
                ' as UpperRank, each 0 when FindBounds produced 0.
                If fit.BreakPoint = 0 Then
                    fit.LowerRank = 0
                Else
                    fit.LowerRank = fit.BreakPoint
                End If
            Case 9
                FindBounds(fit)
                If fit.BreakPoint = 0 Then
                    fit.UpperRank = 0
                Else
                    fit.UpperRank = fit.BreakPoint
                End If
        End Select
        ' Written for every IntervalType that passes the input checks, including the rank cases
        ' and types outside 1 to 9.
        fit.Percentile = fit.Mean + z * fit.Sigma
    End Sub

    ''' <summary>
    ''' Builds a heading from messages(index) by appending each non-empty value, preceded by a
    ''' separator string from StringTable. The text is returned through the ByRef message whether or
    ''' not it is printed.
    ''' </summary>
    Public Sub BuildMessage(ByRef index As Integer, ByRef printFlag As Integer, ByRef message As String, ByRef messages() As String, ByRef firstValue As String, ByRef secondValue As String, ByRef headingType As ReportTypes.HeType)
        message = messages(index)
        If Len(firstValue) > 0 Then
            message = message + StringTable.GetString(325985) + firstValue
        End If
        ' Comparing with "" is true only for non-empty text, so this matches the Len test above.
        If secondValue > "" Then
            message = message + StringTable.GetString(926351) + secondValue
        End If
        ' Only a printFlag of 0 sends the heading to ReportPrinter.WriteSectionTitle.
        If printFlag = 0 Then
            ReportPrinter.WriteSectionTitle(message, 0, headingType)
        End If
    End Sub

    ''' <summary>
    ''' Returns a Grid.Cell to its unset state before new estimates are computed. Most results
    ''' become -1.7E+308, while Result04, Result38, Result39, Result40, Iterations and each sample
    ''' Count become 0.
    ''' </summary>
    Public Sub ResetEstimateResults(ByRef results As Grid.Cell)
        ' Replaces any earlier sample array with a fresh one of seven elements, indexes 0 to 6,
        ' matching the loop below.
        results.Samples = New CategoryModels.SampleCell(6) {}
        results.Result01 = -1.7E+308
        results.Result02 = -1.7E+308
        results.Result03 = -1.7E+308
        results.Result04 = 0.0
        results.Result05 = -1.7E+308
        results.Result06 = -1.7E+308
        results.Result07 = -1.7E+308
        results.Result08 = -1.7E+308
        results.Result09 = -1.7E+308
        results.Result10 = -1.7E+308
        results.Result11 = -1.7E+308
        results.Result12 = -1.7E+308
        results.Result13 = -1.7E+308
        results.Result14 = -1.7E+308
        results.Result15 = -1.7E+308
        results.Result16 = -1.7E+308
        results.Result17 = -1.7E+308
        results.Result18 = -1.7E+308
        results.Result19 = -1.7E+308
        results.Result20 = -1.7E+308
        results.Result21 = -1.7E+308
        results.Result22 = -1.7E+308
        results.Result23 = -1.7E+308
        results.Result24 = -1.7E+308
        results.Result25 = -1.7E+308
        results.Result26 = -1.7E+308
        results.Result27 = -1.7E+308
        results.Result28 = -1.7E+308
        results.Result29 = -1.7E+308
        results.Result30 = -1.7E+308
        results.Result31 = -1.7E+308
        results.Result32 = -1.7E+308
        results.Result33 = -1.7E+308
        results.Center = -1.7E+308
        results.Result34 = -1.7E+308
        results.Mean = -1.7E+308
        results.Result35 = -1.7E+308
        results.Result36 = -1.7E+308
        results.Result37 = -1.7E+308
        results.Result38 = 0.0
        results.Result39 = 0
        results.Result40 = 0.0
        results.Result41 = -1.7E+308
        results.Result42 = -1.7E+308
        results.Result43 = -1.7E+308
        results.Result44 = -1.7E+308
        results.Result45 = -1.7E+308
        results.StandardDeviation = -1.7E+308
        results.Result46 = -1.7E+308
        results.Result47 = -1.7E+308
        results.Result48 = -1.7E+308
        results.Result49 = -1.7E+308
        results.Result50 = -1.7E+308
        results.Result51 = -1.7E+308
        results.Result52 = -1.7E+308
        Dim k As Integer
        For k = 0 To 6
            results.Samples(k).Mean = -1.7E+308
            results.Samples(k).StdDev = -1.7E+308
            results.Samples(k).Count = 0.0
        Next
        results.Result53 = -1.7E+308
        results.Result54 = -1.7E+308
        results.Result55 = -1.7E+308
        results.Result56 = -1.7E+308
        results.Result57 = -1.7E+308
        results.Result58 = -1.7E+308
        results.Result59 = -1.7E+308
        results.Result60 = -1.7E+308
        results.Result61 = -1.7E+308
        results.Result62 = -1.7E+308
        results.Result63 = -1.7E+308
        results.Result64 = -1.7E+308
        results.Result65 = -1.7E+308
        results.Result66 = -1.7E+308
        results.Result67 = -1.7E+308
        results.Result68 = -1.7E+308
        results.Result69 = -1.7E+308
        results.Result70 = -1.7E+308
        results.BiweightLower = -1.7E+308
        results.LowerLimitLow = -1.7E+308
        results.LowerLimitHigh = -1.7E+308
        results.BiweightUpper = -1.7E+308
        results.UpperLimitLow = -1.7E+308
        results.UpperLimitHigh = -1.7E+308
        results.LowerProbability = -1.7E+308
        results.UpperProbability = -1.7E+308
        results.ConfidenceLevel = -1.7E+308
        results.Iterations = 0
        results.PercentChange = -1.7E+308
    End Sub

    ''' <summary>
    ''' Computes a biweight location estimate and limits for values(1..N) and writes Iterations,
    ''' PercentChange, BiweightLower and BiweightUpper into input. It first takes spreads about the
    ''' starting center, then iterates a weighted mean until it converges, and finally recomputes
    ''' the location spread about the final estimate. That spread is combined with the scale spread.
    ''' input is ByRef, so the caller reads the outputs from the same structure it filled.
    ''' </summary>
    Public Sub ComputeBiweightEstimate(ByVal values() As Double, ByRef input As Grid.BiweightInput)
        Dim standardized, locationDenominator, scaleDenominator, finalDenominator, weightBase, mad, center As Double
        ' RecomputeCenter = 0 uses the caller's Center. Any other value takes the center from
        ' DataTypeComparer.FindMedian on the current values, as the bootstrap resamples do.
        If input.RecomputeCenter = 0 Then
            center = input.Center
        Else
            center = DataTypeComparer.FindMedian(input.N, values)
        End If
        Dim locationNumerator, scaleNumerator, finalNumerator As Double
        Dim pass As Integer
        Dim scale, locationSpread, scaleSpread, combinedSpread, finalSpread As Double
        Dim estimate As Double = center
        mad = MedianAbsoluteDeviation(input.N, center, values)
        ' The MAD divided by MadDivisor serves as the scale for the standardized residuals below.
        scale = mad / input.MadDivisor
        locationDenominator = 0.0
        locationNumerator = 0.0
        scaleDenominator = 0.0
        scaleNumerator = 0.0
        Dim previous, u, uLocation, uSquared, oneMinus, uScale, vSquared, oneMinusV, variance, weight As Double
        Dim row, iteration As Integer
        Dim percentChange, bandwidth, weightSum, weightedSum As Double
        Dim row2, row3 As Integer
        ' One pass accumulates two sets of sums over the same standardized residuals, one with
        ' LocationTuning and one with ScaleTuning. A point counts only while its scaled residual
        ' lies within ±1; a residual of 3 counts with tuning 4 (u = 0.75) but not with tuning 2 (u
        ' = 1.5).
        For row = 1 To input.N
            standardized = (values(row) - center) / scale
            uLocation = standardized / input.LocationTuning
            If Math.Abs(uLocation) <= 1 Then
                uSquared = uLocation * uLocation
                oneMinus = 1 - uSquared
                locationNumerator += uSquared * oneMinus ^ 4
                locationDenominator += oneMinus * (1 - 5 * uSquared)
            End If
            uScale = standardized / input.ScaleTuning
            If Math.Abs(uScale) <= 1 Then
                vSquared = uScale * uScale
                oneMinusV = 1 - vSquared
                scaleNumerator += vSquared * oneMinusV ^ 4
                scaleDenominator += oneMinusV * (1 - 5 * vSquared)
            End If
        Next
        locationNumerator *= input.SampleSize
        ' The denominator is multiplied by itself minus one, floored at 1, so a sum of 0.5 stays
        ' 0.5 while a sum of 6 becomes 30. The spread is then tuning * scale * sqrt(numerator /
        ' denominator).
        locationDenominator *= MathHelper.Max(1, locationDenominator - 1)
        locationSpread = input.LocationTuning * scale * Math.Sqrt(locationNumerator / locationDenominator)
        scaleNumerator *= input.SampleSize
        scaleDenominator *= MathHelper.Max(1, scaleDenominator - 1)
        scaleSpread = input.ScaleTuning * scale * Math.Sqrt(scaleNumerator / scaleDenominator)
        pass = 0
        pass = pass + 1
        ' Iterations is reset here and counts every pass, including the pass that meets the
        ' tolerance.
        input.Iterations = 0
        For iteration = 1 To input.MaxIterations
            input.Iterations = input.Iterations + 1
            previous = estimate
            ' The bandwidth depends only on mad, so it is the same on every pass; a zero or
            ' negative value falls back to 1.
            bandwidth = input.LocationTuning * mad / input.MadDivisor
            If bandwidth <= 0 Then
                bandwidth = 1
            End If
            weightSum = 0.0
            weightedSum = 0.0
            For row2 = 1 To input.N
                u = (values(row2) - estimate) / bandwidth
                ' Weight is (1 - u^2)^2 inside the bandwidth and 0 outside; u = 0.5 gives 0.5625.
                If Math.Abs(u) <= 1 Then
                    weightBase = 1 - u * u
                    weight = weightBase * weightBase
                Else
                    weight = 0.0
                End If
                weightSum += weight
                weightedSum += weight * values(row2)
            Next
            ' If every point lies outside the bandwidth, the estimate carries over unchanged to
            ' the next pass.
            If weightSum > 0 Then
                estimate = weightedSum / weightSum
            Else
                estimate = estimate
            End If
            ' percentChange is the relative change in percent; a previous value of 10 and a new
            ' value of 10.05 give 0.5. When the previous estimate is exactly 0, or both estimates
            ' are within ReportSettings.Epsilon of 0, it falls back to 100 * |estimate|.
            If Math.Abs(estimate) > ReportSettings.Epsilon Then
                If Math.Abs(previous) <> 0 Then
                    percentChange = 100 * Math.Abs(estimate / previous - 1)
                Else
                    percentChange = 100 * Math.Abs(estimate)
                End If
            ElseIf Math.Abs(previous) > ReportSettings.Epsilon Then
                percentChange = 100 * Math.Abs(estimate / previous - 1)
            Else
                percentChange = 100 * Math.Abs(estimate)
            End If
            input.PercentChange = percentChange
            ' Leaves the loop once the change drops below Tolerance; otherwise it runs
            ' MaxIterations passes and keeps the last estimate.
            If percentChange < input.Tolerance Then
                Exit For
            End If
        Next
        finalNumerator = 0.0
        finalDenominator = 0.0
        For row3 = 1 To input.N
            ' Residuals about the converged estimate are scaled by LocationTuning * locationSpread
            ' rather than by the MAD scale used in the first pass.
            uLocation = (values(row3) - estimate) / (input.LocationTuning * locationSpread)
            If Math.Abs(uLocation) <= 1 Then
                uSquared = uLocation * uLocation
                oneMinus = 1 - uSquared
                finalNumerator += uSquared * oneMinus ^ 4
                finalDenominator += oneMinus * (1 - 5 * uSquared)
            End If
        Next
        finalDenominator *= MathHelper.Max(1, finalDenominator - 1)
        finalSpread = input.LocationTuning * locationSpread * Math.Sqrt(finalNumerator / finalDenominator)
        ' The two spreads add in quadrature; spreads of 3 and 4 combine to 5.
        variance = finalSpread * finalSpread + scaleSpread * scaleSpread
        combinedSpread = Math.Sqrt(variance)
        ' Both limits add their critical value, so the lower limit lies below the estimate only
        ' when LowerCritical is negative.
        input.BiweightLower = estimate + input.LowerCritical * combinedSpread
        input.BiweightUpper = estimate + input.UpperCritical * combinedSpread
    End Sub

    ''' <summary>
    ''' Fills the biweight limits of results from values(1..n). When BootstrapEnabled is non-zero,
    ''' it also fills percentile bands for each limit from BootstrapSamples resamples. Fewer than 5
    ''' values leave results untouched. The scale tuning is derived from ConfidenceLevel unless
    ''' TuningFixed is non-zero, and it is written back to results.
    ''' </summary>
    Public Sub ComputeBootstrapInterval(ByVal n As Integer, ByVal values() As Double, ByRef results As Grid.Cell)
        If n < 5 Then
            Exit Sub
        End If
        Dim tuning, df As Double
        Dim biweight As Grid.BiweightInput
        Dim level1, level2 As Double
        If results.TuningFixed = 0 Then
            Select Case results.TailType
                Case 0
                    ' Inside the accepted range the tuning is 1 / (0.581734 - 0.607227 * level),
                    ' and outside it is 205.4. A ConfidenceLevel of 0.9 gives 1 / 0.0352297 ≈
                    ' 28.39.
                    If 0.5 <= results.ConfidenceLevel And results.ConfidenceLevel <= 0.95 Then
                        tuning = 0.581734 - 0.607227 * results.ConfidenceLevel
                        tuning = 1 / tuning
                    Else
                        tuning = 205.4
                    End If
                Case 1
                    If 0.75 <= results.ConfidenceLevel And results.ConfidenceLevel <= 0.975 Then
                        ' Here the level is first mapped to 2 * ConfidenceLevel - 1, so 0.95
                        ' becomes 0.9 and yields the same ≈ 28.39 as case 0 at 0.9. The accepted
                        ' range 0.75 to 0.975 maps onto 0.5 to 0.95.
                        level1 = 2 * results.ConfidenceLevel - 1
                        tuning = 0.581734 - 0.607227 * level1
                        tuning = 1 / tuning
                    Else
                        tuning = 205.4
                    End If
                ' Any other TailType uses the same mapping as TailType 1.
                Case Else
                    If 0.75 <= results.ConfidenceLevel And results.ConfidenceLevel <= 0.975 Then
                        level2 = 2 * results.ConfidenceLevel - 1
                        tuning = 0.581734 - 0.607227 * level2
                        tuning = 1 / tuning
                    Else
                        tuning = 205.4
                    End If
            End Select
            results.ScaleTuning = tuning
        Else
            tuning = results.ScaleTuning
        End If
        biweight.SampleSize = n
        df = biweight.SampleSize - 1
        biweight.N = n
        biweight.LocationTuning = results.LocationTuning
        biweight.ScaleTuning = tuning
        ' Critical values are t quantiles at the caller's lower and upper probabilities with df =
        ' n - 1, and they are reused unchanged for every resample.
        biweight.LowerCritical = NormalDistribution.TQuantile(results.LowerProbability, df)
        biweight.UpperCritical = NormalDistribution.TQuantile(results.UpperProbability, df)
        biweight.MaxIterations = results.MaxIterations
        biweight.Tolerance = results.Tolerance
        biweight.MadDivisor = results.MadDivisor
        ' The main estimate starts from the stored Median instead of recomputing a center.
        biweight.Center = results.Median
        biweight.RecomputeCenter = 0
        ComputeBiweightEstimate(values, biweight)
        results.BiweightLower = biweight.BiweightLower
        results.BiweightUpper = biweight.BiweightUpper
        Dim lowerLimits(), upperLimits() As Double
        Dim alphaHalf As Double
        Dim sampleCount As Integer
        If results.BootstrapEnabled <> 0 Then
            ' Both arrays hold BootstrapSamples + 1 elements and are filled from index 1, leaving
            ' element 0 unused.
            ReDim lowerLimits(results.BootstrapSamples)
            ReDim upperLimits(results.BootstrapSamples)
            ' From here on, each resample gets its own center from FindMedian, since its values
            ' differ from the stored Median.
            biweight.RecomputeCenter = 1
            Dim sampleIndex As Integer
            Dim resample() As Double
            Dim picks() As Integer
            Dim k As Integer
            For sampleIndex = 1 To results.BootstrapSamples
                ReDim picks(n)
                ' picks(1..n) are used as indexes into values, so each resample has n values drawn
                ' from the data. The resample passes through ArraySorter.Sort before it is
                ' estimated.
                ProgressReporter.DrawSample(n, picks)
                ReDim resample(n)
                For k = 1 To n
                    resample(k) = values(picks(k))
                Next
                ArraySorter.Sort(n, resample)
                ' sampleCount ends equal to BootstrapSamples and is the count given to the
                ' percentile routine.
                sampleCount = sampleCount + 1
                ComputeBiweightEstimate(resample, biweight)
                lowerLimits(sampleIndex) = biweight.BiweightLower
                upperLimits(sampleIndex) = biweight.BiweightUpper
            Next
            ' Each limit's bootstrap distribution is sorted and read at alphaHalf and 1 -
            ' alphaHalf; a BootstrapAlpha of 0.1 reads the 0.05 and 0.95 points.
            alphaHalf = results.BootstrapAlpha / 2
            ArraySorter.Sort(results.BootstrapSamples, lowerLimits)
            ArraySorter.Sort(results.BootstrapSamples, upperLimits)
            results.LowerLimitLow = Medians.PercentileValue(results.PercentileMethod, alphaHalf, sampleCount, lowerLimits)
            results.LowerLimitHigh = Medians.PercentileValue(results.PercentileMethod, 1 - alphaHalf, sampleCount, lowerLimits)
            results.UpperLimitLow = Medians.PercentileValue(results.PercentileMethod, alphaHalf, sampleCount, upperLimits)
            results.UpperLimitHigh = Medians.PercentileValue(results.PercentileMethod, 1 - alphaHalf, sampleCount, upperLimits)
        End If
    End Sub

    ''' <summary>
    ''' Returns the median of |values(k) - center| for k = 1..n. Odd n takes the middle sorted
    ''' deviation, while even n averages the two middle ones; n = 4 averages deviations 2 and 3. The
    ''' clamps keep indexes within range, and n = 0 reads element 0, which is 0, and so returns 0.
    ''' </summary>
    Public Function MedianAbsoluteDeviation(ByVal n As Integer, ByVal center As Double, ByVal values() As Double) As Double
        Dim deviations(n) As Double
        Dim result As Double
        Dim k, middle, low, high As Integer
        Dim lowValue, highValue As Double
        For k = 1 To n
            deviations(k) = Math.Abs(values(k) - center)
        Next
        ArraySorter.Sort(n, deviations)
        result = 0.0
        If MathHelper.IsOdd(n) <> 0 Then
            ' For odd n, (n + 1) / 2 is whole, so CInt does no rounding; n = 7 gives 4.
            middle = CInt((n + 1) / 2)
            If middle < 1 Then
                middle = 1
            End If
            If middle > n Then
                middle = n
            End If
            result = deviations(middle)
        Else
            low = CInt(n / 2)
            If low < 1 Then
                low = 1
            End If
            If low > n Then
                low = n
            End If
            high = low + 1
            If high > n Then
                high = n
            End If
            lowValue = deviations(low)
            highValue = deviations(high)
            result = (lowValue + highValue) / 2
        End If
        Return result
    End Function

    ''' <summary>
    ''' Expands value/frequency pairs into one array from index 1, where each values(row) appears
    ''' CInt(frequencies(row)) times. Values 3 and 7 with frequencies 2 and 1 and a total of 3 give
    ''' 3, 3, 7. The routine does nothing once done is 1, and it sets done to 1 after expanding.
    ''' </summary>
    Public Sub ExpandFrequencies(ByRef count As Integer, ByRef total As Double, ByRef expandedCount As Integer, ByRef mode As Integer, ByRef values() As Double, ByRef frequencies() As Double, ByRef expanded() As Double, ByRef done As Integer)
        ' Also skipped when there are no pairs or when total lies outside 1 to 2,000,000, leaving
        ' expanded and expandedCount as they were.
        If done = 1 Or count < 1 Or total < 1 Or total > 2000000.0 Then
            Exit Sub
        End If
        ' CInt rounds half to even, so a total of 2.5 gives 2 slots. The rounded frequencies must
        ' add up to at most this count, because position indexes expanded directly.
        expandedCount = CInt(total)
        ReDim expanded(expandedCount)
        Dim repeats, k As Integer
        Dim position As Integer = 0
        Dim row As Integer
        Dim value As Double
        For row = 1 To count
            repeats = CInt(frequencies(row))
            value = values(row)
            For k = 1 To repeats
                position = position + 1
                expanded(position) = value
            Next
        Next
        done = 1
    End Sub

    ''' <summary>
    ''' Truncates toward zero after enlarging the magnitude by the factor 1 + tolerance, so a value
    ''' a hair under a whole number still reaches it. With tolerance 0.000001, 2.9999999 becomes 3
    ''' and -2.7 becomes -2. The ByRef arguments are not modified.
    ''' </summary>
    Public Function TruncateWithTolerance(ByRef value As Double, ByRef tolerance As Double) As Double
        Dim result As Double = Int((1 + tolerance) * Math.Abs(value)) * Math.Sign(value)
        TruncateWithTolerance = result
    End Function

    ''' <summary>
    ''' Returns the square root of (sumSquares - sum^2 + count^2 * weight * mean^2 - 2 * count *
    ''' mean * crossSum) / divisor. A negative variance is clamped to 0, and a divisor of 0 or below
    ''' gives 0.
    ''' </summary>
    Public Function ComputeStandardError(ByRef divisor As Double, ByRef count As Integer, ByRef sumSquares As Double, ByRef sum As Double, ByRef weight As Double, ByRef mean As Double, ByRef crossSum As Double) As Double
        Dim countValue, variance As Double
        If divisor > 0 Then
            countValue = count
            variance = (sumSquares - sum * sum + countValue * countValue * weight * mean * mean - 2 * countValue * mean * crossSum) / divisor
            If variance < 0 Then
                variance = 0.0
            End If
        Else
            variance = 0.0
        End If
        ComputeStandardError = Math.Sqrt(Math.Abs(variance))
    End Function

    ''' <summary>
    ''' Builds a stem-and-leaf display as rows of depth, stem and leaf text, with a heading in
    ''' rows(1). Fences at 1.5 hinge spreads send outside values to separate low and high rows. The
    ''' values inside the fences set the line budget, the step and the stems. values(1..valueCount)
    ''' are used by position without sorting, so they are expected in ascending order.
    ''' </summary>
    Public Sub BuildStemAndLeafReport(ByRef valueCount As Integer, ByRef values() As Double, ByRef labels() As String, ByRef lineCount As Integer, ByRef rows() As Factors.FactorRow)
        Dim extraLines As Integer
        Dim text As String
        Dim stemValue As Double
        Dim lineLimit As Integer
        Dim tolerance As Double
        Dim halfStems, k, idx, stemIndex, overflow, hingeIndex As Integer
        Dim hingeDepth As Single
        Dim position, startPos As Integer
        Dim lastStem, lowerValue, lowerFence As Double
        Dim spare, blank As String
        Dim indent, lowIndex As Integer
        Dim lowValue, unitStep, width As Double
        Dim widthText As String
        Dim widthNext As Double
        Dim nextText As String
        Dim stepMultiple, highAdjusted As Double
        Dim pastMedian As Integer
        Dim lowAdjusted As Double
        Dim negativeStart As Integer
        Dim stepSize As Double
        Dim count As Integer = valueCount
        ' Display rows start after index 2. With at most 20 stems the display uses at most 27
        ' rows, well within the 201 allocated. Fewer than 3 values exit here with rows still
        ' empty.
        lineCount = 2
        ReDim rows(200)
        If count < 3 Then
            Exit Sub
        End If
        rows(1).Depth = StringTable.GetString(816303)
        Dim steps(4) As Integer
        Dim rowCount As Integer
        Dim rawStep As Double
        Dim stemCount, leafCount, exponent, depth As Integer
        Dim unitText As String
        Dim upperHinge, upperFence As Double
        Dim lineWidth, margin, maxLeaves As Integer
        Dim stem As Double
        Dim stemWidth As Integer
        Dim stemLabel As Double
        Dim lineText As String
        Dim unit As Double
        Dim unitValue As String
        Dim highIndex As Integer
        Dim highValue, rounded, lowRounded, scaled As Double
        Dim sorted(count + 3) As Double
        tolerance = 0.000001
        indent = 0
        ' Leaves start 11 characters in on a 65-character line, so maxLeaves is 53.
        lineWidth = 65
        steps(1) = 1
        steps(2) = 2
        steps(3) = 5
        steps(4) = 10
        margin = indent + 11
        maxLeaves = lineWidth - margin - 1
        hingeIndex = count + 3
        Dim zeroIndex As Integer
        For k = 1 To count
            sorted(k) = values(k)
        Next
        ' Hinge depth is Int((count + 1) / 2 + 1) / 2; a count of 10 gives 3 and a count of 12
        ' gives 3.5.
        hingeDepth = Int((count + 1) / 2.0F + 1.0F) / 2.0F
        position = CInt(Int(hingeDepth))
        ' At depth 3.5 the lower hinge averages the values at positions 3 and 4; at a whole depth
        ' both indexes are equal and it is a single value.
        lowerValue = (sorted(CInt(Int(hingeDepth))) + sorted(CInt(Int(hingeDepth + 0.5)))) / 2
        ' A half depth rounds up, so depth 3.5 gives 4. That differs from position 3, so the
        ' upper hinge is averaged too.
        hingeIndex = CInt(Int(hingeDepth + 0.5))
        upperHinge = sorted(count - position + 1)
        If position <> hingeIndex Then
            upperHinge = (upperHinge + sorted(count - position)) / 2
        End If
        ' Fences lie 1.5 hinge spreads beyond each hinge; hinges of 10 and 20 give fences of -5
        ' and 35.
        lowerFence = lowerValue - 1.5 * (upperHinge - lowerValue)
        upperFence = upperHinge + 1.5 * (upperHinge - lowerValue)
        lowIndex = position
        ' Finds the lowest value at or above the lower fence among the first position values, and
        ' setting k past the end stops the loop. If no value qualifies, lowIndex stays at the
        ' hinge position.
        For k = 1 To position
            If lowerFence <= sorted(k) Then
                lowIndex = k
                k = position + 1
            End If
        Next
        highIndex = count - position + 1
        ' Mirrors the low search from the top, finding the highest value at or under the upper
        ' fence and stopping by setting k to -1.
        For k = count To count - position + 1 Step -1
            If upperFence >= sorted(k) Then
                highIndex = k
                k = -1
            End If
        Next
        lowValue = sorted(lowIndex)
        highValue = sorted(highIndex)
        ' When the fences leave a single distinct value, the whole range is used instead, so there
        ' are no outlier rows.
        If lowValue = highValue Then
            highIndex = count
            lowIndex = 1
            lowValue = sorted(1)
            highValue = sorted(count)
        End If
        scaled = highIndex - lowIndex + 1
        ' lineLimit is 10 times MathHelper.CommonLog of the number of values inside the fences,
        ' truncated and capped at 20. The sign term adds tolerance only when the argument is 0.
        scaled = 10 * MathHelper.CommonLog(Math.Abs(scaled) + (1 - Math.Abs(Math.Sign(scaled))) * tolerance)
        lineLimit = CInt(TruncateWithTolerance(scaled, tolerance))
        If lineLimit > 20 Then
            lineLimit = 20
        End If
        lowAdjusted = lowValue
        highAdjusted = highValue
        rawStep = (highAdjusted - lowAdjusted) / lineLimit
        ' A zero range has no stems; only one message row is written, three rows further on.
        If rawStep <= 0 Then
            lineCount = lineCount + 3
            rows(lineCount).Depth = StringTable.GetString(1336712)
        Else
            ' exponent is the truncated log of rawStep and unit is 10 to that power. The smallest
            ' of 1, 2, 5 or 10 that is at least rawStep / unit starts the search, and 10 is kept
            ' when none matches.
            scaled = MathHelper.CommonLog(Math.Abs(rawStep) + (1 - Math.Abs(Math.Sign(rawStep))) * tolerance)
            exponent = CInt(Int(scaled + tolerance))
            unit = 10 ^ exponent
            stepMultiple = rawStep / unit
            k = 4
            For idx = 1 To 4
                If stepMultiple <= steps(idx) Then
                    k = idx
                    Exit For
                End If
            Next
            stemCount = lineLimit + 1
            ' Widens the step through 1, 2, 5 and 10, then moves to the next power of ten, until
            ' the stems fit. Data from 12 to 87 with lineLimit 15 give rawStep 5 and unit 1. Step
            ' 5 needs 17 - 2 + 1 = 16 stems, so step 10 is tried and needs 8 - 1 + 1 = 8.
            Do While stemCount > lineLimit
                stepMultiple = steps(k)
                stepSize = stepMultiple * unit
                rounded = highAdjusted / stepSize
                lowRounded = lowAdjusted / stepSize
                rounded = TruncateWithTolerance(rounded, tolerance)
                lowRounded = TruncateWithTolerance(lowRounded, tolerance)
                stemCount = CInt(rounded - lowRounded + 1)
                ' Adds a stem when the range crosses zero or the high end is 0, because truncation
                ' toward zero sends small values of both signs to the same 0 and they need
                ' separate stems.
                If (highAdjusted = 0 Or highAdjusted * (lowAdjusted / unit) < 0) AndAlso lineLimit <> 1 Then
                    stemCount = stemCount + 1
                End If
                If stemCount > lineLimit Then
                    k = k + 1
                    If k > 4 Then
                        k = 1
                        unit = unit * 10
                        exponent = exponent + 1
                    End If
                End If
            Loop
            ' The three spare slots after the data count values that truncate to 0, by sign:
            ' negative at count + 1, exact zero at count + 2 and positive at count + 3. Each data
            ' value is then replaced by its truncated value in units, so 12.7 with unit 1 becomes
            ' 12.
            sorted(count + 1) = 0.0
            sorted(count + 2) = 0.0
            sorted(count + 3) = 0.0
            zeroIndex = count + 2
            For k = 1 To count
                rounded = TruncateWithTolerance(sorted(k) / unit, tolerance)
                If rounded = 0 Then
                    sorted(zeroIndex + Math.Sign(sorted(k))) = sorted(zeroIndex + Math.Sign(sorted(k))) + 1
                End If
                sorted(k) = rounded
            Next
            lowAdjusted = sorted(lowIndex)
            highAdjusted = sorted(highIndex)
            unitStep = stepMultiple
            lineText = StringTable.GetString(1336751) + CStr(unit) + StringTable.GetString(1336764)
            ' Builds the unit note. Units of 1 or more print trunc(12 * unit), 0.1 has its own
            ' text, and smaller units repeat a piece |exponent| - 2 times.
            If unit >= 1 Then
                rounded = TruncateWithTolerance(12 * unit, tolerance)
                unitValue = CStr(rounded)
            ElseIf unit = 0.1 Then
                unitValue = StringTable.GetString(733622)
            Else
                unitValue = StringTable.GetString(248804)
                If Math.Abs(exponent) > 2 Then
                    For k = 1 To Math.Abs(exponent) - 2
                        unitValue += StringTable.GetString(5586)
                    Next
                End If
                unitValue += StringTable.GetString(93776)
            End If
            unitText = lineText + unitValue
            lineText = ""
            ' depth starts as the number of low outliers, which are listed on their own row before
            ' the stems.
            depth = lowIndex - 1
            ' The first stem's lower edge is lowAdjusted floored to a multiple of unitStep, so 12
            ' with step 10 gives 10. For a non-negative start the label is moved back one step, so
            ' the loop's first increment lands on it.
            scaled = Int((1 + tolerance) * lowAdjusted / unitStep + tolerance)
            stemValue = scaled * unitStep
            negativeStart = 1
            stemLabel = stemValue
            If lowAdjusted >= 0 Then
                negativeStart = 0
                stemLabel = stemValue - unitStep
            End If
            pastMedian = 0
            position = lowIndex
            startPos = position
            ' The stem column is sized from the digits of the first label / 10 and of that value
            ' plus 10, with a minimum of 4 characters.
            rounded = TruncateWithTolerance(stemLabel / 10, tolerance)
            width = rounded + 1
            widthNext = width + 10
            widthText = Format(width, "")
            width = Len(Format(width, ""))
            nextText = Format(widthNext, "")
            If Len(nextText) > width Then
                width = Len(nextText)
            End If
            stemWidth = CInt(width + 2)
            If stemWidth < 4 Then
                stemWidth = 4
            End If
            blank = ""
            lineCount = lineCount + 1
            rows(lineCount).Depth = StringTable.GetString(1310050)
            rows(lineCount).Leaves = StringTable.GetString(1310061)
            rows(lineCount).Stem = StringTable.GetString(1309748)
            ' The low outlier row is added only when some value lies under the lower fence; it
            ' lists those values in full, now in truncated units.
            If depth <> 0 Then
                lineCount = lineCount + 1
                lineText = Space(7) + StringTable.GetString(1336823)
                lineText = lineText + Space(stemWidth - 2) + StringTable.GetString(233995)
                rows(lineCount).Leaves = ""
                For k = 1 To depth
                    text = Format(sorted(k), "")
                    rows(lineCount).Leaves = rows(lineCount).Leaves + text
                    If k <> depth Then
                        rows(lineCount).Leaves = rows(lineCount).Leaves + StringTable.GetString(37148)
                    End If
                Next
                rows(lineCount).Depth = StringTable.GetString(1336823)
                lineText = ""
            End If
            halfStems = 0
            lastStem = -1.7E+308
            ' Each pass advances stemValue to the exclusive upper edge of the current stem and
            ' moves position past the values below it. For non-negative stems, a value equal to
            ' the edge starts the next stem. With step 10 and a low of 12, the first stem has edge
            ' 20 and label 10 and holds 12 to 19.
            For stemIndex = 1 To stemCount
                lineCount = lineCount + 1
                lineText = ""
                stemValue += unitStep
                ' Label 0 is reached once from the negative side and then kept for one more row,
                ' with negativeStart switched to 0, so -0 and +0 each get a row.
                If stemLabel = 0 Then
                    If negativeStart <> 0 Then
                        negativeStart = 0
                    Else
                        stemLabel += unitStep
                    End If
                Else
                    stemLabel += unitStep
                End If
                leafCount = 0
                rowCount = 0
                For position = position To highIndex
                    If sorted(position) > stemValue Then
                        Exit For
                    End If
                    If stemValue >= 0 AndAlso sorted(position) = stemValue Then
                        Exit For
                    End If
                Next
                If position > highIndex Then
                    position = highIndex + 1
                ElseIf stemValue = 0 Then
                    If highAdjusted <= 0 Then
                        position = highIndex + 1
                    Else
                        rounded = TruncateWithTolerance(sorted(zeroIndex) / 2, tolerance)
                        position = CInt(position + sorted(zeroIndex - 1) + rounded)
                    End If
                End If
                ' Depth counts from the low end up to the row holding the median, then from the
                ' high end. With 20 values, a row ending at depth exactly 10 shows 10 and marks
                ' the switch. A row that jumps past 10.5 shows its own count in a marked form
                ' instead.
                rowCount = position - startPos
                depth = depth + rowCount
                If pastMedian <> 0 Then
                    rows(lineCount).Depth = Format(count - (depth - rowCount), "")
                    text = StringTable.GetString(50054) + Format(count - (depth - rowCount), "")
                    lineText += text
                ElseIf depth = count / 2 Then
                    pastMedian = 1
                    rows(lineCount).Depth = Format(depth, "")
                    text = CStr(depth)
                    lineText += text
                ElseIf depth >= (count + 1) / 2 Then
                    rows(lineCount).Depth = StringTable.GetString(37189) + Format(rowCount, "") + StringTable.GetString(36888)
                    lineText = lineText + StringTable.GetString(37189) + Format(rowCount, "") + StringTable.GetString(36888)
                    pastMedian = 1
                Else
                    rows(lineCount).Depth = Format(depth, "")
                    text = CStr(depth)
                    lineText += text
                End If
                If Len(lineText) < 7 Then
                    lineText += Space(7 - Len(lineText))
                End If
                ' stem is the label's tens part and lowerValue its last digit; a label of 37 gives
                ' stem 3 and digit 7.
                stem = TruncateWithTolerance(stemLabel / 10, tolerance)
                lowerValue = Math.Abs(stemLabel - stem * 10)
                text = Format(stem, "")
                If negativeStart = 0 Then
                    text = StringTable.GetString(50054) + text
                End If
                ' With step 5 each stem has two lines split at digit 5, and with step 10 it has
                ' one line. With steps 1 or 2 it has five lines chosen by digit / 2, so digits 0–1
                ' take the first and 8–9 the fifth. Later lines of the same stem show only a
                ' marker.
                If unitStep = 5 Then
                    If negativeStart = 1 Then
                        halfStems = 1
                    End If
                    If lowerValue < 5 Then
                        If stem = 0 And negativeStart = 1 Then
                            text = StringTable.GetString(341362) + text
                        End If
                        text += StringTable.GetString(193246)
                        lastStem = stem
                    ElseIf lastStem <> stem And stem <> 0 Then
                        text += StringTable.GetString(198807)
                        lastStem = stem
                    Else
                        text = StringTable.GetString(198807)
                    End If
                ElseIf unitStep = 10 Then
                    If stem = 0 And negativeStart = 1 Then
                        text = StringTable.GetString(1310293)
                    End If
                Else
                    text = Trim(text)
                    If negativeStart = 1 And stem = 0 Then
                        text = StringTable.GetString(341362) + text
                    End If
                    rounded = TruncateWithTolerance(lowerValue / 2, tolerance)
                    k = CInt(rounded + 1)
                    Select Case k
                        Case 1
                            text += StringTable.GetString(193246)
                            lastStem = stem
                        Case 2
                            If lastStem <> stem And stem <> 0 Then
                                text += StringTable.GetString(352842)
                                lastStem = stem
                            Else
                                text = StringTable.GetString(352842)
                            End If
                        Case 3
                            If lastStem <> stem And stem <> 0 Then
                                text += StringTable.GetString(352827)
                                lastStem = stem
                            Else
                                text = StringTable.GetString(352827)
                            End If
                        Case 4
                            If lastStem <> stem And stem <> 0 Then
                                text += StringTable.GetString(180486)
                                lastStem = stem
                            Else
                                text = StringTable.GetString(180486)
                            End If
                        Case 5
                            If lastStem <> stem And stem <> 0 Then
                                text += StringTable.GetString(198807)
                                lastStem = stem
                            Else
                                text = StringTable.GetString(198807)
                            End If
                    End Select
                End If
                ' Stems are right-aligned to stemWidth.
                If Len(text) < stemWidth Then
                    text = Space(stemWidth - Len(text)) + text
                End If
                rows(lineCount).Stem = text
                lineText = lineText + text + StringTable.GetString(1144442)
                ' Each leaf is the last digit of a truncated value, so 12 gives 2. At 52 leaves a
                ' continuation marker is added and the rest of the row is skipped by jumping
                ' startPos to position. The Exit For below leaves the whole stem loop once every
                ' value has been placed.
                If startPos <> position Then
                    Do
                        rounded = TruncateWithTolerance(sorted(startPos) / 10, tolerance)
                        text = Format(Math.Abs(sorted(startPos) - rounded * 10), "")
                        lineText += text
                        rows(lineCount).Leaves = rows(lineCount).Leaves + text
                        leafCount = leafCount + 1
                        If leafCount >= maxLeaves - 1 Then
                            lineText += StringTable.GetString(1336830)
                            startPos = position
                        Else
                            startPos = startPos + 1
                        End If
                        If startPos > count Then
                            Exit For
                        End If
                    Loop While startPos < position
                End If
            Next
            ' Values past the last stem, the high outliers, are listed in full on one row.
            If position <= count Then
                lineCount = lineCount + 1
                rows(lineCount).Depth = StringTable.GetString(1336837)
                lineText = Space(6) + StringTable.GetString(1336837)
                lineText = lineText + Space(stemWidth - 2) + StringTable.GetString(233995)
                rows(lineCount).Leaves = ""
                For k = position To count
                    text = Format(sorted(k), "")
                    rows(lineCount).Leaves = rows(lineCount).Leaves + text
                    If k <> count Then
                        rows(lineCount).Leaves = rows(lineCount).Leaves + StringTable.GetString(191313)
                    End If
                Next
                If Len(lineText) > 67 Then
                    overflow = Len(lineText) - 67
                    Do
                        overflow = overflow - 79
                        extraLines = extraLines + 1
                    Loop While overflow > 0
                End If
            End If
            ' The unit note goes two rows below the last display row.
            lineCount = lineCount + 2
            rows(lineCount).Depth = unitText
        End If
        spare = ""
        lineText = ""
        unitText = ""
        overflow = 1
        ' Trims rows to indexes 0 through lineCount, and clears the local scratch copy sorted.
        ReDim Preserve rows(lineCount)
        Array.Clear(sorted, 0, sorted.Length)
    End Sub
End Module
End Namespace
