' Writes one hypothesis-test table into the shared _document, choosing the two-sided, lower-tail
' or upper-tail result from _cellRow by its AlternativeType. Each variant runs only when its own
' show flag is nonzero, and all three follow the same order of calls. That order is: set the page
' width, write the title block, load ruler 6 and apply its tab stops, write a section title and a
' null-hypothesis line, write three header rows, write one data row built in _rowValues, then
' write a closing note and two blank lines. The fields _cellRow, _document, _rulers, _rowValues
' and _titleCode belong to the rest of the partial class, so they must be filled before this runs.
Imports Reporting

Namespace FENBEFEN
  Partial Public NotInheritable Class Props2corr2014

    Private Sub WriteAlternativeTest()
      ' AlternativeType 0 takes the two-sided branch and 1 the lower-tail branch; every other
      ' value, including negatives, falls to the upper-tail branch.
      Select Case _cellRow.AlternativeType
        Case 0
          ' A zero flag skips the whole block, so the call writes nothing to _document.
          If _cellRow.ShowTwoSidedReport <> 0 Then
            ' OutputWidth is a shared setting that is not restored afterwards, so the value 8
            ' stays in force for whatever writes next.
            ReportSettings.PageLayout.OutputWidth = 8
            _document.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_document)
            ' The same preset number and ten widths are used in all three branches, so the tables
            ' keep identical column positions whichever alternative is printed.
            ReportPrinter.ApplyRulerPreset(3, New Double() {0, 0.5, 2.4, 1, 1, 0.9, 0.9, 0.3, 0.7, 0.7}, _rulers(6))
            ' Rows are written only after these tab stops are applied, so their cells fall on
            ' ruler 6's stops.
            ReportPrinter.ApplyTabStops(_rulers(6), _document)
            ' The 1,1 and 0,0 formatting calls bracket the section title and the header rows; the
            ' null line and data row are written under 0,0.
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1196186), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)
            ' The line joins two string-table fragments, each followed by the same NullValue, into
            ' a single text cell.
            ReportPrinter.WriteCells(StringTable.GetString(1196279) & _cellRow.TwoSidedTest.NullValue & StringTable.GetString(1196304) & _cellRow.TwoSidedTest.NullValue, 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ' The three header rows have seven cells each, matching the seven data cells below;
            ' entry 119935 pads columns two and three in the first two rows.
            ReportPrinter.WriteRow(StringTable.GetString(1194593), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(198178), 0, StringTable.GetString(1194612), 0, StringTable.GetString(553478), 0, StringTable.GetString(800326), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(340278), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(824648), 0, StringTable.GetString(340278), 0, StringTable.GetString(892861), 0, StringTable.GetString(1164498), 0, _document)
            ' Only the last header cell is dynamic: ProbLabelPrefix is prepended to the fixed
            ' probability-column label.
            ReportPrinter.WriteRow(StringTable.GetString(1194631), 0, StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, StringTable.GetString(1195959), 0, StringTable.GetString(1073848), 0, StringTable.GetString(799963), 0, _cellRow.ProbLabelPrefix & StringTable.GetString(233983), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)
            ' ReDim discards the previous contents; index 0 stays unused, so slots 1 to 7 line up
            ' with the seven header columns.
            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1194675)
            ' The first two statistics share ValueFormat, while the third uses ThirdFormat, so its
            ' precision can differ from the first two.
            _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
            _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
            _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ThirdFormat)
            _rowValues(5) = ValueFormatter.FormatValue(_cellRow.TwoSidedTest.TestStatistic, _cellRow.TsFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_cellRow.TwoSidedTest.ProbValue, _cellRow.ProbFormat)
            ' Decision is copied as it stands, without passing through ValueFormatter.
            _rowValues(7) = _cellRow.TwoSidedTest.Decision
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ' The closing note for the two-sided case comes from entry 1196339, whereas both tail
            ' cases share entry 1194736.
            ReportPrinter.WriteCells(StringTable.GetString(1196339), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteBlankLine(_document)
          End If
        Case 1
          ' This is the lower-tail counterpart of the block above, gated by its own flag and
          ' reading LowerTailTest.
          If _cellRow.ShowLowerTailReport <> 0 Then
            ReportSettings.PageLayout.OutputWidth = 8
            _document.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyRulerPreset(3, New Double() {0, 0.5, 2.4, 1, 1, 0.9, 0.9, 0.3, 0.7, 0.7}, _rulers(6))
            ReportPrinter.ApplyTabStops(_rulers(6), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            ' _titleCode picks the title text; 339 and 350 map to the same string. For any code
            ' not listed, no section title is written, but the rest of the table still is.
            Select Case _titleCode
              Case 339
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1196464), 0, _document)
              Case 351
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1196569), 0, _document)
              Case 349
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1196664), 0, _document)
              Case 350
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1196464), 0, _document)
            End Select
            ReportPrinter.ApplyFormatting(_document, 0, 0)
            ' This is built the same way as the two-sided null line, from different fragments,
            ' with LowerTailTest.NullValue repeated twice.
            ReportPrinter.WriteCells(StringTable.GetString(1196751) & _cellRow.LowerTailTest.NullValue & StringTable.GetString(1196776) & _cellRow.LowerTailTest.NullValue, 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ReportPrinter.WriteRow(StringTable.GetString(1194593), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(198178), 0, StringTable.GetString(1194612), 0, StringTable.GetString(553478), 0, StringTable.GetString(800326), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(340278), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(824648), 0, StringTable.GetString(340278), 0, StringTable.GetString(892861), 0, StringTable.GetString(1164498), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(1194631), 0, StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, StringTable.GetString(1195959), 0, StringTable.GetString(1073848), 0, StringTable.GetString(799963), 0, _cellRow.ProbLabelPrefix & StringTable.GetString(233983), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)
            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1194675)
            _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
            _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
            _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ThirdFormat)
            ' Only the test statistic, probability and decision come from LowerTailTest; the three
            ' descriptive statistics are the same values the other branches print.
            _rowValues(5) = ValueFormatter.FormatValue(_cellRow.LowerTailTest.TestStatistic, _cellRow.TsFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_cellRow.LowerTailTest.ProbValue, _cellRow.ProbFormat)
            _rowValues(7) = _cellRow.LowerTailTest.Decision
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteCells(StringTable.GetString(1194736), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteBlankLine(_document)
          End If
        Case Else
          ' The upper-tail block is reached for any AlternativeType other than 0 or 1, and only
          ' when ShowUpperTailReport is nonzero.
          If _cellRow.ShowUpperTailReport <> 0 Then
            ReportSettings.PageLayout.OutputWidth = 8
            _document.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyRulerPreset(3, New Double() {0, 0.5, 2.4, 1, 1, 0.9, 0.9, 0.3, 0.7, 0.7}, _rulers(6))
            ReportPrinter.ApplyTabStops(_rulers(6), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            ' As in the lower-tail branch, 339 and 350 share one title. An unlisted code leaves
            ' the table without a section title, although FirstSectionTitle has already been set
            ' to 1.
            Select Case _titleCode
              Case 339
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1196811), 0, _document)
              Case 351
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1196916), 0, _document)
              Case 349
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1197011), 0, _document)
              Case 350
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1196811), 0, _document)
            End Select
            ReportPrinter.ApplyFormatting(_document, 0, 0)
            ' Same pattern as the other null lines, using the UpperTailTest.NullValue twice
            ' between its two fixed fragments.
            ReportPrinter.WriteCells(StringTable.GetString(1197098) & _cellRow.UpperTailTest.NullValue & StringTable.GetString(1197123) & _cellRow.UpperTailTest.NullValue, 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ReportPrinter.WriteRow(StringTable.GetString(1194593), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(198178), 0, StringTable.GetString(1194612), 0, StringTable.GetString(553478), 0, StringTable.GetString(800326), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(340278), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(824648), 0, StringTable.GetString(340278), 0, StringTable.GetString(892861), 0, StringTable.GetString(1164498), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(1194631), 0, StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, StringTable.GetString(1195959), 0, StringTable.GetString(1073848), 0, StringTable.GetString(799963), 0, _cellRow.ProbLabelPrefix & StringTable.GetString(233983), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)
            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1194675)
            _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
            _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
            _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ThirdFormat)
            ' The statistic, probability and decision come from UpperTailTest; each uses the same
            ' formats as in the other branches, so the columns read alike.
            _rowValues(5) = ValueFormatter.FormatValue(_cellRow.UpperTailTest.TestStatistic, _cellRow.TsFormat)
            _rowValues(6) = ValueFormatter.FormatValue(_cellRow.UpperTailTest.ProbValue, _cellRow.ProbFormat)
            _rowValues(7) = _cellRow.UpperTailTest.Decision
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteCells(StringTable.GetString(1194736), 0, _document)
            ' Every branch ends with two blank lines, which leaves space before whatever the next
            ' writer adds to _document.
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteBlankLine(_document)
          End If
      End Select
    End Sub

  End Class
End Namespace
