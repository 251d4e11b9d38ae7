' Scans every record, keeps the rows that pass the filter and have no missing X value, and loads
' them into compact arrays indexed by EndRow: the design matrix, the response, an optional second
' interval value, a count weight and a censor status. While it does this it fills the counters,
' extreme values and weighted sums held in CensorSettings. It stops early, leaving the arrays
' untrimmed, when there are too few usable or uncensored rows. Otherwise it divides the weighted
' sums by the total weight, trims every array to EndRow and parses a range specification against
' the largest response found.
Namespace Reporting
    Partial Friend NotInheritable Class ScatterPlotBuilder2
        Private Sub RunAnalysis()
            ' The note goes out before any state is reset, so it appears even when the method
            ' later exits early.
            NoteWriter.AppendText(_panel.RichTextBox_Notes, Labels2(51))

            ' Initialize variables
            Rows = New Object(Dimension) {}
            ' Every per-row array is sized to the full record count, because the number of usable
            ' rows is only known after the loop. Index 0 stays unused and rows run from 1 to Mode.
            Mode = CellWriter.GetCount()
            Intercept = 0
            Entries = New PoissonModels.ObservationRow(Mode) {}
            Matrix = New Double(CensorSettings.Nx1, Mode) {}
            Predictions = New Double(Mode) {}
            If CensorSettings.IntervalVar > 0 Then
                ' A full array is needed only when a column holds the second value of interval
                ' rows. Otherwise a two-element placeholder is kept, and no later line indexes it
                ' by row in that case.
                Residuals = New Double(Mode) {}
            Else
                Residuals = New Double(1) {}
            End If
            Samples = New Double(Mode) {}
            Coefficients = New Double(Mode) {}
            EndRow = 0
            FontIndex = 0

            ' The counters start at zero, and each minimum and maximum starts at the opposite
            ' extreme of Double. That way the first real value always replaces the sentinel, and a
            ' sentinel left at the end means no row of that kind was seen.
            CensorSettings.NumRowsMissing = 0
            CensorSettings.NumRowsFail = 0
            CensorSettings.NumRowsCensor = 0
            CensorSettings.NumIntCensorRows = 0
            CensorSettings.NumLeftCensorRows = 0
            CensorSettings.SumCensorCount = 0
            CensorSettings.SumFailedCount = 0
            CensorSettings.SumIntCensorCount = 0
            CensorSettings.SumLeftCensorCount = 0
            CensorSettings.MinStress = 1.7E+308
            CensorSettings.MaxStress = -1.7E+308
            CensorSettings.TMax = -1.7E+308
            CensorSettings.TMaxFail = -1.7E+308
            CensorSettings.TMaxCensor = -1.7E+308
            CensorSettings.TMin = 1.7E+308
            CensorSettings.TMinFail = 1.7E+308
            CensorSettings.TMinCensor = 1.7E+308
            CensorSettings.TMaxICensor = -1.7E+308
            CensorSettings.TMaxLCensor = -1.7E+308
            CensorSettings.TMinICensor = 1.7E+308
            CensorSettings.TMinLCensor = 1.7E+308
            ' Reallocating gives a zeroed array for the weighted sums built up in the Select Case
            ' below.
            CensorSettings.Ave = New Double(CaseCount) {}

            'Run through all rows one at a time in a large "For" loop
            For _pointIndex = 1 To Mode
                ' Every 50th record (50, 100, ...) yields to the UI and writes the current record
                ' number to the notes.
                If _pointIndex Mod 50 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(920181) & CStr(_pointIndex))
                End If

                ' Records the filter rejects get no slot and are not counted as missing either.
                If FilterEngine.IsRowAllowed(_pointIndex) Then
                    ' The record's cell values are loaded into Rows. Each entry of Values gives,
                    ' through VarNo, the column to read for one variable.
                    CellWriter.ReadRecord(_pointIndex, MaxIterations, Values, Rows, ColorIndex)
                    ColorIndex = 0
                    HeightPixels = 0

                    ' Assume the row is not missing
                    WidthPixels = 0

                    ' Check to see if any X values are missing
                    For LastIndex = 1 To ReplicateCount
                        ' Values(2) through Values(ReplicateCount + 1) are the X columns, and
                        ' Values(1) is read separately as the response. WidthPixels becomes 1 as
                        ' soon as one X is missing.
                        If Values(LastIndex + 1).IsMissing <> 0 Then
                            WidthPixels = 1
                            Exit For
                        End If
                    Next

                    If WidthPixels = 0 Then

                        ' Only rows with all X values present take a slot. Rows whose response or
                        ' count proves unusable further down keep their slot, with weight 0 and a
                        ' sentinel response.
                        EndRow += 1

                        ' Put the data into the X array
                        Matrix(1, EndRow) = 1
                        ' Records which source record each compacted slot came from, because
                        ' skipped records make EndRow differ from _pointIndex.
                        Entries(EndRow).R_Orig = _pointIndex    'Copy to orig order vector

                        For LastIndex = 1 To ReplicateCount
                            Matrix(LastIndex + 1, EndRow) = CDbl(Rows(Values(LastIndex + 1).VarNo))
                        Next

                        ' The untransformed first X is saved and its range is tracked before the
                        ' optional transform below overwrites the matrix entry.
                        Coefficients(EndRow) = Matrix(2, EndRow)
                        If Coefficients(EndRow) < CensorSettings.MinStress Then
                            CensorSettings.MinStress = Coefficients(EndRow)
                        End If
                        If Coefficients(EndRow) > CensorSettings.MaxStress Then
                            CensorSettings.MaxStress = Coefficients(EndRow)
                        End If
                        If CensorSettings.StressVar > 0 Then
                            ' Only column 2 of the matrix is transformed, and only when StressVar
                            ' is positive. Coefficients and MinStress/MaxStress keep the raw
                            ' scale.
                            Matrix(2, EndRow) = LikelihoodCalculator.ComputeTransformedValue(Matrix(2, EndRow), CensorSettings.StressA, CensorSettings.StressB, CensorSettings.LogFlag)
                        End If

                        ' Find censor, fail, and interval status
                        If SplitCount = 0 Then
                            ' Status codes used throughout are 1 = failure, 0 = right censored, 2
                            ' = left censored and 3 = interval. Without a status column
                            ' (SplitCount = 0), every row is a failure.
                            Entries(EndRow).CensorStatus = 1
                        Else
                            ' The trimmed cell text is compared exactly with the configured codes.
                            ' A blank or unrecognised code falls back to failure.
                            OutputPath = Trim(CStr(Rows(SplitCount)))
                            If OutputPath = "" Then
                                Entries(EndRow).CensorStatus = 1
                            ElseIf OutputPath = CensorSettings.CFail Then
                                Entries(EndRow).CensorStatus = 1
                            ElseIf OutputPath = CensorSettings.CRight Then
                                Entries(EndRow).CensorStatus = 0
                            ElseIf OutputPath = CensorSettings.CLeft Then
                                Entries(EndRow).CensorStatus = 2
                            ElseIf OutputPath = CensorSettings.CInterval Then
                                Entries(EndRow).CensorStatus = 3
                            Else
                                Entries(EndRow).CensorStatus = 1
                            End If
                        End If

                        If Values(1).IsMissing = 0 Then
                            Slope = CDbl(Rows(Values(1).VarNo))
                            ' A zero reading is replaced by Coefficient before the check. The row
                            ' is then rejected if the value is still zero or negative, or if the
                            ' response is missing.
                            If Slope = 0 Then Slope = Coefficient
                            If Slope <= 0 Then
                                HeightPixels = 1
                            End If
                        Else
                            HeightPixels = 1
                        End If

                        If HeightPixels = 0 Then
                            Predictions(EndRow) = Slope
                        Else
                            ' A rejected response is stored as the lowest sentinel.
                            Predictions(EndRow) = -1.7E+308
                        End If

                        ' Interval rows take their second bound from the IntervalVar column, with
                        ' the same zero-to-Coefficient substitution as the response. Without that
                        ' column, the row is rejected.
                        If Entries(EndRow).CensorStatus = 3 AndAlso HeightPixels = 0 Then
                            If CensorSettings.IntervalVar > 0 Then
                                Variance = CDbl(Rows(CensorSettings.IntervalVar))
                                If Variance = 0 Then Variance = Coefficient
                                If Variance = 0 Then
                                    ' A row switched to status 2 here skips the block below, so
                                    ' Residuals is not filled for it.
                                    Entries(EndRow).CensorStatus = 2   'The upper value of interval is left censoring
                                End If
                                If Variance < 0 Then
                                    HeightPixels = 1
                                End If
                            Else
                                HeightPixels = 1
                            End If
                        End If

                        If Entries(EndRow).CensorStatus = 3 Then
                            If HeightPixels = 0 Then
                                Residuals(EndRow) = Variance
                                ' The larger bound ends up in Predictions and the smaller in
                                ' Residuals. For example, response 5 and second value 8 become
                                ' Predictions 8 and Residuals 5. Equal bounds make the row a plain
                                ' failure.
                                If Predictions(EndRow) = Residuals(EndRow) Then
                                    Entries(EndRow).CensorStatus = 1           'treat as failure
                                ElseIf Predictions(EndRow) < Residuals(EndRow) Then
                                    Variance = Predictions(EndRow)
                                    Predictions(EndRow) = Residuals(EndRow)
                                    Residuals(EndRow) = Variance        'Switch them
                                End If
                            Else
                                Predictions(EndRow) = -1.7E+308
                                If CensorSettings.IntervalVar > 0 Then Residuals(EndRow) = -1.7E+308
                            End If
                        End If

                        ' Check for count variable
                        If HeightPixels = 0 Then
                            ' With no count column (Order = 0), every row has weight 1. A count
                            ' below 1, for example 0.5, rejects the row and sets its weight to 0.
                            If Order = 0 Then
                                Bias = 1
                            Else
                                Bias = CDbl(Rows(Order))
                                If Bias < 1 Then
                                    Bias = 0
                                    Predictions(EndRow) = -1.7E+308
                                    HeightPixels = 1
                                End If
                            End If
                        Else
                            Bias = 0
                        End If

                        ' The same weight is kept in two places: on the entry and in Samples.
                        Entries(EndRow).Censor = Bias
                        Samples(EndRow) = Bias

                        If HeightPixels = 0 Then
                            ' TMax/TMin cover the responses of all status groups. Interval rows
                            ' also widen them with their lower bound, at the end of Case 3.
                            If CensorSettings.TMax < Predictions(EndRow) Then
                                CensorSettings.TMax = Predictions(EndRow)
                            End If
                            If CensorSettings.TMin > Predictions(EndRow) Then
                                CensorSettings.TMin = Predictions(EndRow)
                            End If

                            ' Sort responses into fail, censor, left censor, or interval censor
                            Select Case Entries(EndRow).CensorStatus
                                Case 0
                                    CensorSettings.NumRowsCensor += 1
                                    CensorSettings.SumCensorCount = CensorSettings.SumCensorCount + Bias
                                    If CensorSettings.TMaxCensor < Predictions(EndRow) Then CensorSettings.TMaxCensor = Predictions(EndRow)
                                    If CensorSettings.TMinCensor > Predictions(EndRow) Then CensorSettings.TMinCensor = Predictions(EndRow)
                                Case 1
                                    CensorSettings.NumRowsFail += 1
                                    ' The count-weighted sums of each variable are built only from
                                    ' failure, left-censored and interval rows. Right-censored
                                    ' rows add to their count and weight but not to these sums.
                                    For LastIndex = 1 To CensorSettings.Nx1
                                        CensorSettings.Ave(LastIndex) = CensorSettings.Ave(LastIndex) + Bias * Rows(Values(LastIndex).VarNo)
                                    Next
                                    CensorSettings.SumFailedCount = CensorSettings.SumFailedCount + Bias
                                    If CensorSettings.TMaxFail < Predictions(EndRow) Then CensorSettings.TMaxFail = Predictions(EndRow)
                                    If CensorSettings.TMinFail > Predictions(EndRow) Then CensorSettings.TMinFail = Predictions(EndRow)
                                Case 2
                                    CensorSettings.NumLeftCensorRows += 1
                                    For LastIndex = 1 To CensorSettings.Nx1
                                        CensorSettings.Ave(LastIndex) = CensorSettings.Ave(LastIndex) + Bias * Rows(Values(LastIndex).VarNo)
                                    Next
                                    CensorSettings.SumLeftCensorCount = CensorSettings.SumLeftCensorCount + Bias
                                    If CensorSettings.TMaxLCensor < Predictions(EndRow) Then CensorSettings.TMaxLCensor = Predictions(EndRow)
                                    If CensorSettings.TMinLCensor > Predictions(EndRow) Then CensorSettings.TMinLCensor = Predictions(EndRow)
                                Case 3
                                    CensorSettings.NumIntCensorRows += 1
                                    For LastIndex = 1 To CensorSettings.Nx1
                                        CensorSettings.Ave(LastIndex) = CensorSettings.Ave(LastIndex) + Bias * Rows(Values(LastIndex).VarNo)
                                    Next
                                    CensorSettings.SumIntCensorCount = CensorSettings.SumIntCensorCount + Bias
                                    If CensorSettings.TMaxICensor < Predictions(EndRow) Then CensorSettings.TMaxICensor = Predictions(EndRow)
                                    If CensorSettings.TMinICensor > Predictions(EndRow) Then CensorSettings.TMinICensor = Predictions(EndRow)
                                    ' An interval row's own range uses both of its bounds, so the
                                    ' smaller value in Residuals can lower TMinICensor.
                                    If CensorSettings.TMaxICensor < Residuals(EndRow) Then CensorSettings.TMaxICensor = Residuals(EndRow)
                                    If CensorSettings.TMinICensor > Residuals(EndRow) Then CensorSettings.TMinICensor = Residuals(EndRow)
                                    If CensorSettings.TMax < Residuals(EndRow) Then CensorSettings.TMax = Residuals(EndRow)
                                    If CensorSettings.TMin > Residuals(EndRow) Then CensorSettings.TMin = Residuals(EndRow)
                            End Select
                        Else
                            ' FontIndex counts only rows that kept a slot but were rejected for
                            ' their response, interval value or count. NumRowsMissing also
                            ' includes rows dropped for a missing X.
                            CensorSettings.NumRowsMissing += 1
                            FontIndex += 1
                        End If
                    Else
                        CensorSettings.NumRowsMissing += 1
                    End If
                End If
            Next

            ProgressReporter.DoEvents()

            ' Fewer usable rows than CensorSettings.Nx1 ends the run with the header from
            ' Labels2(15). The arrays keep their full Mode size in that case.
            If EndRow < CensorSettings.Nx1 Then
                ReportHeader = Labels2(15)
                Exit Sub
            End If

            ' If "summarized" data is included in the data, then we still need to check to make sure there are
            ' enough total records before continuing.
            If (CensorSettings.NumRowsFail + CensorSettings.NumIntCensorRows + CensorSettings.NumLeftCensorRows) < CensorSettings.Nx1 Then
                ' Right-censored rows do not count toward this minimum.
                ReportHeader = Labels2(15)
                Exit Sub
            End If

            ' Divide Ave array by the total count
            Slope = CensorSettings.SumFailedCount + CensorSettings.SumIntCensorCount + CensorSettings.SumLeftCensorCount
            ' Turns the weighted sums into weighted means. For example, failure rows with counts 2
            ' and 3 and values 10 and 20 give (2·10 + 3·20) / 5 = 16. With a total weight of 0 the
            ' sums are left as they are.
            If Slope > 0 Then
                For LastIndex = 1 To CensorSettings.Nx1
                    CensorSettings.Ave(LastIndex) = CensorSettings.Ave(LastIndex) / Slope
                Next
            End If

            ' Dimension the arrays to the rows used
            ReDim Preserve Entries(EndRow)
            ' ReDim Preserve may change only the last dimension of a multidimensional array, so
            ' the row count sits in the second index of Matrix.
            ReDim Preserve Matrix(CensorSettings.Nx1, EndRow)
            ReDim Preserve Predictions(EndRow)
            If CensorSettings.IntervalVar > 0 Then
                ' The placeholder Residuals array is left at two elements when there is no
                ' interval column.
                ReDim Preserve Residuals(EndRow)
            End If
            ReDim Preserve Samples(EndRow)

            ' Put in default string if empty
            If Len(Trim(CStr(Plots(11).ParagraphValues(0)))) = 0 Then
                ' An empty specification is replaced by a default string before parsing.
                Plots(11).ParagraphValues(0) = StringTable.GetString(638470)
            End If
            ' The specification is parsed together with the overall maximum response found above,
            ' which fills NumRelTimes and RelTimes.
            SpecParser.ParseRangeSpec(Plots(11).ParagraphValues(0), CensorSettings.TMax, CensorSettings.NumRelTimes, CensorSettings.RelTimes)
        End Sub
    End Class
End Namespace
