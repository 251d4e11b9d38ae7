' Renders two paged tables of per-row results: one scales tolerance and dispersion by a root term
' built from leverage, and one prints them unscaled with a weight column. Both do nothing when the
' row count exceeds ReportSettings.MaxRows. Otherwise they register a section, then for each row
' write a header block whenever the page line counter is zero, fill seven cells and pass them to
' ReportPrinter.WriteRow. The shared _linesOnPage counter drives pagination, and Header carries
' ruler and title state between printer calls.
Namespace Reporting
Partial Friend NotInheritable Class ReportWriter

    Private Sub RenderStandardPage()
        'REPORT FOR CRITERIA ASSESSMENT

		If _model.CountType.Total <= ReportSettings.MaxRows Then
			' Output width is five plus the row count, so 20 rows give 25.
			ReportSettings.PageLayout.OutputWidth = 5 + _model.CountType.Total
            _linesOnPage = 0
            ' Registers this page in the section list before any output, ahead of the section
            ' breaks written at the end.
            ReportPrinter.AddSectionEntry(10, 10, _sectionCount, _sections)
            Header.FirstSectionTitle = 1
            For RowIndex = 1 To _model.CountType.Total
                ' Yields to the UI every tenth row so long tables do not freeze the application.
                If RowIndex Mod 10 = 0 Then
                    ProgressReporter.DoEvents()
                End If
                ' Zero marks a page start, both at the first row and after each page-limit reset,
                ' so the title block and column headings repeat on every page.
                If _linesOnPage = 0 Then
                    'Nominal text (RULER 9)
                    Header.TitleRuler = _rulers(9)
                    ProgressReporter.DoEvents()
                    ReportPrinter.WriteTitleBlock(Header)
                    ReportPrinter.ApplyTabStops(_rulers(9), Header)
                    ReportPrinter.ApplyFormatting(Header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1184255), 0, Header)
                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(863967), 0, StringTable.GetString(863967), 0, "", 0, Header)
                    ReportPrinter.WriteRow("", 0, _model.Label2, 0, StringTable.GetString(568862), 0, StringTable.GetString(1072150), 0, StringTable.GetString(803074), 0, StringTable.GetString(950567), 0, StringTable.GetString(863917), 0, Header)
                    ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(1072033), 0, StringTable.GetString(340963), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(863924), 0, Header)
                    ReportPrinter.ApplyFormatting(Header, 0, 0)
                End If
                _linesOnPage += 1
                ' Reallocating clears every cell, so a column skipped below prints empty instead
                ' of keeping the previous row's value.
                ReDim RowValues(7)
				RowValues(1) = Rows(RowIndex).Index
                RowValues(2) = ValueFormatter.FormatValue(Rows(RowIndex).Scale, _formatStrings(7))
                RowValues(3) = ValueFormatter.FormatValue(Rows(RowIndex).Leverage, _formatStrings(9))
				RowValues(4) = ValueFormatter.FormatValue(Rows(RowIndex).Gradient, _formatStrings(2))
                ' Factor receives the quadratic form of the row's targets over the active X
                ' indices and XXI, and is then multiplied by the row's leverage.
                MatrixInversion.IndexedQuadraticForm(_subModel.NumActiveXs, _subModel.IXD, Rows(RowIndex).Targets, _subModel.XXI, Factor)
                ScaledProduct = Rows(RowIndex).Leverage * Factor
                ' Abs keeps Sqrt defined when the product exceeds one: leverage 0.5 with factor 3
                ' gives 1.5 and a root of about 0.707, while leverage 0.2 with factor 2 gives 0.4
                ' and about 0.775.
                RootTerm = Math.Sqrt(Math.Abs(1.0 - ScaledProduct))
                ' A product of exactly one gives a zero root, and then columns five to seven stay
                ' blank instead of dividing by zero.
                If RootTerm > 0.0 Then
                    ' A value equal to -1.7E+308 leaves its cell blank.
                    If Rows(RowIndex).Tolerance <> -1.7E+308 Then
                        RowValues(5) = ValueFormatter.FormatValue(Rows(RowIndex).Tolerance * _model.Minimum / RootTerm, _formatStrings(10))
                    End If
                    If Rows(RowIndex).Dispersion <> -1.7E+308 Then
                        RowValues(6) = ValueFormatter.FormatValue(Rows(RowIndex).Dispersion / RootTerm, _formatStrings(10))
                    End If
                    RowValues(7) = ValueFormatter.FormatValue(ScaledProduct, _formatStrings(11))
                End If
				ReportPrinter.WriteRow(RowValues(1), FieldWidth, RowValues(2), FieldWidth, RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), FieldWidth, RowValues(6), FieldWidth, RowValues(7), FieldWidth, Header)

                ' Resetting at the page limit makes the next row start a fresh page with headers;
                ' the reset on the last row leaves the counter at zero when the loop ends.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or RowIndex = _model.CountType.Total Then
                    'Print as many rows as requested
                    _linesOnPage = 0
                End If
            Next
			' Footer row after all pages; for example, 3 active Xs and Kappa 100 give 0.06.
			ReportPrinter.WriteRow(StringTable.GetString(1183557), 0, "", 0, "", 0, "", 0, "", 0, ValueFormatter.FormatValue(2.0 * _subModel.NumActiveXs / _model.Kappa, _formatStrings(5)), 0, Header)
            ReportPrinter.WriteSectionBreaks(Header)
        End If
    End Sub

    Private Sub RenderAlternatePage()
        'REPORT FOR PRESUMED REFERENCE VALUE ASSESSMENT (PRV)

		If _model.CountType.Total <= ReportSettings.MaxRows Then
			' Width here is six plus the row count, so 20 rows give 26.
			ReportSettings.PageLayout.OutputWidth = 6 + _model.CountType.Total
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(8, 8, _sectionCount, _sections)
            Header.FirstSectionTitle = 1
            For RowIndex = 1 To _model.CountType.Total
                If RowIndex Mod 10 = 0 Then
                    ProgressReporter.DoEvents()
                End If
                If _linesOnPage = 0 Then
                    'Nominal text (RULER 9)
                    Header.TitleRuler = _rulers(9)
                    ProgressReporter.DoEvents()
                    ReportPrinter.WriteTitleBlock(Header)
                    ReportPrinter.ApplyTabStops(_rulers(9), Header)
                    ReportPrinter.ApplyFormatting(Header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(960361), 0, Header)
                    ReportPrinter.WriteBlankLine(Header)
                    ReportPrinter.WriteRow("", 0, _model.Label2, 0, StringTable.GetString(568862), 0, StringTable.GetString(1072150), 0, StringTable.GetString(803074), 0, StringTable.GetString(950567), 0, _model.Caption, 0, Header)
                    ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(1072033), 0, StringTable.GetString(340963), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(1072040), 0, Header)
                    ReportPrinter.ApplyFormatting(Header, 0, 0)
                End If
                _linesOnPage += 1
                ReDim RowValues(7)
				RowValues(1) = Rows(RowIndex).Index
                RowValues(2) = ValueFormatter.FormatValue(Rows(RowIndex).Scale, _formatStrings(7))
                RowValues(3) = ValueFormatter.FormatValue(Rows(RowIndex).Leverage, _formatStrings(9))
                RowValues(4) = ValueFormatter.FormatValue(Rows(RowIndex).Gradient, _formatStrings(2))
				' Unlike the criteria report, these values are not divided by the leverage term.
				If Rows(RowIndex).Tolerance <> -1.7E+308 Then RowValues(5) = ValueFormatter.FormatValue(Rows(RowIndex).Tolerance * _model.Minimum, _formatStrings(10))
				' Dispersion has no sentinel check on this page, so it is always formatted, and
				' column seven always shows the weight.
				RowValues(6) = ValueFormatter.FormatValue(Rows(RowIndex).Dispersion, _formatStrings(10))
                RowValues(7) = ValueFormatter.FormatValue(Rows(RowIndex).Weight, _formatStrings(8))
				ReportPrinter.WriteRow(RowValues(1), FieldWidth, RowValues(2), FieldWidth, RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), FieldWidth, RowValues(6), FieldWidth, RowValues(7), FieldWidth, Header)
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or RowIndex = _model.CountType.Total Then
                    'Print as many rows as requested
                    _linesOnPage = 0
                End If
            Next
            ' Unlike the criteria page, no footer row precedes the section breaks.
            ReportPrinter.WriteSectionBreaks(Header)
        End If
    End Sub
End Class
End Namespace
