' These AnalysisState2 routines write one page of a statistical report to the shared _sheet
' through ReportPrinter. The page has a factor section heading, an overall test row, per-group
' comparison rows and a group-heterogeneity summary. The heading routines set the page width,
' title ruler and tab stops on _sheet before any rows are written. The row routines share class
' state (_rowValues, InputFormula, Effect, ExpectedRatio, Epsilon, ExpectedValue) and judge each
' p-value against SignificanceLevel. A nonzero Attempt makes every routine add extra text, and it
' also widens the factor heading page.
Namespace Reporting

    Partial Friend NotInheritable Class AnalysisState2

#Region "Class Variables"
        ' Class level declarations for use by all routines
#End Region

        ''' <summary>
        ''' Writes the title block and the factor heading, then two header rows, using six tab stops
        ''' on ruler 14; the heading rows sit between ApplyFormatting(_sheet, 1, 1) and
        ''' ApplyFormatting(_sheet, 0, 0).
        ''' </summary>
        Private Sub WriteFactorSectionTitle()
            ' The output width is set before WriteTitleBlock so the title is laid out at that
            ' width: 15 when Attempt is nonzero, otherwise 8.
            If Attempt <> 0 Then
                ReportSettings.PageLayout.OutputWidth = 15
            Else
                ReportSettings.PageLayout.OutputWidth = 8
            End If
            _sheet.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_sheet)
            ReportPrinter.SetRulerSixTabStops(_rulers(14), 5, 0.5, 3.2, 4.1, 4.5, 5.7, 6, 7, 0, 1, 1, 0, 0, 1, 1)
            ReportPrinter.ApplyTabStops(_rulers(14), _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            ' The same label, a fixed string followed by the formatted first factor, is passed as
            ' both title arguments of WriteSection.
            ReportPrinter.WriteSection(StringTable.GetString(1299492) & ColumnWriter.FormatFactor(Factors2(1), Cell, 0), StringTable.GetString(1299492) & ColumnWriter.FormatFactor(Factors2(1), Cell, 0), 0, _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(922868), 0, "", 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(892919), 0, StringTable.GetString(804804), 0, StringTable.GetString(817308), 0, StringTable.GetString(1119113) & SubtitleText & StringTable.GetString(36888), 0, _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 0, 0)
        End Sub

        ''' <summary>
        ''' Lays out a narrower page with width 5 and FirstSectionTitle set to 1, and uses ruler 2
        ''' instead of ruler 14 for its tab stops; it ends with two blank lines.
        ''' </summary>
        Private Sub BuildAlternatePage()
            ReportSettings.PageLayout.OutputWidth = 5
            _sheet.FirstSectionTitle = 1
            _sheet.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            ReportPrinter.SetRulerSixTabStops(_rulers(2), 4, 0.5, 3.5, 4.5, 5, 6, 7, 8, 0, 1, 1, 0, 0, 0, 0)
            ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
            ReportPrinter.WriteSection(StringTable.GetString(1299492) & ColumnWriter.FormatFactor(Factors2(1), Cell, 0), StringTable.GetString(1299492) & ColumnWriter.FormatFactor(Factors2(1), Cell, 0), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
            ReportPrinter.ApplyFormatting(_sheet, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(1299551), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End Sub

        Private Sub WriteOverallTestRow()
            If Attempt <> 0 Then
                InputFormula = StringTable.GetString(193246)
            Else
                InputFormula = ""
            End If
            Dim verdict As String
            ' The comparison is strict, so a p-value exactly equal to SignificanceLevel, such as
            ' 0.05 against 0.05, gets the second verdict string.
            If LinRegOptions.PValue < SignificanceLevel Then
                verdict = StringTable.GetString(1299695)
            Else
                verdict = StringTable.GetString(1299760)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(1299839) & InputFormula, 0, ValueFormatter.FormatValue(LinRegOptions.TestStatistic, AppraisalFormat.TestStats), _decimalPlaces, ValueFormatter.FormatValue(LinRegOptions.PValue, AppraisalFormat.PVals), _decimalPlaces, verdict, 0, _sheet)
        End Sub

        ''' <summary>
        ''' Writes one comparison row per group: the group's ratio Highs(row)/EventCounts(row) is
        ''' set against a reference ratio, and the quotient is tested as an F statistic.
        ''' </summary>
        Private Sub WriteDetailReport()
            Dim count, row As Integer
            Dim df2, df1 As Double
            ' The loop runs from 1 to GroupCount - 1, so the last group never gets its own row.
            For row = 1 To Options.GroupCount - 1
                ' A fresh array for each row keeps slots 5 to 8 as Nothing whenever no comparison
                ' is made, so no values carry over from the previous group.
                _rowValues = New Object(8) {}
                _footer = StringTable.GetString(2626)
                count = EventCounts(row)
                If Dimension = 1 Then
                    _footer = StringTable.GetString(894924) & ColumnWriter.FormatFactor(Factors2(1), Cell, 0) & StringTable.GetString(36888)
                Else
                    _footer = StringTable.GetString(808791)
                End If
                _rowValues(1) = _footer
                _rowValues(2) = count
                _rowValues(3) = ValueFormatter.FormatValue(Highs(row), AppraisalFormat.TestStats)
                ' Groups with no events skip the division and all later steps.
                If count > 0 Then
                    Effect = Highs(row) / count
                    _rowValues(4) = ValueFormatter.FormatValue(Effect, AppraisalFormat.RatioStats)
                    TableBuilder.ResolveLabelIndex(row, Options.GroupCount, Labels, GridLabels, MissingCount, SourceLabel)
                    ' The reference comes from MissingCount as it stands after ResolveLabelIndex;
                    ' zero or below means no comparison for this row.
                    If MissingCount > 0 Then
                        ' When MissingCount equals GroupCount, the reference is BetaValue with
                        ' ErrorDF as denominator degrees of freedom; a zero ErrorDF forces the
                        ' ratio to 0, which suppresses the test.
                        If MissingCount = Options.GroupCount Then
                            ExpectedRatio = BetaValue
                            df2 = Options.ErrorDF
                            If df2 = 0 Then
                                ExpectedRatio = 0
                            End If
                        Else
                            ' Otherwise the reference is group MissingCount's own ratio, with its
                            ' event count as df2; an empty reference group gives ratio 0 and no
                            ' test.
                            df2 = EventCounts(MissingCount)
                            If df2 > 0 Then
                                ExpectedRatio = Highs(MissingCount) / EventCounts(MissingCount)
                            Else
                                ExpectedRatio = 0
                            End If
                        End If
                        ' Example: Highs(row)=12 and count=4 give Effect 3; a reference of 10 over
                        ' 5 events gives ratio 2, so Epsilon is 1.5 with df1=4 and df2=5.
                        If ExpectedRatio > 0 Then
                            Epsilon = Effect / ExpectedRatio
                            df1 = count
                            ExpectedValue = NormalDistribution.FCdf(Epsilon, df1, df2)
                            ' The upper tail is 1 - FCdf; a non-positive Epsilon is given a
                            ' p-value of exactly 1.
                            If Epsilon > 0 Then
                                ExpectedValue = 1 - ExpectedValue
                            Else
                                ExpectedValue = 1
                            End If
                            _rowValues(5) = ValueFormatter.FormatValue(Epsilon, AppraisalFormat.TestStats)
                            _rowValues(6) = ValueFormatter.FormatValue(ExpectedValue, AppraisalFormat.PVals)
                            If ExpectedValue < SignificanceLevel Then
                                _rowValues(7) = StringTable.GetString(1299888)
                            Else
                                _rowValues(7) = StringTable.GetString(1299949)
                            End If
                            ' Power is computed only when ShowPower is set, and it is stored in
                            ' slot 8, which is not among the slots this routine prints.
                            If ReportSettings.ShowPower <> 0 Then
                                _rowValues(8) = ValueFormatter.FormatValue(NormalDistribution.ComputePower(Epsilon, df1, df2, Options.IterationCount, LowerAxisValue), AppraisalFormat.PVals)
                            End If
                        End If
                    End If
                End If
                If Attempt <> 0 Then
                    InputFormula = StringTable.GetString(947589)
                Else
                    InputFormula = ""
                End If
                ' Only slots 5, 6 and 7 (statistic, p-value and verdict) are printed.
                ReportPrinter.WriteCells(StringTable.GetString(1300024) & InputFormula, 0, _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _rowValues(7), 0, _sheet)
            Next row
        End Sub

        ''' <summary>
        ''' Computes a Welch-type test for equal group means under unequal variances: groups are
        ''' weighted by n/s², and the weighted spread of the means is divided by a small-sample
        ''' correction.
        ''' </summary>
        Private Sub WriteHeterogeneitySummary()
            Dim correction, deviation, weightShare, df1, df2, statistic, sumTerm As Double
            Dim means(SampleIndices(1)) As Double
            Dim pValue, numerator, weightTotal As Double
            Dim variances(SampleIndices(1)) As Double
            Dim weights(SampleIndices(1)) As Double
            Dim weightedMean As Double = 0
            Dim k As Integer
            weightTotal = 0
            ' A group takes part only with at least two observations, because the variance divides
            ' by n - 1.
            For k = 1 To SampleIndices(1)
                If ColumnIndices(k) >= 2 Then
                    means(k) = _numerators(k) / ColumnIndices(k)
                    variances(k) = _residuals(k) / (ColumnIndices(k) - 1.0)
                    ' A zero-variance group keeps weight 0, adds nothing to the weighted mean, and
                    ' in the second loop contributes (1 - 0)² / (n - 1) to sumTerm.
                    If variances(k) > 0 Then
                        weights(k) = ColumnIndices(k) / variances(k)
                        weightTotal += weights(k)
                        weightedMean += means(k) * weights(k)
                    End If
                End If
            Next k
            If weightTotal > 0 Then
                weightedMean /= weightTotal
            End If
            ' df1 counts every group in SampleIndices(1), including any that were skipped for
            ' having fewer than two observations.
            df1 = SampleIndices(1) - 1
            numerator = 0
            sumTerm = 0
            For k = 1 To SampleIndices(1)
                If ColumnIndices(k) >= 2 Then
                    deviation = means(k) - weightedMean
                    numerator += weights(k) * deviation * deviation / df1
                    weightShare = 1 - weights(k) / weightTotal
                    sumTerm += weightShare * weightShare / (ColumnIndices(k) - 1)
                End If
            Next k
            ' With 3 groups, correction = 1 + sumTerm/4 and df2 = 8/(3·sumTerm); for example,
            ' sumTerm 0.4 gives correction 1.1 and df2 about 6.67.
            correction = 1 + 2.0 * (SampleIndices(1) - 2) * sumTerm / (SampleIndices(1) * SampleIndices(1) - 1)
            ' Guards the division by the correction. When it is zero or no group received a
            ' weight, the statistic, df2 and p-value all get -1.7E+308 instead of being computed.
            If correction <> 0 AndAlso weightTotal > 0 Then
                statistic = numerator / correction
                df2 = (SampleIndices(1) ^ 2 - 1) / (3 * sumTerm)
                pValue = 1 - NormalDistribution.FCdf(statistic, df1, df2)
            Else
                statistic = MissingValue
                df2 = MissingValue
                pValue = MissingValue
            End If
            _rowValues = New Object(7) {}
            _rowValues(1) = StringTable.GetString(84593)
            _rowValues(2) = ValueFormatter.FormatValue(df1, StringTable.GetString(5586))
            _rowValues(3) = ValueFormatter.FormatValue(df2, AppraisalFormat.TestStats)
            _rowValues(4) = ValueFormatter.FormatValue(statistic, AppraisalFormat.TestStats)
            _rowValues(5) = ValueFormatter.FormatValue(pValue, AppraisalFormat.PVals)
            ' A missing p-value leaves the verdict cell blank instead of being compared against
            ' SignificanceLevel.
            If pValue = MissingValue Then
                _rowValues(6) = ""
            ElseIf pValue < SignificanceLevel Then
                _rowValues(6) = StringTable.GetString(1299888)
            Else
                _rowValues(6) = StringTable.GetString(1299949)
            End If
            If Attempt <> 0 Then
                InputFormula = StringTable.GetString(509912)
            Else
                InputFormula = ""
            End If
            ReportPrinter.WriteCells(StringTable.GetString(1300049) & InputFormula, 0, _rowValues(4), _decimalPlaces, _rowValues(5), _decimalPlaces, _rowValues(6), 0, _sheet)
            ' With a nonzero Attempt, six extra fixed text lines follow the summary row.
            If Attempt <> 0 Then
                ReportPrinter.WriteBlankLine(_sheet)
                ReportPrinter.WriteCells(StringTable.GetString(1300074), 0, _sheet)
                ReportPrinter.WriteCells(StringTable.GetString(1300278), 0, _sheet)
                ReportPrinter.WriteCells(StringTable.GetString(1300319), 0, _sheet)
                ReportPrinter.WriteCells(StringTable.GetString(1300535), 0, _sheet)
                ReportPrinter.WriteCells(StringTable.GetString(1300665), 0, _sheet)
                ReportPrinter.WriteCells(StringTable.GetString(1300871), 0, _sheet)
            End If
            ReportPrinter.WriteBlankLine(_sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End Sub

    End Class
End Namespace
