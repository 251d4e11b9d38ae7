' Writes one report table: a summary row for each of three samples, with rows between them that
' pool pairs of cells from two columns, then one total row per column and, under some conditions,
' a closing paragraph. Every step runs through shared fields. HeData carries output state into
' each ReportPrinter call, and _columns supplies cell counts, means and deviations. PValue,
' CriticalValue and ScaleStep are reused as scratch across the pooled rows. Rows come out strictly
' in order, so the title, tab stops and headers must be written before any data row. The value
' -1.7E+308 is the missing-value marker and is also formatted into cells a row has no figure for.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder

    ''' <summary>
    ''' Reads _columns(1) and _columns(2), their Values(1), Values(2), Total and Diff with no guard,
    ''' so all must exist before the call. It also overwrites PValue, CriticalValue, ScaleStep,
    ''' _cellValues and Categories, so nothing later should expect their earlier contents.
    ''' </summary>
    Private Sub BuildTableSections()
        HeData.FirstSectionTitle = 1
        ' Width starts at 17 and rises by 12 to 29 when Chi is nonzero. The same Chi test is one
        ' of the conditions for the closing paragraph.
        ReportSettings.PageLayout.OutputWidth = 17
        If (Chi <> 0) Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 12
        ' The title ruler is placed on HeData before the title block is written from it.
        HeData.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(HeData)
        ' Ruler 4 gets its tab positions and ApplyTabStops then puts it into effect on HeData.
        ' Both happen before every WriteRow, so the eight-cell rows line up on the same stops.
        ReportPrinter.SetRulerSevenTabStops(_rulers(4), 8, 0.5, 2.2, 3.1, 4, 4.9, 5.6, 6.5, 7.4, 0, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(4), HeData)
        ' The header block sits between ApplyFormatting calls and ends with a (0, 0) call, so data
        ' rows start with both flags cleared.
        ReportPrinter.ApplyFormatting(HeData, 1, 1)
        ReportPrinter.WriteSection(StringTable.GetString(963189), 0, HeData)
        ReportPrinter.ApplyFormatting(HeData, 0, 0)
        ReportPrinter.ApplyFormatting(HeData, 1, 0)
        ' Three heading rows of eight cells each. Empty strings leave the upper cells blank so the
        ' labels stack above their columns. ReportTitle fills two cells of the middle row.
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, HeData)
        ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(796405), 0, StringTable.GetString(128886), 0, StringTable.GetString(128886), 0, "", 0, ReportTitle, 0, ReportTitle, 0, HeData)
        ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(623777), 0, StringTable.GetString(811864), 0, StringTable.GetString(811639), 0, StringTable.GetString(340974), 0, StringTable.GetString(963262), 0, StringTable.GetString(963267), 0, StringTable.GetString(963267), 0, HeData)
        ReportPrinter.ApplyFormatting(HeData, 0, 0)
        ' Records this table's entry in SectionCount and _sectionLists before any body row is
        ' written.
        ReportPrinter.AddSectionEntry(126, 14, SectionCount, _sectionLists)
        ' Each row gets a fresh nine-slot array so no value carries over from the previous row.
        ' Slot 0 is never used, and slot 3 stays empty because the mean travels in its own local
        ' string.
        _cellValues = New Object(8) {}
        _cellValues(1) = StringTable.GetString(963124)
        _cellValues(2) = FirstSample.N
        ' The second argument ties each cell kind to one format: FileName for means and limits,
        ' VariableName for standard deviation and error, GroupName for the statistic. Every row
        ' below keeps that pairing. The mean is kept in firstMean so the paragraph can quote the
        ' same text.
        Dim firstMean As String = ValueFormatter.FormatValue(FirstSample.Average, FileName)
        _cellValues(4) = ValueFormatter.FormatValue(FirstSample.StdDev, VariableName)
        _cellValues(5) = ValueFormatter.FormatValue(FirstSample.StdError, VariableName)
        _cellValues(6) = ValueFormatter.FormatValue(FirstSample.Statistic, GroupName)
        _cellValues(7) = ValueFormatter.FormatValue(FirstSample.LowerLimit, FileName)
        _cellValues(8) = ValueFormatter.FormatValue(FirstSample.UpperLimit, FileName)
        ' The label cell uses offset 0, and every other cell is shifted by Offset2.
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, firstMean, Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, _cellValues(8), Offset2, HeData)
        ' -1.7E+308 marks a missing cell mean. This row pairs the diagonal cells, Values(1) of the
        ' first column with Values(2) of the second. Both must be present before they are pooled.
        If (_columns(1).Values(1).Mean <> -1.7E+308) And (_columns(2).Values(2).Mean <> -1.7E+308) Then
            ' The call gets both cells' counts and standard deviations plus AxisMax and ScaleStep.
            ' Whatever ScaleStep holds after this If block is printed as the row's standard-error
            ' cell.
            StatisticsHelpers.ComputePooledStandardError(_columns(1).Values(1).Count, _columns(1).Values(1).StdDev, _columns(2).Values(2).Count, _columns(2).Values(2).StdDev, AxisMax, ScaleStep)
            ' The pooled mean is the plain average of the two cell means, not weighted by count.
            ' Means 10 and 14 with counts 3 and 9 give 12, where a count-weighted mean would give
            ' 13.
            PValue = (_columns(1).Values(1).Mean + _columns(2).Values(2).Mean) / 2
        Else
            ' If either cell is missing, both the mean and the standard-error cell are formatted
            ' from the marker.
            PValue = -1.7E+308
            ScaleStep = -1.7E+308
        End If
        _cellValues = New Object(8) {}
        _cellValues(1) = StringTable.GetString(963272) + _columns(1).Name + StringTable.GetString(36888)
        ' Counts are added whatever the means hold, so counts 3 and 9 print 12 even when one mean
        ' is missing.
        _cellValues(2) = _columns(1).Values(1).Count + _columns(2).Values(2).Count
        ' Formatted now because PValue is overwritten by the period rows below, and the paragraph
        ' needs this earlier value.
        Dim diagonalMean As String = ValueFormatter.FormatValue(PValue, FileName)
        ' A pooled row has no standard deviation, statistic or limits of its own, so those slots
        ' are formatted from the missing marker.
        _cellValues(4) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
        _cellValues(5) = ValueFormatter.FormatValue(ScaleStep, VariableName)
        _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, GroupName)
        _cellValues(7) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        _cellValues(8) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, diagonalMean, Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, _cellValues(8), Offset2, HeData)
        ' This row pairs the off-diagonal cells, Values(2) of the first column with Values(1) of the
        ' second.
        If (_columns(1).Values(2).Mean <> -1.7E+308) And (_columns(2).Values(1).Mean <> -1.7E+308) Then
            ' CriticalValue holds the off-diagonal average only until offDiagonalMean captures it
            ' below.
            CriticalValue = (_columns(1).Values(2).Mean + _columns(2).Values(1).Mean) / 2
            StatisticsHelpers.ComputePooledStandardError(_columns(1).Values(2).Count, _columns(1).Values(2).StdDev, _columns(2).Values(1).Count, _columns(2).Values(1).StdDev, AxisMax, ScaleStep)
        Else
            CriticalValue = -1.7E+308
            ScaleStep = -1.7E+308
        End If
        _cellValues = New Object(8) {}
        _cellValues(1) = StringTable.GetString(963295) + _columns(2).Name + StringTable.GetString(36888)
        ' Counts add unconditionally here as well, just as in the diagonal row.
        _cellValues(2) = _columns(1).Values(2).Count + _columns(2).Values(1).Count
        ' Captured before CriticalValue is reused for the second period row.
        Dim offDiagonalMean As String = ValueFormatter.FormatValue(CriticalValue, FileName)
        _cellValues(4) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
        _cellValues(5) = ValueFormatter.FormatValue(ScaleStep, VariableName)
        _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, GroupName)
        _cellValues(7) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        _cellValues(8) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, offDiagonalMean, Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, _cellValues(8), Offset2, HeData)
        ' A blank line separates the first sample and its pooled rows from the PreviousSample
        ' block.
        ReportPrinter.WriteBlankLine(HeData)
        _cellValues = New Object(8) {}
        _cellValues(1) = StringTable.GetString(963318)
        _cellValues(2) = PreviousSample.N
        ' The paragraph quotes secondMean, as it does firstMean.
        Dim secondMean As String = ValueFormatter.FormatValue(PreviousSample.Average, FileName)
        _cellValues(4) = ValueFormatter.FormatValue(PreviousSample.StdDev, VariableName)
        _cellValues(5) = ValueFormatter.FormatValue(PreviousSample.StdError, VariableName)
        _cellValues(6) = ValueFormatter.FormatValue(PreviousSample.Statistic, GroupName)
        _cellValues(7) = ValueFormatter.FormatValue(PreviousSample.LowerLimit, FileName)
        _cellValues(8) = ValueFormatter.FormatValue(PreviousSample.UpperLimit, FileName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, secondMean, Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, _cellValues(8), Offset2, HeData)
        ' The period rows pool each cell index across both columns: Values(1) here and Values(2) in
        ' the next row. This reuses PValue, CriticalValue and ScaleStep.
        If (_columns(1).Values(1).Mean <> -1.7E+308) And (_columns(2).Values(1).Mean <> -1.7E+308) Then
            StatisticsHelpers.ComputePooledStandardError(_columns(1).Values(1).Count, _columns(1).Values(1).StdDev, _columns(2).Values(1).Count, _columns(2).Values(1).StdDev, AxisMax, ScaleStep)
            ' The diagonal row's text already lives in diagonalMean, so overwriting PValue here
            ' does not change what the paragraph prints.
            PValue = (_columns(1).Values(1).Mean + _columns(2).Values(1).Mean) / 2
        Else
            PValue = -1.7E+308
            ScaleStep = -1.7E+308
        End If
        _cellValues = New Object(8) {}
        _cellValues(1) = StringTable.GetString(963345)
        _cellValues(2) = _columns(1).Values(1).Count + _columns(2).Values(1).Count
        ' The paragraph never quotes periodOneMean or periodTwoMean. They only appear in their own
        ' rows.
        Dim periodOneMean As String = ValueFormatter.FormatValue(PValue, FileName)
        _cellValues(4) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
        _cellValues(5) = ValueFormatter.FormatValue(ScaleStep, VariableName)
        _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, GroupName)
        _cellValues(7) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        _cellValues(8) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, periodOneMean, Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, _cellValues(8), Offset2, HeData)
        ' This pools Values(2) from both columns and follows the same missing-value rule as the
        ' pairs above.
        If (_columns(1).Values(2).Mean <> -1.7E+308) And (_columns(2).Values(2).Mean <> -1.7E+308) Then
            StatisticsHelpers.ComputePooledStandardError(_columns(1).Values(2).Count, _columns(1).Values(2).StdDev, _columns(2).Values(2).Count, _columns(2).Values(2).StdDev, AxisMax, ScaleStep)
            ' Overwrites CriticalValue for the last time. The off-diagonal text is safe in
            ' offDiagonalMean.
            CriticalValue = (_columns(1).Values(2).Mean + _columns(2).Values(2).Mean) / 2
        Else
            CriticalValue = -1.7E+308
            ScaleStep = -1.7E+308
        End If
        _cellValues = New Object(8) {}
        _cellValues(1) = StringTable.GetString(963376)
        _cellValues(2) = _columns(1).Values(2).Count + _columns(2).Values(2).Count
        Dim periodTwoMean As String = ValueFormatter.FormatValue(CriticalValue, FileName)
        _cellValues(4) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
        _cellValues(5) = ValueFormatter.FormatValue(ScaleStep, VariableName)
        _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, GroupName)
        _cellValues(7) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        _cellValues(8) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, periodTwoMean, Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, _cellValues(8), Offset2, HeData)
        ' A blank line separates the period rows from the CurrentSample block.
        ReportPrinter.WriteBlankLine(HeData)
        _cellValues = New Object(8) {}
        _cellValues(1) = StringTable.GetString(963407)
        _cellValues(2) = CurrentSample.N
        ' thirdMean is the last mean the paragraph quotes.
        Dim thirdMean As String = ValueFormatter.FormatValue(CurrentSample.Average, FileName)
        _cellValues(4) = ValueFormatter.FormatValue(CurrentSample.StdDev, VariableName)
        _cellValues(5) = ValueFormatter.FormatValue(CurrentSample.StdError, VariableName)
        _cellValues(6) = ValueFormatter.FormatValue(CurrentSample.Statistic, GroupName)
        _cellValues(7) = ValueFormatter.FormatValue(CurrentSample.LowerLimit, FileName)
        _cellValues(8) = ValueFormatter.FormatValue(CurrentSample.UpperLimit, FileName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, thirdMean, Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, _cellValues(8), Offset2, HeData)
        _cellValues = New Object(8) {}
        ' The summary rows print counts, means and spread from each column's Total. The
        ' statistic and limit columns get the sentinel.
        _cellValues(1) = StringTable.GetString(963440) + _columns(1).Name + StringTable.GetString(433444) + _columns(2).Name + StringTable.GetString(963449)
        _cellValues(2) = _columns(1).Total.Count
        Dim firstColumnMean As String = ValueFormatter.FormatValue(_columns(1).Total.Mean, FileName)
        _cellValues(4) = ValueFormatter.FormatValue(_columns(1).Total.StdDev, VariableName)
        _cellValues(5) = ValueFormatter.FormatValue(_columns(1).Total.StdError, VariableName)
        _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, GroupName)
        _cellValues(7) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        _cellValues(8) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, firstColumnMean, Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, _cellValues(8), Offset2, HeData)
        _cellValues = New Object(8) {}
        _cellValues(1) = StringTable.GetString(963440) + _columns(1).Name + StringTable.GetString(433444) + _columns(2).Name + StringTable.GetString(963468)
        ' Same layout as the row above, taken from the second column's Total.
        _cellValues(2) = _columns(2).Total.Count
        Dim secondColumnMean As String = ValueFormatter.FormatValue(_columns(2).Total.Mean, FileName)
        _cellValues(4) = ValueFormatter.FormatValue(_columns(2).Total.StdDev, VariableName)
        _cellValues(5) = ValueFormatter.FormatValue(_columns(2).Total.StdError, VariableName)
        _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, GroupName)
        _cellValues(7) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        _cellValues(8) = ValueFormatter.FormatValue(-1.7E+308, FileName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, secondColumnMean, Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, _cellValues(8), Offset2, HeData)
        ' The paragraph appears only when both columns have Diff counts above zero and Chi
        ' is nonzero. It quotes the means formatted above.
        If (_columns(1).Diff.Count > 0) And (_columns(2).Diff.Count > 0) And (Chi <> 0) Then
            ' Only Categories(1) is filled and index 0 stays Nothing. The whole paragraph is built
            ' as one string by appending fragments in order.
            Categories = New String(1) {}
            Categories(1) = StringTable.GetString(963487)
            ' Uses diagonalMean and offDiagonalMean as they were formatted when those rows were
            ' written. By now PValue and CriticalValue hold the period-row averages instead.
            Categories(1) &= StringTable.GetString(963803) & _columns(1).Name & StringTable.GetString(963876) & diagonalMean & StringTable.GetString(963885) & _columns(2).Name & StringTable.GetString(963876) & offDiagonalMean & StringTable.GetString(475019)
            Categories(1) &= StringTable.GetString(963922) & _columns(2).Name & StringTable.GetString(963180) & _columns(1).Name & StringTable.GetString(963997) & firstMean & StringTable.GetString(475019)
            Categories(1) &= StringTable.GetString(964042) & secondMean & StringTable.GetString(475019)
            ' Both column names appear twice in this fragment, around thirdMean, the CurrentSample
            ' mean.
            Categories(1) &= StringTable.GetString(964186) & _columns(1).Name & StringTable.GetString(433444) & _columns(2).Name & StringTable.GetString(964235) & _columns(1).Name & StringTable.GetString(433444) & _columns(2).Name & StringTable.GetString(964266) & thirdMean & StringTable.GetString(475019)
            Categories(1) &= StringTable.GetString(964329)
            Categories(1) &= StringTable.GetString(964611)
            Categories(1) &= StringTable.GetString(964763)
            Categories(1) &= StringTable.GetString(964945)
            Categories(1) &= StringTable.GetString(965117)
            ' The paragraph is written through PatternCatalog with ruler 1, the same ruler used
            ' for the title.
            PatternCatalog.WriteTable(0, StringTable.GetString(965283), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)
        End If
        ' Section breaks close the table whether or not the paragraph was written.
        ReportPrinter.WriteSectionBreaks(HeData)
    End Sub

End Class
End Namespace
