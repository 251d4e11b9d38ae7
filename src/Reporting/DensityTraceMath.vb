' Builds a smoothed density curve for a sorted set of values by placing evenly spaced points from
' one step below the minimum up to the maximum and summing a raised-cosine kernel of every nearby
' value at each point. The caller supplies the values with a 1-based sort index, and the trace
' record supplies point count, bandwidth percent and scaling mode. Results come back in points,
' trace.MaxDensity, trace.DSum and modeX. TraceDone stays 0 on early exit and is set to -1 only
' after a full pass.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Module DensityTraceMath
    Public Sub ComputeDensityTrace(ByRef valueCount As Integer, ByRef values() As Double, ByRef sortIndex() As Integer, ByRef points() As CategoryModels.DensityPoint, ByRef trace As ScatterPlots.DensityTraceType, ByRef modeX As Double)

        ' PURPOSE OF ROUTINE   :DETERMINES DENSITY TRACES
        '
        ' SPECIAL LOGIC        : NOTE: RESERVE A DENSITY CELL BELOW THE
        '                        MINIMUM X VALUE SO THAT
        '                       THE AREA CAN BE CALCULATED FOR EVERY DENSITY.
        '
        '          LOAD MAX DENSITY, DSUM, AND AREAS.
        '

        Dim spread As Double
        Dim range As Double
        Dim bandwidth As Double
        Dim stepSize As Double
        Dim leftDensity As Double
        Dim halfWidth As Double
        Dim maxValue As Double
        Dim weight As Double
        Dim rightDensity As Double
        Dim minValue As Double
        Dim scale As Double
        Dim lowIndex As Integer
        Dim k As Integer
        Dim lowerQuartile As Integer
        Dim bin As Integer
        Dim offset As Double
        Dim twoPi As Double
        Dim highIndex As Integer
        Dim value As Double

        'SET TRACE STATUS TO "NOT DONE"
        trace.TraceDone = 0

        ' ReDim yields fresh zeroed points 0..NumDensities, so each Density starts at zero before
        ' kernel weights are added.
        ReDim points(trace.NumDensities)

        Dim lowerBounds(trace.NumDensities) As Object
        Dim upperBounds(trace.NumDensities) As Object

        'RESERVE 1ST BIN SO THAT WE CAN COMPUTE AREA FOR MIN DENSITY AND WIDTH
        If (valueCount < 2) Then
            Return 'CANNOT COMPUTE WIDTH FOR FEWER THAN 2 VALUES
        End If

        minValue = values(sortIndex(1))
        maxValue = values(sortIndex(valueCount))
        range = maxValue - minValue

        If (range = 0.0) Then
            Return 'DON'T HANDLE EXACTLY EQUAL VALUES
        End If

        If (trace.DensityPercent > 0.0) Then
            ' With range 10 and DensityPercent 20, bandwidth is 2, so each point gathers values
            ' within 1 of it.
            bandwidth = (range * trace.DensityPercent) / 100.0
        Else

            ' With no percent given, bandwidth comes from the quartile spread, e.g. for 7 values
            ' positions CInt(6)=6 and CInt(2)=2, giving 0.67*spread*7^0.2.
            k = CInt(0.75 * (valueCount + 1))
            If (k < 1) Then k = 1
            If (k > valueCount) Then k = valueCount

            lowerQuartile = CInt(0.25 * (valueCount + 1))
            If (lowerQuartile < 1) Then k = 1
            If (lowerQuartile > valueCount) Then lowerQuartile = valueCount

            spread = values(sortIndex(k)) - values(sortIndex(lowerQuartile))

            If (spread = 0.0) Then
                spread = 1
            End If

            bandwidth = 0.67 * spread * (valueCount ^ 0.2)
        End If

        ' Point 0 sits one step below the minimum and point NumDensities lands exactly on the
        ' maximum, e.g. range 10 with 11 densities gives step 1.
        stepSize = range / (trace.NumDensities - 1.0)
        points(0).XValue = minValue - stepSize
        halfWidth = bandwidth / 2.0

        For bin = 1 To trace.NumDensities
            points(bin).XValue = points(bin - 1).XValue + stepSize
            lowerBounds(bin) = points(bin).XValue - halfWidth
            upperBounds(bin) = points(bin).XValue + halfWidth
        Next bin

        lowIndex = 1
        highIndex = 1
        trace.MaxDensity = 0.0
        trace.DSum = 0.0
        twoPi = 2.0 * 3.14159265358979

        For bin = 1 To trace.NumDensities

            ' Both window indices only move forward, since bin centres rise and the values are
            ' read in sorted order.
            While ((lowerBounds(bin) > values(sortIndex(lowIndex))))
                lowIndex = lowIndex + 1
            End While

            While ((upperBounds(bin) >= values(sortIndex(highIndex))) And (highIndex < valueCount))
                highIndex = highIndex + 1
            End While

            For k = lowIndex To highIndex

                value = values(sortIndex(k))

                ' The window ends can hold values just outside the band, so each value is
                ' rechecked against both bounds.
                If (value >= lowerBounds(bin)) Then
                    If (value <= upperBounds(bin)) Then

                        offset = (points(bin).XValue - value) / bandwidth

                        If System.Math.Abs(offset) < 0.5 Then
                            ' Weight is 2 at offset 0, 1 at offset 0.25 and falls to 0 at offset
                            ' 0.5, the band edge.
                            weight = 1.0 + System.Math.Cos(twoPi * offset)
                        Else
                            weight = 0.0
                        End If

                        points(bin).Density = points(bin).Density + weight

                    End If
                End If
            Next k


            ' A Wide of -1 selects peak scaling, tracking the highest density and its x position
            ' as modeX.
            If (trace.Wide = -1.0) Then
                'AVG PDF COMPUTATION
                If (trace.MaxDensity < points(bin).Density) Then
                    trace.MaxDensity = points(bin).Density
                    modeX = points(bin).XValue
                End If
            Else
                'FULL WIDTH COMPUTATION
                If bin = 1 Then
                    trace.DSum = 0.0
                Else

                    'TRAPEZOIDAL AREA COMPUTATION

                    leftDensity = points(bin - 1).Density
                    rightDensity = points(bin).Density

                    If (leftDensity > rightDensity) Then
                        MathHelper.SwapElements(leftDensity, rightDensity)
                    End If

                    ' The bracket equals the mean of the two densities, so this adds one trapezoid
                    ' of width stepSize.
                    trace.DSum = trace.DSum + stepSize * ((rightDensity - leftDensity) / 2.0 + leftDensity)

                End If
            End If

        Next bin

        If (trace.Wide <> -1.0) Then

            If (trace.DSum > 0.0) Then
                ' Scaling makes the curve's area equal valueCount*Wide, e.g. 10 values, area 5 and
                ' Wide 0.5 give scale 1.
                scale = valueCount / trace.DSum * trace.Wide
            Else
                scale = 0.0
            End If

            ' After scaling DSum holds the plain sum of densities, not the area.
            trace.DSum = 0.0

            For bin = 1 To trace.NumDensities
                points(bin).Density = points(bin).Density * scale
                trace.DSum = trace.DSum + points(bin).Density
                If (trace.MaxDensity < points(bin).Density) Then
                    trace.MaxDensity = points(bin).Density
                    modeX = points(bin).XValue
                End If
            Next bin

        Else
            'SCALE DENSITY TO 1 = BIN WITH MAX NUMBER OF OCCURRENCES
            If (trace.MaxDensity > 0) Then

                For bin = 1 To trace.NumDensities
                    ' The highest point becomes 1 and others are fractions of it; with all
                    ' densities zero nothing is divided.
                    points(bin).Density = points(bin).Density / trace.MaxDensity
                Next bin
            End If
        End If


        'SET TRACE STATUS TO "DONE"
        trace.TraceDone = -1
        ' Only the temporary bound arrays are cleared; points keep the results.
        System.Array.Clear(lowerBounds, 0, lowerBounds.Length)
        System.Array.Clear(upperBounds, 0, upperBounds.Length)
    End Sub

End Module
End Namespace
