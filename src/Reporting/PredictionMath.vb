' Estimates autoregressive moving average models for series that are read from index 1, and
' produces their residuals and impulse-response weights. FitArmaModel fits the autoregressive part
' with ComputeSchurReflectionCoefficients, filters the series with it, and hands the residuals to
' BuildPoleZeroModel. BuildPoleZeroModel calls ComputeLpcFromSignal twice, and that routine chains
' ComputeAutocorrelation into LevinsonDurbinRecursion. RunLatticeFilter and ComputeImpulseResponse
' work from coefficients that were estimated earlier. No state is kept between calls: every result
' comes back through ByRef arguments, so callers must size each array to hold the highest index a
' routine writes.
Namespace Reporting
    Module PredictionMath
'''<summary>
'''Fits an autoregressive moving average model: fits the autoregressive part,
'''filters the series with it and fits the moving average part to the residuals.
'''</summary>
    Public Sub FitArmaModel(ByRef seriesLength As Integer, _
            ByRef arOrder As Integer, _
            ByRef maOrder As Integer, _
            ByRef lagCount As Integer, _
            ByRef series() As Double, _
            ByRef variance As Double, _
            ByRef arCoefficients() As Double, _
            ByRef maCoefficients() As Double, _
            ByRef errorCode As Integer)
        ' errorCode is cleared first, so the early exit on a non-positive arOrder reports success.
        errorCode = 0
        ' The buffer must hold the seriesLength - arOrder residuals written below, and it grows if
        ' lagCount + arOrder - maOrder is larger.
        Dim residualLength As Integer = seriesLength - arOrder
        If lagCount + arOrder - maOrder > residualLength Then residualLength = lagCount + arOrder - maOrder
        Dim k, maError, t, residualCount As Integer
        Dim arVariance As Double
        Dim longOrder As Integer
        Dim work(lagCount) As Double
        Dim sum As Double
        Dim residuals(residualLength) As Double
        If arOrder <= 0 Then Exit Sub
        ' The coefficients follow the prediction-error sign: the error is series(t) plus, not
        ' minus, the weighted past values.
        ComputeSchurReflectionCoefficients(seriesLength, arOrder, series, arVariance, arCoefficients, errorCode)
        If errorCode <> 0 Then Exit Sub
        ' Filtering starts at arOrder + 1 so every lag exists; with seriesLength 100 and arOrder
        ' 2, residuals fill indices 1 to 98.
        For t = arOrder + 1 To seriesLength
            sum = series(t)
            For k = 1 To arOrder
                sum += arCoefficients(k) * series(t - k)
            Next k
            residuals(t - arOrder) = sum
        Next t
        If maOrder > 0 Then
            residualCount = seriesLength - arOrder
            ' The long autoregression is four times the moving average order, so maOrder 3 gives
            ' 12, which keeps maOrder below longOrder as BuildPoleZeroModel requires.
            longOrder = 4 * maOrder
            BuildPoleZeroModel(residualCount, maOrder, longOrder, residuals, variance, maCoefficients, maError)
            ' A failure in the moving average fit becomes code 5, while code 1 from the
            ' autoregressive fit passes through unchanged; variance is written only on this path.
            If maError <> 0 Then errorCode = 5
        End If
    End Sub

