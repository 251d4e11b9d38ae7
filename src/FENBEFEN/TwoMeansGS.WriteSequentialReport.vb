' Prints a table of spending values for one group sequential look, one row per planned look, or a
' short fixed summary page when [Variant] is nonzero. The caller passes GSWrite (0 to 3), which
' picks the title, the labels and which boundary arrays are read. It also passes GSNum, the index
' into _looks whose arrays supply the numbers, and a ByRef row counter i. Output goes through
' ReportPrinter in a fixed order: title block, ruler and tab stops, section title, description
' lines, column headers, then data rows. Design and labels come from _looks(0), while the numbers
' and test direction come from _looks(GSNum). Both branches finish with section breaks.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

    Private Sub WriteSequentialReport(ByVal GSWrite As Integer, ByVal GSNum As Integer, ByRef i As Integer)
        'Writes the group sequential boundary table, one row per look.

        Dim Ruler As ReportTypes.RulerType
        ' Zero until the first header block has been printed, then one; together with i it decides
        ' when the loop prints a header block.
        Dim temp_row As Integer
        Dim j As Integer
        ' Ten values handed to ApplyRulerPreset to build the ruler for the data table.
        Dim MeanProps() As Double
        ' Each header line holds thirteen entries, but only indexes 0 through 6 are printed,
        ' matching the seven columns of each data row.
        Dim HeadLine1() As String
        Dim HeadLine2() As String
        Dim HeadLine3() As String
        Dim HeadLine4() As String

        Dim LoAlpha As Double
        Dim HiAlpha As Double
        Dim summary_row As Integer

        ' A zero [Variant] produces the full per-look table; any other value takes the Else branch
        ' and prints only the short summary page.
        If [Variant] = 0 Then

            temp_row = 0
            ' The width grows with the number of planned looks, so five looks give a width of 19.
            ReportSettings.PageLayout.OutputWidth = 14 + _sampleCount
            ' i is ByRef, so the caller sees how many rows have been written since the last header
            ' block. Resetting it here makes the first pass through the loop print a header.
            i = 0
            ' Only index 0 of this look's cumulative lower array is cleared here, and the loop
            ' reads indexes 1 through _sampleCount. Every per-look array read below therefore
            ' needs an upper bound of at least _sampleCount, or an IndexOutOfRangeException is
            ' raised.
            _looks(GSNum).BE.LoSpentCum(0) = 0
            ' Marks the next section title as the first one before WriteTitleBlock and
            ' WriteSectionTitle run.
            _report.FirstSectionTitle = 1

            ' One pass per planned look. Row j reads element j of the arrays in _looks(GSNum),
            ' whatever value GSNum has.
            For j = 1 To _sampleCount
                ' After the first block, temp_row stays 1, so the header is reprinted only when i
                ' has been reset to 0 by the page-limit check at the bottom of the loop. With a
                ' page limit that is never reached, five looks give one header block and five
                ' rows.
                If i = 0 Or temp_row = 0 Then

                    temp_row = 1
                    ' The title ruler must be set before WriteTitleBlock, which prints using
                    ' _report.
                    _report.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_report)

                    LoAlpha = 0.8
                    HiAlpha = 1.1

                    ' Indexes 3 through 7 all take HiAlpha's value of 1.1, and the last two take
                    ' 0.01. Preset 0 and these values must stay in this order, since
                    ' ApplyRulerPreset fills Ruler from them before the tab stops are applied.
                    ReDim MeanProps(9)
                    MeanProps(0) = 0
                    MeanProps(1) = 0.5
                    MeanProps(2) = 1.4
                    MeanProps(3) = HiAlpha
                    MeanProps(4) = HiAlpha
                    MeanProps(5) = HiAlpha
                    MeanProps(6) = HiAlpha
                    MeanProps(7) = HiAlpha
                    MeanProps(8) = 0.01
                    MeanProps(9) = 0.01

                    ' Ruler is filled by the preset call and then copied into the report's tab
                    ' stops. Reversing these two calls would apply an unset ruler.
                    ReportPrinter.ApplyRulerPreset(0, MeanProps, Ruler)
                    ReportPrinter.ApplyTabStops(Ruler, _report)
                    ' Formatting mode 1,1 covers the section title. The report returns to 0,0 for
                    ' the description lines, switches back to 1,1 for the header lines, and
                    ' returns to 0,0 again before the data rows.
                    ReportPrinter.ApplyFormatting(_report, 1, 1)

                    ' The title prefix depends on GSWrite, and GSNum is appended as text. A
                    ' GSWrite outside 0 to 3 prints no section title at all.
                    Select Case GSWrite
                        Case 0
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1326475) & GSNum.ToString(), 0, _report)
                        Case 1
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1326524) & GSNum.ToString(), 0, _report)
                        Case 2
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1326621) & GSNum.ToString(), 0, _report)
                        Case 3
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1326718) & GSNum.ToString(), 0, _report)
                    End Select

                    ReportPrinter.ApplyFormatting(_report, 0, 0)
                    ' The baseline value is formatted with PowerFormat and printed after its label
                    ' on a line of its own.
                    ReportPrinter.WriteCells(StringTable.GetString(1326825) & ValueFormatter.FormatValue(_baseline, PowerFormat), 0, _report)

                    ' The names come from _looks(0), not _looks(GSNum). GSWrite 0 and 1 name the
                    ' BE set with different labels, 2 names the BH set, and 3 prints both lines
                    ' with the same labels used by 1 and 2.
                    Select Case GSWrite
                        Case 0
                            ReportPrinter.WriteCells(StringTable.GetString(1326878) & _looks(0).BE.Name, 0, _report)
                        Case 1
                            ReportPrinter.WriteCells(StringTable.GetString(1326917) & _looks(0).BE.Name, 0, _report)
                        Case 2
                            ReportPrinter.WriteCells(StringTable.GetString(1326986) & _looks(0).BH.Name, 0, _report)
                        Case 3
                            ReportPrinter.WriteCells(StringTable.GetString(1326917) & _looks(0).BE.Name, 0, _report)
                            ReportPrinter.WriteCells(StringTable.GetString(1326986) & _looks(0).BH.Name, 0, _report)
                    End Select

                    ReportPrinter.ApplyFormatting(_report, 1, 1)

                    ' The four header lines are rebuilt each time a header block is printed. The
                    ' first line is printed only for some designs, so the column heading can take
                    ' either three or four lines.
                    HeadLine1 = New String() {StringTable.GetString(553478), StringTable.GetString(340985), StringTable.GetString(340985), StringTable.GetString(340985), StringTable.GetString(1326010), StringTable.GetString(340985), StringTable.GetString(915714), "", "", "", "", "", ""}
                    HeadLine2 = New String() {StringTable.GetString(553478), StringTable.GetString(340985), StringTable.GetString(340985), StringTable.GetString(340985), StringTable.GetString(1326031), StringTable.GetString(1327055), StringTable.GetString(1327078), "", "", "", "", "", ""}
                    HeadLine3 = New String() {StringTable.GetString(553478), StringTable.GetString(191267), StringTable.GetString(191290), StringTable.GetString(1327078), StringTable.GetString(1326052), StringTable.GetString(191290), StringTable.GetString(1327055), "", "", "", "", "", ""}
                    HeadLine4 = New String() {StringTable.GetString(191256), StringTable.GetString(1324249), StringTable.GetString(1327101), StringTable.GetString(191290), StringTable.GetString(1327124), StringTable.GetString(1327101), StringTable.GetString(191290), "", "", "", "", "", ""}

                    ReportPrinter.WriteBlankLine(_report)

                    ' Designs 2, 3, 5, 6, 8 and 9 get the extra top header line. Designs 1, 4 and
                    ' 7 start with the second line.
                    Select Case _looks(0).GSDesign
                        Case 2, 3, 5, 6, 8, 9
                            ReportPrinter.WriteRow(HeadLine1(0), 0, HeadLine1(1), 0, HeadLine1(2), 0, HeadLine1(3), 0, HeadLine1(4), 0, HeadLine1(5), 0, HeadLine1(6), 0, _report)
                    End Select
                    ' WriteRow takes seven text cells, each followed by a 0 argument, and then the
                    ' report.
                    ReportPrinter.WriteRow(HeadLine2(0), 0, HeadLine2(1), 0, HeadLine2(2), 0, HeadLine2(3), 0, HeadLine2(4), 0, HeadLine2(5), 0, HeadLine2(6), 0, _report)
                    ReportPrinter.WriteRow(HeadLine3(0), 0, HeadLine3(1), 0, HeadLine3(2), 0, HeadLine3(3), 0, HeadLine3(4), 0, HeadLine3(5), 0, HeadLine3(6), 0, _report)
                    ReportPrinter.WriteRow(HeadLine4(0), 0, HeadLine4(1), 0, HeadLine4(2), 0, HeadLine4(3), 0, HeadLine4(4), 0, HeadLine4(5), 0, HeadLine4(6), 0, _report)

                    ReportPrinter.ApplyFormatting(_report, 0, 0)
                End If

                ' ReDim without Preserve gives a fresh array of eleven Nothing entries on each
                ' pass. Any cell that the design and direction cases below do not fill stays
                ' Nothing for this row, and only indexes 0 through 6 are printed.
                ReDim _rowValues(10)
                _rowValues(0) = j.ToString()

                ' Looks numbered past GSNum get a suffix on their label. With GSNum 3 and five
                ' looks, rows 4 and 5 are marked, and the note after the loop is printed.
                If j > GSNum Then
                    _rowValues(0) = _rowValues(0) & StringTable.GetString(1082579)
                End If

                ' The design is read from _looks(0), while the values and TestDirection come from
                ' _looks(GSNum). Designs outside 1 to 9 leave cells 1 to 6 as Nothing.
                Select Case _looks(0).GSDesign
                    ' Design 1 always reads the BE lower arrays, whatever GSWrite or the test
                    ' direction is.
                    Case 1
                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentInc(j), PowerFormat)
                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentCum(j), PowerFormat)
                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BE.NominalLevel(j), _hypoFormat)
                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentPctInc(j), PercentFormat)
                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentPctCum(j), PercentFormat)
                    ' Designs 2, 5 and 8 read the BE total arrays and ignore GSWrite and
                    ' direction.
                    Case 2
                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentInc(j), PowerFormat)
                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentCum(j), PowerFormat)
                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BE.NominalLevel(j), _hypoFormat)
                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctInc(j), PercentFormat)
                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctCum(j), PercentFormat)
                    ' Design 3 branches on direction and then on GSWrite. GSWrite 0 and any
                    ' TestDirection other than 0 or 1 match no case here, so cells 1 to 6 stay
                    ' Nothing.
                    Case 3
                        ' Direction 1 pairs the BE upper arrays with the BH lower arrays.
                        ' Direction 0, further down, pairs BE lower with BH upper.
                        Select Case _looks(GSNum).BE.TestDirection
                            Case 1
                                'One-Tailed Upper test
                                Select Case GSWrite
                                    ' GSWrite 1 shows the BE set on its upper side, with its
                                    ' nominal level in column 4.
                                    Case 1
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentCum(j), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BE.NominalLevel(j), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentPctCum(j), PercentFormat)
                                    ' GSWrite 2 shows the BH set on the side opposite to the BE
                                    ' set, and its nominal level comes from BH.
                                    Case 2
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BH.LoSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BH.LoSpentCum(j), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BH.NominalLevel(j), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BH.LoSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BH.LoSpentPctCum(j), PercentFormat)
                                    ' GSWrite 3 shows the BE total arrays. Column 4 carries a
                                    ' fixed text only on the first row, and it is empty from row 2
                                    ' onward instead of holding a nominal level.
                                    Case 3
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentCum(j), PowerFormat)
                                        ' For example, with three looks column 4 reads the fixed
                                        ' text, then empty, then empty.
                                        Select Case j
                                            Case 1
                                                _rowValues(4) = StringTable.GetString(921632)
                                            Case 2
                                                _rowValues(4) = ""
                                            Case Else
                                                _rowValues(4) = ""
                                        End Select
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctCum(j), PercentFormat)
                                End Select
                            ' Same layout as the upper case, with sides swapped: BE lower for
                            ' GSWrite 1 and BH upper for GSWrite 2.
                            Case 0
                                'Lower Tailed Test
                                Select Case GSWrite
                                    ' Column 4 always comes from BE.NominalLevel here, just as in
                                    ' the upper case.
                                    Case 1
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentCum(j), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BE.NominalLevel(j), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentPctCum(j), PercentFormat)
                                    ' This reads BH.HiSpent arrays, the mirror of the BH.LoSpent
                                    ' arrays used when TestDirection is 1.
                                    Case 2
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BH.HiSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BH.HiSpentCum(j), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BH.NominalLevel(j), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BH.HiSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BH.HiSpentPctCum(j), PercentFormat)
                                    ' This branch is identical to GSWrite 3 in the upper case,
                                    ' because the total arrays do not depend on direction.
                                    Case 3
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentCum(j), PowerFormat)
                                        Select Case j
                                            Case 1
                                                _rowValues(4) = StringTable.GetString(921632)
                                            Case 2
                                                _rowValues(4) = ""
                                            Case Else
                                                _rowValues(4) = ""
                                        End Select
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctCum(j), PercentFormat)
                                End Select
                        End Select
                    ' Designs 4 and 7 fill cells only for GSWrite 0. With any other GSWrite, cells
                    ' 1 to 6 stay Nothing and the row shows only the look number.
                    Case 4, 7
                        ' Direction 1 reads the BE upper arrays and direction 0 reads the BE lower
                        ' arrays. There is no BH branch for these designs.
                        Select Case _looks(GSNum).BE.TestDirection
                            Case 1
                                'One-Tailed Upper test
                                Select Case GSWrite
                                    Case 0
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentCum(j), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BE.NominalLevel(j), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentPctCum(j), PercentFormat)
                                End Select
                            Case 0
                                'Lower Tailed Test
                                Select Case GSWrite
                                    Case 0
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentCum(j), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BE.NominalLevel(j), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentPctCum(j), PercentFormat)
                                End Select
                        End Select
                    ' The columns are the same as design 2, taken from the BE total arrays for
                    ' every GSWrite.
                    Case 5, 8
                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentInc(j), PowerFormat)
                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentCum(j), PowerFormat)
                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BE.NominalLevel(j), _hypoFormat)
                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctInc(j), PercentFormat)
                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctCum(j), PercentFormat)
                    ' Designs 6 and 9 follow exactly the same branch structure as design 3,
                    ' including the fixed column 4 text on the first row for GSWrite 3.
                    Case 6, 9
                        Select Case _looks(GSNum).BE.TestDirection
                            Case 1
                                'One-Tailed Upper test
                                Select Case GSWrite
                                    Case 1
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentCum(j), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BE.NominalLevel(j), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.HiSpentPctCum(j), PercentFormat)
                                    Case 2
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BH.LoSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BH.LoSpentCum(j), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BH.NominalLevel(j), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BH.LoSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BH.LoSpentPctCum(j), PercentFormat)
                                    Case 3
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentCum(j), PowerFormat)
                                        Select Case j
                                            Case 1
                                                _rowValues(4) = StringTable.GetString(921632)
                                            Case 2
                                                _rowValues(4) = ""
                                            Case Else
                                                _rowValues(4) = ""
                                        End Select
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctCum(j), PercentFormat)
                                End Select
                            Case 0
                                'Lower Tailed Test
                                Select Case GSWrite
                                    Case 1
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentCum(j), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BE.NominalLevel(j), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.LoSpentPctCum(j), PercentFormat)
                                    Case 2
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BH.HiSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BH.HiSpentCum(j), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(GSNum).BH.NominalLevel(j), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BH.HiSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BH.HiSpentPctCum(j), PercentFormat)
                                    Case 3
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(GSNum).InfoPropsAct(j), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentInc(j), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentCum(j), PowerFormat)
                                        Select Case j
                                            Case 1
                                                _rowValues(4) = StringTable.GetString(921632)
                                            Case 2
                                                _rowValues(4) = ""
                                            Case Else
                                                _rowValues(4) = ""
                                        End Select
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctInc(j), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(GSNum).BE.TotSpentPctCum(j), PercentFormat)
                                End Select
                        End Select
                End Select

                ' i counts the rows written since the last header block, and the caller keeps the
                ' final count through ByRef.
                i = i + 1
                ' The look label and the six value cells go out as one seven-column row, matching
                ' the header lines.
                ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _report)

                ' Once the printer's page counter reaches the limit, i is set to 0, so the next
                ' pass reprints the title block and the column headers. This check runs after the
                ' row is written, so the row that triggers it stays under the old header.
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                    i = 0
                End If
            Next j

            ' The note is printed only when some rows carry the suffix, that is, when GSNum is
            ' smaller than the number of planned looks.
            If GSNum < _sampleCount Then
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.WriteCells(StringTable.GetString(1326115), 0, _report)
            End If
        Else
            ' The summary branch resets the same layout state as the table branch (width, i and
            ' first-title flag) but prints no rows, so i returns to the caller as 0.
            summary_row = 0
            ' The fixed width of 6 does not depend on the number of looks, unlike the table
            ' branch.
            ReportSettings.PageLayout.OutputWidth = 6
            i = 0
            _report.FirstSectionTitle = 1
            summary_row = 1
            _report.TitleRuler = _rulers(1)
            ' The order matches the table branch: title ruler, then title block, then section
            ' title under formatting mode 1,1.
            ReportPrinter.WriteTitleBlock(_report)
            ReportPrinter.ApplyFormatting(_report, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(786841), 0, _report)
            ReportPrinter.WriteBlankLine(_report)
            ReportPrinter.ApplyFormatting(_report, 0, 0)
            ' Two fixed text lines are printed under formatting mode 0,0 and are the only body of
            ' the summary page.
            ReportPrinter.WriteCells(StringTable.GetString(1327145), 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1326348), 0, _report)
        End If

        ' Both branches reach this call, so every report written here ends with its section
        ' breaks.
        ReportPrinter.WriteSectionBreaks(_report)
    End Sub
End Class
End Namespace
