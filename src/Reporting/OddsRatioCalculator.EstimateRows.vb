' Formats statistical report rows and passes them to ReportPrinter.WriteRow, one row per call.
' Each routine turns numbers into text with ValueFormatter.FormatValue, using the format string
' given for that kind of value. It then writes the label and cells left to right, passing the
' shared header through by reference. Estimate routines print two group rows and then a difference
' row with confidence limits. Limit-range routines add the interval's width, and hypothesis
' routines add a test statistic, its probability and a conclusion judged against alpha. The value
' -1.7E+308 is checked throughout as a marker that a quantity is absent.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Module OddsRatioCalculator

    '-----------------------------------------------------------------------------'
    ' Prints the two group rows and the difference row with its confidence limits
    Public Sub WriteEstimateWithLimits(ByVal limits As ConfidenceLimits.ConLimType, ByVal options As CategoryModels.ReportOptions, ByVal width As Integer, ByRef header As ReportTypes.HeType)
        ' Only slots 1 to 5 are filled and slot 0 is never used. They hold the label, three counts
        ' in CountFmt and the estimate in EstimateFmt.
        Dim cells(5) As Object
        cells(1) = options.Group1Label
        cells(2) = ValueFormatter.FormatValue(options.Group1Value1, options.CountFmt)
        cells(3) = ValueFormatter.FormatValue(options.Group1Value2, options.CountFmt)
        cells(4) = ValueFormatter.FormatValue(options.Group1Value3, options.CountFmt)
        cells(5) = ValueFormatter.FormatValue(options.Group1Estimate, options.EstimateFmt)
        ' The label column gets width 0, while every value column gets the caller's width.
        ReportPrinter.WriteRow(cells(1), 0, cells(2), width, cells(3), width, cells(4), width, cells(5), width, header)

        ' ReDim without Preserve throws away the first row's cells, so every slot must be set
        ' again before the second WriteRow.
        ReDim cells(5)
        cells(1) = options.Group2Label
        cells(2) = ValueFormatter.FormatValue(options.Group2Value1, options.CountFmt)
        cells(3) = ValueFormatter.FormatValue(options.Group2Value2, options.CountFmt)
        cells(4) = ValueFormatter.FormatValue(options.Group2Value3, options.CountFmt)
        cells(5) = ValueFormatter.FormatValue(options.Group2Estimate, options.EstimateFmt)
        ReportPrinter.WriteRow(cells(1), 0, cells(2), width, cells(3), width, cells(4), width, cells(5), width, header)

        ' Difference row
        ReDim cells(7)
        ' The difference row needs seven slots, two more than the group rows, to hold the lower
        ' and upper limits. Its label comes from StringTable rather than from options.
        cells(1) = StringTable.GetString(808044)
        cells(2) = ValueFormatter.FormatValue(options.DiffValue1, options.CountFmt)
        cells(3) = ValueFormatter.FormatValue(options.DiffValue2, options.CountFmt)
        cells(4) = ValueFormatter.FormatValue(options.DiffValue3, options.CountFmt)
        ' The estimate difference is worked out here rather than read from options, so
        ' Group1Estimate 0.42 and Group2Estimate 0.30 print as 0.12. The three count columns use
        ' the precomputed DiffValue fields instead.
        cells(5) = ValueFormatter.FormatValue(options.Group1Estimate - options.Group2Estimate, options.EstimateFmt)
        ' Only Lower and Upper are read from limits. limits.Value is ignored, so the printed
        ' estimate is always the subtraction above.
        cells(6) = ValueFormatter.FormatValue(limits.Lower, options.EstimateFmt)
        cells(7) = ValueFormatter.FormatValue(limits.Upper, options.EstimateFmt)
        ReportPrinter.WriteRow(cells(1), 0, cells(2), width, cells(3), width, cells(4), width, cells(5), width, cells(6), width, cells(7), width, header)
    End Sub

    '-----------------------------------------------------------------------------'
    Public Sub WriteEstimateWithLimitsAlt(ByVal limits As ConfidenceLimits.ConLimType, ByVal options As CategoryModels.ReportOptions, ByVal width As Integer, ByRef header As ReportTypes.HeType)
        ' Writes the same three rows, in the same order and with the same formats, as
        ' WriteEstimateWithLimits. A change made to one routine does not carry over to the other.
        Dim cells(5) As Object
        cells(1) = options.Group1Label
        cells(2) = ValueFormatter.FormatValue(options.Group1Value1, options.CountFmt)
        cells(3) = ValueFormatter.FormatValue(options.Group1Value2, options.CountFmt)
        cells(4) = ValueFormatter.FormatValue(options.Group1Value3, options.CountFmt)
        cells(5) = ValueFormatter.FormatValue(options.Group1Estimate, options.EstimateFmt)
        ReportPrinter.WriteRow(cells(1), 0, cells(2), width, cells(3), width, cells(4), width, cells(5), width, header)

        ReDim cells(5)
        cells(1) = options.Group2Label
        cells(2) = ValueFormatter.FormatValue(options.Group2Value1, options.CountFmt)
        cells(3) = ValueFormatter.FormatValue(options.Group2Value2, options.CountFmt)
        cells(4) = ValueFormatter.FormatValue(options.Group2Value3, options.CountFmt)
        cells(5) = ValueFormatter.FormatValue(options.Group2Estimate, options.EstimateFmt)
        ReportPrinter.WriteRow(cells(1), 0, cells(2), width, cells(3), width, cells(4), width, cells(5), width, header)

        ' Difference row
        ReDim cells(7)
        cells(1) = StringTable.GetString(808044)
        cells(2) = ValueFormatter.FormatValue(options.DiffValue1, options.CountFmt)
        cells(3) = ValueFormatter.FormatValue(options.DiffValue2, options.CountFmt)
        cells(4) = ValueFormatter.FormatValue(options.DiffValue3, options.CountFmt)
        cells(5) = ValueFormatter.FormatValue(options.Group1Estimate - options.Group2Estimate, options.EstimateFmt)
        cells(6) = ValueFormatter.FormatValue(limits.Lower, options.EstimateFmt)
        cells(7) = ValueFormatter.FormatValue(limits.Upper, options.EstimateFmt)
        ReportPrinter.WriteRow(cells(1), 0, cells(2), width, cells(3), width, cells(4), width, cells(5), width, cells(6), width, cells(7), width, header)
    End Sub

    '-----------------------------------------------------------------------------'
    ' Prints numerator, denominator, estimate, limits and the width of the interval
    Public Sub WriteLimitRange(ByRef description As String, ByRef limits As ConfidenceLimits.ConLimType, ByRef numerator As Double, ByRef denominator As Double, ByRef valueFmt As String, ByRef width As Integer, ByRef header As ReportTypes.HeType)
        ' The seven cells are the description, numerator, denominator, estimate, lower limit,
        ' upper limit and interval width. All of them share valueFmt.
        Dim cells(7) As Object
        cells(1) = description
        Dim range As Double
        cells(2) = ValueFormatter.FormatValue(numerator, valueFmt)
        cells(3) = ValueFormatter.FormatValue(denominator, valueFmt)
        cells(4) = ValueFormatter.FormatValue(limits.Value, valueFmt)
        cells(5) = ValueFormatter.FormatValue(limits.Lower, valueFmt)
        cells(6) = ValueFormatter.FormatValue(limits.Upper, valueFmt)
        ' The width is worked out only when neither limit equals the -1.7E+308 marker. Otherwise
        ' cells(7) stays Nothing. Example: lower 1.2 and upper 3.5 give 2.3.
        If (limits.Lower <> -1.7E+308) And (limits.Upper <> -1.7E+308) Then
            range = limits.Upper - limits.Lower
            cells(7) = ValueFormatter.FormatValue(range, valueFmt)
        End If
        ' ApplyFormatting is called on header, with both extra arguments set to 0, just before the
        ' row is written.
        ReportPrinter.ApplyFormatting(header, 0, 0)
        ' Numerator and denominator get width 0, the same as the description. Only the estimate,
        ' the limits and the width column get the caller's width.
        ReportPrinter.WriteRow(cells(1), 0, cells(2), 0, cells(3), width, cells(4), width, cells(5), width, cells(6), width, cells(7), width, header)
    End Sub

    '------------------------------------------------------------------------------'
    ' Same as WriteLimitRange, with a separate format for the estimate and its limits
    Public Sub WriteLimitRangeWithUnits(ByRef description As String, ByRef limits As ConfidenceLimits.ConLimType, ByRef numerator As Double, ByRef denominator As Double, ByRef countFmt As String, ByRef limitFmt As String, ByRef width As Integer, ByRef header As ReportTypes.HeType)
        ' Differs from WriteLimitRange only in its formats. Numerator and denominator use
        ' countFmt, while the estimate, the limits and the interval width use limitFmt.
        Dim cells(7) As Object
        cells(1) = description
        Dim range As Double
        cells(2) = ValueFormatter.FormatValue(numerator, countFmt)
        cells(3) = ValueFormatter.FormatValue(denominator, countFmt)
        cells(4) = ValueFormatter.FormatValue(limits.Value, limitFmt)
        cells(5) = ValueFormatter.FormatValue(limits.Lower, limitFmt)
        cells(6) = ValueFormatter.FormatValue(limits.Upper, limitFmt)
        ' Same guard as in WriteLimitRange: if either limit equals -1.7E+308, the width cell is
        ' left empty.
        If (limits.Lower <> -1.7E+308) And (limits.Upper <> -1.7E+308) Then
            range = limits.Upper - limits.Lower
            cells(7) = ValueFormatter.FormatValue(range, limitFmt)
        End If
        ReportPrinter.ApplyFormatting(header, 0, 0)
        ReportPrinter.WriteRow(cells(1), 0, cells(2), 0, cells(3), width, cells(4), width, cells(5), width, cells(6), width, cells(7), width, header)
    End Sub

    '-----------------------------------------------------------------------------------------'
    ' Prints two values, their difference, the test statistic, its probability and the conclusion
    Public Sub WriteHypothesisRow(ByRef description As String, ByRef value1 As Double, ByRef value2 As Double, ByRef hypothesis As PoissonModels.HypoType, ByRef alpha As Double, ByRef statFmt As String, ByRef probFmt As String, ByRef valueFmt As String, ByRef header As ReportTypes.HeType)
        Dim probText As String
        Dim difference As Double
        ' A difference is taken only when both values are non-negative; otherwise the -1.7E+308
        ' marker is formatted in its place. Example: 12.5 and 8 give 4.5, while -1 and 8 give the
        ' marker.
        If value1 >= 0 And value2 >= 0 Then
            difference = value1 - value2
        Else
            difference = -1.7E+308
        End If
        ' Both conclusion texts are fetched before the test result is checked, even when the row
        ' ends up with no conclusion.
        Dim significantText As String = StringTable.GetString(199614)
        Dim notSignificantText As String = StringTable.GetString(199621)
        Dim cells(3) As Object
        Dim conclusion, statText As String
        cells(1) = ValueFormatter.FormatValue(value1, valueFmt)
        cells(2) = ValueFormatter.FormatValue(value2, valueFmt)
        cells(3) = ValueFormatter.FormatValue(difference, valueFmt)
        ' A negative probability or a marker statistic means there is no test result. In that case
        ' the statistic, probability and conclusion are all printed as empty strings instead of
        ' being formatted.
        If hypothesis.Prob < 0 Or hypothesis.Ts = -1.7E+308 Then
            statText = ""
            probText = ""
            conclusion = ""
        Else
            statText = ValueFormatter.FormatValue(hypothesis.Ts, statFmt)
            probText = ValueFormatter.FormatValue(hypothesis.Prob, probFmt)
            ' The comparison is inclusive. With alpha 0.05, a probability of 0.05 or 0.03 is
            ' reported as significant, while 0.06 is not.
            If hypothesis.Prob <= alpha Then
                conclusion = significantText
            Else
                conclusion = notSignificantText
            End If
        End If
        ' Every column here, the description included, is passed width 0.
        ReportPrinter.WriteRow(description, 0, cells(1), 0, cells(2), 0, cells(3), 0, statText, 0, probText, 0, conclusion, 0, header)
    End Sub

    '-----------------------------------------------------------------------------------------'
    ' Prints two values, their ratio, the test statistic, its probability and the conclusion
    Public Sub WriteHypothesisRatioRow(ByRef description As String, ByRef count1 As Integer, ByRef count2 As Integer, ByRef value1 As Double, ByRef value2 As Double, ByRef hypothesis As PoissonModels.HypoType, ByRef alpha As Double, ByRef statFmt As String, ByRef probFmt As String, ByRef valueFmt As String, ByRef ratioFmt As String, ByRef header As ReportTypes.HeType)
        Dim probText As String
        Dim ratio As Double
        ' value2 must be strictly positive, so the division never divides by zero, but value1 may
        ' be zero. Example: 6 and 4 give 1.5, while 6 and 0 give the -1.7E+308 marker.
        If value1 >= 0 And value2 > 0 Then
            ratio = value1 / value2
        Else
            ratio = -1.7E+308
        End If
        Dim significantText As String = StringTable.GetString(199614)
        Dim notSignificantText As String = StringTable.GetString(199621)
        Dim cells(3) As Object
        Dim conclusion, statText As String
        cells(1) = ValueFormatter.FormatValue(value1, valueFmt)
        cells(2) = ValueFormatter.FormatValue(value2, valueFmt)
        ' The ratio uses its own ratioFmt, while both input values use valueFmt.
        cells(3) = ValueFormatter.FormatValue(ratio, ratioFmt)
        ' Uses the same missing-result rule and the same inclusive alpha test as
        ' WriteHypothesisRow. Only the third cell differs.
        If hypothesis.Prob < 0 Or hypothesis.Ts = -1.7E+308 Then
            statText = ""
            probText = ""
            conclusion = ""
        Else
            statText = ValueFormatter.FormatValue(hypothesis.Ts, statFmt)
            probText = ValueFormatter.FormatValue(hypothesis.Prob, probFmt)
            If hypothesis.Prob <= alpha Then
                conclusion = significantText
            Else
                conclusion = notSignificantText
            End If
        End If
        ReportPrinter.WriteRow(description, 0, cells(1), 0, cells(2), 0, cells(3), 0, statText, 0, probText, 0, conclusion, 0, header)
    End Sub

End Module
End Namespace