'''<summary>
'''Back-forecasts a series and filters it with the autoregressive and moving
'''average coefficients, returning the residuals and their sum of squares.
'''</summary>
    Public Sub RunLatticeFilter(ByRef residuals() As Double, _
            ByRef series() As Double, _
            ByRef backcasts() As Double, _
            ByRef arCoefficients() As Double, _
            ByRef maCoefficients() As Double, _
            ByRef offset As Integer, _
            ByRef seriesLength As Integer, _
            ByRef reserved As Integer, _
            ByRef backcastCount As Integer, _
            ByRef arOrder As Integer, _
            ByRef maOrder As Integer, _
            ByRef sumOfSquares As Double)
        ' Slot 0 of both coefficient arrays becomes -1 in the caller's arrays; the loops here
        ' start at k = 1 and never read it.
        arCoefficients(0) = -1
        maCoefficients(0) = -1
        Dim message As String
        Dim index, pastIndex, k As Integer
        Dim t As Integer = seriesLength - arOrder
        Dim arLimit, maLimit As Integer
        ' Time runs backwards, so backcasts(index + k) is already computed when read, except for
        ' the top maOrder slots, which are read as the caller left them.
        Do While t >= 1
            ' Time t maps to slot t + offset, so offset must be at least backcastCount for the
            ' negative times below to reach valid slots.
            index = t + offset
            backcasts(index) = series(index)
            For k = 1 To arOrder
                backcasts(index) -= arCoefficients(k) * series(index + k)
            Next k
            For k = 1 To maOrder
                backcasts(index) += maCoefficients(k) * backcasts(index + k)
            Next k
            t -= 1
        Loop
        ' Inverting the backward filter extends the series back to t = -backcastCount; at these
        ' times backcasts holds whatever the caller supplied, because the first pass stopped at t
        ' = 1.
        For t = 0 To 0 - backcastCount Step -1
            index = t + offset
            series(index) = backcasts(index)
            For k = 1 To arOrder
                series(index) += arCoefficients(k) * series(index + k)
            Next k
            For k = 1 To maOrder
                series(index) -= maCoefficients(k) * backcasts(index + k)
            Next k
        Next t
        sumOfSquares = 0
        ' Residuals are computed from the earliest back-forecast onwards, and lags that would
        ' reach slot 0 or below are dropped by the pastIndex > 0 test.
        For t = 1 - backcastCount To seriesLength
            index = t + offset
            residuals(index) = series(index)
            message = ""
            ' The test sees the copied series value before the filter terms are applied; above
            ' 1e20 the pass stops and returns -100, a value no real sum of squares can take.
            If Math.Abs(residuals(index)) > 1.0E+20 Then
                sumOfSquares = -100
                Exit Sub
            End If
            For k = 1 To arOrder
                pastIndex = index - k
                If pastIndex > 0 Then residuals(index) -= arCoefficients(k) * series(pastIndex)
            Next k
            For k = 1 To maOrder
                pastIndex = index - k
                If pastIndex > 0 Then residuals(index) += maCoefficients(k) * residuals(pastIndex)
            Next k
            ' Only observed times t >= 1 are scored; back-forecast residuals serve only as past
            ' terms.
            If t > 0 Then sumOfSquares += residuals(index) * residuals(index)
        Next t
    End Sub

'''<summary>
'''Recursively computes coefficients for autoregressive processes of orders
'''1 through maxOrder from the forward and backward prediction errors.
'''</summary>
    Public Sub ComputeSchurReflectionCoefficients(ByRef seriesLength As Integer, _
            ByRef maxOrder As Integer, _
            ByRef series() As Double, _
            ByRef variance As Double, _
            ByRef coefficients() As Double, _
            ByRef errorCode As Integer)
        Dim denominator As Double
        Dim backward() As Double
        Dim forward(seriesLength) As Double
        ReDim backward(seriesLength)
        errorCode = 0
        variance = 0.0!
        ' Twice the total sum of squares is the starting denominator, because forward and backward
        ' energies are equal at order 0; divided by seriesLength it is the order-0 variance.
        For t As Integer = 1 To seriesLength
            variance += series(t) * series(t)
        Next t
        denominator = variance * 2.0!
        variance = variance / seriesLength
        If maxOrder = 0 Then Exit Sub
        For t As Integer = 1 To seriesLength
            forward(t) = series(t)
            backward(t) = series(t)
        Next t
        Dim ratio As Double = 1.0!
        Dim order As Integer = 0
        Do
            order += 1
            Dim numerator As Double = 0
            For t As Integer = order + 1 To seriesLength
                numerator += forward(t) * backward(t - 1)
            Next t
            ' The error energy is updated rather than summed afresh: it is scaled by the previous
            ' 1 - reflection^2, and the two end terms leaving the shrinking range are removed.
            denominator = ratio * denominator - forward(order) ^ 2 - backward(seriesLength) ^ 2
            Dim reflection As Double = -2 * numerator / denominator
            ratio = 1 - reflection ^ 2
            variance = variance * ratio
            ' A non-positive ratio means |reflection| >= 1; the routine then stops with errorCode
            ' 1 before storing this order's coefficient.
            If ratio <= 0 Then
                errorCode = 1
                Exit Sub
            End If
            coefficients(order) = reflection
            ' Earlier coefficients update in mirrored pairs using the old values saved in temp. At
            ' order 4, t = 1 pairs with 3, and t = 2 pairs with itself, so it is updated only
            ' once.
            If order <> 1 Then
                Dim half As Integer = order \ 2
                For t As Integer = 1 To half
                    Dim mirror As Integer = order - t
                    Dim temp As Double = coefficients(t)
                    coefficients(t) += reflection * coefficients(mirror)
                    If t <> mirror Then coefficients(mirror) += reflection * temp
                Next t
            End If
            ' The error sequences are not needed after the last order, so the loop ends before
            ' they are updated.
            If order = maxOrder Then Exit Sub
            ' Going downward lets backward(t - 1) still hold the previous order's value when it is
            ' used.
            For t As Integer = seriesLength To order + 1 Step -1
                Dim temp As Double = forward(t)
                forward(t) = temp + reflection * backward(t - 1)
                backward(t) = backward(t - 1) + reflection * temp
            Next t
        Loop
    End Sub

