' Renders one section of a report for a single result group, chosen by a ColumnIndex value, by
' reading that group's record from _variableRecords and writing through ReportPrinter into the
' shared _reportDocument. The steps run in a fixed order: page width and title block, then a
' section title picked by _statistics.Mode and the group, then either a one-line note or a table,
' and finally section breaks. The table is built in two passes. Each group first writes header
' rows against its own ruler; then _cellBuffer is filled with formatted values and each group
' writes a subset of those cells across three rows. Each group's header column count matches its
' data cell count.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder26

    ''' <summary>
    ''' Writes one report section for the given result group: a title, then either a note or a table
    ''' with three probability rows. Category counts past the first two are listed after the table
    ''' for Detail and Subtotal.
    ''' </summary>
    Private Sub RenderSection(ByVal senario As CountingHelpers.ColumnIndex)

        ' temp and tmp1 are each reused. temp holds the section title and later the first category
        ' line; tmp1 holds the first row label and later the second category line.
        Dim temp, tmp1, TeX1, TeX2 As String

        ' Every leading-dot member below reads the record for this group, so senario decides every
        ' count and probability shown.
        With _variableRecords(senario)

            ' An empty group returns before anything is written, so it gets no title and no
            ' section breaks. The note branches further down still end with section breaks.
            If .Count = 0 Then Exit Sub

            ' The width is set on shared page settings before the title block is written. It is 15
            ' for every group and is raised to 18 only for Detail or Subtotal groups with more
            ' than two categories, which later get extra category lines. Summary2, Note and Footer
            ' leave it at 15.
            ReportSettings.PageLayout.OutputWidth = 15

            Select Case senario

                Case CountingHelpers.ColumnIndex.Detail, CountingHelpers.ColumnIndex.Subtotal


                    If .CategoryCount > 2 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 3

                Case CountingHelpers.ColumnIndex.Summary2

                Case CountingHelpers.ColumnIndex.Note

                Case CountingHelpers.ColumnIndex.Footer

            End Select

            ' Ruler 1 serves only the title area; the table below switches to ruler 2, 3, 4 or 5
            ' depending on the group.
            _reportDocument.TitleRuler = _rulers(1) : ReportPrinter.WriteTitleBlock(_reportDocument) : ReportPrinter.ApplyFormatting(_reportDocument, 1, 1) : ReportPrinter.ApplyTabStops(_rulers(1), _reportDocument) : _reportDocument.FirstSectionTitle = 1

            ' temp is assigned only for the combinations listed. In Full mode each group gets its
            ' own prefix, and Subtotal adds a second string after the suffix.
            Select Case _statistics.Mode

                Case CountingHelpers.ReportKind.Full

                    Select Case senario

                        Case CountingHelpers.ColumnIndex.Title
                            temp = StringTable.GetString(1286902) & _statistics.Suffix

                        Case CountingHelpers.ColumnIndex.Detail
                            temp = StringTable.GetString(1286981) & _statistics.Suffix

                        Case CountingHelpers.ColumnIndex.Subtotal
                            temp = StringTable.GetString(1286981) & _statistics.Suffix & StringTable.GetString(1287074)

                        Case CountingHelpers.ColumnIndex.Summary2
                            temp = StringTable.GetString(1287129)

                        Case CountingHelpers.ColumnIndex.Note
                            temp = StringTable.GetString(1287194)

                        Case CountingHelpers.ColumnIndex.Footer
                            temp = StringTable.GetString(1287273)

                    End Select

                ' These modes cover only Title, Detail and Subtotal. For other groups here, or for
                ' any mode not listed, temp stays Nothing, and & treats it as an empty string, so
                ' the title is _reportName alone.
                Case CountingHelpers.ReportKind.Body, CountingHelpers.ReportKind.Appendix


                    Select Case senario


                        Case CountingHelpers.ColumnIndex.Title
                            temp = StringTable.GetString(1287407)

                        Case CountingHelpers.ColumnIndex.Detail
                            temp = StringTable.GetString(1287472)

                        Case CountingHelpers.ColumnIndex.Subtotal
                            temp = StringTable.GetString(1287551)

                    End Select

            End Select


            ' The section title is the chosen prefix followed by _reportName. Formatting is reset
            ' to 0,0 before the note or the table.
            ReportPrinter.WriteSectionTitle(temp & _reportName, 0, _reportDocument) : ReportPrinter.ApplyFormatting(_reportDocument, 0, 0)


            ' This test comes before the upper limit test. A Summary2 group with more than 25
            ' values gets this note even when it is also over _exactTestLimit. Both note branches skip
            ' the table.
            If (senario = CountingHelpers.ColumnIndex.Summary2) And .Count > 25 Then

                ' Both note branches write a blank line and then a single line of text;
                ' _cellBuffer is not touched.
                ReportPrinter.WriteBlankLine(_reportDocument) : ReportPrinter.WriteCells(StringTable.GetString(1287685), 0, _reportDocument)

            ElseIf ((senario = CountingHelpers.ColumnIndex.Title) Or (senario = CountingHelpers.ColumnIndex.Summary2)) And .Count > _exactTestLimit Then

                ReportPrinter.WriteBlankLine(_reportDocument) : ReportPrinter.WriteCells(StringTable.GetString(1287804) & CStr(_exactTestLimit) & StringTable.GetString(1287915), 0, _reportDocument)

            Else

                ' The table starts with two text lines, the second ending with TestValue formatted
                ' by _numberFormat. A blank line follows, then formatting 1,1 for the header rows.
                ReportPrinter.WriteCells(StringTable.GetString(1288002), 0, _reportDocument) : ReportPrinter.WriteCells(StringTable.GetString(1288057) & ValueFormatter.FormatValue(.TestValue, _numberFormat), 0, _reportDocument) : ReportPrinter.WriteBlankLine(_reportDocument) : ReportPrinter.ApplyFormatting(_reportDocument, 1, 1)

                ' Indexes 1 to 13 are used and index 0 is not. ReDim without Preserve drops the
                ' previous section's values, so cells a group does not fill are Nothing.
                ReDim _cellBuffer(13)

                Select Case senario

                    Case CountingHelpers.ColumnIndex.Title

                        ' Cells 2 and 3 hold the first two category counts. Only Title, Detail and
                        ' Subtotal show them.
                        ReportPrinter.ApplyTabStops(_rulers(2), _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(50054), 0, StringTable.GetString(553682), 0, StringTable.GetString(553478), 0, StringTable.GetString(892831), 0, _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(50054), 0, StringTable.GetString(1288120), 0, StringTable.GetString(892861), 0, StringTable.GetString(796544), 0, _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(1288131), 0, StringTable.GetString(1288154), 0, StringTable.GetString(1288159), 0, StringTable.GetString(759762), 0, StringTable.GetString(1288164), 0, StringTable.GetString(799963), 0, StringTable.GetString(913744) & _significanceLevel & StringTable.GetString(233983), 0, _reportDocument) : _cellBuffer(2) = ValueFormatter.FormatValue(.CategoryCounts(1), 0) : _cellBuffer(3) = ValueFormatter.FormatValue(.CategoryCounts(2), 0)

                    Case CountingHelpers.ColumnIndex.Detail, CountingHelpers.ColumnIndex.Subtotal

                        ' Detail and Subtotal use ruler 3 with nine columns per header row,
                        ' matching the nine cells of their data rows.
                        ReportPrinter.ApplyTabStops(_rulers(3), _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(50054), 0, StringTable.GetString(553682), 0, StringTable.GetString(119935), 0, StringTable.GetString(50054), 0, StringTable.GetString(553478), 0, StringTable.GetString(892831), 0, _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(50054), 0, StringTable.GetString(1288120), 0, StringTable.GetString(119935), 0, StringTable.GetString(50054), 0, StringTable.GetString(892861), 0, StringTable.GetString(796544), 0, _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(1288131), 0, StringTable.GetString(1288154), 0, StringTable.GetString(1288159), 0, StringTable.GetString(759762), 0, StringTable.GetString(1288164), 0, StringTable.GetString(337401), 0, StringTable.GetString(387208), 0, StringTable.GetString(799963), 0, StringTable.GetString(913744) & _significanceLevel & StringTable.GetString(233983), 0, _reportDocument) : _cellBuffer(2) = ValueFormatter.FormatValue(.CategoryCounts(1), 0) : _cellBuffer(3) = ValueFormatter.FormatValue(.CategoryCounts(2), 0)

                    Case CountingHelpers.ColumnIndex.Summary2

                        ' Summary2 uses ruler 4 with five columns per header row and sets no
                        ' category cells.
                        ReportPrinter.ApplyTabStops(_rulers(4), _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(198178), 0, StringTable.GetString(553682), 0, StringTable.GetString(553478), 0, StringTable.GetString(892831), 0, _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(198178), 0, StringTable.GetString(1288120), 0, StringTable.GetString(892861), 0, StringTable.GetString(796544), 0, _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(1288131), 0, StringTable.GetString(1288175), 0, StringTable.GetString(1288182), 0, StringTable.GetString(799963), 0, StringTable.GetString(913744) & _significanceLevel & StringTable.GetString(233983), 0, _reportDocument)

                    Case CountingHelpers.ColumnIndex.Note, CountingHelpers.ColumnIndex.Footer

                        ' Note and Footer share ruler 5 with seven columns per header row and set
                        ' no category cells.
                        ReportPrinter.ApplyTabStops(_rulers(5), _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(198178), 0, StringTable.GetString(553682), 0, StringTable.GetString(119935), 0, StringTable.GetString(50054), 0, StringTable.GetString(553478), 0, StringTable.GetString(892831), 0, _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(198178), 0, StringTable.GetString(1288120), 0, StringTable.GetString(119935), 0, StringTable.GetString(50054), 0, StringTable.GetString(892861), 0, StringTable.GetString(796544), 0, _reportDocument) : ReportPrinter.WriteRow(StringTable.GetString(1288131), 0, StringTable.GetString(1288175), 0, StringTable.GetString(1288182), 0, StringTable.GetString(337401), 0, StringTable.GetString(387208), 0, StringTable.GetString(799963), 0, StringTable.GetString(913744) & _significanceLevel & StringTable.GetString(233983), 0, _reportDocument)

                End Select

                ' Formatting goes back to 0,0 for the data rows. Cells 4 to 7 are the same in all
                ' three rows. Each row then takes one probability and its mark: cells 8 and 9, 10
                ' and 11, or 12 and 13.
                ReportPrinter.ApplyFormatting(_reportDocument, 0, 0) : _cellBuffer(4) = ValueFormatter.FormatValue(.Count, 0) : _cellBuffer(5) = ValueFormatter.FormatValue(.RunCount, 0) : _cellBuffer(6) = ValueFormatter.FormatValue(.Percent, _percentFormat) : _cellBuffer(7) = ValueFormatter.FormatValue(.Mean, _decimalFormat) : _cellBuffer(8) = ValueFormatter.FormatValue(.Probability1, _rangeFormat)

                ' The value -1.7E+308 in Probability1 leaves the mark empty instead of comparing
                ' it. A probability below _significanceLevel gets the first mark string, anything else
                ' the second.
                If .Probability1 <> -1.7E+308 Then _cellBuffer(9) = If(.Probability1 < _significanceLevel, StringTable.GetString(199614), StringTable.GetString(199621)) Else _cellBuffer(9) = ""

                _cellBuffer(10) = ValueFormatter.FormatValue(.Probability2, _rangeFormat)

                ' The sentinel test is still on Probability1. When Probability1 holds that value,
                ' the marks for Probability2 and Probability3 are also blank, whatever those
                ' values are.
                If .Probability1 <> -1.7E+308 Then _cellBuffer(11) = If(.Probability2 < _significanceLevel, StringTable.GetString(199614), StringTable.GetString(199621)) Else _cellBuffer(11) = ""

                _cellBuffer(12) = ValueFormatter.FormatValue(.Probability3, _rangeFormat)

                If .Probability1 <> -1.7E+308 Then _cellBuffer(13) = If(.Probability3 < _significanceLevel, StringTable.GetString(199614), StringTable.GetString(199621)) Else _cellBuffer(13) = ""

                ' tmp1, TeX1 and TeX2 label the three data rows in order. Cell 1 is overwritten
                ' before each WriteRow, so one buffer serves all three rows.
                tmp1 = StringTable.GetString(1288193) : TeX1 = StringTable.GetString(1288228) : TeX2 = StringTable.GetString(1288261)

                Select Case senario

                    Case CountingHelpers.ColumnIndex.Title

                        ' Title rows carry cells 1 to 5 plus one probability and its mark, seven
                        ' cells matching the seven header columns. Percent and Mean, in cells 6
                        ' and 7, are left out.
                        _cellBuffer(1) = tmp1 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(2), 0, _cellBuffer(3), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(8), 0, _cellBuffer(9), 0, _reportDocument) : _cellBuffer(1) = TeX1 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(2), 0, _cellBuffer(3), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(10), 0, _cellBuffer(11), 0, _reportDocument) : _cellBuffer(1) = TeX2 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(2), 0, _cellBuffer(3), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(12), 0, _cellBuffer(13), 0, _reportDocument)

                    Case CountingHelpers.ColumnIndex.Detail, CountingHelpers.ColumnIndex.Subtotal

                        ' Detail and Subtotal rows add Percent and Mean from cells 6 and 7, giving
                        ' nine cells per row.
                        _cellBuffer(1) = tmp1 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(2), 0, _cellBuffer(3), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(6), 0, _cellBuffer(7), 0, _cellBuffer(8), 0, _cellBuffer(9), 0, _reportDocument) : _cellBuffer(1) = TeX1 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(2), 0, _cellBuffer(3), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(6), 0, _cellBuffer(7), 0, _cellBuffer(10), 0, _cellBuffer(11), 0, _reportDocument) : _cellBuffer(1) = TeX2 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(2), 0, _cellBuffer(3), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(6), 0, _cellBuffer(7), 0, _cellBuffer(12), 0, _cellBuffer(13), 0, _reportDocument)


                        ' Counts 1 and 2 are already in cells 2 and 3, so only categories from 3
                        ' on are listed. At most 20 are covered: 3 to 10 on one line and 11 to 20
                        ' on a second.
                        If .CategoryCount > 2 Then

                            ' Resetting these clears the title and the row label that temp and
                            ' tmp1 held before.
                            temp = StringTable.GetString(1288288) : tmp1 = ""

                            For i = 3 To Math.Min(.CategoryCount, 10)
                                ' A separator follows an item when another item comes after it on
                                ' this line or when a second line follows. With CategoryCount 12,
                                ' items 3 to 10 all get a separator, since 10 is less than 12.
                                ' With CategoryCount 5, items 3 and 4 get one and item 5 does not.
                                temp = temp & StringTable.GetString(191240) & i & StringTable.GetString(231553) & .CategoryCounts(i) & If((i < Math.Min(.CategoryCount, 10)) Or (Math.Min(.CategoryCount, 10) < Math.Min(.CategoryCount, 20)), StringTable.GetString(191313), "")
                            Next
                            ' This loop runs only when CategoryCount is at least 11. Otherwise
                            ' tmp1 stays empty and the second line is skipped below.
                            For i = 11 To Math.Min(.CategoryCount, 20)
                                tmp1 = tmp1 & StringTable.GetString(191240) & i & StringTable.GetString(231553) & .CategoryCounts(i) & If(i < Math.Min(.CategoryCount, 20), StringTable.GetString(191313), "")
                            Next
                            ' Above 20 categories, counts from 21 on are not listed; a closing
                            ' string is added instead. With CategoryCount 25, items 11 to 20 are
                            ' listed and then that string.
                            If .CategoryCount > Math.Min(.CategoryCount, 20) Then tmp1 = tmp1 & StringTable.GetString(1288343)

                            ' A blank line separates the category lines from the table rows above.
                            ReportPrinter.WriteBlankLine(_reportDocument) : ReportPrinter.WriteCells(temp, 0, _reportDocument) : If tmp1 <> "" Then ReportPrinter.WriteCells(tmp1, 0, _reportDocument)

                        End If

                    Case CountingHelpers.ColumnIndex.Summary2

                        ' Summary2 rows hold only cell 1, Count, RunCount and one probability with
                        ' its mark, five cells in all.
                        _cellBuffer(1) = tmp1 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(8), 0, _cellBuffer(9), 0, _reportDocument) : _cellBuffer(1) = TeX1 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(10), 0, _cellBuffer(11), 0, _reportDocument) : _cellBuffer(1) = TeX2 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(12), 0, _cellBuffer(13), 0, _reportDocument)

                    Case CountingHelpers.ColumnIndex.Note, CountingHelpers.ColumnIndex.Footer

                        ' Note and Footer rows hold cell 1, Count, RunCount, Percent, Mean and one
                        ' probability with its mark, seven cells matching their header.
                        _cellBuffer(1) = tmp1 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(6), 0, _cellBuffer(7), 0, _cellBuffer(8), 0, _cellBuffer(9), 0, _reportDocument) : _cellBuffer(1) = TeX1 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(6), 0, _cellBuffer(7), 0, _cellBuffer(10), 0, _cellBuffer(11), 0, _reportDocument) : _cellBuffer(1) = TeX2 : ReportPrinter.WriteRow(_cellBuffer(1), 0, _cellBuffer(4), 0, _cellBuffer(5), 0, _cellBuffer(6), 0, _cellBuffer(7), 0, _cellBuffer(12), 0, _cellBuffer(13), 0, _reportDocument)

                End Select

            End If

        End With

        ' This runs after either note branch and after the table, but not after the early return
        ' for an empty group.
        ReportPrinter.WriteSectionBreaks(_reportDocument)

    End Sub

End Class
End Namespace
