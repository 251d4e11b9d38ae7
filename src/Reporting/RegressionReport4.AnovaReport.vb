' Writes the analysis-of-variance table of a single-response regression into the shared _document,
' using statistics already held in _regression. The method sets the page width, title and column
' tab stops. It then writes heading rows, one row per source of variation, and a closing line with
' the mean square error, any warning and any error text. Each ApplyTabStops and ApplyFormatting
' call changes the layout of every row after it, so rows must stay after the ruler they belong to.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport4

#Region "monovariate"
    Private Sub WriteAnovaReport()
        ' The width depends on _regression.Notes: 12 when it is 0 and 17 otherwise. It is set
        ' before the title block is written.
        If _regression.Notes = 0 Then
            ReportSettings.PageLayout.OutputWidth = 12
        Else
            ReportSettings.PageLayout.OutputWidth = 17
        End If
        'print oldruler6
        _document.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyTabStops(_rulers(1), _document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        _document.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(847101), 0, _document)

        ReportPrinter.WriteBlankLine(_document)

        ' Registers this table in _sectionLists before any of its rows are written.
        ReportPrinter.AddSectionEntry(2, 2, _sectionCount, _sectionLists)
        ReportPrinter.ApplyTabStops(_rulers(8), _document)
        ReportPrinter.ApplyFormatting(_document, 1, 0)
        ' Two heading rows are written, the first with formatting (1, 0) and the second with (1,
        ' 1). The alpha text is spliced into the last heading cell.
        ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(797452), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, StringTable.GetString(37189) & _regression.AlphaStr & StringTable.GetString(920129), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        ' With NoInt = 0 the degrees-of-freedom cell shows 1 - NoInt, which is 1. SSM fills both
        ' the sum and the mean square cells because dividing by one degree of freedom leaves it
        ' unchanged.
        If _regression.NoInt = 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(387269), 0, CStr(1 - _regression.NoInt), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSM, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSM, _regression.FmtSS), _regression.Dbl, _document)

        End If

        ' This sentinel is kept when the F ratio is missing or df is not positive, so the last
        ' column still receives a value.
        MaxValue = -1.7E+308

        If MathHelper.CheckMissing(_regression.FRatio) = 0 AndAlso _regression.df > 0 Then
            ' TotalVariance is reused to hold the F quantile at 1 - Alpha with 1 and df degrees of
            ' freedom. For Alpha 0.05 that is the upper 5% critical value.
            TotalVariance = NormalDistribution.FInverse((1 - _regression.Alpha), 1.0#, _regression.df)

            ' The observed F ratio is passed as the noncentrality. One minus the noncentral F
            ' probability at the critical value is what the last column shows.
            MaxValue = 1 - NormalDistribution.NoncentralFProb(TotalVariance, 1.0#, _regression.df, 1 * _regression.FRatio)

        End If

        ' The regression row repeats SSR as its mean square because it has one degree of freedom.
        ReportPrinter.WriteRow(StringTable.GetString(953647), 0, CStr(1), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSR, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSR, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.FRatio, _regression.FmtT), _regression.Dbl, ValueFormatter.FormatValue(_regression.FProb, _regression.FmtPr), _regression.Dbl, ValueFormatter.FormatValue(MaxValue, _regression.FmtPr), _regression.Dbl, _document)
        ReportPrinter.WriteCells(StringTable.GetString(340974), 0, CStr(_regression.df), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSE, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.MSE, _regression.FmtSS), _regression.Dbl, _document)
        ' Lack-of-fit and pure-error rows appear only when pure-error degrees of freedom exist.
        ' Lack of fit takes the rest of df, so df 18 with 10 pure-error degrees gives 8.
        If _regression.PureErrorDF > 0 Then
            ReportPrinter.WriteRow(StringTable.GetString(953658), 0, CStr(_regression.df - _regression.PureErrorDF), _regression.Dbl, ValueFormatter.FormatValue(_regression.LOFSS, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.LOFMS, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.PureErrorF, _regression.FmtT), _regression.Dbl, ValueFormatter.FormatValue(_regression.PureErrorPr, _regression.FmtPr), _regression.Dbl, _document)

            ReportPrinter.WriteCells(StringTable.GetString(953687), 0, CStr(_regression.PureErrorDF), _regression.Dbl, ValueFormatter.FormatValue(_regression.PureErrorSS, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.PureErrorMS, _regression.FmtSS), _regression.Dbl, _document)

        End If
        If _regression.NoInt = 0 Then
            ' Total degrees of freedom are N + NoInt - 1, which with NoInt = 0 is N - 1, for
            ' example 19 when N = 20.
            ReportPrinter.WriteCells(StringTable.GetString(953714), 0, _regression.N + _regression.NoInt - 1, _regression.Dbl, ValueFormatter.FormatValue(_regression.SST, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.MSEtotal, _regression.FmtSS), _regression.Dbl, _document)
        End If
        ' This row pairs N with the entry XX(2, 2), formatted like a sum of squares.
        ReportPrinter.WriteCells(StringTable.GetString(553682), 0, _regression.N, _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(2, 2), _regression.FmtSS), _regression.Dbl, _document)

        'end table
        ReportPrinter.WriteBlankLine(_document)

        ReportPrinter.ApplyTabStops(_rulers(5), _document)
        ' When Dbl is 0, MSE and RootMSE are concatenated with default string conversion.
        ' Otherwise they use the FmtSS format.
        If _regression.Dbl = 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(953735) & _regression.MSE & StringTable.GetString(953768) & _regression.RootMSE, 0, _document)
        Else
            ReportPrinter.WriteCells(StringTable.GetString(953735) & ValueFormatter.FormatValue(_regression.MSE, _regression.FmtSS) & StringTable.GetString(953768) & ValueFormatter.FormatValue(_regression.RootMSE, _regression.FmtSS), 0, _document)
        End If
        If Not _regression.Warning = "" Then
            ReportPrinter.WriteCells(_regression.Warning, 0, _document)
        End If

        ' ErrorMessage is held outside _regression and is printed after the regression's own
        ' warning.
        If Not ErrorMessage = "" Then
            ReportPrinter.WriteCells(ErrorMessage, 0, _document)
        End If
        ReportPrinter.WriteBlankLine(_document)
        ' Only Notes equal to 1 appends section 14. Other nonzero values widen the page but add no
        ' notes.
        If _regression.Notes = 1 Then
            RegressionMethods.WriteReportSection(14, _document)
        End If
    End Sub

#End Region

End Class

End Namespace