'''<summary>
'''Computes the sample autocovariances for lags 1 through maxLag, and the variance (lag 0).
'''</summary>
    Public Sub ComputeAutocorrelation(ByRef seriesLength As Integer, _
            ByRef maxLag As Integer, _
            ByRef series() As Double, _
            ByRef variance As Double, _
            ByRef autocovariances() As Double)
        ' Each lag divides by seriesLength rather than by the count of products: length 5 at lag 2
        ' gives three products over 5. Any lag of seriesLength or more yields 0, and index 0 of
        ' autocovariances is left untouched.
        For lag As Integer = 0 To maxLag
            Dim sum As Double = 0.0!
            For t As Integer = 1 To seriesLength - lag
                sum += series(t + lag) * series(t)
            Next t
            If lag = 0 Then
                variance = sum / seriesLength
            Else
                autocovariances(lag) = sum / seriesLength
            End If
        Next lag
    End Sub

'''<summary>
'''Uses Durbin's Recursion to solve the Yule Walker Equations.
'''</summary>
    Public Sub LevinsonDurbinRecursion(ByRef order As Integer, _
            ByRef initialVariance As Double, _
            ByRef autocovariances() As Double, _
            ByRef variance As Double, _
            ByRef coefficients() As Double, _
            ByRef errorCode As Integer)
        variance = initialVariance
        errorCode = 0
        ' With order 0, variance comes back as initialVariance and the coefficients are untouched.
        If order = 0 Then Exit Sub
        Dim k As Integer
        Dim currentOrder As Integer = 0L
        Do
            currentOrder += 1
            Dim half, mirror As Integer
            ' sum is the lag-m covariance plus the lower-order model's weighted covariances, which
            ' is the part that model leaves unexplained.
            Dim sum As Double = autocovariances(currentOrder)
            If currentOrder <> 1 Then
                For k = 1 To currentOrder - 1
                    sum += coefficients(k) * autocovariances(currentOrder - k)
                Next k
            End If
            Dim reflection As Double = -sum / variance
            variance = variance * (1 - reflection * reflection)
            ' A non-positive variance means |reflection| >= 1, so the recursion stops with
            ' errorCode 1.
            If variance <= 0 Then
                errorCode = 1
                Exit Sub
            End If
            coefficients(currentOrder) = reflection
            ' Mirrored pairs update together; for example, at order 3 coefficient 1 takes
            ' reflection times coefficient 2, and coefficient 2 takes reflection times the old
            ' coefficient 1.
            If currentOrder <> 1L Then
                half = currentOrder \ 2
                For k = 1L To half
                    mirror = currentOrder - k
                    sum = coefficients(k)
                    coefficients(k) = sum + reflection * coefficients(mirror)
                    If k <> mirror Then coefficients(mirror) = coefficients(mirror) + reflection * sum
                Next k
            End If
        Loop While currentOrder < order
    End Sub

