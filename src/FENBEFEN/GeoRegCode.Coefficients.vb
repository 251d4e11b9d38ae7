' Formats two tabular sections of a regression report, one with each active coefficient's estimate
' and inference statistics and one with model fit and likelihood figures. Both methods follow the
' same order: register a section entry, write the title block and tab stops, print header rows
' from the string table, fill the shared Cells array, write rows, then close with section breaks.
' They share class state such as LineCount, Cells, Rulers, Formats, CellSpacing and Report. The
' value -1.7E+308 marks a statistic that cannot be computed, and it is passed to the formatter
' like any other value.
Imports System
Imports System.Math

Namespace FENBEFEN
Partial Public NotInheritable Class GeoRegCode

    ''' <summary>
    ''' Writes one row per active coefficient and repeats the header block whenever a new page
    ''' starts. LineCount counts the rows written since the last page break.
    ''' </summary>
    Private Sub WriteCoefficients(ByRef Rs As GeoRegSumType, ByRef Md As GeoSubModelType)

        Dim I As Integer
        Dim Ruler As Reporting.ReportTypes.RulerType
        ' Rd holds the standard error, R1 the estimate divided by it, R2 that ratio squared, and
        ' R3 the two-sided p-value.
        Dim Rd, R1, R2, R3 As Double

100:
        ' The output width grows by one for each active coefficient.
        Reporting.ReportSettings.PageLayout.OutputWidth = 7 + Md.NumActiveXs
        ' Resetting LineCount to zero makes the first pass of the loop write the header block.
        LineCount = 0
        Reporting.ReportPrinter.AddSectionEntry(4, 4, ColumnWidth, Sections)
        Report.FirstSectionTitle = 1

400:
        ' Rows run from 1 to NumActiveXs, and both Beta and HessInv are indexed by that same I.
        For I = 1 To Md.NumActiveXs
            ' The header is written whenever LineCount is back at zero, which happens at the start
            ' and again after each page break below.
            If LineCount = 0 Then
500:
                ' The title uses ruler 1, while the column rows use their own Ruler, built from
                ' fixed spacing widths and applied afterwards.
                Report.TitleRuler = Rulers(1)
505:            Reporting.ReportPrinter.WriteTitleBlock(Report)
506:            Reporting.ProgressReporter.DoEvents()
509:            Reporting.ReportPrinter.ApplyTabStops(Rulers(1), Report)

510:            Reporting.ReportPrinter.ApplyFormatting(Report, 1, 1)

511:            Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(584027), 0, Report)

512:            Reporting.ReportPrinter.WriteBlankLine(Report)

513:            Reporting.ReportPrinter.BuildRulerFromSpacing(Ruler, CellSpacing, (New Double() {0, 0.5, 2.1, 1.2, 0.8, 0.8, 1.1, 1.1, 0.4}), (New Integer() {0, 1, 1, 1, 1, 1, 1, 1, 1}))

515:            Reporting.ReportPrinter.ApplyTabStops(Ruler, Report)
528:            Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(340985), 0, Reporting.StringTable.GetString(951361), 0, Reporting.StringTable.GetString(128886), 0, Reporting.StringTable.GetString(894855), 0, Reporting.StringTable.GetString(1073107), 0, Reporting.StringTable.GetString(416322) & Rs.CcStr & Reporting.StringTable.GetString(29085), 0, Reporting.StringTable.GetString(416393) & Rs.CcStr & Reporting.StringTable.GetString(29085), 0, Report)

531:            Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(830266), 0, Reporting.StringTable.GetString(821983), 0, Reporting.StringTable.GetString(951429), 0, Reporting.StringTable.GetString(188752), 0, Reporting.StringTable.GetString(1073122), 0, Reporting.StringTable.GetString(840363), 0, Reporting.StringTable.GetString(840363), 0, Report)

536:            Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(951465), 0, Reporting.StringTable.GetString(951488), 0, Reporting.StringTable.GetString(951511), 0, Reporting.StringTable.GetString(951528), 0, Reporting.StringTable.GetString(817308), 0, Reporting.StringTable.GetString(823061), 0, Reporting.StringTable.GetString(823061), 0, Report)

540:            Reporting.ReportPrinter.ApplyFormatting(Report, 0, 0)

560:        End If
570:        LineCount = LineCount + 1
580:        ReDim Cells(7)

