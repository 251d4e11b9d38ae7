' Writes three sections of a regression report from the shared _regression results, using the
' class fields _rulers, _sectionCount and _sectionLists. BuildRegressionReport and
' BuildSummaryReport write straight into _document. Each one sets the output width and title
' ruler, writes the title block and a section title, registers a section entry, then emits rows of
' cells that pair StringTable text with values. FillHeaderSection instead writes a pattern table
' into HeTypeOutput, a clone of _document, after BuildRegressionSummary has filled ColumnHeaders.
' ExportPath, ScaleFactor, HeTypeOutput and ColumnHeaders are class fields, and they keep the last
' values set here.
Namespace Reporting
    ' --------------------------------------------------------------------------------
    '   Generate detailed output report
    ' --------------------------------------------------------------------------------
    Partial Friend NotInheritable Class RegressionReport4
        Inherits Object

        Private Sub BuildRegressionReport()
            ' Width 15 and ruler 13 suit this four-column grid, where each WriteCells call fills
            ' one row with two text/value pairs; BuildSummaryReport uses 11 and ruler 6 instead.
            ReportSettings.PageLayout.OutputWidth = 15
            ' The title ruler is assigned before WriteTitleBlock is called, the same order
            ' BuildSummaryReport follows with ruler 6.
            _document.TitleRuler = _rulers(13)
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ' Formatting (1,1) stays in force for the section title and the column-heading row,
            ' and is switched to (0,0) only after that row, so all later data rows use the other
            ' setting.
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(857271), 0, _document)
            ReportPrinter.AddSectionEntry(7, 7, _sectionCount, _sectionLists)
            ReportPrinter.WriteBlankLine(_document)

            ReportPrinter.ApplyTabStops(_rulers(13), _document)

            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)

            ReportPrinter.WriteCells(StringTable.GetString(583595), 0, _regression.Collab(_regression.Yp), 0, StringTable.GetString(898254), 0, CStr(_regression.Nrows), 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(1088076), 0, _regression.Collab(_regression.Xp), 0, StringTable.GetString(898450), 0, CStr(_regression.NRowsEst), 0, _document)
            ' ExportPath is a class field reused as scratch for this row and the next; when F_V is
            ' not positive, the same fallback StringTable text used for the Wv row replaces the
            ' Collab entry.
            If _regression.F_V > 0 Then
                ExportPath = _regression.Collab(_regression.FP)
            Else
                ExportPath = StringTable.GetString(165885)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(950182), 0, ExportPath, 0, StringTable.GetString(955099), 0, CStr(_regression.NumXMiss), 0, _document)
            If _regression.Wv > 0 Then
                ExportPath = _regression.Collab(_regression.WP)
            Else
                ExportPath = StringTable.GetString(165885)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(614148), 0, ExportPath, 0, StringTable.GetString(955138), 0, CStr(_regression.NumFMiss), 0, _document)
            ' Beta values, R2 and SumWeights go through ValueFormatter with their own format
            ' fields and pass _regression.Dbl where plain text cells pass 0.
            ReportPrinter.WriteCells(StringTable.GetString(387269), 0, ValueFormatter.FormatValue(_regression.Beta(0), _regression.FmtB), _regression.Dbl, StringTable.GetString(959022), 0, CStr(_regression.NPredOnly), 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(953647), 0, ValueFormatter.FormatValue(_regression.Beta(1), _regression.FmtB), _regression.Dbl, StringTable.GetString(950035), 0, _regression.N, 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(647241), 0, ValueFormatter.FormatValue(_regression.R2, _regression.FmtR2), _regression.Dbl, StringTable.GetString(1088117), 0, ValueFormatter.FormatValue(_regression.SumWeights, _regression.FmtT), _regression.Dbl, _document)
            ' -1.7E+308 marks a value that was not computed. ScaleFactor keeps it unless MSE is
            ' non-negative, so the square root is real, and Mean(2) is neither within Epsilon of
            ' zero nor the marker itself. Example: MSE 4 and Mean(2) 10 give 2 / 10 = 0.2.
            ScaleFactor = -1.7E+308
            If _regression.MSE >= 0.0 Then
                If Math.Abs(_regression.Mean(2)) > ReportSettings.Epsilon And Not _regression.Mean(2) = -1.7E+308 Then
                    ScaleFactor = Math.Sqrt(_regression.MSE) / _regression.Mean(2)
                End If
            End If
            ' The first value is the square root of R2 carrying the sign of Beta(1), and Abs keeps
            ' Sqrt from failing on a slightly negative R2. Example: R2 0.64 with Beta(1) -2 gives
            ' -0.8.
            ReportPrinter.WriteCells(StringTable.GetString(201047), 0, ValueFormatter.FormatValue(Math.Sign(_regression.Beta(1)) * Math.Sqrt(Math.Abs(_regression.R2)), _regression.FmtR2), _regression.Dbl, StringTable.GetString(851393), 0, ValueFormatter.FormatValue(ScaleFactor, _regression.FmtR2), _regression.Dbl, _document)
            ' RootMSE is read from _regression rather than recomputed from MSE, and both values
            ' share FmtSS.
            ReportPrinter.WriteCells(StringTable.GetString(822890), 0, ValueFormatter.FormatValue(_regression.MSE, _regression.FmtSS), _regression.Dbl, StringTable.GetString(898413), 0, ValueFormatter.FormatValue(_regression.RootMSE, _regression.FmtSS), _regression.Dbl, _document)
            ReportPrinter.WriteBlankLine(_document)
        End Sub '  BuildRegressionReport
        '+------------------------------------------------------+ 
        '| Generate blank sframe for sub-sample and full sample | 
        '+------------------------------------------------------+                                                                   +
        Private Sub FillHeaderSection()
            ReportSettings.PageLayout.OutputWidth = 15
            ' BuildRegressionSummary must run first because it fills ColumnHeaders, which
            ' WriteTable reads below.
            RegressionMethods.BuildRegressionSummary(_regression, ColumnHeaders)
            ' The title ruler, tab stops, section-title flag and table all go to the object
            ' returned by _document.Clone(); _document itself is only read here, for Ptt.Line1a.
            HeTypeOutput = CType(_document.Clone(), ReportTypes.HeType)
            HeTypeOutput.TitleRuler = _rulers(13)
            ReportPrinter.AddSectionEntry(16, 16, _sectionCount, _sectionLists)
            ReportPrinter.ApplyTabStops(_rulers(13), HeTypeOutput)
            HeTypeOutput.FirstSectionTitle = 1
            ' WriteTable receives the filled ColumnHeaders, IterationCount, ruler 1 and the Line1a
            ' value from _document's Ptt, and writes into HeTypeOutput.
            PatternCatalog.WriteTable(1, StringTable.GetString(642537), 1, 17, ColumnHeaders, 3, IterationCount, _rulers(1), _document.Ptt.Line1a, HeTypeOutput)

            ReportPrinter.WriteBlankLine(HeTypeOutput)
        End Sub 'FillHeaderSection
        '+------------------------------------------------------+ 
        '| Generate counts and statistics report                | 
        '+------------------------------------------------------+                                                                   +
        Private Sub BuildSummaryReport()
            ReportSettings.PageLayout.OutputWidth = 11
            _document.TitleRuler = _rulers(6)
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(817323), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.AddSectionEntry(6, 6, _sectionCount, _sectionLists)
            ' Ruler 12 lays out one text column plus two value columns.
            ReportPrinter.ApplyTabStops(_rulers(12), _document)
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(812119), 0, StringTable.GetString(830266), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)
            ' The first value column pairs the Collab entry at Yp with the index-2 statistics and
            ' FmtY; the second pairs the entry at Xp with the index-1 statistics and FmtX.
            ReportPrinter.WriteCells(StringTable.GetString(340341), 0, _regression.Collab(_regression.Yp), 0, _regression.Collab(_regression.Xp), 0, _document)
            ' N is written in both value columns, so both show the same count.
            ReportPrinter.WriteCells(StringTable.GetString(623777), 0, _regression.N, _regression.Dbl, _regression.N, _regression.Dbl, _document)
            ' Mean(2) is the same value BuildRegressionReport divides by when it derives
            ' ScaleFactor.
            ReportPrinter.WriteCells(StringTable.GetString(204463), 0, ValueFormatter.FormatValue(_regression.Mean(2), _regression.FmtY), _regression.Dbl, ValueFormatter.FormatValue(_regression.Mean(1), _regression.FmtX), _regression.Dbl, _document)
            ReportPrinter.WriteCells(StringTable.GetString(838580), 0, ValueFormatter.FormatValue(_regression.SDY, _regression.FmtY), _regression.Dbl, ValueFormatter.FormatValue(_regression.SDX, _regression.FmtX), _regression.Dbl, _document)
            ReportPrinter.WriteCells(StringTable.GetString(81888), 0, ValueFormatter.FormatValue(_regression.Min(2), _regression.FmtY), _regression.Dbl, ValueFormatter.FormatValue(_regression.Min(1), _regression.FmtX), _regression.Dbl, _document)
            ReportPrinter.WriteCells(StringTable.GetString(81903), 0, ValueFormatter.FormatValue(_regression.Max(2), _regression.FmtY), _regression.Dbl, ValueFormatter.FormatValue(_regression.Max(1), _regression.FmtX), _regression.Dbl, _document)
            ReportPrinter.WriteBlankLine(_document)
        End Sub '  BuildSummaryReport

    End Class ' RegressionReport4
End Namespace
