' Writes one table section of a report for look vv into the shared _report, through the
' ReportPrinter calls. When [Variant] is 0 it writes a header block and then one row for each
' sample index from 1 to _sampleCount. The row values come from the spending arrays on
' _looks(vv).BFE or _looks(vv).BFH, chosen by GSDesign, TestDirection and boundaryKind. Any other
' [Variant] writes a short fixed notice instead. The ByRef last counter holds the rows written
' since the header was last printed, and a zero value makes the loop print the header again.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS
 
    '==============================================================================================================================
    '==============================================================================================================================
    Private Sub BuildReportRows(ByVal boundaryKind As Integer, ByVal vv As Integer, ByRef last As Integer)
        ' LM goes to ApplyRulerPreset together with the preset values, and then to ApplyTabStops,
        ' which sets the tab stops for the rows that follow.
        Dim LM As ReportTypes.RulerType
        Dim LMval() As Double
        Dim i, k As Integer
        Dim t1(), t2(), wcap2(), wcap3() As String
        Dim tsrh As Double
        Dim tsml As Double
        Dim speclim As Integer

        ' Only variant 0 produces the per-sample table; any other value takes the short notice
        ' branch at the bottom.
        If [Variant] = 0 Then
            ' k stays 0 until the first header is written, so the header is printed on the first
            ' pass even if last came in non-zero.
            k = 0
            ' Output width grows with the sample count, for example 14 + 5 = 19 for five samples.
            ReportSettings.PageLayout.OutputWidth = 14 + _sampleCount
            ' Resetting last here also forces the header block on the first iteration.
            last = 0
            ' Only element 0 of BE.LoSpentCum is set here; the row loop below reads its arrays
            ' from index 1 upward.
            _looks(vv).BE.LoSpentCum(0) = 0.0#
            _report.FirstSectionTitle = 1
            ' Each row indexes the per-look arrays at i, so they need an upper bound of at least
            ' _sampleCount.
            For i = 1 To _sampleCount
                ' The header is reprinted whenever last is 0, which happens at the start and again
                ' after the page-limit check below resets it.
                If last = 0 Or k = 0 Then
                    k = 1
                    _report.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_report)
                    ' Of these two, only tsml feeds the ruler preset, where it fills five of the
                    ' ten slots.
                    tsrh = 4.0# / 5.0#
                    tsml = 1.1#
                    ' Ten preset values: slot 0 is the minimum, slots 3 through 7 all take tsml
                    ' (1.1), and slots 8 and 9 take 0.01.
                    Dim rscales(0 To 9) As Double
                    rscales(0) = 0.0#  'min
                    rscales(1) = 0.5#
                    rscales(2) = 1.4#
                    rscales(3) = tsml
                    rscales(4) = tsml
                    rscales(5) = tsml
                    rscales(6) = tsml
                    rscales(7) = tsml
                    rscales(8) = 0.01#
                    rscales(9) = 0.01#
                    ' Arrays are reference types, so LMval and rscales are the same array here,
                    ' not a copy.
                    LMval = rscales
                    ReportPrinter.ApplyRulerPreset(0, LMval, LM)
                    ReportPrinter.ApplyTabStops(LM, _report)
                    ReportPrinter.ApplyFormatting(_report, 1, 1)
                    ' Each boundaryKind from 0 to 3 has its own title string with vv appended; any
                    ' other value writes no section title.
                    Select Case boundaryKind
                        Case 0
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1325370) & vv.ToString, 0, _report)
                        Case 1
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1325443) & vv.ToString, 0, _report)
                        Case 2
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1325538) & vv.ToString, 0, _report)
                        Case 3
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1325633) & vv.ToString, 0, _report)
                    End Select
                    ReportPrinter.ApplyFormatting(_report, 0, 0)
                    ' The boundary value is formatted with PowerFormat, the same format used for
                    ' the spending columns.
                    ReportPrinter.WriteCells(StringTable.GetString(1325756) & ValueFormatter.FormatValue(Boundary, PowerFormat), 0, _report)
                    ' Names are read from _looks(0), not _looks(vv). Kinds 0 and 1 show the BFE
                    ' name, kind 2 the BFH name, and kind 3 shows both on two lines.
                    Select Case boundaryKind
                        Case 0
                            ReportPrinter.WriteCells(StringTable.GetString(1325807) & _looks(0).BFE.Name, 0, _report)
                        Case 1
                            ReportPrinter.WriteCells(StringTable.GetString(1325872) & _looks(0).BFE.Name, 0, _report)
                        Case 2
                            ReportPrinter.WriteCells(StringTable.GetString(1325941) & _looks(0).BFH.Name, 0, _report)
                        Case 3
                            ReportPrinter.WriteCells(StringTable.GetString(1325872) & _looks(0).BFE.Name, 0, _report)
                            ReportPrinter.WriteCells(StringTable.GetString(1325941) & _looks(0).BFH.Name, 0, _report)
                    End Select
                    ReportPrinter.ApplyFormatting(_report, 1, 1)
                    ' Each header array holds 13 entries, but WriteRow below takes only indices 0
                    ' through 6, one for each data column.
                    t1 = {StringTable.GetString(553478), StringTable.GetString(340985), StringTable.GetString(915714), StringTable.GetString(915714), StringTable.GetString(1326010), StringTable.GetString(915714), StringTable.GetString(915714), "", "", "", "", "", ""}
                    t2 = {StringTable.GetString(553478), StringTable.GetString(340985), StringTable.GetString(915714), StringTable.GetString(915714), StringTable.GetString(1326031), StringTable.GetString(423224), StringTable.GetString(802546), "", "", "", "", "", ""}
                    wcap2 = {StringTable.GetString(553478), StringTable.GetString(191267), StringTable.GetString(339736), StringTable.GetString(802546), StringTable.GetString(1326052), StringTable.GetString(339736), StringTable.GetString(423224), "", "", "", "", "", ""}
                    wcap3 = {StringTable.GetString(191256), StringTable.GetString(1324249), StringTable.GetString(1326073), StringTable.GetString(339736), StringTable.GetString(1326094), StringTable.GetString(1326073), StringTable.GetString(339736), "", "", "", "", "", ""}
                    ReportPrinter.WriteBlankLine(_report)

                    ' Designs 2, 3, 5, 6, 8 and 9 get an extra first header row from t1. All other
                    ' designs get three header rows.
                    Select Case _looks(0).GSDesign
                        Case 2, 3, 5, 6, 8, 9
                            ReportPrinter.WriteRow(t1(0), 0, t1(1), 0, t1(2), 0, t1(3), 0, t1(4), 0, t1(5), 0, t1(6), 0, _report)
                    End Select
                    ReportPrinter.WriteRow(t2(0), 0, t2(1), 0, t2(2), 0, t2(3), 0, t2(4), 0, t2(5), 0, t2(6), 0, _report)
                    ReportPrinter.WriteRow(wcap2(0), 0, wcap2(1), 0, wcap2(2), 0, wcap2(3), 0, wcap2(4), 0, wcap2(5), 0, wcap2(6), 0, _report)
                    ReportPrinter.WriteRow(wcap3(0), 0, wcap3(1), 0, wcap3(2), 0, wcap3(3), 0, wcap3(4), 0, wcap3(5), 0, wcap3(6), 0, _report)
                    ReportPrinter.ApplyFormatting(_report, 0, 0)
                End If

                ' A fresh 11-slot array for each row; slots 1 through 6 that no branch below fills
                ' stay Nothing when the row is written.
                _rowValues = New Object(10) {}
                _rowValues(0) = i.ToString
                ' Rows past look vv get a suffix string. For example, with vv = 2 and five
                ' samples, rows 3, 4 and 5 are marked.
                If i > vv Then
                    _rowValues(0) &= StringTable.GetString(1082579)
                End If

                ' Column 0 is already set; this selection fills columns 1 through 6 for the design
                ' in _looks(0).GSDesign.
                Select Case _looks(0).GSDesign

                    Case 1

                    Case 2

                    Case 3

                        Select Case _looks(vv).BE.TestDirection
                            Case 1
                                ' lo 
                            Case 0
                                ' hi
                        End Select

                    ' Designs 4 and 7 fill columns only when boundaryKind is 0. Direction 1 reads
                    ' the Lo arrays of BFE and direction 0 reads the Hi arrays.
                    Case 4, 7
                        Select Case _looks(vv).BE.TestDirection
                            Case 1 ' lo 
                                Select Case boundaryKind
                                    Case 0
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(vv).InfoPropsAct(i), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(vv).BFE.LoSpentInc(i), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(vv).BFE.LoSpentCum(i), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(vv).BFE.NominalLevel(i), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(vv).BFE.LoSpentPctInc(i), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(vv).BFE.LoSpentPctCum(i), PercentFormat)

                                End Select
                            Case 0 ' hi 
                                Select Case boundaryKind
                                    Case 0
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(vv).InfoPropsAct(i), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(vv).BFE.HiSpentInc(i), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(vv).BFE.HiSpentCum(i), PowerFormat)
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(vv).BFE.NominalLevel(i), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(vv).BFE.HiSpentPctInc(i), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(vv).BFE.HiSpentPctCum(i), PercentFormat)
                                End Select
                        End Select


                    ' Designs 5 and 8 use the BFE total-spending arrays whatever the boundaryKind
                    ' and direction. When FuncID is 7, the two spent columns are halved, for
                    ' example 0.05 becomes 0.025, while the percentage columns are not.
                    Case 5, 8

                        _rowValues(1) = ValueFormatter.FormatValue(_looks(vv).InfoPropsAct(i), PropsFormat)
                        If _looks(vv).BFE.FuncID = 7 Then
                            _rowValues(2) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentInc(i) / 2.0, PowerFormat)
                            _rowValues(3) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentCum(i) / 2.0, PowerFormat)
                        Else
                            _rowValues(2) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentInc(i), PowerFormat)
                            _rowValues(3) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentCum(i), PowerFormat)
                        End If
                        _rowValues(4) = ValueFormatter.FormatValue(_looks(vv).BFE.NominalLevel(i), _hypoFormat)
                        _rowValues(5) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentPctInc(i), PercentFormat)
                        _rowValues(6) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentPctCum(i), PercentFormat)

                    ' Designs 6 and 9 select by direction and then by boundaryKind. Kind 1 reads
                    ' BFE, kind 2 reads BFH, and kind 3 reads the BFE totals.
                    Case 6, 9

                        Select Case _looks(vv).BE.TestDirection
                            Case 1
                                ' lo 
                                Select Case boundaryKind
                                    Case 1
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(vv).InfoPropsAct(i), PropsFormat)
                                        ' When FuncID is not 7, the spent amounts are doubled
                                        ' before formatting, for example 0.0125 shows as 0.025.
                                        ' The percentage columns stay unscaled.
                                        If _looks(vv).BFE.FuncID = 7 Then
                                            _rowValues(2) = ValueFormatter.FormatValue(_looks(vv).BFE.LoSpentInc(i), PowerFormat)
                                            _rowValues(3) = ValueFormatter.FormatValue(_looks(vv).BFE.LoSpentCum(i), PowerFormat)
                                        Else
                                            _rowValues(2) = ValueFormatter.FormatValue(2.0 * _looks(vv).BFE.LoSpentInc(i), PowerFormat)
                                            _rowValues(3) = ValueFormatter.FormatValue(2.0 * _looks(vv).BFE.LoSpentCum(i), PowerFormat)
                                        End If
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(vv).BFE.NominalLevel(i), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(vv).BFE.LoSpentPctInc(i), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(vv).BFE.LoSpentPctCum(i), PercentFormat)

                                    ' Under direction 1, kind 2 reads the BFH Hi arrays, which is
                                    ' the side opposite to kind 1's Lo arrays; direction 0
                                    ' reverses both sides.
                                    Case 2
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(vv).InfoPropsAct(i), PropsFormat)
                                        If _looks(vv).BFH.FuncID = 7 Then
                                            _rowValues(2) = ValueFormatter.FormatValue(_looks(vv).BFH.HiSpentInc(i), PowerFormat)
                                            _rowValues(3) = ValueFormatter.FormatValue(_looks(vv).BFH.HiSpentCum(i), PowerFormat)
                                        Else
                                            _rowValues(2) = ValueFormatter.FormatValue(2.0 * _looks(vv).BFH.HiSpentInc(i), PowerFormat)
                                            _rowValues(3) = ValueFormatter.FormatValue(2.0 * _looks(vv).BFH.HiSpentCum(i), PowerFormat)
                                        End If
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(vv).BFH.NominalLevel(i), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(vv).BFH.HiSpentPctInc(i), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(vv).BFH.HiSpentPctCum(i), PercentFormat)

                                    Case 3
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(vv).InfoPropsAct(i), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentInc(i), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentCum(i), PowerFormat)
                                        ' For the totals row, column 4 shows a fixed string only
                                        ' on row 1 and is left blank on every later row.
                                        Select Case i
                                            Case 1
                                                _rowValues(4) = StringTable.GetString(921632)
                                            Case 2
                                                _rowValues(4) = ""
                                            Case Else
                                                _rowValues(4) = ""
                                        End Select

                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentPctInc(i), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentPctCum(i), PercentFormat)
                                End Select

                            ' This mirrors the direction 1 block with Lo and Hi swapped for kinds
                            ' 1 and 2. Kind 3 is the same in both directions.
                            Case 0 ' hi
                                Select Case boundaryKind
                                    Case 1
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(vv).InfoPropsAct(i), PropsFormat)
                                        If _looks(vv).BFE.FuncID = 7 Then
                                            _rowValues(2) = ValueFormatter.FormatValue(_looks(vv).BFE.HiSpentInc(i), PowerFormat)
                                            _rowValues(3) = ValueFormatter.FormatValue(_looks(vv).BFE.HiSpentCum(i), PowerFormat)
                                        Else
                                            _rowValues(2) = ValueFormatter.FormatValue(2.0 * _looks(vv).BFE.HiSpentInc(i), PowerFormat)
                                            _rowValues(3) = ValueFormatter.FormatValue(2.0 * _looks(vv).BFE.HiSpentCum(i), PowerFormat)
                                        End If
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(vv).BFE.NominalLevel(i), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(vv).BFE.HiSpentPctInc(i), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(vv).BFE.HiSpentPctCum(i), PercentFormat)
                                    ' As in kind 1, the spent values are doubled unless BFH.FuncID
                                    ' is 7. Here they come from the BFH Lo arrays.
                                    Case 2
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(vv).InfoPropsAct(i), PropsFormat)
                                        If _looks(vv).BFH.FuncID = 7 Then
                                            _rowValues(2) = ValueFormatter.FormatValue(_looks(vv).BFH.LoSpentInc(i), PowerFormat)
                                            _rowValues(3) = ValueFormatter.FormatValue(_looks(vv).BFH.LoSpentCum(i), PowerFormat)
                                        Else
                                            _rowValues(2) = ValueFormatter.FormatValue(2.0 * _looks(vv).BFH.LoSpentInc(i), PowerFormat)
                                            _rowValues(3) = ValueFormatter.FormatValue(2.0 * _looks(vv).BFH.LoSpentCum(i), PowerFormat)
                                        End If
                                        _rowValues(4) = ValueFormatter.FormatValue(_looks(vv).BFH.NominalLevel(i), _hypoFormat)
                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(vv).BFH.LoSpentPctInc(i), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(vv).BFH.LoSpentPctCum(i), PercentFormat)
                                    ' The totals come from BFE even for kind 3, the kind that
                                    ' showed both the BFE and BFH names in the header.
                                    Case 3
                                        _rowValues(1) = ValueFormatter.FormatValue(_looks(vv).InfoPropsAct(i), PropsFormat)
                                        _rowValues(2) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentInc(i), PowerFormat)
                                        _rowValues(3) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentCum(i), PowerFormat)
                                        Select Case i
                                            Case 1
                                                _rowValues(4) = StringTable.GetString(921632)
                                            Case 2
                                                _rowValues(4) = ""
                                            Case Else
                                                _rowValues(4) = ""
                                        End Select

                                        _rowValues(5) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentPctInc(i), PercentFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(_looks(vv).BFE.TotSpentPctCum(i), PercentFormat)
                                End Select
                        End Select
                End Select


                ' last counts rows since the last header; it is raised before the row is written.
                last += 1
                ' Only columns 0 through 6 are written; each value is paired with the same 0
                ' argument as in the header rows.
                ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _report)
                ' Once the current page reaches the page limit, last becomes 0, so the next
                ' iteration writes the whole header block again. k is already 1 at that point, so
                ' last alone triggers this.
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                    last = 0
                End If
            Next 'i
            ' The closing note appears only when vv < _sampleCount, which is exactly when some
            ' rows above received the suffix.
            If vv < _sampleCount Then
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.WriteCells(StringTable.GetString(1326115), 0, _report)
            End If

        Else

            ' The notice branch writes a narrow block with a title and two fixed lines. last is
            ' set to 0, so the caller sees no data rows.
            speclim = 0
            ' The output width is fixed at 6 here instead of depending on the sample count.
            ReportSettings.PageLayout.OutputWidth = 6
            last = 0
            _report.FirstSectionTitle = 1

            speclim = 1
            ' The title block uses the same ruler as the table branch.
            _report.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_report)

            ReportPrinter.ApplyFormatting(_report, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(786870), 0, _report)
            ReportPrinter.WriteBlankLine(_report)
            ReportPrinter.ApplyFormatting(_report, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(1326138), 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1326348), 0, _report)

        End If

        ' Both branches end here, so the section breaks follow either the table or the notice.
        ReportPrinter.WriteSectionBreaks(_report)

    End Sub

    '==============================================================================================================================
    '==============================================================================================================================

End Class
End Namespace
