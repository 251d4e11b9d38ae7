Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder13

        ''' <summary>
        ''' Writes section 3 as a heading block and three rows (first, middle, last) whose row
        ''' counts are 1, NumActiveXs and Kappa; the second column is Kappa minus that count, so it
        ''' falls to 0 on the last row.
        ''' </summary>
        Private Sub BuildLayout()
            ReportSettings.PageLayout.OutputWidth = 12
            _linesOnPage = 0
            ' Registers section 3 under the running _sectionCount in Sections before anything is
            ' written, so the section has its entry ahead of its content.
            ReportPrinter.AddSectionEntry(3, 3, _sectionCount, Sections)
            _sheet.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_sheet)
            ' Lets the window process pending messages between the title block and the table.
            ProgressReporter.DoEvents()
            ReportPrinter.ApplyTabStops(_rulers(1), _sheet)
            ' Heading formatting (1, 1) stays on until the call with (0, 0) after the two heading
            ' rows.
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            _sheet.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(865766), 0, _sheet)
            ' The title uses ruler 1, but the table columns use ruler 4, so the tab stops change
            ' here.
            ReportPrinter.ApplyTabStops(_rulers(4), _sheet)
            ReportPrinter.WriteRow("", 0, StringTable.GetString(584088), 0, StringTable.GetString(340974), 0, StringTable.GetString(843027), 0, "", 0, "", 0, StringTable.GetString(824216), 0, _sheet)
            ReportPrinter.WriteRow(StringTable.GetString(584088), 0, StringTable.GetString(797856), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(950567), 0, StringTable.GetString(1135969), 0, StringTable.GetString(647241), 0, _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 0, 0)

            ' Each derived value is twice a difference of the fitted quantities, e.g. Sigma 10,
            ' Variance 7 and Lower 8 give LowerBound2 6 and UpperBound2 4.
            LowerBound2 = 2.0 * (Data.Sigma - Data.Variance)
            ' These derived values are needed by the middle and first rows, so they must be set
            ' before the WriteRow calls.
            UpperBound2 = 2.0 * (Data.Sigma - Data.Lower)
            ' The last row shows 0 as its derived value, so its sixth column is just 2 * Kappa.
            MinEffect = 0.0
            ' TopMargin 0 and Offset 1 fix the ratio column at 0 for the first row and 1 for the
            ' last, so the middle row is read on that scale.
            TopMargin = 0.0
            Offset = 1.0
            ' This guard keeps a zero or negative denominator out of the division below.
            If Data.Sigma - Data.Variance > 0.0 Then
                ' With the numbers above, (8 - 7) / (10 - 7) gives about 0.333.
                BottomMargin = (Data.Lower - Data.Variance) / (Data.Sigma - Data.Variance)
            Else
                ' This near-minimum Double is printed in place of the ratio when no positive
                ' denominator exists.
                BottomMargin = -1.7E+308
            End If

            ' The sixth column is always the fourth plus twice the row's count (1, NumActiveXs,
            ' Kappa); keep the three rows consistent.
            ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1, OutputFlags, Data.Kappa - 1.0, 0, ValueFormatter.FormatValue(Data.Variance, FormatStrings(6)), OutputFlags, ValueFormatter.FormatValue(LowerBound2, FormatStrings(6)), OutputFlags, ValueFormatter.FormatValue(LowerBound2 + 2.0, FormatStrings(6)), OutputFlags, ValueFormatter.FormatValue(TopMargin, FormatStrings(13)), OutputFlags, _sheet)
            ' With Kappa 10 and NumActiveXs 3, the second column shows 7, and the sixth column
            ' shows UpperBound2 + 6.
            ReportPrinter.WriteRow(StringTable.GetString(584088), 0, _subModel.NumActiveXs, OutputFlags, Data.Kappa - _subModel.NumActiveXs, 0, ValueFormatter.FormatValue(Data.Lower, FormatStrings(6)), OutputFlags, ValueFormatter.FormatValue(UpperBound2, FormatStrings(6)), OutputFlags, ValueFormatter.FormatValue(UpperBound2 + 2.0 * _subModel.NumActiveXs, FormatStrings(6)), OutputFlags, ValueFormatter.FormatValue(BottomMargin, FormatStrings(13)), OutputFlags, _sheet)
            ' Kappa - Kappa always prints 0, which marks the last row as the one with no remaining
            ' count.
            ReportPrinter.WriteRow(StringTable.GetString(81903), 0, Data.Kappa, OutputFlags, Data.Kappa - Data.Kappa, 0, ValueFormatter.FormatValue(Data.Sigma, FormatStrings(6)), OutputFlags, ValueFormatter.FormatValue(MinEffect, FormatStrings(6)), OutputFlags, ValueFormatter.FormatValue(MinEffect + 2.0 * Data.Kappa, FormatStrings(6)), OutputFlags, ValueFormatter.FormatValue(Offset, FormatStrings(13)), OutputFlags, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End Sub

        ''' <summary>
        ''' Writes section 5 with two rows of upper-tail chi-square probabilities, both taken with
        ''' Kappa - NumActiveXs degrees of freedom, followed by a one-cell line and a blank line.
        ''' </summary>
        Private Sub BuildSecondPage()
            ReportSettings.PageLayout.OutputWidth = 12
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(5, 5, _sectionCount, Sections)
            _sheet.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_sheet)
            ProgressReporter.DoEvents()
            ReportPrinter.ApplyTabStops(_rulers(1), _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            _sheet.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(865872), 0, _sheet)
            ReportPrinter.ApplyTabStops(_rulers(7), _sheet)
            ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(1183932), 0, StringTable.GetString(799954), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(348075), 0, StringTable.GetString(797856), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 0, 0)

            ' MaxEffect is the same degrees of freedom that both rows print in their second
            ' column.
            MaxEffect = Data.Kappa - _subModel.NumActiveXs
            ' One minus the CDF gives the upper-tail probability of Data.Mean.
            FourthMoment = 1.0 - NormalDistribution.ChiSquareCdf(Data.Mean, MaxEffect)
            ' The second statistic is twice Threshold, which is the same value printed in the
            ' third column of the second row.
            ThirdMoment = 1.0 - NormalDistribution.ChiSquareCdf(Data.Threshold + Data.Threshold, MaxEffect)

            ReportPrinter.WriteCells(StringTable.GetString(803074), 0, Data.Kappa - _subModel.NumActiveXs, OutputFlags, ValueFormatter.FormatValue(Data.Mean, FormatStrings(3)), OutputFlags, ValueFormatter.FormatValue(FourthMoment, FormatStrings(5)), OutputFlags, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1183960), 0, Data.Kappa - _subModel.NumActiveXs, OutputFlags, ValueFormatter.FormatValue(Data.Threshold + Data.Threshold, FormatStrings(3)), OutputFlags, ValueFormatter.FormatValue(ThirdMoment, FormatStrings(5)), OutputFlags, _sheet)
            ' Passing only one label cell gives a line with a single filled column under the two
            ' rows.
            ReportPrinter.WriteCells(StringTable.GetString(1183983), 0, _sheet)
            ' The blank line closes the section, as it does at the end of BuildLayout.
            ReportPrinter.WriteBlankLine(_sheet)
        End Sub

    End Class
End Namespace
