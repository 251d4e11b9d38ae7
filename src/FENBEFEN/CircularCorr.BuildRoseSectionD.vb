' Prints one report table with a row per group: its count, a direction estimate with lower and
' upper limits, and a kappa estimate with lower and upper limits. The _sectionPhase flag controls
' the headings. While it is 1, the loop writes the title, tab stops and three heading rows. It
' then sets the flag to 0 so that later passes write only data rows. A page break sets the flag
' back to 1, which repeats the headings on the new page. Settings, rulers, the row buffer and
' group statistics live in fields of the partial class.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class CircularCorr

    Private Sub BuildRoseSectionD()

        ' Starting at phase 1 makes the first group's pass write the heading block before any data
        ' row.
        _sectionPhase = 1
        _headerSettings.FirstSectionTitle = 1
        For _groupIndex = 1 To _roseSettings.NumGroups
            If _sectionPhase = 1 Then

                ' The width grows with the group count and the ShowNotes term; for example, 3
                ' groups with ShowNotes at 0 give 6 + 3 = 9.
                ReportSettings.PageLayout.OutputWidth = 6 + _roseSettings.NumGroups + _roseSettings.ShowNotes * 4
                Call ReportPrinter.WriteTitleBlock(_headerSettings)
                Call ReportPrinter.ApplyFormatting(_headerSettings, 1, 1)

                'Output the title along with the variable names.
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(937183) & _roseSettings.HeadingVar, 0, _headerSettings)

                Call ReportPrinter.WriteBlankLine(_headerSettings)

                ' Ruler 2 gets eight tab positions from 0.5 to 7.2, and it is applied before the
                ' headings so that headings and data rows share the same eight columns.
                Call ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.8, 2.7, 3.6, 4.6, 5.4, 6.3, 7.2, _
                                    0, 1, 1, 1, _
                                    1, 1, 1, 1)
                Call ReportPrinter.ApplyTabStops(_rulers(2), _headerSettings)
                ' In the first heading row, CAlphaStr is appended to the labels of columns four
                ' and five and of columns seven and eight, which are the direction limits and the
                ' kappa limits.
                Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(416322) & _roseSettings.CAlphaStr, 0, _
                                 StringTable.GetString(416393) & _roseSettings.CAlphaStr, 0, "", 0, StringTable.GetString(416322) & _roseSettings.CAlphaStr, _
                                0, StringTable.GetString(416393) & _roseSettings.CAlphaStr, 0, _headerSettings)
                Call ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(204463), 0, StringTable.GetString(840363), 0, _
                                StringTable.GetString(840363), 0, StringTable.GetString(937266), 0, StringTable.GetString(840363), 0, _
                                StringTable.GetString(840363), 0, _headerSettings)
                Call ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(183253), 0, StringTable.GetString(823061), 0, _
                                StringTable.GetString(823061), 0, StringTable.GetString(937285), 0, StringTable.GetString(823061), 0, _
                                StringTable.GetString(823061), 0, _headerSettings)
                Call ReportPrinter.WriteRow(_roseSettings.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936064), 0, _
                                StringTable.GetString(936079), 0, StringTable.GetString(936079), 0, StringTable.GetString(937296), 0, _
                                StringTable.GetString(937311), 0, StringTable.GetString(937311), 0, _headerSettings)

                ' Formatting is reset to 0, 0 after the headings, and the phase is cleared so the
                ' next group does not repeat them.
                Call ReportPrinter.ApplyFormatting(_headerSettings, 0, 0)
                _sectionPhase = 0
            End If


            '           Get the data
            ReDim _rowValues(8)
            ' ReDim(8) gives indices 0 to 8, and only 1 to 8 are filled, one per column. The three
            ' direction values go through ConvertAngleFromDegrees with DataType before formatting,
            ' while the kappa values are formatted as they are.
            _rowValues(1) = _sectionInfos(_groupIndex).Labels(1)
            _rowValues(2) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Count, StringTable.GetString(5586))
            _rowValues(3) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).DirectionLimits.Value, _roseSettings.DataType), _labelFormat)
            _rowValues(4) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).DirectionLimits.Lower, _roseSettings.DataType), _labelFormat)
            _rowValues(5) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).DirectionLimits.Upper, _roseSettings.DataType), _labelFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_groupStats(_groupIndex).KappaLimits.Value, _labelFormat)
            _rowValues(7) = ValueFormatter.FormatValue(_groupStats(_groupIndex).KappaLimits.Lower, _labelFormat)
            _rowValues(8) = ValueFormatter.FormatValue(_groupStats(_groupIndex).KappaLimits.Upper, _labelFormat)


            'Output this line.
            Call ReportPrinter.WriteRow(_rowValues(1), _zeroPad, _rowValues(2), _zeroPad, _rowValues(3), _zeroPad, _
                            _rowValues(4), _zeroPad, _rowValues(5), _zeroPad, _rowValues(6), _zeroPad, _
                            _rowValues(7), _zeroPad, _rowValues(8), _zeroPad, _headerSettings)

            'Test to see if we need a new page for the headings.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _roseSettings.NumGroups Then
                ' A break happens only when the page limit is reached and groups remain, so no
                ' heading-only page follows the last group. Phase 1 makes the next pass reprint
                ' the headings.
                ReportSettings.PageLayout.PageBreakFlag = -1
                _sectionPhase = 1
                Call ReportPrinter.InsertPageBreakIfNeeded(_headerSettings)
            End If
        Next

        Call ReportPrinter.WriteBlankLine(_headerSettings)

        ' When ShowNotes is set, three note lines and a blank line follow the table.
        If _roseSettings.ShowNotes Then
            Call ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _headerSettings)
            Call ReportPrinter.WriteCells(StringTable.GetString(937328), 0, _headerSettings)
            Call ReportPrinter.WriteCells(StringTable.GetString(937512), 0, _headerSettings)
            Call ReportPrinter.WriteBlankLine(_headerSettings)
        End If
    End Sub

End Class
End Namespace
