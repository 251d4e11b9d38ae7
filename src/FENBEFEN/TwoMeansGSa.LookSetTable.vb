' Writes, for one look, a report table with one row per section. Each row shows the section
' number, the actual information proportion and, for each of three deltas, a power-spending value
' with its percentage of that delta's value at the last section. A heading block is printed first
' and again whenever the body-line counter returns to zero, which the page-limit check at the end
' of each row causes. The caller gets that counter back through pBody.
Option Strict Off
Option Explicit On

Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa


    ''' <summary>
    ''' i indexes _looks, and heading labels come from _looks(0). pBody counts lines since the
    ''' latest heading: 7 for the heading block plus 1 per data row. It is zeroed on entry and again
    ''' when the page limit is reached.
    ''' </summary>
    Private Sub WritePowerSpendingTable(ByVal i As Integer, ByRef pBody As Integer)
        Dim k As Integer
        Dim pline As Integer = 0
        pBody = 0

        ' Only element 0 of LoSpentCum is set here, and only before the section loop.
        _looks(i).BE.LoSpentCum(0) = 0
        _report.FirstSectionTitle = 1
        For iBuffer As Integer = 1 To _sectionCount2
            ' pBody and pline both start at 0, so the first pass always prints the heading. After
            ' that, only the page check below can bring pBody back to 0 and trigger a reprint.
            If pBody = 0 Or pline = 0 Then

                'Heading
                pline = 1
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)

                Dim P1 As Double, ALPHAA As Double
                ALPHAA = 0.8
                P1 = 0.9

                ' Create Ruler
                Dim RT As ReportTypes.RulerType
                ' There are ten column stops; P1 fills the six slots that hold the three delta
                ' column pairs.
                Dim Ruler As Double() = _
                {0.0, 0.5, 1.3, P1, P1, P1, P1, P1, P1, 0.01}

                ReportPrinter.ApplyRulerPreset(0, Ruler, RT)
                ReportPrinter.ApplyTabStops(RT, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)

                ReportPrinter.WriteSectionTitle(StringTable.GetString(1327357) & _looks(i).InfoTitle, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(1321596) & _
                ValueFormatter.FormatValue(_looks(i).InfoValMax, _valueFormat), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1321639) & _looks(0).AltHypoStr, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)

                ' Each heading array has 14 entries, but only entries 0 to 8 are passed to
                ' WriteRow. The delta labels go into slots 2, 4 and 6, the first column of each
                ' delta's pair.
                Dim tstr() As String = {StringTable.GetString(553478), StringTable.GetString(340985), StringTable.GetString(553478), StringTable.GetString(553478), StringTable.GetString(553478), _
                                        StringTable.GetString(553478), StringTable.GetString(553478), StringTable.GetString(553478), "", "", _
                                        "", "", "", ""}
                tstr(2) = StringTable.GetString(1327420) & ValueFormatter.FormatValue(_looks(i).Del(1).Delta, MeanFormat)
                tstr(4) = StringTable.GetString(1327420) & ValueFormatter.FormatValue(_looks(i).Del(2).Delta, MeanFormat)
                tstr(6) = StringTable.GetString(1327420) & ValueFormatter.FormatValue(_looks(i).Del(3).Delta, MeanFormat)

                Dim tstr2() As String = {StringTable.GetString(553478), StringTable.GetString(340985), StringTable.GetString(553478), StringTable.GetString(1327429), StringTable.GetString(553478), _
                                         StringTable.GetString(1327429), StringTable.GetString(553478), StringTable.GetString(1327429), "", "", _
                                         "", "", "", ""}
                Dim tstr3() As String = {StringTable.GetString(553478), StringTable.GetString(340985), StringTable.GetString(802546), StringTable.GetString(553682), StringTable.GetString(802546), _
                                         StringTable.GetString(553682), StringTable.GetString(802546), StringTable.GetString(553682), "", "", _
                                         "", "", "", ""}
                Dim tstr4() As String = {StringTable.GetString(553478), StringTable.GetString(191267), StringTable.GetString(797452), StringTable.GetString(797452), StringTable.GetString(797452), _
                                         StringTable.GetString(797452), StringTable.GetString(797452), StringTable.GetString(797452), "", "", _
                                         "", "", "", ""}
                Dim tstr5() As String = {StringTable.GetString(191256), StringTable.GetString(1324249), StringTable.GetString(1324879), StringTable.GetString(1324879), StringTable.GetString(1324879), _
                                         StringTable.GetString(1324879), StringTable.GetString(1324879), StringTable.GetString(1324879), "", "", _
                                         "", "", "", ""}

                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.WriteRow(tstr(0), 0, tstr(1), 0, tstr(2), 0, tstr(3), 0, tstr(4), 0, _
                                     tstr(5), 0, tstr(6), 0, tstr(7), 0, tstr(8), 0, _report)
                ReportPrinter.WriteRow(tstr2(0), 0, tstr2(1), 0, tstr2(2), 0, tstr2(3), 0, tstr2(4), 0, _
                                     tstr2(5), 0, tstr2(6), 0, tstr2(7), 0, tstr2(8), 0, _report)
                ReportPrinter.WriteRow(tstr3(0), 0, tstr3(1), 0, tstr3(2), 0, tstr3(3), 0, tstr3(4), 0, _
                                     tstr3(5), 0, tstr3(6), 0, tstr3(7), 0, tstr3(8), 0, _report)
                ReportPrinter.WriteRow(tstr4(0), 0, tstr4(1), 0, tstr4(2), 0, tstr4(3), 0, tstr4(4), 0, _
                                     tstr4(5), 0, tstr4(6), 0, tstr4(7), 0, tstr4(8), 0, _report)
                ReportPrinter.WriteRow(tstr5(0), 0, tstr5(1), 0, tstr5(2), 0, tstr5(3), 0, tstr5(4), 0, _
                                     tstr5(5), 0, tstr5(6), 0, tstr5(7), 0, tstr5(8), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
                ' Adds 7 for the heading block, so the counter stays non-zero until the page check
                ' resets it.
                pBody = pBody + 7
            End If

            ' Reallocating clears every cell. A percentage cell that is skipped below then prints
            ' empty instead of repeating the previous row's value. Slots 1 to 8 are used.
            ReDim _rowValues(10)
            k = 0
            With _looks(i)
                k = k + 1
                _rowValues(k) = iBuffer.ToString
                k = k + 1
                _rowValues(k) = ValueFormatter.FormatValue(.InfoPropsAct(iBuffer), _infoFractionFormat)

                ' For each delta j, k moves two slots: first the spending at this section, then
                ' its percentage.
                For j As Integer = 1 To 3
                    k = k + 1
                    _rowValues(k) = ValueFormatter.FormatValue(.Del(j).PowerSpend(iBuffer), _spentFormat)
                    k = k + 1
                    ' The percentage is computed only when the last section's spending is
                    ' positive, which avoids dividing by zero. For example, a value of 0.02 here
                    ' and 0.05 at the last section gives 100*0.02/0.05 = 40.
                    If .Del(j).PowerSpend(_sectionCount2) > 0 Then
                        _rowValues(k) = ValueFormatter.FormatValue(100 * .Del(j).PowerSpend(iBuffer) / .Del(j).PowerSpend(_sectionCount2), _spentPercentFormat)
                    End If
                Next j
            End With

            pBody = pBody + 1
            ReportPrinter.WriteRow(Me._rowValues(1), 0, _
             Me._rowValues(2), 0, Me._rowValues(3), 0, Me._rowValues(4), 0, Me._rowValues(5), 0, Me._rowValues(6), 0, Me._rowValues(7), 0, _
             Me._rowValues(8), 0, _report)

            ' When the page limit is reached, pBody drops to 0, so the next section starts with a
            ' fresh heading.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then pBody = 0
        Next iBuffer

        ' Runs once, after every section row has been written.
        ReportPrinter.WriteSectionBreaks(_report)
    End Sub

End Class
End Namespace
