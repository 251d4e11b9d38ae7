' Fits exponential smoothing parameters to a series y(1..N) indexed from 1.
' OptimizeSmoothingParameters runs a simplex search over the Holt (two-parameter) or Winters
' (three-parameter) weights. It scores each candidate with ComputeSmoothingError and moves the
' worst vertex along a line through the others with ProbeReflectedPoint. For Winters,
' ComputeSmoothingError first derives the starting level, trend and seasonal terms from the data
' through InitializeSeasonalTerms. MinimizeBrent is a separate one-dimensional minimizer that
' mixes golden-section and parabolic steps, scoring points with ObjectiveFunctions. No
' module-level state exists; all results travel through ByRef arguments.
Option Strict Off
Option Explicit On
Namespace Reporting
Module SmoothingOptimizer

    ''' <summary>
    ''' Builds starting Winters state from the data alone: a per-step trend from the means of the
    ''' first and last ND values, a level half a period before the first period's centre, and one
    ''' seasonal term per position 1..ND. Instructions 0 gives additive terms (differences), any
    ''' other value multiplicative ones (ratios) rescaled to average 1. Level and Zhat both receive
    ''' the level, Trend and Ratio the slope. N must exceed ND, since the slope divides by N - ND.
    ''' </summary>
    Sub InitializeSeasonalTerms(ByRef Instructions As Integer, ByRef N As Integer, ByRef ND As Integer, ByRef Alpha As Double, ByRef Beta As Double, ByRef Gamma As Double, ByRef Level As Double, ByRef Zhat As Double, ByRef Trend As Double, ByRef Ratio As Double, ByRef Seasonal As Double(), ByRef Poly As Double())
        Dim XBar As Double
        Dim NumPerGroup() As Integer
        Dim Sum As Integer
        Dim NumGroups As Integer
        Dim TotalNum As Integer
        Dim Pred() As Double
        Dim v As Double
        Dim j As Integer
        Dim GroupValue() As Double
        Dim mXBar As Double
        Dim mSum As Double
        Dim i As Integer

        ' Groups are consecutive blocks of ND values numbered from 1, so a trailing partial block
        ' still gets its own slot; the extra room absorbs the rounding done by CInt.
        ReDim GroupValue(CInt(N / ND + 4))
        ReDim NumPerGroup(CInt(N / ND + 4))

        i = 0
        ' Starting the in-period position at ND makes the very first value open group 1 at
        ' position 1.
        TotalNum = ND
        mXBar = 0
        mSum = 0
        For j = 1 To ND
            mXBar = mXBar + Poly(j)
            mSum = mSum + Poly(N - j + 1)
        Next j
        mXBar = mXBar / ND
        mSum = mSum / ND
        For j = 1 To N
            TotalNum = TotalNum + 1
            If TotalNum > ND Then
                TotalNum = 1
                i = i + 1
            End If
            GroupValue(i) = GroupValue(i) + Poly(j)
            NumPerGroup(i) = NumPerGroup(i) + 1
        Next j
        ' i ends at the number of blocks, N / ND rounded up.
        NumGroups = i
        For i = 1 To NumGroups
            If NumPerGroup(i) > 0 Then
                GroupValue(i) = GroupValue(i) / NumPerGroup(i)
            End If
        Next i
        ' The first and last period means are centred N - ND steps apart. Example: ND = 4, N = 12,
        ' first mean 10, last mean 18 gives Ratio = 8 / 8 = 1.
        Sum = N - ND
        Ratio = (mSum - mXBar) / Sum
        Trend = Ratio
        ' Moves the first-period mean back by half a period of trend, e.g. 10 - 4 * 1 / 2 = 8.
        Zhat = mXBar - ND * Ratio / 2
        Level = Zhat
        ReDim Pred(N)
        ReDim Seasonal(ND)
        ' NumPerGroup is reused here to count values per season position, not per block.
        ReDim NumPerGroup(ND)
        i = 0
        TotalNum = ND
        For j = 1 To N
            TotalNum = TotalNum + 1
            If TotalNum > ND Then
                TotalNum = 1
                i = i + 1
            End If
            ' Trend-adjusted block mean at this position. Example: block mean 10, ND = 4, Ratio 1
            ' gives 8.5 at position 1 and 11.5 at position 4.
            XBar = GroupValue(i) - ((ND + 1) / 2.0# - TotalNum) * Ratio
            If Instructions = 0 Then
                Pred(j) = Poly(j) - XBar
            ElseIf XBar <> 0.0# Then
                Pred(j) = Poly(j) / XBar
            End If
            Seasonal(TotalNum) = Seasonal(TotalNum) + Pred(j)
            NumPerGroup(TotalNum) = NumPerGroup(TotalNum) + 1
        Next j
        v = 0.0#
        For TotalNum = 1 To ND
            If NumPerGroup(TotalNum) > 0 Then
                Seasonal(TotalNum) = Seasonal(TotalNum) / NumPerGroup(TotalNum)
                v = v + Seasonal(TotalNum)
            End If
        Next TotalNum
        ' Multiplicative factors are scaled so they sum to ND. For example, four factors summing
        ' to 3.2 are each multiplied by 1.25.
        If Instructions = 1 Then
            If v <> 0.0# Then
                v = ND / v
                For TotalNum = 1 To ND
                    Seasonal(TotalNum) = Seasonal(TotalNum) * v
                Next TotalNum
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mean one-step-ahead forecast error for the parameters in theta. Instructions 1 squares the
    ''' errors, 2 takes absolute values, and anything else takes absolute percent errors. ND = 2
    ''' runs Holt, ND = 3 runs Winters; any other ND returns zero. Given fitted, the one-step
    ''' forecasts of y(2..N) (of y(1..N) for Winters) go into it, and past N to its end the
    ''' forecasts from the state after y(N).
    ''' </summary>
    Function ComputeSmoothingError(ByRef ND As Integer, ByRef NT As Integer, ByRef Instructions As Integer, ByRef theta As Double(), ByRef N As Integer, ByRef y As Double(), Optional ByRef fitted() As Double = Nothing) As Double
        Dim W1 As Double
        Dim Zhat As Double
        Dim W2 As Double
        Dim Ratio As Double
        Dim Theta3 As Double
        Dim Model As Integer
        Dim Theta1 As Double
        Dim Theta2 As Double
        Dim pred(0) As Double
        Dim SValue As Double
        Dim i As Integer
        Dim Period As Integer
        Dim yk As Double
        Dim CurrentIndex As Integer
        Dim NextIndex As Integer
        Dim Temp As Double

        ' A negative NT selects multiplicative Winters, and its magnitude is the season length.
        If NT < 0 Then
            Model = 1
        Else
            Model = 0
        End If
        Period = Math.Abs(NT)

        '*   Smooth data values.
        Theta1 = theta(1)
        ' theta is read from index 1. Index 0 is unused, so theta must reach index ND.
        If ND >= 2 Then Theta2 = theta(2)
        If ND > 2 Then Theta3 = theta(3)

        ' A parameter outside [0, 1] returns a near-maximum Double, so the simplex treats that
        ' point as worse than any real fit.
        For i = 1 To ND
            If theta(i) < 0.0# Or theta(i) > 1.0# Then
                ComputeSmoothingError = 1.7E+308
                Exit Function
            End If
        Next i

        SValue = 0.0#
        Select Case ND
            Case 2
                '	Holt's two parameter exponential smoothing.
                Zhat = y(N - 1)
                Ratio = y(N - 1) - y(N)
                For i = N To 1 Step -1
                    W1 = Theta1 * y(i) + (1.0# - Theta1) * (Zhat + Ratio)
                    W2 = Theta2 * (W1 - Zhat) + (1.0# - Theta2) * Ratio
                    Zhat = W1
                    Ratio = W2
                Next i
                Ratio = -Ratio
                ' Each pass takes in y(i) and then forecasts y(i + 1) as level plus slope. Holt
                ' therefore sums N - 1 errors, yet the total is still divided by N.
                For i = 1 To If(fitted Is Nothing, N - 1, N)
                    W1 = Theta1 * y(i) + (1.0# - Theta1) * (Zhat + Ratio)
                    W2 = Theta2 * (W1 - Zhat) + (1.0# - Theta2) * Ratio
                    Zhat = W1
                    Ratio = W2
                    ' With fitted given, the last pass takes in y(N) for the forecasts past it.
                    If i = N Then Exit For
                    yk = y(i + 1) - (W1 + W2)
                    If fitted IsNot Nothing Then fitted(i + 1) = W1 + W2
                    Select Case Instructions
                        Case 1
                            SValue = SValue + yk * yk
                        Case 2
                            SValue = SValue + Math.Abs(yk)
                        Case Else
                            ' A zero actual value adds 0 to the sum but still counts in the
                            ' divisor N.
                            If y(i + 1) = 0.0# Then
                                Temp = 0.0#
                            Else
                                Temp = Math.Abs(100.0# * yk / y(i + 1))
                            End If
                            SValue = SValue + Temp
                    End Select
                Next i
                ' With no fitted array the upper bound is 0, so the loop is skipped. Otherwise
                ' forecast h steps out is W1 + h * W2; for example, W1 = 50 and W2 = 2 give
                ' fitted(N + 3) = 56.
                For i = N + 1 To If(fitted Is Nothing, 0, UBound(fitted))
                    fitted(i) = W1 + (i - N) * W2
                Next i

            Case 3
                '	Winters three parameter exponential smoothing.
                Call InitializeSeasonalTerms(Model, N, Period, Theta1, Theta2, Theta3, W1, Zhat, W2, Ratio, pred, y)

                ' y(1) is scored from the initial state before any update, so Winters sums N
                ' errors.
                If Model = 0 Then
                    yk = y(1) - (W1 + W2 + pred(1))
                Else
                    yk = y(1) - (W1 + W2) * pred(1)
                End If
                If fitted IsNot Nothing Then fitted(1) = y(1) - yk
                Select Case Instructions
                    Case 1
                        SValue = SValue + yk * yk
                    Case 2
                        SValue = SValue + Math.Abs(yk)
                    Case Else
                        If y(1) = 0.0# Then
                            Temp = 0.0#
                        Else
                            Temp = Math.Abs(100.0# * yk / y(1))
                        End If
                        SValue = SValue + Temp
                End Select

                For i = 1 To If(fitted Is Nothing, N - 1, N)
                    ' Season slots cycle through 1..Period. With Period 4, i = 4 gives slots 4 and
                    ' 1, and i = 5 gives slots 1 and 2.
                    CurrentIndex = ((i - 1) Mod Period) + 1
                    NextIndex = (i Mod Period) + 1
                    If Model = 0 Then
                        '	ADDITIVE
                        W1 = Theta1 * (y(i) - pred(CurrentIndex)) + (1.0# - Theta1) * (Zhat + Ratio)
                        W2 = Theta2 * (W1 - Zhat) + (1.0# - Theta2) * Ratio
                        ' The seasonal slot is updated with the new level before the next
                        ' forecast, which reads slot NextIndex.
                        pred(CurrentIndex) = Theta3 * (y(i) - W1) + (1.0# - Theta3) * pred(CurrentIndex)
                        Zhat = W1
                        Ratio = W2
                        If i = N Then Exit For
                        yk = y(i + 1) - (W1 + W2 + pred(NextIndex))
                    Else
                        ' A zero seasonal factor skips the level update. W1 keeps its previous
                        ' value, which equals Zhat, and only the slope decays.
                        If pred(CurrentIndex) <> 0.0# Then
                            W1 = Theta1 * (y(i) / pred(CurrentIndex)) + (1.0# - Theta1) * (Zhat + Ratio)
                        End If
                        W2 = Theta2 * (W1 - Zhat) + (1.0# - Theta2) * Ratio
                        pred(CurrentIndex) = Theta3 * (y(i) / W1) + (1.0# - Theta3) * pred(CurrentIndex)
                        Zhat = W1
                        Ratio = W2
                        If i = N Then Exit For
                        yk = y(i + 1) - (W1 + W2) * pred(NextIndex)
                    End If
                    If fitted IsNot Nothing Then fitted(i + 1) = y(i + 1) - yk
                    Select Case Instructions
                        Case 1
                            SValue = SValue + yk * yk
                        Case 2
                            SValue = SValue + Math.Abs(yk)
                        Case Else
                            If y(i + 1) = 0.0# Then
                                Temp = 0.0#
                            Else
                                Temp = Math.Abs(100.0# * yk / y(i + 1))
                            End If
                            SValue = SValue + Temp
                    End Select
                Next i
                For i = N + 1 To If(fitted Is Nothing, 0, UBound(fitted))
                    CurrentIndex = ((i - 1) Mod Period) + 1
                    ' Each forecast takes the season slot of its own index. Example: Period 4, N =
                    ' 10, i = 11 uses slot 3, because 11 = 2 * 4 + 3.
                    fitted(i) = If(Model = 0, W1 + (i - N) * W2 + pred(CurrentIndex), (W1 + (i - N) * W2) * pred(CurrentIndex))
                Next i
        End Select
        ComputeSmoothingError = SValue / N
    End Function

    ''' <summary>
    ''' Minimizes ComputeSmoothingError over ND parameters using a Nelder-Mead simplex of ND + 1
    ''' vertices. Vertices are held in rows 1..ND + 1 of Vtet, with their errors in SValue. Each
    ''' round moves the worst vertex by reflection, expansion or contraction, or shrinks every
    ''' vertex toward the best. Iterations returns a count of error evaluations. The search stops
    ''' when the relative spread of errors falls below Conv or the count reaches MaxIter, then
    ''' writes the best vertex to Alpha, Beta and Gamma as far as ND allows.
    ''' </summary>
    Sub OptimizeSmoothingParameters(ByRef ND As Integer, ByRef NT As Integer, ByRef Iterations As Integer, ByRef Instructions As Integer, ByRef N As Integer, ByRef y As Double(), ByRef Alpha As Double, ByRef Beta As Double, ByRef Gamma As Double)
        Dim Conv As Double
        Dim i1 As Integer
        Dim BestSI2 As Integer
        Dim k As Integer
        Dim Trial As Integer
        Dim MaxIter As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim nPlusOne As Integer = ND + 1
        Dim Vtet(,) As Double
        Dim Centroid(ND) As Double
        ReDim Vtet(nPlusOne, ND)
        Dim Spread As Double
        Dim SumVtet As Double
        Dim Theta(ND) As Double
        Dim SValue(nPlusOne) As Double
        Dim WorstValue As Double
        Dim YY As Double
        Dim TrialValue As Double

        Conv = 0.000000001#
        MaxIter = 1000

        ' Vertices not set here stay at zero. For ND = 3 the start is (0,0,0.1), (0,0,0),
        ' (0.5,0,0) and (0,0.5,0).
        Select Case ND
            Case 1
                Vtet(2, 1) = 0.5
            Case 2
                Vtet(1, 2) = 1.0#
                Vtet(3, 1) = 1.0#
            Case 3
                Vtet(1, 3) = 0.1
                Vtet(3, 1) = 0.5
                Vtet(4, 2) = 0.5
        End Select
        For i1 = 1 To nPlusOne
            For i2 = 1 To ND
                Theta(i2) = Vtet(i1, i2)
            Next i2
            Select Case ND
                Case 2
                    SValue(i1) = ComputeSmoothingError(ND, NT, Instructions, Theta, N, y)
                Case 3
                    SValue(i1) = ComputeSmoothingError(ND, NT, Instructions, Theta, N, y)
            End Select
        Next i1
        Iterations = 0

        Do
            ' Centroid holds the sum over all vertices, worst included, rather than a mean;
            ' ProbeReflectedPoint removes the worst vertex's share itself. It is rebuilt here
            ' because a shrink overwrites it as scratch space.
            For i2 = 1 To ND
                SumVtet = 0.0#
                For i3 = 1 To nPlusOne
                    SumVtet = SumVtet + Vtet(i3, i2)
                Next i3
                Centroid(i2) = SumVtet
            Next i2

            Do
                ' k ends as the lowest error, BestSI2 as the highest error, and Trial as the
                ' second highest. The <= comparison makes ties pick the later row.
                k = 1
                If SValue(1) > SValue(2) Then
                    BestSI2 = 1
                    Trial = 2
                Else
                    BestSI2 = 2
                    Trial = 1
                End If

                For i1 = 1 To nPlusOne
                    If SValue(i1) <= SValue(k) Then k = i1
                    If SValue(i1) > SValue(BestSI2) Then
                        Trial = BestSI2
                        BestSI2 = i1
                    ElseIf SValue(i1) > SValue(Trial) AndAlso i1 <> BestSI2 Then
                        Trial = i1
                    End If
                Next i1

                ' Relative spread between the highest and lowest errors. For example, 1.02 and
                ' 1.00 give 2 * 0.02 / 2.02, about 0.0198.
                Spread = 2.0# * Math.Abs(SValue(BestSI2) - SValue(k)) / (Math.Abs(SValue(BestSI2)) + Math.Abs(SValue(k)))
                If Spread < Conv Then
                    ' The lowest-error vertex is swapped into row 1 before its values are
                    ' reported.
                    YY = SValue(1)
                    SValue(1) = SValue(k)
                    SValue(k) = YY
                    For i2 = 1 To ND
                        YY = Vtet(1, i2)
                        Vtet(1, i2) = Vtet(k, i2)
                        Vtet(k, i2) = YY
                    Next i2
                    Alpha = Vtet(1, 1)
                    If ND >= 2 Then Beta = Vtet(1, 2)
                    If ND >= 3 Then Gamma = Vtet(1, 3)
                    Exit Sub
                End If

                If Iterations >= MaxIter Then
                    Alpha = Vtet(k, 1)
                    If ND >= 2 Then Beta = Vtet(k, 2)
                    If ND >= 3 Then Gamma = Vtet(k, 3)
                    Exit Sub
                End If

                ' Two evaluations are assumed here. One is given back below when only the
                ' reflection runs, and a shrink adds ND.
                Iterations = Iterations + 2
                ' TFact -1 reflects the worst vertex w through the mean c of the others, giving 2c
                ' - w.
                TrialValue = ProbeReflectedPoint(Vtet, SValue, Centroid, ND, NT, BestSI2, -1.0#, Instructions, N, y)
                If TrialValue <= SValue(k) Then
                    ' A reflection below the best has already replaced the worst vertex. Probing
                    ' with factor 2 from that new vertex r gives 2r - c, which is 3c - 2w, twice
                    ' as far out.
                    TrialValue = ProbeReflectedPoint(Vtet, SValue, Centroid, ND, NT, BestSI2, 2.0#, Instructions, N, y)
                ElseIf TrialValue >= SValue(Trial) Then
                    ' The original worst error is kept because the reflection may already have
                    ' replaced it with a value between the second worst and the worst.
                    WorstValue = SValue(BestSI2)
                    '*	Contract the simplex.
                    TrialValue = ProbeReflectedPoint(Vtet, SValue, Centroid, ND, NT, BestSI2, 0.5, Instructions, N, y)
                    ' If contraction does not beat the original worst, every vertex except the
                    ' best moves halfway toward it and is re-scored. Exit Do then rebuilds the
                    ' centroid sums.
                    If TrialValue >= WorstValue Then
                        For i1 = 1 To nPlusOne
                            If i1 <> k Then
                                For i2 = 1 To ND
                                    Centroid(i2) = 0.5 * (Vtet(i1, i2) + Vtet(k, i2))
                                    Vtet(i1, i2) = Centroid(i2)
                                Next i2
                                SValue(i1) = ComputeSmoothingError(ND, NT, Instructions, Centroid, N, y)
                            End If
                        Next i1
                        Iterations = Iterations + ND
                        Exit Do
                    End If
                Else
                    ' A reflection between the best and the second worst is accepted on its own at
                    ' a cost of one evaluation.
                    Iterations = Iterations - 1
                End If
            Loop
        Loop
    End Sub

    ''' <summary>
    ''' Scores c * (1 - TFact) + w * TFact, where w is the vertex in row Trial and c = (S - w) / ND
    ''' is the mean of the other vertices taken from the sum S in Centroid. If that point beats row
    ''' Trial's error, it replaces that vertex and S is updated in place. The new error is returned
    ''' whether or not it was accepted.
    ''' </summary>
    Function ProbeReflectedPoint(ByRef Vtet(,) As Double, ByRef SValue() As Double, ByRef Centroid() As Double, ByRef ND As Integer, ByRef NT As Integer, ByRef Trial As Integer, ByRef TFact As Double, ByRef Instructions As Integer, ByRef N As Integer, ByRef y() As Double) As Double
        '*   Perform extrapolation step through the face opposite the trial vertex.
        Dim Factor As Double
        Dim OMC As Double
        Dim i2 As Integer
        Dim f(ND) As Double
        Dim SSIF1 As Double

        ' Factor * S - OMC * w expands to the formula above. Example: ND = 2 and TFact -1 give
        ' Factor 1 and OMC 2, so f = S - 2w = (S - w) - w = 2c - w.
        Factor = (1.0# - TFact) / ND
        OMC = Factor - TFact
        For i2 = 1 To ND
            f(i2) = Centroid(i2) * Factor - Vtet(Trial, i2) * OMC
        Next i2
        SSIF1 = ComputeSmoothingError(ND, NT, Instructions, f, N, y)
        If SSIF1 < SValue(Trial) Then
            SValue(Trial) = SSIF1
            For i2 = 1 To ND
                ' Adjusts the sum by the change in this one vertex instead of re-summing all of
                ' them.
                Centroid(i2) = Centroid(i2) - Vtet(Trial, i2) + f(i2)
                Vtet(Trial, i2) = f(i2)
            Next i2
        End If
        ProbeReflectedPoint = SSIF1
    End Function

    ''' <summary>
    ''' Brent minimization of one parameter over the interval between Bound1 and Bound2, given in
    ''' either order, for at most 100 steps from StartPoint. Instructions 0 scores with
    ''' AdditiveError and other values with MultiplicativeError. CurrentPoint is the best point so
    ''' far, LastPoint the second best and FirstPoint the previous LastPoint. NewI2 is the latest
    ''' step and NewI3 the step before it. The best point and its value are returned.
    ''' </summary>
    Sub MinimizeBrent(ByRef Instructions As Integer, ByRef N As Integer, ByRef ND As Integer, ByRef Poly As Double(), ByRef Bound1 As Double, ByRef StartPoint As Double, ByRef Bound2 As Double, ByRef BestPoint As Double, ByRef BestValue As Double)
        'Set variable equal to initial value for the parameters.
        Dim NewI2 As Double
        Dim LowerBound As Double
        Dim UpperBound As Double
        Dim GoldenRatio As Double
        Dim NewI3 As Double
        Dim OldOI As Double
        Dim NewzValue As Double
        Dim FirstZ As Double
        Dim LastZ As Double
        Dim CurrentZ As Double
        Dim NewI1 As Integer
        Dim k As Integer
        Dim StepP As Double
        Dim StepZ2 As Double
        Dim StepZ1 As Double
        Dim GoldenConv As Double
        Dim StepXNoTol As Double
        Dim StepX2 As Double
        Dim NewPoint As Double
        Dim FirstPoint As Double
        Dim LastPoint As Double
        Dim CurrentPoint As Double
        Dim MidPoint As Double
        Dim tol As Double
        Dim GoldenStep As Boolean

        k = 100
        ' Golden-section fraction (3 - √5) / 2, used to split the larger side of the bracket.
        GoldenRatio = 0.381966
        tol = 0.0000000001
        GoldenConv = 0.0000000000001
        If Bound1 < Bound2 Then
            LowerBound = Bound1
        Else
            LowerBound = Bound2
        End If
        If Bound1 > Bound2 Then
            UpperBound = Bound1
        Else
            UpperBound = Bound2
        End If
        FirstPoint = StartPoint
        LastPoint = FirstPoint
        CurrentPoint = FirstPoint
        NewI3 = 0.0#
        If Instructions = 0 Then
            CurrentZ = ObjectiveFunctions.AdditiveError(N, CurrentPoint, ND, Poly)
        Else
            CurrentZ = ObjectiveFunctions.MultiplicativeError(N, CurrentPoint, ND, Poly)
        End If
        FirstZ = CurrentZ
        LastZ = CurrentZ

        For NewI1 = 1 To k
            MidPoint = 0.5 * (LowerBound + UpperBound)
            ' The tolerance grows with the magnitude of the point: 1e-13 * |x| + 1e-10.
            StepXNoTol = GoldenConv * Math.Abs(CurrentPoint) + tol
            StepX2 = 2.0# * StepXNoTol
            ' This holds only when the point lies within twice the tolerance of both bounds, so
            ' the bracket has collapsed around it.
            If Math.Abs(CurrentPoint - MidPoint) <= StepX2 - 0.5 * (UpperBound - LowerBound) Then
                Exit For
            End If

            GoldenStep = True
            ' A parabolic step is tried only after a step larger than the tolerance. On the first
            ' pass NewI3 is 0, so a golden step is forced.
            If Math.Abs(NewI3) > StepXNoTol Then
                ' Fits a parabola through the three best points; its vertex lies StepP / StepZ2
                ' from CurrentPoint.
                StepZ1 = (CurrentPoint - LastPoint) * (CurrentZ - FirstZ)
                StepZ2 = (CurrentPoint - FirstPoint) * (CurrentZ - LastZ)
                StepP = (CurrentPoint - FirstPoint) * StepZ2 - (CurrentPoint - LastPoint) * StepZ1
                StepZ2 = 2.0# * (StepZ2 - StepZ1)
                If StepZ2 > 0.0# Then
                    StepP = -StepP
                End If
                StepZ2 = Math.Abs(StepZ2)
                OldOI = NewI3
                NewI3 = NewI2

                ' The parabola is accepted only if its step is under half the step before last and
                ' it lands strictly inside the bracket; otherwise a golden step is used.
                If Not (Math.Abs(StepP) >= Math.Abs(0.5 * StepZ2 * OldOI) Or StepP <= StepZ2 * (LowerBound - CurrentPoint) Or StepP >= StepZ2 * (UpperBound - CurrentPoint)) Then
                    GoldenStep = False
                    NewI2 = StepP / StepZ2
                    NewPoint = CurrentPoint + NewI2
                    ' A trial too close to a bound is replaced by a tolerance-sized step toward
                    ' the midpoint.
                    If NewPoint - LowerBound < StepX2 Or UpperBound - NewPoint < StepX2 Then
                        If MidPoint - CurrentPoint < 0.0# Then
                            NewI2 = -Math.Abs(StepXNoTol)
                        Else
                            NewI2 = Math.Abs(StepXNoTol)
                        End If
                    End If
                End If
            End If

            If GoldenStep Then
                ' The golden step goes into the larger side. Example: bounds 0 and 1 with x = 0.2
                ' give 0.8 * 0.381966, about 0.3056, so the trial is about 0.5056.
                If CurrentPoint >= MidPoint Then
                    NewI3 = LowerBound - CurrentPoint
                Else
                    NewI3 = UpperBound - CurrentPoint
                End If
                NewI2 = GoldenRatio * NewI3
            End If

            ' Steps are never shorter than the tolerance, so each new evaluation is at a distinct
            ' point.
            If Math.Abs(NewI2) >= StepXNoTol Then
                NewPoint = CurrentPoint + NewI2
            ElseIf NewI2 < 0.0# Then
                NewPoint = CurrentPoint - Math.Abs(StepXNoTol)
            Else
                NewPoint = CurrentPoint + Math.Abs(StepXNoTol)
            End If

            If Instructions = 0 Then
                NewzValue = ObjectiveFunctions.AdditiveError(N, NewPoint, ND, Poly)
            Else
                NewzValue = ObjectiveFunctions.MultiplicativeError(N, NewPoint, ND, Poly)
            End If

            ' A new point that is no worse becomes the best, and the old best becomes the bound on
            ' the far side.
            If NewzValue <= CurrentZ Then
                If NewPoint >= CurrentPoint Then
                    LowerBound = CurrentPoint
                Else
                    UpperBound = CurrentPoint
                End If
                FirstPoint = LastPoint
                FirstZ = LastZ
                LastPoint = CurrentPoint
                LastZ = CurrentZ
                CurrentPoint = NewPoint
                CurrentZ = NewzValue
            Else
                ' A worse new point becomes a bound and may still replace the second or third
                ' point used by later parabolas.
                If NewPoint < CurrentPoint Then
                    LowerBound = NewPoint
                Else
                    UpperBound = NewPoint
                End If

                If NewzValue <= LastZ Or LastPoint = CurrentPoint Then
                    FirstPoint = LastPoint
                    FirstZ = LastZ
                    LastPoint = NewPoint
                    LastZ = NewzValue
                ElseIf NewzValue <= FirstZ Or FirstPoint = CurrentPoint Or FirstPoint = LastPoint Then
                    FirstPoint = NewPoint
                    FirstZ = NewzValue
                End If
            End If
        Next NewI1

        ' Both outputs come from the best point found, whether the bracket collapsed or the 100
        ' steps ran out.
        BestPoint = CurrentPoint
        BestValue = CurrentZ
    End Sub
End Module
End Namespace
