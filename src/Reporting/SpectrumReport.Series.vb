' Builds the numeric series a spectrum report works on, then measures its autocorrelation.
' PrepareSeries reads the value of each filter-allowed row and marks missing values with the
' -1.7E+308 sentinel, as well as non-positive values when a log scale is used. It then fills or
' drops those gaps, optionally takes logarithms, ranks each point and copies the levels into
' SmoothedValues. ComputeAutocorrelation needs _residuals and _meanResidual to already hold
' FactorTotal points, and fills Correlations and PartialSums up to a lag of at most 48. Both
' methods share FactorTotal and use _pointIndex and ColumnIndex as loop counters.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class SpectrumReport

    ''' <summary>
    ''' Row buffer reused by every CellWriter.ReadRecord call, with slots 0 to SheetColumnCount; the
    ''' series value is taken at _valueIndex.
    ''' </summary>
    Private _values As Object()

    Private Sub PrepareSeries()
 
        Dim i, nLast As Integer
        Dim ij As Boolean
        Dim x As Double

        ' With fewer than five source rows no series is built and the arrays keep their previous
        ' contents.
        If FactorCount < 5 Then Exit Sub
        ReDim _values(ReportSettings.SheetColumnCount)
        ReDim _levels(FactorCount)
        ReDim _indexes(FactorCount + ExtraSteps)

        _pointIndex = 0
        ' The extremes start at opposite ends of the Double range so the first valid value
        ' replaces both through WidenRange; only raw non-gap values widen them, before any log
        ' transform.
        MinValue = 1.7E+308
        MaxValue = -1.7E+308
        _warningLevel = 0
        For i = 1 To FactorCount
            ij = FilterEngine.IsRowAllowed(i)
            If Not ij Then Continue For
            CellWriter.ReadRecord(i, 1, Labels, _values, IsMissing)
            x = CDbl(_values(_valueIndex))
            If IsMissing = 1 Then x = -1.7E+308
            If _logScale = 1 Then
                If x <= 0 Then x = -1.7E+308
            End If
            ' LengthB decides gap handling: 2 drops the row entirely, while any other value keeps
            ' a sentinel slot and sets HasGaps; _warningLevel becomes 1 + LengthB whenever a gap
            ' occurs.
            If x = -1.7E+308 Then
                _warningLevel = 1 + LengthB
                If LengthB <> 2 Then
                    HasGaps = 1
                    _pointIndex = _pointIndex + 1
                    _indexes(_pointIndex) = i
                    _levels(_pointIndex) = -1.7E+308
                End If
            Else
                _pointIndex = _pointIndex + 1
                _indexes(_pointIndex) = i
                _levels(_pointIndex) = x
                MathHelper.WidenRange(x, MinValue, MaxValue)
            End If
        Next i
        FactorTotal = _pointIndex
        ' Extra steps get indexes past FactorCount and later get ranks, but no levels, so they sit
        ' beyond FactorTotal.
        For i = FactorCount + 1 To FactorCount + ExtraSteps
            _pointIndex = _pointIndex + 1
            _indexes(_pointIndex) = i
        Next i

        ProgressReporter.DoEvents()

        If HasGaps = 1 Then
            ' Gaps are filled left to right, so a filled value counts as a neighbour for later
            ' gaps. With LengthB 0, the series 4, gap, gap, 10 becomes 4, 7, 8.5, 10; with any
            ' other LengthB it becomes 4, 4, 4, 10.
            For _pointIndex = 1 To FactorTotal
                If _levels(_pointIndex) <> -1.7E+308 Then Continue For
                nLast = LengthB
                Select Case nLast
                    Case 0
                        PreviousValue = -1.7E+308
                        NextValue = -1.7E+308
                        ' When one side has no valid level, both neighbours take the other side's
                        ' value, so a gap at either end copies its single neighbour.
                        For ColumnIndex = _pointIndex - 1 To 1 Step -1
                            If _levels(ColumnIndex) <> -1.7E+308 Then
                                PreviousValue = _levels(ColumnIndex)
                                NextValue = PreviousValue
                                Exit For
                            End If
                        Next ColumnIndex
                        For ColumnIndex = _pointIndex + 1 To FactorTotal
                            If _levels(ColumnIndex) <> -1.7E+308 Then
                                If PreviousValue = -1.7E+308 Then PreviousValue = _levels(ColumnIndex)
                                NextValue = _levels(ColumnIndex)
                                Exit For
                            End If
                        Next ColumnIndex
                        If _levels(_pointIndex) = -1.7E+308 Then
                            _levels(_pointIndex) = (PreviousValue + NextValue) / 2
                        End If
                    ' Carry forward: the nearest earlier level, or the nearest later one when the
                    ' gap opens the series.
                    Case Else
                        PreviousValue = -1.7E+308
                        NextValue = -1.7E+308
                        For ColumnIndex = _pointIndex - 1 To 1 Step -1
                            If _levels(ColumnIndex) <> -1.7E+308 Then
                                PreviousValue = _levels(ColumnIndex)
                                NextValue = PreviousValue
                                Exit For
                            End If
                        Next ColumnIndex
                        For ColumnIndex = _pointIndex + 1 To FactorTotal
                            If _levels(ColumnIndex) <> -1.7E+308 Then
                                If PreviousValue = -1.7E+308 Then PreviousValue = _levels(ColumnIndex)
                                NextValue = _levels(ColumnIndex)
                                Exit For
                            End If
                        Next ColumnIndex
                        If _levels(_pointIndex) = -1.7E+308 Then
                            _levels(_pointIndex) = PreviousValue
                        End If
               End Select
            Next _pointIndex
        End If

        If _logScale = 1 Then
            For _pointIndex = 1 To FactorTotal
                ' Only positive levels are converted; gap-filled levels are averages or copies of
                ' positive values, so they pass too.
                If _levels(_pointIndex) > 0 Then
                    _levels(_pointIndex) = MathHelper.CommonLog(_levels(_pointIndex))
                End If
            Next _pointIndex
        End If

        ' For Period > 1, RankStep cycles through 1 to Period and the rank is RankBase + (RankStep
        ' - 1) / Period. For example, Period 4 from RankBase 10 and RankStep 0 gives 10, 10.25,
        ' 10.5, 10.75, 11. Otherwise ranks rise by one from RankBase + 1 and CurrentPage advances
        ' with each.
        If _groupCount > 1 Then
            RankStep = PhaseMax - 1
            RankBase = PhaseBase
        Else
            RankBase = PhaseBase - 1
        End If

        ReDim Ranks(FactorTotal + ExtraSteps)

        For _pointIndex = 1 To FactorTotal + ExtraSteps
            If Period > 1 Then
                RankStep = RankStep + 1
                If RankStep > Period Then
                    RankStep = 1
                    RankBase = RankBase + 1
                End If
                Ranks(_pointIndex) = RankBase + (RankStep - 1) / Period
            Else
                RankBase = RankBase + 1
                CurrentPage = CurrentPage + 1
                Ranks(_pointIndex) = RankBase
            End If
        Next _pointIndex
        _outputCount = FactorTotal
        ProgressReporter.DoEvents()
        ' This count is taken after filtering and dropped gaps; on failure the message comes from
        ' StringTable and SmoothedValues is not rebuilt.
        If _outputCount < 5 Then
            _errorMessage = StringTable.GetString(822747)
            Exit Sub
        End If

        OrderLimit = _outputCount
        ReDim SmoothedValues(_outputCount)
        For _pointIndex = 1 To OrderLimit
            SmoothedValues(_pointIndex) = _levels(_pointIndex)
        Next _pointIndex

    End Sub

    Private Sub ComputeAutocorrelation()

            If FactorTotal < 4 Then Exit Sub

            SampleCount = FactorTotal
            ' The maximum lag is FactorTotal - 3 capped at 48: 20 points give 17 lags, 100 points
            ' give 48.
            If FactorTotal - 3 < 48 Then
                _maxLength = FactorTotal - 3
            Else
                _maxLength = 48
            End If

            ReDim Correlations(_maxLength)
            ReDim PartialSums(_maxLength)
            Variance = 0
            ' Population variance around _meanResidual, divided by the count rather than count -
            ' 1.
            For _pointIndex = 1 To FactorTotal
                Variance = Variance + (_residuals(_pointIndex) - _meanResidual) ^ 2
            Next _pointIndex
            Variance = Variance / SampleCount
            ' A near-zero variance leaves Correlations and PartialSums at the zeros set by ReDim.
            If Variance > ReportSettings.Epsilon Then

                For ColumnIndex = 1 To _maxLength
                    LagSum = 0
                    If ColumnIndex Mod 5 = 0 Then ProgressReporter.DoEvents()
                    For _pointIndex = 1 To FactorTotal - ColumnIndex
                        LagSum = LagSum + (_residuals(_pointIndex) - _meanResidual) * (_residuals(_pointIndex + ColumnIndex) - _meanResidual)
                    Next _pointIndex
                    ' Lag-k autocorrelation: the sum of cross products over the n - k overlapping
                    ' pairs, divided by n and by the variance.
                    Correlations(ColumnIndex) = LagSum / SampleCount / Variance
                Next ColumnIndex

                ' Ljung–Box terms n(n+2)r_k^2/(n-k); each is added to every PartialSums slot from
                ' k upward, so PartialSums(h) holds the statistic over lags 1 to h.
                Weight = SampleCount * (SampleCount + 2)
                For ColumnIndex = 1 To _maxLength
                    If ColumnIndex Mod 5 = 0 Then ProgressReporter.DoEvents()
                    Coefficient = Correlations(ColumnIndex) * Weight * Correlations(ColumnIndex) / (SampleCount - ColumnIndex)
                    For _pointIndex = ColumnIndex To _maxLength
                        PartialSums(_pointIndex) = PartialSums(_pointIndex) + Coefficient
                    Next _pointIndex
                Next ColumnIndex
            End If
    End Sub

End Class
End Namespace
