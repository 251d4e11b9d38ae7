' Writes one report section that compares a previous and a current sample. It sets the output
' width, writes the title block and fixes tab stops on _rulers(4), then writes a heading and two
' header rows. It then writes one statistics row per sample, choosing a label by testing its
' PValue against _currentValue. When Chi is set and both columns have measures, it also writes a
' one-entry summary table and then closes with section breaks.
Imports System.Math
Imports VB = Microsoft.VisualBasic
Namespace Reporting

    Partial Friend NotInheritable Class ScatterPlotBuilder

        Private Sub ApplySectionLayout()

            HeData.FirstSectionTitle = 1
            ReportSettings.PageLayout.OutputWidth = 8
            ' The width is 8 unless Chi is true, in which case it becomes 8 + 6 = 14.
            If Chi Then
                ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 6
            End If
            HeData.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(HeData)
            ' The stops set on _rulers(4) take effect only through ApplyTabStops on the next line,
            ' so both calls must come before any row is written.
            ReportPrinter.SetRulerSixTabStops(_rulers(4), 7, 0.5, 2.6, 3.5, 4.4, 5, 5.9, 6.2, 0, 1, 1, 1, 1, 1, 0)
            ReportPrinter.ApplyTabStops(_rulers(4), HeData)
            ' Formatting is switched to (1, 1) for the heading and reset to (0, 0) after it, then
            ' set to (1, 0) for the header rows.
            ReportPrinter.ApplyFormatting(HeData, 1, 1)
            ReportPrinter.WriteSection(StringTable.GetString(637131), 0, HeData)
            ReportPrinter.ApplyFormatting(HeData, 0, 0)
            ReportPrinter.WriteBlankLine(HeData)
            ReportPrinter.ApplyFormatting(HeData, 1, 0)
            ' The two header rows together label the seven columns: this first row fills only
            ' columns 3, 6 and 7, and the second row fills all seven.
            ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(128886), 0, "", 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(796544), 0, HeData)
            ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(340974), 0, StringTable.GetString(800643), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _defaultLabel, 0, HeData)
            ReportPrinter.ApplyFormatting(HeData, 0, 0)
            ReportPrinter.AddSectionEntry(126, 14, SectionCount, _sectionLists)

            ' ReDim discards the previous contents and allocates indexes 0 to 8, while only
            ' indexes 1 to 7 are filled.
            ReDim _cellValues(8)
            _cellValues(1) = StringTable.GetString(963318)
            _cellValues(2) = ValueFormatter.FormatValue(PreviousSample.Mean, FileName)
            _cellValues(3) = ValueFormatter.FormatValue(PreviousSample.StdDev, VariableName)
            _cellValues(4) = ValueFormatter.FormatValue(PreviousSample.StdError, GroupName)
            ' An empty format string makes VB.Format use its general formatting for the count.
            _cellValues(5) = VB.Format(PreviousSample.Count, "")
            _cellValues(6) = ValueFormatter.FormatValue(PreviousSample.PValue, FirstLabel)
            ' The test is strictly less than, so a PValue equal to _currentValue gets the second
            ' label, for example 0.05 against 0.05.
            _cellValues(7) = If(PreviousSample.PValue < _currentValue, StringTable.GetString(199614), StringTable.GetString(199621))
            ' Only the first cell uses offset 0, and the other six use Offset2.
            ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, _cellValues(3), Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

            ' The current-sample row repeats the previous-sample layout field for field.
            ReDim _cellValues(8)
            _cellValues(1) = StringTable.GetString(963407)
            _cellValues(2) = ValueFormatter.FormatValue(CurrentSample.Mean, FileName)
            _cellValues(3) = ValueFormatter.FormatValue(CurrentSample.StdDev, VariableName)
            _cellValues(4) = ValueFormatter.FormatValue(CurrentSample.StdError, GroupName)
            _cellValues(5) = VB.Format(CurrentSample.Count, "")
            _cellValues(6) = ValueFormatter.FormatValue(CurrentSample.PValue, FirstLabel)
            _cellValues(7) = If(CurrentSample.PValue < _currentValue, StringTable.GetString(199614), StringTable.GetString(199621))
            ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, _cellValues(3), Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

            ' And does not short-circuit, so _columns(1) and _columns(2) are evaluated even when
            ' Chi is false.
            If _columns(1).ColumnMeasure.Count > 0 And _columns(2).ColumnMeasure.Count > 0 And Chi Then
                ' Categories holds a single entry at index 1, built from four fixed strings and
                ' then extended by JoinText.
                ReDim Categories(1)
                Categories(1) = StringTable.GetString(967068)
                Categories(1) = Categories(1) + StringTable.GetString(967256)
                Categories(1) = Categories(1) + StringTable.GetString(967339)
                Categories(1) = Categories(1) + StringTable.GetString(967533)
                ' This uses the same strict comparison as the row above, so the text agrees with
                ' the label shown in the table.
                If PreviousSample.PValue < _currentValue Then
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(967618), StringTable.GetString(967627), "")
                Else
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(967618), StringTable.GetString(967644), "")
                End If
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(885231), ValueFormatter.FormatValue(PreviousSample.PValue, FirstLabel), "")
                If CurrentSample.PValue < _currentValue Then
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(967677), StringTable.GetString(967627), "")
                Else
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(967677), StringTable.GetString(967644), "")
                End If
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(967686), ValueFormatter.FormatValue(CurrentSample.PValue, FirstLabel), "")
                ' The threshold is appended last, in general format.
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568207), VB.Format(_currentValue, ""), "")
                PatternCatalog.WriteTable(0, StringTable.GetString(965283), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)
            End If

            ReportPrinter.WriteSectionBreaks(HeData)
        End Sub

    End Class
End Namespace
