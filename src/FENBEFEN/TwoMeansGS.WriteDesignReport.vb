' Writes one report table for the entry AEntry of _looks, with one row per look J from 1 to
' _sampleCount. The GSDesign code stored in _looks(0) selects both the column headings and the
' matching row layout. Each row holds the look index, an observed Z, one, two or four bound
' columns, an information proportion, and a decision text found by comparing Z with the printed
' bounds. The heading block is printed before the first row and printed again whenever
' ReportSettings.PageLayout reports that the page limit has been reached. When the table is for
' the last look and all stages are done, a summary is written after the rows.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS
    ''' <summary>
    ''' AEntry selects the _looks entry that supplies the bounds and information proportions,
    ''' through LU(NR). It also limits which rows show an observed Z and a decision. EntryNo is a
    ''' counter of rows written since the heading block was last printed. It is set to 0 on entry
    ''' and again at each page-limit hit, so on return it holds the number of rows written since the
    ''' last reset.
    ''' </summary>
    Private Sub WriteDesignReport(ByVal AEntry As Integer, ByRef EntryNo As Integer)
        Dim NR As Integer
        Dim Title As String
        Dim I As Integer
        Dim TA() As Integer
        Dim J As Integer
        Dim LU As Boundaries.LookType()
        Dim R As ReportTypes.RulerType
        Dim LoBndStr As String

        ' The width grows with the number of looks; for example, 4 looks give an output width of
        ' 14.
        ReportSettings.PageLayout.OutputWidth = 10 + _sampleCount

        EntryNo = 0
        I = 0

        ' Sets the first cumulative element of the BE member of the reported entry before any row
        ' is written; the change stays in _looks after the call.
        _looks(AEntry).BE.LoSpentCum(0) = 0
        _report.FirstSectionTitle = 1

        ReDim TA(0)
        TA(0) = 0

        For J = 1 To _sampleCount
            If EntryNo = 0 Or I = 0 Then
                I = 1

                ' The title ruler is assigned before WriteTitleBlock so that the title block is
                ' laid out with _rulers(1).
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)
                ' The section title and the column headings are each written between
                ' ApplyFormatting(_report, 1, 1) and ApplyFormatting(_report, 0, 0); the plain
                ' cells in between use the 0, 0 setting.
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1322809) & AEntry.ToString(), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
                ' The heading shows InfoMaxVal at index AEntry of the reported entry, together
                ' with the hypothesis text stored on _looks(0).
                ReportPrinter.WriteCells(StringTable.GetString(1321596) & ValueFormatter.FormatValue(_looks(AEntry).InfoMaxVal(AEntry), _valueFormat), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1321639) & _looks(0).AltHypoStr, 0, _report)
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ' This Select is repeated below for the data rows, so each heading case and its
                ' row case must keep the same column count: 5 for design 1, 6 for designs 2, 3, 4
                ' and 7, and 8 for designs 5, 6, 8 and 9. A GSDesign outside 1 to 9 gets the title
                ' lines but no column headings and no data rows, while EntryNo still counts each
                ' pass.
                Select Case _looks(0).GSDesign
                Case 1
                    ' Design 1 uses one ruler for both heading lines. The first line has four
                    ' cells, starting with a blank one, and the second has five, matching the five
                    ' data cells.
                    ReportPrinter.SetRulerSixTabStops(R, 7, 0.5, 1.8, 2.8, 3.9, 4.3, 6.35, 6.9, 0, 1, 1, 1, 0, 0, 0)
                    ReportPrinter.ApplyTabStops(R, _report)
                    ReportPrinter.WriteCells("", 0, StringTable.GetString(585775), 0, StringTable.GetString(183066), 0, StringTable.GetString(191267), 0, _report)
                    ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(340963), 0, StringTable.GetString(879567), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)
                Case 2, 3
                    ' Design 2 forces AlternativeHypo on _looks(0) to 2 and overwrites the stored
                    ' value; design 3 keeps whatever is stored. The write persists after the
                    ' method returns, and the row branch repeats it.
                    If _looks(0).GSDesign = 2 Then
                        _looks(0).AlternativeHypo = 2
                    End If
                    ReportPrinter.SetRulerSixTabStops(R, 7, 0.5, 1.7, 3.6, 4.7, 6.25, 6.35, 6.9, 0, 1, 1, 1, 1, 0, 0)
                    ReportPrinter.ApplyTabStops(R, _report)
                    ReportPrinter.WriteCells("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1322876), 0, StringTable.GetString(191267), 0, _report)
                    ' The second ruler has more stops than the first so that the six column
                    ' headings sit over the six data cells written later.
                    ReportPrinter.SetRulerEightTabStops(R, 9, 0.5, 1.7, 2.7, 3.6, 4.7, 5.1, 6.15, 6.35, 7, 0, 1, 1, 1, 1, 0, 0, 0, 0)
                    ReportPrinter.ApplyTabStops(R, _report)
                    ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(340963), 0, StringTable.GetString(1322917), 0, StringTable.GetString(1322938), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)

                Case 4
                    ReportPrinter.SetRulerSixTabStops(R, 7, 0.5, 1.7, 3.6, 4.7, 6.25, 6.35, 6.9, 0, 1, 1, 1, 1, 0, 0)
                    ReportPrinter.ApplyTabStops(R, _report)
                    ReportPrinter.WriteCells("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1322876), 0, StringTable.GetString(191267), 0, _report)
                    ReportPrinter.SetRulerEightTabStops(R, 9, 0.5, 1.7, 2.7, 3.6, 4.7, 5.1, 6.15, 6.35, 7, 0, 1, 1, 1, 1, 0, 0, 0, 0)
                    ReportPrinter.ApplyTabStops(R, _report)
                    ' Design 4 uses the same rulers as designs 2 and 3 but different heading
                    ' texts; its rows take the second bound from BFE instead of BH.
                    ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(340963), 0, StringTable.GetString(183066), 0, StringTable.GetString(183110), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)

                Case 5, 6
                    If _looks(0).GSDesign = 5 Then
                        _looks(0).AlternativeHypo = 2
                    End If
                    ' Layouts with four bound columns use three heading lines. The first is a
                    ' one-stop line for a spanning caption. The second is a six-stop line whose
                    ' middle captions swap order with AlternativeHypo. The third is an eight-stop
                    ' line for the eight column headings.
                    ReportPrinter.SetRulerSingleTabStop(R, 2, 0.5, 5.2, 0, 1)
                    ReportPrinter.ApplyTabStops(R, _report)
                    ReportPrinter.WriteCells("", 0, StringTable.GetString(1322959), 0, _report)
                    ReportPrinter.SetRulerSixTabStops(R, 7, 0.5, 1.55, 3.4, 5.2, 6.15, 6.35, 6.9, 0, 1, 1, 1, 1, 0, 0)
                    ReportPrinter.ApplyTabStops(R, _report)

                    ' The two middle captions trade places between these branches, so their order
                    ' follows the bound columns, whose sides also flip with AlternativeHypo in the
                    ' row code.
                    If _looks(0).AlternativeHypo = 2 Then
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1323038), 0, StringTable.GetString(1323079), 0, StringTable.GetString(191267), 0, _report)

                    Else
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1323079), 0, StringTable.GetString(1323038), 0, StringTable.GetString(191267), 0, _report)
                    End If
                    ReportPrinter.SetRulerEightTabStops(R, 9, 0.5, 1.55, 2.5, 3.4, 4.3, 5.2, 6.15, 6.35, 7, 0, 1, 1, 1, 1, 1, 1, 0, 0)
                    ReportPrinter.ApplyTabStops(R, _report)
                    ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(340963), 0, StringTable.GetString(1322917), 0, StringTable.GetString(1323120), 0, StringTable.GetString(1322938), 0, StringTable.GetString(1323141), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)

                ' Design 7 prints exactly the same heading as design 4.
                Case 7
                    ReportPrinter.SetRulerSixTabStops(R, 7, 0.5, 1.7, 3.6, 4.7, 6.25, 6.35, 6.9, 0, 1, 1, 1, 1, 0, 0)
                    ReportPrinter.ApplyTabStops(R, _report)
                    ReportPrinter.WriteCells("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1322876), 0, StringTable.GetString(191267), 0, _report)
                    ReportPrinter.SetRulerEightTabStops(R, 9, 0.5, 1.7, 2.7, 3.6, 4.7, 5.1, 6.15, 6.35, 7, 0, 1, 1, 1, 1, 0, 0, 0, 0)
                    ReportPrinter.ApplyTabStops(R, _report)
                    ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(340963), 0, StringTable.GetString(183066), 0, StringTable.GetString(183110), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)

                ' Designs 8 and 9 repeat the heading of designs 5 and 6, and design 8 forces
                ' AlternativeHypo to 2 in the same way as design 5.
                Case 8, 9
                    If _looks(0).GSDesign = 8 Then
                        _looks(0).AlternativeHypo = 2
                    End If
                    ReportPrinter.SetRulerSingleTabStop(R, 2, 0.5, 5.2, 0, 1)
                    ReportPrinter.ApplyTabStops(R, _report)
                    ReportPrinter.WriteCells("", 0, StringTable.GetString(1322959), 0, _report)
                    ReportPrinter.SetRulerSixTabStops(R, 7, 0.5, 1.55, 3.4, 5.2, 6.15, 6.35, 6.9, 0, 1, 1, 1, 1, 0, 0)
                    ReportPrinter.ApplyTabStops(R, _report)
                    If _looks(0).AlternativeHypo = 2 Then
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1323038), 0, StringTable.GetString(1323079), 0, StringTable.GetString(191267), 0, _report)
                    Else
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1323079), 0, StringTable.GetString(1323038), 0, StringTable.GetString(191267), 0, _report)
                    End If
                    ReportPrinter.SetRulerEightTabStops(R, 9, 0.5, 1.55, 2.5, 3.4, 4.3, 5.2, 6.15, 6.35, 7, 0, 1, 1, 1, 1, 1, 1, 0, 0)
                    ReportPrinter.ApplyTabStops(R, _report)
                    ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(340963), 0, StringTable.GetString(1322917), 0, StringTable.GetString(1323120), 0, StringTable.GetString(1322938), 0, StringTable.GetString(1323141), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)
                End Select
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If

            ' The count rises on every pass, including passes where an unknown GSDesign writes no
            ' row.
            EntryNo = EntryNo + 1
            ' The prefix goes only on the last row of the final table. For example, with
            ' _sampleCount = _actualStages = 5 and AEntry = 5, only row 5 gets it; with AEntry =
            ' 4, no row does.
            If AEntry = _sampleCount And J = _sampleCount And _sampleCount = _actualStages Then
                Title = StringTable.GetString(193246)
            Else
                Title = ""
            End If

            ' ReDim without Preserve gives each row a fresh array of Nothing with 21 slots. A cell
            ' skipped by the conditions below, such as the Z cell, therefore prints empty instead
            ' of keeping the previous row's text.
            ReDim _rowValues(20)

            Select Case _looks(0).GSDesign

            ' Design 1 cells are: look index, Z, one bound, information proportion with the
            ' optional Title prefix, and the decision text.
            Case 1
                LU = _looks
                NR = AEntry
                _rowValues(0) = J.ToString()
                ' The Z cell is filled only when the reported entry's Z differs from -1.7E+308,
                ' but the value printed is the Z of look J.
                If LU(NR).Z <> -1.7E+308 Then
                    _rowValues(1) = ValueFormatter.FormatValue(_looks(J).Z, _zFormat)
                End If
                If _looks(0).AlternativeHypo = 2 Then
                    ' AlternativeHypo 2 shows the upper bound of BE, and any other value shows the
                    ' lower bound. Each bound goes through TenToMissing before it is formatted
                    ' with Pattern.
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.HiBndZ(J)), Pattern)
                Else
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.LoBndZ(J)), Pattern)
                End If
                _rowValues(3) = Title & ValueFormatter.FormatValue(LU(NR).InfoPropsAct(J), PropsFormat)
                ' The decision text starts as string 1321688. It is blanked when look J's Z equals
                ' -1.7E+308. It becomes string 1323162 when Z lies beyond the shown bound: above
                ' HiBndZ for AlternativeHypo 2, otherwise below LoBndZ. For example, with Z = 2.4
                ' and HiBndZ = 2.1 it becomes 1323162, while Z = 2.1 keeps the default because the
                ' test is strict.
                LoBndStr = StringTable.GetString(1321688)
                If _looks(J).Z = -1.7E+308 Then
                    LoBndStr = ""
                Else

                    If _looks(0).AlternativeHypo = 2 Then
                        If _looks(J).Z > LU(NR).BE.HiBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323162)
                        End If
                    Else
                        If _looks(J).Z < LU(NR).BE.LoBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323162)
                        End If
                    End If
                End If
                _rowValues(4) = LoBndStr
                ' Rows after the reported entry show bounds and information only. For example,
                ' with AEntry = 2 and five looks, rows 3 to 5 have empty Z and decision cells.
                If AEntry < J Then
                    _rowValues(1) = ""
                    _rowValues(4) = ""
                End If
                ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)
            ' Designs 2 and 3 have two bound columns, from BE and BH, and the side shown for each
            ' flips with AlternativeHypo.
            Case 2, 3
                LU = _looks
                NR = AEntry
                _rowValues(0) = J.ToString()
                If LU(NR).Z <> -1.7E+308 Then
                    _rowValues(1) = ValueFormatter.FormatValue(_looks(J).Z, _zFormat)
                End If
                ' This repeats the forcing done in the heading, so the row logic holds even on
                ' passes where the heading block was skipped.
                If _looks(0).GSDesign = 2 Then
                    _looks(0).AlternativeHypo = 2
                End If

                ' AlternativeHypo 2 shows the upper bound of BE and the lower bound of BH; any
                ' other value shows BE lower and BH upper. The crossing tests below compare Z with
                ' the same pair of bounds the row prints.
                If _looks(0).AlternativeHypo = 2 Then
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.HiBndZ(J)), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BH.LoBndZ(J)), Pattern)
                Else
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.LoBndZ(J)), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BH.HiBndZ(J)), Pattern)
                End If
                _rowValues(4) = Title & ValueFormatter.FormatValue(LU(NR).InfoPropsAct(J), PropsFormat)
                LoBndStr = StringTable.GetString(1321688)
                If _looks(J).Z = -1.7E+308 Then
                    LoBndStr = ""
                Else

                    ' BE is tested first, so a Z beyond both bounds gets the BE text 1323213 and
                    ' not the BH text 1323250. For example, with BE.HiBndZ = 2.5 and BH.LoBndZ =
                    ' 0.3: Z = 2.7 gives 1323213, Z = 0.1 gives 1323250, and Z = 1.0 keeps the
                    ' default.
                    If _looks(0).AlternativeHypo = 2 Then
                        If _looks(J).Z > LU(NR).BE.HiBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323213)
                        ElseIf _looks(J).Z < LU(NR).BH.LoBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323250)
                        End If
                    Else
                        If _looks(J).Z < LU(NR).BE.LoBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323213)
                        ElseIf _looks(J).Z > LU(NR).BH.HiBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323250)
                        End If
                    End If
                End If
                _rowValues(5) = LoBndStr
                If AEntry < J Then
                    _rowValues(1) = ""
                    _rowValues(5) = ""
                End If
                ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _report)

            ' Design 4 follows the design 2 and 3 pattern, with BFE in place of BH and its own
            ' decision texts 1323287 and 1323320.
            Case 4
                LU = _looks
                NR = AEntry
                _rowValues(0) = J.ToString()
                If LU(NR).Z <> -1.7E+308 Then
                    _rowValues(1) = ValueFormatter.FormatValue(_looks(J).Z, _zFormat)
                End If
                If _looks(0).AlternativeHypo = 2 Then
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.HiBndZ(J)), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFE.LoBndZ(J)), Pattern)
                Else
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.LoBndZ(J)), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFE.HiBndZ(J)), Pattern)
                End If
                _rowValues(4) = Title & ValueFormatter.FormatValue(LU(NR).InfoPropsAct(J), PropsFormat)
                LoBndStr = StringTable.GetString(1321688)
                If _looks(J).Z = -1.7E+308 Then
                    LoBndStr = ""
                Else

                    If _looks(0).AlternativeHypo = 2 Then
                        If _looks(J).Z > LU(NR).BE.HiBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323287)
                        ElseIf _looks(J).Z < LU(NR).BFE.LoBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323320)
                        End If
                    Else
                        If _looks(J).Z < LU(NR).BE.LoBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323287)
                        ElseIf _looks(J).Z > LU(NR).BFE.HiBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323320)
                        End If
                    End If
                End If
                _rowValues(5) = LoBndStr
                If AEntry < J Then
                    _rowValues(1) = ""
                    _rowValues(5) = ""
                End If
                ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _report)
            ' Designs 5 and 6 have four bound columns, from BE, BFE, BH and BFH. The information
            ' proportion goes in cell 6 and the decision text in cell 7.
            Case 5, 6
                LU = _looks
                NR = AEntry
                _rowValues(0) = J.ToString()
                If LU(NR).Z <> -1.7E+308 Then
                    _rowValues(1) = ValueFormatter.FormatValue(_looks(J).Z, _zFormat)
                End If
                If _looks(0).GSDesign = 5 Then
                    _looks(0).AlternativeHypo = 2
                End If
                ' AlternativeHypo 2 shows the upper bounds of BE and BFH and the lower bounds of
                ' BFE and BH; any other value reverses every side.
                If _looks(0).AlternativeHypo = 2 Then
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.HiBndZ(J)), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFE.LoBndZ(J)), Pattern)
                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BH.LoBndZ(J)), Pattern)
                    _rowValues(5) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFH.HiBndZ(J)), Pattern)
                Else
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.LoBndZ(J)), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFE.HiBndZ(J)), Pattern)
                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BH.HiBndZ(J)), Pattern)
                    _rowValues(5) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFH.LoBndZ(J)), Pattern)
                End If
                _rowValues(6) = Title & ValueFormatter.FormatValue(LU(NR).InfoPropsAct(J), PropsFormat)
                LoBndStr = StringTable.GetString(1321688)
                If _looks(J).Z = -1.7E+308 Then
                    LoBndStr = ""
                Else

                    ' The outer tests split Z first by BFH.HiBndZ and then by BFE.LoBndZ, and BE
                    ' and BH are checked inside those branches. A Z passing neither outer test can
                    ' still get 1323250 or 1323213 from the last two tests. For example, with
                    ' BFH.Hi = 1.0, BE.Hi = 2.5, BFE.Lo = 0.5 and BH.Lo = -1.0: Z = 3.0 gives
                    ' 1323353, Z = 1.5 gives 1323447, Z = 0.2 gives 1323531, and Z = -2 gives
                    ' 1323484.
                    If _looks(0).AlternativeHypo = 2 Then
                        If _looks(J).Z > LU(NR).BFH.HiBndZ(J) Then
                            If _looks(J).Z > LU(NR).BE.HiBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323353)
                            ElseIf _looks(J).Z < LU(NR).BFE.LoBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323400)
                            Else
                                LoBndStr = StringTable.GetString(1323447)
                            End If
                        ElseIf _looks(J).Z < LU(NR).BFE.LoBndZ(J) Then
                            If _looks(J).Z < LU(NR).BH.LoBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323484)
                            Else
                                LoBndStr = StringTable.GetString(1323531)
                            End If
                        ElseIf _looks(J).Z < LU(NR).BH.LoBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323250)
                        ElseIf _looks(J).Z > LU(NR).BE.HiBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323213)
                        End If
                    Else
                        ' This branch mirrors the one above, with every comparison and bound side
                        ' reversed and the same text for each matching branch.
                        If _looks(J).Z < LU(NR).BFH.LoBndZ(J) Then
                            If _looks(J).Z < LU(NR).BE.LoBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323353)
                            ElseIf _looks(J).Z > LU(NR).BFE.HiBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323400)
                            Else
                                LoBndStr = StringTable.GetString(1323447)
                            End If
                        ElseIf _looks(J).Z > LU(NR).BFE.HiBndZ(J) Then
                            If _looks(J).Z > LU(NR).BH.HiBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323484)
                            Else
                                LoBndStr = StringTable.GetString(1323531)
                            End If
                        ElseIf _looks(J).Z > LU(NR).BH.HiBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323250)
                        ElseIf _looks(J).Z < LU(NR).BE.LoBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323213)
                        End If
                    End If
                End If
                _rowValues(7) = LoBndStr
                If AEntry < J Then
                    _rowValues(1) = ""
                    _rowValues(7) = ""
                End If
                ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)

            ' Design 7 writes the same cells and decision texts as design 4 and does not force
            ' AlternativeHypo.
            Case 7
                LU = _looks
                NR = AEntry
                _rowValues(0) = J.ToString()
                If LU(NR).Z <> -1.7E+308 Then
                    _rowValues(1) = ValueFormatter.FormatValue(_looks(J).Z, _zFormat)
                End If

                If _looks(0).AlternativeHypo = 2 Then
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.HiBndZ(J)), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFE.LoBndZ(J)), Pattern)
                Else
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.LoBndZ(J)), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFE.HiBndZ(J)), Pattern)
                End If
                _rowValues(4) = Title & ValueFormatter.FormatValue(LU(NR).InfoPropsAct(J), PropsFormat)
                LoBndStr = StringTable.GetString(1321688)
                If _looks(J).Z = -1.7E+308 Then
                    LoBndStr = ""
                Else

                    If _looks(0).AlternativeHypo = 2 Then
                        If _looks(J).Z > LU(NR).BE.HiBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323287)
                        ElseIf _looks(J).Z < LU(NR).BFE.LoBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323320)
                        End If
                    Else
                        If _looks(J).Z < LU(NR).BE.LoBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323287)
                        ElseIf _looks(J).Z > LU(NR).BFE.HiBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323320)
                        End If
                    End If
                End If
                _rowValues(5) = LoBndStr
                If AEntry < J Then
                    _rowValues(1) = ""
                    _rowValues(5) = ""
                End If
                ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _report)

            ' Designs 8 and 9 repeat the cells and nested decision tests of designs 5 and 6, and
            ' design 8 forces AlternativeHypo to 2.
            Case 8, 9
                LU = _looks
                NR = AEntry
                _rowValues(0) = J.ToString()
                If LU(NR).Z <> -1.7E+308 Then
                    _rowValues(1) = ValueFormatter.FormatValue(_looks(J).Z, _zFormat)
                End If
                If _looks(0).GSDesign = 8 Then
                    _looks(0).AlternativeHypo = 2
                End If
                If _looks(0).AlternativeHypo = 2 Then
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.HiBndZ(J)), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFE.LoBndZ(J)), Pattern)
                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BH.LoBndZ(J)), Pattern)
                    _rowValues(5) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFH.HiBndZ(J)), Pattern)
                Else
                    _rowValues(2) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BE.LoBndZ(J)), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFE.HiBndZ(J)), Pattern)
                    _rowValues(4) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BH.HiBndZ(J)), Pattern)
                    _rowValues(5) = ValueFormatter.FormatValue(TenToMissing(LU(NR).BFH.LoBndZ(J)), Pattern)
                End If
                _rowValues(6) = Title & ValueFormatter.FormatValue(LU(NR).InfoPropsAct(J), PropsFormat)
                LoBndStr = StringTable.GetString(1321688)
                If _looks(J).Z = -1.7E+308 Then
                    LoBndStr = ""
                Else

                    If _looks(0).AlternativeHypo = 2 Then
                        If _looks(J).Z > LU(NR).BFH.HiBndZ(J) Then
                            If _looks(J).Z > LU(NR).BE.HiBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323353)
                            ElseIf _looks(J).Z < LU(NR).BFE.LoBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323400)
                            Else
                                LoBndStr = StringTable.GetString(1323447)
                            End If
                        ElseIf _looks(J).Z < LU(NR).BFE.LoBndZ(J) Then
                            If _looks(J).Z < LU(NR).BH.LoBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323484)
                            Else
                                LoBndStr = StringTable.GetString(1323531)
                            End If
                        ElseIf _looks(J).Z < LU(NR).BH.LoBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323250)
                        ElseIf _looks(J).Z > LU(NR).BE.HiBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323213)
                        End If
                    Else
                        If _looks(J).Z < LU(NR).BFH.LoBndZ(J) Then
                            If _looks(J).Z < LU(NR).BE.LoBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323353)
                            ElseIf _looks(J).Z > LU(NR).BFE.HiBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323400)
                            Else
                                LoBndStr = StringTable.GetString(1323447)
                            End If
                        ElseIf _looks(J).Z > LU(NR).BFE.HiBndZ(J) Then
                            If _looks(J).Z > LU(NR).BH.HiBndZ(J) Then
                                LoBndStr = StringTable.GetString(1323484)
                            Else
                                LoBndStr = StringTable.GetString(1323531)
                            End If
                        ElseIf _looks(J).Z > LU(NR).BH.HiBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323250)
                        ElseIf _looks(J).Z < LU(NR).BE.LoBndZ(J) Then
                            LoBndStr = StringTable.GetString(1323213)
                        End If
                    End If
                End If
                _rowValues(7) = LoBndStr
                If AEntry < J Then
                    _rowValues(1) = ""
                    _rowValues(7) = ""
                End If
                ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
            End Select

            ' This check runs after each row. Once the current page reaches the limit, EntryNo
            ' returns to 0 so the next row starts with a new heading block. If the last row
            ' triggers the check, the caller receives EntryNo = 0.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                EntryNo = 0

            End If
        Next J

        ' The summary uses the same condition as the Title prefix, without the row test. Its
        ' second line divides InfoVal at the last look of the last entry by the InfoVal of
        ' _looks(0); for example, 0.96 / 1.2 gives 0.8 before PropsFormat is applied.
        If AEntry = _sampleCount And _sampleCount = _actualStages Then
            ReportPrinter.WriteBlankLine(_report)
            ReportPrinter.WriteCells(StringTable.GetString(1323568), 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1323782) & ValueFormatter.FormatValue(_looks(_sampleCount).InfoVal(_sampleCount) / _looks(0).InfoVal(_sampleCount), PropsFormat) & StringTable.GetString(198807), 0, _report)
        End If

        ' Section breaks are written on every call, whether or not the summary was added.
        ReportPrinter.WriteSectionBreaks(_report)
    End Sub
End Class
End Namespace
