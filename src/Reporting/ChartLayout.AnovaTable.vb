' Lays out a report table with one row per factor, one row per term flagged in Partners, then an
' error row and closing total lines. InitializeTitle sets the title fields on HeSettings, and
' WriteHeader later passes those settings to ReportPrinter, so titles should be set before Build
' runs. Build fills a shared Records array for each row, computes a ratio and an upper-tail
' probability, and writes the row only when Sampled is nonzero. Level counts the rows built so
' far, so the header is written once, just before the first row.
Namespace Reporting
Partial Friend NotInheritable Class ChartLayout
#Region "Fields"

#End Region

    Private Sub InitializeTitle()
        Quota = 1
        ReportSettings.PageLayout.CurrentPage = 0
        ' With no factors, the first title is used. Otherwise a different title is chosen. Quota,
        ' the current page and the page-break flag are reset each time.
        If _options.FactorCount = 0 Then
            HeSettings.Ptt.Title = Names(1)
        Else
            HeSettings.Ptt.Title = Names(73)
        End If
        HeSettings.Ptt.Line1a = Names(24)
        ReportSettings.PageLayout.PageBreakFlag = 0
    End Sub

    Private Sub WriteHeader()
        ' Writes the title block with ruler 1, then sets the tab stops from ruler 6. Those tab
        ' stops are applied again at the end so the body rows line up under the two header rows.
        HeSettings.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(HeSettings)
        ReportPrinter.ApplyTabStops(_rulers(6), HeSettings)
        ReportPrinter.ApplyFormatting(HeSettings, 1, 1)
        ReportPrinter.WriteSection(Names(12), Names(12), 0, HeSettings)
        ' Registers the section in Sections, up to Limit. The formatting toggles around the two
        ' WriteRow calls style the first header row differently from the second.
        ReportPrinter.AddSectionEntry(89, 12, Limit, Sections)
        ReportPrinter.ApplyFormatting(HeSettings, 1, 0)
        ReportPrinter.WriteRow(Names(20), 0, "", 0, Names(78), 0, Names(80), 0, "", 0, Names(28), 0, Names(39), 0, HeSettings)
        ReportPrinter.ApplyFormatting(HeSettings, 1, 1)
        ReportPrinter.WriteRow(Names(30), 0, Names(21), 0, Names(79), 0, Names(90), 0, Names(27), 0, Names(81), 0, Names(44) & LegendText & StringTable.GetString(36888), 0, HeSettings)
        ReportPrinter.ApplyTabStops(_rulers(6), HeSettings)
        ReportPrinter.ApplyFormatting(HeSettings, 0, 0)
    End Sub

    Private Sub Build()
        ' The width grows with both counts, for example Repeats 3 and FactorCount 2 give 12.
        ReportSettings.PageLayout.OutputWidth = 7 + Repeats + _options.FactorCount
        Level = 0
        HeSettings.FirstSectionTitle = 1
        For _rowIndex = 1 To _options.FactorCount
            Level = Level + 1
            ' Level becomes 1 only on the first row built, so the header appears once even though
            ' this check runs in both loops.
            If Level = 1 And Sampled <> 0 Then
                WriteHeader()
            End If
            ' The ReDim clears every cell each pass, so when a ratio can't be computed, cells 5 to
            ' 7 are left at their defaults.
            ReDim Records(7)
            GroupSize = 1
            Records(1) = StringTable.GetString(896476) & ColumnWriter.FormatFactor(Factors(_rowIndex), Batch, 0) & StringTable.GetString(36888)
            Records(2) = GroupSize
            Records(3) = Samples(_rowIndex)
            Scale = Samples(_rowIndex)
            Records(4) = Scale
            BinWidth = Percentage
            AxisMaxY = _options.ErrorDF
            ' An error degrees-of-freedom value of zero forces BinWidth to zero, which skips the
            ' ratio and probability cells below.
            If AxisMaxY = 0# Then
                BinWidth = 0#
            End If
            If BinWidth > 0# Then
                ' The ratio divides this row's value by the error value in Percentage. For
                ' example, 6 / 2 gives 3, which is then passed to FCdf with GroupSize and ErrorDF
                ' as degrees of freedom.
                AxisMinY = Scale / BinWidth
                AxisMaxX = GroupSize
                AxisMinX = NormalDistribution.FCdf(AxisMinY, AxisMaxX, AxisMaxY)
                ' The upper tail is 1 minus the CDF. A ratio of zero or less is reported as 1.
                If AxisMinY > 0.0# Then
                    AxisMinX = 1.0# - AxisMinX
                Else
                    AxisMinX = 1.0#
                End If
                Records(5) = ValueFormatter.FormatValue(AxisMinY, StringTable.GetString(894086))
                Records(6) = ValueFormatter.FormatValue(AxisMinX, StringTable.GetString(892374))
                ' A suffix is appended when the probability falls below Tolerance.
                If AxisMinX < Tolerance Then
                    Records(6) = Records(6) & StringTable.GetString(193246)
                End If
                If ReportSettings.ShowPower Then
                    Records(7) = _
                        ValueFormatter.FormatValue( _
                        NormalDistribution.ComputePower( _
                        AxisMinY, AxisMaxX, _
                        AxisMaxY, _options.TotalCount, Tolerance), StringTable.GetString(892355))
                End If
            End If
            If Sampled Then
                ReportPrinter.WriteRow( _
                    Records(1), 0, Records(2), 0, _
                    Records(3), EndRow, _
                    Records(4), EndRow, _
                    Records(5), EndRow, _
                    Records(6), EndRow, _
                    Records(7), EndRow, _
                    HeSettings)
            End If
        Next _rowIndex
        For _rowIndex = 1 To _options.TermCount
            ' Only terms whose Partners entry is 1 produce a row.
            If Partners(_rowIndex) = 1 Then
                Level = Level + 1
                If Sampled Then
                    If Level = 1 Then
                        WriteHeader()
                    End If
                End If
                ReDim Records(7)
                Subtitle = LabelTable(_rowIndex, 0)
                GroupSize = SizeByFactor(_rowIndex)
                ' Builds a label for short terms. Asc(Subtitle) - 64 maps the first letter to a
                ' factor index, for example "C" (67) gives 3.
                If InStr(Subtitle, StringTable.GetString(37189)) = 2 Then
                    Subtitle = Subtitle & StringTable.GetString(476397) & ColumnWriter.FormatFactor(_factors(Asc(Subtitle) - 64), Batch, 0)
                ElseIf Len(Subtitle) = 1 Then
                    Subtitle = Subtitle & StringTable.GetString(476397) & ColumnWriter.FormatFactor(_factors(Asc(Subtitle) - 64), Batch, 0)
                End If
                Records(1) = Subtitle
                Records(2) = GroupSize
                Records(3) = Estimates(_rowIndex)
                If GroupSize > 0 Then
                    ' The term's value per group unit, for example Estimates 12 with GroupSize 3
                    ' gives 4. A GroupSize of zero leaves cells 4 to 7 empty.
                    Scale = Estimates(_rowIndex) / GroupSize
                    Records(4) = Scale
                    If Positions(_rowIndex) > 0 Then
                        ' A Positions value equal to Repeats makes the error term the denominator.
                        ' Any other positive value names another term, whose Estimates /
                        ' SizeByFactor becomes the denominator and whose SizeByFactor becomes the
                        ' second degrees of freedom.
                        If Positions(_rowIndex) = Repeats Then
                            BinWidth = Percentage
                            AxisMaxY = _options.ErrorDF
                            If AxisMaxY = 0# Then
                                BinWidth = 0#
                            End If
                        Else
                            AxisMaxY = SizeByFactor(Positions(_rowIndex))
                            If AxisMaxY > 0# Then
                                BinWidth = Estimates(Positions(_rowIndex)) / SizeByFactor(Positions(_rowIndex))
                            Else
                                BinWidth = 0#
                            End If
                        End If
                        If BinWidth > 0# Then
                            AxisMinY = Scale / BinWidth
                            AxisMaxX = GroupSize
                            AxisMinX = NormalDistribution.FCdf(AxisMinY, AxisMaxX, AxisMaxY)
                            If AxisMinY > 0.0# Then
                                AxisMinX = 1.0# - AxisMinX
                            Else
                                AxisMinX = 1.0#
                            End If
                            Records(5) = ValueFormatter.FormatValue(AxisMinY, StringTable.GetString(894086))
                            Records(6) = ValueFormatter.FormatValue(AxisMinX, StringTable.GetString(892374))
                            If AxisMinX < Tolerance Then
                                Records(6) = Records(6) & StringTable.GetString(193246)
                            End If
                            ' Power is added only for terms whose Indices entry is zero and only
                            ' when ShowPower is on.
                            If Indices(_rowIndex) = 0 And ReportSettings.ShowPower <> 0 Then
                                Records(7) = _
                                    ValueFormatter.FormatValue( _
                                    NormalDistribution.ComputePower( _
                                    AxisMinY, AxisMaxX, _
                                    AxisMaxY, _options.TotalCount, Tolerance), StringTable.GetString(892355))
                            End If
                        End If
                    End If
                End If
                If Sampled Then
                    ReportPrinter.WriteRow( _
                        Records(1), 0, Records(2), 0, _
                        Records(3), EndRow, _
                        Records(4), EndRow, _
                        Records(5), EndRow, _
                        Records(6), EndRow, _
                        Records(7), EndRow, _
                        HeSettings)
                End If
            End If
        Next _rowIndex
        ' The error row reuses Records at length 4. Its last cell is filled only when ErrorDF is
        ' positive.
        ReDim Records(4)
        Records(1) = Names(40)
        Records(2) = _options.ErrorDF
        Records(3) = Fraction
        If _options.ErrorDF > 0 Then
            Records(4) = Percentage
        End If
        If Sampled Then
            ReportPrinter.WriteCells( _
                Records(1), 0, Records(2), 0, _
                Records(3), EndRow, _
                Records(4), EndRow, HeSettings)
        End If
        ReDim Records(3)
        Records(1) = Names(32)
        ' The total row uses TotalCount - 1, for example 20 gives 19.
        Records(2) = _options.TotalCount - 1
        Records(3) = Amplitude
        If Sampled Then
            ReportPrinter.WriteCells( _
                Records(1), 0, Records(2), _
                EndRow, Records(3), _
                EndRow, HeSettings)
            ' These final lines, like the other rows, are written only when Sampled is nonzero.
            ReportPrinter.WriteCells(Names(43), 0, _options.TotalCount, EndRow, HeSettings)
            ReportPrinter.WriteCells(Names(42) & StringTable.GetString(50054) & LegendText, 0, HeSettings)
            ReportPrinter.WriteBlankLine(HeSettings)
        End If
    End Sub
End Class
End Namespace
