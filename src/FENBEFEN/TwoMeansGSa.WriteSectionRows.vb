' Writes one table of per-look spending figures into the shared report: one row for each look from
' 1 to _sectionCount2. The figures come from the look selected by dNum, while the design code and
' the names come from look 0. A header block is written before the first row and again after any
' row that leaves the page layout at its page limit. The block holds the ruler, margins, tab
' stops, section title, power line, name lines and three column-heading rows. Each data row is
' built in the class field _rowValues according to design, tail direction and TestPart, then
' handed to ReportPrinter.WriteRow; the table ends with an optional note line and section breaks.
Option Strict Off
Option Explicit On
Imports Reporting
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

    ''' <summary>
    ''' TestPart picks the title, the name lines and, for designs 4 and 6, which set of values fills
    ''' each row; values outside 0 to 3 get no title or name line. dNum indexes the look whose
    ''' values are printed and also decides which rows get a suffix. CountLines is reset here and
    ''' returns the number of rows written since the last page-limit reset, so a caller sees 0 if
    ''' the final row reached the limit.
    ''' </summary>
    Private Sub WriteSectionRows(ByVal TestPart As Integer, ByVal dNum As Integer, ByRef CountLines As Integer)

        Dim coli As Integer
        Dim RST6 As Integer
        Dim sTitle() As String
        Dim sData() As String
        Dim sStat() As String
        Dim vVals(9) As Double
        Dim dNam As String
        Dim ui As Integer
        Dim wk As Integer
        Dim RulerType1 As ReportTypes.RulerType
        Dim aVals As Double
        Dim TitleSize As Double

        ' Both flags start at 0, so the header block is written before the first row, if any. RST6
        ' then stays 1 for the rest of the call, leaving CountLines = 0 as the only later trigger.
        CountLines = 0
        RST6 = 0

        ' Index 0 of the LoSpentCum series on the printed look's BE is zeroed before any row is
        ' built; the rows read BFE and BFH from index 1 upward.
        _looks(dNum).BE.LoSpentCum(0) = 0#
        _report.FirstSectionTitle = 1

        ' wk is both the look number shown in column 0 and the index into every per-look series,
        ' so each series read below needs entries up to _sectionCount2.
        For wk = 1 To _sectionCount2

            ' True on the first pass and after any row that hit the page limit. Example: with five
            ' looks and the limit first reached on row 3, both row 1 and row 4 are preceded by a
            ' full header block.
            If (CountLines = 0) Or (RST6 = 0) Then
                RST6 = 1
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)

                aVals = 0.8
                TitleSize = 1.1

                ' The ten values go to preset 0 in fixed slots: three margins, then five slots
                ' that all take TitleSize, then header and footer. Changing TitleSize therefore
                ' alters all five of those slots at once.
                vVals(0) = 0.0 'Upper margin
                vVals(1) = 0.5 'Lower margin
                vVals(2) = 1.4 'Left margin
                vVals(3) = TitleSize
                vVals(4) = TitleSize
                vVals(5) = TitleSize
                vVals(6) = TitleSize
                vVals(7) = TitleSize
                vVals(8) = 0.01 'Header
                vVals(9) = 0.01 'Footer

                ' The RulerType1 variable passed here is the same one handed to ApplyTabStops
                ' next, after the title ruler and title block are already written.
                ReportPrinter.ApplyRulerPreset(0, vVals, RulerType1)

                ReportPrinter.ApplyTabStops(RulerType1, _report)

                ' coli and ui are set to 1 around the section title and the three heading rows,
                ' and back to 0 for the power and name lines and for the data rows. Each group is
                ' therefore written under the matching ApplyFormatting state.
                coli = 1 : ui = 1
                ReportPrinter.ApplyFormatting(_report, coli, ui)

                '----------------------------------
                '      Write Table Titles         |
                '----------------------------------
                Select Case TestPart
                    ' Each TestPart from 0 to 3 has its own title string; any other value writes
                    ' no title, but the rest of the header still follows.
                    Case 0
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1331074), 0, _report)
                    Case 1
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1331127), 0, _report)
                    Case 2
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1331220), 0, _report)
                    Case 3
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1331305), 0, _report)
                End Select

                ui = 0 : coli = 0
                ReportPrinter.ApplyFormatting(_report, coli, ui)

                ' The power line is a fixed label followed by _powerLevel, formatted with
                ' _spentFormat, the same format used for the incremental and cumulative spent
                ' columns.
                dNam = StringTable.GetString(1325756) & ValueFormatter.FormatValue(_powerLevel, _spentFormat)
                ReportPrinter.WriteCells(dNam, 0, _report)

                ' Name lines come from look 0: parts 0 and 1 name BFE and part 2 names BFH. Part 3
                ' writes two lines, first BFE with the same label as part 1, then BFH.
                Select Case TestPart
                    Case 0
                        ReportPrinter.WriteCells(StringTable.GetString(1325807) & _looks(0).BFE.Name, 0, _report)
                    Case 1
                        ReportPrinter.WriteCells(StringTable.GetString(1331408) & _looks(0).BFE.Name, 0, _report)
                    Case 2
                        ReportPrinter.WriteCells(StringTable.GetString(1331495) & _looks(0).BFH.Name, 0, _report)
                    Case 3
                        ReportPrinter.WriteCells(StringTable.GetString(1331408) & _looks(0).BFE.Name, 0, _report)
                        ReportPrinter.WriteCells(StringTable.GetString(1331572) & _looks(0).BFH.Name, 0, _report)
                End Select

                coli = 1 : ui = 1
                ReportPrinter.ApplyFormatting(_report, coli, ui)

                ' The three heading rows are 13-element arrays, but only elements 0 to 6 are
                ' written, lining up with the seven cells of each data row. The top row repeats a
                ' label over columns 2 and 3 and over 5 and 6. The second and third rows repeat
                ' labels between columns 2 and 5 and between 3 and 6, matching the incremental and
                ' cumulative pairs below.
                sData = New String() {StringTable.GetString(553478), StringTable.GetString(340985), StringTable.GetString(915714), StringTable.GetString(915714), StringTable.GetString(1326031), StringTable.GetString(423224), StringTable.GetString(423224), "", "", "", "", "", ""}

                sStat = New String() {StringTable.GetString(553478), StringTable.GetString(191267), StringTable.GetString(339736), StringTable.GetString(802546), StringTable.GetString(1326052), StringTable.GetString(339736), StringTable.GetString(802546), "", "", "", "", "", ""}

                sTitle = New String() {StringTable.GetString(191256), StringTable.GetString(1324249), StringTable.GetString(1326073), StringTable.GetString(339736), StringTable.GetString(1326094), StringTable.GetString(1326073), StringTable.GetString(339736), "", "", "", "", "", ""}

                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.WriteRow(sData(0), 0, sData(1), 0, sData(2), 0, sData(3), 0, sData(4), 0, sData(5), 0, sData(6), 0, _report)
                ReportPrinter.WriteRow(sStat(0), 0, sStat(1), 0, sStat(2), 0, sStat(3), 0, sStat(4), 0, sStat(5), 0, sStat(6), 0, _report)
                ReportPrinter.WriteRow(sTitle(0), 0, sTitle(1), 0, sTitle(2), 0, sTitle(3), 0, sTitle(4), 0, sTitle(5), 0, sTitle(6), 0, _report)

                coli = 0 : ui = 0
                ReportPrinter.ApplyFormatting(_report, coli, ui)

            End If

            ' ReDim without Preserve gives each row a fresh array of 11 entries set to Nothing.
            ' Columns a branch does not fill therefore never carry values over from the previous
            ' row; only entries 0 to 6 are printed.
            ReDim _rowValues(10)
            _rowValues(0) = wk.ToString()
            ' Rows for looks past dNum get the suffix string appended to the look number. Example:
            ' with dNum = 3 and five looks, rows 1 to 3 print plain numbers and rows 4 and 5 carry
            ' the suffix.
            If wk > dNum Then
                _rowValues(0) = _rowValues(0) & StringTable.GetString(1082579)
            End If

            ' Designs 1 to 3, and any value not listed here, fill no columns beyond the look
            ' number.
            Select Case _looks(0).GSDesign
                Case 1
                Case 2
                Case 3
                    Select Case _looks(dNum).BE.TestDirection
                        Case 1 'Upper tailed
                        Case 0 'Lower tailed
                    End Select
                ' Design 4 fills columns only for TestPart 0; other parts print the look number
                ' alone. An upper-tailed look shows BFE's Lo series, a lower-tailed look its Hi
                ' series, and any other direction value fills nothing.
                Case 4
                    Select Case _looks(dNum).BE.TestDirection

                        Case 1 'Upper tailed

                            Select Case TestPart

                                Case 0
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(dNum).InfoPropsAct(wk), _infoFractionFormat)
                                    _rowValues(2) = ValueFormatter.FormatValue(_looks(dNum).BFE.LoSpentInc(wk), _spentFormat)
                                    _rowValues(3) = ValueFormatter.FormatValue(_looks(dNum).BFE.LoSpentCum(wk), _spentFormat)
                                    _rowValues(5) = ValueFormatter.FormatValue(_looks(dNum).BFE.LoSpentPctInc(wk), _spentPercentFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(_looks(dNum).BFE.LoSpentPctCum(wk), _spentPercentFormat)
                                    ' Column 4 is assigned after columns 5 and 6 here, but the
                                    ' index fixes its position in the row, so the order of these
                                    ' assignments has no effect.
                                    _rowValues(4) = ValueFormatter.FormatValue(_looks(dNum).BFE.NominalLevel(wk), _nominalLevelFormat)

                            End Select

                        Case 0 'Lower tailed

                            Select Case TestPart

                                Case 0

                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(dNum).InfoPropsAct(wk), _infoFractionFormat)
                                    _rowValues(2) = ValueFormatter.FormatValue(_looks(dNum).BFE.HiSpentInc(wk), _spentFormat)
                                    _rowValues(3) = ValueFormatter.FormatValue(_looks(dNum).BFE.HiSpentCum(wk), _spentFormat)
                                    _rowValues(5) = ValueFormatter.FormatValue(_looks(dNum).BFE.HiSpentPctInc(wk), _spentPercentFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(_looks(dNum).BFE.HiSpentPctCum(wk), _spentPercentFormat)
                                    _rowValues(4) = ValueFormatter.FormatValue(_looks(dNum).BFE.NominalLevel(wk), _nominalLevelFormat)

                            End Select

                    End Select
                ' Design 5 ignores both direction and TestPart and always shows BFE's Tot series,
                ' with the nominal level in column 4.
                Case 5
                    _rowValues(1) = ValueFormatter.FormatValue(_looks(dNum).InfoPropsAct(wk), _infoFractionFormat)
                    _rowValues(2) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentInc(wk), _spentFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentCum(wk), _spentFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(_looks(dNum).BFE.NominalLevel(wk), _nominalLevelFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentPctInc(wk), _spentPercentFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentPctCum(wk), _spentPercentFormat)
                ' Design 6 maps part 1 to BFE, part 2 to BFH and part 3 to BFE's Tot series; part
                ' 0 fills nothing. For BFE the upper tail reads the Lo series and the lower tail
                ' the Hi series, while for BFH it is reversed: upper reads Hi and lower reads Lo.
                Case 6
                    Select Case _looks(dNum).BE.TestDirection
                        Case 1 'Upper tailed
                            Select Case TestPart
                                Case 1
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(dNum).InfoPropsAct(wk), _infoFractionFormat)
                                    _rowValues(2) = ValueFormatter.FormatValue(_looks(dNum).BFE.LoSpentInc(wk), _spentFormat)
                                    _rowValues(3) = ValueFormatter.FormatValue(_looks(dNum).BFE.LoSpentCum(wk), _spentFormat)
                                    _rowValues(4) = ValueFormatter.FormatValue(_looks(dNum).BFE.NominalLevel(wk), _nominalLevelFormat)
                                    _rowValues(5) = ValueFormatter.FormatValue(_looks(dNum).BFE.LoSpentPctInc(wk), _spentPercentFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(_looks(dNum).BFE.LoSpentPctCum(wk), _spentPercentFormat)
                                Case 2
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(dNum).InfoPropsAct(wk), _infoFractionFormat)
                                    _rowValues(2) = ValueFormatter.FormatValue(_looks(dNum).BFH.HiSpentInc(wk), _spentFormat)
                                    _rowValues(3) = ValueFormatter.FormatValue(_looks(dNum).BFH.HiSpentCum(wk), _spentFormat)
                                    _rowValues(4) = ValueFormatter.FormatValue(_looks(dNum).BFH.NominalLevel(wk), _nominalLevelFormat)
                                    _rowValues(5) = ValueFormatter.FormatValue(_looks(dNum).BFH.HiSpentPctInc(wk), _spentPercentFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(_looks(dNum).BFH.HiSpentPctCum(wk), _spentPercentFormat)
                                Case 3
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(dNum).InfoPropsAct(wk), _infoFractionFormat)
                                    _rowValues(2) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentInc(wk), _spentFormat)
                                    _rowValues(3) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentCum(wk), _spentFormat)
                                    ' In part 3, column 4 holds a fixed string on the first row
                                    ' only; rows 2 onward leave it empty, and the Case 2 and Case
                                    ' Else branches give the same result.
                                    Select Case wk
                                        Case 1
                                            _rowValues(4) = StringTable.GetString(921632)
                                        Case 2
                                            _rowValues(4) = ""
                                        Case Else
                                            _rowValues(4) = ""
                                    End Select
                                    _rowValues(5) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentPctInc(wk), _spentPercentFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentPctCum(wk), _spentPercentFormat)
                            End Select
                        Case 0 'Lower tailed
                            Select Case TestPart
                                Case 1
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(dNum).InfoPropsAct(wk), _infoFractionFormat)
                                    _rowValues(2) = ValueFormatter.FormatValue(_looks(dNum).BFE.HiSpentInc(wk), _spentFormat)
                                    _rowValues(3) = ValueFormatter.FormatValue(_looks(dNum).BFE.HiSpentCum(wk), _spentFormat)
                                    _rowValues(4) = ValueFormatter.FormatValue(_looks(dNum).BFE.NominalLevel(wk), _nominalLevelFormat)
                                    _rowValues(5) = ValueFormatter.FormatValue(_looks(dNum).BFE.HiSpentPctInc(wk), _spentPercentFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(_looks(dNum).BFE.HiSpentPctCum(wk), _spentPercentFormat)
                                Case 2
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(dNum).InfoPropsAct(wk), _infoFractionFormat)
                                    _rowValues(2) = ValueFormatter.FormatValue(_looks(dNum).BFH.LoSpentInc(wk), _spentFormat)
                                    _rowValues(3) = ValueFormatter.FormatValue(_looks(dNum).BFH.LoSpentCum(wk), _spentFormat)
                                    _rowValues(4) = ValueFormatter.FormatValue(_looks(dNum).BFH.NominalLevel(wk), _nominalLevelFormat)
                                    _rowValues(5) = ValueFormatter.FormatValue(_looks(dNum).BFH.LoSpentPctInc(wk), _spentPercentFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(_looks(dNum).BFH.LoSpentPctCum(wk), _spentPercentFormat)
                                ' This branch matches the upper-tailed part 3 branch line for
                                ' line, so tail direction does not change part 3 output.
                                Case 3
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(dNum).InfoPropsAct(wk), _infoFractionFormat)
                                    _rowValues(2) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentInc(wk), _spentFormat)
                                    _rowValues(3) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentCum(wk), _spentFormat)
                                    Select Case wk
                                        Case 1
                                            _rowValues(4) = StringTable.GetString(921632)
                                        Case 2
                                            _rowValues(4) = ""
                                        Case Else
                                            _rowValues(4) = ""
                                    End Select
                                    _rowValues(5) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentPctInc(wk), _spentPercentFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(_looks(dNum).BFE.TotSpentPctCum(wk), _spentPercentFormat)
                            End Select
                    End Select
            End Select

            ' CountLines counts rows since the last header block. Once the page layout's
            ' CurrentPage has reached PageLimit after a row, the reset makes the next iteration
            ' write a new header block first.
            CountLines = CountLines + 1
            ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _report)
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                CountLines = 0
            End If

        Next

        ' The note line is written only when dNum is below _sectionCount2, which is exactly when
        ' some rows carry the suffix added above. When dNum equals or exceeds _sectionCount2, the
        ' table goes straight to the section breaks.
        If dNum < _sectionCount2 Then
            ReportPrinter.WriteBlankLine(_report)
            ReportPrinter.WriteCells(StringTable.GetString(1326115), 0, _report)
        End If
        ' Section breaks are written on every call, after the rows and any note line.
        ReportPrinter.WriteSectionBreaks(_report)

    End Sub

End Class
End Namespace
