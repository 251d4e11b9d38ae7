' Writes the analysis-of-variance table of a regression run into the shared report document, then
' a line with the mean square error and its root, any warning or error text, and an optional notes
' section. The method reads only fields of _regression plus builder state (_document, _rulers,
' _sectionCount, _sectionLists, _errorFormat), and each row depends on the ruler and formatting
' set just before it. The intercept, lack-of-fit, pure-error and total rows appear only when their
' conditions on _regression hold.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8

    'Procedure to Print Output after successful run.
    Private Sub WriteAnovaTable()
        Dim x As Integer

        ' Output width is 12 when Notes is 0 and 17 for any other value, including values that
        ' write no notes section below.
        If _regression.Notes = 0 Then
            ReportSettings.PageLayout.OutputWidth = 12
        Else
            ReportSettings.PageLayout.OutputWidth = 17
        End If

        ' The title ruler must be set before WriteTitleBlock, which writes the title block from
        ' the document.
        _document.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyTabStops(_rulers(1), _document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        _document.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(847101), 0, _document)
        ' Registers this table in the section lists so it can be listed with the other sections.
        ReportPrinter.AddSectionEntry(2, 2, _sectionCount, _sectionLists)
        ReportPrinter.ApplyTabStops(_rulers(8), _document)
        ReportPrinter.ApplyFormatting(_document, 1, 0)
        ' The column header spans two rows; the second row includes the alpha text in the last
        ' column's heading.
        ReportPrinter.WriteRow("", 0, "", 0, CStr(StringTable.GetString(799926)), 0, CStr(StringTable.GetString(204463)), 0, "", 0, CStr(StringTable.GetString(799954)), 0, CStr(StringTable.GetString(797452)), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, CStr(StringTable.GetString(37189) & _regression.AlphaStr & StringTable.GetString(920129)), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        'Intercept information
        If _regression.NoInt = 0 Then
            ' Inside this branch NoInt is 0, so the degrees of freedom shown are 1 - 0 = 1.
            ReportPrinter.WriteCells(CStr(StringTable.GetString(387269)), 0, CStr(1 - _regression.NoInt), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSM, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSM, _regression.FmtSS), _regression.Dbl, _document)
        End If
        ' This sentinel stays in place when the F ratio is missing or df is not positive, and it
        ' is then formatted as the last column.
        _adjustedRSquared = -1.7E+308
        If MathHelper.IsMissing(_regression.FRatio) = 0 Then
            If _regression.df > 0 Then
                ' Gets the F quantile at 1 - Alpha with 1 and df degrees of freedom; with Alpha
                ' 0.05 this is the 0.95 quantile.
                _probability = NormalDistribution.InverseF(1 - _regression.Alpha, 1, _regression.df)
                ' Stores one minus the noncentral F CDF at that quantile, with the F ratio as the
                ' noncentrality.
                _adjustedRSquared = 1 - NormalDistribution.NoncentralFCdf(_probability, 1, _regression.df, 1 * _regression.FRatio)
            End If
        End If
        'F-Ratio
        ReportPrinter.WriteRow(CStr(StringTable.GetString(953647)), 0, CStr(1), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSR, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSR, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.FRatio, _regression.FmtT), _regression.Dbl, ValueFormatter.FormatValue(_regression.FProb, _regression.FmtPr), _regression.Dbl, ValueFormatter.FormatValue(_adjustedRSquared, _regression.FmtPr), _regression.Dbl, _document)
        'Error
        ReportPrinter.WriteCells(CStr(StringTable.GetString(340974)), 0, CStr(_regression.df), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSE, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.MSE, _regression.FmtSS), _regression.Dbl, _document)
        'Lack of fit error
        If _regression.PureErrorDF > 0 Then
            ' The degrees of freedom are the error df minus the pure-error df, so df 18 with 10
            ' pure-error df gives 8.
            ReportPrinter.WriteRow(CStr(StringTable.GetString(953658)), 0, CStr(_regression.df - _regression.PureErrorDF), _regression.Dbl, ValueFormatter.FormatValue(_regression.LOFSS, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.LOFMS, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.PureErrorF, _regression.FmtT), _regression.Dbl, ValueFormatter.FormatValue(_regression.PureErrorPr, _regression.FmtPr), _regression.Dbl, _document)
            ReportPrinter.WriteCells(CStr(StringTable.GetString(953687)), 0, CStr(_regression.PureErrorDF), _regression.Dbl, ValueFormatter.FormatValue(_regression.PureErrorSS, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.PureErrorMS, _regression.FmtSS), _regression.Dbl, _document)
        End If
        'Total Sum of Squares (SST) information
        If _regression.NoInt = 0 Then
            ' Inside this branch NoInt is 0, so the degrees of freedom are N - 1, which is 19 for
            ' N = 20.
            ReportPrinter.WriteCells(CStr(StringTable.GetString(953714)), 0, _regression.N + _regression.NoInt - 1, _regression.Dbl, ValueFormatter.FormatValue(_regression.SST, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.MSEtotal, _regression.FmtSS), _regression.Dbl, _document)
        End If
        'Observations count
        ReportPrinter.WriteCells(CStr(StringTable.GetString(553682)), 0, _regression.N, _regression.Dbl, ValueFormatter.FormatValue(_regression.XX(2, 2), _regression.FmtSS), _regression.Dbl, _document)
        ReportPrinter.WriteBlankLine(_document)
        ' Switches to a different ruler for the summary lines below the table.
        ReportPrinter.ApplyTabStops(_rulers(5), _document)
        'Standard deviation of error
        If _regression.Dbl = 0 Then
            ' When Dbl is 0, MSE and RootMSE go through CStr unformatted; otherwise FmtSS formats
            ' them.
            ReportPrinter.WriteCells(StringTable.GetString(953735) & CStr(_regression.MSE) & StringTable.GetString(953768) & CStr(_regression.RootMSE), 0, _document)
        Else
            ReportPrinter.WriteCells(StringTable.GetString(953735) & ValueFormatter.FormatValue(_regression.MSE, _regression.FmtSS) & StringTable.GetString(953768) & ValueFormatter.FormatValue(_regression.RootMSE, _regression.FmtSS), 0, _document)
        End If

        If _regression.Warning <> "" Then
            ReportPrinter.WriteCells(_regression.Warning, 0, _document)
        End If
        If _errorFormat <> "" Then
            ReportPrinter.WriteCells(_errorFormat, 0, _document)
        End If
        ReportPrinter.WriteBlankLine(_document)
        ' Only a Notes value of exactly 1 writes section 14 after the table.
        If _regression.Notes = 1 Then
            x = 14
            RegressionMethods.WriteReportSection(x, _document)
        End If


    End Sub     'OutPut
End Class
End Namespace
