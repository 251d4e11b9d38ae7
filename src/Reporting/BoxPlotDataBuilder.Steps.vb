Namespace Reporting
    Partial Friend NotInheritable Class BoxPlotDataBuilder

        ''' <summary>
        ''' One test row's cells: the statistic and its probability formatted, and the verdict
        ''' (1 none when the probability is missing, 2 when it is below alpha, else 3) as the
        ''' regression reports choose between their two verdict texts.
        ''' </summary>
        Private Sub FormatStatistic(ByVal statistic As Double, ByVal probability As Double, ByRef statisticText As Object, ByRef probabilityText As Object, ByVal alpha As Double, ByRef verdict As Integer, ByVal statisticFormat As String, ByVal probabilityFormat As String)
            statisticText = ValueFormatter.FormatValue(statistic, statisticFormat)
            probabilityText = ValueFormatter.FormatValue(probability, probabilityFormat)
            ' Any negative probability, including the -1.7E+308 missing marker, gives verdict 1
            ' before alpha is looked at, so the verdict cell stays empty.
            If probability < 0 Then
                verdict = 1
            ElseIf probability < alpha Then
                ' The test is strict: with alpha 0.05, a probability of 0.049 gives 2, but exactly
                ' 0.05 falls through to 3.
                verdict = 2
            Else
                verdict = 3
            End If
        End Sub

        ''' <summary>The run summary section, as the multiple regression twins write it (ReportBuilder6.WriteDiagnostics).</summary>
        Private Sub WriteRegressionReport()
            Dim label As String
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(582549))
            ' The width lives in shared ReportSettings, so it is set before the section entry and
            ' header that follow.
            ReportSettings.PageLayout.OutputWidth = 15
            ReportPrinter.AddSectionEntry(140, 140, SectionCount, _sections)
            _document.FirstSectionTitle = 1
            RegressionEngine2.BuildReportHeader(14, 0, _document, _rulers, GroupNames, _options)
            ' Each row pairs a left label and value with a right label and value, each followed by
            ' a 0 argument; here the response label sits beside the total row count.
            ReportPrinter.WriteCells(StringTable.GetString(583595), 0, _options.Mdl.VLab(_options.YPos), 0, StringTable.GetString(898254), 0, _options.NumRows.Total, 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(1164363), 0, _options.NAX, 0, StringTable.GetString(898296), 0, _options.NumRows.Filtered, 0, _document)
            ' Without a frequency variable (FreqPos 0 or below), a fixed string takes the place of
            ' its label.
            label = If(_options.FreqPos > 0, _options.Mdl.VLab(_options.FreqPos), StringTable.GetString(165885))
            ReportPrinter.WriteCells(StringTable.GetString(614148), 0, label, 0, StringTable.GetString(898370), 0, _options.NumRows.XMissing, 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(836215), 0, ValueFormatter.FormatValue(_options.RSquare, _options.Fmt(2)), 0, StringTable.GetString(1164406), 0, _options.NumRows.FMissing, 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(1166710), 0, ValueFormatter.FormatValue(_options.RBar, _options.Fmt(2)), 0, StringTable.GetString(898331), 0, _options.NumRows.YMissing, 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(851393), 0, ValueFormatter.FormatValue(_options.CV, _options.Fmt(2)), 0, StringTable.GetString(898450), 0, _options.NumRows.Used, 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(822890), 0, ValueFormatter.FormatValue(_options.MSE, _options.Fmt(6)), 0, StringTable.GetString(1088117), 0, ValueFormatter.FormatValue(_options.SumWeights, _options.Fmt(12)), 0, _document)
            ' Later checks override earlier ones: the default text, then the warning text if
            ' Warning is non-empty, then the error text if FormError is non-empty, so an error
            ' wins when both are set.
            label = StringTable.GetString(898157)
            If Len(_options.Warning) > 0 Then label = StringTable.GetString(898192)
            If Len(_options.FormError) > 0 Then label = StringTable.GetString(898223)
            ReportPrinter.WriteCells(StringTable.GetString(898413), 0, ValueFormatter.FormatValue(_options.RootMSE, _options.Fmt(6)), 0, StringTable.GetString(898532), 0, label, 0, _document)
            ' The last row fills only the left pair, so the empty strings leave the right-hand
            ' cells blank.
            ReportPrinter.WriteCells(StringTable.GetString(898497), 0, ValueFormatter.FormatValue(_options.AAPError, _options.Fmt(12)), 0, "", 0, "", 0, _document)
            ReportPrinter.WriteBlankLine(_document)
        End Sub

        ''' <summary>The equal-variance tests of the groups (Brown-Forsythe, Levene, ranks, Bartlett) that the group data step ran.</summary>
        Private Sub BuildReport()
            ReportSettings.PageLayout.OutputWidth = 10
            _document.FirstSectionTitle = 1
            _document.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyTabStops(_rulers(3), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ' The column headings are written bold, and formatting is reset before the test rows.
            ReportPrinter.WriteCells("", 0, "F", 0, "Prob", 0, "", 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)
            WriteVarianceTest("Brown-Forsythe", PooledVariance)
            WriteVarianceTest("Levene", SeparateVariance)
            WriteVarianceTest("Ranks", WelchVariance)
            WriteVarianceTest("Bartlett", LeveneVariance)
            ReportPrinter.WriteBlankLine(_document)
        End Sub

        ''' <summary>
        ''' Formats and prints one test row. The statistic text, the probability text and the
        ''' verdict land in the class fields PlotState, PlotData and RightMargin, so each call
        ''' overwrites them.
        ''' </summary>
        Private Sub WriteVarianceTest(ByVal name As String, ByRef test As Boundaries.EqualVarianceType)
            FormatStatistic(test.FRatio, test.FProb, PlotState, PlotData, test.Alpha, RightMargin, _options.Fmt(12), _options.Fmt(8))
            ' Choose is one-based: verdict 1 writes an empty cell, 2 the first verdict text and 3
            ' the second.
            ReportPrinter.WriteCells(name, 0, PlotState, 0, PlotData, 0, Choose(RightMargin, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)
        End Sub

        ''' <summary>The columns the stored variables went to, as ReportBuilder6.WriteStoredVariables lists them.</summary>
        Private Sub WriteStoreRows()
            Dim lines As Integer = 0, written As Integer = 0
            ' With no stored columns the whole section is skipped, note included.
            If _options.S.NumSVC = 0 Then Exit Sub
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(806412))
            ' The width grows with the stored column count, so 3 columns give 8.
            ReportSettings.PageLayout.OutputWidth = 5 + _options.S.NumSVC
            ReportPrinter.AddSectionEntry(171, 171, SectionCount, _sections)
            _document.FirstSectionTitle = 1
            ' All NumSV entries are scanned, but only those with Active 1 are written and counted.
            For index As Integer = 1 To _options.S.NumSV
                With _options.S.SV(index)
                    If .Active <> 1 Then Continue For
                    ' A zero line count means the first active entry or a page reset, so the
                    ' header comes before the row.
                    If lines = 0 Then RegressionEngine2.BuildReportHeader(16, 0, _document, _rulers, GroupNames, _options)
                    ' The third cell shows the last column only when it lies beyond the first, so
                    ' an entry with one column leaves it blank.
                    ReportPrinter.WriteCells(.Name, 0, ReportSettings.Columns(.FCol), 0, If(.LCol > .FCol, ReportSettings.Columns(.LCol), ""), 0, _document)
                    lines += 1
                    written += 1
                    ' At the page limit the count is reset so the next row repeats the header,
                    ' unless the NumSVC expected rows are all written.
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And written < _options.S.NumSVC Then lines = 0
                End With
            Next index
            ' The closing line is written even when no entry was active.
            ReportPrinter.WriteCells(StringTable.GetString(895660), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
        End Sub

    End Class
End Namespace
