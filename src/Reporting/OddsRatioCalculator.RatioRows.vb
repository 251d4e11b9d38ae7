' Builds report rows that compare two figures (a ratio, an odds ratio or a difference) alongside
' hypothesis-test results, writes conditional header notices, and searches for the lower and upper
' bounds of an interval. Each row writer derives its comparison figure and substitutes the
' -1.7E+308 sentinel when the inputs are out of range. It then formats every cell through
' ValueFormatter and passes one row to ReportPrinter.WriteRow. Test cells are blanked when a
' probability is negative or a statistic equals the sentinel; otherwise Prob is compared with
' alpha to choose rejectText or acceptText. The interval search calls
' ProportionStatistics.MinimizeByBrent over repeatedly narrowed grids and stores its results in
' obj.CI.
Namespace Reporting
Partial Module OddsRatioCalculator
    ''' <summary>
    ''' Writes a row of value1, value2, their ratio, the test statistic, its probability and a
    ''' decision. The ratio exists only for a nonnegative numerator and a positive denominator: 3
    ''' and 4 give 0.75, while a zero or negative value2 yields the sentinel instead of a division.
    ''' </summary>
    Public Sub WriteRatioRow(ByRef name As String, ByRef value1 As Double, ByRef value2 As Double, ByRef hypo As PoissonModels.HypoType, ByRef alpha As Double, ByRef tsFormat As String, ByRef probFormat As String, ByRef valueFormat As String, ByRef ratioFormat As String, ByRef outputType As ReportTypes.HeType)
        Dim tsText, probText, decision As String
        Dim ratio As Double
        If value1 >= 0 And value2 > 0 Then
            ratio = value1 / value2
        Else
            ratio = -1.7E+308
        End If
        Dim rejectText As String = StringTable.GetString(199614)
        Dim acceptText As String = StringTable.GetString(199621)
        ' Only indexes 1 to 3 are filled, so each index matches the cell's column position after
        ' the name.
        Dim cells(3) As Object
        cells(1) = ValueFormatter.FormatValue(value1, valueFormat)
        cells(2) = ValueFormatter.FormatValue(value2, valueFormat)
        cells(3) = ValueFormatter.FormatValue(ratio, ratioFormat)
        ' A negative Prob or a sentinel Ts marks a test without a result, so all three test cells
        ' stay blank rather than showing the sentinel.
        If (hypo.Prob < 0 Or hypo.Ts = -1.7E+308) Then
            tsText = ""
            probText = ""
            decision = ""
        Else
            tsText = ValueFormatter.FormatValue(hypo.Ts, tsFormat)
            probText = ValueFormatter.FormatValue(hypo.Prob, probFormat)
            ' Prob equal to alpha counts as rejection: with alpha 0.05, Prob 0.05 gives rejectText
            ' and Prob 0.0501 gives acceptText.
            If (hypo.Prob <= alpha) Then
                decision = rejectText
            Else
                decision = acceptText
            End If
        End If
        ReportPrinter.WriteRow(name, 0, cells(1), 0, cells(2), 0, cells(3), 0, tsText, 0, probText, 0, decision, 0, outputType)
    End Sub
    ''' <summary>
    ''' Writes the same columns as WriteRatioRow, except that the first two cells hold the
    ''' proportions and the third holds their odds ratio.
    ''' </summary>
    Public Sub WriteOddsRatioCountsRow(ByRef name As String, ByRef n1 As Integer, ByRef n2 As Integer, ByRef prop1 As Double, ByRef prop2 As Double, ByRef hypo As PoissonModels.HypoType, ByRef alpha As Double, ByRef tsFormat As String, ByRef probFormat As String, ByRef propFormat As String, ByRef oddsFormat As String, ByRef outputType As ReportTypes.HeType)
        Dim tsText, probText, decision As String
        Dim odds As Double
        ' Both proportions must lie strictly between 0 and 1, because p/(1-p) divides by zero at 1
        ' and the outer division divides by zero at 0. Example: 0.5 and 0.2 give 1 / 0.25 = 4.
        If (prop1 > 0 And prop1 < 1 And prop2 > 0 And prop2 < 1) Then
            odds = (prop1 / (1 - prop1)) / (prop2 / (1 - prop2))
        Else
            odds = -1.7E+308
        End If
        Dim rejectText As String = StringTable.GetString(199614)
        Dim acceptText As String = StringTable.GetString(199621)
        Dim cells(3) As Object
        cells(1) = ValueFormatter.FormatValue(prop1, propFormat)
        cells(2) = ValueFormatter.FormatValue(prop2, propFormat)
        cells(3) = ValueFormatter.FormatValue(odds, oddsFormat)
        If (hypo.Prob < 0 Or hypo.Ts = -1.7E+308) Then
            tsText = ""
            probText = ""
            decision = ""
        Else
            tsText = ValueFormatter.FormatValue(hypo.Ts, tsFormat)
            probText = ValueFormatter.FormatValue(hypo.Prob, probFormat)
            If (hypo.Prob <= alpha) Then
                decision = rejectText
            Else
                decision = acceptText
            End If
        End If
        ReportPrinter.WriteRow(name, 0, cells(1), 0, cells(2), 0, cells(3), 0, tsText, 0, probText, 0, decision, 0, outputType)
    End Sub
    ''' <summary>
    ''' Same computation and layout as WriteOddsRatioCountsRow, with the two proportions passed as
    ''' x1 and x2.
    ''' </summary>
    Public Sub WriteOddsRatioRow(ByRef name As String, ByRef x1 As Double, ByRef x2 As Double, ByRef hypo As PoissonModels.HypoType, ByRef alpha As Double, ByRef tsFormat As String, ByRef probFormat As String, ByRef propFormat As String, ByRef oddsFormat As String, ByRef outputType As ReportTypes.HeType)
        Dim odds As Double
        If (x1 > 0 And x1 < 1 And x2 > 0 And x2 < 1) Then
            odds = (x1 / (1 - x1)) / (x2 / (1 - x2))
        Else
            odds = -1.7E+308
        End If
        Dim tsText, probText, decision As String
        Dim rejectText As String = StringTable.GetString(199614)
        Dim acceptText As String = StringTable.GetString(199621)
        Dim cells(3) As Object
        cells(1) = ValueFormatter.FormatValue(x1, propFormat)
        cells(2) = ValueFormatter.FormatValue(x2, propFormat)
        cells(3) = ValueFormatter.FormatValue(odds, oddsFormat)
        If (hypo.Prob < 0 Or hypo.Ts = -1.7E+308) Then
            tsText = ""
            probText = ""
            decision = ""
        Else
            tsText = ValueFormatter.FormatValue(hypo.Ts, tsFormat)
            probText = ValueFormatter.FormatValue(hypo.Prob, probFormat)
            If hypo.Prob <= alpha Then
                decision = rejectText
            Else
                decision = acceptText
            End If
        End If
        ReportPrinter.WriteRow(name, 0, cells(1), 0, cells(2), 0, cells(3), 0, tsText, 0, probText, 0, decision, 0, outputType)
    End Sub
    ''' <summary>
    ''' Writes a row that reports two component tests (TS1/Prob1 and TS2/Prob2) plus the overall
    ''' Prob and decision. The difference is formed only when both means are nonnegative, so 5 and 7
    ''' give -2, while any negative input gives the sentinel.
    ''' </summary>
    Public Sub WriteDifferenceRow(ByRef name As String, ByRef m1 As Double, ByRef m2 As Double, ByRef hypo As PoissonModels.HypoType, ByRef alpha As Double, ByRef tsFormat As String, ByRef probFormat As String, ByRef diffFormat As String, ByRef outputType As ReportTypes.HeType)
        Dim probText, prob1Text, prob2Text As String
        Dim diff As Double
        If (m1 >= 0 And m2 >= 0) Then
            diff = m1 - m2
        Else
            diff = -1.7E+308
        End If
        Dim rejectText As String = StringTable.GetString(199614)
        Dim acceptText As String = StringTable.GetString(199621)
        Dim decision, tsText, ts1Text, ts2Text As String

        ' Each component test is blanked independently, so a missing result in one does not hide
        ' the other.
        If (hypo.Prob1 < 0 Or hypo.TS1 = -1.7E+308) Then
            ts1Text = ""
            prob1Text = ""
        Else
            ts1Text = ValueFormatter.FormatValue(hypo.TS1, tsFormat)
            prob1Text = ValueFormatter.FormatValue(hypo.Prob1, probFormat)
        End If

        If (hypo.Prob2 < 0 Or hypo.TS2 = -1.7E+308) Then
            ts2Text = ""
            prob2Text = ""
        Else
            ts2Text = ValueFormatter.FormatValue(hypo.TS2, tsFormat)
            prob2Text = ValueFormatter.FormatValue(hypo.Prob2, probFormat)
        End If

        ' Only the overall Prob drives the decision; the component probabilities are shown but
        ' never compared with alpha.
        If (hypo.Prob < 0 Or hypo.Ts = -1.7E+308) Then
            tsText = ""
            probText = ""
            decision = ""
        Else
            tsText = ValueFormatter.FormatValue(hypo.Ts, tsFormat)
            probText = ValueFormatter.FormatValue(hypo.Prob, probFormat)
            If (hypo.Prob <= alpha) Then
                decision = rejectText
            Else
                decision = acceptText
            End If
        End If
        ' Column order is difference, TS1, Prob1, TS2, Prob2, overall Prob, decision.
        ReportPrinter.WriteRow(name, 0, ValueFormatter.FormatValue(diff, diffFormat), 0, ts1Text, 0, prob1Text, 0, ts2Text, 0, prob2Text, 0, probText, 0, decision, 0, outputType)
    End Sub
    ''' <summary>
    ''' Two-test layout of WriteDifferenceRow with avg1/avg2 as the leading figure. It requires avg1
    ''' &gt;= 0 and avg2 &gt; 0, so 6 and 3 give 2.
    ''' </summary>
    Public Sub WriteRatioPairRow(ByRef name As String, ByRef avg1 As Double, ByRef avg2 As Double, ByRef hypo As PoissonModels.HypoType, ByRef alpha As Double, ByRef tsFormat As String, ByRef probFormat As String, ByRef valueFormat As String, ByRef ratioFormat As String, ByRef outputType As ReportTypes.HeType)
        Dim probText, prob1Text, prob2Text As String
        Dim ratio As Double
        If (avg1 >= 0 And avg2 > 0) Then
            ratio = avg1 / avg2
        Else
            ratio = -1.7E+308
        End If
        Dim rejectText As String = StringTable.GetString(199614)
        Dim acceptText As String = StringTable.GetString(199621)
        Dim decision, tsText, ts1Text, ts2Text As String

        If (hypo.Prob1 < 0 Or hypo.TS1 = -1.7E+308) Then
            ts1Text = ""
            prob1Text = ""
        Else
            ts1Text = ValueFormatter.FormatValue(hypo.TS1, tsFormat)
            prob1Text = ValueFormatter.FormatValue(hypo.Prob1, probFormat)
        End If

        If (hypo.Prob2 < 0 Or hypo.TS2 = -1.7E+308) Then
            ts2Text = ""
            prob2Text = ""
        Else
            ts2Text = ValueFormatter.FormatValue(hypo.TS2, tsFormat)
            prob2Text = ValueFormatter.FormatValue(hypo.Prob2, probFormat)
        End If

        If (hypo.Prob < 0 Or hypo.Ts = -1.7E+308) Then
            tsText = ""
            probText = ""
            decision = ""
        Else
            tsText = ValueFormatter.FormatValue(hypo.Ts, tsFormat)
            probText = ValueFormatter.FormatValue(hypo.Prob, probFormat)
            If (hypo.Prob <= alpha) Then
                decision = rejectText
            Else
                decision = acceptText
            End If
        End If
        ReportPrinter.WriteRow(name, 0, ValueFormatter.FormatValue(ratio, ratioFormat), 0, ts1Text, 0, prob1Text, 0, ts2Text, 0, prob2Text, 0, probText, 0, decision, 0, outputType)
    End Sub
    ''' <summary>
    ''' Two-test layout with the odds ratio of prop1 and prop2 as the leading figure, under the same
    ''' strict 0-to-1 bounds as the single-test odds rows.
    ''' </summary>
    Public Sub WriteOddsRatioPairRow(ByRef name As String, ByRef prop1 As Double, ByRef prop2 As Double, ByRef hypo As PoissonModels.HypoType, ByRef alpha As Double, ByRef tsFormat As String, ByRef probFormat As String, ByRef propFormat As String, ByRef oddsFormat As String, ByRef outputType As ReportTypes.HeType)
        Dim odds As Double
        If (prop1 > 0 And prop1 < 1 And prop2 > 0 And prop2 < 1) Then
            odds = (prop1 / (1 - prop1)) / (prop2 / (1 - prop2))
        Else
            odds = -1.7E+308
        End If
        Dim probText, prob1Text, prob2Text As String
        Dim rejectText As String = StringTable.GetString(199614)
        Dim acceptText As String = StringTable.GetString(199621)
        Dim decision, tsText, ts1Text, ts2Text As String

        If (hypo.Prob1 < 0 Or hypo.TS1 = -1.7E+308) Then
            ts1Text = ""
            prob1Text = ""
        Else
            ts1Text = ValueFormatter.FormatValue(hypo.TS1, tsFormat)
            prob1Text = ValueFormatter.FormatValue(hypo.Prob1, probFormat)
        End If

        If (hypo.Prob2 < 0 Or hypo.TS2 = -1.7E+308) Then
            ts2Text = ""
            prob2Text = ""
        Else
            ts2Text = ValueFormatter.FormatValue(hypo.TS2, tsFormat)
            prob2Text = ValueFormatter.FormatValue(hypo.Prob2, probFormat)
        End If

        If (hypo.Prob < 0 Or hypo.Ts = -1.7E+308) Then
            tsText = ""
            probText = ""
            decision = ""
        Else
            tsText = ValueFormatter.FormatValue(hypo.Ts, tsFormat)
            probText = ValueFormatter.FormatValue(hypo.Prob, probFormat)
            If hypo.Prob <= alpha Then
                decision = rejectText
            Else
                decision = acceptText
            End If
        End If
        ReportPrinter.WriteRow(name, 0, ValueFormatter.FormatValue(odds, oddsFormat), 0, ts1Text, 0, prob1Text, 0, ts2Text, 0, prob2Text, 0, probText, 0, decision, 0, outputType)
    End Sub
    ''' <summary>
    ''' When PairFlag is nonzero, writes three notice cells: a header naming obj.Variable, a line
    ''' carrying PairLimit.MaxN, and a fixed message. Each piece is built by concatenating
    ''' StringTable entries around those values.
    ''' </summary>
    Public Sub WriteMaxNHeader(ByRef obj As CategoryModels.ReportOptions, ByRef outputType As ReportTypes.HeType)
        If (obj.PairFlag = 0) Then Exit Sub
        Dim header As String = StringTable.GetString(1234834) & obj.Variable.Name.ToString & StringTable.GetString(1235032)
        Dim limitText As String = StringTable.GetString(1235053) & obj.PairLimit.MaxN & StringTable.GetString(1235116)
        Dim message As String = StringTable.GetString(1235260)
        ReportPrinter.WriteCellValue(header, 0, outputType)
        ReportPrinter.WriteCellValue(limitText, 0, outputType)
        ReportPrinter.WriteCellValue(message, 0, outputType)
    End Sub
    ''' <summary>
    ''' Same three-cell pattern as WriteMaxNHeader, gated by MeanFlag and reporting MeanLimit.MaxN.
    ''' </summary>
    Public Sub WriteSecondMaxNHeader(ByRef obj As CategoryModels.ReportOptions, ByRef outputType As ReportTypes.HeType)
        If (obj.MeanFlag = 0) Then Exit Sub
        Dim header As String = StringTable.GetString(1235305) & obj.Variable.Name.ToString & StringTable.GetString(36888)
        Dim limitText As String = StringTable.GetString(1235515) & obj.MeanLimit.MaxN & StringTable.GetString(1235596)
        Dim message As String = StringTable.GetString(1235721)
        ReportPrinter.WriteCellValue(header, 0, outputType)
        ReportPrinter.WriteCellValue(limitText, 0, outputType)
        ReportPrinter.WriteCellValue(message, 0, outputType)
    End Sub
    ''' <summary>
    ''' Two-cell variant gated by SumFlag; it reports MaxSum and writes no trailing message.
    ''' </summary>
    Public Sub WriteCountHeader(ByRef obj As CategoryModels.ReportOptions, ByRef outputType As ReportTypes.HeType)
        If (obj.SumFlag = 0) Then Exit Sub
        Dim header As String = StringTable.GetString(1235796) & obj.Variable.Name.ToString & StringTable.GetString(1235948)
        Dim limitText As String = StringTable.GetString(1235997) & obj.MaxSum & StringTable.GetString(1236032)
        ReportPrinter.WriteCellValue(header, 0, outputType)
        ReportPrinter.WriteCellValue(limitText, 0, outputType)
    End Sub
    ''' <summary>
    ''' Searches for interval bounds in two bands: band 0 for obj.CI.Lower and band 1 for
    ''' obj.CI.Upper. Each band makes NumSteps passes over a grid of NumBins points and calls
    ''' MinimizeByBrent at every point, recording the point and its alpha. After each pass it
    ''' narrows the grid around the point whose alpha is largest without exceeding obj.Alpha, and
    ''' that point becomes the bound. If no point ever qualifies, the band keeps its starting step2,
    ''' so Lower stays -1 and Upper stays 1.
    ''' </summary>
    Public Sub ComputeStepSearchInterval(ByRef obj As SectionVariable.P2ScoreType, ByVal gui As FENBEFEN.PanelFrm)
        Dim pvalue, step2, cft, ccf, alpha, testS, ci, TestAlpha As Double
        Dim x0, x1, tstep, cl, cu, cl2, cu2 As Double
        Dim tValues(), alphaValues() As Double
        Dim i, ib, ccount, icount, iband, ix, iland As Integer
        ' Capacity for every sample in a band. ccount rises once per grid point and is not reset
        ' between passes, so it reaches at most NumSteps*NumBins: for example, 30 for 10 bins and
        ' 3 steps, against a capacity of 42.
        Dim maxCount As Integer = (obj.NumBins + 4) * obj.NumSteps
        ' These fields are cleared before FillMargins so that nothing from an earlier run carries into
        ' this one.
        obj.T.Alpha = 0
        obj.TType = 0
        obj.NFlag = 0
        BrentSolver.FillMargins(obj.T)
        ' The first band scans between just above -1 and the centre Mean - StdError, which is also
        ' kept in CI.Value.
        testS = -0.9999999999
        ci = obj.T.Mean - obj.T.StdError
        obj.CI.Value = ci
        For iband = 0 To 1
            ' The arrays are reallocated for each band, so the upper band never reads lower-band
            ' samples.
            ReDim tValues(maxCount)
            ReDim alphaValues(maxCount)
            ccount = 0
            ' ccf holds the best qualifying alpha seen so far in this band and is not reset per
            ' pass, so the inner loop moves step2 only when a point beats every earlier one.
            ccf = 0.0#
            If (iband = 0) Then
                step2 = -1.0#
            Else
                step2 = 1.0#
            End If
            TestAlpha = 1.0E-10
            For i = 1 To obj.NumSteps
                ' Band 0 walks upward from the smaller end; band 1 walks downward from the larger
                ' end with a negative step. Example: ends -1 and 0.2 with 7 bins give a step of
                ' 0.2 and the points -1, -0.8, ..., 0.2.
                If (iband = 0) Then
                    x0 = MathHelper.Min(ci, testS)
                    x1 = MathHelper.Max(ci, testS)
                    tstep = Math.Abs(x1 - x0) / (obj.NumBins - 1.0#)
                Else
                    x1 = MathHelper.Min(ci, testS)
                    x0 = MathHelper.Max(ci, testS)
                    tstep = -Math.Abs(x1 - x0) / (obj.NumBins - 1.0#)
                End If
                ix = 0
                icount = 0
                ' Starting one step before x0 lets the first increment land exactly on x0.
                cft = x0 - tstep
                For ib = 1 To obj.NumBins
                    cft = cft + tstep
                    ix = ix + 1

                    NoteWriter.AppendText(gui.RichTextBox_Notes, StringTable.GetString(1236182) & CStr(iband) & StringTable.GetString(1236195) & CStr(i) & StringTable.GetString(1236208) & CStr(ix))

                    ' Calls ProgressReporter.DoEvents on every 20th point of a pass, in addition
                    ' to the call after each pass.
                    If (ix Mod 20 = 0) Then ProgressReporter.DoEvents()
                    ' The bounds given to the minimiser depend on the trial point: cft -0.4 gives
                    ' cu 0.4 and cl 1, while cft 0.2 gives cu 0 and cl 0.8.
                    cu = MathHelper.Max(0.0#, -cft)
                    cl = MathHelper.Min(1.0#, 1.0# - cft)
                    Select Case iband
                        Case 0
                            cu2 = cu
                            cl2 = cl
                        Case Else
                            cu2 = cu
                            cl2 = cl
                    End Select
                    ' The loop relies on this call to fill alpha for the trial point cft; pvalue
                    ' is not read afterward.
                    ProportionStatistics.MinimizeByBrent(cft, obj, cu2, cl2, pvalue, alpha)

                    ccount = ccount + 1
                    tValues(ccount) = cft
                    alphaValues(ccount) = alpha
                    ' Each point has one of three outcomes. An alpha below 1e-8 is recorded and
                    ' the scan continues. An alpha up to obj.Alpha may become the new best, which
                    ' is also saved in obj.Delta and obj.RSum. Any larger alpha ends the pass
                    ' early, so points beyond it are not sampled.
                    If (alpha < 1.0E-08) Then
                        If (icount = 1) Then
                            ci = cft
                        End If
                    ElseIf (alpha <= obj.Alpha) Then
                        If (alpha > ccf) Then
                            icount = 1
                            step2 = cft
                            ccf = alpha
                            obj.Delta = cft
                            obj.RSum = ccf
                        End If
                    Else
                        Exit For
                    End If
                Next ib
                ' Band 0 narrowing: ci becomes the smallest sampled point whose alpha exceeded
                ' obj.Alpha (1 if none), and step2 becomes the point at or below ci with the
                ' largest qualifying alpha. The next pass then starts two steps below step2.
                ' Example: step 0.2, step2 -0.4 and ci -0.2 give a next range of -0.8 to -0.2.
                If (iband = 0) Then
                    ci = 1.0#
                    For iland = 1 To ccount
                        If alphaValues(iland) > obj.Alpha AndAlso ci > tValues(iland) Then ci = tValues(iland)
                    Next iland
                    cu = 0.0#
                    For iland = 1 To ccount
                        If tValues(iland) <= ci AndAlso alphaValues(iland) <= obj.Alpha AndAlso alphaValues(iland) > cu Then
                            cu = alphaValues(iland)
                            step2 = tValues(iland)
                        End If
                    Next iland
                    testS = step2 - 2.0# * tstep
                Else
                    ' Band 1 mirrors band 0: testS becomes the largest point whose alpha exceeded
                    ' obj.Alpha (-1 if none), and step2 the point at or above it with the best
                    ' qualifying alpha. ci lands two step widths above step2 because tstep is
                    ' negative here.
                    testS = -1.0#
                    For iland = 1 To ccount
                        If alphaValues(iland) > obj.Alpha AndAlso testS < tValues(iland) Then testS = tValues(iland)
                    Next iland
                    cu = 0.0#
                    For iland = 1 To ccount
                        If tValues(iland) >= testS AndAlso alphaValues(iland) <= obj.Alpha AndAlso alphaValues(iland) > cu Then
                            cu = alphaValues(iland)
                            step2 = tValues(iland)
                        End If
                    Next iland
                    ci = step2 - 2.0# * tstep
                End If
                ProgressReporter.DoEvents()
            Next i
            ' After band 0 stores Lower, the search range is reset so that band 1 runs from the
            ' centre up to just below 1.
            If (iband = 0) Then
                obj.CI.Lower = step2
                testS = obj.T.Mean - obj.T.StdError
                ci = 0.9999999999
            Else
                obj.CI.Upper = step2
            End If
        Next iband
    End Sub
End Module
End Namespace
