' Writes three regression report pages into shared document objects through ReportPrinter calls: a
' summary header, a section table and a descriptive statistics table. Each method first sets the
' page output width, then picks a title ruler, writes the title block, copies tab stops, switches
' formatting and writes rows. The methods share fields of the partial class, chiefly _document,
' _rulers and _regression. BuildSectionPage writes to a clone of _document, so its ruler and
' tab-stop changes stay off the document that WriteDescriptiveStatistics reuses.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder8


        Private Sub BuildSummaryPage()
            ' Output width is a shared setting: BuildSummaryPage sets 9, BuildSectionPage 15 and
            ' WriteDescriptiveStatistics 11, so each page must set it before writing.
            ReportSettings.PageLayout.OutputWidth = 9

            ' **** General Header 1
            ' Title
            _document.TitleRuler = _rulers(13)
            Call ReportPrinter.WriteTitleBlock(_document)
            Call ReportPrinter.ApplyTabStops(_rulers(1), _document) 'Copy Title Line To All Rulers
            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(857271), 0, _document)
            Call ReportPrinter.WriteBlankLine(_document)
            Call ReportPrinter.ApplyTabStops(_rulers(13), _document) 'Copy Info To Title 2 Ruler
            ' Date,Scenario,Page No 7
            Call ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, _document)
            Call ReportPrinter.ApplyFormatting(_document, 0, 0)
            ' Each WriteCells row holds four cells, two label/value pairs: here the Y column label
            ' with the row count, then the X column label with the estimated row count.
            Call ReportPrinter.WriteCells(StringTable.GetString(955037), 0, _regression.Collab(_regression.Yp), 0, StringTable.GetString(898254), 0, CStr(_regression.Nrows), 0, _document)
            Call ReportPrinter.WriteCells(StringTable.GetString(955068), 0, _regression.Collab(_regression.Xp), 0, StringTable.GetString(898450), 0, CStr(_regression.NRowsEst), 0, _document)
            ' When F_V is zero or negative there is no column to name, so a fixed string replaces
            ' the label; the Wv check below does the same.
            If _regression.F_V > 0 Then
                _rowLabel = _regression.Collab(_regression.FP)
            Else
                _rowLabel = StringTable.GetString(165885)
            End If
            Call ReportPrinter.WriteCells(StringTable.GetString(950182), 0, _rowLabel, 0, StringTable.GetString(955099), 0, CStr(_regression.NumXMiss), 0, _document)
            If _regression.Wv > 0 Then
                _rowLabel = _regression.Collab(_regression.WP)
            Else
                _rowLabel = StringTable.GetString(165885)
            End If
            Call ReportPrinter.WriteCells(StringTable.GetString(950035), 0, _rowLabel, 0, StringTable.GetString(955138), 0, CStr(_regression.NumFMiss), 0, _document)
            ' -1.7E+308 marks a missing value, the same marker Mean(2) is tested against below;
            ' the field keeps it unless both checks pass.
            _criticalValue = -1.7E+308
            If _regression.MSE >= 0# Then
                ' The Epsilon guard keeps the division off a near-zero mean. Example: MSE 4 and
                ' Mean(2) 8 give Sqrt(4)/8 = 0.25.
                If (Math.Abs(_regression.Mean(2)) > ReportSettings.Epsilon) And (_regression.Mean(2) <> -1.7E+308) Then
                    _criticalValue = (Math.Sqrt(_regression.MSE) / _regression.Mean(2))
                End If
            End If
            Call ReportPrinter.WriteBlankLine(_document)

            ' **** General Header 2
            Call ReportPrinter.WriteBlankLine(_document)
        End Sub
        Private Sub BuildSectionPage()
            Dim lenstr As String
            Dim ruler As Integer
            Dim k As Integer

            ReportSettings.PageLayout.OutputWidth = 15

            'Use temp SapTitle for graph note to avoid change to SapTitle variable
            Call RegressionMethods.BuildRegressionSummary(_regression, _axisLabels)

            ' Working on a clone keeps the section ruler and tab stops of this page off _document,
            ' which WriteDescriptiveStatistics reuses.
            _secondaryHe = CType(_document.Clone(), ReportTypes.HeType)
            ' Only the clone gets ruler 13, so _document's own title ruler is left as it was.
            _secondaryHe.TitleRuler = _rulers(13)


            Call ReportPrinter.AddSectionEntry(16, 16, _sectionCount, _sectionLists)
            Call ReportPrinter.ApplyTabStops(_rulers(13), _secondaryHe) 'Copy Info To Title 2 Ruler

            ruler = 1
            lenstr = StringTable.GetString(642537)
            k = 1
            ' WriteTable takes ruler 1 and _document's Ptt.Line1a but writes its table into the
            ' clone, not _document.
            Call PatternCatalog.WriteTable(ruler, lenstr, k, 17, _axisLabels, 3, _stringIndex, _rulers(1), _document.Ptt.Line1a, _secondaryHe)
            Call ReportPrinter.WriteBlankLine(_secondaryHe)
        End Sub
        Private Sub WriteDescriptiveStatistics()
            ReportSettings.PageLayout.OutputWidth = 11

            ' Start a new section
            _document.TitleRuler = _rulers(6)
            Call ReportPrinter.WriteTitleBlock(_document)
            Call ReportPrinter.ApplyTabStops(_rulers(1), _document) 'Copy Title Line To All Rulers
            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(955183), 0, _document)
            Call ReportPrinter.ApplyTabStops(_rulers(25), _document) 'Copy Info To Section Ruler

            ' No subtitles
            Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, "", 0, "", 0, _document)
            ' Labels
            Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(811639), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, _document)
            Call ReportPrinter.ApplyFormatting(_document, 0, 0)

            ' ReDim allocates indices 0 to 6, of which only 1 to 6 are used. Repeating it before
            ' the second row clears the first row's values.
            ReDim _rowValues2(6)
            _rowValues2(1) = _regression.Collab(_regression.Yp)
            _rowValues2(2) = ValueFormatter.FormatValue(_regression.N, StringTable.GetString(5586))
            ' The Y row takes index 2 of Mean, Min and Max, while the X row below takes index 1.
            ' Both rows use FmtY, and N is formatted the same way in each.
            _rowValues2(3) = ValueFormatter.FormatValue(_regression.Mean(2), _regression.FmtY)
            _rowValues2(4) = ValueFormatter.FormatValue(_regression.SDY, _regression.FmtY)
            _rowValues2(5) = ValueFormatter.FormatValue(_regression.Min(2), _regression.FmtY)
            _rowValues2(6) = ValueFormatter.FormatValue(_regression.Max(2), _regression.FmtY)
            Call ReportPrinter.WriteRow(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _rowValues2(4), 0, _rowValues2(5), 0, _rowValues2(6), 0, _document)
            ReDim _rowValues2(6)
            _rowValues2(1) = _regression.Collab(_regression.Xp)
            _rowValues2(2) = ValueFormatter.FormatValue(_regression.N, StringTable.GetString(5586))
            _rowValues2(3) = ValueFormatter.FormatValue(_regression.Mean(1), _regression.FmtY)
            _rowValues2(4) = ValueFormatter.FormatValue(_regression.SDX, _regression.FmtY)
            _rowValues2(5) = ValueFormatter.FormatValue(_regression.Min(1), _regression.FmtY)
            _rowValues2(6) = ValueFormatter.FormatValue(_regression.Max(1), _regression.FmtY)
            Call ReportPrinter.WriteRow(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _rowValues2(4), 0, _rowValues2(5), 0, _rowValues2(6), 0, _document)
            ' Two blank lines close the statistics table.
            Call ReportPrinter.WriteBlankLine(_document)
            Call ReportPrinter.WriteBlankLine(_document)
        End Sub
    End Class
End Namespace
