' Builds one report table for a group-sequential two-means design, one row per stage up to
' _sampleCount. Each row shows the stage number, the observed Z, its p-value, the p-value bound
' implied by the efficacy boundaries, and a decision. The title block and column headers are
' written before the first row and again after each page-limit reset of the row counter. The
' alternative-hypothesis code in _looks(0) picks the formulas: 0 uses both boundaries, 1 the lower
' one and 2 the upper one.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

    ''' <summary>
    ''' NumberRows is passed back to the caller and counts rows written since the last header; it
    ''' drops to 0 when the page limit is reached.
    ''' </summary>
    Private Sub BuildReport(ByVal Ngr As Integer, ByRef NumberRows As Integer)
        Dim ilk, Jpr As Integer
        Dim CritPData, c, Decision As String
        Dim Hdr(), SHdr() As String
        Dim PValBnd As Double
        Dim imcr As ReportTypes.RulerType

        'This Sub creates a table of p-val or Z bounds for Grouped Sequential designs

        NumberRows = 0
        ' Sets index 0 of the cumulative series to zero; stages in this table are indexed from 1.
        _looks(Ngr).BE.LoSpentCum(0) = 0

        'Compute output

        _report.FirstSectionTitle = 1
        For ilk = 1 To _sampleCount
            '    Create the table headers the first time

            If NumberRows = 0 Or Jpr = 0 Then
                Jpr = 1
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)
                Dim LL As Double = 0.8
                Dim UL As Double = 1.2
                Dim ulv() As Double = {0, 0.5, 1.3, UL, UL, UL + 0.2, 0.01, 0.01, 0.01, 0.01}
                Call ReportPrinter.ApplyRulerPreset(0, ulv, imcr)
                Call ReportPrinter.ApplyTabStops(imcr, _report)
                Call ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1321483) & Ngr.ToString, 0, _report)

                Call ReportPrinter.ApplyFormatting(_report, 0, 0)
                CritPData = StringTable.GetString(1321596)
                c = ValueFormatter.FormatValue(_looks(Ngr).InfoMaxVal(Ngr), _valueFormat)
                ReportPrinter.WriteCells(CritPData & c, 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1321639) & _looks(0).AltHypoStr, 0, _report)

                Call ReportPrinter.ApplyFormatting(_report, 1, 1)
                SHdr = {StringTable.GetString(553478), StringTable.GetString(585775), StringTable.GetString(894855), StringTable.GetString(351974), "", "", "", "", "", ""}
                Hdr = {StringTable.GetString(191256), StringTable.GetString(363750), StringTable.GetString(817308), StringTable.GetString(879567), StringTable.GetString(805212), "", "", "", "", ""}
                ReportPrinter.WriteBlankLine(_report)
                Call ReportPrinter.WriteRow(SHdr(0), 0, SHdr(1), 0, SHdr(2), 0, SHdr(3), 0, SHdr(4), 0, _report)
                Call ReportPrinter.WriteRow(Hdr(0), 0, Hdr(1), 0, Hdr(2), 0, Hdr(3), 0, Hdr(4), 0, _report)
                Call ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If

            ' ReDim without Preserve clears every entry, so columns a branch does not set print
            ' blank; index 0 is unused.
            ReDim _rowValues(10)
            With _looks(Ngr)
                _rowValues(1) = ilk.ToString

                ' With Ngr = 0, or for stages past Ngr or _actualStages, only the bound column is
                ' filled; the Z, p-value and decision columns stay empty.
                If Ngr = 0 Or ilk > Ngr Or ilk > _actualStages Then 'NO ACCEPTANCE REGION WHEN GROUPS FALLS ON A NON-LOOK
                    ' -1.7E+308 marks a missing value and stays if the hypothesis code is not 0, 1
                    ' or 2.
                    PValBnd = -1.7E+308
                    Select Case _looks(0).AlternativeHypo
                        Case 0
                            ' Two-sided bound sums both tail areas outside the boundaries, e.g.
                            ' bounds -1.96 and 1.96 give 0.025 + 0.025 = 0.05.
                            PValBnd = NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndLow(ilk)) + 1 - NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndUp(ilk))
                        Case 1
                            PValBnd = NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndLow(ilk))
                        Case 2
                            PValBnd = 1 - NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndUp(ilk))
                    End Select
                    _rowValues(4) = ValueFormatter.FormatValue(PValBnd, _hypoFormat)
                Else
                    ' Z is printed only when it is not the missing-value marker.
                    If (_looks(ilk).Z <> -1.7E+308) Then
                        _rowValues(2) = ValueFormatter.FormatValue(_looks(ilk).Z, _zFormat)
                    End If
                    PValBnd = -1.7E+308
                    Select Case _looks(0).AlternativeHypo
                        Case 0
                            ' Two-sided p-value from |Z|, e.g. Z = 2.0 gives 2 * (1 - 0.9772) =
                            ' 0.0455.
                            PValBnd = 2 * (1 - NormalDistribution.NormalCdf(Math.Abs(_looks(ilk).Z)))
                        Case 1
                            PValBnd = NormalDistribution.NormalCdf(_looks(ilk).Z)
                        Case 2
                            PValBnd = 1 - NormalDistribution.NormalCdf(_looks(ilk).Z)
                    End Select
                    _rowValues(3) = ValueFormatter.FormatValue(PValBnd, _hypoFormat)
                    PValBnd = -1.7E+308

                    Select Case _looks(0).AlternativeHypo
                        Case 0
                            PValBnd = NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndLow(ilk)) + 1 - NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndUp(ilk))
                        Case 1
                            PValBnd = NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndLow(ilk))
                        Case 2
                            PValBnd = 1 - NormalDistribution.NormalCdf(.Del(.iDelRptId).EffBndUp(ilk))
                    End Select
                    _rowValues(4) = ValueFormatter.FormatValue(PValBnd, _hypoFormat)

                    ' The default decision is replaced at the final stage, when both Ngr and ilk
                    ' reach _sampleCount. A boundary crossing below then overrides either text.
                    Decision = StringTable.GetString(1321688)
                    If (Ngr >= _sampleCount And ilk >= _sampleCount) Then Decision = StringTable.GetString(796525)

                    Select Case _looks(0).AlternativeHypo
                        Case 0
                            If _looks(ilk).Z < .Del(.iDelRptId).EffBndLow(ilk) Then Decision = StringTable.GetString(1321705)
                            ' In the two-sided case the upper check runs last, so it wins if Z
                            ' were to satisfy both.
                            If _looks(ilk).Z > .Del(.iDelRptId).EffBndUp(ilk) Then Decision = StringTable.GetString(1321732)
                        Case 1
                            If _looks(ilk).Z < .Del(.iDelRptId).EffBndLow(ilk) Then Decision = StringTable.GetString(1321705)
                        Case 2
                            If _looks(ilk).Z > .Del(.iDelRptId).EffBndUp(ilk) Then Decision = StringTable.GetString(1321732)
                    End Select
                    _rowValues(5) = Decision
                End If
            End With

            NumberRows = NumberRows + 1

            ' Writes columns 1 to 5: stage, Z, p-value, p-value bound, decision.
            Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _report)

            'CALL PAGE STOP
            If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then NumberRows = 0
        Next
        'Now print out the bottom of the table
        Call ReportPrinter.WriteSectionBreaks(_report)
    End Sub
End Class
End Namespace
