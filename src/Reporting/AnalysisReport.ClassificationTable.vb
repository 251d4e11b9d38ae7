' Writes two pages of the analysis report through ReportPrinter. Each page follows the same steps
' in order: set the output width, write the title block with ruler 4, apply ruler 1 tab stops,
' switch formatting on, write the section title and register a section entry.
' WriteClassificationTable then applies its own column ruler. It prints three header rows, one row
' per group from Parameters2 and _subModel, and a totals row. FillSecondPage writes only its title
' and two rows of header cells under ruler 11. Both methods work through the shared HeTestKind and
' _rulers fields.
Namespace Reporting
    Partial Friend NotInheritable Class AnalysisReport

        Private Sub WriteClassificationTable()
            Dim columnFlags() As Integer
            Dim columnRuler As ReportTypes.RulerType
            Dim columnWidths() As Double
            Dim targetName As String

            ' This page uses a fixed width of 15, while FillSecondPage derives its width from
            ' settings.
            ReportSettings.PageLayout.OutputWidth = 15
            HeTestKind.TitleRuler = _rulers(4)
            ReportPrinter.WriteTitleBlock(HeTestKind)
            ReportPrinter.ApplyTabStops(_rulers(1), HeTestKind)
            ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
            HeTestKind.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(772445), 0, HeTestKind)
            ReportPrinter.WriteBlankLine(HeTestKind)
            ReportPrinter.AddSectionEntry(6, 6, Segment, Sections)

            ' There are nine columns: the first has flag 0 and width 0, and the rest have flag 1
            ' with the widths below. The resulting columnRuler is then applied as the tab stops
            ' for the header, data and totals rows.
            columnFlags = New Integer() {0, 1, 1, 1, 1, 1, 1, 1, 1}
            columnWidths = New Double() {0, 0.5, 1.5, 0.9, 1, 0.9, 1, 1, 0.4}
            ReportPrinter.BuildRulerFromSpacing(columnRuler, Alignment, columnWidths, columnFlags)
            ReportPrinter.ApplyTabStops(columnRuler, HeTestKind)

            ' The third header row starts with the name of the variable selected by
            ' TargetVarIndex.
            targetName = Parameters2.ReportData.Vars(Parameters2.TargetVarIndex).VarName
            ReportPrinter.WriteRow(StringTable.GetString(50054), 0, StringTable.GetString(553478), 0, StringTable.GetString(1109881), 0, StringTable.GetString(915714), 0, StringTable.GetString(553478), 0, StringTable.GetString(1109904), 0, StringTable.GetString(1109929), 0, HeTestKind)
            ReportPrinter.WriteRow(StringTable.GetString(352851), 0, StringTable.GetString(553478), 0, StringTable.GetString(1109950), 0, StringTable.GetString(1109973), 0, StringTable.GetString(1109994), 0, StringTable.GetString(1110005), 0, StringTable.GetString(1110030), 0, HeTestKind)
            ReportPrinter.WriteRow(targetName, 0, StringTable.GetString(623777), 0, StringTable.GetString(1110051), 0, StringTable.GetString(220365), 0, StringTable.GetString(1110074), 0, StringTable.GetString(1110085), 0, StringTable.GetString(1110110), 0, HeTestKind)
            ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)

            ' Dispersion sums the diagonal entries of Classified over all groups, for the overall
            ' percentage in the totals row.
            Dispersion = 0
            For ColumnWidth = 1 To Parameters2.GroupCount
                ' The array is re-created for each group, so a cell left unset or blank does not
                ' show the previous group's text.
                ReDim _rowValues(10)
                If Parameters2.Weights(0) > 0 Then
                    ' This is the group's weight as a share of Weights(0); for example, 20 of 80
                    ' formats 0.25. It is skipped when Weights(0) is not positive, which avoids
                    ' dividing by zero.
                    _rowValues(1) = ValueFormatter.FormatValue(Parameters2.Weights(ColumnWidth) / Parameters2.Weights(0), SubtitleText)
                End If
                _rowValues(4) = ValueFormatter.FormatValue(Parameters2.Ratios2(ColumnWidth), SubtitleText)
                If _subModel.r(ColumnWidth) >= 0 Then
                    ' Only non-negative r values are squared, so 0.6 gives 0.36; a negative value
                    ' leaves the cell empty.
                    _rowValues(2) = ValueFormatter.FormatValue(_subModel.r(ColumnWidth) ^ 2, SubtitleText)
                Else
                    _rowValues(2) = ""
                End If
                Dispersion += _subModel.Classified(ColumnWidth, ColumnWidth)
                If Parameters2.Weights(ColumnWidth) > 0 Then
                    ' This is the diagonal entry as a percentage of the group's weight, so 15 of
                    ' 20 gives 75. It is formatted with FileName rather than SubtitleText.
                    _rowValues(3) = ValueFormatter.FormatValue(100 * _subModel.Classified(ColumnWidth, ColumnWidth) / Parameters2.Weights(ColumnWidth), FileName)
                Else
                    _rowValues(3) = ""
                End If
                ' The cells follow the header column order: label, weight, count, share, ratio,
                ' squared r and percentage.
                ReportPrinter.WriteRow(_rowLabels(ColumnWidth), 0, Parameters2.Weights(ColumnWidth), 0, Parameters2.Counts(ColumnWidth), 0, _rowValues(1), 0, _rowValues(4), 0, _rowValues(2), 0, _rowValues(3), 0, HeTestKind)
            Next
            If Parameters2.Weights(0) > 0 Then
                ' The overall percentage divides the summed diagonal by the total weight, so 60 of
                ' 80 gives 75. It reuses slot 3 of _rowValues.
                _rowValues(3) = ValueFormatter.FormatValue(100 * Dispersion / Parameters2.Weights(0), FileName)
            Else
                _rowValues(3) = ""
            End If
            ' The totals row leaves the share, ratio and squared-r cells empty.
            ReportPrinter.WriteRow(StringTable.GetString(553682), 0, Parameters2.Weights(0), 0, Parameters2.Counts(0), 0, "", 0, "", 0, "", 0, _rowValues(3), 0, HeTestKind)
            ReportPrinter.WriteSectionBreaks(HeTestKind)
        End Sub

        Private Sub FillSecondPage()
            ' The width grows with Settings.NumSVC; for example, 3 gives 8.
            ReportSettings.PageLayout.OutputWidth = 5 + Parameters2.Settings.NumSVC
            HeTestKind.TitleRuler = _rulers(4)
            ReportPrinter.WriteTitleBlock(HeTestKind)
            ReportPrinter.ApplyTabStops(_rulers(1), HeTestKind)
            ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(858426), 0, HeTestKind)
            ReportPrinter.AddSectionEntry(41, 41, Segment, Sections)
            ReportPrinter.ApplyTabStops(_rulers(11), HeTestKind)
            ' Two rows of three cells are written under ruler 11, and the second row repeats the
            ' same string in its last two cells.
            ReportPrinter.WriteCells(StringTable.GetString(895647), 0, StringTable.GetString(519933), 0, StringTable.GetString(329283), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, HeTestKind)
            Lag = 5
            ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
        End Sub

    End Class
End Namespace