'''<summary>
'''Estimates moving average coefficients by fitting a long autoregression to the
'''series and then an autoregression of the given order to its coefficients.
'''</summary>
    Public Sub BuildPoleZeroModel(ByRef seriesLength As Integer, _
            ByRef maOrder As Integer, _
            ByRef longOrder As Integer, _
            ByRef series() As Double, _
            ByRef variance As Double, _
            ByRef maCoefficients() As Double, _
            ByRef errorCode As Integer)
        Dim k, coefficientCount As Integer
        Dim coefficientVariance As Double
        Dim longCoefficients(longOrder + 1) As Double
        ' An out-of-range order returns early, leaving maCoefficients untouched and errorCode as
        ' the caller passed it.
        If maOrder <= 0 Or maOrder >= longOrder Then Exit Sub
        ' variance is the error variance of this long autoregression.
        ComputeLpcFromSignal(seriesLength, longOrder, 1, series, variance, longCoefficients, errorCode)
        If errorCode <> 0 Then Exit Sub
        ' The downward shift moves each value before its slot is overwritten, which leaves the
        ' sequence 1, a1 to aL in slots 1 to longOrder + 1, the extra slot from the array's
        ' sizing.
        For k = longOrder To 1 Step -1
            longCoefficients(k + 1) = longCoefficients(k)
        Next k
        longCoefficients(1) = 1
        coefficientCount = longOrder + 1
        ' Fitting order maOrder to that coefficient sequence as if it were a series yields
        ' maCoefficients; its variance is discarded.
        ComputeLpcFromSignal(coefficientCount, maOrder, 1, longCoefficients, coefficientVariance, maCoefficients, errorCode)
    End Sub

    ''' <summary>
    ''' Computes impulse-response weights with the recursion weights(t) = sum of arCoefficients(k)
    ''' times weights(t - k), minus maCoefficients(t) for t up to maOrder, where lags before 0 count
    ''' as zero. The += accumulation assumes the weights arrive as zero. For example, an
    ''' autoregressive coefficient of 0.5 and a moving average coefficient of 0.3 give 1, 0.2, 0.1,
    ''' 0.05. Slot 0 of all three arrays is set to 1.
    ''' </summary>
    Public Sub ComputeImpulseResponse(ByRef weightCount As Integer, _
            ByRef arOrder As Integer, _
            ByRef maOrder As Integer, _
            ByRef arCoefficients() As Double, _
            ByRef maCoefficients() As Double, _
            ByRef weights() As Double)
        arCoefficients(0) = 1.0!
        maCoefficients(0) = 1.0!
        weights(0) = 1.0!
        For t As Integer = 1 To weightCount
            For k As Integer = 1 To arOrder
                Dim coefficient As Double, previous As Double
                If k > 0 And k <= arOrder Then
                    coefficient = arCoefficients(k)
                Else
                    coefficient = 0.0!
                End If
                If t - k >= 0 Then
                    previous = weights(t - k)
                Else
                    previous = 0.0!
                End If
                weights(t) += coefficient * previous
            Next k
            If t > 0 And t <= maOrder Then weights(t) -= maCoefficients(t)
        Next t
    End Sub

'''<summary>
'''Fits an autoregressive model of the given order to a series from its
'''sample autocovariances.
'''</summary>
    Public Sub ComputeLpcFromSignal(ByRef seriesLength As Integer, _
            ByRef order As Integer, _
            ByRef mode As Integer, _
            ByRef series() As Double, _
            ByRef variance As Double, _
            ByRef coefficients() As Double, _
            ByRef errorCode As Integer)
        ' Lags 1 to order feed the recursion, and the lag-0 value seeds it, so variance returns
        ' that value reduced by each 1 - reflection^2 factor.
        Dim autocovariances(order) As Double
        Dim zeroLagVariance As Double
        ComputeAutocorrelation(seriesLength, order, series, zeroLagVariance, autocovariances)
        Dim startVariance As Double = zeroLagVariance
        LevinsonDurbinRecursion(order, startVariance, autocovariances, variance, coefficients, errorCode)
    End Sub

End Module
End Namespace
