' Writes one report page holding two tables taken from _regression: first the XX and XXI arrays
' side by side, with Det and a determinant computed here, then the Vc array. _regression.NoInt
' shapes both tables. When it is 0 the index-0 rows and columns are shown; otherwise only index 1
' appears, plus index 2 for XX. Every cell goes through ReportPrinter onto _document, and numbers
' are formatted by ValueFormatter with FmtMat. Tab stops from _rulers(14) are applied before each
' table so its cells fall into columns.
Namespace Reporting
    Partial Friend NotInheritable Class RegressionReport4

        ''' <summary>
        ''' Reads _rulers at indexes 1, 6 and 14, so that array must hold at least 15 entries before
        ''' this runs.
        ''' </summary>
        Private Sub WriteReport()

            If _regression.Notes = 0 Then
                ReportSettings.PageLayout.OutputWidth = 15
            Else
                ReportSettings.PageLayout.OutputWidth = 15
            End If

            ' The title ruler is set before WriteTitleBlock so the title block is laid out with
            ' it.
            _document.TitleRuler = _rulers(6)
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(642623), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.AddSectionEntry(55, 55, _sectionCount, _sectionLists)
            ReportPrinter.ApplyTabStops(_rulers(14), _document)

            If _regression.NoInt = 0 Then

                ' Each text cell is paired with a number: 0 for labels, and _regression.Dbl for
                ' formatted values. Both header rows are written before ApplyFormatting(0,0), and
                ' the data rows after it.
                ReportPrinter.WriteRow("", 0, StringTable.GetString(953496), 0, StringTable.GetString(953496), 0, StringTable.GetString(953503), 0, StringTable.GetString(649146), 0, StringTable.GetString(649146), 0, "", 0, _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(485599), 0, StringTable.GetString(5586), 0, StringTable.GetString(28070), 0, StringTable.GetString(20296), 0, StringTable.GetString(5586), 0, StringTable.GetString(28070), 0, "", 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
                ' Rows 0 and 1 put three XX columns beside two XXI columns. Row 2 fills only the
                ' XX(2,2) cell, leaving XX(2,0), XX(2,1) and both XXI cells blank.
                ReportPrinter.WriteRow(StringTable.GetString(5586), 0, ValueFormatter.FormatValue(_regression.XX(0, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(0, 1), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(0, 2), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XXI(0, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XXI(0, 1), _regression.FmtMat), _regression.Dbl, _document)
                ReportPrinter.WriteRow(StringTable.GetString(28070), 0, ValueFormatter.FormatValue(_regression.XX(1, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(1, 1), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(1, 2), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XXI(1, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XXI(1, 1), _regression.FmtMat), _regression.Dbl, _document)
                ReportPrinter.WriteRow(StringTable.GetString(953510), 0, "", _regression.Dbl, "", _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(2, 2), _regression.FmtMat), _regression.Dbl, "", _regression.Dbl, "", _regression.Dbl, _document)

                ' Offset is the determinant of the top-left 2x2 block of XXI. For example, with
                ' XXI(0,0)=2, XXI(1,1)=3 and XXI(1,0)=XXI(0,1)=1, it gives 2*3 - 1*1 = 5.
                Offset = _regression.XXI(0, 0) * _regression.XXI(1, 1) - _regression.XXI(1, 0) * _regression.XXI(0, 1)

                ' Det sits under the third XX column and Offset under the last XXI column, so each
                ' value lines up with the block it belongs to.
                ReportPrinter.WriteRow(StringTable.GetString(832979), 0, "", 0, ValueFormatter.FormatValue(_regression.Det, _regression.FmtMat), _regression.Dbl, "", 0, "", 0, ValueFormatter.FormatValue(Offset, _regression.FmtMat), _regression.Dbl, _document)

            Else
                ' With NoInt nonzero every index-0 row and column is dropped, so each row shrinks
                ' to four cells written through WriteCells.
                ReportPrinter.WriteCells("", 0, StringTable.GetString(953496), 0, StringTable.GetString(953503), 0, StringTable.GetString(649146), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteCells(StringTable.GetString(485599), 0, StringTable.GetString(28070), 0, StringTable.GetString(20296), 0, StringTable.GetString(28070), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(28070), 0, ValueFormatter.FormatValue(_regression.XX(1, 1), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(1, 2), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.XXI(1, 1), _regression.FmtMat), _regression.Dbl, _document)
                ReportPrinter.WriteCells(StringTable.GetString(953510), 0, "", 0, ValueFormatter.FormatValue(_regression.XX(2, 2), _regression.FmtMat), _regression.Dbl, _document)
                ' XXI(1,1) fills the determinant slot here. The determinant of a 1x1 block is its
                ' single entry, which matches what Offset gives in the 2x2 case.
                ReportPrinter.WriteCells(StringTable.GetString(832979), 0, ValueFormatter.FormatValue(_regression.Det, _regression.FmtMat), _regression.Dbl, "", 0, ValueFormatter.FormatValue(_regression.XXI(1, 1), _regression.FmtMat), _regression.Dbl, _document)
            End If

            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ' This repeats the first section's title sequence: FirstSectionTitle is set to 1 just
            ' before WriteSectionTitle, then a blank line and the ruler-14 tab stops follow.
            _document.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(953525), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.ApplyTabStops(_rulers(14), _document)

            If _regression.NoInt = 0 Then
                ' Both header rows stay under the ApplyFormatting(1,1) set before the title, until
                ' the switch just before the data rows.
                ReportPrinter.WriteCells("", 0, StringTable.GetString(953636), 0, StringTable.GetString(953636), 0, _document)
                ReportPrinter.WriteCells(StringTable.GetString(485599), 0, StringTable.GetString(5586), 0, StringTable.GetString(28070), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
                ' Vc follows the same NoInt rule: the full 2x2 block when NoInt is 0, and only
                ' Vc(1,1) otherwise.
                ReportPrinter.WriteCells(StringTable.GetString(5586), 0, ValueFormatter.FormatValue(_regression.Vc(0, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.Vc(0, 1), _regression.FmtMat), _regression.Dbl, _document)
                ReportPrinter.WriteCells(StringTable.GetString(28070), 0, ValueFormatter.FormatValue(_regression.Vc(1, 0), _regression.FmtMat), _regression.Dbl, ValueFormatter.FormatValue(_regression.Vc(1, 1), _regression.FmtMat), _regression.Dbl, _document)
            Else
                ReportPrinter.WriteCells("", 0, StringTable.GetString(953636), 0, _document)
                ReportPrinter.WriteCells(StringTable.GetString(485599), 0, StringTable.GetString(28070), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(28070), 0, ValueFormatter.FormatValue(_regression.Vc(1, 1), _regression.FmtMat), _regression.Dbl, _document)
            End If

            ' A closing blank line separates the Vc table from whatever is written to _document
            ' next.
            ReportPrinter.WriteBlankLine(_document)

        End Sub
    End Class
End Namespace