590:        If I = 0 Then
600:            Cells(1) = Reporting.StringTable.GetString(576102)
700:        Else
710:            Cells(1) = Rs.Model.df(Md.IXD(I)).Label
800:        End If
810:        Cells(2) = Reporting.ValueFormatter.FormatValue(Md.Beta(I), Formats(1))
870:        If Rs.Model.Intercept = 1 Then
880:            Rd = Md.HessInv(I, I)
890:            If Rd >= 0 Then
                    ' The standard error is the square root of the diagonal entry of the inverse
                    ' Hessian. A negative entry gets the sentinel instead of causing an invalid
                    ' square root. Example: an entry of 0.04 gives Rd = 0.2. With Beta = 0.6, R1 =
                    ' 3 and R2 = 9, so R3 = 1 - ChiSquareCdf(9, 1) ≈ 0.0027. With ZAlpha = 1.96,
                    ' the interval is 0.208 to 0.992. When Rd is zero or the sentinel, the Rd > 0
                    ' test skips the division and all four statistics become the sentinel. When
                    ' Intercept is not 1, cells 3 to 7 stay empty after the ReDim.
                    Rd = Sqrt(Rd)
892:            Else
891:                Rd = -1.7E+308
893:            End If
894:            If Rs.AlphaDispFlag = 1 And I = 0 Then
895:                Rd = -1.7E+308
896:            End If
900:            Cells(3) = Reporting.ValueFormatter.FormatValue(Rd, Formats(4))
1000:           If Rd > 0 Then
1010:               R1 = Md.Beta(I) / Rd
1011:               R2 = R1 * R1
1020:               R3 = 1 - Reporting.NormalDistribution.ChiSquareCdf(R2, 1.0#)
1040:               Cells(6) = Reporting.ValueFormatter.FormatValue(Md.Beta(I) - Rs.ZAlpha * Rd, Formats(1))
1050:               Cells(7) = Reporting.ValueFormatter.FormatValue(Md.Beta(I) + Rs.ZAlpha * Rd, Formats(1))
1060:           Else
1065:               R1 = -1.7E+308
1068:               R3 = -1.7E+308
1070:               Cells(6) = -1.7E+308
1080:               Cells(7) = -1.7E+308
1200:           End If
1210:           Cells(4) = Reporting.ValueFormatter.FormatValue(R1, Formats(3))
1220:           Cells(5) = Reporting.ValueFormatter.FormatValue(R3, Formats(5))
1230:       End If
1300:       If Len(Cells(1)) > Rs.SkipChars Then
1310:           Reporting.ReportPrinter.WriteCells(Cells(1), 0, Report)
                ' A label longer than SkipChars goes on its own line, and the numbers follow on a
                ' row with a blank first column, so long labels do not push the columns out of
                ' line.
                Reporting.ReportPrinter.WriteRow("", 0, Cells(2), CellSpacing, Cells(3), CellSpacing, Cells(4), CellSpacing, Cells(5), CellSpacing, Cells(6), CellSpacing, Cells(7), CellSpacing, Report)

1320:       Else
1330:           Reporting.ReportPrinter.WriteRow(Cells(1), 0, Cells(2), CellSpacing, Cells(3), CellSpacing, Cells(4), CellSpacing, Cells(5), CellSpacing, Cells(6), CellSpacing, Cells(7), CellSpacing, Report)

1340:       End If
1400:       If LineCount = Reporting.ReportSettings.PageLayout.PageLimit Or I = Md.NumActiveXs Then
1500:           LineCount = 0
1700:           If Rs.Model.Intercept = 0 Then Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1073137), 0, Report)

1800:           Reporting.ReportPrinter.WriteSectionBreaks(Report)

1900:       End If
1910:   Next I

End Sub

