' Writes a results table into the report. After a title block and two heading rows it writes one
' row for each pairing of column and level, then Diff and Total rows for each column, then six
' rows that merge two groups. When Chi is nonzero and both Diff groups hold data, a closing text
' table follows. Every write goes through ReportPrinter with the shared HeData object, so the
' formatting and tab stops set earlier apply to the rows that come after them. The first two
' merged rows store PValue and CriticalValue, and the closing table reads both, so those rows must
' be written before it.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder

    ''' <summary>
    ''' Reads _columns(1) and _columns(2), each with Values(1), Values(2), Diff and Total summaries
    ''' exposing Count, Mean, StdDev and StdError. Besides writing the report, it leaves
    ''' SelectedIndex, PValue, CriticalValue, ScaleStep and Categories changed.
    ''' </summary>
    Private Sub BuildTable()
        HeData.FirstSectionTitle = 1

        ' The output is 19 wide by default and 27 when Chi is nonzero. A nonzero Chi is also one
        ' of the conditions for writing the closing table.
        ReportSettings.PageLayout.OutputWidth = 19

        If (Chi <> 0) Then
            ReportSettings.PageLayout.OutputWidth += 8
        End If


        ' The title ruler and first-section flag are stored in HeData before WriteTitleBlock reads
        ' it.
        HeData.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(HeData)

        ' The tab stops from _rulers(2) lay out the seven cells of every row written below,
        ' including both heading rows.
        ReportPrinter.ApplyTabStops(_rulers(2), HeData)
        ReportPrinter.ApplyFormatting(HeData, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(965352), 0, HeData)

        ReportPrinter.ApplyFormatting(HeData, 1, 0)
        ' The first heading row leaves cells 1 to 4 blank and labels only cells 5 to 7. Cells 6
        ' and 7 share the same string.
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(900449), 0, StringTable.GetString(128886), 0, StringTable.GetString(128886), 0, HeData)

        ReportPrinter.ApplyFormatting(HeData, 1, 1)
        ' The second heading row labels all seven cells. Body rows fill them in the order index,
        ' level, name, Count, Mean, StdDev, StdError.
        ReportPrinter.WriteRow(StringTable.GetString(965405), 0, StringTable.GetString(826375), 0, StringTable.GetString(683996), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(811639), 0, StringTable.GetString(340974), 0, HeData)

        ReportPrinter.ApplyFormatting(HeData, 0, 0)
        ' The first four rows read the summary for the level in cell 2 from
        ' _columns(SelectedIndex). The name in cell 3 comes from _columns(1) in the first pair of
        ' rows and from _columns(2) in the second pair, so the four rows cover (column, level) =
        ' (1,1), (2,2), (1,2), (2,1).
        SelectedIndex = 1
        ' ReDim to 7 gives indices 0 to 7, with index 0 unused. It clears every cell to Nothing,
        ' so a cell a row does not fill prints empty rather than repeating the previous row's
        ' value.
        ReDim _cellValues(7)
        _cellValues(1) = SelectedIndex
        _cellValues(2) = 1
        _cellValues(3) = _columns(1).Name
        _cellValues(4) = _columns(SelectedIndex).Values(1).Count
        ' Means are formatted with FileName, while StdDev and StdError use VariableName.
        _cellValues(5) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(1).Mean, FileName)
        _cellValues(6) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(1).StdDev, VariableName)
        _cellValues(7) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(1).StdError, VariableName)
        ' The text cells 1 to 3 use offset 0, while the count and the three statistics use
        ' Offset2.
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)
        SelectedIndex = 2
        ReDim _cellValues(7)
        _cellValues(1) = SelectedIndex
        _cellValues(2) = 2
        _cellValues(3) = _columns(1).Name
        _cellValues(4) = _columns(SelectedIndex).Values(2).Count
        _cellValues(5) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(2).Mean, FileName)
        _cellValues(6) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(2).StdDev, VariableName)
        _cellValues(7) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(2).StdError, VariableName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)


        ' Cell 2 and the index in cell 1 change independently here. This row reads level 2 of
        ' column 1 but labels it with the second column's name.
        SelectedIndex = 1
        ReDim _cellValues(7)
        _cellValues(1) = SelectedIndex
        _cellValues(2) = 2
        _cellValues(3) = _columns(2).Name
        _cellValues(4) = _columns(SelectedIndex).Values(2).Count
        _cellValues(5) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(2).Mean, FileName)
        _cellValues(6) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(2).StdDev, VariableName)
        _cellValues(7) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(2).StdError, VariableName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

        SelectedIndex = 2
        ReDim _cellValues(7)
        _cellValues(1) = SelectedIndex
        _cellValues(2) = 1
        _cellValues(3) = _columns(2).Name
        _cellValues(4) = _columns(SelectedIndex).Values(1).Count
        _cellValues(5) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(1).Mean, FileName)
        _cellValues(6) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(1).StdDev, VariableName)
        _cellValues(7) = ValueFormatter.FormatValue(_columns(SelectedIndex).Values(1).StdError, VariableName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

        ' Both Diff rows get the same label, built from the two names with the second column's
        ' name first. Only the summary read, _columns(SelectedIndex).Diff, differs between them.
        SelectedIndex = 1
        ReDim _cellValues(7)
        _cellValues(1) = SelectedIndex
        _cellValues(2) = StringTable.GetString(808044)
        _cellValues(3) = StringTable.GetString(37189) + _columns(2).Name + StringTable.GetString(341362) + _columns(1).Name + StringTable.GetString(965414)
        _cellValues(4) = _columns(SelectedIndex).Diff.Count
        _cellValues(5) = ValueFormatter.FormatValue(_columns(SelectedIndex).Diff.Mean, FileName)
        _cellValues(6) = ValueFormatter.FormatValue(_columns(SelectedIndex).Diff.StdDev, VariableName)
        _cellValues(7) = ValueFormatter.FormatValue(_columns(SelectedIndex).Diff.StdError, VariableName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

        SelectedIndex = 2
        ReDim _cellValues(7)
        _cellValues(1) = SelectedIndex
        _cellValues(2) = StringTable.GetString(808044)
        _cellValues(3) = StringTable.GetString(37189) + _columns(2).Name + StringTable.GetString(341362) + _columns(1).Name + StringTable.GetString(965414)
        _cellValues(4) = _columns(SelectedIndex).Diff.Count
        _cellValues(5) = ValueFormatter.FormatValue(_columns(SelectedIndex).Diff.Mean, FileName)
        _cellValues(6) = ValueFormatter.FormatValue(_columns(SelectedIndex).Diff.StdDev, VariableName)
        _cellValues(7) = ValueFormatter.FormatValue(_columns(SelectedIndex).Diff.StdError, VariableName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

        ' Total rows use the same pattern, with a label joining the first name, a fixed separator
        ' and the second name.
        SelectedIndex = 1
        ReDim _cellValues(7)
        _cellValues(1) = SelectedIndex
        _cellValues(2) = StringTable.GetString(553682)
        _cellValues(3) = _columns(1).Name + StringTable.GetString(433444) _
            + _columns(2).Name
        _cellValues(4) = _columns(SelectedIndex).Total.Count
        _cellValues(5) = ValueFormatter.FormatValue(_columns(SelectedIndex).Total.Mean, FileName)
        _cellValues(6) = ValueFormatter.FormatValue(_columns(SelectedIndex).Total.StdDev, VariableName)
        _cellValues(7) = ValueFormatter.FormatValue(_columns(SelectedIndex).Total.StdError, VariableName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

        SelectedIndex = 2
        ReDim _cellValues(7)
        _cellValues(1) = SelectedIndex
        _cellValues(2) = StringTable.GetString(553682)
        _cellValues(3) = _columns(1).Name + StringTable.GetString(433444) + _columns(2).Name
        _cellValues(4) = _columns(SelectedIndex).Total.Count
        _cellValues(5) = ValueFormatter.FormatValue(_columns(SelectedIndex).Total.Mean, FileName)
        _cellValues(6) = ValueFormatter.FormatValue(_columns(SelectedIndex).Total.StdDev, VariableName)
        _cellValues(7) = ValueFormatter.FormatValue(_columns(SelectedIndex).Total.StdError, VariableName)
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)


        ' The merged rows put the same fixed string in cells 1 and 2. The count is the sum of both
        ' groups' counts and is written even when the means are not usable.
        ReDim _cellValues(7)
        _cellValues(1) = StringTable.GetString(198807)
        _cellValues(2) = StringTable.GetString(198807)
        _cellValues(3) = _columns(1).Name
        _cellValues(4) = _columns(1).Values(1).Count + _columns(2).Values(2).Count
        ' A mean equal to -1.7E+308 makes the check fail, so no average or standard error is
        ' computed. Because And does not short-circuit, both comparisons are always evaluated.
        If _columns(1).Values(1).Mean <> -1.7E+308 And _columns(2).Values(2).Mean <> -1.7E+308 Then
            ' The standard error is pooled from both groups' counts and StdDevs. Whatever
            ' ScaleStep holds after the call fills cell 7.
            StatisticsHelpers.ComputePooledStandardError(_columns(1).Values(1).Count, _columns(1).Values(1).StdDev, _columns(2).Values(2).Count, _columns(2).Values(2).StdDev, AxisMax, ScaleStep)
            ' PValue is the plain average of the two means, not weighted by count. For means of 10
            ' with n = 3 and 14 with n = 9, it is 12, and the count cell shows 12.
            PValue = (_columns(1).Values(1).Mean + _columns(2).Values(2).Mean) / 2
            _cellValues(5) = ValueFormatter.FormatValue(PValue, FileName)
            ' No StdDev is computed for merged rows, so cell 6 always formats -1.7E+308.
            _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
            _cellValues(7) = ValueFormatter.FormatValue(ScaleStep, VariableName)
        Else
            ' On failure, PValue becomes -1.7E+308, which the closing table still formats, and
            ' cells 5 to 7 of this row stay empty from the ReDim.
            PValue = -1.7E+308
        End If
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

        ReDim _cellValues(7)
        _cellValues(1) = StringTable.GetString(198807)
        _cellValues(2) = StringTable.GetString(198807)
        _cellValues(3) = _columns(2).Name
        ' This row crosses the groups the other way, pairing level 2 of column 1 with level 1 of
        ' column 2.
        _cellValues(4) = _columns(1).Values(2).Count + _columns(2).Values(1).Count
        If _columns(1).Values(2).Mean <> -1.7E+308 And _columns(2).Values(1).Mean <> -1.7E+308 Then
            ' CriticalValue is the unweighted average of the crossed pair's means, computed the
            ' same way as PValue above.
            CriticalValue = (_columns(1).Values(2).Mean + _columns(2).Values(1).Mean) / 2
            _cellValues(5) = ValueFormatter.FormatValue(CriticalValue, FileName)
            StatisticsHelpers.ComputePooledStandardError(_columns(1).Values(2).Count, _columns(1).Values(2).StdDev, _columns(2).Values(1).Count, _columns(2).Values(1).StdDev, AxisMax, ScaleStep)
            _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
            _cellValues(7) = ValueFormatter.FormatValue(ScaleStep, VariableName)
        Else
            ' As with PValue, a failed check stores -1.7E+308 so that the closing table still has
            ' a value to print.
            CriticalValue = -1.7E+308
        End If
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

        ' These two rows merge both levels of a single column and make no standard-error call, so
        ' cells 6 and 7 both format -1.7E+308. With no Else branch, a failed check leaves cells 5
        ' to 7 empty and changes no field.
        ReDim _cellValues(7)
        _cellValues(1) = StringTable.GetString(28070)
        _cellValues(2) = StringTable.GetString(198807)
        _cellValues(3) = StringTable.GetString(198807)
        ' The count adds both levels of column 1, whether or not the means pass the check.
        _cellValues(4) = _columns(1).Values(1).Count + _columns(1).Values(2).Count
        If _columns(1).Values(1).Mean <> -1.7E+308 And _columns(1).Values(2).Mean <> -1.7E+308 Then
            _cellValues(5) = ValueFormatter.FormatValue((_columns(1).Values(1).Mean + _columns(1).Values(2).Mean) / 2, FileName)
            _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
            _cellValues(7) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
        End If
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

        ReDim _cellValues(7)
        _cellValues(1) = StringTable.GetString(20296)
        _cellValues(2) = StringTable.GetString(198807)
        _cellValues(3) = StringTable.GetString(198807)
        ' The same merge is done for column 2, adding its level 1 and level 2 counts.
        _cellValues(4) = _columns(2).Values(1).Count + _columns(2).Values(2).Count
        If _columns(2).Values(1).Mean <> -1.7E+308 And _columns(2).Values(2).Mean <> -1.7E+308 Then
            _cellValues(5) = ValueFormatter.FormatValue((_columns(2).Values(1).Mean + _columns(2).Values(2).Mean) / 2, FileName)
            _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
            _cellValues(7) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
        End If
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

        ' These two rows merge one level across both columns and recompute ScaleStep. As a result,
        ' the value left in ScaleStep after this method comes from the level 2 pair.
        ReDim _cellValues(7)
        _cellValues(1) = StringTable.GetString(198807)
        _cellValues(2) = StringTable.GetString(28070)
        _cellValues(3) = StringTable.GetString(198807)
        _cellValues(4) = _columns(1).Values(1).Count + _columns(2).Values(1).Count
        If _columns(1).Values(1).Mean <> -1.7E+308 And _columns(2).Values(1).Mean <> -1.7E+308 Then
            StatisticsHelpers.ComputePooledStandardError(_columns(1).Values(1).Count, _columns(1).Values(1).StdDev, _columns(2).Values(1).Count, _columns(2).Values(1).StdDev, AxisMax, ScaleStep)
            _cellValues(5) = ValueFormatter.FormatValue((_columns(1).Values(1).Mean + _columns(2).Values(1).Mean) / 2, FileName)
            _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
            _cellValues(7) = ValueFormatter.FormatValue(ScaleStep, VariableName)
        End If
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

        ReDim _cellValues(7)
        _cellValues(1) = StringTable.GetString(198807)
        _cellValues(2) = StringTable.GetString(20296)
        _cellValues(3) = StringTable.GetString(198807)
        ' Level 2 of both columns is merged here, mirroring the level 1 row above.
        _cellValues(4) = _columns(1).Values(2).Count + _columns(2).Values(2).Count
        If _columns(1).Values(2).Mean <> -1.7E+308 And _columns(2).Values(2).Mean <> -1.7E+308 Then
            StatisticsHelpers.ComputePooledStandardError(_columns(1).Values(2).Count, _columns(1).Values(2).StdDev, _columns(2).Values(2).Count, _columns(2).Values(2).StdDev, AxisMax, ScaleStep)
            _cellValues(5) = ValueFormatter.FormatValue((_columns(1).Values(2).Mean + _columns(2).Values(2).Mean) / 2, FileName)
            _cellValues(6) = ValueFormatter.FormatValue(-1.7E+308, VariableName)
            _cellValues(7) = ValueFormatter.FormatValue(ScaleStep, VariableName)
        End If
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

        ' The closing table is written only when both Diff summaries have at least one value and
        ' Chi is nonzero. Chi being nonzero is the same condition that widened the output.
        If _columns(1).Diff.Count > 0 And
                 _columns(2).Diff.Count > 0 And
                 Chi <> 0 Then
            ' All of the note text goes into Categories(1), and index 0 is left unused. Fixed
            ' strings are joined with both column names, then JoinText attaches PValue and
            ' CriticalValue, each formatted with FileName.
            ReDim Categories(1)
            Categories(1) = StringTable.GetString(965421)
            Categories(1) &= StringTable.GetString(963803) & _columns(1).Name & StringTable.GetString(965669) & _columns(2).Name & StringTable.GetString(965722)
            Categories(1) &= StringTable.GetString(964329)
            Categories(1) &= StringTable.GetString(964611)
            Categories(1) &= StringTable.GetString(964763)
            Categories(1) &= StringTable.GetString(964945)
            Categories(1) &= StringTable.GetString(965743)
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568335), ValueFormatter.FormatValue(PValue, FileName), "")
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568344), ValueFormatter.FormatValue(CriticalValue, FileName), "")
            ' The closing table is laid out with _rulers(1), the same ruler used for the title.
            PatternCatalog.WriteTable(0, StringTable.GetString(965283), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)
        End If

        ' Section breaks are written after the table whether or not the closing table was written.
        ReportPrinter.WriteSectionBreaks(HeData)

    End Sub
End Class
End Namespace
