' Writes two paged tables of a regression report from a summary record `d` and a submodel record
' `e`. The first lists, for each active predictor, the coefficient, its exponential and an
' exponentiated confidence interval. The second lists, for each model term, degrees of freedom, a
' likelihood-ratio statistic and a chi-square p-value, plus intercept and final rows. Both methods
' share class state (`RowsOnPage`, `RowValues`, `Document`, `_rulers`, `NumberFormats`,
' `ColumnGap`) and follow the same order: register a section, reset `RowsOnPage`, redraw the
' header whenever it is zero, write rows, then a footnote and section breaks. The value -1.7E+308
' acts as an unavailable marker, tested before use and written where a figure cannot be computed.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class RegressionReportWriter

    ''' <summary>
    ''' Builds the coefficient table for the active predictors, reading coefficients from `e.Beta`
    ''' and their variances from the diagonal of `e.HessInv`.
    ''' </summary>
    Private Sub WriteActiveTermsReport(ByRef d As FENBEFEN.NBRegSumType, ByRef e As FENBEFEN.NBSubModelType)
        'Routine prepares easy to read report
        Dim i, IR As Integer
        Dim SCol() As Integer
        Dim rti As ReportTypes.RulerType
        Dim NERange() As Double
        Dim Eff, Cob1, Cob2 As Double

        ' Width grows with the predictor count, e.g. 4 active predictors give 11.
        ReportSettings.PageLayout.OutputWidth = 7 + e.NumActiveXs

        ' Zero here makes the first loop pass draw the page header.
        RowsOnPage = 0

        'Prepare section list:
        ReportPrinter.AddSectionEntry(7, 7, SectionIndex, Sections)
        Document.FirstSectionTitle = 1

        'SECTION 1: ESTIMATED MODEL
        'ESTIMATED MODEL
        IR = 1
        ' With `Intercept` = 1 the loop starts at 2, so index 1 gets no row.
        If d.Model.Intercept = 1 Then IR = 2

        For i = IR To e.NumActiveXs
            If RowsOnPage = 0 Then
                Document.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(Document)
                ProgressReporter.DoEvents()
                ReportPrinter.ApplyTabStops(_rulers(1), Document)
                ReportPrinter.ApplyFormatting(Document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1072424), 0, Document)
                ReportPrinter.WriteBlankLine(Document)
                'Here we prepare ruler:
                SCol = New Integer() {0, 1, 1, 1, 1, 1, 1, 1, 1}
                NERange = New Double() {0, 0.5, 2.1, 1.2, 1.2, 1.2, 1.1, 1.1, 0.4}
                ReportPrinter.BuildRulerFromSpacing(rti, ColumnGap, NERange, SCol)
                ReportPrinter.ApplyTabStops(rti, Document)
                ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(951361), 0, StringTable.GetString(1072447), 0, StringTable.GetString(416322) & d.CcStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & d.CcStr & StringTable.GetString(29085), 0, Document)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(951446), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, Document)
                ReportPrinter.WriteRow(StringTable.GetString(951465), 0, StringTable.GetString(951488), 0, StringTable.GetString(951543), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, Document)
                ReportPrinter.ApplyFormatting(Document, 0, 0)
            End If
            RowsOnPage = RowsOnPage + 1
            ' Re-dimensioning clears the previous row's values before this row is filled.
            ReDim RowValues(5)
            If i = 0 Then
                RowValues(1) = StringTable.GetString(576102)
            Else
                RowValues(1) = d.Model.df(e.IXD(i)).Label
            End If
            RowValues(2) = ValueFormatter.FormatValue(e.Beta(i), NumberFormats(1))
            ' Coefficients above 100 are not exponentiated, and all three derived columns get the
            ' marker instead.
            If e.Beta(i) > 100 Then
                RowValues(3) = -1.7E+308
                RowValues(4) = -1.7E+308
                RowValues(5) = -1.7E+308
            Else
                RowValues(3) = ValueFormatter.FormatValue(Math.Exp(e.Beta(i)), NumberFormats(14))
                ' Only a positive variance yields a standard error. For example, Beta 0.5,
                ' variance 0.04 and `ZAlpha` 1.96 give bounds 0.108 and 0.892, printed as 1.114
                ' and 2.440.
                Eff = e.HessInv(i, i)
                If Eff > 0 Then
                    Eff = Math.Sqrt(Eff)
                    Cob1 = e.Beta(i) - d.ZAlpha * Eff
                    Cob2 = e.Beta(i) + d.ZAlpha * Eff
                    ' Each bound gets the same overflow guard independently, so one side can print
                    ' while the other shows the marker.
                    If Cob1 < 100 Then
                        Cob1 = Math.Exp(Cob1)
                    Else
                        Cob1 = -1.7E+308
                    End If
                    If Cob2 < 100 Then
                        Cob2 = Math.Exp(Cob2)
                    Else
                        Cob2 = -1.7E+308
                    End If
                    RowValues(4) = ValueFormatter.FormatValue(Cob1, NumberFormats(14))
                    RowValues(5) = ValueFormatter.FormatValue(Cob2, NumberFormats(14))
                Else
                    RowValues(4) = -1.7E+308
                    RowValues(5) = -1.7E+308
                End If
            End If
            ' A label longer than `SkipChars` gets its own line, and the numbers follow on the
            ' next row with an empty first cell.
            If Len(RowValues(1)) > d.SkipChars Then
                ReportPrinter.WriteCells(RowValues(1), 0, Document)
                ReportPrinter.WriteRow("", 0, RowValues(2), ColumnGap, RowValues(3), ColumnGap, RowValues(4), ColumnGap, RowValues(5), ColumnGap, Document)
            Else
                ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), ColumnGap, RowValues(3), ColumnGap, RowValues(4), ColumnGap, RowValues(5), ColumnGap, Document)
            End If
            ' The counter resets at the page limit, so the next row redraws the header; it also
            ' resets after the last predictor.
            If RowsOnPage = ReportSettings.PageLayout.PageLimit Or i = e.NumActiveXs Then RowsOnPage = 0
        Next i

        ReportPrinter.WriteBlankLine(Document)
        ReportPrinter.WriteCells(StringTable.GetString(1072466), 0, Document)
        ReportPrinter.WriteSectionBreaks(Document)

    End Sub

    ''' <summary>
    ''' Builds the table of terms, with one row per term plus one extra row, comparing stored
    ''' log-likelihoods against `d.LogLikeMax`.
    ''' </summary>
    Private Sub WriteTermsReport(ByRef d As FENBEFEN.NBRegSumType, ByRef e As FENBEFEN.NBSubModelType)
        'Routine prepares easy reading report
        Dim i As Integer
        Dim ZVal As Double
        Dim P, LRT As Double
        Dim LogLike As Double

        'Prepare section list:
        ReportPrinter.AddSectionEntry(36, 36, SectionIndex, Sections)
        ' Width tracks the term count rather than the active predictors.
        ReportSettings.PageLayout.OutputWidth = 7 + d.Model.NumTerms
        RowsOnPage = 0

        'SECTION 1: REGRESSION EFFECTS
        Document.FirstSectionTitle = 1

        ' The extra pass at `NumTerms + 1` writes the final row, which uses `e.NumActiveXs` as its
        ' degrees of freedom.
        For i = 1 To d.Model.NumTerms + 1
            If RowsOnPage = 0 Then
                Document.TitleRuler = _rulers(13)
                ReportPrinter.WriteTitleBlock(Document)
                ReportPrinter.ApplyTabStops(_rulers(13), Document)
                ReportPrinter.ApplyFormatting(Document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(654051), 0, Document)
                ReportPrinter.ApplyFormatting(Document, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(553478), 0, StringTable.GetString(119935), 0, StringTable.GetString(913449), 0, StringTable.GetString(950825), 0, StringTable.GetString(894855), 0, Document)
                ReportPrinter.WriteRow(StringTable.GetString(553478), 0, StringTable.GetString(119935), 0, StringTable.GetString(913449), 0, StringTable.GetString(959395), 0, StringTable.GetString(894855), 0, Document)
                ReportPrinter.WriteRow(StringTable.GetString(584088), 0, StringTable.GetString(119935), 0, StringTable.GetString(913449), 0, StringTable.GetString(950956), 0, StringTable.GetString(894855), 0, Document)
                ReportPrinter.WriteRow(StringTable.GetString(892678), 0, StringTable.GetString(797856), 0, StringTable.GetString(950567), 0, StringTable.GetString(950992), 0, StringTable.GetString(817308), 0, Document)
                ReportPrinter.ApplyFormatting(Document, 0, 0)
            End If
            RowsOnPage = RowsOnPage + 1
            ReDim RowValues(6)
            ' When an intercept is present, row 1 shows 2·(`LogLikeMax` − `LogLike0`), e.g. −100
            ' and −120 give 40, and shows the marker if either input is missing.
            If i = 1 And d.Model.Intercept = 1 Then
                CurrentDf = d.Model.Terms(i).NumDF
                RowValues(1) = StringTable.GetString(1072565)
                RowValues(2) = CurrentDf
                LRT = -1.7E+308
                If d.LogLikeMax <> -1.7E+308 And d.LogLike0 <> -1.7E+308 Then
                    LRT = 2 * (d.LogLikeMax - d.LogLike0)
                End If
                RowValues(3) = ValueFormatter.FormatValue(LRT, NumberFormats(10))
            Else
                ' The final row compares `LogLikeMax` with `d.LogLike` in the same way.
                If i = d.Model.NumTerms + 1 Then
                    RowValues(1) = StringTable.GetString(1072594)
                    CurrentDf = e.NumActiveXs
                    RowValues(2) = CurrentDf
                    LRT = -1.7E+308
                    If d.LogLikeMax <> -1.7E+308 And d.LogLike <> -1.7E+308 Then
                        LRT = 2 * (d.LogLikeMax - d.LogLike)
                    End If
                    RowValues(3) = ValueFormatter.FormatValue(LRT, NumberFormats(10))
                Else
                    CurrentDf = d.Model.Terms(i).NumDF
                    RowValues(1) = d.Model.Terms(i).NameCase
                    RowValues(2) = CurrentDf
                    ' For an ordinary term the statistic is doubled, but only when both
                    ' log-likelihoods are available.
                    If d.LogLikeMax <> -1.7E+308 And d.Model.Terms(i).LogLike <> -1.7E+308 Then
                        LogLike = 2 * (d.LogLikeMax - d.Model.Terms(i).LogLike)
                    Else
                        LogLike = -1.7E+308
                    End If
                    RowValues(3) = ValueFormatter.FormatValue(LogLike, NumberFormats(10))
                    ' The chi-square p-value takes the term's df. For example, a term
                    ' log-likelihood of −105 against −100 gives 10, and with 2 df P ≈ 0.0067. Only
                    ' ordinary-term rows fill columns 4 and 5, and column 6 stays empty.
                    ZVal = 2 * Math.Abs(d.Model.Terms(i).LogLike - d.LogLike)
                    P = 1 - NormalDistribution.ChiSquareCdf(ZVal, CurrentDf)
                    RowValues(4) = ValueFormatter.FormatValue(ZVal, NumberFormats(3))
                    RowValues(5) = ValueFormatter.FormatValue(P, NumberFormats(5))
                End If
            End If
            ' The long-label split matches the first table, except the df column here has no gap.
            If Len(RowValues(1)) > d.SkipChars Then
                ReportPrinter.WriteCells(RowValues(1), 0, Document)
                ReportPrinter.WriteRow("", 0, RowValues(2), 0, RowValues(3), ColumnGap, RowValues(4), ColumnGap, RowValues(5), ColumnGap, RowValues(6), ColumnGap, Document)
            Else
                ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), ColumnGap, RowValues(3), ColumnGap, RowValues(4), ColumnGap, RowValues(5), ColumnGap, RowValues(6), ColumnGap, Document)
            End If
            ' Unlike the first table, the counter resets only at the page limit and before the
            ' last terms, so the closing rows never start a fresh header.
            If RowsOnPage = ReportSettings.PageLayout.PageLimit And i < d.Model.NumTerms Then RowsOnPage = 0
        Next i

        ReportPrinter.WriteBlankLine(Document)
        ' The footnote reuses `RowValues(1)` as scratch space after the loop.
        RowValues(1) = StringTable.GetString(1072619)
        ReportPrinter.WriteCells(RowValues(1), 0, Document)
        ReportPrinter.WriteSectionBreaks(Document)

    End Sub

End Class
End Namespace
