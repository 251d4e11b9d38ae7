' Writes a table with one row per group: the group's label and count, then three
' statistic-and-probability pairs taken from GroupRows, each passed through ValueFormatter. A
' title and four heading rows go out before the first row and again after each forced page break,
' controlled by the shared _firstPass flag. Optional note lines close the table.
Option Strict Off
Option Explicit On

Namespace Reporting
    Partial Friend NotInheritable Class GroupTableBuilder

        Private Sub WriteGroupTestsTable()
            ' Set to 1 so the title and headings are written on the first group (and after a break).
            _firstPass = 1
            _sheet.FirstSectionTitle = 1

            ' _groupIndex is a class field, not a local, and indexes both _sections and GroupRows
            ' from 1; with NumGroups below 1 no rows are written, but the blank line and notes
            ' still are.
            For _groupIndex = 1 To _options.NumGroups
                If _firstPass = 1 Then
                    ' The width grows with the group count and the notes setting, e.g. NumGroups 3
                    ' and ShowNotes 1 give 6 + 3 + 5 = 14, or 9 with notes off.
                    ReportSettings.PageLayout.OutputWidth = 6 + _options.NumGroups + _options.ShowNotes * 5
                    Call ReportPrinter.WriteTitleBlock(_sheet)
                    ' The title and heading rows are written between this call and the
                    ' ApplyFormatting(_sheet, 0, 0) call below, so the data rows use the second
                    ' setting.
                    Call ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                    '
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(936280) & _options.HeadingVar, 0, _sheet)
                    Call ReportPrinter.WriteBlankLine(_sheet)
                    '
                    Call ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.8, 2.7, 3.6, 4.6, 5.4, 6.3, 7.2, 0, 1, 1, 1, 1, 1, 1, 1)
                    Call ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
                    Call ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(936365), 0, StringTable.GetString(936365), 0, StringTable.GetString(936386), 0, StringTable.GetString(936386), 0, StringTable.GetString(936403), 0, StringTable.GetString(936403), 0, _sheet)
                    Call ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, _sheet)
                    Call ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, _sheet)
                    ' The last heading row opens with the group heading text, above the column of
                    ' group labels.
                    Call ReportPrinter.WriteRow(_options.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936420), 0, StringTable.GetString(799963), 0, StringTable.GetString(936429), 0, StringTable.GetString(799963), 0, StringTable.GetString(936436), 0, StringTable.GetString(799963), 0, _sheet)
                    Call ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                    ' Clearing the flag keeps the headings from repeating on every group.
                    _firstPass = 0
                End If
                '
                ReDim _rowValues(8)
                _rowValues(1) = _sections(_groupIndex).Labels(1)
                ' The count uses its own format string, while the six statistics share
                ' FormatPattern.
                _rowValues(2) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Count, StringTable.GetString(5586))
                _rowValues(3) = ValueFormatter.FormatValue(GroupRows(_groupIndex).RayleighZ, FormatPattern)
                _rowValues(4) = ValueFormatter.FormatValue(GroupRows(_groupIndex).RayleighZProb, FormatPattern)
                _rowValues(5) = ValueFormatter.FormatValue(GroupRows(_groupIndex).KuiperV, FormatPattern)
                _rowValues(6) = ValueFormatter.FormatValue(GroupRows(_groupIndex).KuiperProb, FormatPattern)
                _rowValues(7) = ValueFormatter.FormatValue(GroupRows(_groupIndex).WatsonU2, FormatPattern)
                _rowValues(8) = ValueFormatter.FormatValue(GroupRows(_groupIndex).WatsonU2Prob, FormatPattern)
                Call ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _rowValues(2), _columnSpacing, _rowValues(3), _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _rowValues(6), _columnSpacing, _rowValues(7), _columnSpacing, _rowValues(8), _columnSpacing, _sheet)
                ' The break is skipped after the last group so no empty page with headings is
                ' started, e.g. with PageLimit 2 and CurrentPage 2, group 5 of 8 breaks but group
                ' 5 of 5 does not.
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _options.NumGroups Then
                    ReportSettings.PageLayout.PageBreakFlag = -1
                    ' Setting the flag again makes the next group rewrite the title and headings
                    ' on the new page.
                    _firstPass = 1
                    Call ReportPrinter.InsertPageBreakIfNeeded(_sheet)
                End If
            Next

            Call ReportPrinter.WriteBlankLine(_sheet)

            ' The four note lines and their trailing blank line appear only when ShowNotes is
            ' nonzero.
            If _options.ShowNotes <> 0 Then
                Call ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)
                Call ReportPrinter.WriteCells(StringTable.GetString(936445), 0, _sheet)
                Call ReportPrinter.WriteCells(StringTable.GetString(936607), 0, _sheet)
                Call ReportPrinter.WriteCells(StringTable.GetString(936708), 0, _sheet)

                Call ReportPrinter.WriteBlankLine(_sheet)
            End If

        End Sub

    End Class
End Namespace