''' <summary>
''' Writes the fit section. When Intercept is 1 it first prints a null-model row, then a row for the
''' fitted model, then a row holding the weight total and the maximum log-likelihood.
''' </summary>
Private Sub WriteLikelihoodSection(ByRef Rs As GeoRegSumType, ByRef Md As GeoSubModelType)

    ' N is the fitted model's share of the log-likelihood gain from the null model to the maximum.
    ' Example: with LogLike0 = -100, LogLikeMax = -40 and LogLike = -70, N = 30/60 = 0.5. It is
    ' computed only with an intercept and a positive denominator, so there is no division by zero.
    ' Otherwise N is the sentinel.
    Dim N As Double

    ' Unlike the coefficient section, this section has a fixed output width of 14.
    Reporting.ReportSettings.PageLayout.OutputWidth = 14
    LineCount = 0

    ' The section entry is registered before the title block, matching the order used in
    ' WriteCoefficients.
    Reporting.ReportPrinter.AddSectionEntry(3, 3, ColumnWidth, Sections)

100: Report.TitleRuler = Rulers(1)
    Reporting.ReportPrinter.WriteTitleBlock(Report)
    Reporting.ProgressReporter.DoEvents()
200: Reporting.ReportPrinter.ApplyTabStops(Rulers(1), Report)
300: Reporting.ReportPrinter.ApplyFormatting(Report, 1, 1)
310: Report.FirstSectionTitle = 1
320: Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(601858), 0, Report)
322: Reporting.ReportPrinter.WriteBlankLine(Report)
350: Reporting.ReportPrinter.ApplyTabStops(Rulers(4), Report)
370: Reporting.ReportPrinter.WriteRow("", 0, Reporting.StringTable.GetString(584088), 0, Reporting.StringTable.GetString(340974), 0, Reporting.StringTable.GetString(843027), 0, "", 0, "", 0, Reporting.StringTable.GetString(824216), 0, Report)
379: Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(584088), 0, Reporting.StringTable.GetString(797856), 0, Reporting.StringTable.GetString(797856), 0, Reporting.StringTable.GetString(843034), 0, Reporting.StringTable.GetString(950567), 0, Reporting.StringTable.GetString(1073094), 0, Reporting.StringTable.GetString(650404), 0, Report)

380: Reporting.ReportPrinter.ApplyFormatting(Report, 0, 0)

450: If (Md.LogLikeMax - Md.LogLike0 > 0 And Rs.Model.Intercept = 1) Then
460:     N = (Md.LogLike - Md.LogLike0) / (Md.LogLikeMax - Md.LogLike0)
470: Else
480:     N = -1.7E+308
490: End If
500: ReDim Cells(20)

510: Select Case Rs.Model.Intercept
     ' Without an intercept, only the parameter count, residual weight and log-likelihood are
     ' filled in. Cells 4 to 8 stay empty, so the last two rows print blanks in those places.
     Case Is = 0
600:     Cells(1) = Md.NumActiveXs
610:     Cells(2) = Rs.SumWeights - Md.NumActiveXs
620:     Cells(3) = Reporting.ValueFormatter.FormatValue(Rs.LogLike, Formats(6))
     ' With an intercept, the null-model row has 1 parameter and SumWeights - 1 residual weight.
     ' It is written directly instead of through Cells.
     Case Is = 1
710:     Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(387269), 0, 1, CellSpacing, Rs.SumWeights - 1, 0, Reporting.ValueFormatter.FormatValue(Md.LogLike0, Formats(6)), CellSpacing, Report)
730:     Cells(1) = Md.NumActiveXs
740:     Cells(2) = Rs.SumWeights - Md.NumActiveXs
750:     Cells(3) = Reporting.ValueFormatter.FormatValue(Rs.LogLike, Formats(6))
760:     Cells(4) = Reporting.ValueFormatter.FormatValue(Md.Deviance, Formats(10))
770:     Cells(5) = Reporting.ValueFormatter.FormatValue(Md.AIC1, Formats(11))
780:     Cells(6) = Reporting.ValueFormatter.FormatValue(N, Formats(13))
790:     Cells(7) = Rs.SumWeights
800:     Cells(8) = Reporting.ValueFormatter.FormatValue(Md.LogLikeMax, Formats(6))
810: End Select
1710: Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(584088), 0, Cells(1), CellSpacing, Cells(2), 0, Cells(3), CellSpacing, Cells(4), CellSpacing, Cells(5), CellSpacing, Cells(6), CellSpacing, Report)
1720: Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(81903), 0, Cells(7), CellSpacing, "", 0, Cells(8), CellSpacing, "", CellSpacing, "", CellSpacing, "", CellSpacing, Report)

2500: Reporting.ReportPrinter.WriteSectionBreaks(Report)

End Sub
End Class
End Namespace
