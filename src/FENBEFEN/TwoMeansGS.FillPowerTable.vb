' Writes a paginated table of power spending for one population to the shared report. Each look
' from 1 to _sampleCount gets one row with the look index, its formatted InfoPropsAct value, and,
' for each of three Del entries, the PowerSpend at that look plus that spend as a percent of the
' final look's spend. A five-row header is printed before the first row and again once the page
' count reaches the page limit. The ZZ counter tracks lines written and drives that reprint.
Option Strict Off
Option Explicit On


Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS
    ''' <summary>
    ''' PopCur selects the _looks entry to report and also indexes InfoMaxVal. ZZ returns the
    ''' running line count to the caller and is reset to zero whenever a page break is due.
    ''' </summary>
    Private Sub FillPowerTable(ByVal PopCur As Integer, ByRef ZZ As Integer)
        Dim J As Integer
        Dim K2 As Integer = 0
        Dim I As Integer
        Dim K As Integer
        Dim X As Double
        Dim X1 As Double
        Dim XLoc() As Double
        Dim Ruler As Reporting.ReportTypes.RulerType
        Dim Hdr1() As String
        Dim Hdr2() As String
        Dim Hdr3() As String
        Dim Hdr4() As String
        Dim Hdr5() As String
        ' Starting ZZ at zero makes the first iteration print the header block.
        ZZ = 0
        ' Clears the first cumulative value in the BE data of the chosen population before the
        ' table is written.
        _looks(PopCur).BE.LoSpentCum(0) = 0
        _report.FirstSectionTitle = 1
        For I = 1 To _sampleCount
            ' The header prints on the first pass, while K2 is still 0, and again whenever the
            ' page-limit check at the end of the previous iteration zeroed ZZ.
            If (ZZ = 0) Or (K2 = 0) Then
                K2 = 1
                _report.TitleRuler = _rulers(1)
                Reporting.ReportPrinter.WriteTitleBlock(_report)
                X = 0.8
                X1 = 0.9
ShowLine:
                ' Ruler layout: the index column, the props column, then six equal 0.9 entries for
                ' the three spend/percent pairs, and a narrow final entry.
                ReDim XLoc(9)
                XLoc(0) = 0
                XLoc(1) = 0.5
                XLoc(2) = 1.3
                XLoc(3) = X1
                XLoc(4) = X1
                XLoc(5) = X1
                XLoc(6) = X1
                XLoc(7) = X1
                XLoc(8) = X1
                XLoc(9) = 0.01
