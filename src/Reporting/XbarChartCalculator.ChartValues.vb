' Estimates the center line and sigma values for one segment of an Xbar chart by repeatedly
' dropping out-of-control subgroups. Starting from the row's initial values in CenterMatrix and
' Covariance, each pass sets limits on subgroup means, and on ranges or SDs when subgroups hold
' more than one value. It pools only the subgroups inside those limits and writes the new mean and
' three sigma estimates back into Projection and Forces, so the next pass narrows around them. For
' individual values, a second loop reads raw records and refines the mean and the c4-corrected SD
' the same way. All work is on the row chosen by _rowIndex, which must be set before the call.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartCalculator

    Private Sub ComputeChartValues()
        NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(134))

        ' Columns 0 to 3 of the row's starting values seed the working arrays: Projection column 1
        ' holds the mean, and Forces column Anchor holds the sigma that later limits use.
        For _rawIndex = 0 To 3
            Forces(_rowIndex, _rawIndex) = CenterMatrix(_rowIndex, _rawIndex)
            Projection(_rowIndex, _rawIndex) = Covariance(_rowIndex, _rawIndex)
        Next

        ChartD3Value = _parameters.d3mc

        ' First, rough estimate of the grand mean, sum and ssq.
        For GroupIndex = 1 To GroupTotal
            ' GroupIndex is not read in the body, so passes differ only through what the previous
            ' pass wrote to Projection and Forces. Theta caps the subgroup range, or the SD when
            ' RangeChart is nonzero. For example, sigma 2, FirstStageBase 2, Omega 3 and d3mc 1
            ' give 2*(2+3)=10.
            If _parameters.MaxCount > 1 Then
                If _parameters.RangeChart = 0 Then
                    Theta = Forces(_rowIndex, Anchor) * (FirstStageBase + Omega * _parameters.d3mc)
                Else
                    Theta = Forces(_rowIndex, Anchor) * (SecondStageBase + Omega * _parameters.f1mc)
                End If
            Else
                Theta = Forces(_rowIndex, Anchor) * (FirstStageBase + Omega * _parameters.d3mc)
            End If
            IncludedGroups = 0
            Bias = 0
            SdSum = 0
            Skew = 0
            Kurtosis = 0
            ' Mean limits shrink with the square root of MaxCount: mean 10, Omega 3, sigma 2 and
            ' MaxCount 4 give Nu=2 and a band from 7 to 13.
            Nu = Math.Sqrt(_parameters.MaxCount)
            Friction = Projection(_rowIndex, 1) + Omega * Forces(_rowIndex, Anchor) / Nu
            LowerLimit = Projection(_rowIndex, 1) - Omega * Forces(_rowIndex, Anchor) / Nu
            Edges = 0
            Alpha = 0
            IncludedCount = 0
            If _parameters.MaxCount = 1 Then
                ' Clearance holds the last in-limit value, and the sentinel means none has been
                ' seen yet, so the first in-limit point only seeds the moving range and adds
                ' nothing to the sums.
                Clearance = -1.7E+308
                For _segmentIndex = 1 To _parameters.obscount
                    ' Every 1000 observations, DoEvents and a note keep the panel updating during
                    ' long loops.
                    If _segmentIndex Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_segmentIndex))
                    End If
                    If _rowIndex = XbarPoints(_segmentIndex).Segment Then
                        CurrentXbar = XbarPoints(_segmentIndex).xbar
                        If XbarPoints(_segmentIndex).xbar >= LowerLimit And XbarPoints(_segmentIndex).xbar <= Friction Then
                            If Clearance <> -1.7E+308 And CurrentXbar <> -1.7E+308 Then
                                IncludedGroups = IncludedGroups + 1 ' number of subgroups
                                Bias = Bias + Math.Abs(Clearance - CurrentXbar) ' rough measure
                                Edges = Edges + 1
                                Alpha = Alpha + XbarPoints(_segmentIndex).xbar * XbarPoints(_segmentIndex).Count
                                IncludedCount = IncludedCount + XbarPoints(_segmentIndex).Count
                                If XbarPoints(_segmentIndex).SD > 0 Then SdSum = SdSum + XbarPoints(_segmentIndex).SD
                                Kurtosis = Kurtosis + XbarPoints(_segmentIndex).SSTotal
                                Skew = Skew + XbarPoints(_segmentIndex).SsTotalCount
                            End If
                        Else
                            ' An out-of-limit value is turned into the sentinel, so Clearance
                            ' stays put and the next moving range reaches back to the last
                            ' in-limit value.
                            CurrentXbar = -1.7E+308
                        End If
                        If CurrentXbar <> -1.7E+308 Then Clearance = CurrentXbar
                    End If
                Next
            Else

                For _segmentIndex = 1 To _parameters.obscount   ' sum all groups
                    If _segmentIndex Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_segmentIndex))
                    End If
                    If _rowIndex = XbarPoints(_segmentIndex).Segment Then
                        If _parameters.RangeChart = 0 Then
                            CurrentRange = XbarPoints(_segmentIndex).Range
                        Else
                            CurrentRange = XbarPoints(_segmentIndex).SD
                        End If
                        ' A range or SD equal to the -1.7E+308 sentinel is excluded along with any
                        ' above Theta.
                        If CurrentRange > -1.7E+308 And CurrentRange <= Theta Then
                            If XbarPoints(_segmentIndex).xbar >= LowerLimit And XbarPoints(_segmentIndex).xbar <= Friction Then
                                IncludedGroups = IncludedGroups + 1 ' number of subgroups
                                Bias = Bias + XbarPoints(_segmentIndex).Range
                                If XbarPoints(_segmentIndex).SD > 0 Then SdSum = SdSum + XbarPoints(_segmentIndex).SD
                                Kurtosis = Kurtosis + XbarPoints(_segmentIndex).SSTotal
                                Skew = Skew + XbarPoints(_segmentIndex).SsTotalCount
                                Edges = Edges + 1
                                Alpha = Alpha + XbarPoints(_segmentIndex).xbar * XbarPoints(_segmentIndex).Count
                                IncludedCount = IncludedCount + XbarPoints(_segmentIndex).Count
                            End If
                        End If
                    End If
                Next
            End If

            ' Alpha becomes the count-weighted grand mean. If nothing was included, it stays at
            ' the 0 set at the start of the pass, and that 0 becomes the next pass's center.
            If IncludedCount > 0 Then Alpha = Alpha / IncludedCount

            For _rawIndex = 1 To 3
                Projection(_rowIndex, _rawIndex) = Alpha   ' save grand mean
            Next

            ProgressReporter.DoEvents()

            ' Bias is now the mean range, or the mean moving range for individual values, and
            ' SdSum is the mean subgroup SD.
            If IncludedGroups > 0 Then
                SdSum = SdSum / IncludedGroups
                Bias = Bias / IncludedGroups
            Else
                SdSum = 0
                Bias = 0
            End If

            For _rawIndex = 1 To 3
                Flexibility(_rowIndex, _rawIndex) = Bias ' save means of values in control
                SdMatrix(_rowIndex, _rawIndex) = SdSum
            Next

            ' Kurtosis sums SSTotal and Skew sums SsTotalCount, so their ratio is a pooled
            ' variance. It is used only when that count exceeds 1.
            If Skew > 1 Then ' computed standard deviation
                Bulk = Kurtosis / Skew
                Forces(_rowIndex, 1) = Math.Sqrt(Bulk)
            Else
                Bulk = 0
                Forces(_rowIndex, 1) = 0
            End If

            ProgressReporter.DoEvents()

            ' Forces column 1 holds the pooled sigma, column 2 the mean range over FirstStageBase,
            ' and column 3 the mean SD over SecondStageBase. Anchor chooses which of these the
            ' next pass uses for its limits.
            Forces(_rowIndex, 3) = SdSum / SecondStageBase
            Forces(_rowIndex, 2) = Bias / FirstStageBase

        Next
        ProgressReporter.DoEvents()
        ' Stores the last pass's mean again, which matches what the loop already wrote whenever
        ' GroupTotal is at least 1.
        For _rawIndex = 1 To 3
            Projection(_rowIndex, _rawIndex) = Alpha   ' rough grand mean
        Next

        ProgressReporter.DoEvents()

        If _parameters.MaxCount = 1 Then
            ' This refinement restarts from the original column 1 inputs rather than the
            ' first-stage results. Its limits use Omega times sigma with no square-root scaling,
            ' since each value stands alone.
            ChartCenter = CenterMatrix(_rowIndex, 1)
            ChartMean = Covariance(_rowIndex, 1)
            For GroupIndex = 1 To GroupTotal
                Friction = ChartMean + Omega * ChartCenter
                LowerLimit = ChartMean - Omega * ChartCenter
                SegmentSumSquares(_rowIndex) = 0
                SegmentSums(_rowIndex) = 0
                SegmentCounts(_rowIndex) = 0
                For _segmentIndex = 1 To _parameters.obscount
                    If _segmentIndex Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_segmentIndex))
                    End If
                    If XbarPoints(_segmentIndex).Segment = _rowIndex Then
                        ' The raw record for each matching point is read, and the variable named
                        ' by the first entry gives the value tested against the limits.
                        CellWriter.ReadRecord(XbarPoints(_segmentIndex).Row, _parameters.NumVars, Entries, Options, Nodes)
                        CurrentValue = CDbl(Options(Entries(1).VarNo))
                        If CurrentValue >= LowerLimit And CurrentValue <= Friction Then
                            SegmentCounts(_rowIndex) = SegmentCounts(_rowIndex) + 1
                            SegmentSums(_rowIndex) = SegmentSums(_rowIndex) + CurrentValue
                            SegmentSumSquares(_rowIndex) = SegmentSumSquares(_rowIndex) + CurrentValue * CurrentValue
                        End If
                    End If
                Next
                ProgressReporter.DoEvents()
                If SegmentCounts(_rowIndex) > 1 Then
                    SegmentSums(_rowIndex) = SegmentSums(_rowIndex) / SegmentCounts(_rowIndex)
                    ' Variance comes from running sums: values 2, 4 and 6 give mean 4 and (56 -
                    ' 16*3)/2 = 4, so Pitch becomes 2.
                    Pitch = (SegmentSumSquares(_rowIndex) - SegmentSums(_rowIndex) * SegmentSums(_rowIndex) * SegmentCounts(_rowIndex)) / (SegmentCounts(_rowIndex) - 1)
                    Pitch = Math.Sqrt(Pitch)
                    ' Dividing by the c4 factor for this count turns the sample SD into an
                    ' unbiased sigma, which with the new mean sets the next pass's limits.
                    BiasCorrectionFactor = NormalDistribution.C4Factor(SegmentCounts(_rowIndex))
                    ChartCenter = Pitch / BiasCorrectionFactor
                    ChartMean = SegmentSums(_rowIndex)
                    Projection(_rowIndex, 1) = ChartMean
                    Forces(_rowIndex, 1) = ChartCenter
                    SdMatrix(_rowIndex, 1) = Pitch
                Else
                    ' With fewer than two values in limits, zeros are stored, but ChartMean and ChartCenter
                    ' keep their prior values for the next pass.
                    Projection(_rowIndex, 1) = 0
                    Forces(_rowIndex, 1) = 0
                    SdMatrix(_rowIndex, 1) = 0
                End If
            Next
        End If
        ' Column 0 of each output table comes straight from the starting inputs, while columns 1
        ' to 3 below take the refined values.
        _sigmaTable(_rowIndex, 0) = CenterMatrix(_rowIndex, 0)   ' convenience copy
        Jacobian(_rowIndex, 0) = Hessian(_rowIndex, 0)   ' convenience copy
        Correlation(_rowIndex, 0) = Covariance(_rowIndex, 0)   ' convenience copy
        ControlLimitTable(_rowIndex, 0) = InitialUpperMatrix(_rowIndex, 0)   ' convenience copy

        For _rawIndex = 1 To 3   ' copies in case first subgroup was out of control
            _sigmaTable(_rowIndex, _rawIndex) = Forces(_rowIndex, _rawIndex)
            Jacobian(_rowIndex, _rawIndex) = SdMatrix(_rowIndex, _rawIndex)
            Correlation(_rowIndex, _rawIndex) = Projection(_rowIndex, _rawIndex)
            ControlLimitTable(_rowIndex, _rawIndex) = Flexibility(_rowIndex, _rawIndex)
        Next

        ProgressReporter.DoEvents()
    End Sub

End Class
End Namespace
