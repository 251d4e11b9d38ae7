Namespace Reporting
''' <summary>
''' Number formats chosen by decimal count, packed-triangle positions, axis range helpers and (in
''' IndexHelper.2) the loess smoother the regression reports store for each row.
''' </summary>
Partial Module IndexHelper

#Region "Number formats"

    ''' <summary>
    ''' The format for a number with the given count of decimals (the option lists offer the count
    ''' plus one). width is the widest the callers allow and fixed keeps trailing zeros.
    ''' </summary>
    Function GetDecimalFormat(ByVal decimals As Integer, ByVal width As Integer, ByVal fixedDecimals As Boolean) As String
        decimals = Math.Max(0, Math.Min(decimals, width - 2))
        If decimals = 0 Then Return "0"
        Return "0." & New String(If(fixedDecimals, "0"c, "#"c), decimals)
    End Function

    Function MakeFormatString(ByVal decimals As Integer, ByVal width As Integer, ByVal fixedDecimals As Boolean) As String
        Return GetDecimalFormat(decimals, width, fixedDecimals)
    End Function

    Function GetFormatString(ByVal decimals As Integer, ByVal width As Integer, ByVal fixedDecimals As Boolean) As String
        Return GetDecimalFormat(decimals, width, fixedDecimals)
    End Function

#End Region

    ''' <summary>Position of element (i, j) of a symmetric matrix stored as its packed lower triangle.</summary>
    Sub LinearIndex(ByVal i As Integer, ByVal j As Integer, ByRef position As Integer)
        position = CurveFitRoutines.PackedIndex(i, j)
    End Sub

#Region "Axis ranges"

    ''' <summary>A range widened to whole steps of a round size (1, 2 or 5 times a power of ten, about a fifth of the range).</summary>
    Sub RoundAxisRange(ByVal low As Double, ByVal high As Double, ByRef roundedLow As Double, ByRef roundedHigh As Double, ByVal mode As Integer)
        Dim stepSize As Double = MathHelper.RoundNice((high - low) / 5)
        If stepSize <= 0 Then
            roundedLow = low
            roundedHigh = high
            Exit Sub
        End If
        roundedLow = Math.Floor(low / stepSize) * stepSize
        roundedHigh = Math.Ceiling(high / stepSize) * stepSize
    End Sub

    ''' <summary>A user's axis bounds replace the computed ones where the entries hold numbers; isSet becomes 1 when one did.</summary>
    Sub ApplyAxisOverrides(ByVal lowText As String, ByVal highText As String, ByRef low As Double, ByRef high As Double, ByRef isSet As Integer)
        If IsNumeric(Trim(lowText)) Then low = MathHelper.ReadDouble(lowText) : isSet = 1
        If IsNumeric(Trim(highText)) Then high = MathHelper.ReadDouble(highText) : isSet = 1
    End Sub

    ''' <summary>An empty or reversed range becomes one unit wide around its value.</summary>
    Sub EnsureNonEmptyRange(ByRef low As Double, ByRef high As Double)
        If high > low Then Exit Sub
        Dim center As Double = (low + high) / 2
        low = center - 0.5
        high = center + 0.5
    End Sub

    Sub OrderMinMax(ByRef low As Double, ByRef high As Double)
        If low > high Then MathHelper.SwapElements(low, high)
    End Sub

    ''' <summary>The axis range for data from low to high: whole powers of ten on a log axis, round steps otherwise.</summary>
    Sub ScaleAxis(ByVal low As Double, ByVal high As Double, ByRef axisLow As Double, ByRef axisHigh As Double, ByVal logScale As Integer)
        If logScale <> 0 AndAlso low > 0 AndAlso high > 0 Then
            axisLow = Math.Pow(10, Math.Floor(Math.Log10(low)))
            axisHigh = Math.Pow(10, Math.Ceiling(Math.Log10(high)))
        Else
            RoundAxisRange(low, high, axisLow, axisHigh, 0)
        End If
        EnsureNonEmptyRange(axisLow, axisHigh)
    End Sub

    ''' <summary>The largest count of a plot brought up to a round axis maximum; unit is the step it is a multiple of.</summary>
    Sub ComputeScaledValue(ByVal mode As Integer, ByVal value As Double, ByRef unit As Double, ByRef scaled As Double, ByVal flag As Integer)
        unit = MathHelper.RoundNice(value / 5)
        If unit <= 0 Then
            scaled = value
        Else
            scaled = Math.Ceiling(value / unit) * unit
        End If
    End Sub

#End Region

End Module
End Namespace
