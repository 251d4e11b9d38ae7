' Prints the adjustment-rules part of a report to Sheet. WriteAdjustmentRules writes one row per
' rule and calls WriteSection whenever IsBlockStart is 0. WriteSection prints a title block and
' column headings, and both it and WriteHeader set IsBlockStart to 1. The loop clears IsBlockStart
' once the current page passes the page limit, so headings repeat after an overflow. FooterWritten
' limits the section title and parameter lines to the first section of each run.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder21


    ''' <summary>
    ''' Uses ruler 1 for the title block and ruler 13 for the body. The width is 5 + RowCount2.
    ''' RowValues slots 1 and 2 feed one two-cell row, and slot 0 stays unused.
    ''' </summary>
    Private Sub WriteHeader()
        ReportPrinter.ApplyTabStops(_rulers(1), Sheet)
        Sheet.TitleRuler = _rulers(1)
        ReportSettings.PageLayout.OutputWidth = 5 + RowCount2
        ReportPrinter.WriteTitleBlock(Sheet)
        ReportPrinter.ApplyTabStops(_rulers(13), Sheet)
        ReDim RowValues(2)
        RowValues(1) = StringTable.GetString(1290107)
        RowValues(2) = CurrentRecord.Label + StringTable.GetString(1290542)
        ReportPrinter.ApplyFormatting(Sheet, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(1290583), 0, Sheet)
        ReportPrinter.WriteBlankLine(Sheet)
        ReportPrinter.WriteCells(RowValues(1), 0, RowValues(2), 0, Sheet)
        ReportPrinter.ApplyFormatting(Sheet, 0, 0)
        IsBlockStart = 1
    End Sub
    Private Sub WriteSection()
        If FooterWritten = 0 Then
            ReportPrinter.ApplyTabStops(_rulers(1), Sheet)
            Sheet.TitleRuler = _rulers(1)

            ' Width is 6 + ColumnBase, plus 8 when TitleEnabled is nonzero. For example,
            ' ColumnBase = 10 gives 16, or 24 with the title.
            ReportSettings.PageLayout.OutputWidth = 6 + ColumnBase
            If TitleEnabled <> 0 Then
                ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 8
            End If

            ReportPrinter.WriteTitleBlock(Sheet)
            ReportPrinter.ApplyTabStops(_rulers(1), Sheet)
            ReportPrinter.ApplyFormatting(Sheet, 1, 1)
            ' With more than one label, the title appends the label of DataTypes(LabelIndex);
            ' otherwise it uses a fixed string.
            If LabelCount > 1 Then
                FooterLine = StringTable.GetString(1290634) + DataTypes(LabelIndex).Label(0)
            Else
                FooterLine = StringTable.GetString(753289)
            End If
            ReportPrinter.WriteSectionTitle(FooterLine, 0, Sheet)
            ReportPrinter.WriteBlankLine(Sheet)
            ' This checks for exactly 1, while the width check tests for nonzero. A value such as
            ' 2 therefore widens the page but skips these lines.
            If TitleEnabled = 1 Then
                ReportPrinter.ApplyFormatting(Sheet, 0, 0)

                ReportPrinter.ApplyTabStops(_rulers(9), Sheet)
                ReportPrinter.WriteCells(StringTable.GetString(749928), 0, _tertiaryComponent.Label, 0, Sheet)
                ' _minX is an OLE Automation date serial, converted and formatted with DateFormat.
                ReportPrinter.WriteCells(StringTable.GetString(1290717), 0, _
                 Date.FromOADate(_minX).ToString(DateFormat) + StringTable.GetString(1290740), 0, Sheet)
                ' The rate is printed raw and times 100, so 0.05 appears as 0.05 and as 5.
                ReportPrinter.WriteCells(StringTable.GetString(625009), 0, CStr(_timeAdjustmentRate) + StringTable.GetString(49370) + _
                CStr(_timeAdjustmentRate * 100) + StringTable.GetString(1290867), 0, Sheet)

                ReportPrinter.WriteCells(StringTable.GetString(1290892), 0, StringTable.GetString(1290943) + _
                CStr(_timeAdjustmentRate) + StringTable.GetString(1290988), 0, Sheet)
                ReportPrinter.WriteCells(StringTable.GetString(1291025), 0, Sheet)
                ReportPrinter.WriteCells(StringTable.GetString(1291229), 0, Sheet)
                ReportPrinter.WriteBlankLine(Sheet)
                ReportPrinter.ApplyFormatting(Sheet, 1, 1)
            End If
            ' Later calls in the same run take the Else branch and print only a blank line before
            ' the headings.
            FooterWritten = 1
        Else
            ReportPrinter.WriteBlankLine(Sheet)
        End If

        ReportPrinter.ApplyTabStops(_rulers(8), Sheet)
        ReportPrinter.ApplyFormatting(Sheet, 1, 1)
        ' This is the first of two heading rows, with its third and fifth cells left empty.
        ReportPrinter.WriteRow(StringTable.GetString(948944), 0, StringTable.GetString(948944), 0, _
        "", 0, StringTable.GetString(128886), 0, "", 0, StringTable.GetString(913405), 0, Sheet)


        ReportPrinter.WriteRow( _
                StringTable.GetString(608678), 0, StringTable.GetString(340963), 0, StringTable.GetString(204463), 0, StringTable.GetString(811639), _
                 0, StringTable.GetString(413761), 0, StringTable.GetString(1290107), 0, Sheet)

        ReportPrinter.ApplyFormatting(Sheet, 0, 0)

        ' Blocks another section until the page check in WriteAdjustmentRules clears this flag.
        IsBlockStart = 1
    End Sub

    Private Sub WriteAdjustmentRules()
        ' Resetting both flags makes the first iteration print the full section title.
        IsBlockStart = 0
        FooterWritten = 0
        Sheet.FirstSectionTitle = 1
        ' With ColumnBase of 0 no rows or headings are written, but the two trailing blank lines
        ' still are.
        For RecordIndex = 1 To ColumnBase

            If IsBlockStart = 0 Then
                WriteSection()
            End If
            ReDim RowValues(9)

            RowValues(1) = _adjustmentRules(RecordIndex).Label

            ' A zero FootNote puts a prefix string before Item; otherwise a suffix string follows
            ' it.
            If _adjustmentRules(RecordIndex).FootNote = 0 Then

                RowValues(2) = StringTable.GetString(423381) + CStr(_adjustmentRules(RecordIndex).Item)

            Else
                RowValues(2) = CStr(_adjustmentRules(RecordIndex).Item) + StringTable.GetString(29085)
            End If
            ' Each input uses the format string of its own column index.
            RowValues(3) = ValueFormatter.FormatValue(_adjustmentRules(RecordIndex).Input1, ReportSettings.FormatStrings(FirstColumnIndex))
            RowValues(4) = ValueFormatter.FormatValue(_adjustmentRules(RecordIndex).Input2, ReportSettings.FormatStrings(ValueColumnIndex))
            RowValues(5) = ValueFormatter.FormatValue(_adjustmentRules(RecordIndex).Input3, ReportSettings.FormatStrings(LabelColumnIndex))


            ' DataTypes(LabelIndex).X needs an entry for every RecordIndex up to ColumnBase.
            RowValues(6) = DataTypes(LabelIndex).X(RecordIndex)

            ReportPrinter.WriteRow(RowValues(1), 2, RowValues(2), 2, RowValues(3), 2, _
            RowValues(4), 2, RowValues(5), 2, RowValues(6), 2, Sheet)
            ' The check runs after the row is written, so the headings reappear before the next
            ' rule.
            If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                IsBlockStart = 0
            End If
        Next RecordIndex


        ReportPrinter.WriteBlankLine(Sheet)
        ReportPrinter.WriteBlankLine(Sheet)
    End Sub


End Class
End Namespace
