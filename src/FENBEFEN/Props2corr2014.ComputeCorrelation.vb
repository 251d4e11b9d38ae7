' Reads a 2x2 table's four cell counts and a set of numbered form rows, checks them, and fills the
' shared _cellRow record with the settings a correlation calculation needs. _titleCode picks the
' test type, and that choice sets Mode and AlternativeType, which the next two Select blocks then
' use to decide which rows feed which report flags and bounds. After that, the first and second
' correlations and the alpha are copied into the numbered stat records, and the confidence and
' plot alphas and their normal quantiles are derived. Each failed check sets _crossTab.FormError
' and ErrorFlag = 1 and exits at once, so every field after that point keeps its earlier value.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    Private Sub ComputeCorrelation()

        'Copy the cell counts
        _cellRow.N11 = _calcState.InputRecord.Count11
        _cellRow.N12 = _calcState.InputRecord.Count12
        _cellRow.N21 = _calcState.InputRecord.Count21
        _cellRow.N22 = _calcState.InputRecord.Count22
        ' The counts are stored twice, directly on _cellRow and in its Cells member; both checks
        ' below read only the Cells copy.
        _cellRow.Cells.N11 = _calcState.InputRecord.Count11
        _cellRow.Cells.N12 = _calcState.InputRecord.Count12
        _cellRow.Cells.N21 = _calcState.InputRecord.Count21
        _cellRow.Cells.N22 = _calcState.InputRecord.Count22

        'No negative counts
        If (_cellRow.Cells.N11 < 0 Or _cellRow.Cells.N12 < 0 Or _cellRow.Cells.N21 < 0 Or _cellRow.Cells.N22 < 0) Then
            _crossTab.FormError = StringTable.GetString(1005604)
            _crossTab.ErrorFlag = 1 : Exit Sub
        End If

        'Counts must add up to 1 or more
        If ((_cellRow.Cells.N11 + _cellRow.Cells.N21 + _cellRow.Cells.N12 + _cellRow.Cells.N22) < 1) Then
            ' Only the total is tested, so a table with one nonzero cell passes. For example,
            ' counts 0,0,0,0 sum to 0 and are rejected, while 0,0,0,1 sum to 1 and are accepted.
            _crossTab.FormError = StringTable.GetString(1005657)
            _crossTab.ErrorFlag = 1 : Exit Sub
        End If

        'Collect input options
        _cellRow.optbox = CInt(_dataRows(461).ParagraphValues(0))
        _cellRow.optbox2 = CInt(_dataRows(462).ParagraphValues(0))
        _cellRow.optbox3 = CInt(_dataRows(463).ParagraphValues(0))
        _cellRow.optbox4 = CInt(_dataRows(464).ParagraphValues(0))
        _cellRow.OptionFive = CInt(_dataRows(465).ParagraphValues(0))
        _cellRow.OptionSix = CInt(_dataRows(466).ParagraphValues(0))
        _cellRow.CorrReportType = CInt(_dataRows(467).ParagraphValues(0))
        _cellRow.CorrTestOfSignificance = CInt(_dataRows(468).ParagraphValues(0))

        ' The two-sided case copies row 469 into Mode as it stands. The one-sided cases map a row
        ' value of 0 to Mode 1 with rho from row 470, and 1 to Mode 2 with rho from row 471. Any
        ' other row value, or any other title code, leaves Mode and FirstStat.Rho unchanged.
        Select Case _titleCode
            Case 339  ''Two-Sided Test
                _cellRow.Mode = CInt(_dataRows(469).ParagraphValues(0))
                _cellRow.FirstStat.Rho = MathHelper.ToNumber(_dataRows(470).ParagraphValues(0))
            Case 351  ''Upper One-Sided Test
                Select Case _dataRows(469).ParagraphValues(0)
                    Case 0
                        _cellRow.Mode = 1
                        _cellRow.FirstStat.Rho = MathHelper.ToNumber(_dataRows(470).ParagraphValues(0))
                    Case 1
                        _cellRow.Mode = 2
                        _cellRow.FirstStat.Rho = MathHelper.ToNumber(_dataRows(471).ParagraphValues(0))
                End Select
            ' The lower one-sided case uses the same row-to-Mode mapping and the same rho rows as
            ' the upper case.
            Case 349  ''Lower One-Sided Test
                Select Case _dataRows(469).ParagraphValues(0)
                    Case 0
                        _cellRow.Mode = 1
                        _cellRow.FirstStat.Rho = MathHelper.ToNumber(_dataRows(470).ParagraphValues(0))
                    Case 1
                        _cellRow.Mode = 2
                        _cellRow.FirstStat.Rho = MathHelper.ToNumber(_dataRows(471).ParagraphValues(0))
                End Select
            Case 350  ''Equivalence
                ' 99 is the value the equivalence branch below matches on. No first correlation is
                ' read here, so FirstStat.Rho keeps whatever it already held.
                _cellRow.Mode = 99
        End Select

        'Determine the specified entries
        Select Case _cellRow.Mode
            ' Rows 476 and 479 are shared among modes 0, 1 and 2, and each mode stores them in a
            ' different pair of flags. Each case zeroes only the flags it lists.
            Case 0
                _cellRow.HasPairOne = CInt(_dataRows(476).ParagraphValues(0))
                _cellRow.HasPairFour = CInt(_dataRows(479).ParagraphValues(0))
                _cellRow.HasPairTwo = CInt(_dataRows(482).ParagraphValues(0))
                _cellRow.HasPairThree = CInt(_dataRows(483).ParagraphValues(0))
                _cellRow.HasPairFive = 0
                _cellRow.HasPairSix = 0
                _cellRow.HasPairSeven = 0
                _cellRow.HasPairEight = 0
                _cellRow.PairCount = 0
                'Correlation must lie between -1 and 1
                If (_cellRow.FirstStat.Rho >= 1) Or (_cellRow.FirstStat.Rho <= -1) Then
                    _crossTab.FormError = StringTable.GetString(1193010)
                    _crossTab.ErrorFlag = 1 : Exit Sub
                End If
            Case 1
                _cellRow.HasPairFive = CInt(_dataRows(476).ParagraphValues(0))
                _cellRow.HasPairSix = CInt(_dataRows(479).ParagraphValues(0))
                _cellRow.HasPairTwo = 0
                _cellRow.HasPairThree = 0
                _cellRow.HasPairSeven = 0
                _cellRow.HasPairEight = 0
                _cellRow.PairCount = 0
                'Correlation must lie between -1 and 1
                If (_cellRow.FirstStat.Rho >= 1) Or (_cellRow.FirstStat.Rho <= -1) Then
                    _crossTab.FormError = StringTable.GetString(1193010)
                    _crossTab.ErrorFlag = 1 : Exit Sub
                End If
            Case 2
                _cellRow.HasPairSeven = CInt(_dataRows(476).ParagraphValues(0))
                _cellRow.HasPairEight = CInt(_dataRows(479).ParagraphValues(0))
                _cellRow.HasPairTwo = 0
                _cellRow.HasPairThree = 0
                _cellRow.HasPairFive = 0
                _cellRow.HasPairSix = 0
                _cellRow.PairCount = 0
                'Correlation must lie between -1 and 1
                If (_cellRow.FirstStat.Rho >= 1) Or (_cellRow.FirstStat.Rho <= -1) Then
                    _crossTab.FormError = StringTable.GetString(1193010)
                    _crossTab.ErrorFlag = 1 : Exit Sub
                End If
            ' Equivalence takes PairCount and two bounds from rows 487 to 489 instead of a
            ' correlation.
            Case 99  ''Equivalence
                _cellRow.HasPairSeven = 0
                _cellRow.HasPairEight = 0
                _cellRow.HasPairTwo = 0
                _cellRow.HasPairThree = 0
                _cellRow.HasPairFive = 0
                _cellRow.HasPairSix = 0
                _cellRow.PairCount = CInt(_dataRows(489).ParagraphValues(0))
                ' The absolute value is taken first, so an entry of -0.3 becomes 0.3 and passes. 0
                ' and 1 both fail.
                _cellRow.ConfidenceData.UpBound = Math.Abs(MathHelper.ToNumber(_dataRows(487).ParagraphValues(0)))
                If (_cellRow.ConfidenceData.UpBound >= 1) Or (_cellRow.ConfidenceData.UpBound <= 0) Then
                    _crossTab.FormError = StringTable.GetString(1193109)
                    _crossTab.ErrorFlag = 1 : Exit Sub
                End If
                ' No absolute value is taken here, so the lower bound must be strictly negative.
                ' -0.3 passes, and 0.3 is rejected.
                _cellRow.ConfidenceData.LowBound = MathHelper.ToNumber(_dataRows(488).ParagraphValues(0))
                If (_cellRow.ConfidenceData.LowBound >= 0) Or (_cellRow.ConfidenceData.LowBound <= -1) Then
                    _crossTab.FormError = StringTable.GetString(1193232)
                    _crossTab.ErrorFlag = 1 : Exit Sub
                End If
        End Select

        'Determine the second correlation option
        Select Case _titleCode
            ' Row 511 plays the same role for the second correlation that row 469 plays for the
            ' first. Here the second rho comes from row 473 and must be strictly positive.
            Case 339  ''Two-Sided Test
                _cellRow.AlternativeType = CInt(_dataRows(511).ParagraphValues(0))
                _cellRow.SecondStat.Rho = MathHelper.ToNumber(_dataRows(473).ParagraphValues(0))
                If _cellRow.SecondStat.Rho <= 0 Then
                    _crossTab.FormError = StringTable.GetString(1193359)
                    _crossTab.ErrorFlag = 1 : Exit Sub
                End If
            Case 351  ''Upper One-Sided Test
                ' Row value 0 gives AlternativeType 1 with rho from row 473, and 1 gives
                ' AlternativeType 2 with rho from row 474. The positivity check runs after this
                ' Select, so an unmatched row value tests the rho left from before.
                Select Case _dataRows(511).ParagraphValues(0)
                    Case 0
                        _cellRow.AlternativeType = 1
                        _cellRow.SecondStat.Rho = MathHelper.ToNumber(_dataRows(473).ParagraphValues(0))
                    Case 1
                        _cellRow.AlternativeType = 2
                        _cellRow.SecondStat.Rho = MathHelper.ToNumber(_dataRows(474).ParagraphValues(0))
                End Select
                If _cellRow.SecondStat.Rho <= 0 Then
                    _crossTab.FormError = StringTable.GetString(1193359)
                    _crossTab.ErrorFlag = 1 : Exit Sub
                End If
            Case 349  ''Lower One-Sided Test
                Select Case _dataRows(511).ParagraphValues(0)
                    Case 0
                        _cellRow.AlternativeType = 1
                        _cellRow.SecondStat.Rho = MathHelper.ToNumber(_dataRows(473).ParagraphValues(0))
                    Case 1
                        _cellRow.AlternativeType = 2
                        _cellRow.SecondStat.Rho = MathHelper.ToNumber(_dataRows(474).ParagraphValues(0))
                End Select
                If _cellRow.SecondStat.Rho <= 0 Then
                    _crossTab.FormError = StringTable.GetString(1193359)
                    _crossTab.ErrorFlag = 1 : Exit Sub
                End If
            Case 350  ''Equivalence
                _cellRow.AlternativeType = 99
        End Select

        'Determine the specified second entry
        Select Case _cellRow.AlternativeType
            ' Row 484 goes to exactly one flag chosen by AlternativeType, and Equivalence reads row 492
            ' instead.
            Case 0
                _cellRow.ShowTwoSidedReport = CInt(_dataRows(484).ParagraphValues(0))
                _cellRow.ShowLowerTailReport = 0
                _cellRow.ShowUpperTailReport = 0
                _cellRow.HPosit = 0
            Case 1
                _cellRow.ShowTwoSidedReport = 0
                _cellRow.ShowLowerTailReport = CInt(_dataRows(484).ParagraphValues(0))
                _cellRow.ShowUpperTailReport = 0
                _cellRow.HPosit = 0
            Case 2
                _cellRow.ShowTwoSidedReport = 0
                _cellRow.ShowLowerTailReport = 0
                _cellRow.ShowUpperTailReport = CInt(_dataRows(484).ParagraphValues(0))
                _cellRow.HPosit = 0
            Case 99  ''Equivalence
                _cellRow.ShowTwoSidedReport = 0
                _cellRow.ShowLowerTailReport = 0
                _cellRow.ShowUpperTailReport = 0
                _cellRow.HPosit = CInt(_dataRows(492).ParagraphValues(0))
                ' After the absolute value, this bound must exceed 1. For example, 1.5 passes and
                ' 0.8 is rejected.
                _cellRow.rCorrel.UpBound = Math.Abs(MathHelper.ToNumber(_dataRows(490).ParagraphValues(0)))
                If _cellRow.rCorrel.UpBound <= 1 Then
                    _crossTab.FormError = StringTable.GetString(1193450)
                    _crossTab.ErrorFlag = 1 : Exit Sub
                End If
                ' Unlike the bound above, this one must stay below 1 after the absolute value.
                _cellRow.rCorrel.LowBound = Math.Abs(MathHelper.ToNumber(_dataRows(491).ParagraphValues(0)))
                If _cellRow.rCorrel.LowBound >= 1 Then
                    _crossTab.FormError = StringTable.GetString(1193537)
                    _crossTab.ErrorFlag = 1 : Exit Sub
                End If
        End Select

        'Share the first correlation
        _cellRow.SixthStat.Rho = _cellRow.FirstStat.Rho
        ' Five more stat records take the first correlation. In equivalence mode that value was
        ' not read by this routine.
        _cellRow.ThirdStat.Rho = _cellRow.FirstStat.Rho
        _cellRow.SeventhStat.Rho = _cellRow.FirstStat.Rho
        _cellRow.FourthStat.Rho = _cellRow.FirstStat.Rho
        _cellRow.FifthStat.Rho = _cellRow.FirstStat.Rho

        'Share the alpha value
        _cellRow.ProbThreshold = MathHelper.ToNumber(_dataRows(6).ParagraphValues(0))
        ' The alpha is copied into nine stat records before its range check below. If that check
        ' fails, these copies stay in place.
        _cellRow.FirstStat.Alpha = _cellRow.ProbThreshold
        _cellRow.SixthStat.Alpha = _cellRow.ProbThreshold
        _cellRow.FifthStat.Alpha = _cellRow.ProbThreshold
        _cellRow.FourthStat.Alpha = _cellRow.ProbThreshold
        _cellRow.ThirdStat.Alpha = _cellRow.ProbThreshold
        _cellRow.SeventhStat.Alpha = _cellRow.ProbThreshold
        _cellRow.SecondStat.Alpha = _cellRow.ProbThreshold
        _cellRow.EighthStat.Alpha = _cellRow.ProbThreshold
        _cellRow.NinthStat.Alpha = _cellRow.ProbThreshold
        ' The eighth and ninth records share the second correlation, while the others share the
        ' first.
        _cellRow.EighthStat.Rho = _cellRow.SecondStat.Rho
        _cellRow.NinthStat.Rho = _cellRow.SecondStat.Rho

        'Confidence level
        _cellRow.ConfAlpha = 1 - MathHelper.ToNumber(_dataRows(5).ParagraphValues(0)) / 100
        ' ConfAlpha turns a percentage into a tail mass; an entry of 95 gives 0.05. The quantile
        ' is taken at half of that, 0.025, and its absolute value is kept, so the sign of the
        ' lower-tail quantile does not matter.
        _cellRow.ZValue = Math.Abs(NormalDistribution.ComputeNormalQuantile(_cellRow.ConfAlpha / 2))
        ' Multiplying by 100 and subtracting from 100 gives the entered percentage back, so 0.05
        ' is shown as 95, between two string-table pieces.
        _cellRow.ConfidenceLabel = StringTable.GetString(50054) & ValueFormatter.FormatValue(100 * (1 - _cellRow.ConfAlpha), _cellRow.PercentFormat) & StringTable.GetString(29085)
        _cellRow.AlphaLabel = StringTable.GetString(947594) & ValueFormatter.FormatValue(_cellRow.ProbThreshold, _cellRow.ProbFormat)

        ' The quantile and label above are built before this check. An entry of 100 gives
        ' ConfAlpha 0 and an entry of 0 gives 1, and both are rejected, so the entry must lie
        ' strictly between 0 and 100.
        If (_cellRow.ConfAlpha <= 0 Or _cellRow.ConfAlpha >= 1) Then
            _crossTab.FormError = StringTable.GetString(1193624)
            _crossTab.ErrorFlag = 1 : Exit Sub
        End If

        ' The alpha must lie strictly between 0 and 1.
        If _cellRow.ProbThreshold <= 0 Or _cellRow.ProbThreshold >= 1 Then
            _crossTab.FormError = StringTable.GetString(1193762)
            _crossTab.ErrorFlag = 1 : Exit Sub
        End If

        'Alpha for the plot
        _cellRow.PlotAlpha = _cellRow.ProbThreshold + _cellRow.ProbThreshold
        If _cellRow.PlotAlpha > 0.5 Then
            _cellRow.PlotAlpha = 0.45
        End If

        _cellRow.PlotLabel = StringTable.GetString(50054) & ValueFormatter.FormatValue(100 * (1 - _cellRow.PlotAlpha), _cellRow.PercentFormat) & StringTable.GetString(29085)
        ' Unlike ZValue, the critical value uses the alpha without halving. Alpha 0.05 takes the
        ' quantile at 0.05, not at 0.025.
        _cellRow.CriticalValue = Math.Abs(NormalDistribution.ComputeNormalQuantile(_cellRow.ProbThreshold))
        ' ConfidenceData and rCorrel get the same alpha as the stat records. Their bounds are read
        ' only in the equivalence branch.
        _cellRow.ConfidenceData.Alpha = _cellRow.ProbThreshold
        _cellRow.rCorrel.Alpha = _cellRow.ProbThreshold

    End Sub

End Class
End Namespace
