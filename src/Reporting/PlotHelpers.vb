' Keeps plot data arrays large enough as points are added and tracks the smallest and largest
' values seen, and separately evaluates a numeric function of one value by either a series or a
' continued fraction. The three array overloads apply identical logic and differ only in element
' type. Callers pass the count, bound, min and max by reference, so growth and range carry over
' from call to call.
Namespace Reporting
Module PlotHelpers

    ''' <summary>
    ''' When count passes upperBound, the bound grows by 10 and the array is resized keeping its
    ''' elements; for example, count 11 with bound 10 gives bound 20 and indices 0 to 20. One call
    ''' grows the array only once, so count must not exceed upperBound by more than 10.
    ''' </summary>
    Public Sub ExpandArrayAndTrackRange(ByRef count As Integer, ByRef upperBound As Double, ByRef values() As ChartTypes.LinePlotPart, ByRef minValue As Double, ByRef maxValue As Double, ByRef newValue As Double)

        If count > upperBound Then
            upperBound = upperBound + 10
            ReDim Preserve values(CInt(upperBound))
        End If

        ' minValue and maxValue are only ever moved outward by newValue and never reset, so their
        ' starting values stand until some point passes them; a value of -1.7E+308 never counts.
        If newValue <> -1.7E+308 Then
            If newValue > maxValue Then maxValue = newValue
            If newValue < minValue Then minValue = newValue
        End If

    End Sub

    ''' <summary>
    ''' Same growth and range rule as the overload above, for ScatterPlots.LinePlotArrayType arrays.
    ''' </summary>
    Public Sub ExpandArrayAndTrackRange(ByRef count As Integer, ByRef upperBound As Double, ByRef values() As ScatterPlots.LinePlotArrayType, ByRef minValue As Double, ByRef maxValue As Double, ByRef newValue As Double)

        If count > upperBound Then
            upperBound = upperBound + 10
            ReDim Preserve values(CInt(upperBound))
        End If

        If newValue <> -1.7E+308 Then
            If newValue > maxValue Then maxValue = newValue
            If newValue < minValue Then minValue = newValue
        End If

    End Sub

    ''' <summary>
    ''' Same growth and range rule again, for ScatterPlots.LinePlotPointType arrays.
    ''' </summary>
    Public Sub ExpandArrayAndTrackRange(ByRef count As Integer, ByRef upperBound As Double, ByRef values() As ScatterPlots.LinePlotPointType, ByRef minValue As Double, ByRef maxValue As Double, ByRef newValue As Double)

        If count > upperBound Then
            upperBound = upperBound + 10
            ReDim Preserve values(CInt(upperBound))
        End If

        If newValue <> -1.7E+308 Then
            If newValue > maxValue Then maxValue = newValue
            If newValue < minValue Then minValue = newValue
        End If

    End Sub

    ''' <summary>
    ''' Returns 0 below -10 and 0.7978846 when the absolute input is under 1e-6. Otherwise it sums a
    ''' series for absolute values up to 2, or takes continued-fraction convergents beyond that,
    ''' stopping once the change reaches tolerance.
    ''' </summary>
    Public Sub ComputeBesselFunction(ByRef inputValue As Double, ByRef result As Double, ByRef tolerance As Double)

        Const SqrtTwoOverPi As Double = 0.7978846 '    square root of 2/PI

        Dim termIndex As Double, num0 As Double, num1 As Double, num2 As Double, xSquared As Double, den0 As Double, den1 As Double, den2 As Double, term As Double, previousValue As Double, sign As Double, value As Double, lowerBound As Double
        Dim absX As Double

        result = 0
        If inputValue < -10 Then Exit Sub

        result = SqrtTwoOverPi

        absX = Math.Abs(inputValue)

        lowerBound = 0.000001

        If absX < lowerBound Then Exit Sub

        sign = 1
        If inputValue < 0 Then sign = -1

        'absolute value is less than or equal to 2
        If absX <= 2 Then

            previousValue = 0
            termIndex = 1
            value = absX
            term = absX
            xSquared = absX * absX


            'Maclaurin series
            Do
                ' Each term is the previous one times x² over the next odd number: for x = 1 the
                ' terms run 1, 1/3, 1/15, 1/105. Terms never go negative, so a negative tolerance
                ' would never end the loop.
                termIndex = termIndex + 2
                previousValue = value
                term = term * xSquared / termIndex
                value = value + term
            Loop While term > tolerance

            ' The sign of inputValue enters only here, deciding whether the summed series is
            ' subtracted or added in the denominator.
            result = 1 / (1.2533141 * Math.Exp(0.5 * xSquared) - sign * value)
            Exit Sub

        End If

        'absolute value is greater than 2
        'Laplace continued fraction

        termIndex = 2
        den1 = absX
        previousValue = absX
        num1 = absX * absX + 1
        num2 = absX * (num1 + 2)
        den2 = num1 + 1
        value = num2 / den2

        ' Numerator and denominator each follow p_k = x·p_(k−1) + k·p_(k−2), and the loop stops
        ' when the newest convergent is no more than tolerance above both of the two before it.
        Do
            termIndex = termIndex + 1
            num0 = num1
            num1 = num2
            num2 = absX * num1 + termIndex * num0
            den0 = den1
            den1 = den2
            den2 = absX * den1 + termIndex * den0
            term = previousValue
            previousValue = value
            value = num2 / den2
        Loop While ((value - term) > tolerance) Or ((value - previousValue) > tolerance)

        result = value

        ' Inputs from -10 to -2 reuse the continued fraction computed on the absolute value and
        ' then transform it; positive inputs return value unchanged.
        If sign < 0 Then
            result = value / (2.5066282 * Math.Exp(0.5 * absX * absX) * value - 1)
        End If

    End Sub

End Module
End Namespace
