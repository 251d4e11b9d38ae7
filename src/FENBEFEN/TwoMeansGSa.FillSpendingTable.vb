' Prints the spending table for one look as a report section: a heading block, then one row per
' section index from 1 to _sectionCount2, then an optional note and the section breaks. The single
' method reads arrays from _looks(II). GSDesign, TestDirection and OneOrTwo decide which boundary
' object (BE or BH) and which array family (Lo, Hi or Tot) feed the columns. Each row is formatted
' into the shared _rowValues buffer and handed to ReportPrinter. The ByRef counter i and the page
' limit check together decide when the heading block is written again.
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

    ''' <summary>
    ''' OneOrTwo chooses the section title and the name lines, and for designs 3, 4 and 6 it also
    ''' chooses the data source; the code handles only the values 0 to 3. II indexes _looks and also
    ''' decides which rows get a suffix. i is reset on entry and counts rows since the last heading
    ''' block. On return it holds that count, or 0 if the last row reached the page limit.
    ''' </summary>
    Private Sub FillSpendingTable(ByVal OneOrTwo As Integer, ByVal II As Integer, ByRef i As Integer)

        Dim r As Integer

        ' Passed to ApplyRulerPreset together with FMater and then to ApplyTabStops; each heading
        ' block makes the two calls in that order.
        Dim Form51DF As Reporting.ReportTypes.RulerType
        Dim FMater() As Double
        ' FSw, Cc and Cd are the three column heading lines. Each holds 13 entries, but only
        ' indexes 0 to 6 are printed, which matches the seven cells of a data row.
        Dim FSw() As String
        Dim Cc() As String
        Dim Cd() As String
        Dim LoBarOffSet As Double
        Dim HiBarOffSet As Double

        ' r becomes 1 after the first heading block; from then on only a reset of i brings the
        ' block back.
        r = 0
        ' Whatever value the caller passed in is discarded, so the first pass always writes the
        ' heading block.
        i = 0

        ' Zeroes entry 0 of BE's cumulative low-side array for this look. The rows below read only
        ' entries 1 and up, so entry 0 is not printed here, but the change persists in _looks
        ' after the call.
        _looks(II).BE.LoSpentCum(0) = 0
        _report.FirstSectionTitle = 1
        ' j is both the row number and the index into every array read below. With _sectionCount2
        ' = 4, rows use indexes 1 to 4, so each array needs entries up to index 4. If
        ' _sectionCount2 is below 1, no heading block and no rows are written.
        For j As Integer = 1 To _sectionCount2
            ' True on the first pass, and again whenever the page check at the bottom of the loop
            ' has set i to 0. In that case the full block of title, alpha line, names and column
            ' heads is written before the next row.
            If (i = 0) Or (r = 0) Then
                r = 1
                ' The title block uses _rulers(1), while the table body uses the ruler built from
                ' FMater just below.
                _report.TitleRuler = _rulers(1)
                Reporting.ReportPrinter.WriteTitleBlock(_report)
                LoBarOffSet = 0.8
                HiBarOffSet = 1.1
                ' Ten preset values: 0, 0.5 and 1.4, then HiBarOffSet (1.1) five times, then 0.01
                ' twice.
                FMater = New Double() {0, 0.5, 1.4, HiBarOffSet, HiBarOffSet, _
                                       HiBarOffSet, HiBarOffSet, _
                                       HiBarOffSet, 0.01, 0.01}
                Reporting.ReportPrinter.ApplyRulerPreset(0, FMater, Form51DF)
                Reporting.ReportPrinter.ApplyTabStops(Form51DF, _report)
                ' Formatting alternates through the block: 1, 1 for the section title, 0, 0 for
                ' the alpha and name lines, 1, 1 for the three heading lines, then 0, 0 for the
                ' data rows.
                Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
                ' An OneOrTwo value outside 0 to 3 writes no section title, and the name lines
                ' below are skipped as well.
                Select Case OneOrTwo
                    Case Is = 0
                        Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(1331651), 0, _report)
                    Case Is = 1
                        Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(1331682), 0, _report)
                    Case Is = 2
                        Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(1331755), 0, _report)
                    Case Is = 3
                        Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(1331820), 0, _report)
                End Select
                Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
                ' The alpha level uses the same _spentFormat as the incremental and cumulative
                ' spent columns.
                Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1326825) & Reporting.ValueFormatter.FormatValue(_alphaLevel, _spentFormat), 0, _report)
                ' Values 0 and 1 print BE's name, 2 prints BH's, and 3 prints both on separate
                ' lines. The names always come from _looks(0), whatever II is.
                Select Case OneOrTwo
                    Case Is = 0
                        Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1326878) & _looks(0).BE.Name, 0, _report)
                    Case Is = 1
                        Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1331907) & _looks(0).BE.Name, 0, _report)
                    Case Is = 2
                        Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1331972) & _looks(0).BH.Name, 0, _report)
                    Case Is = 3
                        Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1331907) & _looks(0).BE.Name, 0, _report)
                        Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1331972) & _looks(0).BH.Name, 0, _report)
                End Select
                Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)

                ' In the first heading line, entries 1 to 3 repeat one string, and entries 5 and 6
                ' repeat another.
                FSw = New String() {Reporting.StringTable.GetString(553478), _
                                    Reporting.StringTable.GetString(340985), _
                                    Reporting.StringTable.GetString(340985), _
                                    Reporting.StringTable.GetString(340985), _
                                    Reporting.StringTable.GetString(1326031), _
                                    Reporting.StringTable.GetString(1327055), _
                                    Reporting.StringTable.GetString(1327055), _
                                    "", "", "", "", "", ""}

                ' Cc(2) equals Cc(5) and Cc(3) equals Cc(6); the same holds in Cd. So columns 2
                ' and 5 carry identical heading stacks, as do columns 3 and 6, matching the
                ' incremental and cumulative pairs filled below.
                Cc = New String() {Reporting.StringTable.GetString(553478), _
                                   Reporting.StringTable.GetString(191267), _
                                   Reporting.StringTable.GetString(191290), _
                                   Reporting.StringTable.GetString(1327078), _
                                   Reporting.StringTable.GetString(1326052), _
                                   Reporting.StringTable.GetString(191290), _
                                   Reporting.StringTable.GetString(1327078), _
                                   "", "", "", "", "", ""}

                Cd = New String() {Reporting.StringTable.GetString(191256), _
                                   Reporting.StringTable.GetString(1324249), _
                                   Reporting.StringTable.GetString(1327101), _
                                   Reporting.StringTable.GetString(191290), _
                                   Reporting.StringTable.GetString(1327124), _
                                   Reporting.StringTable.GetString(1327101), _
                                   Reporting.StringTable.GetString(191290), _
                                   "", "", "", "", "", ""}


                ' A blank line separates the name lines from the three heading lines.
                Reporting.ReportPrinter.WriteBlankLine(_report)
                ' Each WriteRow call takes seven text cells, each followed by a 0, and then the
                ' report; data rows use the same shape.
                Reporting.ReportPrinter.WriteRow(FSw(0), 0, FSw(1), 0, FSw(2), 0, FSw(3), 0, _
                     FSw(4), 0, FSw(5), 0, FSw(6), 0, _report)

                Reporting.ReportPrinter.WriteRow(Cc(0), 0, Cc(1), 0, Cc(2), 0, Cc(3), 0, _
                     Cc(4), 0, Cc(5), 0, Cc(6), 0, _report)
                Reporting.ReportPrinter.WriteRow(Cd(0), 0, Cd(1), 0, Cd(2), 0, Cd(3), 0, _
                     Cd(4), 0, Cd(5), 0, Cd(6), 0, _report)

                Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If
            ' ReDim without Preserve gives a fresh 11-entry array on each row. If no branch below
            ' matches, columns 1 to 6 stay Nothing rather than keeping the previous row's values.
            ' Entries 7 to 10 are never set here.
            ReDim _rowValues(10)
            _rowValues(0) = j.ToString
            ' Rows after look II get a suffix on their label. With II = 2 and _sectionCount2 = 4,
            ' rows 3 and 4 are marked and rows 1 and 2 are not.
            If j > II Then
                _rowValues(0) &= Reporting.StringTable.GetString(1082579)
            End If

            ' Every branch fills columns 1 to 6 in the same order with the same formats. The
            ' information fraction uses _infoFractionFormat, incremental and cumulative spent use
            ' _spentFormat, the nominal level uses _nominalLevelFormat, and incremental and cumulative
            ' percent use _spentPercentFormat. Keep that order so values stay under the headings built from
            ' FSw, Cc and Cd.
            Select Case _looks(0).GSDesign
                ' Design 1 ignores TestDirection and OneOrTwo and always shows BE's low-side
                ' arrays.
                Case Is = 1
                    'levels specified without IU or HU
                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentInc(j), _spentFormat)
                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentCum(j), _spentFormat)
                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.NominalLevel(j), _nominalLevelFormat)
                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentPctInc(j), _spentPercentFormat)
                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentPctCum(j), _spentPercentFormat)
                ' Designs 2 and 5 both show BE's total arrays, whatever TestDirection and OneOrTwo
                ' are.
                Case Is = 2
                    'levels specified with IU or HU only
                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentInc(j), _spentFormat)
                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentCum(j), _spentFormat)
                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.NominalLevel(j), _nominalLevelFormat)
                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctInc(j), _spentPercentFormat)
                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctCum(j), _spentPercentFormat)
                ' Designs 3 and 6 have identical nested branches. OneOrTwo 0 matches no inner
                ' case, so those rows carry only the label in column 0.
                Case Is = 3
                    ' Direction 1 shows BE high-side arrays for OneOrTwo 1 and BH low-side arrays
                    ' for OneOrTwo 2. For example, with direction 1, OneOrTwo 2 and j = 2, columns
                    ' 2 to 4 come from BH.LoSpentInc(2), BH.LoSpentCum(2) and BH.NominalLevel(2).
                    ' A direction other than 0 or 1 leaves the columns unset.
                    Select Case _looks(II).BE.TestDirection
                        Case 1
                            Select Case OneOrTwo
                                Case 1
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentCum(j), _spentFormat)
                                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.NominalLevel(j), _nominalLevelFormat)
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentPctCum(j), _spentPercentFormat)
                                Case 2
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.LoSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.LoSpentCum(j), _spentFormat)
                                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.NominalLevel(j), _nominalLevelFormat)
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.LoSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.LoSpentPctCum(j), _spentPercentFormat)
                                Case 3
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentCum(j), _spentFormat)
                                    ' With OneOrTwo 3, column 4 holds a fixed string on row 1 and
                                    ' is blank on every later row instead of showing a nominal
                                    ' level. The Case 2 and Case Else arms give the same result.
                                    Select Case j
                                        Case 1
                                            _rowValues(4) = Reporting.StringTable.GetString(921632)
                                        Case 2
                                            _rowValues(4) = ""
                                        Case Else
                                            _rowValues(4) = ""
                                    End Select
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctCum(j), _spentPercentFormat)
                            End Select
                        ' Mirrors the direction 1 block with Lo and Hi swapped on both boundaries:
                        ' BE low-side for OneOrTwo 1 and BH high-side for OneOrTwo 2. The OneOrTwo
                        ' 3 arm is unchanged.
                        Case 0
                            Select Case OneOrTwo
                                Case 1
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentCum(j), _spentFormat)
                                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.NominalLevel(j), _nominalLevelFormat)
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentPctCum(j), _spentPercentFormat)
                                Case 2
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.HiSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.HiSpentCum(j), _spentFormat)
                                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.NominalLevel(j), _nominalLevelFormat)
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.HiSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.HiSpentPctCum(j), _spentPercentFormat)
                                Case 3
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentCum(j), _spentFormat)
                                    Select Case j
                                        Case 1
                                            _rowValues(4) = Reporting.StringTable.GetString(921632)
                                        Case 2
                                            _rowValues(4) = ""
                                        Case Else
                                            _rowValues(4) = ""
                                    End Select
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctCum(j), _spentPercentFormat)
                            End Select
                    End Select
                ' Design 4 fills columns only when OneOrTwo is 0. It uses BE's high-side arrays
                ' for direction 1 and BE's low-side arrays for direction 0. OneOrTwo 1 to 3
                ' produce rows with only a label.
                Case Is = 4
                    Select Case _looks(II).BE.TestDirection
                        Case 1
                            Select Case OneOrTwo
                                Case 0
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentCum(j), _spentFormat)
                                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.NominalLevel(j), _nominalLevelFormat)
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentPctCum(j), _spentPercentFormat)
                            End Select
                        Case 0
                            Select Case OneOrTwo
                                Case 0
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentCum(j), _spentFormat)
                                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.NominalLevel(j), _nominalLevelFormat)
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentPctCum(j), _spentPercentFormat)
                            End Select
                    End Select
                Case Is = 5
                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentInc(j), _spentFormat)
                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentCum(j), _spentFormat)
                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.NominalLevel(j), _nominalLevelFormat)
                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctInc(j), _spentPercentFormat)
                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctCum(j), _spentPercentFormat)
                ' Same code as design 3; if one block changes, the other must change too for the
                ' two designs to keep printing alike.
                Case Is = 6
                    Select Case _looks(II).BE.TestDirection
                        Case 1
                            Select Case OneOrTwo
                                Case 1
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentCum(j), _spentFormat)
                                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.NominalLevel(j), _nominalLevelFormat)
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.HiSpentPctCum(j), _spentPercentFormat)
                                Case 2
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.LoSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.LoSpentCum(j), _spentFormat)
                                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.NominalLevel(j), _nominalLevelFormat)
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.LoSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.LoSpentPctCum(j), _spentPercentFormat)
                                Case 3
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentCum(j), _spentFormat)
                                    Select Case j
                                        Case 1
                                            _rowValues(4) = Reporting.StringTable.GetString(921632)
                                        Case 2
                                            _rowValues(4) = ""
                                        Case Else
                                            _rowValues(4) = ""
                                    End Select
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctCum(j), _spentPercentFormat)
                            End Select
                        Case 0
                            Select Case OneOrTwo
                                Case 1
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentCum(j), _spentFormat)
                                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.NominalLevel(j), _nominalLevelFormat)
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.LoSpentPctCum(j), _spentPercentFormat)
                                Case 2
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.HiSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.HiSpentCum(j), _spentFormat)
                                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.NominalLevel(j), _nominalLevelFormat)
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.HiSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BH.HiSpentPctCum(j), _spentPercentFormat)
                                Case 3
                                    _rowValues(1) = Reporting.ValueFormatter.FormatValue(_looks(II).InfoPropsAct(j), _infoFractionFormat)
                                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentInc(j), _spentFormat)
                                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentCum(j), _spentFormat)
                                    Select Case j
                                        Case 1
                                            _rowValues(4) = Reporting.StringTable.GetString(921632)
                                        Case 2
                                            _rowValues(4) = ""
                                        Case Else
                                            _rowValues(4) = ""
                                    End Select
                                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctInc(j), _spentPercentFormat)
                                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(II).BE.TotSpentPctCum(j), _spentPercentFormat)
                            End Select
                    End Select
            End Select
            ' Counted before the row is written, so i equals the number of data rows written since
            ' the last heading block.
            i += 1
            Reporting.ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _
                 _rowValues(5), 0, _rowValues(6), 0, _report)
            ' Once CurrentPage reaches PageLimit after a row, i drops to 0 and the next pass
            ' writes the heading block again. After the last row, this value is what the caller
            ' gets back through i.
            If Reporting.ReportSettings.PageLayout.CurrentPage >= Reporting.ReportSettings.PageLayout.PageLimit Then
                i = 0
            End If
        Next j

        ' The note is added only when II is below _sectionCount2, which is exactly when at least
        ' one row above carried the suffix.
        If II < _sectionCount2 Then
            Reporting.ReportPrinter.WriteBlankLine(_report)
            Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1326115), 0, _report)
        End If

        ' Section breaks are written on every call, even when the loop wrote no rows.
        Reporting.ReportPrinter.WriteSectionBreaks(_report)
    End Sub


End Class
End Namespace
