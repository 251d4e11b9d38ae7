' Prints two report sections onto the shared _report writer: a per-group summary table and the
' title and header rows of a second section. Each method follows the same order: set the page
' output width, write the title block with _rulers(4), apply tab stops, write the section title,
' register the section in _sectionList, then write the header rows. The summary body reuses the
' class fields _remarks, _accuracyText and _classifiedTotal as scratch values, so they are
' overwritten on every call.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder12

#Region "Functions"

        Private Sub BuildSummaryReport()
            ReportSettings.PageLayout.OutputWidth = 15
            _report.TitleRuler = _rulers(4)
            ReportPrinter.WriteTitleBlock(_report)
            ReportPrinter.ApplyTabStops(_rulers(1), _report)
            ' Formatting is set to 1,1 for the title and header rows and reset to 0,0 before the
            ' data rows.
            ReportPrinter.ApplyFormatting(_report, 1, 1)
            _report.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(663031), 0, _report)
            ReportPrinter.WriteBlankLine(_report)

            ReportPrinter.AddSectionEntry(6, 6, _sectionCount, _sectionList)
            ReportPrinter.ApplyTabStops(_rulers(14), _report)
            ReportPrinter.WriteRow(_dataSet.ReportData.Vars(_dataSet.ResponseIndex).VarName, 0, "", 0, StringTable.GetString(1113992), 0, "", 0, StringTable.GetString(1114005), 0, StringTable.GetString(1114028), 0, _report)
            ReportPrinter.WriteRow(StringTable.GetString(236155), 0, StringTable.GetString(623777), 0, StringTable.GetString(143770), 0, StringTable.GetString(1110074), 0, StringTable.GetString(650404), 0, StringTable.GetString(1110110), 0, _report)
            ReportPrinter.ApplyFormatting(_report, 0, 0)

            ' The total carries over between calls because it is a field, so it must be reset
            ' here.
            _classifiedTotal = 0
            For _rowIndex = 1 To _dataSet.GroupCount
                FactorLabel = ValueFormatter.FormatValue(_dataSet.Ratios2(_rowIndex), YFormat)
                ' A negative r leaves the column blank; otherwise its square is shown.
                If _subModel.r(_rowIndex) >= 0 Then
                    _remarks = ValueFormatter.FormatValue(_subModel.r(_rowIndex) ^ 2, YFormat)
                Else
                    _remarks = ""
                End If
                ' Diagonal entries of Classified are summed for every group, even groups with zero
                ' weight.
                _classifiedTotal += _subModel.Classified(_rowIndex, _rowIndex)
                ' For example, Classified(2,2)=18 with Weights(2)=24 gives 75. A zero weight
                ' leaves the cell blank.
                If _dataSet.Weights(_rowIndex) > 0 Then
                    _accuracyText = ValueFormatter.FormatValue(100 * _subModel.Classified(_rowIndex, _rowIndex) / _dataSet.Weights(_rowIndex), _percentFormat)
                Else
                    _accuracyText = ""
                End If
                ReportPrinter.WriteRow(_dataSet.ReportData.Cat(0).C(_rowIndex), 0, _dataSet.Weights(_rowIndex), 0, _dataSet.Counts(_rowIndex), 0, FactorLabel, 0, _remarks, 0, _accuracyText, 0, _report)
            Next

            ' The totals row uses index 0 of Weights and Counts, and its accuracy divides the
            ' summed diagonal by Weights(0).
            _accuracyText = ValueFormatter.FormatValue(100 * _classifiedTotal / _dataSet.Weights(0), _percentFormat)
            ReportPrinter.WriteRow(StringTable.GetString(553682), 0, _dataSet.Weights(0), 0, _dataSet.Counts(0), 0, "", 0, "", 0, _accuracyText, 0, _report)
            ReportPrinter.WriteSectionBreaks(_report)
        End Sub

        Private Sub FillSummaryHeader()
            ReportSettings.PageLayout.OutputWidth = 5 + _dataSet.Options.NumSVC
            _report.TitleRuler = _rulers(4)
            ReportPrinter.WriteTitleBlock(_report)
            ReportPrinter.ApplyTabStops(_rulers(1), _report)
            ReportPrinter.ApplyFormatting(_report, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(858426), 0, _report)

            ' Registers this section's entry with 41 as both values, in the same way
            ' BuildSummaryReport registers 6.
            ReportPrinter.AddSectionEntry(41, 41, _sectionCount, _sectionList)
            ReportPrinter.ApplyTabStops(_rulers(11), _report)
            ReportPrinter.WriteCells(StringTable.GetString(895647), 0, StringTable.GetString(519933), 0, StringTable.GetString(329283), 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, _report)

            _linesOnPage = 5
            ReportPrinter.ApplyFormatting(_report, 0, 0)
        End Sub

#End Region

    End Class
End Namespace
