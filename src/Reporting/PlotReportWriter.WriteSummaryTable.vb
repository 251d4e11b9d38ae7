' Writes a summary table into a report. It sets the output width and the first ruler, prints a
' title block and a section title, and records a section entry. It then switches to a second ruler
' and prints a header row followed by six rows of label/value cells, each holding four cells. The
' table shows the four factor variable names and the mode, channels and scale settings. Each row
' is staged in the shared _rowValues array before it is written, so the rulers must be applied
' before any cells are printed.
Namespace Reporting

    Partial Friend NotInheritable Class PlotReportWriter

        Private Sub WriteSummaryTable()
            ReportSettings.PageLayout.OutputWidth = 15
            ' The ruler is attached to _headerFormat before the title block is written, so the
            ' title and the tab stops applied next both use ruler 1.
            _headerFormat.TitleRuler = _rulerSpecs(1)
            ReportPrinter.WriteTitleBlock(_headerFormat)
            ReportPrinter.ApplyTabStops(_rulerSpecs(1), _headerFormat)
            ReportPrinter.ApplyFormatting(_headerFormat, 1, 1)

            _headerFormat.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(857271), 0, _headerFormat)

            ReportPrinter.AddSectionEntry(31, 31, _sectionListIndex, _sectionLists)
            ReportPrinter.WriteBlankLine(_headerFormat)

            ReportPrinter.SetRulerSixTabStops(_rulerSpecs(2), 7L, 0.5, 2.9, 4.2, 5.7, 5.6, 5.9, 6.8, 0, 0, 0, 0, 0, 1, 1)
            ReportPrinter.ApplyTabStops(_rulerSpecs(2), _headerFormat)
            ' The header repeats the same two labels, which marks the row as two label/value pairs
            ' side by side.
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, _headerFormat)
            ReportPrinter.ApplyFormatting(_headerFormat, 0, 0)

            ' New Object(4) gives indices 0 to 4, and only 1 to 4 are filled. The array is created
            ' again on every call, so no values carry over from a previous run.
            _rowValues = New Object(4) {}
            _rowValues(1) = StringTable.GetString(1129001)
            _rowValues(2) = SessionConfig.Factors(1).VarName
            _rowValues(3) = StringTable.GetString(898254)
            _rowValues(4) = SessionConfig.Mode
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _headerFormat)

            _rowValues(1) = StringTable.GetString(1129062)
            _rowValues(2) = SessionConfig.Factors(2).VarName
            _rowValues(3) = StringTable.GetString(1124742)
            _rowValues(4) = SessionConfig.Channels
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _headerFormat)

            _rowValues(1) = StringTable.GetString(1129129)
            _rowValues(2) = SessionConfig.Factors(3).VarName
            _rowValues(3) = StringTable.GetString(1124814)
            _rowValues(4) = SessionConfig.Scale
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _headerFormat)

            ' From this row on, the right-hand pair is blanked out, so only the left label and
            ' value appear.
            _rowValues(1) = StringTable.GetString(1129186)
            _rowValues(2) = SessionConfig.Factors(4).VarName
            _rowValues(3) = ""
            _rowValues(4) = ""
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _headerFormat)

            _rowValues(1) = StringTable.GetString(1124882)
            ' A positive Precision is used as a 1-based index into Factors. For example, Precision
            ' = 2 shows the same name as the second row. A value of zero or less prints a fixed
            ' string instead.
            If SessionConfig.Precision > 0 Then
                _rowValues(2) = SessionConfig.Factors(SessionConfig.Precision).VarName
            Else
                _rowValues(2) = StringTable.GetString(165885)
            End If
            _rowValues(3) = ""
            _rowValues(4) = ""
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _headerFormat)

            _rowValues(1) = StringTable.GetString(608988)
            ' Retries picks a factor name the same way Precision does, and falls back to the same
            ' fixed string when it is not positive.
            If SessionConfig.Retries > 0 Then
                _rowValues(2) = SessionConfig.Factors(SessionConfig.Retries).VarName
            Else
                _rowValues(2) = StringTable.GetString(165885)
            End If
            _rowValues(3) = ""
            _rowValues(4) = ""
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _headerFormat)
            ReportPrinter.WriteBlankLine(_headerFormat)

            ' The extra line and its following blank line appear only when Width is nonzero.
            If SessionConfig.Width <> 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(1124919), 0, _headerFormat)
                ReportPrinter.WriteBlankLine(_headerFormat)
            End If
            ReportPrinter.WriteBlankLine(_headerFormat)
        End Sub

    End Class

End Namespace
