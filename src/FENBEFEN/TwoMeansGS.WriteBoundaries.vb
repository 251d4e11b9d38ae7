' Writes the boundary tables of a group-sequential report for one stage. For every delta in
' _looks(0).Del it prints a title block, then column headers whose layout depends on
' _looks(0).GSDesign, then one row per look from 1 to _sampleCount, then a footnote. Sample sizes
' and bound objects (BE, BH, BFE, BFH) come from _looks(stage), Z values from _looks(K), and the
' cell beside each bound from EvaluateCell. All output goes through ReportPrinter using rulers set
' just before each header row. As side effects it writes to _report, _rowValues and
' _looks(0).AlternativeHypo, and it hands pass back to the caller.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

#Region " Support "
    ''' <summary>
    ''' pass counts the rows written for the current delta. It is reset to 0 at the start of each
    ''' delta and raised once per look, so after the call it equals _sampleCount whenever NumDels is
    ''' at least 1; if NumDels is 0 or less the loop never runs and the caller's value is left as it
    ''' was. For example, with NumDels 2 and _sampleCount 4, pass climbs 0 to 4, drops to 0, climbs
    ''' to 4 again, and the caller sees 4.
    ''' </summary>
    Private Sub WriteBoundaries(ByVal stage As Integer, ByRef pass As Integer)
        Dim TempStr As String
        Dim i As Integer
        Dim Ic As Object
        Dim j As Integer
        Dim HeaderDone As Integer
        Dim K As Integer
        Dim Ruler As ReportTypes.RulerType
        Dim Prefix As String

        ' Nothing is written at all when stage is above _sampleCount, not even the closing
        ' section break.
        If stage <= _sampleCount Then

            ' Zeroes the index-0 entry of the stage's BE.LoSpentCum before any row is printed;
            ' this write happens even when there are no deltas to print.
            _looks(stage).BE.LoSpentCum(0) = 0.0#

            Ic = MathHelper.Min(stage, _sampleCount - 1)

            i = 0
            ' Each delta gets its own complete table: its own title block, header rows and one row
            ' per look.
            For j = 1 To _looks(0).NumDels
                HeaderDone = 0
                ' The width depends only on the number of deltas, so each pass sets the same
                ' value; for example, 3 deltas give 16.
                ReportSettings.PageLayout.OutputWidth = 13 + _looks(0).NumDels
                ' Resetting pass here, together with HeaderDone, makes the header below print
                ' again for each new delta.
                pass = 0
                _report.FirstSectionTitle = 1

                ' Rows are written for every look up to _sampleCount, not just up to stage; looks
                ' after stage still get a row, with marked sample sizes and an empty Z cell.
                For K = 1 To _sampleCount

                    ' pass is raised right after this block, so the header runs only when K is 1
                    ' within each delta.
                    If pass = 0 Or HeaderDone = 0 Then
                        HeaderDone = 1

                        _report.TitleRuler = _rulers(1)
                        ReportPrinter.WriteTitleBlock(_report)

                        ReportPrinter.ApplyFormatting(_report, 1, 1)

                        ' The section title carries the delta value. The ApplyFormatting(1, 1)
                        ' call before it and the (0, 0) call after it bracket the title's
                        ' formatting.
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1328142) &
                            CStr(_looks(stage).Del(j).Delta), 0, _report)

                        ReportPrinter.ApplyFormatting(_report, 0, 0)

                        ' InfoMaxVal is indexed by stage and formatted with _valueFormat; the
                        ' delta value is written again on a line of its own below.
                        ReportPrinter.WriteCells(StringTable.GetString(1328205) & ValueFormatter.FormatValue(_looks(stage).InfoMaxVal(stage), _valueFormat), 0, _report)

                        ReportPrinter.WriteCells(StringTable.GetString(1321639) & _looks(0).AltHypoStr, 0, _report)
                        ReportPrinter.WriteCells(StringTable.GetString(1328252) &
                            CStr(_looks(stage).Del(j).Delta), 0, _report)

                        ReportPrinter.WriteBlankLine(_report)
                        ReportPrinter.ApplyFormatting(_report, 1, 1)

                        ' Chooses the column layout by design. There is no Case Else, so any other
                        ' design value gets the title block and info lines but no column headers,
                        ' and the row Select below writes no data rows either, leaving only the
                        ' footnote.
                        Select Case _looks(0).GSDesign
                            Case 1
                                ' The leading integer (7) equals the number of tab positions that
                                ' follow, and it is followed by the same number of 0/1 flags; the
                                ' eight- and twelve-stop calls below follow the same pattern with
                                ' 9 and 13. Design 1 uses a two-line header over six columns.
                                ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 1.6, 2.3, 3.1, 4, 4.9, 6.9, 0, 1, 1, 1, 1, 1, 0)
                                ReportPrinter.ApplyTabStops(Ruler, _report)

                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(585775), 0, StringTable.GetString(183066), 0, StringTable.GetString(879567), 0, _report)
                                ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(1236333), 0, StringTable.GetString(1236338), 0, StringTable.GetString(340963), 0, StringTable.GetString(879567), 0, StringTable.GetString(351974), 0, _report)

                            Case 2, 3

                                ' Design 2 forces AlternativeHypo to 2 on the shared _looks(0).
                                ' This picks the upper-bound branch below, and the change stays
                                ' for any later code that reads it.
                                If _looks(0).GSDesign = 2 Then _looks(0).AlternativeHypo = 2
                                ' The first header row uses wide stops so that its labels span
                                ' column pairs. The ruler is then rebuilt with nine stops so the
                                ' second row lines up with the eight data columns.
                                ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.6, 2.3, 3.1, 5, 6.9, 7, 7.1, 7.2, 0, 1, 1, 1, 1, 1, 1, 0, 0)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(585775), 0, StringTable.GetString(1328267), 0, StringTable.GetString(1328312), 0, _report)

                                ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.6, 2.3, 3.1, 4.1, 5, 6, 6.9, 7, 0, 1, 1, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(1236333), 0, StringTable.GetString(1236338), 0, StringTable.GetString(340963), 0, StringTable.GetString(879567), 0, StringTable.GetString(351974), 0,
                                    StringTable.GetString(879567), 0, StringTable.GetString(351974), 0, _report)

                            Case 4
                                ' Design 4 has the same layout as designs 2 and 3, but different
                                ' group labels on the top row; Case 7 below writes this same
                                ' header.
                                ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.6, 2.3, 3.1, 5, 6.9, 7, 7.1, 7.2, 0, 1, 1, 1, 1, 1, 1, 0, 0)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(585775), 0, StringTable.GetString(1328357), 0, StringTable.GetString(1328400), 0, _report)
                                ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.6, 2.3, 3.1, 4.1, 5, 6, 6.9, 7, 0, 1, 1, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(1236333), 0, StringTable.GetString(1236338), 0, StringTable.GetString(340963), 0, StringTable.GetString(879567), 0, StringTable.GetString(351974), 0,
                                    StringTable.GetString(879567), 0, StringTable.GetString(351974), 0, _report)

                            ' Designs 5, 6, 8 and 9 use three header rows over twelve columns:
                            ' side labels, then group labels, then column names.
                            Case 5, 6

                                If _looks(0).GSDesign = 5 Then _looks(0).AlternativeHypo = 2
                                ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 1.4, 1.95, 2.55, 5.05, 7.55, 7.6, 0, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                ' The two side labels swap order with AlternativeHypo, so each
                                ' label stays above the bound side that the row code places in
                                ' those columns.
                                If _looks(0).AlternativeHypo = 2 Then
                                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(1328443), 0, StringTable.GetString(1328500), 0, _report)
                                Else
                                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(1328500), 0, StringTable.GetString(1328443), 0, _report)
                                End If

                                ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.4, 1.95, 2.55, 3.85, 5.05, 6.35, 7.55, 7.7, 0, 1, 1, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(585775), 0, StringTable.GetString(1328557), 0, StringTable.GetString(1328590), 0, StringTable.GetString(1328623), 0, StringTable.GetString(1328656), 0, _report)

                                ' Thirteen stops serve twelve columns. WriteValueRecord is used
                                ' here and for the matching data rows because they carry twelve
                                ' cells.
                                ReportPrinter.SetRulerTwelveTabStops(Ruler, 13, 0.5, 1.4, 1.95, 2.55, 3.3, 3.85, 4.5, 5.05, 5.8, 6.35, 7, 7.55, 7.7, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                ReportPrinter.WriteValueRecord(StringTable.GetString(191256), 0, StringTable.GetString(1236333), 0, StringTable.GetString(1236338), 0, StringTable.GetString(340963), 0, StringTable.GetString(1328689), 0, StringTable.GetString(799954), 0,
                                    StringTable.GetString(1328689), 0, StringTable.GetString(799954), 0, StringTable.GetString(1328689), 0, StringTable.GetString(799954), 0, StringTable.GetString(1328689), 0, StringTable.GetString(799954), 0, _report)
                            Case 7
                                ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.6, 2.3, 3.1, 5, 6.9, 7, 7.1, 7.2, 0, 1, 1, 1, 1, 1, 1, 0, 0)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(585775), 0, StringTable.GetString(1328357), 0, StringTable.GetString(1328400), 0, _report)
                                ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.6, 2.3, 3.1, 4.1, 5, 6, 6.9, 7, 0, 1, 1, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(1236333), 0, StringTable.GetString(1236338), 0, StringTable.GetString(340963), 0, StringTable.GetString(879567), 0, StringTable.GetString(351974), 0,
                                    StringTable.GetString(879567), 0, StringTable.GetString(351974), 0, _report)
                            Case 8, 9
                                If _looks(0).GSDesign = 8 Then _looks(0).AlternativeHypo = 2
                                ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 1.4, 1.95, 2.55, 5.05, 7.55, 7.6, 0, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                If _looks(0).AlternativeHypo = 2 Then
                                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(1328443), 0, StringTable.GetString(1328500), 0, _report)
                                Else
                                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(1328500), 0, StringTable.GetString(1328443), 0, _report)
                                End If

                                ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.4, 1.95, 2.55, 3.85, 5.05, 6.35, 7.55, 7.7, 0, 1, 1, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(585775), 0, StringTable.GetString(1328557), 0, StringTable.GetString(1328590), 0, StringTable.GetString(1328623), 0, StringTable.GetString(1328656), 0, _report)

                                ReportPrinter.SetRulerTwelveTabStops(Ruler, 13, 0.5, 1.4, 1.95, 2.55, 3.3, 3.85, 4.5, 5.05, 5.8, 6.35, 7, 7.55, 7.7, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(Ruler, _report)
                                ReportPrinter.WriteValueRecord(StringTable.GetString(191256), 0, StringTable.GetString(1236333), 0, StringTable.GetString(1236338), 0, StringTable.GetString(340963), 0, StringTable.GetString(1328689), 0, StringTable.GetString(799954), 0,
                                    StringTable.GetString(1328689), 0, StringTable.GetString(799954), 0, StringTable.GetString(1328689), 0, StringTable.GetString(799954), 0, StringTable.GetString(1328689), 0, StringTable.GetString(799954), 0, _report)
                        End Select
                        ' Restores normal formatting after the bold header rows, before any data
                        ' row is written.
                        ReportPrinter.ApplyFormatting(_report, 0, 0)
                    End If

                    ' Raised before the row is built, so from the second look on pass is nonzero
                    ' and the header is skipped.
                    pass = pass + 1
                    If stage = _sampleCount And K = _sampleCount And _sampleCount = _actualStages Then TempStr = StringTable.GetString(193246) Else TempStr = ""
                    ' Gives a fresh array of 21 empty slots for each row. A cell left unset, such
                    ' as Z when the sentinel check fails, then prints empty instead of the
                    ' previous row's value. Only indexes 0 to 11 are used.
                    ReDim _rowValues(20)
                    With _looks(stage)
                        ' For example, with stage 2 and _sampleCount 4, rows 1 and 2 show plain
                        ' sample sizes and a Z value, while rows 3 and 4 get the prefix string and
                        ' an empty Z.
                        If K > stage Then Prefix = StringTable.GetString(193246) Else Prefix = ""
                        _rowValues(0) = K.ToString()
                        ' N1 and N2 are read from the stage's entry and indexed by look K, both
                        ' formatted with _countFormat.
                        _rowValues(1) = Prefix & ValueFormatter.FormatValue(.N1(K), _countFormat)
                        _rowValues(2) = Prefix & ValueFormatter.FormatValue(.N2(K), _countFormat)

                        If K <= stage Then
                            ' When the stage's Z equals -1.7E+308, slot 3 stays unset and prints
                            ' empty.
                            If .Z <> -1.7E+308 Then
                                _rowValues(3) = ValueFormatter.FormatValue(_looks(K).Z, _zFormat)
                            End If
                        Else
                            _rowValues(3) = ""
                        End If
                    End With

                    ' Fills the columns with the same design switch as the header above. Both
                    ' Selects must keep the same cases and column counts, or headers and values
                    ' will not line up.
                    Select Case _looks(0).GSDesign
                        Case 1
                            With _looks(stage)
                                ' Under AlternativeHypo 2 the upper bound HiBndZ is shown,
                                ' otherwise the lower bound LoBndZ. Each bound passes through
                                ' TenToMissing before it is formatted with Pattern.
                                If _looks(0).AlternativeHypo = 2 Then
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.HiBndZ(K)), Pattern)
                                Else
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.LoBndZ(K)), Pattern)
                                End If
                                ' Every EvaluateCell call in this method gets the same arguments:
                                ' look K, stage, 0.8 and PropsFormat.
                                _rowValues(5) = EvaluateCell(K, stage, 0.8, PropsFormat)
                            End With
                            ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _report)
                        Case 2, 3
                            With _looks(stage)
                                ' Forces AlternativeHypo to 2 again for design 2 on every row, as
                                ' the header did, so the branch taken here matches the side labels
                                ' already printed.
                                If _looks(0).GSDesign = 2 Then _looks(0).AlternativeHypo = 2

                                ' The two bounds always take opposite sides: under AlternativeHypo
                                ' 2 it is BE upper with BH lower, otherwise BE lower with BH
                                ' upper.
                                If _looks(0).AlternativeHypo = 2 Then
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.HiBndZ(K)), Pattern)
                                    _rowValues(5) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(TenToMissing(.BH.LoBndZ(K)), Pattern)
                                    _rowValues(7) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                Else
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.LoBndZ(K)), Pattern)
                                    _rowValues(5) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(TenToMissing(.BH.HiBndZ(K)), Pattern)
                                    _rowValues(7) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                End If
                            End With
                            ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
                        Case 4
                            With _looks(stage)
                                ' Design 4 has the same pairing as designs 2 and 3, but the second
                                ' bound comes from BFE instead of BH.
                                If _looks(0).AlternativeHypo = 2 Then
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.HiBndZ(K)), Pattern)
                                    _rowValues(5) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(TenToMissing(.BFE.LoBndZ(K)), Pattern)
                                    _rowValues(7) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                Else
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.LoBndZ(K)), Pattern)
                                    _rowValues(5) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(TenToMissing(.BFE.HiBndZ(K)), Pattern)
                                    _rowValues(7) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                End If
                            End With
                            ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
                        Case 5, 6
                            With _looks(stage)
                                ' As in the header, design 5 forces the upper-bound branch.
                                If _looks(0).GSDesign = 5 Then _looks(0).AlternativeHypo = 2

                                ' Four bounds fill columns 4 to 11 in pairs, and the sides
                                ' alternate. Under AlternativeHypo 2 they are BE upper, BFE lower,
                                ' BH lower and BFH upper; otherwise each side flips.
                                If _looks(0).AlternativeHypo = 2 Then
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.HiBndZ(K)), Pattern)
                                    _rowValues(5) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(TenToMissing(.BFE.LoBndZ(K)), Pattern)
                                    _rowValues(7) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(8) = ValueFormatter.FormatValue(TenToMissing(.BH.LoBndZ(K)), Pattern)
                                    _rowValues(9) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(10) = ValueFormatter.FormatValue(TenToMissing(.BFH.HiBndZ(K)), Pattern)
                                    _rowValues(11) = EvaluateCell(K, stage, 0.8, PropsFormat)

                                Else
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.LoBndZ(K)), Pattern)
                                    _rowValues(5) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(TenToMissing(.BFE.HiBndZ(K)), Pattern)
                                    _rowValues(7) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(8) = ValueFormatter.FormatValue(TenToMissing(.BH.HiBndZ(K)), Pattern)
                                    _rowValues(9) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(10) = ValueFormatter.FormatValue(TenToMissing(.BFH.LoBndZ(K)), Pattern)
                                    _rowValues(11) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                End If
                            End With
                            ' Twelve label/flag pairs match the thirteen-stop ruler set in the
                            ' header.
                            ReportPrinter.WriteValueRecord(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0,
                                _rowValues(8), 0, _rowValues(9), 0, _rowValues(10), 0, _rowValues(11), 0, _report)
                        ' Design 7 fills its columns exactly as design 4 does, matching its shared
                        ' header layout.
                        Case 7
                            With _looks(stage)
                                If _looks(0).AlternativeHypo = 2 Then
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.HiBndZ(K)), Pattern)
                                    _rowValues(5) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(TenToMissing(.BFE.LoBndZ(K)), Pattern)
                                    _rowValues(7) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                Else
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.LoBndZ(K)), Pattern)
                                    _rowValues(5) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(TenToMissing(.BFE.HiBndZ(K)), Pattern)
                                    _rowValues(7) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                End If
                            End With
                            ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
                        ' Designs 8 and 9 mirror designs 5 and 6 both in the forced
                        ' AlternativeHypo and in the four-bound layout.
                        Case 8, 9
                            With _looks(stage)
                                If _looks(0).GSDesign = 8 Then _looks(0).AlternativeHypo = 2

                                If _looks(0).AlternativeHypo = 2 Then
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.HiBndZ(K)), Pattern)
                                    _rowValues(5) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(TenToMissing(.BFE.LoBndZ(K)), Pattern)
                                    _rowValues(7) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(8) = ValueFormatter.FormatValue(TenToMissing(.BH.LoBndZ(K)), Pattern)
                                    _rowValues(9) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(10) = ValueFormatter.FormatValue(TenToMissing(.BFH.HiBndZ(K)), Pattern)
                                    _rowValues(11) = EvaluateCell(K, stage, 0.8, PropsFormat)

                                Else
                                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(.BE.LoBndZ(K)), Pattern)
                                    _rowValues(5) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(6) = ValueFormatter.FormatValue(TenToMissing(.BFE.HiBndZ(K)), Pattern)
                                    _rowValues(7) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(8) = ValueFormatter.FormatValue(TenToMissing(.BH.HiBndZ(K)), Pattern)
                                    _rowValues(9) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                    _rowValues(10) = ValueFormatter.FormatValue(TenToMissing(.BFH.LoBndZ(K)), Pattern)
                                    _rowValues(11) = EvaluateCell(K, stage, 0.8, PropsFormat)
                                End If
                            End With
                            ReportPrinter.WriteValueRecord(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0,
                                _rowValues(8), 0, _rowValues(9), 0, _rowValues(10), 0, _rowValues(11), 0, _report)
                    End Select
                Next

                ' The footnote depends on how far the stage reaches. An earlier stage gets one
                ' note, and the final stage gets a different note only when _sampleCount equals
                ' _actualStages. A final stage where those differ gets no footnote.
                If stage < _sampleCount Then
                    ReportPrinter.WriteBlankLine(_report)
                    ReportPrinter.WriteCells(StringTable.GetString(1328696), 0, _report)
                ElseIf stage = _sampleCount And _sampleCount = _actualStages Then
                    ReportPrinter.WriteBlankLine(_report)
                    ReportPrinter.WriteCells(StringTable.GetString(1328882), 0, _report)
                End If
            Next

            ' Written once, after every delta's table, and only inside the stage guard.
            ReportPrinter.WriteSectionBreaks(_report)
        End If

    End Sub


#End Region

End Class
End Namespace
