' Helpers for a 2x2 table report: they format an estimate with its p-value and decision, run an
' equivalence test, fill table margins, proportions and confidence limits, draw binomial random
' samples and solve cubic equations. Throughout, -1.7E+308 marks a missing value: inputs equal to
' it are treated as absent, and outputs are set to it when a quantity cannot be computed. The two
' table routines derive the same counts and margins from the Freq fields and differ only in which
' limit methods they call. Arrays here are used from index 1, with slot 0 left unused.
Namespace Reporting
Partial Module OddsRatioCalculator
    ''' <summary>
    ''' Gives empty texts and missingText when pValue is negative or value is the missing marker;
    ''' otherwise formats both numbers and rejects when pValue &lt;= alpha, so the boundary rejects
    ''' (p = 0.05 with alpha = 0.05 gives rejectText, p = 0.06 gives acceptText).
    ''' </summary>
    Public Sub FormatInterval(ByRef value As Double, ByRef pValue As Double, ByRef alpha As Double, ByRef valueFormat As String, ByRef pValueFormat As String, ByRef missingText As String, ByRef rejectText As String, ByRef acceptText As String, ByRef valueText As String, ByRef pValueText As String, ByRef decisionText As String)
        If pValue < 0 Or value = -1.7E+308 Then
            valueText = ""
            pValueText = ""
            decisionText = missingText
        Else
            valueText = ValueFormatter.FormatValue(value, valueFormat)
            pValueText = ValueFormatter.FormatValue(pValue, pValueFormat)
            If pValue <= alpha Then
                decisionText = rejectText
            Else
                decisionText = acceptText
            End If
        End If
    End Sub
    ''' <summary>
    ''' Gets the confidence interval from ErrorMetrics.ComputeBounds, then solves twice with
    ''' BrentSolver function 12 for a z at each equivalence bound and turns each z into a one-sided
    ''' p-value with NormalCdf; the decisions compare the interval with LowBound and UpBound.
    ''' </summary>
    Public Sub EvaluateEquivalence(ByRef method As Integer, ByRef value1 As Double, ByRef value2 As Double, ByRef value3 As Double, ByRef value4 As Double, ByRef test As ConfidenceLimits.EquivTestType)
        Call ErrorMetrics.ComputeBounds(method, value1, value2, value3, value4, test.Z, test.CI)
        Dim bracketHigh, bracketLow As Double
        ' Slot 0 is unused; slots 1-4 carry the counts, slot 5 the bound being tested, slot 6 a
        ' lower (1) or upper (0) flag and slot 7 the method code, all passed to the evaluated
        ' function.
        Dim parameters(7) As Double
        parameters(1) = value1
        parameters(2) = value2
        parameters(3) = value3
        parameters(4) = value4
        parameters(5) = test.LowBound
        parameters(6) = 1
        parameters(7) = method
        Dim maxIterations As Integer = 500
        Dim tolerance As Double = 0.000000000001
        Dim zLower, zUpper As Double
        ' Searches [-10, 10] in unit steps for a bracket; if the two ends come back equal, the
        ' lower end is reset to -10 so FindRoot still gets an interval to search.
        BrentSolver.BracketRoot(12, -10, 10, 1, bracketLow, bracketHigh, parameters, maxIterations)
        If (bracketLow = bracketHigh) Then
            bracketLow = -10
        End If
        zLower = BrentSolver.FindRoot(12, 0, bracketLow, bracketHigh, tolerance, parameters, maxIterations)
        ' A failed solve returns the missing marker, which is passed on as a missing p-value
        ' rather than fed to NormalCdf.
        If zLower <> -1.7E+308 Then
            test.PValue1 = NormalDistribution.NormalCdf(zLower)
        Else
            test.PValue1 = -1.7E+308
        End If
        ' Only the bound and the side flag change for the second solve; the counts and method in
        ' the array are reused as they are.
        parameters(5) = test.UpBound
        parameters(6) = 0
        BrentSolver.BracketRoot(12, -10, 10, 1, bracketLow, bracketHigh, parameters, maxIterations)
        If (bracketLow = bracketHigh) Then
            bracketLow = -10
        End If
        zUpper = BrentSolver.FindRoot(12, 0, bracketLow, bracketHigh, tolerance, parameters, maxIterations)
        If zUpper <> -1.7E+308 Then
            test.PValue2 = NormalDistribution.NormalCdf(zUpper)
        Else
            test.PValue2 = -1.7E+308
        End If
        ' The overall p-value combines the two one-sided results with MathHelper.Max, so a missing
        ' marker in either one takes part in that comparison.
        test.PValue = MathHelper.Max(test.PValue1, test.PValue2)

        ' Equivalence needs the whole interval inside the bounds: with bounds -0.1 and 0.1, an
        ' interval (-0.08, 0.05) gives string 199614, while (-0.08, 0.12) gives 199621. MinBound
        ' is the larger absolute limit, 0.08 in the first case.
        If test.CI.Lower <> -1.7E+308 And test.CI.Upper <> -1.7E+308 Then
            If test.CI.Lower >= test.LowBound And test.CI.Upper <= test.UpBound Then
                test.Decision = StringTable.GetString(199614)
            Else
                test.Decision = StringTable.GetString(199621)
            End If
            test.MinBound = MathHelper.Max(Math.Abs(test.CI.Lower), Math.Abs(test.CI.Upper))
        Else
            test.Decision = StringTable.GetString(165885)
            test.MinBound = -1.7E+308
        End If
        ' Decision2 checks only the upper limit against UpBound, and Decision1 below checks only
        ' the lower limit against LowBound, so each side can be missing on its own.
        If test.CI.Upper <> -1.7E+308 Then
            If test.CI.Upper <= test.UpBound Then
                test.Decision2 = StringTable.GetString(199614)
            Else
                test.Decision2 = StringTable.GetString(199621)
            End If
        Else
            test.Decision2 = StringTable.GetString(165885)
        End If
        If test.CI.Lower <> -1.7E+308 Then
            If test.CI.Lower >= test.LowBound Then
                test.Decision1 = StringTable.GetString(199614)
            Else
                test.Decision1 = StringTable.GetString(199621)
            End If
        Else
            test.Decision1 = StringTable.GetString(165885)
        End If
    End Sub
    ''' <summary>
    ''' Fills counts, margins and proportions from the Freq fields, then computes limits with fixed
    ''' method codes (1 for proportions, 8 for the differences).
    ''' </summary>
    Public Sub ComputeContingencyStats(ByRef alpha As Double, ByRef table As ConfidenceLimits.SampleStatistics)
        table.N11 = table.Freq11
        table.N12 = table.Freq12
        table.N21 = table.Freq21
        table.N22 = table.Freq22
        table.Col1Total = table.Freq11 + table.Freq21
        table.Col2Total = table.Freq12 + table.Freq22
        table.Row1Total = table.Freq11 + table.Freq12
        table.Row2Total = table.Freq21 + table.Freq22
        table.GrandTotal = table.Col1Total + table.Col2Total
        ' With counts 10, 20, 30, 40: Row1Total = 30, GrandTotal = 100, Row1Prop = 0.3 and P11Row
        ' = 10/30. A conditional proportion with a zero denominator gets the missing marker
        ' instead.
        table.Row1Prop = table.Row1Total / table.GrandTotal
        table.Row2Prop = table.Row2Total / table.GrandTotal
        table.Col1Prop = table.Col1Total / table.GrandTotal
        table.Col2Prop = table.Col2Total / table.GrandTotal
        If table.Row1Total > 0 Then
            table.P11Row = table.N11 / table.Row1Total
            table.P12Row = table.N12 / table.Row1Total
        Else
            table.P11Row = -1.7E+308
            table.P12Row = -1.7E+308
        End If
        If table.Row2Total > 0 Then
            table.P21Row = table.N21 / table.Row2Total
            table.P22Row = table.N22 / table.Row2Total
        Else
            table.P21Row = -1.7E+308
            table.P22Row = -1.7E+308
        End If
        If table.Col1Total > 0 Then
            table.P11Col = table.N11 / table.Col1Total
            table.P21Col = table.N21 / table.Col1Total
        Else
            table.P11Col = -1.7E+308
            table.P21Col = -1.7E+308
        End If
        If table.Col2Total > 0 Then
            table.P12Col = table.N12 / table.Col2Total
            table.P22Col = table.N22 / table.Col2Total
        Else
            table.P12Col = -1.7E+308
            table.P22Col = -1.7E+308
        End If

        ' Never assigned, so method 1 receives 0 here.
        Dim methodParameter As Double
        ProportionStatistics.ComputeProportionLimits(1, table.N11, table.Row1Total, methodParameter, alpha, table.P11RowLimits)
        ProportionStatistics.ComputeProportionLimits(1, table.N22, table.Row2Total, methodParameter, alpha, table.P22RowLimits)


        ErrorMetrics.ComputeBounds(8, table.N11, table.N12, table.N21, table.N22, alpha, table.DifferenceLimits)
        ' Swapping each row's two cells gives the difference for the second column, using the same
        ' method.
        ErrorMetrics.ComputeBounds(8, table.N12, table.N11, table.N22, table.N21, alpha, table.ReverseDifferenceLimits)

        ComputeOddsRatioBounds(table.N11, table.N12, table.N21, table.N22, alpha, table.OddsRatioLimits1, table.OddsRatioLimits2)

    End Sub
    ''' <summary>
    ''' Same table derivation as ComputeContingencyStats, plus diagonal and off-diagonal totals; the
    ''' proportion and difference methods come from stats, so the caller must set ProportionMethod
    ''' and DifferenceMethod first.
    ''' </summary>
    Public Sub ComputeLinearFit(ByRef parameter As Double, ByRef alpha As Double, ByRef stats As ConfidenceLimits.SampleStatistics)
        stats.N11 = stats.Freq11
        stats.N12 = stats.Freq12
        stats.N21 = stats.Freq21
        stats.N22 = stats.Freq22
        stats.Col1Total = stats.Freq11 + stats.Freq21
        stats.Col2Total = stats.Freq12 + stats.Freq22
        stats.Row1Total = stats.Freq11 + stats.Freq12
        stats.Row2Total = stats.Freq21 + stats.Freq22
        stats.DiagTotal = stats.Freq11 + stats.Freq22
        stats.OffDiagTotal = stats.Freq12 + stats.Freq21
        stats.GrandTotal = stats.Col1Total + stats.Col2Total
        stats.Row1Prop = stats.Row1Total / stats.GrandTotal
        stats.Row2Prop = stats.Row2Total / stats.GrandTotal
        stats.Col1Prop = stats.Col1Total / stats.GrandTotal
        stats.Col2Prop = stats.Col2Total / stats.GrandTotal
        If stats.Row1Total > 0 Then
            stats.P11Row = stats.N11 / stats.Row1Total
            stats.P12Row = stats.N12 / stats.Row1Total
        Else
            stats.P11Row = -1.7E+308
            stats.P12Row = -1.7E+308
        End If
        If stats.Row2Total > 0 Then
            stats.P21Row = stats.N21 / stats.Row2Total
            stats.P22Row = stats.N22 / stats.Row2Total
        Else
            stats.P21Row = -1.7E+308
            stats.P22Row = -1.7E+308
        End If
        If stats.Col1Total > 0 Then
            stats.P11Col = stats.N11 / stats.Col1Total
            stats.P21Col = stats.N21 / stats.Col1Total
        Else
            stats.P11Col = -1.7E+308
            stats.P21Col = -1.7E+308
        End If
        If stats.Col2Total > 0 Then
            stats.P12Col = stats.N12 / stats.Col2Total
            stats.P22Col = stats.N22 / stats.Col2Total
        Else
            stats.P12Col = -1.7E+308
            stats.P22Col = -1.7E+308
        End If

        Dim methodParameter As Double
        ' parameter reaches the proportion routine only for method 0; every other method gets 0.
        If stats.ProportionMethod = 0 Then
            methodParameter = parameter
        End If
        ProportionStatistics.ComputeProportionLimits(stats.ProportionMethod, stats.N11, stats.Row1Total, methodParameter, alpha, stats.P11RowLimits)
        ProportionStatistics.ComputeProportionLimits(stats.ProportionMethod, stats.N22, stats.Row2Total, methodParameter, alpha, stats.P22RowLimits)
        ' Adds the point values of the two diagonal row proportions, so both limit calls above
        ' must run before this line.
        stats.RowLimitsSum = stats.P11RowLimits.Value + stats.P22RowLimits.Value
        ProportionStatistics.ComputeProportionLimits(stats.ProportionMethod, stats.N12, stats.Row1Total, methodParameter, alpha, stats.P12RowLimits)
        ProportionStatistics.ComputeProportionLimits(stats.ProportionMethod, stats.N21, stats.Row2Total, methodParameter, alpha, stats.P21RowLimits)
        ProportionStatistics.ComputeProportionLimits(stats.ProportionMethod, stats.N11, stats.Col1Total, methodParameter, alpha, stats.P11ColLimits)
        ProportionStatistics.ComputeProportionLimits(stats.ProportionMethod, stats.N22, stats.Col2Total, methodParameter, alpha, stats.P22ColLimits)
        ProportionStatistics.ComputeProportionLimits(stats.ProportionMethod, stats.N12, stats.Col2Total, methodParameter, alpha, stats.P12ColLimits)
        ProportionStatistics.ComputeProportionLimits(stats.ProportionMethod, stats.N21, stats.Col1Total, methodParameter, alpha, stats.P21ColLimits)
        ProportionStatistics.ComputeProportionLimits(stats.ProportionMethod, stats.Row1Total, stats.GrandTotal, methodParameter, alpha, stats.Row1PropLimits)
        ProportionStatistics.ComputeProportionLimits(stats.ProportionMethod, stats.DiagTotal, stats.GrandTotal, methodParameter, alpha, stats.DiagPropLimits)
        ProportionStatistics.ComputeProportionLimits(stats.ProportionMethod, stats.OffDiagTotal, stats.GrandTotal, methodParameter, alpha, stats.OffDiagPropLimits)
        Dim boundsMethod As Integer
        ' Maps the difference option to a bounds code (0→19, 1→119, 2→8, 3→5, 4→6); any other
        ' option leaves boundsMethod at 0.
        Select Case stats.DifferenceMethod
            Case 0
                boundsMethod = 19
            Case 1
                boundsMethod = 119
            Case 2
                boundsMethod = 8
            Case 3
                boundsMethod = 5
            Case 4
                boundsMethod = 6
        End Select
        ErrorMetrics.ComputeBounds(boundsMethod, stats.N11, stats.N12, stats.N21, stats.N22, alpha, stats.DifferenceLimits)
        ErrorMetrics.ComputeBounds(boundsMethod, stats.N12, stats.N11, stats.N22, stats.N21, alpha, stats.ReverseDifferenceLimits)
        ComputeOddsRatioLimits(stats.N11, stats.N12, stats.N21, stats.N22, alpha, stats.OddsRatioLimits1, stats.OddsRatioLimits2, stats.OddsRatioLimits3)

    End Sub
    ''' <summary>
    ''' Draws sampleCount values from Binomial(trials, probability) by inverse transform: it builds
    ''' the cumulative distribution once, then finds where each uniform number falls. samples is
    ''' resized to 0..sampleCount and filled from index 1.
    ''' </summary>
    Public Sub SampleBinomial(ByRef trials As Integer, ByRef probability As Double, ByRef sampleCount As Integer, ByRef samples() As Integer)
        ReDim samples(sampleCount)
        Dim cumulative() As Double
        Dim logRatio As Double
        Dim high, k, sample, low As Integer
        Dim logP, logTerm, logQ As Double
        Dim maxSteps As Integer
        Dim term, q As Double
        Dim result As Integer
        Dim u As Double
        ' Degenerate inputs skip the table: probability <= 0 or no trials gives all zeros, and
        ' probability >= 1 gives all trials.
        If ((probability <= 0) Or (trials < 1)) Then
            For k = 1 To sampleCount
                samples(k) = 0
            Next k
            Return
        End If
        If (probability >= 1) Then
            For k = 1 To sampleCount
                samples(k) = trials
            Next k
            Return
        End If
        ReDim cumulative(trials)
        q = 1 - probability
        logP = Math.Log(probability)
        logQ = Math.Log(q)
        logRatio = logP - logQ
        ' Works in logs so q^n does not underflow for large n, then steps P(k) =
        ' P(k-1)·(p/q)·(n-k+1)/k. For n = 2, p = 0.5 the table is 0.25, 0.75, 1.0.
        logTerm = trials * logQ
        term = Math.Exp(logTerm)
        cumulative(0) = term
        maxSteps = trials + trials
        For k = 1 To trials
            logTerm = logTerm + logRatio + Math.Log(trials - k + 1) - Math.Log(k)
            term = Math.Exp(logTerm)
            cumulative(k) = cumulative(k - 1) + term
        Next k
        For sample = 1 To sampleCount
            u = RandomSource.NextRandom()
            low = 0
            high = trials
            ' The tails are handled directly: u below cumulative(0) gives 0, and u above
            ' cumulative(trials-1) gives trials; with the table above, u = 0.8 gives 2.
            If (u < cumulative(0)) Then
                result = 0
            ElseIf (u > cumulative(trials - 1)) Then
                result = trials
            Else
                ' Bisection looks for result with cumulative(result-1) < u <= cumulative(result),
                ' capped at maxSteps = 2·trials passes. For u = 0.5 and n = 2, the midpoint 1
                ' passes both tests and is taken. When low and high are adjacent, the result is
                ' chosen by comparing u with cumulative(low).
                For k = 1 To maxSteps
                    If (low = high) Then
                        result = low
                        Exit For
                    End If
                    If (high - low > 1) Then
                        ' CInt uses banker's rounding, so a .5 midpoint goes to the even integer.
                        result = CInt((low + high) / 2)
                        If (u > cumulative(result)) Then
                            low = result
                        ElseIf (u <= cumulative(result - 1)) Then
                            high = result
                        Else
                            Exit For
                        End If
                    ElseIf (u > cumulative(low)) Then
                        result = high
                    Else
                        result = low
                    End If
                Next k
            End If
            samples(sample) = result

        Next sample
    End Sub
    ''' <summary>
    ''' coefficients(1) to coefficients(4) hold the constant through the cubic term; real roots go
    ''' to roots(1..rootCount), and rootCount is the number of non-missing roots found.
    ''' </summary>
    Public Sub SolveCubic(ByRef coefficients() As Double, ByRef roots() As Double, ByRef rootCount As Integer)
        Const CubeDenominator As Double = 27
        Dim a, shift, b, c As Double


        ReDim roots(3)
        Dim leading As Double = coefficients(4)
        rootCount = 0
        If (leading = 0) Then
            ' With no cubic term the rest is solved as a quadratic, passing coefficients highest
            ' power first.
            Call ProportionStatistics.SolveQuadratic(coefficients(3), coefficients(2), coefficients(1), roots(1), roots(2))
            If (roots(1) <> -1.7E+308) Then
                rootCount = 1
            End If
            If (roots(2) <> -1.7E+308) Then
                rootCount = rootCount + 1
            End If
        ElseIf (coefficients(1) = 0) Then
            ' A zero constant term makes x = 0 a root, so x is factored out, the quadratic from
            ' the upper three coefficients is solved, and 0 is stored after the roots it finds.
            Call ProportionStatistics.SolveQuadratic(coefficients(4), coefficients(3), coefficients(2), roots(1), roots(2))
            If (roots(1) <> -1.7E+308) Then
                rootCount = 1
            End If
            If (roots(2) <> -1.7E+308) Then
                rootCount = rootCount + 1
            End If
            rootCount = rootCount + 1
            roots(rootCount) = 0
        Else
            ' Divides by the leading coefficient, giving x^3 + a·x^2 + b·x + c, and then shifts by
            ' x = t - a/3 to get t^3 + p·t + halfQ = 0. The sign of the discriminant chooses
            ' between one real root, a repeated root and three real roots.
            a = coefficients(3) / leading
            b = coefficients(2) / leading
            c = coefficients(1) / leading
            Dim angleArgument, discriminant As Double
            Dim p As Double = (3 * b - a * a) / 3
            Dim scale, angle As Double
            ' For x^3 - 6x^2 + 11x - 6: a = -6, b = 11, c = -6, which gives p = -1, halfQ = -6 -
            ' 16 + 22 = 0 and discriminant = -1/27, so the three-root branch is used.
            Dim halfQ As Double = c + 2 * a * a * a / CubeDenominator - a * b / 3
            discriminant = p * p * p / CubeDenominator + halfQ * halfQ / 4
            Dim root1, root2, root3, sqrtDiscriminant, cubeU, cubeV, radicand As Double

            ' Positive discriminant: Cardano's formula with real cube roots gives the single real
            ' root.
            If (discriminant > 0) Then
                rootCount = 1
                sqrtDiscriminant = Math.Sqrt(discriminant)
                radicand = sqrtDiscriminant - halfQ / 2
                cubeU = RationalFitFunctions.CubeRoot(radicand)
                radicand = -sqrtDiscriminant - halfQ / 2
                cubeV = RationalFitFunctions.CubeRoot(radicand)
                roots(1) = cubeU + cubeV - a / 3
            ElseIf (discriminant = 0) Then
                ' Zero discriminant: for x^3 - 3x + 2, p = -3 and halfQ = 2, so radicand = -1 and,
                ' taking its real cube root as -1, roots(1) = -2 and roots(2) = 1 (the double
                ' root).
                rootCount = 2
                radicand = -halfQ / 2
                cubeU = RationalFitFunctions.CubeRoot(radicand)
                roots(1) = cubeU + cubeU - a / 3
                roots(2) = -cubeU - a / 3
            Else
                rootCount = 3
                ' Trigonometric form: angle = ArcCos(-halfQ/2 / sqrt((|p|/3)^3)). In the example
                ' above the argument is 0; with ArcCos(0) = π/2, shift = 2 and scale = -2/√3, so
                ' root1 = 3, root2 = 1 and root3 = 2.
                angleArgument = System.Math.Abs(p) / 3
                angleArgument = System.Math.Pow(angleArgument, 3)
                angleArgument = -halfQ / 2 / Math.Sqrt(angleArgument)
                angle = MathHelper.ArcCos(angleArgument)
                shift = -a / 3
                scale = -2 * System.Math.Sqrt(Math.Abs(p / 3))
                root1 = shift - scale * System.Math.Cos(angle / 3)
                root2 = shift + scale * System.Math.Cos((angle - 3.14159265358979) / 3)
                root3 = shift + scale * System.Math.Cos((angle + 3.14159265358979) / 3)
                ' Sorts the three roots into ascending order in roots(1..3), so the example comes
                ' out as 1, 2, 3; ties fall through to the later branches.
                If (root1 < root2 And root1 < root3) Then
                    roots(1) = root1
                    If (root2 < root3) Then
                        roots(2) = root2
                        roots(3) = root3
                    Else
                        roots(2) = root3
                        roots(3) = root2
                    End If
                ElseIf (root2 < root1 And root2 < root3) Then
                    roots(1) = root2
                    If (root1 < root3) Then
                        roots(2) = root1
                        roots(3) = root3
                    Else
                        roots(2) = root3
                        roots(3) = root1
                    End If
                Else
                    roots(1) = root3
                    If (root1 < root2) Then
                        roots(2) = root1
                        roots(3) = root2
                    Else
                        roots(2) = root2
                        roots(3) = root1
                    End If
                End If
            End If
        End If
    End Sub
End Module
End Namespace