ShowtheLine:
                Reporting.ReportPrinter.ApplyRulerPreset(0, XLoc, Ruler)
                Reporting.ReportPrinter.ApplyTabStops(Ruler, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
                Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(1327357) & _looks(PopCur).InfoTitle, 0, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
                Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1321596) & Reporting.ValueFormatter.FormatValue(_looks(PopCur).InfoMaxVal(PopCur), _valueFormat), 0, _report)
                Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1321639) & _looks(0).AltHypoStr, 0, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
                ' The header arrays hold 14 strings, but only the first nine are printed. Each
                ' delta spans two columns, spend and percent.
                Hdr1 = New String() {Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(340985), Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(553478), "", "", "", "", "", ""}
                ' Each delta pair is titled with its Delta value, placed over that pair's spend
                ' column: columns 2, 4 and 6 for Del(1), Del(2) and Del(3).
                Hdr1(2) = Reporting.StringTable.GetString(1327420) & Reporting.ValueFormatter.FormatValue(_looks(PopCur).Del(1).Delta, _meanFormat)
                Hdr1(4) = Reporting.StringTable.GetString(1327420) & Reporting.ValueFormatter.FormatValue(_looks(PopCur).Del(2).Delta, _meanFormat)
                Hdr1(6) = Reporting.StringTable.GetString(1327420) & Reporting.ValueFormatter.FormatValue(_looks(PopCur).Del(3).Delta, _meanFormat)
                Hdr2 = New String() {Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(340985), Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(1327429), Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(1327429), Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(1327429), "", "", "", "", "", ""}
                Hdr3 = New String() {Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(340985), Reporting.StringTable.GetString(802546), Reporting.StringTable.GetString(553682), Reporting.StringTable.GetString(802546), Reporting.StringTable.GetString(553682), Reporting.StringTable.GetString(802546), Reporting.StringTable.GetString(553682), "", "", "", "", "", ""}
                Hdr4 = New String() {Reporting.StringTable.GetString(553478), Reporting.StringTable.GetString(191267), Reporting.StringTable.GetString(797452), Reporting.StringTable.GetString(797452), Reporting.StringTable.GetString(797452), Reporting.StringTable.GetString(797452), Reporting.StringTable.GetString(797452), Reporting.StringTable.GetString(797452), "", "", "", "", "", ""}
                Hdr5 = New String() {Reporting.StringTable.GetString(191256), Reporting.StringTable.GetString(1324249), Reporting.StringTable.GetString(1324879), Reporting.StringTable.GetString(1324879), Reporting.StringTable.GetString(1324879), Reporting.StringTable.GetString(1324879), Reporting.StringTable.GetString(1324879), Reporting.StringTable.GetString(1324879), "", "", "", "", "", ""}
                Reporting.ReportPrinter.WriteBlankLine(_report)
                Reporting.ReportPrinter.WriteRow(Hdr1(0), 0, Hdr1(1), 0, Hdr1(2), 0, Hdr1(3), 0, Hdr1(4), 0, Hdr1(5), 0, Hdr1(6), 0, Hdr1(7), 0, Hdr1(8), 0, _report)
                Reporting.ReportPrinter.WriteRow(Hdr2(0), 0, Hdr2(1), 0, Hdr2(2), 0, Hdr2(3), 0, Hdr2(4), 0, Hdr2(5), 0, Hdr2(6), 0, Hdr2(7), 0, Hdr2(8), 0, _report)
                Reporting.ReportPrinter.WriteRow(Hdr3(0), 0, Hdr3(1), 0, Hdr3(2), 0, Hdr3(3), 0, Hdr3(4), 0, Hdr3(5), 0, Hdr3(6), 0, Hdr3(7), 0, Hdr3(8), 0, _report)
                Reporting.ReportPrinter.WriteRow(Hdr4(0), 0, Hdr4(1), 0, Hdr4(2), 0, Hdr4(3), 0, Hdr4(4), 0, Hdr4(5), 0, Hdr4(6), 0, Hdr4(7), 0, Hdr4(8), 0, _report)
                Reporting.ReportPrinter.WriteRow(Hdr5(0), 0, Hdr5(1), 0, Hdr5(2), 0, Hdr5(3), 0, Hdr5(4), 0, Hdr5(5), 0, Hdr5(6), 0, Hdr5(7), 0, Hdr5(8), 0, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
                ' Counts the seven lines the header block uses.
                ZZ = ZZ + 7
            End If
            ' ReDim discards the previous row's strings, so a percent cell skipped below stays
            ' Nothing instead of repeating an older value. Index 0 is unused, and J fills slots 1
            ' to 8.
            ReDim _rowValues(10)
            J = 0
            With _looks(PopCur)
                J = J + 1
                _rowValues(J) = I.ToString()
                J = J + 1
                _rowValues(J) = Reporting.ValueFormatter.FormatValue(.InfoPropsAct(I), PropsFormat)
                ' Each K adds two cells, the spend and then the percent, so the pairs land in
                ' slots 3/4, 5/6 and 7/8.
                For K = 1 To 3
                    J = J + 1
                    _rowValues(J) = Reporting.ValueFormatter.FormatValue(.Del(K).PowerSpend(I), PowerFormat)
                    J = J + 1
                    If .Del(K).PowerSpend(_sampleCount) > 0 Then _rowValues(J) = Reporting.ValueFormatter.FormatValue(100 * .Del(K).PowerSpend(I) / .Del(K).PowerSpend(_sampleCount), PercentFormat)
                Next K
            End With
            ' Counts the data row just built.
            ZZ = ZZ + 1
            Reporting.ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _report)
            ' Zeroing ZZ here makes the next iteration reprint the header on the new page.
            If Reporting.ReportSettings.PageLayout.CurrentPage >= Reporting.ReportSettings.PageLayout.PageLimit Then ZZ = 0
        Next I
ExitRoutine:
        ' Closes the table section after the last row.
        Reporting.ReportPrinter.WriteSectionBreaks(_report)
    End Sub
End Class
End Namespace
