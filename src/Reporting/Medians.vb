Namespace Reporting
''' <summary>
''' Percentile positions count from 1, so the routines read data from subscript 1 upward. Methods 1
''' to 5 share one position rule: Fix splits the position into a whole order statistic and a
''' fractional weight.
''' </summary>
Module Medians
    Public Function PercentileByIndex(ByVal method As Integer, ByVal fraction As Double, ByVal count As Integer, ByVal values() As Double, ByVal ranks() As Integer) As Double

        'function finds the ogive value at a fraction of the number
        'of elements. an ogive value is one that is
        'sometimes interpolated from the order statistics; the percentiles
        'and variants of order statistics are used for finding ogive values.
        'order statistics are formed from the data vector values() through
        'the rank vector ranks(), where ranks(I) gives the subscript of the
        'I-th smallest data point. fraction is a value with 0 < fraction <= 1.
        'if wanting the Pth percentile, set fraction = P/100. if wanting the
        '95th percentile, set fraction = .95
        'method defines which variant to obtain:
        '            1: interpolated order statistics, position (N + 1) * fraction.
        '            2: interpolated order statistics, position N * fraction.
        '            3: nearest-neighbor order statistics.
        '            4: next higher order statistic.
        '            5: mid order statistics.
        'count is the number of data points

        Dim upperPos As Double
        Dim lowerPos As Double
        Dim weight As Double
        Dim lowerIndex As Integer
        Dim upperIndex As Integer
        Dim total As Double

        ' Stays 0.0 when method is outside 1 to 5, because no case assigns it.
        Dim result As Double = 0.0

        total = count
        Select Case method
            Case 1, 2, 4, 5
                Dim position As Double
                If method = 1 Then
                    ' (N + 1) * fraction exceeds N once fraction > N/(N + 1). For example, N=10
                    ' and fraction .95 give 10.45, which is capped to 10 so the upper subscript
                    ' stays at N.
                    position = fraction * (total + 1)
                    If position > total Then
                        position = total
                    End If
                Else
                    position = fraction * total
                End If
                lowerPos = Fix(position)
                ' A position below 1 falls back to the smallest value. The weight then comes out
                ' negative and is reset to 0 below, so the result is exactly the first order
                ' statistic.
                If lowerPos < 1.0 Then
                    lowerPos = 1.0
                    upperPos = 1.0
                Else
                    upperPos = lowerPos + 1
                    ' At the top both subscripts point at the largest value, so interpolation or
                    ' averaging there returns that value unchanged.
                    If upperPos > total Then
                        upperPos = total
                    End If
                End If
                lowerIndex = CInt(lowerPos)
                upperIndex = CInt(upperPos)
                ' Example for methods 1 and 2 with N=10 and fraction .25. Method 1 gives position
                ' 2.75, which blends .25 of the 2nd value with .75 of the 3rd. Method 2 gives
                ' position 2.5, which blends .5 of each.
                weight = position - lowerPos
                If weight < 0.0 Then weight = 0.0
                Select Case method
                    ' A zero weight means the position lands exactly on an order statistic, so
                    ' that value is taken. Any fractional part moves up to the next higher value.
                    Case 4
                        If weight = 0.0 Then
                            result = values(ranks(lowerIndex))
                        Else
                            result = values(ranks(upperIndex))
                        End If

                    Case 5
                        ' Only an exact position averages two neighbours. For example, N=10 and
                        ' fraction .5 give position 5, the mean of the 5th and 6th values.
                        If weight = 0.0 Then
                            result = (values(ranks(lowerIndex)) + values(ranks(upperIndex))) / 2.0
                        Else
                            result = values(ranks(upperIndex))
                        End If
                    Case 1, 2
                        result = (1.0 - weight) * values(ranks(lowerIndex)) + weight * values(ranks(upperIndex))
                End Select
            Case 3
                ' Adding 0.5 before Fix rounds halves upward for non-negative positions. For
                ' example, N=10 and fraction .45 give 4.5 + .5 = 5, the 5th value, where CInt(4.5)
                ' would give 4.
                lowerPos = Fix(fraction * total + 0.5)
                If lowerPos < 1.0 Then
                    lowerPos = 1.0
                End If

                If lowerPos > total Then
                    lowerPos = total
                End If

                lowerIndex = CInt(lowerPos)
                result = values(ranks(lowerIndex))
        End Select

        Return result

    End Function

    Public Function PercentileWithRanks(ByVal method As Integer, ByVal fraction As Double, ByVal count As Integer, ByVal values() As Double, ByVal ranks() As Integer, ByVal uniqueCount As Integer, ByVal limits() As Double) As Double

        'function finds the ogive value at a fraction of the number
        'of elements. an ogive value is one that is
        'sometimes interpolated from the order statistics; the percentiles
        'and variants of order statistics are used for finding ogive values.
        'order statistics are formed from the data vector values() through
        'the rank vector ranks(), where ranks(I) gives the subscript of the
        'I-th smallest data point. fraction is a value with 0 < fraction <= 1.
        'if wanting the Pth percentile, set fraction = P/100. if wanting the
        '95th percentile, set fraction = .95
        'method defines which variant to obtain:
        '         method may only take on values 1,2,3,4 or 5
        '            1: interpolated order statistics, position (N + 1) * fraction.
        '            2: interpolated order statistics, position N * fraction.
        '            3: nearest-neighbor order statistics.
        '            4: next higher order statistic.
        '            5: mid order statistics.
        'count is the number of data points
        'uniqueCount - when zero, the data points are used one by one;
        '         otherwise limits() holds the cumulative positions of the data points
        'limits(I) - cumulative positions; limits(count) is the total

        Dim weight, lowerPos, upperPos As Double
        Dim lowerIndex, upperIndex, lowerFound, upperFound As Integer
        Dim total As Double

        Dim result As Double = 0.0

        ' With grouped data the positions run over the cumulative total in limits(count), not over
        ' the number of entries.
        If uniqueCount = 0 Then
            total = count
        Else
            total = limits(count)
        End If

        Select Case method
            Case 1, 2, 4, 5
                Dim position As Double
                If method = 1 Then
                    position = fraction * (total + 1)
                    If position > total Then
                        position = total
                    End If
                Else
                    position = fraction * total
                End If

                ' The goal here is to interpolate between successive order values.  That is,
                ' once the position is computed as a fractional value, we need to go (in percentage
                ' terms) fractionally this far between the first order value
                ' and the second order value.  The weight is the fraction
                ' being interpolated.
                lowerPos = Fix(position)
                If lowerPos < 1.0 Then
                    lowerPos = 1.0
                    upperPos = 1.0
                Else
                    upperPos = lowerPos + 1
                    If upperPos > total Then
                        upperPos = total
                    End If
                End If
                ' Whole positions are turned into entry subscripts through the cumulative limits.
                ' Each subscript is capped at count so it stays a valid subscript of ranks().
                If uniqueCount > 0 Then
                    lowerFound = DataTypeComparer.FindLimitIndex(count, limits, lowerPos)
                    upperFound = DataTypeComparer.FindLimitIndex(count, limits, upperPos)
                    lowerIndex = lowerFound + 1
                    If lowerIndex > count Then lowerIndex = count
                    upperIndex = upperFound + 1
                    If upperIndex > count Then upperIndex = count
                Else
                    lowerIndex = CInt(lowerPos)
                    upperIndex = CInt(upperPos)
                End If

                ' The weight is taken from the cumulative positions, so interpolation happens
                ' between the entries that hold those positions.
                weight = position - lowerPos

                If weight < 0.0 Then weight = 0.0
                Select Case method
                    Case 4
                        If weight = 0.0 Then
                            result = values(ranks(lowerIndex))
                        Else
                            result = values(ranks(upperIndex))
                        End If

                    Case 5
                        If weight = 0.0 Then
                            result = (values(ranks(lowerIndex)) + values(ranks(upperIndex))) / 2.0
                        Else
                            result = values(ranks(upperIndex))
                        End If
                    Case 1, 2
                        result = (1.0 - weight) * values(ranks(lowerIndex)) + weight * values(ranks(upperIndex))
                End Select
            Case 3
                lowerPos = Fix(fraction * total + 0.5)
                upperPos = 1.0
                If lowerPos < 1.0 Then
                    lowerPos = 1.0
                End If
                If lowerPos > total Then
                    lowerPos = total
                End If
                If uniqueCount > 0 Then
                    lowerFound = DataTypeComparer.FindLimitIndex(count, limits, lowerPos)
                    upperFound = DataTypeComparer.FindLimitIndex(count, limits, upperPos)
                    lowerIndex = lowerFound + 1
                    If lowerIndex > count Then lowerIndex = count
                    upperIndex = upperFound + 1
                    If upperIndex > count Then upperIndex = count
                Else
                    lowerIndex = CInt(lowerPos)
                    upperIndex = CInt(upperPos)
                End If

                result = values(ranks(lowerIndex))
        End Select

        Return result

    End Function

    ''' <summary>
    ''' Same methods as PercentileByIndex, but values() must already be sorted ascending from
    ''' subscript 1, because no rank vector is used.
    ''' </summary>
    Public Function PercentileValue(ByVal method As Integer, ByVal fraction As Double, ByVal count As Integer, ByRef values() As Double) As Double

        Dim weight, lowerPos, upperPos As Double
        Dim lowerIndex, upperIndex As Integer
        Dim total As Double = CDbl(count)
        Dim position As Double
        Dim result As Double

        Select Case method
            Case 1, 2, 4, 5
                If method = 1 Then
                    position = fraction * (total + 1.0)
                    If position > total Then
                        position = total
                    End If
                Else
                    position = fraction * total
                End If

                lowerPos = Fix(position)
                If lowerPos < 1.0 Then
                    lowerPos = 1.0
                    upperPos = 1.0
                Else
                    upperPos = lowerPos + 1
                    If upperPos > total Then
                        upperPos = total
                    End If
                End If
                lowerIndex = CInt(lowerPos)
                upperIndex = CInt(upperPos)
                weight = position - lowerPos
                If weight < 0.0 Then weight = 0.0
                If method = 4 Then
                    If weight = 0.0 Then
                        result = values(lowerIndex)
                    Else
                        result = values(upperIndex)
                    End If
                ElseIf method = 5 Then
                    If weight = 0.0 Then
                        result = (values(lowerIndex) + values(upperIndex)) / 2.0
                    Else
                        result = values(upperIndex)
                    End If
                Else
                    result = (1.0 - weight) * values(lowerIndex) + weight * values(upperIndex)
                End If

            Case 3
                lowerPos = Fix(fraction * total + 0.5)
                If lowerPos < 1.0 Then

                    lowerPos = 1.0
                End If

                If lowerPos > total Then
                    lowerPos = total
                End If

                lowerIndex = CInt(lowerPos)
                result = values(lowerIndex)
        End Select

        Return result

    End Function
    Public Function InterquartileRangeWeighted(ByRef first As Integer, ByRef last As Integer, ByRef values() As Double, ByRef counts() As Integer) As Double

        'function finds the interquartile range from the
        'data array values() and the cumulative count array counts().
        'first and third quartiles are obtained using the interpolated
        'order statistics algorithm. the IQR is the difference between
        'the third and first quartiles.

        Dim result As Double
        Dim upperLow, upperHigh As Integer
        Dim upperWeight, lowerWeight As Double
        Dim lowerLowIndex, lowerHighIndex, upperLowIndex, upperHighIndex, lowerLow, lowerHigh As Integer
        Dim lowerPos As Double

        ' Number of points in first..last, taken from the cumulative counts. counts(first - 1)
        ' must therefore be readable.
        Dim total As Integer = counts(last) - counts(first - 1)
        ' Quartile positions use (N - 1) * p + 1. For example, N=10 gives 3.25 for the first
        ' quartile and 7.75 for the third.
        lowerPos = (total - 1) * 0.25 + 1.0
        lowerLow = CInt(Int(lowerPos))
        ' -Int(-x) is the ceiling, so an exact position gives equal low and high ranks. For 3.25
        ' the ranks are 3 and 4, with weight .25.
        lowerHigh = CInt(-Int(-lowerPos))

        lowerLowIndex = DataTypeComparer.FindCumulativeIndex(first, last, counts, lowerLow)
        lowerHighIndex = DataTypeComparer.FindCumulativeIndex(first, last, counts, lowerHigh)

        Dim upperPos As Double = (total - 1) * 0.75 + 1.0
        upperLow = CInt(Int(upperPos))
        upperHigh = CInt(-Int(-upperPos))

        upperLowIndex = DataTypeComparer.FindCumulativeIndex(first, last, counts, upperLow)
        upperHighIndex = DataTypeComparer.FindCumulativeIndex(first, last, counts, upperHigh)
        lowerWeight = lowerPos - lowerLow
        upperWeight = upperPos - upperLow
        Dim firstQuartile, thirdQuartile As Double
        ' Weights at or below 1e-10 are treated as zero, so the lower value is used alone rather
        ' than blended.
        If lowerWeight > 0.0000000001 Then
            firstQuartile = (1.0 - lowerWeight) * values(lowerLowIndex) + lowerWeight * values(lowerHighIndex)
        Else
            firstQuartile = values(lowerLowIndex)
        End If
        If upperWeight > 0.0000000001 Then
            thirdQuartile = (1.0 - upperWeight) * values(upperLowIndex) + upperWeight * values(upperHighIndex)
        Else
            thirdQuartile = values(upperLowIndex)
        End If
        result = thirdQuartile - firstQuartile

        Return result

    End Function
    Public Function InterquartileRange(ByRef count As Integer, ByRef values() As Double) As Double

        'function finds the interquartile range from
        'the data array values() by simply subtracting the first quartile
        'value from the third quartile value

        'ARGUMENTS:
        'count - number of data points (input)
        'values - sorted data vector (input)
        'result - function result (output)

        Dim result As Double
        Dim upperIndex, lowerIndex As Integer
        Select Case count
            ' Fewer than two points have no spread, so the range is 0.
            Case 0, 1
                result = 0
            Case Else
                ' CInt rounds halves to even. For example, count=5 gives CInt(4.5) = 4 and
                ' CInt(1.5) = 2, so the range is values(4) - values(2).
                upperIndex = CInt(0.75 * (count + 1))
                If upperIndex < 1 Then
                    upperIndex = 1
                End If
                If upperIndex > count Then
                    upperIndex = count
                End If
                lowerIndex = CInt(0.25 * (count + 1))
                If lowerIndex < 1 Then
                    lowerIndex = 1
                End If
                If lowerIndex > count Then
                    lowerIndex = count
                End If
                result = values(upperIndex) - values(lowerIndex)

        End Select

        Return result

    End Function
    Public Sub FillPercentiles(ByRef count As Integer, ByRef values() As Double, ByRef ranks() As Integer, ByRef method As Integer, ByRef fractionCount As Integer, ByRef fractions() As Double, ByRef results() As Double)

        Dim index As Integer
        ' With uniqueCount 0, PercentileWithRanks does not read limits. The array only fills the
        ' argument.
        Dim limits(1) As Double
        For index = 1 To fractionCount
            ' The extremes are read straight from the smallest and largest ranked values rather
            ' than going through the chosen method.
            If fractions(index) = 1.0 Then
                results(index) = values(ranks(count))
            ElseIf fractions(index) = 0.0 Then
                results(index) = values(ranks(1))
            Else
                ' fractions() and results() are read and written at subscripts 1 to fractionCount.
                results(index) = PercentileWithRanks(method, fractions(index), count, values, ranks, 0, limits)
            End If
        Next index
        Array.Clear(limits, 0, limits.Length)

    End Sub
    Public Sub SetScatterPlotType(ByRef index1 As Integer, ByRef index2 As Integer, ByRef index3 As Integer, ByRef plotType As ScatterPlots.ScatterPlotType)

    End Sub
    Public Function PercentileAtPosition(ByRef method As Integer, ByRef fraction As Double, ByRef position As Integer, ByRef values() As Double, ByRef counts() As Integer) As Double

        'function finds the ogive value at a fraction of the number
        'of elements, where counts() holds the cumulative counts of the
        'sorted data points in values() and counts(position) is the total.
        'method defines which variant to obtain:
        '            1: interpolated order statistics, position (N + 1) * fraction.
        '            2: interpolated order statistics, position N * fraction.
        '            3: nearest-neighbor order statistics.
        '            4: next higher order statistic.
        '            5: mid order statistics.

        Dim result As Double

        ' counts() is cumulative, so counts(position) is the total number of points over the
        ' position entries in values().
        Dim total As Double = counts(position)
        Dim weight As Double
        Dim rankPos As Double
        Dim lowerRank As Integer
        Dim upperRank As Integer
        Dim lowerFound As Integer
        Dim upperFound As Integer
        Dim lowerIndex As Integer
        Dim upperIndex As Integer
        Dim startIndex As Integer
        Select Case method
            Case 1, 2, 4, 5

                If method = 1 Then
                    rankPos = fraction * (total + 1)
                    If rankPos > total Then
                        rankPos = total
                    End If
                Else
                    rankPos = fraction * total
                End If
                lowerRank = CInt(Fix(rankPos))
                If lowerRank < 1.0 Then
                    lowerRank = 1
                    upperRank = 1
                Else
                    ' The upper rank is capped at the total, so the last rank maps to the last
                    ' entry.
                    upperRank = CInt(lowerRank + 1.0)
                    If upperRank > total Then
                        upperRank = CInt(total)
                    End If
                End If

                startIndex = 1
                lowerFound = DataTypeComparer.FindCumulativeIndex(startIndex, position, counts, lowerRank)
                startIndex = 1
                upperFound = DataTypeComparer.FindCumulativeIndex(startIndex, position, counts, upperRank)
                ' The search result is shifted by one and capped at position, so values() is only
                ' read at entries 1 to position.
                lowerIndex = 1 + lowerFound
                If lowerIndex > position Then
                    lowerIndex = position
                End If
                upperIndex = 1 + upperFound
                If upperIndex > position Then
                    upperIndex = position
                End If
                ' The weight is measured in rank space, so interpolation runs between the entries
                ' holding the two neighbouring ranks.
                weight = rankPos - lowerRank
                If weight < 0.0 Then weight = 0.0
                If method = 4 Then
                    If weight = 0.0 Then
                        result = values(lowerIndex)
                    Else
                        result = values(upperIndex)
                    End If
                ElseIf method = 5 Then
                    If weight = 0.0 Then
                        result = (values(lowerIndex) + values(upperIndex)) / 2.0
                    Else
                        result = values(upperIndex)
                    End If
                Else
                    result = (1.0 - weight) * values(lowerIndex) + weight * values(upperIndex)
                End If
            Case 3
                upperRank = 1
                ' Same rounding as method 3 elsewhere: halves go upward, and the result is clamped
                ' to 1..total.
                lowerRank = CInt(Fix(fraction * total + 0.5))
                If lowerRank < 1.0 Then
                    lowerRank = 1
                End If
                If lowerRank > total Then
                    lowerRank = CInt(total)
                End If

                startIndex = 1
                lowerFound = DataTypeComparer.FindCumulativeIndex(startIndex, position, counts, lowerRank)
                startIndex = 1
                upperFound = DataTypeComparer.FindCumulativeIndex(startIndex, position, counts, upperRank)
                lowerIndex = 1 + lowerFound
                If lowerIndex > position Then
                    lowerIndex = position
                End If
                upperIndex = 1 + upperFound
                If upperIndex > position Then
                    upperIndex = position
                End If
                result = values(lowerIndex)
        End Select

        Return result

    End Function
End Module
End Namespace
