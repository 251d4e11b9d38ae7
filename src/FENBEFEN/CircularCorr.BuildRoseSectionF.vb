' Writes one report table with a row per group: each row holds the group label, a count, four test
' values, two further statistics and two angles converted from degrees. _sectionPhase works as a
' flag meaning "write headers before the next row". It starts at 1 and is set back to 1 after a
' forced page break, so the title and column headings repeat on each new page. Each row is built
' in the shared _rowValues array and then printed. A blank line and, when notes are enabled, two
' note lines close the table.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class CircularCorr
    Private _rowValues As Object()

    Private Sub BuildRoseSectionF()
        _sectionPhase = 1
        _headerSettings.FirstSectionTitle = 1
        For _groupIndex = 1 To _roseSettings.NumGroups
            If _sectionPhase = 1 Then
                ' The width grows with the group count and with notes; for example, 4 groups and
                ' ShowNotes of 0 give 6 + 4 + 0 = 10.
                ReportSettings.PageLayout.OutputWidth = 6 + _roseSettings.NumGroups + 3 * _roseSettings.ShowNotes
                Call ReportPrinter.WriteTitleBlock(_headerSettings)
                Call ReportPrinter.ApplyFormatting(_headerSettings, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(938532) & _roseSettings.HeadingVar, 0, _headerSettings)
                ' Sets eleven tab positions, from 0.5 to 7.8, on the second ruler; the heading
                ' rows and data rows below both use it.
                Call ReportPrinter.SetRulerTenTabStops(_rulers(2), 11, 0.5, 1.8, 2.5, 3.2, 3.9, 4.6, 5.3, 6.0, 6.7, 7.4, 7.8, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                Call ReportPrinter.ApplyTabStops(_rulers(2), _headerSettings)
                Call ReportPrinter.WriteBlankLine(_headerSettings)
                Call ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(204463), 0, StringTable.GetString(204463), 0, StringTable.GetString(204463), 0, StringTable.GetString(204463), 0, "", 0, "", 0, "", 0, "", 0, _headerSettings)
                Call ReportPrinter.WriteRow(_roseSettings.HeadingGrp, 0, StringTable.GetString(191240), 0, StringTable.GetString(938591), 0, StringTable.GetString(938604), 0, StringTable.GetString(938617), 0, StringTable.GetString(938632), 0, StringTable.GetString(938647), 0, StringTable.GetString(938658), 0, StringTable.GetString(843194), 0, StringTable.GetString(938671), 0, _headerSettings)
                Call ReportPrinter.ApplyFormatting(_headerSettings, 0, 0)
                ' Clearing the flag keeps the following groups on this page from repeating the
                ' headers.
                _sectionPhase = 0
            End If
            ' A new eleven-slot array (indexes 0 to 10) is made for every row, and slot 0 is never
            ' filled. This keeps values from the previous group out of the new row.
            _rowValues = New Object(10) {}
            _rowValues(1) = _sectionInfos(_groupIndex).GrpString(1)
            _rowValues(2) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Count, StringTable.GetString(5586))
            _rowValues(3) = ValueFormatter.FormatValue(_groupStats(_groupIndex).ConcentrationTest, _labelFormat)
            _rowValues(4) = ValueFormatter.FormatValue(_groupStats(_groupIndex).LinearTest, _labelFormat)
            _rowValues(5) = ValueFormatter.FormatValue(_groupStats(_groupIndex).ZTest, _labelFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_groupStats(_groupIndex).RayleighTest, _labelFormat)
            _rowValues(7) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Statistic5, _labelFormat)
            _rowValues(8) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Statistic6, _labelFormat)
            ' The angles are stored in degrees and converted for display according to the data
            ' type setting.
            _rowValues(9) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).Angle1, _roseSettings.DataType), _labelFormat)
            _rowValues(10) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).Angle2, _roseSettings.DataType), _labelFormat)

            Call ReportPrinter.WriteRow(_rowValues(1), _zeroPad, _rowValues(2), _zeroPad, _rowValues(3), _zeroPad, _rowValues(4), _zeroPad, _rowValues(5), _zeroPad, _rowValues(6), _zeroPad, _rowValues(7), _zeroPad, _rowValues(8), _zeroPad, _rowValues(9), _zeroPad, _rowValues(10), _zeroPad, _headerSettings)
            ' A break is forced only when more groups remain, so the last row never leaves an
            ' empty headed page behind it.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _roseSettings.NumGroups Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                _sectionPhase = 1
                Call ReportPrinter.InsertPageBreakIfNeeded(_headerSettings)
            End If
        Next _groupIndex
        Call ReportPrinter.WriteBlankLine(_headerSettings)
        ' The note lines are written only when ShowNotes is nonzero, which matches the extra width
        ' added for notes above.
        If _roseSettings.ShowNotes <> 0 Then
            Call ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _headerSettings)
            Call ReportPrinter.WriteCells(StringTable.GetString(938684), 0, _headerSettings)
            Call ReportPrinter.WriteBlankLine(_headerSettings)
        End If
    End Sub
End Class
End Namespace
