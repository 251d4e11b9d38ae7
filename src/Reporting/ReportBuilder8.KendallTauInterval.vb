' Builds one report section for a Kendall tau interval. It computes the statistic from the
' regression's Y data and ranks, then writes a titled header with a mode-dependent caption and
' column headings. It then computes an interval from the statistic and writes a single formatted
' result row followed by two blank lines. Mode chooses the caption, the spacing passed to the
' interval calculation, and which interval column is replaced by a fixed string. Bias, Middle and
' Lower are passed to the RegressionMethods calls and then formatted into the row, so both
' computations come before the row output.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder8

        Private Sub Generate()
            RegressionMethods.ComputeKendallTau(CInt(_regression.N), DataY, DataRanks, Bias, Bottom)
            ReportSettings.PageLayout.OutputWidth = 8
            [Step] = 0
            _document.FirstSectionTitle = 1
            ' Step is set to 0 just above, so this header block runs on every call to Generate.
            If [Step] = 0 Then
                _document.TitleRuler = _rulers(6)
                ProgressReporter.DoEvents()
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(957283), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
                ' The caption under the section title depends on Mode: 0, 1 and any other value
                ' each pick a different string.
                Select Case Mode
                    Case 0
                        ReportPrinter.WriteCells(StringTable.GetString(957082), 0, _document)
                    Case 1
                        ReportPrinter.WriteCells(StringTable.GetString(957141), 0, _document)
                    Case Else
                        ReportPrinter.WriteCells(StringTable.GetString(957212), 0, _document)
                End Select
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.ApplyTabStops(_rulers(20), _document)
                ReportPrinter.WriteCells("", 0, StringTable.GetString(759162), 0, "", 0, _document)
                ReportPrinter.ApplyTabStops(_rulers(21), _document)
                ReportPrinter.WriteCells(StringTable.GetString(957390), 0, CStr(Amount2) & StringTable.GetString(956936), 0, _document)
                ReportPrinter.ApplyTabStops(_rulers(22), _document)
                ReportPrinter.WriteCells(StringTable.GetString(201047), 0, StringTable.GetString(623777), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
            [Step] = [Step] + 1
            ' Modes other than 0 double the spacing; for example, a BaseSpacing of 0.05 passes 0.1
            ' to the interval calculation.
            If Mode = 0 Then
                Spacing = BaseSpacing
            Else
                Spacing = 2 * BaseSpacing
            End If
            RegressionMethods.ComputeFixedVarianceZInterval(_regression.N, Bias, Spacing, Middle, Lower)
            ' Only indices 1 to 4 are filled, giving the four cells written below to match the
            ' four headings set under ruler 22.
            ReDim _rowValues2(6)
            _rowValues2(1) = ValueFormatter.FormatValue(Bias, _regression.FmtB)
            _rowValues2(2) = _regression.N
            Select Case Mode
                Case 0
                    _rowValues2(3) = ValueFormatter.FormatValue(Middle, _regression.FmtR2)
                    _rowValues2(4) = ValueFormatter.FormatValue(Lower, _regression.FmtR2)
                ' Mode 1 puts the fixed string in the third column and shows only Lower; any other
                ' nonzero mode shows only Middle, with the fixed string in the fourth.
                Case 1
                    _rowValues2(3) = StringTable.GetString(165885)
                    _rowValues2(4) = ValueFormatter.FormatValue(Lower, _regression.FmtR2)
                Case Else
                    _rowValues2(3) = ValueFormatter.FormatValue(Middle, _regression.FmtR2)
                    _rowValues2(4) = StringTable.GetString(165885)
            End Select
            ReportPrinter.WriteCells(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _rowValues2(4), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteBlankLine(_document)
        End Sub
    End Class
End Namespace
