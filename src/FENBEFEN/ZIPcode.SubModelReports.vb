' Writes two paged report sections: a table of sub-model coefficients with exponentiated values
' and interval bounds, and a table with one row per entry in DetailRecords. Both methods share the
' _heading, _rulers, _formatStrings, _rowValues and _linesOnPage fields. Each loop writes the
' title block and column headings whenever _linesOnPage is zero. It sets _linesOnPage back to zero
' on reaching PageLayout.PageLimit or on the last row, so headings repeat on each page.
Option Strict Off
Option Explicit On

Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ZIPcode
	
    ''' <summary>
    ''' Rows run over the active coefficients, with Mdl(0) terms first and Mdl(1) terms after them.
    ''' For each row the beta and its exponential go in columns 2 and 3, and the exponentiated
    ''' bounds beta ± ZAlpha·sqrt(HessInv(pp,pp)) go in columns 4 and 5.
    ''' </summary>
    Private Sub WriteSubModelReport(ByRef ZReg As ZIPRegSumType, ByRef ZSMA As ZIPSubModelType)

        Dim i, j As Integer
        Dim pp As Integer
        Dim IP() As Integer
        Dim ListRules As ReportTypes.RulerType
        Dim XMean() As Double
        Dim Z1 As Double
        Dim Z2 As Double
        Dim Z3 As Double

        ReportSettings.PageLayout.OutputWidth = 7 + ZSMA.NumActiveXs
        _linesOnPage = 0

        ReportPrinter.AddSectionEntry(7, 7, _sectionTotal, _sectionLists)
        _heading.FirstSectionTitle = 1
        j = 0
        i = 1
        ' When Mdl(0) has an intercept, the loop starts at index 2, so the first coefficient gets
        ' no row.
        If ZReg.Mdl(0).Intercept = 1 Then i = 2
        For pp = i To ZSMA.NumActiveXs

            If _linesOnPage = 0 Then
                _heading.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_heading)
                ProgressReporter.DoEvents()
                ReportPrinter.ApplyTabStops(_rulers(1), _heading)
                ReportPrinter.ApplyFormatting(_heading, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1072424), 0, _heading)
                ReportPrinter.WriteBlankLine(_heading)

                ' These nine spacing values and flags go to BuildRulerFromSpacing, which sets the
                ' tab stops for the coefficient columns in place of _rulers(1).
                ReDim IP(8)
                IP(0) = 0 : IP(1) = 1
                IP(2) = 1 : IP(3) = 1 : IP(4) = 1
                IP(5) = 1 : IP(6) = 1 : IP(7) = 1
                IP(8) = 1
                ReDim XMean(8)
                XMean(0) = 0 : XMean(1) = 0.5 : XMean(2) = 2.1
                XMean(3) = 1.2 : XMean(4) = 1.2 : XMean(5) = 1.2
                XMean(6) = 1.1 : XMean(7) = 1.1 : XMean(8) = 0.4

                'Setup the column headings
                ReportPrinter.BuildRulerFromSpacing(ListRules, PadWidth, XMean, IP)
                ReportPrinter.ApplyTabStops(ListRules, _heading)

                'Print column headings
                ReportPrinter.WriteRow(StringTable.GetString(892831), 0, StringTable.GetString(951361), 0, StringTable.GetString(1072447), 0, StringTable.GetString(416322) & ZReg.CcStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & ZReg.CcStr & StringTable.GetString(29085), 0, _heading)
                ReportPrinter.WriteRow(StringTable.GetString(892831), 0, StringTable.GetString(821983), 0, StringTable.GetString(951446), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, _heading)
                ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(951488), 0, StringTable.GetString(951543), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _heading)

                ReportPrinter.ApplyFormatting(_heading, 0, 0)
            End If
            _linesOnPage = _linesOnPage + 1
            ' ReDim clears the row for each coefficient, so no value carries over from the
            ' previous one.
            ReDim _rowValues(5)
            ' Indexes past Mdl(0).NumXs belong to Mdl(1) and are shifted down by NumXs. With NumXs
            ' = 4, pp = 6 reads Mdl(1).df(2). The j flag writes one blank line before the first
            ' such row.
            If pp <= ZReg.Mdl(0).NumXs Then
                _rowValues(1) = ZReg.Mdl(0).df(pp).Label
            Else 'Sub Model XLabel
                If j = 0 Then
                    ReportPrinter.WriteBlankLine(_heading)
                    j = 1
                End If
                _rowValues(1) = ZReg.Mdl(1).df(pp - ZReg.Mdl(0).NumXs).Label
            End If
            _rowValues(2) = ValueFormatter.FormatValue(ZSMA.Beta(pp), _formatStrings(1))
            ' Exp is only taken when beta is at most 100. Otherwise -1.7E+308 is stored in all
            ' three exponentiated columns unformatted.
            If ZSMA.Beta(pp) > 100.0# Then
                _rowValues(3) = -1.7E+308
                _rowValues(4) = -1.7E+308
                _rowValues(5) = -1.7E+308
            Else
                _rowValues(3) = ValueFormatter.FormatValue(Math.Exp(ZSMA.Beta(pp)), _formatStrings(14))
                ' Bounds need a positive diagonal entry of HessInv. For example, beta 0.5, entry
                ' 0.04 and ZAlpha 1.96 give se 0.2, so the bounds are exp(0.108) ≈ 1.11 and
                ' exp(0.892) ≈ 2.44. Each bound is exponentiated only below 100.
                Z1 = ZSMA.HessInv(pp, pp)
                If Z1 > 0.0# Then
                    Z1 = Math.Sqrt(Z1)
                    Z2 = ZSMA.Beta(pp) - ZReg.ZAlpha * Z1
                    Z3 = ZSMA.Beta(pp) + ZReg.ZAlpha * Z1
                    If Z2 < 100.0# Then
                        Z2 = Math.Exp(Z2)
                    Else
                        Z2 = -1.7E+308
                    End If
                    If Z3 < 100.0# Then
                        Z3 = Math.Exp(Z3)
                    Else
                        Z3 = -1.7E+308
                    End If
                    _rowValues(4) = ValueFormatter.FormatValue(Z2, _formatStrings(14))
                    _rowValues(5) = ValueFormatter.FormatValue(Z3, _formatStrings(14))
                Else
                    _rowValues(4) = -1.7E+308
                    _rowValues(5) = -1.7E+308
                End If
            End If

            'Print the Beta values
            If _rowValues(1) <> StringTable.GetString(1342297) Then
                ' A label longer than SkipChars is written on its own line, and its numbers follow
                ' on the next row under an empty first cell.
                If Len(_rowValues(1)) > ZReg.SkipChars Then
                    ReportPrinter.WriteCells(_rowValues(1), 0, _heading)
                    ReportPrinter.WriteRow("", 0, _rowValues(2), PadWidth, _rowValues(3), PadWidth, _rowValues(4), PadWidth, _rowValues(5), PadWidth, _heading)
                Else
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), PadWidth, _rowValues(3), PadWidth, _rowValues(4), PadWidth, _rowValues(5), PadWidth, _heading)
                End If
            End If

            'Reset last lines
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or pp = ZSMA.NumActiveXs Then _linesOnPage = 0
        Next pp

        ReportPrinter.WriteBlankLine(_heading)
        ReportPrinter.WriteCells(StringTable.GetString(1072466), 0, _heading)
        ReportPrinter.WriteSectionBreaks(_heading)
    End Sub

    ''' <summary>
    ''' Lists one row per index from 1 to FirstStratum of DetailRecords. Each row shows the action
    ''' text, term count, MX, formatted log-likelihood, a scaled fit fraction and the names of the
    ''' terms involved.
    ''' </summary>
    Private Sub WriteSSDetailReport(ByRef ZReg As ZIPRegSumType)

        Dim pp As Integer
        Dim pnum As Double

        ReportSettings.PageLayout.OutputWidth = 7 + FirstStratum
        _linesOnPage = 0

        ReportPrinter.AddSectionEntry(15, 15, _sectionTotal, _sectionLists)
        _heading.FirstSectionTitle = 1
        For pp = 1 To FirstStratum

            If _linesOnPage = 0 Then
                _heading.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_heading)
                ProgressReporter.DoEvents()
                ReportPrinter.ApplyTabStops(_rulers(1), _heading)
                ReportPrinter.ApplyFormatting(_heading, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, _heading)
                ReportPrinter.WriteBlankLine(_heading)
                ' The two heading rows use _rulers(10), an eight-column layout, instead of
                ' _rulers(1).
                ReportPrinter.ApplyTabStops(_rulers(10), _heading)
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, StringTable.GetString(843027), 0, StringTable.GetString(1073079), 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, _heading)

                ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, _heading)
                ReportPrinter.ApplyFormatting(_heading, 0, 0)
            End If
            _linesOnPage = _linesOnPage + 1
            ' Column 8 depends on this reset. It stays empty for rows whose Action is 1 because
            ' only other actions fill it.
            ReDim _rowValues(8)
            If pp <> 0 Then
                _rowValues(1) = pp
                If DetailRecords(pp).Action = 1 Then
                    _rowValues(2) = StringTable.GetString(521946)
                Else
                    _rowValues(2) = StringTable.GetString(951267)
                End If
                _rowValues(3) = DetailRecords(pp).NumTerms
                _rowValues(4) = DetailRecords(pp).MX
                _rowValues(5) = ValueFormatter.FormatValue(DetailRecords(pp).LogLike, _formatStrings(6))
                ' The fraction (LogLike − LogLike0) / (LogLikeMax − LogLike0) is computed only
                ' when Mdl(0) has an intercept; otherwise -1.7E+308 goes through FormatValue. For
                ' example, LogLike0 −200, LogLikeMax −100 and row −150 give 0.5. When LogLikeMax
                ' does not exceed LogLike0 the fraction is set to 0 to avoid dividing by zero or a
                ' negative span.
                pnum = -1.7E+308
                If ZReg.Mdl(0).Intercept = 1 Then
                    If ZReg.LogLikeMax > ZReg.LogLike0 Then
                        pnum = (DetailRecords(pp).LogLike - ZReg.LogLike0) / (ZReg.LogLikeMax - ZReg.LogLike0)
                    Else
                        pnum = 0.0#
                    End If
                End If
                _rowValues(6) = ValueFormatter.FormatValue(pnum, _formatStrings(13))
                ' Varin and VarOut index into Mdl(0).Terms, so they must be valid term indexes for
                ' the base model.
                _rowValues(7) = ZReg.Mdl(0).Terms(DetailRecords(pp).Varin).NameCase
                If DetailRecords(pp).Action <> 1 Then
                    _rowValues(8) = ZReg.Mdl(0).Terms(DetailRecords(pp).VarOut).NameCase
                End If
            End If
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), PadWidth, _rowValues(4), PadWidth, _rowValues(5), 0, _rowValues(6), PadWidth, _rowValues(7), 0, _rowValues(8), 0, _heading)

            'Reset last lines
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or pp = FirstStratum Then _linesOnPage = 0
        Next pp

        ' Unlike the coefficient table, no closing note is written before the section breaks.
        ReportPrinter.WriteSectionBreaks(_heading)
    End Sub
End Class
End Namespace
